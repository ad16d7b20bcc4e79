' Adds separator entries to a sequence of help menu items.
Option Explicit On
Imports System.Collections.Generic

Friend Module MenuItemViewModelExtensions
    ''' <summary>
    ''' Lazy iterator that yields a new separator just before each item whose ExtraInfo contains
    ''' "newsection". For example, A, B(newsection), C becomes A, separator, B, C, and a flagged
    ''' first item gets a leading separator.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Iterator Function AddSeparators(ByVal objMenuItemViewModels As IEnumerable(Of MenuItemViewModel)) As IEnumerable(Of MenuItemViewModel)
        For Each item As MenuItemViewModel In objMenuItemViewModels

            If item.ExtraInfo.Contains("newsection") Then
                Yield New MenuItemViewModel(True)
            End If

            Yield item
        Next
    End Function

End Module
