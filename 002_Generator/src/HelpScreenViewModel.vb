Imports DBController

''' <summary>
''' Base for help panels. It holds the private label, which is None when none is given.
''' </summary>
Public MustInherit Class HelpScreenViewModel

    Inherits ViewModel

#Region " Variables... "

    Private _objPrivateLabel As clsEnums.enmPrivateLabel

#End Region

#Region " Properties... "

    Public ReadOnly Property PrivateLabel As clsEnums.enmPrivateLabel
        Get
            Return _objPrivateLabel
        End Get
    End Property

#End Region


#Region " CTOR... "

    Public Sub New()
        _objPrivateLabel = clsEnums.enmPrivateLabel.None
    End Sub

    Public Sub New(objPrivateLabel As clsEnums.enmPrivateLabel)
        _objPrivateLabel = objPrivateLabel
    End Sub

#End Region

End Class
