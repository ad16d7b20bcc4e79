Imports System.Drawing
Imports System.IO.Compression

Public Class ccHelper
    ''' <summary>
    ''' The text in the requester's language from the UIText table; "" when there is none. The
    ''' third argument (the Generator passes Nothing) is not used.
    ''' </summary>
    Public Shared Function GetLocalizedUIText(ByVal pCategory As String, ByVal pText As String, ByVal pContext As Object, ByVal pRequester As clsRequester) As String
        Dim strLanguageID As String = CInt(pRequester.UILang).ToString()
        Dim objRow As DataRow = ccData.Rows("UIText").FirstOrDefault(Function(objR) ccData.Text(objR, "Category") = pCategory AndAlso ccData.Text(objR, "Text") = pText AndAlso ccData.Text(objR, "LanguageID") = strLanguageID)
        If objRow Is Nothing Then Return ""
        Return ccData.Text(objRow, "Translation")
    End Function

    ''' <summary>
    ''' Unpacks every update archive (*.zip) in the folder over its files, then deletes it.
    ''' </summary>
    Public Shared Sub UnZipUpdateFolder(ByVal pFolder As String)
        If Not Directory.Exists(pFolder) Then Return
        For Each strZipFile As String In Directory.GetFiles(pFolder, "*.zip")
            Using objArchive As ZipArchive = ZipFile.OpenRead(strZipFile)
                For Each objEntry As ZipArchiveEntry In objArchive.Entries
                    Dim strTarget As String = Path.Combine(pFolder, objEntry.FullName)
                    Directory.CreateDirectory(Path.GetDirectoryName(strTarget))
                    If objEntry.Name <> "" Then objEntry.ExtractToFile(strTarget, True)
                Next
            End Using
            File.Delete(strZipFile)
        Next
    End Sub

    ''' <summary>
    ''' The image drawn at the new size.
    ''' </summary>
    Public Shared Function ResizeBitmap(ByVal pImage As Image, ByVal pSize As Size) As Bitmap
        Dim objBitmap As New Bitmap(pSize.Width, pSize.Height)
        Using objGraphics As Graphics = Graphics.FromImage(objBitmap)
            objGraphics.DrawImage(pImage, 0, 0, pSize.Width, pSize.Height)
        End Using
        Return objBitmap
    End Function
End Class
