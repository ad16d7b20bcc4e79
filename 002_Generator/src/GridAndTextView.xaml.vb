' Adjusts each column that the grid named Data generates automatically, using the metadata of the
' matching column in the view model's Data table. Key columns are dropped, and every other column
' gets its caption as header plus a cell style that aligns its text.
Option Explicit On
Option Strict On
Imports System.Windows.Controls
Imports System.Windows
Imports Xceed.Wpf.Toolkit
Public Class GridAndTextView
    Private Sub Data_AutoGeneratingColumn(sender As Object, e As DataGridAutoGeneratingColumnEventArgs) Handles Data.AutoGeneratingColumn
        Dim miColumn As DataGridColumn = e.Column
        ' The generated property name is looked up in the view model's table, and both casts throw
        ' if the DataContext or the column is of another type.
        Dim objDataColum As DBController.DataColumEnhanced = DirectCast(DirectCast(Me.DataContext, GridAndTextViewModel).Data.Columns.Item(e.PropertyName), DBController.DataColumEnhanced)
        If objDataColum.IsKey Then
            ' Cancelling keeps the key column out of the grid entirely.
            e.Cancel = True
        Else
            miColumn.Header = objDataColum.Caption

            ' An Alignment value other than the three cases below leaves this at the enum's
            ' default value.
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

            ' Basing the new style on the grid's own cell style keeps its other settings and adds
            ' only the alignment.
            miStyle.BasedOn = DirectCast(sender, DataGrid).CellStyle

            miColumn.CellStyle = miStyle

        End If
    End Sub
End Class
