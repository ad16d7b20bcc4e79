' Adjusts each column that the grid named HelpDisplayGrid generates automatically, using the
' matching column of the view model's HelpDisplayGridData table. Key columns are hidden, and the
' remaining columns get their caption as header and a cell style that aligns text as the column's
' Alignment requests.
Option Explicit On
Option Strict On
Imports System.Windows.Controls
Imports System.Windows
Imports Xceed.Wpf.Toolkit
Public Class PhotoAndGridView
    Private Sub HelpDisplayGrid_AutoGeneratingColumn(sender As Object, e As DataGridAutoGeneratingColumnEventArgs) Handles HelpDisplayGrid.AutoGeneratingColumn
        Dim miColumn As DataGridColumn = e.Column
        ' The generated property name is looked up in the view model's help table, and either cast
        ' throws if the DataContext or the column is of another type.
        Dim objDataColum As DBController.DataColumEnhanced = DirectCast(DirectCast(Me.DataContext, PhotoAndGridViewModel).HelpDisplayGridData.Columns.Item(e.PropertyName), DBController.DataColumEnhanced)
        If objDataColum.IsKey Then
            ' Cancelling removes the key column from the grid.
            e.Cancel = True
        Else
            miColumn.Header = objDataColum.Caption

            ' If Alignment matches none of the three cases, this keeps the enum's default value.
            Dim maTextAlign As TextAlignment
            Select Case objDataColum.Alignment
                Case DBController.DataColumEnhanced.enmAlignment.Left
                    maTextAlign = TextAlignment.Left
                Case DBController.DataColumEnhanced.enmAlignment.Right
                    maTextAlign = TextAlignment.Right
                Case DBController.DataColumEnhanced.enmAlignment.Center
                    maTextAlign = TextAlignment.Center
            End Select

            Dim miStyle As New Style(GetType(DataGridCell))
            miStyle.Setters.Add(New Setter(TextBlock.TextAlignmentProperty, maTextAlign))

            ' Basing the style on the grid's CellStyle keeps the grid-wide cell settings and
            ' layers only the alignment on top.
            miStyle.BasedOn = DirectCast(sender, DataGrid).CellStyle

            miColumn.CellStyle = miStyle

        End If
    End Sub
End Class
