''' <summary>
''' A grid's data: its columns are DataColumEnhanced and say how the grid shows them.
''' </summary>
Public Class DataTableEnhanced
    Inherits DataTable

#Region "Properties"
    ''' <summary>
    ''' The columns the user can filter the grid by.
    ''' </summary>
    Public Property FilterColumns As New List(Of DataColumEnhanced)
#End Region

    Public Sub New()
    End Sub

    Public Sub New(ByVal pTableName As String)
        MyBase.New(pTableName)
    End Sub

    ''' <summary>
    ''' Adds a column; a filter column is also added to FilterColumns.
    ''' </summary>
    Public Function AddColumn(ByVal pColumnName As String, ByVal pCaption As String, Optional ByVal pDataType As Type = Nothing, Optional ByVal pAlignment As DataColumEnhanced.enmAlignment = DataColumEnhanced.enmAlignment.Left, Optional ByVal pIsKey As Boolean = False, Optional ByVal pIsVisible As Boolean = True, Optional ByVal pIsFilter As Boolean = False) As DataColumEnhanced
        Dim objColumn As New DataColumEnhanced(pColumnName, If(pDataType, GetType(String))) With {.Caption = pCaption, .Alignment = pAlignment, .IsKey = pIsKey, .IsVisible = pIsVisible}
        Columns.Add(objColumn)
        If pIsFilter Then FilterColumns.Add(objColumn)
        Return objColumn
    End Function
End Class

Public Class DataColumEnhanced
    Inherits DataColumn

    Public Enum enmAlignment
        Left = 0
        Right = 1
        Center = 2
    End Enum

#Region "Properties"
    ''' <summary>
    ''' A key column is hidden in the grids.
    ''' </summary>
    Public Property IsKey As Boolean
    Public Property IsVisible As Boolean = True
    Public Property Alignment As enmAlignment = enmAlignment.Left
#End Region

    ''' <summary>
    ''' DataView.ToTable clones the columns through this one.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal pColumnName As String, ByVal pDataType As Type)
        MyBase.New(pColumnName, pDataType)
    End Sub
End Class
