Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class TextBoxView
    Inherits UserControl


    Private Sub TextBoxView_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' DataContext must be a TextBoxViewModel or the cast throws.
        With DirectCast(Me.DataContext, TextBoxViewModel)
            ' The flag is cleared on first load, so a later reload with the same view model will
            ' not steal focus again.
            If .bolIsNew Then
                .bolIsNew = False
                txt.Focus()
                txt.SelectAll()
            End If
        End With
    End Sub

    Private Sub txt_KeyDown(sender As Object, e As KeyEventArgs) Handles txt.KeyDown
        ' Text otherwise commits only on lost focus.
        If e.Key = Key.Enter Then
            ' Make sure the binding is updated, since we're treating the enter as a tab.  We need to make sure the value is commited
            Dim be As System.Windows.Data.BindingExpression = DirectCast(sender, TextBox).GetBindingExpression(TextBox.TextProperty)
            be.UpdateSource()
        End If
    End Sub

End Class
