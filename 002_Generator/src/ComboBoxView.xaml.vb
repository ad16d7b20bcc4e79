''' <summary>
''' Lets a cbo drop-down item be picked by Enter or left click: its DBController.clsAlternative
''' content becomes the selection and the list closes.
''' </summary>
Public Class ComboBoxView


    Private Sub cbo_ComboBoxItem_PreviewKeyDown(sender As Object, e As KeyEventArgs)

        With cbo
            ' Enter counts only while the list is open; otherwise the key passes on.
            If .IsDropDownOpen AndAlso e.Key = Key.Enter Then
                .SelectedItem = CType(CType(sender, ComboBoxItem).Content, DBController.clsAlternative)
                .IsDropDownOpen = False

                e.Handled = True
            End If
        End With

    End Sub

    Private Sub cbo_ComboBoxItem_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)

        With cbo
            .SelectedItem = CType(CType(sender, ComboBoxItem).Content, DBController.clsAlternative)
            .IsDropDownOpen = False

            e.Handled = True
        End With

    End Sub

End Class
