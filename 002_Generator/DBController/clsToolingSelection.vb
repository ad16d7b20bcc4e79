''' <summary>
''' The tool combinations offered for thread milling, one per grid row.
''' </summary>
Public Class clsTMToolingSelectionCol
    Inherits List(Of clsTMToolingSelection)

    ''' <summary>
    ''' Needs the columns "Key" (the alternative's ID) and "HolderFamilyName".
    ''' </summary>
    Public Property UserDisplayGridData As DataTableEnhanced
End Class

Public Class clsTMToolingSelection
    Public Property HolderFamilyID As Integer
    Public Property HolderFamilyName As String = ""
End Class

''' <summary>
''' The tool combinations offered for thread turning; the grid filters them by FilterColumns.
''' </summary>
Public Class clsTTToolingSelectionCol
    ''' <summary>
    ''' Needs the column "Key" (the alternative's ID).
    ''' </summary>
    Public Property UserDisplayGridData As DataTableEnhanced
End Class
