' The spinner gets focus on load, and an unshifted Tab pushes its value to the bound source.
Imports System.Windows
Imports System.Windows.Input

Partial Public Class UpDownTextView
    Private Sub UpDownTextView_Loaded(sender As Object, e As RoutedEventArgs)
        nud.Focus()
    End Sub
    Private Sub nud_KeyDown(sender As Object, e As KeyEventArgs) Handles nud.KeyDown
        If e.Key = Key.Tab Then
            If Not (Keyboard.IsKeyDown(Key.LeftShift) OrElse Keyboard.IsKeyDown(Key.RightShift)) Then
                ' Shift+Tab skips this push; the sender must be a ScrollBar with a Value binding,
                ' or the cast or call fails.
                CType(sender, Controls.Primitives.ScrollBar).GetBindingExpression(Controls.Primitives.RangeBase.ValueProperty).UpdateSource()
            End If

        End If
    End Sub

End Class
