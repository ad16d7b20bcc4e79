''' <summary>
''' One answer to a parameter. ID -1 is a free text typed by the user.
''' </summary>
Public Class clsAlternative
#Region "Properties"
    Public Property ID As Integer
    Public Property SortOrder As Integer
    Public Property Value As String = ""
    Public Property ValueText As String = ""
    Public Property TextForUnitsOfMeasure As String = ""
    Public Property HeaderText As String = ""
    Public Property MainText As String = ""
    Public Property PictureFileName As String = ""
    Public Property HelpDisplayGridData As DataTableEnhanced
    Public Property HolderDimensionsGridData As DataTableEnhanced
    Public Property InsertDimensionsGridData As DataTableEnhanced
    Public Property SparePartsGridData As DataTableEnhanced
#End Region
End Class

Public Class clsAlternativeCol
    Inherits List(Of clsAlternative)

    ''' <summary>
    ''' Sorts in place; alternatives with the same SortOrder keep their order.
    ''' </summary>
    Public Sub SortBySortOrder()
        Dim objSorted As List(Of clsAlternative) = Me.OrderBy(Function(objAlternative) objAlternative.SortOrder).ToList()
        Clear()
        AddRange(objSorted)
    End Sub

    Public Function FindByID(ByVal pID As Integer) As clsAlternative
        Return Find(Function(objAlternative) objAlternative.ID = pID)
    End Function
End Class
