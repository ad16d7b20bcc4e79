' Sets up the main window's state. The constructor takes the operator from the first command-line
' argument, creates the generation process, shows the disclaimer when required, and applies the
' stored measuring and tooling systems. It then builds the wizard, menu and tooling-system child
' view models, which share that process and the injected services. Banner link lists are loaded
' from UI entities on first read and cached, and the banner command either opens web URLs or shows
' the menu. In design mode the whole startup block is skipped, so the process stays Nothing while
' the child view models are still created.
Imports DBController
Imports DBController.clsFault
Imports DBController.clsEnums
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Input
Imports System.Xml.Serialization

Partial Public Class MainWindowViewModel
    Inherits ViewModel

    ''' <summary>
    ''' Created once in the constructor and passed to each child view model; it stays Nothing in
    ''' design mode.
    ''' </summary>
    Private _objGenLogicProcess As GenLogic.Process

    ''' <summary>
    ''' Stays Solrotor unless the first command line argument starts with "SC,".
    ''' </summary>
    Private _objOperatorApp As enmOperator = enmOperator.Solrotor
    Private _objDialogService As IDialogService
    Private _objSettings As ISettings
    Private _objCommandLineArgs As ICommandLineArgs
    Private _objSummaryService As ISummaryService
    Private _objWizardViewModel As WizardViewModel
    Private _objMenuViewModel As MenuViewModel
    Private _objDisclaimerViewModel As DisclaimerViewModel
    Private _objToolingSystemSelectionViewModel As ToolingSystemSelectionViewModel
    Private _objHeaderTopBannerLinks As List(Of LinkViewModel)
    Private _objHeaderBottomBannerLinks As List(Of LinkViewModel)
    Private _objFooterBottomBannerLinks As List(Of LinkViewModel)
    Private _cmdBannerCommand As ICommand

    Public ReadOnly Property OperatorApp As enmOperator
        Get
            Return _objOperatorApp
        End Get
    End Property

    Public ReadOnly Property GenLogicProcess As GenLogic.Process
        Get
            Return _objGenLogicProcess
        End Get
    End Property

    Public ReadOnly Property DialogService As IDialogService
        Get
            Return _objDialogService
        End Get
    End Property

    Public ReadOnly Property Settings As ISettings
        Get
            Return _objSettings
        End Get
    End Property

    Public ReadOnly Property CommandLineArgs As ICommandLineArgs
        Get
            Return _objCommandLineArgs
        End Get
    End Property

    Public ReadOnly Property SummaryService As ISummaryService
        Get
            Return _objSummaryService
        End Get
    End Property

    Public ReadOnly Property WizardViewModel As WizardViewModel
        Get
            Return _objWizardViewModel
        End Get
    End Property

    Public ReadOnly Property MenuViewModel As MenuViewModel
        Get
            Return _objMenuViewModel
        End Get
    End Property

    Public ReadOnly Property DisclaimerViewModel As DisclaimerViewModel
        Get
            Return _objDisclaimerViewModel
        End Get
    End Property

    Public ReadOnly Property ToolingSystemSelectionViewModel As ToolingSystemSelectionViewModel
        Get
            Return _objToolingSystemSelectionViewModel
        End Get
    End Property

    Public ReadOnly Property BannerCommand() As ICommand
        Get
            If _cmdBannerCommand Is Nothing Then
                _cmdBannerCommand = New Generator.RelayCommand(Of LinkViewModel)(AddressOf ExecuteBanner)
            End If

            Return _cmdBannerCommand
        End Get
    End Property

    Public ReadOnly Property HeaderTopBannerLinks() As List(Of LinkViewModel)
        Get
            ' The top banner is built reversed, so the last list item comes from the first entity
            ' returned, and only that item gets ImageHeight 65.
            If _objHeaderTopBannerLinks Is Nothing Then
                InitLinks("HeaderTopBanner", _objHeaderTopBannerLinks, True)

                ' Guards the case where no entity had text or a file name.
                If _objHeaderTopBannerLinks.Count > 0 Then
                    _objHeaderTopBannerLinks(_objHeaderTopBannerLinks.Count - 1).ImageHeight = 65
                End If
            End If

            Return _objHeaderTopBannerLinks
        End Get
    End Property

    Public ReadOnly Property HeaderBottomBannerLinks() As List(Of LinkViewModel)
        Get
            ' Cached after the first read, so an empty list is kept rather than reloaded.
            If _objHeaderBottomBannerLinks Is Nothing Then InitLinks("HeaderBottomBanner", _objHeaderBottomBannerLinks)
            Return _objHeaderBottomBannerLinks
        End Get
    End Property

    Public ReadOnly Property FooterBottomBannerLinks() As List(Of LinkViewModel)
        Get
            If _objFooterBottomBannerLinks Is Nothing Then InitLinks("FooterBottomBanner", _objFooterBottomBannerLinks)
            Return _objFooterBottomBannerLinks
        End Get
    End Property

    Public ReadOnly Property CompanyLogoImage() As String
        Get
            Return "LogoCompany.png"
        End Get
    End Property

    Public ReadOnly Property NewProductImage() As String
        Get
            Return "LogoNewProduct.png"
        End Get
    End Property


    ''' <summary>
    ''' Fetches the UI entities for a designation and turns each into a LinkViewModel. The result
    ''' comes back through rLinks so each caller fills its own backing field. With IsReverse set,
    ''' every item is inserted at the front, so entities A, B, C yield C, B, A.
    ''' </summary>
    Private Sub InitLinks(Designation As String, ByRef rLinks As List(Of LinkViewModel), Optional IsReverse As Boolean = False)
        Dim objUIEntities As DBController.clsUIEntityCol = Nothing
        DBController.GenLogic.GenLogicHelper.GetUIEntities(Designation, objUIEntities, Generator.Helpers.Requester, False)
        Dim objLinks As New List(Of LinkViewModel)

        For Each objBannerLink In objUIEntities
            ' Entities with neither localized text nor a localized file name would show nothing,
            ' so they are skipped.
            If String.IsNullOrEmpty(objBannerLink.TextLocalized) AndAlso String.IsNullOrEmpty(objBannerLink.FileNameLocalized) Then Continue For

            If Not IsReverse Then
                objLinks.Add(New LinkViewModel(objBannerLink))
            Else
                objLinks.Insert(0, New LinkViewModel(objBannerLink))
            End If
        Next

        rLinks = objLinks
    End Sub

    Private Sub ExecuteBanner(objLink As LinkViewModel)
        ' A URL starting with "http" (which also covers "https") is navigated to and the menu
        ' check is skipped. A link that matches neither case does nothing.
        If objLink.Url.StartsWith("http") Then
            OnRequestNavigateUrl(objLink.Url)
            Exit Sub
        End If

        If objLink.IsMenu Then MenuViewModel.ShowCommand.Execute(Nothing)
    End Sub

    Public Sub New(objDialogService As IDialogService, objSettings As ISettings, objCommandLineArgs As ICommandLineArgs, objSummaryService As ISummaryService)

        _objDialogService = objDialogService
        _objSettings = objSettings
        _objCommandLineArgs = objCommandLineArgs
        _objSummaryService = objSummaryService

        ' Design-time instances skip startup, argument parsing and process creation. The child
        ' view models below are still built, but they receive a Nothing process.
        If Not ComponentModel.DesignerProperties.GetIsInDesignMode(New DependencyObject) Then
            'is executed when the application runs

            Helpers.StartUp()

            '________________

            Dim strOperator = ""

            Dim arrArgs = objCommandLineArgs.GetArgs

            ' Only the first argument is examined. A missing or empty argument list keeps the
            ' empty string and therefore Solrotor.
            If arrArgs IsNot Nothing AndAlso arrArgs.Length > 0 Then strOperator = arrArgs(0)

            ' The prefix test is case-sensitive: "SC,ABC" selects NWP, while "sc,ABC" keeps
            ' Solrotor.
            If strOperator.StartsWith("SC,") Then _objOperatorApp = enmOperator.NWP

            '________________

            _objGenLogicProcess = New GenLogic.Process(_objOperatorApp, Helpers.Requester)

            '_____________________

            If _objOperatorApp = enmOperator.Solrotor AndAlso Not CBool(Settings("DisclaimerWasShown")) Then
                ' The disclaimer only opens for Solrotor, and only while the
                ' "DisclaimerWasShown" setting is false.
                _objDisclaimerViewModel = New DisclaimerViewModel(_objGenLogicProcess.Disclaimer, Settings)
                _objDisclaimerViewModel.ShowCommand.Execute(Nothing)
            End If

            '________________

            Dim enuMeasuringSystem As enmMeasuringSystem = Nothing

            ' TryParse leaves zero in the variable when the setting is not a member name, and the
            ' next line turns any zero into American; for example, an empty setting ends as
            ' American.
            [Enum].TryParse(CStr(Settings("MeasuringSystem")), enuMeasuringSystem)

            If enuMeasuringSystem = Nothing Then enuMeasuringSystem = enmMeasuringSystem.American

            '________________

            Dim enuToolingAmericanMetric As enmMeasuringSystem = Nothing

            ' Same parsing and fallback, applied to the tooling setting.
            [Enum].TryParse(CStr(Settings("ToolingAmericanMetric")), enuToolingAmericanMetric)

            If enuToolingAmericanMetric = Nothing Then enuToolingAmericanMetric = enmMeasuringSystem.American

            '________________

            Dim objFault As DBController.clsFault = _objGenLogicProcess.SetMeasuringSystem(enuMeasuringSystem, Helpers.Requester)

            ' On a fault the process keeps its default (Metric), and the child view models are
            ' still built, so the menu that the fault points to can be opened.
            If Not objFault.isOK Then

                DialogService.ShowFault(objFault)
            End If

            '________________

            objFault = _objGenLogicProcess.SetToolingAmericanMetric(enuToolingAmericanMetric, Helpers.Requester)

            ' A fault here is shown the same way.
            If Not objFault.isOK Then

                DialogService.ShowFault(objFault)
            End If

        End If

        ' These must come after process creation because each one receives the process and the
        ' operator decided above.
        _objWizardViewModel = New Generator.WizardViewModel(OperatorApp, GenLogicProcess, DialogService, SummaryService)
        _objMenuViewModel = New Generator.MenuViewModel(GenLogicProcess, Settings, DialogService)
        _objToolingSystemSelectionViewModel = New ToolingSystemSelectionViewModel(OperatorApp, GenLogicProcess)

    End Sub

End Class
