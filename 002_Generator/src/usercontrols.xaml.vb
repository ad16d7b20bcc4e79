Public Class UserControls

    Private Sub textBox_TextChanged(sender As Object, e As TextChangedEventArgs)

        Dim tbox As TextBox = CType(sender, TextBox)
        ' Assumes the TextBox lives in a ScrollBar template. Its text is compared with that
        ' ScrollBar's Value.
        Dim sd As Primitives.ScrollBar = CType(tbox.TemplatedParent, Primitives.ScrollBar)

        'Fehler ausschliessen!
        Dim plzVal As Integer
        ' Text that is not an integer is cleared. Empty text is left alone.
        If Not String.IsNullOrEmpty(tbox.Text) AndAlso Not Integer.TryParse(tbox.Text, plzVal) Then
            tbox.Text = ""
        End If

        If tbox.Text <> sd.Value.ToString Then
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


End Class
