' Holds the header and main text pair for a help screen; Set replaces both together and refreshes
' every binding at once.
Imports DBController

Public Class HeaderAndMainViewModel
    Inherits HelpScreenViewModel

    Private _HeaderText As String
    Private _MainText As String


    ReadOnly Property HeaderText As String
        Get
            Return _HeaderText
        End Get
    End Property

    ReadOnly Property MainText As String
        Get
            Return _MainText
        End Get
    End Property

    Public Sub New(objPrivateLabel As DBController.clsEnums.enmPrivateLabel)
        MyBase.New(objPrivateLabel)
    End Sub

    ''' <summary>
    ''' Rejects the call only when both texts are null or empty; otherwise both are stored as given,
    ''' so one of them may be Nothing.
    ''' </summary>
    Public Function [Set](objHeaderText As String, objMainText As String) As Boolean
        If String.IsNullOrEmpty(objHeaderText) AndAlso String.IsNullOrEmpty(objMainText) Then
            Return False
        End If

        _HeaderText = objHeaderText
        _MainText = objMainText

        MyBase.OnPropertyChanged("")

        Return True
    End Function
End Class
