''' <summary>
''' The logged-in user and the language of the user interface; filled by ccSecurity.LogInByNamePwd.
''' </summary>
Public Class clsRequester
    Public Property UserName As String = ""
    Public Property UILang As clsEnums.enmLanguage = clsEnums.enmLanguage.English
End Class
