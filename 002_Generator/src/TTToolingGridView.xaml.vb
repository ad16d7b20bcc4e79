' The grid builds its columns from a DataTableEnhanced held by TTToolingGridViewModel. Each
' generated column is dropped if its metadata marks it as a key or as not visible; otherwise it
' takes its caption and alignment. After loading, every column keeps its auto width as a minimum
' and then shares the spare space.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports DBController

Partial Public Class TTToolingGridView
    Private Sub ToolingAlternatives_AutoGeneratingColumn(ByVal sender As Object, ByVal e As DataGridAutoGeneratingColumnEventArgs) Handles ToolingAlternatives.AutoGeneratingColumn
        Dim objColumn As DataGridColumn = e.Column
        ' This requires the DataContext to be TTToolingGridViewModel and the source to be a
        ' DataTableEnhanced; otherwise the casts throw.
        Dim objDataColumn As DataColumEnhanced = CType(CType(CType(Me.DataContext, TTToolingGridViewModel).ToolingAlternativesViewSource.Source, DataTableEnhanced).Columns(e.PropertyName), DataColumEnhanced)
        If objDataColumn.IsKey OrElse Not objDataColumn.IsVisible Then
            e.Cancel = True
            Exit Sub
        End If
        objColumn.Header = objDataColumn.Caption
        Dim myAlignment As TextAlignment
        ' Any unmatched value leaves TextAlignment at its default, Left.
        Select Case objDataColumn.Alignment
            Case DataColumEnhanced.enmAlignment.Left
                myAlignment = TextAlignment.Left
            Case DataColumEnhanced.enmAlignment.Right
                myAlignment = TextAlignment.Right
            Case DataColumEnhanced.enmAlignment.Center
                myAlignment = TextAlignment.Center
        End Select
        Dim myCellStyle As New Style(GetType(DataGridCell))
        myCellStyle.Setters.Add(New Setter(Block.TextAlignmentProperty, myAlignment))
        ' BasedOn keeps the grid's own cell style, so only the alignment is added.
        myCellStyle.BasedOn = CType(sender, DataGrid).CellStyle
        objColumn.CellStyle = myCellStyle
    End Sub

    ''' <summary>
    ''' Hovering opens the drop-down in place of a tooltip, and the tooltip is suppressed.
    ''' </summary>
    Private Sub FilterComboBox_ToolTipOpening(sender As Object, e As ToolTipEventArgs)
        DirectCast(sender, ComboBox).IsDropDownOpen = True
        e.Handled = True
    End Sub

    Private Sub ToolingAlternatives_Loaded(sender As Object, e As RoutedEventArgs) Handles ToolingAlternatives.Loaded
        For Each objColumn In CType(sender, DataGrid).Columns
            ' A column auto-sized to 80 pixels can grow with star sizing but never shrinks below
            ' 80.
            objColumn.MinWidth = objColumn.ActualWidth
            objColumn.Width = New DataGridLength(1, DataGridLengthUnitType.Star)
        Next

    End Sub
End Class
