''' <summary>
''' Handles keys and mouse for a chamfer entry view. Enter in txt1 moves focus to txt3, and Enter or
''' an unshifted Tab in txt3 runs the view model's HandleEnterCommand. Choosing a cbo drop-down item
''' by Enter or left click makes it the selection, closes the list and sends focus back to txt1.
''' </summary>
Public Class ChamferView

    Private Sub txt1_KeyDown(sender As Object, e As KeyEventArgs) Handles txt1.KeyDown
        If e.Key = Key.Enter Then
            txt3.Focus()
        End If

    End Sub

    Private Sub txt3_KeyDown(sender As Object, e As KeyEventArgs) Handles txt3.KeyDown
        ' Tab counts only when neither Shift key is down, so Shift+Tab still moves back without
        ' running the command.
        If e.Key = Key.Enter OrElse (e.Key = Key.Tab AndAlso Not Keyboard.IsKeyDown(Key.LeftShift) AndAlso Not Keyboard.IsKeyDown(Key.RightShift)) Then
            CType(DataContext, ChamferViewModel).HandleEnterCommand.Execute(Nothing)
        End If

    End Sub

#Region "Tastatur-Eingabe für Combobox"

    Private Sub cbo_ComboBoxItem_PreviewKeyDown(sender As Object, e As KeyEventArgs)

        With cbo
            If .IsDropDownOpen AndAlso e.Key = Key.Enter Then
                ' The casts expect each list item to hold a DBController.clsAlternative; any other
                ' content makes CType throw.
                .SelectedItem = CType(CType(sender, ComboBoxItem).Content, DBController.clsAlternative)
                .IsDropDownOpen = False

                'Fokus zurücksetzen
                txt1.Focus()

                e.Handled = True
            End If
        End With

    End Sub

    Private Sub cbo_ComboBoxItem_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)

        With cbo
            .SelectedItem = CType(CType(sender, ComboBoxItem).Content, DBController.clsAlternative)
            .IsDropDownOpen = False

            'Fokus zurücksetzen
            txt1.Focus()

            e.Handled = True
        End With

    End Sub

#End Region

End Class
