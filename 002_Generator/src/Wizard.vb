Imports System.Collections.ObjectModel
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Input
Imports DBController
Public Class WizardViewModel
    Inherits ViewModel
#Region "Commands"
    'Commands are essentially objects that denote functional significance
    'to what the UI is doing at a given point in time. The Command classes
    'are provided by WPF in the .NET framework and most likely don't need to be changed.
    'Commands can be bound to, usually in the UI, a particular function or
    'in our case a RelayCommand instance. If needed, functionality in a particular
    'instance of ViewModel can be turned on and off with CanExecute functions.
    'This will automatically disable buttons for which this functionality is disabled.

    Private _cmdFinishCommand As ICommand
    Private _cmdUpdateCurrentPageCommand As ICommand
#End Region
#Region "Declarations"
    'Declare variables here. General convention is that variables with the suffix "Command" are to be used by the UI
    Private _objOperator As clsEnums.enmOperator
    Private _objGenLogicProcess As GenLogic.Process
    '1. Opmerking!!! taskPage (menu's) collection is samengesteld met de definitie in task Pages
    Private _objCurrentPage As WizardPageViewModel
    Private _objTaskPages As TaskPages
    Private _objHeaderAndMain As HeaderAndMainViewModel
    Private _objHelpScreen As HelpScreenViewModel
    Private _objIsHelpSupressed As Boolean = False
    Private _objLastUserControl As UserControlViewModel = Nothing
    Private _objDialogService As IDialogService
    Private _objHTMLSummary As String
    Private _objSummaryService As ISummaryService

    Private _cmdEmailCommand As ICommand
    Private _cmdSaveCommand As ICommand
    Private _bolIsMenuShown As Boolean = False

#End Region

#Region "Properties"
    '1. Hier is het CrntPage gedeclareerd en 'gemanaged'. Initialisatie met TaskPages 0 is gedaan in ctor
    Public ReadOnly Property GenLogicProcess As GenLogic.Process
        Get
            Return _objGenLogicProcess
        End Get
    End Property

    Public Property CurrentPage As WizardPageViewModel
        Get
            Return _objCurrentPage
        End Get
        Private Set(value As WizardPageViewModel)
            ' Setting the same page again raises nothing. The old page loses IsCurrentPage before
            ' the new page gets it.
            If _objCurrentPage IsNot value Then
                If _objCurrentPage IsNot Nothing Then
                    _objCurrentPage.IsCurrentPage = False
                End If
                _objCurrentPage = value
                If _objCurrentPage IsNot Nothing Then
                    _objCurrentPage.IsCurrentPage = True
                End If
                OnPropertyChanged(NameOf(CurrentPage))
                ' IsOnLastPage, IsNotOnLastPage and IsSummaryShown are derived from the current
                ' page and have no setters, so their changes must be announced here.
                OnPropertyChanged(NameOf(IsOnLastPage))
                OnPropertyChanged(NameOf(IsNotOnLastPage))
                OnPropertyChanged(NameOf(IsSummaryShown))
            End If
        End Set
    End Property

    Private ReadOnly Property CurrentPageIndex As Integer
        Get
            If CurrentPage Is Nothing Then Return -1
            Return TaskPages.IndexOf(CurrentPage)
        End Get
    End Property

    Public ReadOnly Property IsOnLastPage As Boolean
        Get
            ' With no current page the index is -1, and this is False while any pages exist.
            Return CurrentPageIndex = TaskPages.Count - 1
        End Get
    End Property

    Public ReadOnly Property IsNotOnLastPage As Boolean
        Get
            Return Not IsOnLastPage
        End Get
    End Property
    Public ReadOnly Property IsSummaryShown As Boolean
        Get
            Return IsOnLastPage AndAlso Not IsMenuShown
        End Get
    End Property

    Public Property IsMenuShown As Boolean
        Get
            Return _bolIsMenuShown
        End Get
        Set(value As Boolean)
            _bolIsMenuShown = value
            OnPropertyChanged(NameOf(IsMenuShown))
            ' IsSummaryShown also depends on the menu state, so it is raised together with
            ' IsMenuShown.
            OnPropertyChanged(NameOf(IsSummaryShown))
        End Set
    End Property

    Public ReadOnly Property TaskPages As TaskPages
        Get
            '1. Hier is het object t.b.v Crntpage aangemaakt. Of toch niet... Zie ctor
            If _objTaskPages Is Nothing Then CreatePages()
            Return _objTaskPages
        End Get
    End Property
    Public Property HeaderAndMain As HeaderAndMainViewModel
        Get
            Return _objHeaderAndMain
        End Get
        Set(value As HeaderAndMainViewModel)
            _objHeaderAndMain = value
            OnPropertyChanged(NameOf(HeaderAndMain))
        End Set
    End Property
    Public Property HelpScreen As HelpScreenViewModel
        Get
            Return _objHelpScreen
        End Get
        Set(value As HelpScreenViewModel)
            _objHelpScreen = value
            OnPropertyChanged(NameOf(HelpScreen))
        End Set
    End Property
    Private Property IsHelpSupressed As Boolean
        Get
            Return _objIsHelpSupressed
        End Get
        Set(value As Boolean)
            _objIsHelpSupressed = value
        End Set
    End Property
    Private Property LastUserControl As UserControlViewModel
        Get
            Return _objLastUserControl
        End Get
        Set(value As UserControlViewModel)
            _objLastUserControl = value
        End Set
    End Property

    Private Property DialogService As IDialogService
        Get
            Return _objDialogService
        End Get
        Set(value As IDialogService)
            _objDialogService = value
        End Set
    End Property

    Public Property HTMLSummary As String
        Get
            Return _objHTMLSummary
        End Get
        Private Set(value As String)
            _objHTMLSummary = value
            OnPropertyChanged(NameOf(HTMLSummary))
        End Set
    End Property

    'FileService dialoog om van alles en nog wat te kunnen doen
    Private Property SummaryService As ISummaryService
        Get
            Return _objSummaryService
        End Get
        Set(value As ISummaryService)
            '1. Vg 6: Now set the implemented interface
            _objSummaryService = value
        End Set
    End Property

