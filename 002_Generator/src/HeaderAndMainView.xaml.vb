''' <summary>
''' Adds no members or handlers of its own; the class body is empty.
''' </summary>
Public Class HeaderAndMainView
End Class
