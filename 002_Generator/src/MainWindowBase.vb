' Links the window to its view model once it is initialized: a close request closes the window,
' and a navigation request opens a web address or a help file through the shell.
Option Explicit On
Option Strict On

Imports System.Windows
Public Class MainWindowBase
    Inherits Window

    Public Sub New()
    End Sub

    Private Sub MainWindowBase_Initialized(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Initialized
        ' The ViewModel must already be set when Initialized fires, because both handlers are
        ' attached to it here.
        AddHandler ViewModel.RequestClose, Sub() Me.Close()

        AddHandler ViewModel.RequestNavigateUrl, AddressOf MainWindowBase_RequestNavigateUrl
    End Sub

    Protected Sub MainWindowBase_RequestNavigateUrl(ByVal sender As Object, ByVal e As RequestNavigateUrlEventArgs)
        If Not String.IsNullOrEmpty(e.Url) Then

            Dim msMessage As String = ""

            If e.Url.ToLower.StartsWith("http") Then
                ' This will catch a URL that starts with any variation of "http".
                msMessage = e.Url
            Else
                ' A relative name is joined to the help location with a backslash, so "guide.pdf"
                ' becomes the help location followed by "\guide.pdf".
                msMessage = Helpers.GetHelpLocation() + "\" + e.Url
            End If

            Try
                Process.Start(msMessage)

            Catch ex As Exception
                ' A failed start shows its message to the user instead of propagating the
                ' exception.
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)

            End Try

        End If
    End Sub

End Class
