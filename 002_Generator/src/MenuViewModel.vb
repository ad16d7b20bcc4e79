' Backs the settings menu. Language, measuring system and tooling lists come from a GenLogic
' process, and the user's choices are held in the Selected properties and saved through ISettings.
' Reset copies the current values into the selections at construction and again on Cancel. Save
' chooses a full restart when the language changed and a plain restart otherwise. The help menu
' tree is built from UI entities on first access, and all commands are created lazily and cached.
Imports Xceed.Wpf.Toolkit
Imports DBController
Imports System.Collections.ObjectModel

Partial Public Class MenuViewModel
    Inherits ViewModel
    Private ReadOnly Property GenLogicProcess() As DBController.GenLogic.Process
        Get
            Return _objGenLogicProcess
        End Get
    End Property
    Private _objGenLogicProcess As DBController.GenLogic.Process

    ''' <summary>
    ''' These list and label properties read straight through to the process object; nothing is
    ''' cached here.
    ''' </summary>
    Public ReadOnly Property PrivateLabel() As DBController.clsEnums.enmPrivateLabel
        Get
            Return _objGenLogicProcess.PrivateLabel
        End Get
    End Property
    Public ReadOnly Property Languages() As DBController.clsComboList
        Get
            Return _objGenLogicProcess.LanguageList
        End Get
    End Property
    Public ReadOnly Property MeasuringSystems() As DBController.clsComboList
        Get
            Return _objGenLogicProcess.MeasuringSystemList
        End Get
    End Property
    Public ReadOnly Property Toolings() As DBController.clsComboList
        Get
            Return _objGenLogicProcess.ToolingAmericanMetricList
        End Get
    End Property
    ''' <summary>
    ''' Starts Closed until ShowCommand opens the window.
    ''' </summary>
    Private _WindowState As WindowState = WindowState.Closed
    Public Property WindowState() As WindowState
        Get
            Return Me._WindowState
        End Get
        Set
            Me._WindowState = value
            Me.OnPropertyChanged("WindowState")
        End Set
    End Property

    Private _SelectedLanguage As DBController.clsComboListMember
    Private _SelectedMeasuringSystem As DBController.clsComboListMember
    Private _SelectedToolingAmericanMetric As DBController.clsComboListMember

    Public Property SelectedLanguage() As DBController.clsComboListMember
        Get
            Return _SelectedLanguage
        End Get
        Set
            ' Compares references, so a different instance with the same key still counts as a
            ' change and raises a notification.
            If Not Value Is _SelectedLanguage Then
                _SelectedLanguage = Value
                Me.OnPropertyChanged("SelectedLanguage")
            End If
        End Set
    End Property

    Public Property SelectedMeasuringSystem() As DBController.clsComboListMember
        Get
            Return _SelectedMeasuringSystem
        End Get
        Set
            If Not Value Is _SelectedMeasuringSystem Then
                _SelectedMeasuringSystem = Value
                Me.OnPropertyChanged("SelectedMeasuringSystem")
            End If
        End Set
    End Property
    Public Property SelectedToolingAmericanMetric() As DBController.clsComboListMember
        Get
            Return _SelectedToolingAmericanMetric
        End Get
        Set
            If Not Value Is _SelectedToolingAmericanMetric Then
                _SelectedToolingAmericanMetric = Value
                Me.OnPropertyChanged("SelectedToolingAmericanMetric")
            End If
        End Set
    End Property

    Private _Settings As Generator.ISettings

    Public ReadOnly Property Settings() As Generator.ISettings
        Get
            Return Me._Settings
        End Get
    End Property

    Private _DialogService As IDialogService
    Public ReadOnly Property DialogService() As IDialogService
        Get
            Return Me._DialogService
        End Get
    End Property

    Private _cmdShowCommand As System.Windows.Input.ICommand
    Private _cmdSaveCommand As System.Windows.Input.ICommand
    Private _cmdCancelCommand As System.Windows.Input.ICommand

    Private _cmdAboutCommand As System.Windows.Input.ICommand
    Private _cmdHelpMenuCommand As System.Windows.Input.ICommand

    Private _objHelpMenu As ObservableCollection(Of MenuItemViewModel)

    Public ReadOnly Property HelpMenu() As ObservableCollection(Of MenuItemViewModel)
        Get
            ' Built on first read and kept, so later changes to the UI entities are not picked up.
            ' It uses Helpers.Requester, so StartUp must have run.
            If _objHelpMenu Is Nothing Then
                Dim objColHead As clsUIEntityCol = Nothing
                ' Loads the entities whose designation starts with "Settings.Help". The root's
                ' direct children are those designated "Settings.Help.1".
                DBController.GenLogic.GenLogicHelper.GetUIEntitiesByPrefix("Settings.Help", objColHead, Helpers.Requester, False)
                Dim objMenuItemVMRoot As New MenuItemViewModel(Nothing, objColHead, "Settings.Help.1")
                _objHelpMenu = New ObservableCollection(Of MenuItemViewModel)
                ' The collection holds just the root, so the menu has one top entry titled "Help
                ' Topics".
                _objHelpMenu.Add(objMenuItemVMRoot)
            End If

            Return _objHelpMenu
        End Get
    End Property

    Public Sub New(ByVal objGenLogicProcess As DBController.GenLogic.Process, ByVal objSettings As Generator.ISettings, ByVal objDialogService As Generator.IDialogService)
        Me._objGenLogicProcess = objGenLogicProcess
        Me._Settings = objSettings
        Me._DialogService = objDialogService
        ' The selections are filled at once, so the process must already supply its lists and
        ' current values.
        Me.Reset()
    End Sub
    Public ReadOnly Property ShowCommand() As System.Windows.Input.ICommand
        Get
            If Me._cmdShowCommand Is Nothing Then
                Me._cmdShowCommand = New RelayCommand(AddressOf Me.ExecuteShow)
            End If

            Return Me._cmdShowCommand
        End Get
    End Property

    Public ReadOnly Property SaveCommand() As System.Windows.Input.ICommand
        Get
            If Me._cmdSaveCommand Is Nothing Then
                Me._cmdSaveCommand = New RelayCommand(AddressOf Me.ExecuteSave)
            End If

            Return Me._cmdSaveCommand
        End Get
    End Property

    Public ReadOnly Property CancelCommand() As System.Windows.Input.ICommand
        Get
            If Me._cmdCancelCommand Is Nothing Then
                Me._cmdCancelCommand = New RelayCommand(AddressOf Me.ExecuteCancel)
            End If

            Return Me._cmdCancelCommand
        End Get
    End Property

    Public ReadOnly Property AboutCommand() As System.Windows.Input.ICommand
        Get
            If Me._cmdAboutCommand Is Nothing Then
                Me._cmdAboutCommand = New RelayCommand(AddressOf Me.ExecuteAbout)
            End If

            Return Me._cmdAboutCommand
        End Get
    End Property

    Public ReadOnly Property HelpMenuCommand() As System.Windows.Input.ICommand
        Get
            If Me._cmdHelpMenuCommand Is Nothing Then
                ' A typed command whose parameter is expected to be the clicked item's
                ' MenuItemViewModel.
                Me._cmdHelpMenuCommand = New RelayCommand(Of MenuItemViewModel)(AddressOf Me.ExecuteHelpMenu)
            End If

            Return Me._cmdHelpMenuCommand
        End Get
    End Property
    Private Sub ExecuteShow(ByVal parm As Object)
        Me.WindowState = WindowState.Open
        ' The window is opened before OnMenuShown is raised.
        Me.OnMenuShown()
    End Sub

    Private Sub ExecuteSave(ByVal parm As Object)
        ' The setting is an Object, so it is compared late-bound with the selected key as text. A
        ' different language means a full restart; changing only the measuring system or tooling
        ' takes the plain restart path.
        Dim blnRestartFully As Boolean = (Me.Settings("Language") <> SelectedLanguage.Key.ToString())
        Me.Settings("MeasuringSystem") = Me.SelectedMeasuringSystem.Key.ToString()
        Me.Settings("ToolingAmericanMetric") = Me.SelectedToolingAmericanMetric.Key.ToString()

        If blnRestartFully = True Then
            ' Clears the flag that DisclaimerViewModel sets on Continue.
            Me.Settings("DisclaimerWasShown") = False
            Dim objLanguageEntity As New DBController.csLanguage
            ' Looks up the language record by the same key to get its culture name.
            Dim objFault As DBController.clsFault = objLanguageEntity.GetByCode(SelectedLanguage.Key.ToString(), Helpers.Requester)
            If Not objFault.isOK Then
                Me.DialogService.ShowFault(objFault)
                ' Returning here skips Save and leaves the window open. The values assigned
                ' above stay only in memory; the language is not yet changed, so a second save
                ' tries it again.
                Return
            Else
                ' An empty culture falls back to en-US after the user is told.
                If objLanguageEntity.Culture = "" Then
                    Me.DialogService.Show("No culture defined for '" & objLanguageEntity.Name & "' in the Language table of the database. I will set it to en-US", Nothing)
                    Me.Settings("Culture") = "en-US"
                Else
                    Me.Settings("Culture") = objLanguageEntity.Culture
                End If
            End If
        End If
        ' Also runs when the language is unchanged, which simply stores the same value again.
        Me.Settings("Language") = SelectedLanguage.Key.ToString()

        ' A single Save persists every value assigned above.
        Me.Settings.Save()

        Me.WindowState = WindowState.Closed

        ' A language change announces the restart and requests a full restart. Otherwise only a
        ' plain restart is requested.
        If blnRestartFully = True Then
            Me.DialogService.Show("The application will now restart", Nothing)
            Me.OnRequestFullRestart()
        Else
            Me.OnRequestRestart()
        End If

    End Sub

    Private Sub ExecuteCancel(ByVal parm As Object)
        ' Reset discards unsaved choices, so the next opening shows the stored values.
        Me.WindowState = WindowState.Closed
        Me.Reset()
        Me.OnMenuHidden()
    End Sub

    Private Sub ExecuteAbout(ByVal parm As Object)
        Me.DialogService.ShowAbout()
    End Sub
    Private Sub ExecuteHelpMenu(ByVal objLink As MenuItemViewModel)
        ' An exact, case-sensitive match on the cleaned link. "help/About.html" cleans to
        ' "About.html" and opens the About dialog instead of navigating.
        If objLink.Link = "About.html" Then
            Me.AboutCommand.Execute(Nothing)
        Else
            OnRequestNavigateUrl(objLink.Link)
        End If
    End Sub
    Private Sub Reset()
        ' The language comes from My.Settings, translated to an enum key. The measuring system and
        ' tooling come from the process object.
        Me.SelectedLanguage = Me.Languages.FindByKey(DBController.clsEnums.TranslateEnmLanguage(My.Settings.Language))
        Me.SelectedMeasuringSystem = Me.MeasuringSystems.FindByKey(Me.GenLogicProcess.MeasuringSystem)
        Me.SelectedToolingAmericanMetric = Me.Toolings.FindByKey(Me.GenLogicProcess.ToolingAmericanMetric)
    End Sub

End Class
