''' <summary>
''' The data file GeneratorData.xml beside the running program, read once. Its columns are text.
''' </summary>
Friend Class ccData
    Private Shared _objDataSet As DataSet

    Friend Shared Function Rows(ByVal pTableName As String) As IEnumerable(Of DataRow)
        If _objDataSet Is Nothing Then
            Dim objDataSet As New DataSet
            objDataSet.ReadXml(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GeneratorData.xml"))
            _objDataSet = objDataSet
        End If
        Return _objDataSet.Tables(pTableName).AsEnumerable()
    End Function

    ''' <summary>
    ''' The value of a column as text; "" when the row has none.
    ''' </summary>
    Friend Shared Function Text(ByVal objRow As DataRow, ByVal pColumnName As String) As String
        If Not objRow.Table.Columns.Contains(pColumnName) OrElse objRow.IsNull(pColumnName) Then Return ""
        Return CStr(objRow(pColumnName))
    End Function
End Class
