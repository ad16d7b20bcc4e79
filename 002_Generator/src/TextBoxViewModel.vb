' Backs a free-text entry. Every change to Text is reported and then accepted as soon as the text
' is non-empty. ExecuteAccept writes the text into the Choice and sets its ID to -1, taking
' Alternatives(1) when there is no Choice yet.
Imports System.ComponentModel
Imports DBController

Public Class TextBoxViewModel
    Inherits MeasuredUserControlViewModel

    Private _Text As String
    Private _ExtraText As String
    Private _bolIsNew As Boolean = True

    Public Property Text As String
        Get
            Return _Text
        End Get
        Set(value As String)
            ' Retyping the same text is ignored, unless the choice is still the default, in which
            ' case the repeat confirms it.
            If _Text = value AndAlso Not IsDefaultChoice Then Return

            _Text = value
            OnPropertyChanged(NameOf(Text))
            IsDefaultChoice = False
            OnChoiceChanged(Parameter)

            If AcceptCommand.CanExecute(Nothing) Then
                AcceptCommand.Execute(Nothing)
            End If
        End Set
    End Property

    Public ReadOnly Property ExtraText As String
        Get
            Return _ExtraText
        End Get
    End Property

    Public ReadOnly Property IsExtraTextVisible As Boolean
        Get
            Return Not String.IsNullOrEmpty(ExtraText)
        End Get
    End Property

    Public Property bolIsNew As Boolean
        Get
            Return _bolIsNew
        End Get
        Set(value As Boolean)
            ' Once False, this flag stays False.
            If value = False Then
                _bolIsNew = value
            End If
        End Set
    End Property


    Public Sub New(objParameter As clsParameter)
        MyBase.New(objParameter)
        ' Restores an earlier text through the field, which avoids the setter's notification and
        ' automatic accept.
        If Not Choice Is Nothing Then
            _Text = Choice.Value
        End If
        _ExtraText = objParameter.ExtraText
    End Sub

    Protected Overrides Function CanExecuteAccept(param As Object) As Boolean
        Return Not String.IsNullOrEmpty(Text)
    End Function

    Protected Overrides Sub ExecuteAccept(parm As Object)
        If Choice Is Nothing Then
            ' Indexes the second alternative, so the collection needs at least two entries here.
            Choice = Alternatives(1)
        End If
        Choice.ID = -1
        Choice.Value = Text

        OnChoiceMade()
    End Sub

End Class
