' Backs a drop-down where picking an alternative immediately commits it as the choice. The
' constructor restores the stored choice by ID, or NullAlternative when there is none, and
' accepting needs a real pick.
Imports DBController

Public Class ComboBoxViewModel

    Inherits MeasuredUserControlViewModel

#Region " Variables... "
    Private _SelectedItem As clsAlternative = Nothing
    Private _LivePreviewItem As clsAlternative = Nothing
    Private _IsDropDownOpen As Boolean
    ''' <summary>
    ''' Starts True. The setter only lets it turn False, so once cleared it stays cleared.
    ''' </summary>
    Private _bolIsNew As Boolean = True

#End Region

#Region " Properties... "

    Public Property SelectedItem As clsAlternative
        Get
            Return _SelectedItem
        End Get
        Set(value As clsAlternative)
            ' Re-picking the same item still goes through while the choice is the default, so
            ' selecting the shown default confirms it. NullAlternative is never taken.
            If SelectedItem IsNot value OrElse IsDefaultChoice Then
                If value IsNot NullAlternative Then
                    _SelectedItem = value
                    OnPropertyChanged("SelectedItem")
                    IsDefaultChoice = False
                    OnChoiceChanged(Parameter)
                    ' Every accepted pick commits at once; there is no separate confirm step.
                    If Me.AcceptCommand.CanExecute(Nothing) Then Me.AcceptCommand.Execute(Nothing)
                End If
            End If
        End Set
    End Property

    Public Property LivePreviewItem As clsAlternative
        Get
            Return _LivePreviewItem
        End Get
        Set(value As clsAlternative)
            _LivePreviewItem = value
            OnPropertyChanged("LivePreviewItem")
            ' Previewing an item changes only the help screen, not the choice.
            OnRequestNewHelpScreen(LivePreviewItem)
        End Set
    End Property

    Public Property IsDropDownOpen As Boolean
        Get
            Return _IsDropDownOpen
        End Get
        Set(value As Boolean)
            _IsDropDownOpen = value
            OnPropertyChanged("IsDropDownOpen")
        End Set
    End Property

    Public Property bolIsNew As Boolean
        Get
            Return _bolIsNew
        End Get
        Set(value As Boolean)
            If value = False Then _bolIsNew = value
        End Set
    End Property


#End Region

#Region " CTOR & methods... "

    Public Sub New(objParameter As clsParameter)
        MyBase.New(objParameter)

        If Choice IsNot Nothing Then
            _SelectedItem = Me.Alternatives.FindByID(Choice.ID)
        Else
            _SelectedItem = NullAlternative
        End If

        _IsDropDownOpen = True

    End Sub

    ''' <summary>
    ''' Методът го изпълнява натискането на бутона "Accept".
    ''' </summary>
    ''' <param name="param">.</param>
    ''' <returns></returns>
    Protected Overrides Function CanExecuteAccept(param As Object) As Boolean
        ' Blocks committing while nothing real is selected.
        Return SelectedItem IsNot NullAlternative
    End Function

    ''' <summary>
    ''' Методът го изпълнява натискането на бутона "Accept"
    ''' и така устанавя избраната от потребителя възможност.
    ''' </summary>
    ''' <param name="parm">.</param>
    Protected Overrides Sub ExecuteAccept(parm As Object)
        Choice = SelectedItem
        OnChoiceMade()
    End Sub

#End Region

End Class
