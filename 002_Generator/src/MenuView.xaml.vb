Option Explicit On
Option Strict On
Imports Xceed.Wpf.Toolkit
Public Class MenuView
    Inherits ChildWindow

#Region " Constructors "

    Public Sub New()
        InitializeComponent()

    End Sub

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Event was fired by system
    ''' </summary>
    ''' <param name="sender">Sender.</param>
    ''' <param name="e">Event arguments.</param>
    ''' <remarks>Can be used as a cancel button on menu screen. Calls the Cancel Command.</remarks>
    Private Sub ChildWindow_Closed(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Closing the window by any route runs the cancel command. DataContext must be a
        ' MenuViewModel.
        CType(MyBase.DataContext, MenuViewModel).CancelCommand.Execute(Nothing)

    End Sub

#End Region

End Class
