' Backs a control that takes either an alternative from a list or free text, never both. Picking
' an item clears the text, and typing resets the pick to NullAlternative. Each change commits at
' once when CanExecuteAccept allows it. Free text is committed as the selected alternative with ID
' -1 and the text as its Value.
Imports DBController


Public Class ComboOrTextViewModel

    Inherits MeasuredUserControlViewModel

#Region " Variables... "
    Private _SelectedItem As clsAlternative = Nothing
    Private _LivePreviewItem As clsAlternative = Nothing
    Private _Text As String
    Private _bolIsNew As Boolean = True

#End Region

#Region " Properties... "

    Public Property SelectedItem As clsAlternative
        Get
            Return _SelectedItem
        End Get
        Set(value As clsAlternative)
            _SelectedItem = value
            ' Written to the field so the Text setter does not run and undo the pick.
            _Text = ""
            OnPropertyChanged("SelectedItem")
            OnPropertyChanged("Text")
            OnChoiceChanged(Parameter)
            If Me.AcceptCommand.CanExecute(Nothing) Then Me.AcceptCommand.Execute(Nothing)
        End Set
    End Property

    Public Property LivePreviewItem As clsAlternative
        Get
            Return _LivePreviewItem
        End Get
        Set(value As clsAlternative)
            _LivePreviewItem = value
            OnPropertyChanged("LivePreviewItem")
            OnRequestNewHelpScreen(LivePreviewItem)
        End Set
    End Property


    Public Property Text As String
        Get
            Return _Text
        End Get
        Set(value As String)
            _Text = value
            ' The same in reverse: the field is set so the SelectedItem setter does not clear the
            ' text just typed.
            _SelectedItem = NullAlternative
            OnPropertyChanged("Text")
            OnPropertyChanged("SelectedItem")
            OnChoiceChanged(Parameter)
            If Me.AcceptCommand.CanExecute(Nothing) Then Me.AcceptCommand.Execute(Nothing)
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

        ' Goes through the setter, so listeners are notified. Accept does not run, because the
        ' text is empty and nothing is picked.
        SelectedItem = NullAlternative

    End Sub

    ''' <summary>
    ''' Методът го изпълнява натискането на бутона "Accept".
    ''' </summary>
    ''' <param name="param">.</param>
    ''' <returns></returns>
    Protected Overrides Function CanExecuteAccept(param As Object) As Boolean
        ' Either a typed text or a real pick is enough to commit.
        Return Not String.IsNullOrEmpty(Text) OrElse SelectedItem IsNot NullAlternative
    End Function

    ''' <summary>
    ''' Методът го изпълнява натискането на бутона "Accept"
    ''' и така устанавя избраната от потребителя възможност.
    ''' </summary>
    ''' <param name="parm">.</param>
    Protected Overrides Sub ExecuteAccept(parm As Object)
        Dim objAlternative As clsAlternative = SelectedItem
        If Not String.IsNullOrEmpty(Text) Then
            ' ID -1 marks a typed value rather than one taken from the list.
            objAlternative.ID = -1
            objAlternative.Value = Text
        End If
        Choice = objAlternative
        OnChoiceMade()
    End Sub

#End Region

End Class
