''' <summary>
''' Copies one tooling system's localized picture, header and main text for display. A header ending
''' in ".png" or ".jpg", in any case, goes to HeaderImage and otherwise to HeaderText, so only one
''' of them is set; for example, "Top.PNG" becomes HeaderImage.
''' </summary>
Public Class ToolingSystemViewModel
    Public Property ToolingSystem As DBController.clsEnums.enmToolingSystem
    Public Property Image As String
    Public Property HeaderText As String
    Public Property HeaderImage As String
    Public Property MainText As String

    Public Sub New(objToolingSystem As DBController.clsToolingSystem)
        With objToolingSystem
            ToolingSystem = .ToolingSystem
            Image = .PictureFileNameLocalized
            If .HeaderTextLocalized.ToLower.EndsWith(".png") OrElse .HeaderTextLocalized.ToLower.EndsWith(".jpg") Then
                HeaderImage = .HeaderTextLocalized
            Else
                HeaderText = .HeaderTextLocalized
            End If
            MainText = .MainTextLocalized
        End With

    End Sub
End Class
