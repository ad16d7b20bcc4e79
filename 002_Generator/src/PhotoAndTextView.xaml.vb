''' <summary>
''' Declares no members, so the view has no code-behind behaviour.
''' </summary>
Public Class PhotoAndTextView

End Class
