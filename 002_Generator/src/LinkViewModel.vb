' Builds one banner link from a UI entity, taking alignment and font size from XML held in the
' entity's ExtraInfo text.
Imports System.Xml.Serialization

Public Class LinkViewModel
    Public Property Text As String
    Public Property Url As String
    Public Property Image As String
    Public Property ImageHeight As Integer = 0
    Public Property Alignment As Alignment = Alignment.Left
    Public Property FontSize As String
    Public Property IsMenu As Boolean = False

    Class ExtraInfo
        Public Property Alignment As Alignment
        Public Property FontSize As String
    End Class

    Public Sub New(objUIEntity As DBController.clsUIEntity)
        With objUIEntity
            Dim Ser = New XmlSerializer(GetType(LinkViewModel.ExtraInfo))
            Dim StrReader = New System.IO.StringReader(.ExtraInfo)

            ' ExtraInfo must hold XML matching the nested ExtraInfo class; malformed XML makes
            ' Deserialize throw.
            Dim objExtraInfo = DirectCast(Ser.Deserialize(StrReader), LinkViewModel.ExtraInfo)

            Text = .TextLocalized
            Url = .LinkLocalized
            Image = .FileNameLocalized
            Alignment = objExtraInfo.Alignment
            ' A missing FontSize element leaves Nothing, which is stored as "0".
            FontSize = If(objExtraInfo.FontSize, "0")
            IsMenu = Url.Contains("Menu")
        End With

        ' An image takes precedence: when a localized file name exists, the text is blanked.
        If Not String.IsNullOrEmpty(Image) Then Text = ""
    End Sub

End Class