#Region "Command Properties"
    Public ReadOnly Property FinishCommand As ICommand
        Get
            ' Created once and reused, so bindings and CanExecute requeries always see the same
            ' instance.
            If _cmdFinishCommand Is Nothing Then _cmdFinishCommand = New RelayCommand(AddressOf ExecuteFinish, AddressOf CanExecuteFinish)
            Return _cmdFinishCommand
        End Get
    End Property
    'Command bound to in Wizard Items ListBox in View
    Public ReadOnly Property UpdateCurrentPageCommand As ICommand
        Get
            If _cmdUpdateCurrentPageCommand Is Nothing Then _cmdUpdateCurrentPageCommand = New RelayCommand(Of WizardPageViewModel)(AddressOf ExecuteUpdateCurrentPage, AddressOf CanExecuteUpdateCurrentPage)
            Return _cmdUpdateCurrentPageCommand
        End Get
    End Property

    Public ReadOnly Property EmailCommand As ICommand
        Get
            If _cmdEmailCommand Is Nothing Then _cmdEmailCommand = New RelayCommand(Of WizardPageViewModel)(AddressOf ExecuteEmail, AddressOf CanExecuteEmail)
            Return _cmdEmailCommand
        End Get
    End Property

    Public ReadOnly Property SaveCommand As ICommand
        Get
            If _cmdSaveCommand Is Nothing Then _cmdSaveCommand = New RelayCommand(AddressOf ExecuteSave, AddressOf CanExecuteSave)
            Return _cmdSaveCommand
        End Get
    End Property

#End Region
    Public ReadOnly Property PrivateLabel As clsEnums.enmPrivateLabel
        Get
            Return GenLogicProcess.PrivateLabel
        End Get
    End Property
    Public ReadOnly Property ToolingSystemHeaderText As String
        Get
            ' A ToolingSystem of 0 means none is chosen and gives no header text. Any other value
            ' must be in ToolingSystemList, or First throws InvalidOperationException.
            If GenLogicProcess.ToolingSystem <> 0 Then
                Return GenLogicProcess.ToolingSystemList.First(Function(i) i.ToolingSystem = GenLogicProcess.ToolingSystem).HeaderTextLocalized
            Else
                Return Nothing
            End If
        End Get
    End Property
#End Region

#Region "Constructor"
    Public Sub New(
                       ByVal objOperator As clsEnums.enmOperator,
                       ByVal objGenLogicProcess As GenLogic.Process,
                       ByVal objDialogService As IDialogService,
                       ByVal objSummaryService As ISummaryService)
        '1. Vg 6 Prepare the values
        _objOperator = objOperator
        _objGenLogicProcess = objGenLogicProcess
        DialogService = objDialogService
        SummaryService = objSummaryService
        '2. new hier voor opstarten na het tevoorschijn komen van het menu
        AddHandler MenuShown, AddressOf WizardView_MenuShown
        AddHandler MenuHidden, AddressOf WizardView_MenuHidden
        AddHandler ToolingSystemChanged, AddressOf WizardView_ToolingSystemChanged
        'this automatically sets the current page. However, if the page is complete,
        'this would be changed at the first command tied to this property
        CurrentPage = TaskPages.Item(0)
    End Sub
