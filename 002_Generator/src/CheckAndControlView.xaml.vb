''' <summary>
''' Drives focus through a check-and-value view. The Loaded handler focuses chk, and checking chk
''' moves focus to nud if it is enabled, or else to txt. Enter or an unshifted Tab in chk or txt
''' runs the view model's HandleEnterCommand. Typing into txt is limited to numeric input.
''' </summary>
Public Class CheckAndControlView

    Private Sub CheckAndControlView_Loaded(sender As Object, e As RoutedEventArgs)
        chk.Focus()
    End Sub

    Private Sub chk_KeyDown(sender As Object, e As KeyEventArgs) Handles chk.KeyDown
        If e.Key = Key.Enter OrElse (e.Key = Key.Tab AndAlso Not Keyboard.IsKeyDown(Key.LeftShift) AndAlso Not Keyboard.IsKeyDown(Key.RightShift)) Then
            DirectCast(DataContext, CheckAndControlViewModel).HandleEnterCommand.Execute(Nothing)
        End If

    End Sub

    Private Sub chk_Checked(sender As Object, e As RoutedEventArgs) Handles chk.Checked
        If nud.IsEnabled Then
            nud.Focus()
        Else
            txt.Focus()
        End If

    End Sub


    Private Sub txt_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles txt.PreviewKeyDown
        If e.Key = Key.Space Then
            ' Space is blocked at key level so no blank can enter the number.
            e.Handled = True
        End If
    End Sub

    Private Sub txt_KeyDown(sender As Object, e As KeyEventArgs) Handles txt.KeyDown
        If e.Key = Key.Enter OrElse (e.Key = Key.Tab AndAlso Not Keyboard.IsKeyDown(Key.LeftShift) AndAlso Not Keyboard.IsKeyDown(Key.RightShift)) Then
            DirectCast(DataContext, CheckAndControlViewModel).HandleEnterCommand.Execute(Nothing)
        End If

    End Sub

    Private Sub txt_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles txt.PreviewTextInput
        ' Commas and dots are removed before the test, so they pass anywhere: "1,5" plus "2"
        ' checks "152" and is kept, while plus "a" checks "15a" and is rejected.
        If Not IsNumeric((txt.Text + e.Text).Replace(",", "").Replace(".", "")) Then e.Handled = True
    End Sub

End Class
