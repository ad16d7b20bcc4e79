' Backs a drop-down of alternatives in which an entry whose ValueText is not "1" also needs a
' typed text. The SelectedItem and Text setters store the value, report it through OnChoiceChanged
' and then try AcceptCommand at once, so a complete entry commits without a separate confirm step.
' ExecuteAccept makes the selection the Choice and writes Text into its Value before OnChoiceMade.
Imports DBController
Public Class RadialPassesViewModel
    Inherits UserControlViewModel

    Private _SelectedItem As clsAlternative = Nothing
    Private _LivePreviewItem As clsAlternative = Nothing
    Private _Text As String
    Private _IsDropDownOpen As Boolean
    ''' <summary>
    ''' This flag only ever moves from True to False, because the setter below ignores True.
    ''' </summary>
    Private _bolIsNew As Boolean = True

    Public Property SelectedItem As clsAlternative
        Get
            Return _SelectedItem
        End Get
        Set(value As clsAlternative)
            ' Picking the same item again does nothing, unless the choice is still the default, in
            ' which case the repeat confirms it.
            If _SelectedItem Is value AndAlso Not IsDefaultChoice Then Return
            ' NullAlternative is rejected, so the selection cannot be cleared through this setter.
            If value Is NullAlternative Then Return

            _SelectedItem = value

            If _SelectedItem IsNot NullAlternative Then
                _Text = SelectedItem.Value
                OnPropertyChanged(NameOf(Text))
            End If

            OnPropertyChanged(NameOf(SelectedItem))
            OnPropertyChanged(NameOf(IsMultiRadialPass))
            IsDefaultChoice = False
            OnChoiceChanged(Parameter)
            ' An item with ValueText "1" is tried for accept straight away. Any other value waits
            ' for the Text setter, which retries the accept once a non-empty text arrives.
            If Not IsMultiRadialPass AndAlso AcceptCommand.CanExecute(Nothing) Then
                AcceptCommand.Execute(Nothing)
            End If
        End Set
    End Property

    Public Property LivePreviewItem As clsAlternative
        Get
            Return _LivePreviewItem
        End Get
        Set(value As clsAlternative)
            _LivePreviewItem = value
            OnPropertyChanged(NameOf(LivePreviewItem))
            OnRequestNewHelpScreen(LivePreviewItem)
        End Set
    End Property

    Public Property Text As String
        Get
            Return _Text
        End Get
        Set(value As String)
            _Text = value
            OnPropertyChanged(NameOf(Text))
            OnChoiceChanged(Parameter)
            If AcceptCommand.CanExecute(Nothing) Then
                AcceptCommand.Execute(Nothing)
            End If
        End Set
    End Property

    Public Property IsDropDownOpen As Boolean
        Get
            Return _IsDropDownOpen
        End Get
        Set(value As Boolean)
            _IsDropDownOpen = value
            OnPropertyChanged(NameOf(IsDropDownOpen))
        End Set
    End Property
    Public Property bolIsNew As Boolean
        Get
            Return _bolIsNew
        End Get
        Set(value As Boolean)
            If value = False Then
                _bolIsNew = value
            End If
        End Set
    End Property

    Public ReadOnly Property IsMultiRadialPass As Boolean
        Get
            ' No selection counts as single. For example, a ValueText of "2" or "" gives True.
            Return SelectedItem IsNot NullAlternative AndAlso SelectedItem.ValueText <> "1"
        End Get
    End Property


    Public Sub New(objParameter As clsParameter)
        MyBase.New(objParameter)
        ' Restores an earlier choice by its ID through the fields, so none of the setters'
        ' notifications or automatic accept run during construction.
        If Not Choice Is Nothing Then
            _SelectedItem = Alternatives.FindByID(Choice.ID)
            _Text = Choice.Value
        Else
            _SelectedItem = NullAlternative
        End If
        _IsDropDownOpen = True
    End Sub

    Protected Overrides Function CanExecuteAccept(param As Object) As Boolean
        ' With no selection there is nothing to accept; a multi-pass selection also needs a text.
        Return SelectedItem IsNot NullAlternative AndAlso (Not String.IsNullOrEmpty(Text) OrElse Not IsMultiRadialPass)
    End Function

    Protected Overrides Sub ExecuteAccept(parm As Object)
        Choice = SelectedItem
        Choice.Value = Text
        OnChoiceMade()
    End Sub

End Class
