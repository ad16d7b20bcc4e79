Namespace GenLogic
    ''' <summary>
    ''' Reads the UI entities of the data file in the requester's language. Texts, links and file
    ''' names come from UIEntityText for that language where it gives them, else from UIEntity.
    ''' The Boolean the Generator passes (False) is not used.
    ''' </summary>
    Public Class GenLogicHelper
        Public Shared Function GetUIEntities(ByVal pDesignation As String, ByRef rUIEntities As clsUIEntityCol, ByVal pRequester As clsRequester, ByVal pReload As Boolean) As clsFault
            ' The designation must match exactly and with the same case, so every instance of that
            ' designation is returned, lowest instance first.
            Return FillUIEntities(Function(objRow) ccData.Text(objRow, "Designation") = pDesignation, rUIEntities, pRequester)
        End Function

        Public Shared Function GetUIEntitiesByPrefix(ByVal pPrefix As String, ByRef rUIEntities As clsUIEntityCol, ByVal pRequester As clsRequester, ByVal pReload As Boolean) As clsFault
            ' The prefix test is ordinal, so it is case-sensitive and ignores the culture:
            ' "Generator." matches "Generator.Disclaimer" but not "generator.disclaimer".
            Return FillUIEntities(Function(objRow) ccData.Text(objRow, "Designation").StartsWith(pPrefix, StringComparison.Ordinal), rUIEntities, pRequester)
        End Function

        ''' <summary>
        ''' An unknown entity gives a fault and an empty entity.
        ''' </summary>
        Public Shared Function GetUIEntity(ByVal pDesignation As String, ByVal pInstance As Integer, ByRef rUIEntity As clsUIEntity, ByVal pRequester As clsRequester, ByVal pReload As Boolean) As clsFault
            Dim objUIEntities As clsUIEntityCol = Nothing
            ' The instance is compared as text, so the data file's Instance must be written as the
            ' plain integer, e.g. "0" and not "00". The returned status is not read; only the
            ' count below decides.
            FillUIEntities(Function(objRow) ccData.Text(objRow, "Designation") = pDesignation AndAlso ccData.Text(objRow, "Instance") = pInstance.ToString(), objUIEntities, pRequester)
            ' An empty collection is the only sign that no row matched.
            If objUIEntities.Count = 0 Then
                rUIEntity = New clsUIEntity
                Return New clsFault(clsEnums.enmFaultSeverity.Error, 1201, "UI entity '" & pDesignation & "' " & pInstance & " is not in the data file.", "", "DBC-GenLogicHelper-GetUIEntity")
            End If
            ' The rows come sorted by instance, so when several share the designation and
            ' instance, the first one in data-file order is taken.
            rUIEntity = objUIEntities(0)
            Return New clsFault
        End Function

        Private Shared Function FillUIEntities(ByVal pCondition As Func(Of DataRow, Boolean), ByRef rUIEntities As clsUIEntityCol, ByVal pRequester As clsRequester) As clsFault
            rUIEntities = New clsUIEntityCol
            ' The language is matched as the integer value of UILang written as text, e.g. "2" for
            ' an enum member whose value is 2.
            Dim strLanguageID As String = CInt(pRequester.UILang).ToString()
            ' Instance is converted with CInt for sorting, so the order is numeric ("2" before
            ' "10"), and a non-numeric Instance throws here.
            For Each objRow As DataRow In ccData.Rows("UIEntity").Where(pCondition).OrderBy(Function(objR) CInt(ccData.Text(objR, "Instance")))
                Dim objUIEntity As New clsUIEntity With {.Designation = ccData.Text(objRow, "Designation"), .Instance = CInt(ccData.Text(objRow, "Instance")), .Link = ccData.Text(objRow, "Link"), .ExtraInfo = ccData.Text(objRow, "ExtraInfo")}
                ' Only the first UIEntityText row with the same designation, instance and language
                ' is used; it is Nothing when that language has none.
                Dim objLocalRow As DataRow = ccData.Rows("UIEntityText").FirstOrDefault(Function(objR) ccData.Text(objR, "Designation") = objUIEntity.Designation AndAlso ccData.Text(objR, "Instance") = objUIEntity.Instance.ToString() AndAlso ccData.Text(objR, "LanguageID") = strLanguageID)
                objUIEntity.TextLocalized = Localized(objLocalRow, objRow, "Text")
                objUIEntity.LinkLocalized = Localized(objLocalRow, objRow, "Link")
                objUIEntity.FileNameLocalized = Localized(objLocalRow, objRow, "FileName")
                rUIEntities.Add(objUIEntity)
            Next
            Return New clsFault
        End Function

        Private Shared Function Localized(ByVal objLocalRow As DataRow, ByVal objRow As DataRow, ByVal pColumnName As String) As String
            ' A localized row that leaves this column empty counts as not giving it, so the
            ' UIEntity value is shown instead.
            If objLocalRow IsNot Nothing AndAlso ccData.Text(objLocalRow, pColumnName) <> "" Then Return ccData.Text(objLocalRow, pColumnName)
            Return ccData.Text(objRow, pColumnName)
        End Function
    End Class
End Namespace
