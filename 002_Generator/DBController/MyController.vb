''' <summary>
''' The program's settings and folders.
''' </summary>
Public Class MyController
    ''' <summary>
    ''' The program's "images\" folder, joined with "\" as the Generator joins its paths.
    ''' </summary>
    Public Shared ReadOnly Property PictureRootFolder As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c) & "\images\"
        End Get
    End Property

    ''' <summary>
    ''' Returns a stored application setting as it is, decoding nothing. The status starts with
    ''' "ok;" when there is a value and with "error;" when it is empty.
    ''' </summary>
    Public Shared Function GetConfigValueFromApplicationSetting(ByVal pValue As String, ByRef rStatus As String) As String
        If String.IsNullOrEmpty(pValue) Then
            rStatus = "error;The setting is empty."
            Return ""
        End If
        rStatus = "ok;As stored."
        Return pValue
    End Function

    ''' <summary>
    ''' The value of the program's appSettings key; Nothing when there is none.
    ''' </summary>
    Public Shared Function GetConfigValueFromAppSetting(ByVal pKey As String) As String
        Return System.Configuration.ConfigurationManager.AppSettings(pKey)
    End Function
End Class
