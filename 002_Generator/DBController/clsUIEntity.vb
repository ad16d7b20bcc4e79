''' <summary>
''' A text, link or picture of the user interface. Designation and Instance form a dotted tree,
''' e.g. the children of "Settings.Help.1" instance 2 have the designation "Settings.Help.1.2".
''' </summary>
Public Class clsUIEntity
#Region "Properties"
    Public Property Designation As String = ""
    Public Property Instance As Integer
    Public Property Link As String = ""
    ''' <summary>
    ''' XML for banners, the words "disabled" and "newsection" for menu entries.
    ''' </summary>
    Public Property ExtraInfo As String = ""
    Public Property TextLocalized As String = ""
    Public Property LinkLocalized As String = ""
    Public Property FileNameLocalized As String = ""
#End Region
End Class

Public Class clsUIEntityCol
    Inherits List(Of clsUIEntity)
End Class
