' Stand-in for the Outlook interop assembly; Outlook is a host program that cannot run on this
' machine. It sends nothing: a mail shown with Display(True) is written, with its subject, body
' and attachment names, to OutlookMail.txt in the temp folder. It registers no ProgID, so the
' Generator still asks the machine whether Outlook is installed.
Imports System.Collections.Generic
Imports System.IO

Public Enum OlItemType
    olMailItem = 0
End Enum

Public Class Application

    Public Function CreateItem(enmItemType As OlItemType) As Object
        Return New _MailItem
    End Function

End Class

Public Class _MailItem
#Region "Properties"
    Private ReadOnly _objAttachments As New Attachments
#End Region
#Region "Properties - Get/Set"
    Public Property Subject As String
    Public Property HTMLBody As String

    Public ReadOnly Property Attachments As Attachments
        Get
            Return _objAttachments
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Only a modal display writes the mail; the other shows nothing.
    ''' </summary>
    Public Sub Display(Optional bolModal As Boolean = False)
        If Not bolModal Then Return
        Dim strFileName As String = Path.Combine(Path.GetTempPath(), "OutlookMail.txt")
        File.WriteAllText(strFileName, "Subject: " & Subject & Environment.NewLine & HTMLBody & Environment.NewLine & "Attachments: " & String.Join(", ", _objAttachments.FileNames))
    End Sub

End Class

Public Class Attachments
    Friend ReadOnly FileNames As New List(Of String)

    Public Sub Add(strSource As String)
        FileNames.Add(Path.GetFileName(strSource))
    End Sub

End Class
