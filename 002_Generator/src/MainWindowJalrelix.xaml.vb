''' <summary>
''' Keeps the window no taller than the screen's work area.
''' </summary>
Public Class MainWindowJalrelix


    Private Sub MainWindowBase_Loaded(sender As Object, e As RoutedEventArgs)

        Me.MaxHeight = SystemParameters.WorkArea.Height

    End Sub
End Class
