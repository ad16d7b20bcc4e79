''' <summary>
''' Holds help-screen content for one parameter. Set copies the header, main text and picture file
''' name from the first alternative whose ID is not 0, and takes the dimensions table from the
''' parameter's HelpDisplayGridData. It then raises one change notification with an empty name, so
''' bindings reread every property.
''' </summary>
Public Class ThreadDimensionsViewModel
    Inherits HelpScreenViewModel

    Private _HeaderText As String
    Private _MainText As String
    Private _PictureFileName As String = ""
    Private _Dimensions As DBController.DataTableEnhanced

    Public ReadOnly Property HeaderText As String
        Get
            Return _HeaderText
        End Get
    End Property

    Public ReadOnly Property MainText As String
        Get
            Return _MainText
        End Get
    End Property

    Public ReadOnly Property PictureFileName As String
        Get
            Return _PictureFileName
        End Get
    End Property

    Public ReadOnly Property Dimensions As DBController.DataTableEnhanced
        Get
            Return _Dimensions
        End Get
    End Property

    Public Sub New(objPrivateLabel As DBController.clsEnums.enmPrivateLabel)
        MyBase.New(objPrivateLabel)
    End Sub

    Public Sub [Set](objParameter As DBController.clsParameter, objGeneratedObject As DBController.GenLogic.GeneratedObject)
        ' SkipWhile drops only leading ID-0 entries, so IDs 0, 0, 5, 0 give 5. An empty list or a
        ' list of only zeros gives Nothing, and the earlier texts stay.
        Dim objAlternative As DBController.clsAlternative = objParameter.Alternatives.SkipWhile(Function(x) x.ID = 0).FirstOrDefault

        If objAlternative IsNot Nothing Then
            _HeaderText = objAlternative.HeaderText
            _MainText = objAlternative.MainText
            _PictureFileName = objAlternative.PictureFileName
        End If

        _Dimensions = objParameter.HelpDisplayGridData
        OnPropertyChanged("")
    End Sub

End Class
