Imports System.Windows.Controls
Imports System.Windows.Input
Imports CustomControls
Imports DBController

Partial Public Class RadialPassesView
    'In regards to the combobox, mouse and keys operate differently than expected
    'The mouse will do nothing if hovering over a combobox item if the item is implemented using a 
    ' template (a lot of extra work).  Therefore, watch for the mouse going up and setting the value 
    ' We're handling key down process differently because we don't to set the value on an up.  Setting
    ' the value during the down resets the intellisense and we can type past the end of the string.
    ' In regards to key navigation up/down, they work as expected using the keyboard
    ' In regards to the textbox.  Treat enter as a tab.  

    Private Sub txt_KeyDown(sender As Object, e As KeyEventArgs) Handles txt.KeyDown
        ' Text commits on lost focus by default, so Enter pushes it at once.
        If e.Key = Key.Enter Then
            ' Make sure the binding is updated, since we're treating the enter as a tab.  We need to make sure the value is commited
            Dim be As System.Windows.Data.BindingExpression = DirectCast(sender, TextBox).GetBindingExpression(TextBox.TextProperty)
            be.UpdateSource()
        End If
    End Sub

    ''' <summary>
    ''' This also fires when the bound SelectedAlternative changes from code, so focus can jump to
    ''' txt without user input.
    ''' </summary>
    Private Sub cbo_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbo.SelectionChanged
        'Once the selection changes, move to the next textbox
        txt.Focus()
    End Sub

    Private Sub cbo_ComboBoxItem_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        'Account for the combobox not set to Editable=true.  We're handling the key down for the enter
        ' because we don't want to set it on a key-up.  If it is set on the up, the Intellesense resets and
        ' we won't be able to scroll past the extact match
        If cbo.IsDropDownOpen AndAlso e.Key = Key.Enter Then
            ' The cast requires Alternatives to hold clsAlternative items; any other item type
            ' throws.
            cbo.SelectedItem = DirectCast(DirectCast(sender, ComboBoxItem).Content, clsAlternative)
            cbo.IsDropDownOpen = False
            ' Marking the key handled keeps the combo box from also acting on this Enter.
            e.Handled = True
        End If
    End Sub

    Private Sub cbo_ComboBoxItem_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' The cast and selection here follow the same rule as the Enter handler.
        cbo.SelectedItem = DirectCast(DirectCast(sender, ComboBoxItem).Content, clsAlternative)
        cbo.IsDropDownOpen = False
        e.Handled = True
    End Sub

End Class
