' Shows user messages in two ways. Notes and the about box use Xceed toolkit message boxes, and
' fault reports use VB MsgBox. DialogResult holds a nullable Boolean outcome. No method here reads
' Width or Height.
Imports System.Windows

Public Class DialogResult
  ''' <summary>
  ''' The result of the dialog. The Result can have one of three states: true, false on null and comes from Windows.MessageBoxResult
  ''' </summary>
  Property Result As Boolean?
End Class

Public Class DialogService
  Implements Generator.IDialogService

  Public Property Width As Integer Implements IDialogService.Width
  Public Property Height As Integer Implements IDialogService.Height

  Public Sub Show(message As String, Optional onClosedCallback As Action(Of DialogResult) = Nothing) Implements Generator.IDialogService.Show
    Xceed.Wpf.Toolkit.MessageBox.Show(message, "Note", MessageBoxButton.OK, MessageBoxImage.Information)
  End Sub

  ''' <summary>
  ''' A successful fault shows "Completed Successfully", and a Comment-severity fault shows nothing.
  ''' Any other fault shows full detail when a debugger is attached. Otherwise the user sees the
  ''' message, action, fault number, logged alert record and ident.
  ''' </summary>
  Public Sub ShowFault(objFault As DBController.clsFault) Implements Generator.IDialogService.ShowFault

    If objFault.isOK Then
      MsgBox("Completed Successfully", MsgBoxStyle.Information)
      Return
    ElseIf objFault.Severity = DBController.clsEnums.enmFaultSeverity.Comment Then
      Return
    Else
      If Debugger.IsAttached Then
        MsgBox("!! Showing full error (for your convenience) because we are in debug mode !!" & vbCrLf & objFault.StringForMessageBox, MsgBoxStyle.Exclamation)
      Else
        MsgBox(objFault.Message & vbCrLf & objFault.Action & vbCrLf & "Fault No: " & objFault.Number & vbCrLf & "Record No: " & objFault.LoggedAlertID & vbCrLf & objFault.Ident, MsgBoxStyle.Exclamation)
      End If
    End If

  End Sub

  Public Sub ShowAbout() Implements IDialogService.ShowAbout
    Dim strTitle As String = My.Application.Info.Title
    Dim strVersion As String = "Version " & My.Application.Info.Version.ToString
    Dim strCopyright As String = My.Application.Info.Copyright
    Xceed.Wpf.Toolkit.MessageBox.Show(strTitle & vbCrLf & strVersion & vbCrLf & strCopyright, "About", MessageBoxButton.OK, MessageBoxImage.Information)
  End Sub

End Class
