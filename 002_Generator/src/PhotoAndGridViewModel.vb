' Holds the content of a help screen that combines a header, a main text, a picture and a grid.
' Set replaces all four at once and refreshes the bindings. MainText fills a "{0}" placeholder
' with the grid's row count on every read, so the shown count follows the grid.
Imports DBController

Public Class PhotoAndGridViewModel
    Inherits HelpScreenViewModel

    Private _HeaderText As String
    Private _MainText As String
    ''' <summary>
    ''' Starts empty rather than Nothing, but Set may still store Nothing here.
    ''' </summary>
    Private _PictureFileName As String = ""
    Private _HelpDisplayGridData As DBController.DataTableEnhanced


    ReadOnly Property HeaderText() As String
        Get
            Return _HeaderText
        End Get
    End Property

    ReadOnly Property MainText() As String
        Get
            ' Recomputed on every read. For example, "{0} grades" with 12 grid rows becomes
            ' "12 grades". Without a grid the text is returned as it is.
            If _HelpDisplayGridData Is Nothing Then Return _MainText
            Return _MainText.Replace("{0}", _HelpDisplayGridData.Rows.Count.ToString)
        End Get
    End Property

    ReadOnly Property PictureFileName() As String
        Get
            Return _PictureFileName
        End Get
    End Property

    ReadOnly Property HelpDisplayGridData() As DBController.DataTableEnhanced
        Get
            Return _HelpDisplayGridData
        End Get
    End Property


    Public Sub New(objPrivateLabel As DBController.clsEnums.enmPrivateLabel)
        MyBase.New(objPrivateLabel)
    End Sub

    ''' <summary>
    ''' Rejects the call only when all four arguments are empty or Nothing. Any single value is
    ''' enough, and the others are stored as given.
    ''' </summary>
    Public Function [Set](objHeaderText As String, objMainText As String, objPictureFileName As String, objHelpDisplayGridData As DBController.DataTableEnhanced) As Boolean
        If String.IsNullOrEmpty(objHeaderText) AndAlso String.IsNullOrEmpty(objMainText) AndAlso String.IsNullOrEmpty(objPictureFileName) AndAlso objHelpDisplayGridData Is Nothing Then
            Return False
        End If

        _HeaderText = objHeaderText
        _MainText = objMainText
        _PictureFileName = objPictureFileName
        _HelpDisplayGridData = objHelpDisplayGridData

        ' An empty property name signals WPF bindings that every property changed, including the
        ' derived MainText.
        MyBase.OnPropertyChanged("")

        Return True
    End Function

End Class
