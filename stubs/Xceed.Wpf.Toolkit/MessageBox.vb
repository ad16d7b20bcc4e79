' Stand-in for the Xceed WPF toolkit, a library that no package registry here serves. Its
' message box hands on to the WPF message box.
Imports System.Windows

Public NotInheritable Class MessageBox

    Private Sub New()
    End Sub

    Public Shared Function Show(strText As String, strCaption As String, enmButton As MessageBoxButton, enmIcon As MessageBoxImage) As MessageBoxResult
        Return System.Windows.MessageBox.Show(strText, strCaption, enmButton, enmIcon)
    End Function

End Class
