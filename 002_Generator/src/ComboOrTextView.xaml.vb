''' <summary>
''' Focuses txt only on the first load of a new entry, then clears bolIsNew so later loads leave
''' focus alone; Enter writes txt to its source.
''' </summary>
Public Class ComboOrTextView
    Private Sub ComboOrTextView_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        With CType(DataContext, ComboOrTextViewModel)
            If .bolIsNew Then
                .bolIsNew = False
                txt.Focus()
            End If
        End With

    End Sub

    Private Sub txt_KeyDown(sender As Object, e As KeyEventArgs) Handles txt.KeyDown
        If e.Key = Key.Enter Then
            Dim bIn = CType(sender, TextBox).GetBindingExpression(TextBox.TextProperty)
            bIn.UpdateSource()
        End If

    End Sub

End Class