#End Region
#Region "Private Functions"
    Private Sub CreatePages()
        '1. page 0 toegevoegd niet aanwezig in combobox
        Dim objPage0 As WizardPageViewModel, objPage1 As WizardPageViewModel
        objPage0 = New WizardPageViewModel(GenLogicProcess, clsEnums.enmTask.ToolingSystem)
        objPage1 = New WizardPageViewModel(GenLogicProcess, clsEnums.enmTask.Material)
        Dim objPage2 As WizardPageViewModel
        objPage2 = New WizardPageViewModel(GenLogicProcess, clsEnums.enmTask.Tooling)
        Dim objPage3 As WizardPageViewModel
        objPage3 = New WizardPageViewModel(GenLogicProcess, clsEnums.enmTask.Cutting_Data)
        Dim objPage4 As WizardPageViewModel
        objPage4 = New WizardPageViewModel(GenLogicProcess, clsEnums.enmTask.Summary)
        'Als we standard pages nodig hebben refereren aan step ipv WizardPageViewModel
        'Vaststellen welk pad het is. We werken met gewone pagina en verzamelings pagina's
        _objTaskPages = New TaskPages From {objPage0, objPage1, objPage2, objPage3, objPage4}
    End Sub

    Private Sub AddUIRow()
        ' Does nothing without a process or an active parameter.
        If _objGenLogicProcess Is Nothing OrElse _objGenLogicProcess.ActiveParameter Is Nothing Then Return
        ' Builds one row for the active parameter, wires its events back to this view model and
        ' appends it to CurrentPage; the caller must have moved to the parameter's page first.
        Select Case _objGenLogicProcess.ActiveParameter.UserControl
            Case clsEnums.enmUserControl.ComboBox
                'Create new Wizard Item
                Dim objComboBoxViewModel = New ComboBoxViewModel(_objGenLogicProcess.ActiveParameter)
                'When save command is called, call UI changes
                AddHandler objComboBoxViewModel.GotFocus, AddressOf UserControl_GotFocus
                AddHandler objComboBoxViewModel.LostFocus, AddressOf UserControl_LostFocus
                'When choicechanged event is raised from Full Display User Control, 
                AddHandler objComboBoxViewModel.ChoiceChanged, AddressOf UserControl_ChoiceChanged
                AddHandler objComboBoxViewModel.ChoiceMade, AddressOf UserControl_ChoiceMade
                'When Help screen is requested
                AddHandler objComboBoxViewModel.RequestNewHelpScreen, AddressOf UserControl_RequestNewHelpScreen
                'Add WizardItem to Wizard Items ListBox on View
                Me.CurrentPage.UserControls.Add(objComboBoxViewModel)
            ' ComboOrText and TextBox rows do not wire RequestNewHelpScreen, so their help comes
            ' only through GotFocus.
            Case clsEnums.enmUserControl.ComboOrText
                'Create new Wizard Item
                Dim objComboOrTextViewModel = New ComboOrTextViewModel(_objGenLogicProcess.ActiveParameter)
                'When save command is called, call UI changes
                AddHandler objComboOrTextViewModel.GotFocus, AddressOf UserControl_GotFocus
                AddHandler objComboOrTextViewModel.LostFocus, AddressOf UserControl_LostFocus
                'When choicechanged event is raised from Full Display User Control, 
                AddHandler objComboOrTextViewModel.ChoiceChanged, AddressOf UserControl_ChoiceChanged
                AddHandler objComboOrTextViewModel.ChoiceMade, AddressOf UserControl_ChoiceMade
                'Add WizardItem to Wizard Items ListBox on View
                Me.CurrentPage.UserControls.Add(objComboOrTextViewModel)

            Case clsEnums.enmUserControl.TextBox
                'Create new Wizard Item
                Dim objTextBoxViewModel = New TextBoxViewModel(_objGenLogicProcess.ActiveParameter)
                'When save command is called, call UI changes
                AddHandler objTextBoxViewModel.GotFocus, AddressOf UserControl_GotFocus
                AddHandler objTextBoxViewModel.LostFocus, AddressOf UserControl_LostFocus
                'When choicechanged event is raised from Full Display User Control, 
                AddHandler objTextBoxViewModel.ChoiceChanged, AddressOf UserControl_ChoiceChanged
                AddHandler objTextBoxViewModel.ChoiceMade, AddressOf UserControl_ChoiceMade
                'Add WizardItem to Wizard Items ListBox on View
                Me.CurrentPage.UserControls.Add(objTextBoxViewModel)

            Case clsEnums.enmUserControl.TMToolingGrid
                'Create new Wizard Item
                Dim objTMToolingGridViewModel = New TMToolingGridViewModel(_objGenLogicProcess.ActiveParameter)
                'When save command is called, call UI changes
                AddHandler objTMToolingGridViewModel.GotFocus, AddressOf UserControl_GotFocus
                AddHandler objTMToolingGridViewModel.LostFocus, AddressOf UserControl_LostFocus
                'When choicechanged event is raised from Full Display User Control, 
                AddHandler objTMToolingGridViewModel.ChoiceChanged, AddressOf UserControl_ChoiceChanged
                AddHandler objTMToolingGridViewModel.ChoiceMade, AddressOf UserControl_ChoiceMade
                'When Help screen is requested
                AddHandler objTMToolingGridViewModel.RequestNewHelpScreen, AddressOf UserControl_RequestNewHelpScreen
                'Add WizardItem to Wizard Items ListBox on View
                Me.CurrentPage.UserControls.Add(objTMToolingGridViewModel)
            Case clsEnums.enmUserControl.TTToolingGrid
                'Create new Wizard Item
                Dim objTTToolingGridViewModel = New TTToolingGridViewModel(_objGenLogicProcess.ActiveParameter)
                'When save command is called, call UI changes
                AddHandler objTTToolingGridViewModel.GotFocus, AddressOf UserControl_GotFocus
                AddHandler objTTToolingGridViewModel.LostFocus, AddressOf UserControl_LostFocus
                'When choicechanged event is raised from Full Display User Control, 
                AddHandler objTTToolingGridViewModel.ChoiceChanged, AddressOf UserControl_ChoiceChanged
                AddHandler objTTToolingGridViewModel.ChoiceMade, AddressOf UserControl_ChoiceMade
                'When Help screen is requested
                AddHandler objTTToolingGridViewModel.RequestNewHelpScreen, AddressOf UserControl_RequestNewHelpScreen
                'Add WizardItem to Wizard Items ListBox on View
                Me.CurrentPage.UserControls.Add(objTTToolingGridViewModel)
            Case clsEnums.enmUserControl.Chamfer
                'Create new Wizard Item
                Dim objChamferViewModel = New ChamferViewModel(_objGenLogicProcess.ActiveParameter)
                'When save command is called, call UI changes
                AddHandler objChamferViewModel.GotFocus, AddressOf UserControl_GotFocus
                AddHandler objChamferViewModel.LostFocus, AddressOf UserControl_LostFocus
                'When choicechanged event is raised from Full Display User Control, 
                AddHandler objChamferViewModel.ChoiceChanged, AddressOf UserControl_ChoiceChanged
                AddHandler objChamferViewModel.ChoiceMade, AddressOf UserControl_ChoiceMade
                'When Help screen is requested
                AddHandler objChamferViewModel.RequestNewHelpScreen, AddressOf UserControl_RequestNewHelpScreen
                'Add WizardItem to Wizard Items ListBox on View
                Me.CurrentPage.UserControls.Add(objChamferViewModel)
            Case clsEnums.enmUserControl.CuttingSpeed
                'Create new Wizard Item
                Dim objCuttingSpeedViewModel = New CuttingSpeedViewModel(_objGenLogicProcess.ActiveParameter)
                'When save command is called, call UI changes
                AddHandler objCuttingSpeedViewModel.GotFocus, AddressOf UserControl_GotFocus
                AddHandler objCuttingSpeedViewModel.LostFocus, AddressOf UserControl_LostFocus
                'When choicechanged event is raised from Full Display User Control, 
                AddHandler objCuttingSpeedViewModel.ChoiceChanged, AddressOf UserControl_ChoiceChanged
                AddHandler objCuttingSpeedViewModel.ChoiceMade, AddressOf UserControl_ChoiceMade
                'When Help screen is requested
                AddHandler objCuttingSpeedViewModel.RequestNewHelpScreen, AddressOf UserControl_RequestNewHelpScreen
                Me.CurrentPage.UserControls.Add(objCuttingSpeedViewModel)
            Case clsEnums.enmUserControl.UpDownText
                'Create new Wizard Item
                Dim objUpDownTextViewModel = New UpDownTextViewModel(_objGenLogicProcess.ActiveParameter)
                'When save command is called, call UI changes
                AddHandler objUpDownTextViewModel.GotFocus, AddressOf UserControl_GotFocus
                AddHandler objUpDownTextViewModel.LostFocus, AddressOf UserControl_LostFocus
                'When choicechanged event is raised from Full Display User Control, 
                AddHandler objUpDownTextViewModel.ChoiceChanged, AddressOf UserControl_ChoiceChanged
                AddHandler objUpDownTextViewModel.ChoiceMade, AddressOf UserControl_ChoiceMade
                ' When Help screen is requested
                AddHandler objUpDownTextViewModel.RequestNewHelpScreen, AddressOf UserControl_RequestNewHelpScreen
                Me.CurrentPage.UserControls.Add(objUpDownTextViewModel)
            Case clsEnums.enmUserControl.CheckAndControl
                'Create new Wizard Item
                Dim objCheckAndControlViewModel = New CheckAndControlViewModel(_objGenLogicProcess.ActiveParameter)
                'When save command is called, call UI changes
                AddHandler objCheckAndControlViewModel.GotFocus, AddressOf UserControl_GotFocus
                AddHandler objCheckAndControlViewModel.LostFocus, AddressOf UserControl_LostFocus
                'When choicechanged event is raised from Full Display User Control, 
                AddHandler objCheckAndControlViewModel.ChoiceChanged, AddressOf UserControl_ChoiceChanged
                AddHandler objCheckAndControlViewModel.ChoiceMade, AddressOf UserControl_ChoiceMade
                'When Help screen is requested
                AddHandler objCheckAndControlViewModel.RequestNewHelpScreen, AddressOf UserControl_RequestNewHelpScreen
                Me.CurrentPage.UserControls.Add(objCheckAndControlViewModel)
            Case clsEnums.enmUserControl.RadialPasses
                'Create new Wizard Item
                Dim objRadialPassesViewModel = New RadialPassesViewModel(_objGenLogicProcess.ActiveParameter)
                'When save command is called, call UI changes
                AddHandler objRadialPassesViewModel.GotFocus, AddressOf UserControl_GotFocus
                AddHandler objRadialPassesViewModel.LostFocus, AddressOf UserControl_LostFocus
                'When choicechanged event is raised from Full Display User Control, 
                AddHandler objRadialPassesViewModel.ChoiceChanged, AddressOf UserControl_ChoiceChanged
                AddHandler objRadialPassesViewModel.ChoiceMade, AddressOf UserControl_ChoiceMade
                'When Help screen is requested
                AddHandler objRadialPassesViewModel.RequestNewHelpScreen, AddressOf UserControl_RequestNewHelpScreen
                Me.CurrentPage.UserControls.Add(objRadialPassesViewModel)
            ' An unknown control type adds no row.
            Case Else

        End Select
    End Sub
