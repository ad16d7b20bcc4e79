' XAML markup extension that returns translated text, computed once when the markup loads. Text is
' passed through Helpers.UITranslate and inserted at {0} in Format, then optionally upper-cased.
' For example, Format "{0}:" with ToUpper turns translation "Name" into "NAME:".
Imports System.Windows.Markup

Public Class UITranslateExtension
  Inherits MarkupExtension

  Public Property Text As String

  Public Property Format As String = "{0}"

  Public Property [ToUpper] As Boolean = False

  Public Sub New()

  End Sub

  Public Sub New(ByVal objText As String)
    Me.Text = objText
  End Sub

  Public Sub New(ByVal objText As String, objFormat As String, objToUpper As Boolean)
    Me.Text = objText
    Me.Format = objFormat
    Me.ToUpper = objToUpper
  End Sub

  Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
    Dim objTranslation As String = String.Format(Format, Helpers.UITranslate(Text))
    If Not Me.ToUpper Then
      Return objTranslation
    Else
      Return objTranslation.ToUpper
    End If

  End Function

End Class
