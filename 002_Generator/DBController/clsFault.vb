''' <summary>
''' The result of a call. A new fault is OK; any other severity is not.
''' </summary>
Public Class clsFault
#Region "Properties"
    Public Property Severity As clsEnums.enmFaultSeverity = clsEnums.enmFaultSeverity.OK
    Public Property Number As Integer
    Public Property Message As String = ""
    Public Property Action As String = ""
    Public Property LoggedAlertID As Integer
    Public Property Ident As String = ""

    Public ReadOnly Property isOK As Boolean
        Get
            ' Comment counts as not OK, as Error does.
            Return Severity = clsEnums.enmFaultSeverity.OK
        End Get
    End Property

    Public ReadOnly Property StringForMessageBox As String
        Get
            ' LoggedAlertID stays 0 unless a caller sets it, because neither constructor assigns
            ' it.
            Return Message & vbCrLf & Action & vbCrLf & "Fault No: " & Number & vbCrLf & "Record No: " & LoggedAlertID & vbCrLf & Ident
        End Get
    End Property
#End Region

    ''' <summary>
    ''' The defaults are severity OK, empty texts and zero numbers. LogInByNamePwd and GetByCode
    ''' return this form on success.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal pSeverity As clsEnums.enmFaultSeverity, ByVal pNumber As Integer, ByVal pMessage As String, ByVal pAction As String, ByVal pIdent As String)
        Severity = pSeverity
        Number = pNumber
        Message = pMessage
        Action = pAction
        Ident = pIdent
    End Sub
End Class
