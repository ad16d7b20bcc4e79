''' <summary>
''' Contract for string-keyed object values accessed by default indexer, plus Save.
''' </summary>
Public Interface ISettings
    Default Property Item(key As String) As Object
    Sub Save()
End Interface
