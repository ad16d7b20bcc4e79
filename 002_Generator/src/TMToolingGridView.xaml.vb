Imports System.Windows
Imports System.Windows.Controls
Imports DBController

Public Class TMToolingGridView
    Private Sub ToolingAlternatives_AutoGeneratingColumn(sender As Object, e As DataGridAutoGeneratingColumnEventArgs) Handles ToolingAlternatives.AutoGeneratingColumn

        Dim MyColumn As DataGridColumn = e.Column

        ' Columns are looked up on the view source's Source, which must be a DataTableEnhanced,
        ' not on the view.
        Dim ColumnInfo As DataColumEnhanced = DirectCast(DirectCast(DirectCast(Me.DataContext, TMToolingGridViewModel).ToolingAlternativesViewSource.Source, DataTableEnhanced).Columns(e.PropertyName), DBController.DataColumEnhanced)

        ' Key columns are dropped from the tooling grid.
        If ColumnInfo.IsKey Then
            e.Cancel = True
            Exit Sub
        End If

        MyColumn.Header = ColumnInfo.Caption

        Dim AlignStyle As TextAlignment

        ' Any unmatched Alignment leaves the default, TextAlignment.Left.
        Select Case ColumnInfo.Alignment
            Case DBController.DataColumEnhanced.enmAlignment.Left
                AlignStyle = TextAlignment.Left
            Case DBController.DataColumEnhanced.enmAlignment.Right
                AlignStyle = TextAlignment.Right
            Case DBController.DataColumEnhanced.enmAlignment.Center
                AlignStyle = TextAlignment.Center
        End Select

        Dim myCellStyle As Style = New Style(GetType(DataGridCell))

        myCellStyle.Setters.Add(New Setter(Documents.Block.TextAlignmentProperty, AlignStyle))

        ' Building on the grid's CellStyle keeps its other cell settings while alignment is
        ' overridden per column.
        myCellStyle.BasedOn = DirectCast(sender, DataGrid).CellStyle

        MyColumn.CellStyle = myCellStyle

        'OCD Change.  I hate how autocreated columns are realigned from the column header notation.
        ' If the header is set to be left align, but the column data is right aligned, then the header
        ' is realigned to match.  Thus, the data becomes left align, even though it is suppose to be right.

    End Sub
End Class
