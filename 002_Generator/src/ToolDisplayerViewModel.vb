Imports DBController
Public Class ToolDisplayerViewModel
    Inherits HelpScreenViewModel

    Private _HeaderText As String
    Private _MainText As String
    Private _HolderDrawingFileName As String = ""
    Private _InsertDrawingFileName As String = ""
    Private _HolderPictureFileName As String = ""
    Private _InsertPictureFileName As String = ""
    Private _HolderDimensions As DataTableEnhanced
    Private _InsertDimensions As DataTableEnhanced
    Private _SpareParts As DataTableEnhanced
    Private _Details As DataTableEnhanced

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

    Public ReadOnly Property HolderDrawingFileName As String
        Get
            Return _HolderDrawingFileName
        End Get
    End Property

    Public ReadOnly Property InsertDrawingFileName As String
        Get
            Return _InsertDrawingFileName
        End Get
    End Property

    Public ReadOnly Property HolderPictureFileName As String
        Get
            Return _HolderPictureFileName
        End Get
    End Property
    Public ReadOnly Property InsertPictureFileName As String
        Get
            Return _InsertPictureFileName
        End Get
    End Property

    Public ReadOnly Property HolderDimensions As DataTableEnhanced
        Get
            Return _HolderDimensions
        End Get
    End Property

    Public ReadOnly Property InsertDimensions As DataTableEnhanced
        Get
            Return _InsertDimensions
        End Get
    End Property

    Public ReadOnly Property SpareParts As DataTableEnhanced
        Get
            Return _SpareParts
        End Get
    End Property

    Public ReadOnly Property Details As DataTableEnhanced
        Get
            Return _Details
        End Get
    End Property

    Public ReadOnly Property IsPictureVisible As Boolean
        Get
            ' The picture area shows if either the holder or the insert picture name is non-empty.
            Return Not String.IsNullOrEmpty(_HolderPictureFileName) OrElse Not String.IsNullOrEmpty(_InsertPictureFileName)
        End Get
    End Property

    Public ReadOnly Property IsSparePartsVisible As Boolean
        Get
            ' Spare parts show whenever a table is passed, even an empty one.
            Return _SpareParts IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Passes the private label to the base view model; every text, file name and table stays unset
    ''' until a call to Set succeeds.
    ''' </summary>
    Public Sub New(objPrivateLabel As DBController.clsEnums.enmPrivateLabel)
        MyBase.New(objPrivateLabel)
    End Sub

    ''' <summary>
    ''' Replaces the whole display in one call. For example, if only objInsertDrawingFileName is
    ''' non-empty, the check below passes and all ten values are stored. If only the two picture
    ''' names and the tables are given, it returns False and raises no change notification.
    ''' </summary>
    Public Function [Set](objHeaderText As String, objMainText As String, objHolderDrawingFileName As String, objInsertDrawingFileName As String,
                          objHolderPictureFileName As String, objInsertPictureFileName As String, objHolderDimensions As DataTableEnhanced, objInsertDimensions As DataTableEnhanced, objSpareParts As DataTableEnhanced, objDetails As DataTableEnhanced) As Boolean
        ' Returns False and keeps the old content when the header, main text and both drawing
        ' names are all empty. Pictures and tables alone do not count as content.
        If String.IsNullOrEmpty(objHeaderText) AndAlso String.IsNullOrEmpty(objMainText) _
                        AndAlso String.IsNullOrEmpty(objHolderDrawingFileName) AndAlso String.IsNullOrEmpty(objInsertDrawingFileName) Then Return False

        ' Every field is overwritten unconditionally, so a Nothing table or an empty picture name
        ' clears the earlier value; passing Nothing for objSpareParts after a table was shown
        ' makes IsSparePartsVisible False.
        _HeaderText = objHeaderText
        _MainText = objMainText
        _HolderDrawingFileName = objHolderDrawingFileName
        _InsertDrawingFileName = objInsertDrawingFileName
        _HolderPictureFileName = objHolderPictureFileName
        _InsertPictureFileName = objInsertPictureFileName
        ' Tables are stored as the references passed in, so later changes the caller makes to them
        ' show through these properties.
        _HolderDimensions = objHolderDimensions
        _InsertDimensions = objInsertDimensions
        _SpareParts = objSpareParts
        _Details = objDetails

        ' A single refresh covers every property, including the computed visibility flags.
        OnPropertyChanged("")
        ' True is returned only after the change notification, so by then listeners have already
        ' been told about the new content.
        Return True
    End Function

End Class
