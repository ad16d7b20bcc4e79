''' <summary>
''' A language of the Language table.
''' </summary>
Public Class csLanguage
#Region "Properties"
    Public Property Name As String = ""
    ''' <summary>
    ''' "" when the table gives none.
    ''' </summary>
    Public Property Culture As String = ""
#End Region

    ''' <summary>
    ''' Takes the code ("en"), the name ("English") or the ID of the language.
    ''' </summary>
    Public Function GetByCode(ByVal pCode As String, ByVal pRequester As clsRequester) As clsFault
        Dim objRow As DataRow = FindRow(pCode)
        If objRow Is Nothing Then Return New clsFault(clsEnums.enmFaultSeverity.Error, 1101, "Language '" & pCode & "' is not in the Language table.", "Choose another language.", "DBC-csLanguage-GetByCode")
        Name = ccData.Text(objRow, "Name")
        Culture = ccData.Text(objRow, "Culture")
        Return New clsFault
    End Function

    Friend Shared Function FindRow(ByVal pCode As String) As DataRow
        Return ccData.Rows("Language").FirstOrDefault(Function(objRow) String.Equals(ccData.Text(objRow, "Code"), pCode, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(ccData.Text(objRow, "Name"), pCode, StringComparison.OrdinalIgnoreCase) OrElse ccData.Text(objRow, "ID") = pCode)
    End Function
End Class
