' Focuses CuttingSpeedIUD on load, and commits RPMIUD's bound value to its source when Tab moves
' forward out of it.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class CuttingSpeedView

    Private Sub CuttingSpeedView_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        CuttingSpeedIUD.Focus()
    End Sub

    Private Sub RPMIUD_KeyDown(sender As Object, e As KeyEventArgs) Handles RPMIUD.KeyDown
        ' Shift+Tab skips the commit, leaving backward moves to the binding's normal update
        ' trigger.
        If e.Key = Key.Tab AndAlso Not Keyboard.IsKeyDown(Key.LeftShift) AndAlso Not Keyboard.IsKeyDown(Key.RightShift) Then
            DirectCast(sender, ScrollBar).GetBindingExpression(RangeBase.ValueProperty).UpdateSource()
        End If
    End Sub

End Class
