' Backs a pair of linked inputs, a cutting speed and a spindle speed. Each is computed from the
' other by conversion functions handed in through the parameter's pass-through objects. Setting
' either value stores it, recomputes the other and marks the choice dirty. Setting an unchanged
' value acts as Enter and commits. Accepting stores the cutting speed as text in the first
' alternative.
Imports DBController

Public Class CuttingSpeedViewModel

    Inherits UserControlViewModel

#Region " Variables... "

    Private _CuttingSpeedLabel As String
    Private _RPMLabel As String
    Private _CuttingSpeed As Integer = 0
    Private _RPM As Integer
    Private _ConvertToSpindleSpeed As Func(Of Decimal, Decimal)
    Private _ConvertToCuttingSpeed As Func(Of Decimal, Decimal)
    ''' <summary>
    ''' Starts True, so Enter can commit the stored speed before any edit.
    ''' </summary>
    Private _IsDirty As Boolean = True

#End Region

#Region " Properties... "

    Public ReadOnly Property CuttingSpeedLabel As String
        Get
            Return _CuttingSpeedLabel
        End Get
    End Property

    Public ReadOnly Property RPMLabel As String
        Get
            Return _RPMLabel
        End Get
    End Property


    Public Property CuttingSpeed As Integer
        Get
            Return _CuttingSpeed
        End Get
        Set(value As Integer)
            If _CuttingSpeed <> value Then
                _CuttingSpeed = value
                OnPropertyChanged("CuttingSpeed")
                ' The other value is written through its field, so the RPM setter does not convert
                ' back and loop. The Decimal result is narrowed to Integer, rounding to the
                ' nearest whole number with ties to even.
                _RPM = _ConvertToSpindleSpeed(value)
                OnPropertyChanged("RPM")
                IsDirty = True
                IsDefaultChoice = False
                OnChoiceChanged(Parameter)
            Else
                HandleEnter()
            End If
        End Set
    End Property

    Public Property RPM As Integer
        Get
            Return _RPM
        End Get
        Set(value As Integer)
            If _RPM <> value Then
                _RPM = value
                OnPropertyChanged("RPM")
                ' Mirror of the CuttingSpeed setter for the other direction.
                _CuttingSpeed = _ConvertToCuttingSpeed(value)
                OnPropertyChanged("CuttingSpeed")
                IsDirty = True
                IsDefaultChoice = False
                OnChoiceChanged(Parameter)
            Else
                HandleEnter()
            End If
        End Set
    End Property

    Private Property IsDirty As Boolean
        Get
            Return _IsDirty
        End Get
        Set(value As Boolean)
            _IsDirty = value
        End Set
    End Property

#End Region

#Region " CTOR & methods... "

    Public Sub New(objParameter As clsParameter)
        MyBase.New(objParameter)

        Try
            _CuttingSpeedLabel = objParameter.ExtraText.Split("#")(0)
            ' A missing label part is swallowed and leaves that label Nothing.
            _RPMLabel = objParameter.ExtraText.Split("#")(1)
        Catch ex As Exception

        End Try

        ' Both functions must be read before CuttingSpeed is set below, because that setter calls
        ' the spindle-speed conversion.
        _ConvertToSpindleSpeed = CType(objParameter.PassThroughObject("pConvertToSpindleSpeed#Func(Of Decimal, Decimal)"), Func(Of Decimal, Decimal))
        _ConvertToCuttingSpeed = CType(objParameter.PassThroughObject("pConvertToCuttingSpeed#Func(Of Decimal, Decimal)"), Func(Of Decimal, Decimal))

        If Choice IsNot Nothing Then
            ' A stored 0 equals the initial field, so it takes the HandleEnter branch. Accept then
            ' stays blocked, because CanExecuteAccept needs a speed above 0.
            CuttingSpeed = CType(Choice.Value, Integer)
        End If

    End Sub

    Private Sub HandleEnter()
        If IsDirty OrElse IsDefaultChoice Then
            '''' this is the Enter key on the [TextBox]
            OnChoiceChanged(Parameter)
            If Me.AcceptCommand.CanExecute(Nothing) Then Me.AcceptCommand.Execute(Nothing)
        End If
    End Sub

    Protected Overrides Function CanExecuteAccept(param As Object) As Boolean
        Return CuttingSpeed > 0
    End Function

    Protected Overrides Sub ExecuteAccept(parm As Object)
        IsDirty = False
        IsDefaultChoice = False
        ' The first alternative carries the value; for a speed of 180 its Value becomes "180".
        Choice = Alternatives(0)
        Choice.Value = CuttingSpeed.ToString
        OnChoiceMade()
    End Sub

#End Region

End Class