#End Region
#Region "Command Functions"
    'FinishCommand
    Private Function CanExecuteFinish(param As Object) As Boolean
        'The Finish button can only be clicked if this page is valid and it is the last page
        Return CurrentPage.IsValid AndAlso CurrentPageIndex = TaskPages.Count - 1
    End Function
    Private Sub ExecuteFinish(param As Object)
    End Sub
    'UpdateCurrentPageCommand
    Private Sub ExecuteUpdateCurrentPage(Page As WizardPageViewModel)
        UiServices.SetBusyState()
        CurrentPage = Page
    End Sub

    ''' <summary>
    ''' Only a page whose inputs are valid can be jumped to, and the page already shown is disabled.
    ''' </summary>
    Private Function CanExecuteUpdateCurrentPage(Page As WizardPageViewModel) As Boolean
        'A page can be selected if it is valid (entire page) and it is not the current page
        Return Page.IsValid AndAlso Page IsNot CurrentPage
    End Function
    Private Function CanExecuteEmail(param As Object) As Boolean
        ' E-mail is offered only when SummaryService reports Outlook as installed.
        Return SummaryService.IsOutlookInstalled
    End Function
    Private Sub ExecuteEmail(param As Object)
        ' Subject and signature depend on the private label; any other label gets a message
        ' instead of an e-mail.
        Select Case _objGenLogicProcess.PrivateLabel
            Case clsEnums.enmPrivateLabel.Zalritro
                SummaryService.Email("LANVIRIO GENius Summary " + Now.ToString("dd-MMM-yy HH:mm:ss"), "Summary Attached <br /> Lanvirio Ltd.", _objGenLogicProcess.GeneratedObject.SummaryPageHTML)
            Case clsEnums.enmPrivateLabel.Ixrivik
                SummaryService.Email("K Threadmilling Summary " + Now.ToString("dd-MMM-yy HH:mm:ss"), "Summary Attached <br /> Ixrivik Ltd.", _objGenLogicProcess.GeneratedObject.SummaryPageHTML)
            Case clsEnums.enmPrivateLabel.Jalrelix
                SummaryService.Email("Jalrelix Generator Summary " + Now.ToString("dd-MMM-yy HH:mm:ss"), "Summary Attached <br /> Ixrivik Ltd.", _objGenLogicProcess.GeneratedObject.SummaryPageHTML)
            Case Else
                _objDialogService.Show("Can only handle N or K or G", Nothing)
        End Select
    End Sub
    Private Sub ExecuteSave(param As Object)
        ' Saves both the HTML summary and the CNC program text of the generated object.
        SummaryService.Save(_objGenLogicProcess.GeneratedObject.SummaryPageHTML, _objGenLogicProcess.GeneratedObject.CNCText)
    End Sub
    Private Function CanExecuteSave(param As Object) As Boolean
        Return True
    End Function

#End Region

#Region "Control Event Handlers"
    Private Sub UserControl_ChoiceMade(sender As Object, e As EventArgs)
        UiServices.SetBusyState()
        Dim objFault As clsFault = _objGenLogicProcess.HandleParameterChoiceMade(Helpers.Requester)
        ' On a fault the page does not move. Otherwise the next active parameter gets a new row on
        ' its own page; with no active parameter and an incomplete process nothing changes.
        If Not objFault.IsOK Then
            _objDialogService.ShowFault(objFault)
        ElseIf _objGenLogicProcess.ActiveParameter IsNot Nothing Then
            ' An enmTask value uses the key indexer of TaskPages, so the page is found by task,
            ' not by position, and a task with no page throws KeyNotFoundException. The page must
            ' be switched before AddUIRow, which always appends to CurrentPage.
            CurrentPage = TaskPages.Item(_objGenLogicProcess.ActiveParameter.Task)
            AddUIRow()
        ElseIf _objGenLogicProcess.IsComplete Then
            'Total wheel data is stuffed
            If _objOperator = clsEnums.enmOperator.Internal Then
                ' The summary HTML is set before switching to the Summary page, so it is in place
                ' when IsSummaryShown is raised. Only internal operators see the summary page and
                ' popup; for any other operator a completed process closes the wizard.
                HTMLSummary = _objGenLogicProcess.GeneratedObject.SummaryPageHTML
                CurrentPage = TaskPages.Item(clsEnums.enmTask.Summary)
                _objDialogService.Show(_objGenLogicProcess.CompletedPopupText, Nothing)
            Else
                Me.OnRequestClose()
            End If
        End If
    End Sub
    Private Sub UserControl_ChoiceChanged(sender As Object, e As ChoiceChangedEventArgs)
        ' Picking again in the row that is already active changes nothing here; only a switch to
        ' another row removes the rows below it.
        If e.Parameter Is _objGenLogicProcess.ActiveParameter Then Exit Sub
        'switching to a different control
        UiServices.SetBusyState()
        Dim objFault As clsFault = _objGenLogicProcess.ChangeActiveParameter(e.Parameter, Helpers.Requester)
        ' On a fault no rows or pages are cleared.
        If Not objFault.IsOK Then
            _objDialogService.ShowFault(objFault)
            Exit Sub
        End If
        'clear any lower taskpages (should only be the current page)
        For Each objPage As WizardPageViewModel In TaskPages.Skip(CurrentPageIndex + 1).Reverse
            objPage.UserControls.Clear()
        Next
        'clear any lower UI controls
        Dim objControls = CurrentPage.UserControls
        ' Reverse buffers all the skipped rows before yielding any, so removing from the live
        ' collection inside this loop does not break the enumeration, and rows go last-first. If
        ' the sender is not in the list, IndexOf gives -1, Skip(0) takes every row and the whole
        ' page is emptied.
        For Each objControl In objControls.Skip(objControls.IndexOf(CType(sender, UserControlViewModel)) + 1).Reverse
            objControls.Remove(objControl)
        Next

    End Sub

    Private Sub UserControl_RequestNewHelpScreen(sender As Object, e As RequestNewHelpScreenEventArgs)
        Dim objAlternative As clsAlternative = e.AlternativeToShow
        Dim objUserControl As UserControlViewModel
        If objAlternative Is Nothing Then Exit Sub
        objUserControl = CType(sender, UserControlViewModel)
        Dim objParameter As clsParameter = objUserControl.Parameter
        Select Case objParameter.HelpScreenControl
            Case clsEnums.enmHelpScreenControl.PhotoText
                ' The old help screen is cleared first, so a failed Set leaves no stale help on
                ' display.
                HelpScreen = Nothing
                Dim strPicture = ""
                ' VB string equality treats Nothing as "", so a null name stops here before
                ' IndexOf is called. A name with a pipe is in the rotator format and is shown here
                ' without a picture.
                If Not objAlternative.PictureFileName = "" AndAlso Not objAlternative.PictureFileName.IndexOf("|") >= 0 Then
                    strPicture = objAlternative.PictureFileName
                End If
                Dim objPhotoText As New PhotoAndTextViewModel(PrivateLabel)
                If objPhotoText.Set(objAlternative.HeaderText, objAlternative.MainText, strPicture) Then
                    HelpScreen = objPhotoText
                    ' Marks that this control already has its help, so the GotFocus that follows
                    ' keeps it instead of clearing it.
                    IsHelpSupressed = True
                    LastUserControl = objUserControl
                End If
            Case clsEnums.enmHelpScreenControl.TextGrid
                HelpScreen = Nothing
                Dim strPicture = ""
                If Not objAlternative.PictureFileName = "" AndAlso Not objAlternative.PictureFileName.IndexOf("|") >= 0 Then
                    strPicture = objAlternative.PictureFileName
                End If
                Dim objTextGrid As New PhotoAndGridViewModel(PrivateLabel)
                If objTextGrid.Set(objAlternative.HeaderText, objAlternative.MainText, strPicture, objAlternative.HelpDisplayGridData) Then
                    HelpScreen = objTextGrid
                    IsHelpSupressed = True
                    LastUserControl = objUserControl
                End If

            Case clsEnums.enmHelpScreenControl.ToolDisplayer
                HelpScreen = Nothing
                Dim strPicture1 = ""
                Dim strPicture1Rotator = ""
                Dim strPicture2 = ""
                Dim strPicture2Rotator = ""
                If objAlternative.PictureFileName IsNot Nothing AndAlso Not objAlternative.PictureFileName = "" Then
                    ' PictureFileName holds up to two pictures split by a backslash, each with an
                    ' optional rotator after a pipe. For example "a.png|b.png\c.png|d.png" gives
                    ' picture 1 "a.png", rotator 1 "b.png", picture 2 "c.png" and rotator 2
                    ' "d.png"; "a.png" alone fills only picture 1. Parts after a second backslash
                    ' or pipe are ignored.
                    Dim strPicture1Combo As String = objAlternative.PictureFileName.Split("\"c)(0)
                    strPicture1 = strPicture1Combo.Split("|"c)(0)
                    If strPicture1Combo.IndexOf("|") >= 0 Then
                        strPicture1Rotator = strPicture1Combo.Split("|"c)(1)
                    End If
                    Dim strPicture2Combo As String
                    strPicture2Combo = ""
                    ' The test is > 0, so a name that starts with a backslash gives no second
                    ' picture.
                    If objAlternative.PictureFileName.IndexOf("\") > 0 Then
                        strPicture2Combo = objAlternative.PictureFileName.Split("\"c)(1)
                        strPicture2 = strPicture2Combo.Split("|"c)(0)
                        If strPicture2Combo.IndexOf("|") >= 0 Then
                            strPicture2Rotator = strPicture2Combo.Split("|"c)(1)
                        End If
                    End If
                End If
                Dim objToolDisplayer As New ToolDisplayerViewModel(PrivateLabel)
                If (objToolDisplayer.Set(objAlternative.HeaderText, objAlternative.MainText,
                                          strPicture1,
                                          strPicture1Rotator,
                                          strPicture2,
                                          strPicture2Rotator,
                                          objAlternative.HolderDimensionsGridData,
                                          objAlternative.InsertDimensionsGridData,
                                          objAlternative.SparePartsGridData,
                                          objAlternative.HelpDisplayGridData)) Then
                    HelpScreen = objToolDisplayer
                    IsHelpSupressed = True
                    LastUserControl = objUserControl
                End If
        End Select
    End Sub
    Private Sub UserControl_GotFocus(sender As Object, e As EventArgs)
        Dim objUserControl As UserControlViewModel
        objUserControl = CType(sender, UserControlViewModel)
        Dim objParameter As clsParameter = objUserControl.Parameter
        '1. Indien laatste controle is gewijzigd...
        If (Not IsHelpSupressed OrElse objUserControl IsNot LastUserControl) Then
            HelpScreen = Nothing
            HeaderAndMain = Nothing
            IsHelpSupressed = False
        End If
        Select Case objParameter.HelpScreenControl
            Case clsEnums.enmHelpScreenControl.Grid
                ' Rebuilt on every focus from the parameter and the generated object.
                Dim objThreadDimensions = New ThreadDimensionsViewModel(PrivateLabel)
                objThreadDimensions.Set(objParameter, _objGenLogicProcess.GeneratedObject)
                HelpScreen = objThreadDimensions

            Case clsEnums.enmHelpScreenControl.MaterialGroupGrid
                ' A Static local is initialised only on the first run of this line for this
                ' instance; later focus events reuse that same dictionary even if the active
                ' parameter has changed.
                Static objMaterialsDict As Dictionary(Of String, String) = CType(_objGenLogicProcess.ActiveParameter.PassThroughObject("Dictionary(Of String, String)"), Dictionary(Of String, String))

                ' An existing material grid is kept rather than rebuilt. The sender must be a
                ' ComboBoxViewModel or the cast throws InvalidCastException.
                If Not TypeOf (HelpScreen) Is MaterialGridViewModel Then
                    Dim objMaterialGroup = New MaterialGridViewModel(objMaterialsDict, CType(sender, ComboBoxViewModel))
                    HelpScreen = objMaterialGroup
                    IsHelpSupressed = True
                End If

            Case clsEnums.enmHelpScreenControl.PhotoText

                ' Help raised just before this focus is kept; otherwise it is rebuilt from the
                ' stored choice, and a parameter with no choice yet gets none.
                If Not IsHelpSupressed AndAlso objParameter.Choice IsNot Nothing Then
                    UserControl_RequestNewHelpScreen(objUserControl, New RequestNewHelpScreenEventArgs(objParameter.Choice))
                End If
                ' Suppression lasts for one focus event only, so the next focus on this control
                ' rebuilds the help from its current choice.
                IsHelpSupressed = False

            Case clsEnums.enmHelpScreenControl.TextGrid
                If Not IsHelpSupressed AndAlso objParameter.Choice IsNot Nothing Then
                    UserControl_RequestNewHelpScreen(objUserControl, New RequestNewHelpScreenEventArgs(objParameter.Choice))
                End If
                IsHelpSupressed = False

            Case clsEnums.enmHelpScreenControl.CascadeChapter
                ' Any exception here, including a failed cast of the sender, is swallowed and the
                ' help screen stays as it was, which may be Nothing after the reset above.
                Try
                    '2. Het schijnt een bug te zijn, dat de eerste keer de helpscreen niet zichtbaar wordt
                    Dim objGridAndText = New GridAndTextViewModel(CType(sender, ComboBoxViewModel))
                    HelpScreen = objGridAndText
                Catch ex As Exception
                    'things are ok
                End Try
            Case Else
        End Select
        '3. Voedt de headerAndMain correct,  ondanks dat DOULBE logica
        Dim objHeaderAndMain = New HeaderAndMainViewModel(PrivateLabel)
        ' Rebuilt on every focus; when Set returns False the panel is emptied rather than left
        ' showing the previous control's text.
        If objHeaderAndMain.Set(objParameter.HeaderText, objParameter.MainText) Then
            HeaderAndMain = objHeaderAndMain
        Else
            HeaderAndMain = Nothing
        End If
        ' Recorded last, so the next focus can tell whether it is on the same control.
        LastUserControl = objUserControl
    End Sub
    Private Sub UserControl_LostFocus(sender As Object, e As EventArgs)

    End Sub

#End Region
    '** This is addition code
    Private Sub WizardView_MenuShown(sender As Object, e As EventArgs)
        IsMenuShown = True
    End Sub
    Private Sub WizardView_MenuHidden(sender As Object, e As EventArgs)
        IsMenuShown = False
    End Sub
    ''' <summary>
    ''' On success the header text is refreshed and a row for the new active parameter is added; on
    ''' a fault no row is added.
    ''' </summary>
    Protected Sub WizardView_ToolingSystemChanged(sender As Object, e As ToolingSystemChangedEventArgs)
        Dim objFault As clsFault = _objGenLogicProcess.SetToolingSystem(e.ToolingSystem, Helpers.Requester)
        If Not objFault.IsOK Then
            _objDialogService.ShowFault(objFault)
        Else
            OnPropertyChanged(NameOf(ToolingSystemHeaderText))
            AddUIRow()
        End If
    End Sub

End Class
''' <summary>
''' Keyed by each page's Task, so a page can be fetched by enmTask as well as by position.
''' </summary>
Public Class TaskPages
    Inherits KeyedCollection(Of clsEnums.enmTask, WizardPageViewModel)

    Protected Overrides Function GetKeyForItem(item As WizardPageViewModel) As clsEnums.enmTask
        Return item.Task
    End Function
End Class
