Imports System.Windows.Input

''' <summary>
''' A RelayCommand(Of T) whose parameter is passed on as it is.
''' </summary>
Public Class RelayCommand
    Inherits RelayCommand(Of Object)

#Region "Constructors"
    Public Sub New(objExecute As Action(Of Object), Optional objCanExecute As Predicate(Of Object) = Nothing)
        MyBase.New(objExecute, objCanExecute)
    End Sub
#End Region

End Class

''' <summary>
''' Runs the given Sub on Execute, with the parameter cast to T. Without a CanExecute function it
''' can always execute. Its CanExecuteChanged is the CommandManager's RequerySuggested, so bound
''' controls requery on input.
''' </summary>
Public Class RelayCommand(Of T)
    Implements ICommand

#Region "Properties"
    Private ReadOnly _objExecute As Action(Of T)
    Private ReadOnly _objCanExecute As Predicate(Of T)
#End Region

#Region "Constructors"
    Public Sub New(objExecute As Action(Of T), Optional objCanExecute As Predicate(Of T) = Nothing)
        _objExecute = objExecute
        _objCanExecute = objCanExecute
    End Sub
#End Region

    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
        End RaiseEvent
    End Event

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        Return _objCanExecute Is Nothing OrElse _objCanExecute(CType(parameter, T))
    End Function

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        _objExecute(CType(parameter, T))
    End Sub

End Class
