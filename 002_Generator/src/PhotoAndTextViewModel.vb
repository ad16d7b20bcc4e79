' Holds the header, main text and picture file name shown in a help panel. Set replaces all three
' together and notifies every binding.
Imports DBController

Public Class PhotoAndTextViewModel
    Inherits HelpScreenViewModel

#Region " Variables... "

    Private _HeaderText As String
    Private _MainText As String
    Private _PictureFileName As String = ""

#End Region

#Region " Properties... "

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

#End Region

#Region " CTOR & methods... "

    Public Sub New(objPrivateLabel As clsEnums.enmPrivateLabel)
        MyBase.New(objPrivateLabel)
    End Sub

    ''' <summary>
    ''' Set values.
    ''' </summary>
    ''' <param name="objHeaderText"></param>
    ''' <param name="objMainText"></param>
    ''' <param name="objPictureFileName"></param>
    ''' <returns></returns>
    Public Function [Set](objHeaderText As String, objMainText As String, objPictureFileName As String) As Boolean
        ' When all three inputs are empty, the old content is kept and False tells the caller
        ' nothing was shown. Otherwise all three are replaced, even ones passed empty.
        If String.IsNullOrEmpty(objHeaderText) AndAlso String.IsNullOrEmpty(objMainText) AndAlso String.IsNullOrEmpty(objPictureFileName) Then
            Return False
        Else
            _HeaderText = objHeaderText
            _MainText = objMainText
            _PictureFileName = objPictureFileName
            ' An empty name refreshes every binding at once, since all three properties may have
            ' changed.
            OnPropertyChanged("")
            Return True
        End If
    End Function

#End Region

End Class
