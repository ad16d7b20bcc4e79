' Sends or stores a generated summary. Email opens an Outlook mail with the HTML summary attached,
' after checking that Outlook is installed. Save writes the summary and the CNC text to the user's
' documents folder and opens Explorer on them. IsOutlookInstalled reports whether Outlook's COM
' class is registered.
Imports System.Activator

Public Class SummaryService
    Implements ISummaryService

    Public Sub Email(Subject As String, Body As String, HTMLSummary As String) Implements ISummaryService.Email
        Try
            ' Without a registered Outlook class, the call does nothing.
            If Not IsOutlookInstalled() Then Return

            Dim mailItem As Microsoft.Office.Interop.Outlook._MailItem = CType(New Microsoft.Office.Interop.Outlook.Application().CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olMailItem), Microsoft.Office.Interop.Outlook._MailItem)
            mailItem.Display()
            mailItem.Subject = Subject
            mailItem.HTMLBody = Body
            ' A fixed name in the per-user application data folder. Each call overwrites the
            ' previous file before attaching it.
            Dim strFileName As String = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData & "\Summary.htm"
            My.Computer.FileSystem.WriteAllText(strFileName, HTMLSummary, False)
            mailItem.Attachments.Add(strFileName)
            ' Display(True) shows the mail modally, so the call waits until that window closes.
            mailItem.Display(True)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Save(SummaryPageHTML As String, CNCText As String) Implements ISummaryService.Save
        Try
            ' Minute resolution: two saves within the same minute overwrite the same pair of
            ' files.
            Dim strTimeStamp As String = Now.ToString("yyMMdd_HHmm")
            Dim strHtmlFileName As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\" & strTimeStamp & "_Summary.htm"
            Dim strTextFileName As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\" & strTimeStamp & "_CNC.txt"
            My.Computer.FileSystem.WriteAllText(strHtmlFileName, SummaryPageHTML, False)
            My.Computer.FileSystem.WriteAllText(strTextFileName, CNCText, False)

            ' Opens a new Explorer window with the HTML file selected.
            Process.Start("explorer.exe", " /n,/select," & strHtmlFileName)
        Catch ex As Exception
            ' A file that could not be written is reported, so the user knows it was not saved.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Public Function IsOutlookInstalled() As Boolean Implements ISummaryService.IsOutlookInstalled
        ' Passing False makes a missing ProgID return Nothing instead of throwing.
        Dim OutlookType As Type = Type.GetTypeFromProgID("Outlook.Application", False)
        Return (OutlookType IsNot Nothing)
    End Function
End Class
