' Dialog window code-behind; OK closes it, returning True to ShowDialog.
Imports System.Windows

Public Class MessageBox

  Private Sub cmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click
    Me.DialogResult = True
  End Sub


End Class
