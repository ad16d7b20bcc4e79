Imports DBController
Imports System.Windows
Imports System.Windows.Controls

Public Class ThreadDimensionsView

    Private Sub DimensionsGrid_AutoGeneratingColumn(sender As Object, e As DataGridAutoGeneratingColumnEventArgs) Handles DimensionsGrid.AutoGeneratingColumn

        Dim MyColumn As DataGridColumn = e.Column

        ' The generated property name must match a column of Dimensions that is a
        ' DataColumEnhanced; an unknown name leaves ColumnInfo as Nothing and the next line
        ' throws.
        Dim ColumnInfo As DataColumEnhanced = DirectCast(DirectCast(Me.DataContext, ThreadDimensionsViewModel).Dimensions.Columns(e.PropertyName), DataColumEnhanced)

        ' Key columns are never shown.
        If ColumnInfo.IsKey Then
            e.Cancel = True
            Exit Sub
        End If

        MyColumn.Header = ColumnInfo.Caption

        ' If Alignment matches no case, this stays at its default, TextAlignment.Left.
        Dim AlignStyle As TextAlignment

        Select Case ColumnInfo.Alignment
            Case DBController.DataColumEnhanced.enmAlignment.Left
                AlignStyle = TextAlignment.Left
            Case DBController.DataColumEnhanced.enmAlignment.Right
                AlignStyle = TextAlignment.Right
            Case DBController.DataColumEnhanced.enmAlignment.Center
                AlignStyle = TextAlignment.Center
        End Select

        Dim myCellStyle As Style = New Style(GetType(DataGridCell))

        ' TextAlignment is inherited, so setting it on the cell aligns the text inside.
        myCellStyle.Setters.Add(New Setter(Documents.Block.TextAlignmentProperty, AlignStyle))

        ' BasedOn keeps the grid's own cell style; only alignment is overridden.
        myCellStyle.BasedOn = DirectCast(sender, DataGrid).CellStyle

        MyColumn.CellStyle = myCellStyle

        'OCD Change.  I hate how autocreated columns are realigned from the column header notation.
        ' If the header is set to be left align, but the column data is right aligned, then the header
        ' is realigned to match.  Thus, the data becomes left align, even though it is suppose to be right.

    End Sub
End Class
