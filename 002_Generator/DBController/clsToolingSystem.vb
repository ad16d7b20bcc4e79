''' <summary>
''' One tooling system offered on the first page, with its texts in the user's language.
''' </summary>
Public Class clsToolingSystem
#Region "Properties"
    Public Property ToolingSystem As clsEnums.enmToolingSystem
    Public Property PictureFileNameLocalized As String = ""
    ''' <summary>
    ''' A text, or an image file name ending in .png or .jpg.
    ''' </summary>
    Public Property HeaderTextLocalized As String = ""
    Public Property MainTextLocalized As String = ""
#End Region
End Class
