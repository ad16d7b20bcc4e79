''' <summary>
''' The entries of a combo box; Key is what is stored, Text what is shown.
''' </summary>
Public Class clsComboList
    Inherits List(Of clsComboListMember)

    Public Function FindByKey(ByVal pKey As Object) As clsComboListMember
        Return Find(Function(objMember) CBool(objMember.Key = pKey))
    End Function
End Class

Public Class clsComboListMember
#Region "Properties"
    Public Property Key As Object
    Public Property Text As String
#End Region

    Public Sub New(ByVal pKey As Object, ByVal pText As String)
        Key = pKey
        Text = pText
    End Sub
End Class
