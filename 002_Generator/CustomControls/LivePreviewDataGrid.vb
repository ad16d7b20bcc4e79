Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' A DataGrid whose LivePreviewItem is the item of the row under the mouse pointer, and Nothing
''' while the pointer is over no row.
''' </summary>
Public Class LivePreviewDataGrid
    Inherits DataGrid

    Public Shared ReadOnly LivePreviewItemProperty As DependencyProperty = DependencyProperty.Register("LivePreviewItem", GetType(Object), GetType(LivePreviewDataGrid), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

    Public Property LivePreviewItem As Object
        Get
            Return GetValue(LivePreviewItemProperty)
        End Get
        Set(value As Object)
            SetValue(LivePreviewItemProperty, value)
        End Set
    End Property

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        Dim objRow As DataGridRow = TryCast(ContainerFromElement(TryCast(e.OriginalSource, DependencyObject)), DataGridRow)
        LivePreviewItem = If(objRow Is Nothing, Nothing, objRow.Item)
    End Sub

    Protected Overrides Sub OnMouseLeave(e As MouseEventArgs)
        MyBase.OnMouseLeave(e)
        LivePreviewItem = Nothing
    End Sub

End Class
