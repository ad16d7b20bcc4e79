Public Class UserControls

    Private Sub textBox_TextChanged(sender As Object, e As TextChangedEventArgs)

        Dim tbox As TextBox = CType(sender, TextBox)
        ' Assumes the TextBox lives in a ScrollBar template. Its text is compared with that
        ' ScrollBar's Value.
        Dim objScrollBar As Primitives.ScrollBar = CType(tbox.TemplatedParent, Primitives.ScrollBar)

        'Fehler ausschliessen!
        Dim intValue As Integer
        ' Text that is not an integer is cleared. Empty text is left alone.
        If Not String.IsNullOrEmpty(tbox.Text) AndAlso Not Integer.TryParse(tbox.Text, intValue) Then
            tbox.Text = ""
        End If

        If tbox.Text <> objScrollBar.Value.ToString Then
            Dim bIn = tbox.GetBindingExpression(TextBox.TextProperty)
            bIn.UpdateSource()

            ' If the binding rejects a value, the text falls back to the current source value.
            If bIn.HasError Then
                bIn.UpdateTarget()
            End If
        End If
    End Sub

    Private Sub textBox_KeyDown(sender As Object, e As KeyEventArgs)

        If e.Key = Key.Enter Then
            Dim bIn = CType(sender, TextBox).GetBindingExpression(TextBox.TextProperty)
            bIn.UpdateSource()
        End If

    End Sub

    Private Sub scrollBar_GotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        ' Focus given to the up-down itself goes on to its text box.
        If e.NewFocus Is sender Then CType(CType(sender, Primitives.ScrollBar).Template.FindName("textBox", sender), TextBox).Focus()
    End Sub

    ''' <summary>
    ''' Wizard rows: focus entering or leaving a row runs its view model's focus command. A row
    ''' already taken off its page holds no view model and is skipped.
    ''' </summary>
    Private Sub row_GotFocus(sender As Object, e As RoutedEventArgs)
        Dim objRow As UserControlViewModel = TryCast(CType(sender, FrameworkElement).DataContext, UserControlViewModel)
        If objRow IsNot Nothing Then objRow.GotFocusCommand.Execute(Nothing)
    End Sub

    Private Sub row_LostFocus(sender As Object, e As RoutedEventArgs)
        Dim objRow As UserControlViewModel = TryCast(CType(sender, FrameworkElement).DataContext, UserControlViewModel)
        If objRow IsNot Nothing Then objRow.LostFocusCommand.Execute(Nothing)
    End Sub

End Class
