''' <summary>
''' The validation messages of a view model, listed per property name.
''' </summary>
Public Class Errors
    Inherits Dictionary(Of String, List(Of String))

    Public ReadOnly Property HasErrors As Boolean
        Get
            Return Count > 0
        End Get
    End Property

    Public Sub ClearErrors(strPropertyName As String)
        Remove(strPropertyName)
    End Sub

    ''' <summary>
    ''' Errors go before the property's warnings, warnings after everything.
    ''' </summary>
    Public Sub AddError(strPropertyName As String, strMessage As String, bolIsWarning As Boolean)
        If Not ContainsKey(strPropertyName) Then Add(strPropertyName, New List(Of String))
        If bolIsWarning Then
            Me(strPropertyName).Add(strMessage)
        Else
            Me(strPropertyName).Insert(0, strMessage)
        End If
    End Sub

End Class
