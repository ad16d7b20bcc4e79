Public Class ccSecurity
    ''' <summary>
    ''' Checks the user and the password, as the settings hold it, against the User table. On a
    ''' match the requester gets the user and the UI language. The session and the client name the
    ''' Generator passes (Nothing, "") are not used.
    ''' </summary>
    Public Shared Function LogInByNamePwd(ByVal pUserName As String, ByVal pPassword As String, ByVal pLanguage As clsEnums.enmLanguage, ByRef rRequester As clsRequester, ByVal pSession As Object, ByVal pClientName As String) As clsFault
        Dim objRow As DataRow = ccData.Rows("User").FirstOrDefault(Function(objR) String.Equals(ccData.Text(objR, "Name"), pUserName, StringComparison.OrdinalIgnoreCase))
        If objRow Is Nothing OrElse ccData.Text(objRow, "Pwd") <> pPassword Then
            Return New clsFault(clsEnums.enmFaultSeverity.Error, 1001, "Unknown user '" & pUserName & "' or wrong password.", "Check the UserName and Pwd settings.", "DBC-ccSecurity-LogInByNamePwd")
        End If
        rRequester = New clsRequester With {.UserName = ccData.Text(objRow, "Name"), .UILang = pLanguage}
        Return New clsFault
    End Function
End Class
