Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' A ComboBox whose LivePreviewItem is the item highlighted in the open drop-down list, by mouse
''' or keys, and Nothing while none is or the list is closed.
''' </summary>
Public Class LivePreviewComboBox
    Inherits ComboBox

    Public Shared ReadOnly LivePreviewItemProperty As DependencyProperty = DependencyProperty.Register("LivePreviewItem", GetType(Object), GetType(LivePreviewComboBox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

    Public Property LivePreviewItem As Object
        Get
            Return GetValue(LivePreviewItemProperty)
        End Get
        Set(value As Object)
            SetValue(LivePreviewItemProperty, value)
        End Set
    End Property

    Protected Overrides Function GetContainerForItemOverride() As DependencyObject
        Return New LivePreviewComboBoxItem
    End Function

    Protected Overrides Sub OnDropDownClosed(e As EventArgs)
        MyBase.OnDropDownClosed(e)
        LivePreviewItem = Nothing
    End Sub

    ''' <summary>
    ''' Tells its combo box when it is highlighted or loses the highlight.
    ''' </summary>
    Private Class LivePreviewComboBoxItem
        Inherits ComboBoxItem

        Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
            If e.Property IsNot IsHighlightedProperty Then Return
            Dim objComboBox As LivePreviewComboBox = TryCast(ItemsControlFromItemContainer(Me), LivePreviewComboBox)
            If objComboBox Is Nothing OrElse Not objComboBox.IsDropDownOpen Then Return
            Dim objItem As Object = objComboBox.ItemContainerGenerator.ItemFromContainer(Me)
            If IsHighlighted Then
                objComboBox.LivePreviewItem = objItem
            ElseIf objComboBox.LivePreviewItem Is objItem Then
                objComboBox.LivePreviewItem = Nothing
            End If
        End Sub
    End Class

End Class
