' Backs an integer up-down control. A new Value is reported, marked dirty and passed to a
' grid-building function from PassThroughObject, which refreshes the help screen. Setting the
' current value again goes to HandleEnter, which accepts only when the value is dirty or still the
' default. ExecuteAccept stores the number as text in Alternatives(0) and clears the dirty flag.
Imports DBController

Public Class UpDownTextViewModel
    Inherits MeasuredUserControlViewModel

    Private _Value As Integer = 0
    Private _IsDirty As Boolean = True

    Public Property Value As Integer
        Get
            Return _Value
        End Get

        Set(value As Integer)
            If _Value <> value Then
                _Value = value
                OnPropertyChanged(NameOf(Value))
                _IsDirty = True
                IsDefaultChoice = False
                OnChoiceChanged(Parameter)
                CalculateForHelp()
            Else
                HandleEnter()
            End If

        End Set
    End Property

    Public Sub New(objParameter As clsParameter)
        MyBase.New(objParameter)
        If Not Choice Is Nothing Then
            ' This goes through the setter. A stored "0" equals the initial field, so HandleEnter
            ' runs and, with _IsDirty still True, accepts at once. Any other number runs the
            ' change path and the help calculation instead.
            Value = CInt(Choice.Value)
        End If

    End Sub

    Private Sub HandleEnter()
        If _IsDirty OrElse IsDefaultChoice Then
            OnChoiceChanged(Parameter)
            If AcceptCommand.CanExecute(Nothing) Then
                AcceptCommand.Execute(Nothing)
            End If
        End If
    End Sub

    Private Sub CalculateForHelp()
        Try
            Dim objResult As clsFault

            ' Uses the Integer overload when its key is present, otherwise the Decimal one with
            ' Value widened. A missing key or a failed call ends in the message box.
            If Parameter.PassThroughObject.ContainsKey("pCreateGridInAlternative#Func(Of Integer, clsAlternative, clsFault)") Then
                objResult = DirectCast(Parameter.PassThroughObject("pCreateGridInAlternative#Func(Of Integer, clsAlternative, clsFault)"), Func(Of Integer, clsAlternative, clsFault)).Invoke(Value, Choice)
            Else
                objResult = DirectCast(Parameter.PassThroughObject("pCreateGridInAlternative#Func(Of Decimal, clsAlternative, clsFault)"), Func(Of Decimal, clsAlternative, clsFault)).Invoke(Value, Choice)
            End If
            If Not objResult.isOK Then Return

            OnRequestNewHelpScreen(Choice)

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Protected Overrides Function CanExecuteAccept(param As Object) As Boolean
        Return True
    End Function

    Protected Overrides Sub ExecuteAccept(parm As Object)
        ' After an accept, repeating the same value no longer accepts again until the value
        ' changes or the choice is the default.
        _IsDirty = False
        IsDefaultChoice = False
        Choice = Alternatives(0)
        Choice.Value = Value.ToString()
        OnChoiceMade()
    End Sub

End Class
