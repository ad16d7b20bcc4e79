' Four grids generate their columns from tables in ToolDisplayerViewModel. Each handler looks up
' the DataColumEnhanced with the same name, cancels key columns and passes the rest to ColumnStyle
' for caption and alignment. The spare parts grid also replaces its Picture column with a template
' column taken from the grid's resources.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media.Animation
Imports System.Windows.Markup
Imports DBController

Partial Public Class ToolDisplayerView


    Private Sub DetailsGrid_AutoGeneratingColumn(sender As Object, e As DataGridAutoGeneratingColumnEventArgs) Handles DetailsGrid.AutoGeneratingColumn
        Dim objColumn As DataGridColumn = e.Column
        ' The cast requires the DataContext to be ToolDisplayerViewModel and the Details columns
        ' to be DataColumEnhanced.
        Dim objDataColumn As DataColumEnhanced = CType(CType(Me.DataContext, ToolDisplayerViewModel).Details.Columns(e.PropertyName), DataColumEnhanced)
        ' Unlike the tooling grid, these handlers do not check IsVisible, so hidden non-key
        ' columns still appear.
        If objDataColumn.IsKey Then
            e.Cancel = True
        Else
            ColumnStyle(objColumn, objDataColumn, CType(sender, DataGrid))

        End If
    End Sub
    Private Sub HolderDimensionsGrid_AutoGeneratingColumn(sender As Object, e As DataGridAutoGeneratingColumnEventArgs) Handles HolderDimensionsGrid.AutoGeneratingColumn
        Dim objColumn As DataGridColumn = e.Column
        Dim objDataColumn As DataColumEnhanced = CType(CType(Me.DataContext, ToolDisplayerViewModel).HolderDimensions.Columns(e.PropertyName), DataColumEnhanced)
        If objDataColumn.IsKey Then
            e.Cancel = True
        Else
            ColumnStyle(objColumn, objDataColumn, CType(sender, DataGrid))
        End If
    End Sub
    Private Sub InsertDimensionsGrid_AutoGeneratingColumn(sender As Object, e As DataGridAutoGeneratingColumnEventArgs) Handles InsertDimensionsGrid.AutoGeneratingColumn
        Dim objColumn As DataGridColumn = e.Column
        Dim objDataColumn As DataColumEnhanced = CType(CType(Me.DataContext, ToolDisplayerViewModel).InsertDimensions.Columns(e.PropertyName), DataColumEnhanced)
        If objDataColumn.IsKey Then
            e.Cancel = True
        Else
            ColumnStyle(objColumn, objDataColumn, CType(sender, DataGrid))
        End If
    End Sub
    Private Sub SparePartsGrid_AutoGeneratingColumn(sender As Object, e As DataGridAutoGeneratingColumnEventArgs) Handles SparePartsGrid.AutoGeneratingColumn
        Dim objColumn As DataGridColumn = e.Column
        Dim objDataColumn As DataColumEnhanced = CType(CType(Me.DataContext, ToolDisplayerViewModel).SpareParts.Columns(e.PropertyName), DataColumEnhanced)
        If objDataColumn.IsKey Then
            e.Cancel = True
        Else
            ColumnStyle(objColumn, objDataColumn, CType(sender, DataGrid))
        End If

        ' This runs after styling, so the styled column is discarded; the replacement gets only
        ' the "Picture" header and the template, with no caption or alignment.
        If e.PropertyName = "Picture" Then
            Dim newColumn As New DataGridTemplateColumn()
            newColumn.Header = "Picture"
            newColumn.CellTemplate = CType(CType(sender, DataGrid).Resources("PictureCellTemplate"), DataTemplate)
            e.Column = newColumn
        End If
    End Sub
    ''' <summary>
    ''' The four handlers share this method, which changes the generated column in place before the
    ''' grid adds it.
    ''' </summary>
    Private Sub ColumnStyle(objColumn As DataGridColumn, objDataColumn As DataColumEnhanced, objSender As DataGrid)

        objColumn.Header = objDataColumn.Caption
        Dim newAlignment As TextAlignment
        ' Any unmatched value leaves the alignment at its default, Left.
        Select Case objDataColumn.Alignment
            Case DataColumEnhanced.enmAlignment.Left
                newAlignment = TextAlignment.Left
            Case DataColumEnhanced.enmAlignment.Right
                newAlignment = TextAlignment.Right
            Case DataColumEnhanced.enmAlignment.Center
                newAlignment = TextAlignment.Center
        End Select
        Dim myCellStyle As New Style(GetType(DataGridCell))
        myCellStyle.Setters.Add(New Setter(Block.TextAlignmentProperty, newAlignment))
        ' Basing the new style on the grid's cell style keeps the grid's look and adds only the
        ' alignment.
        myCellStyle.BasedOn = objSender.CellStyle
        objColumn.CellStyle = myCellStyle
    End Sub


End Class
