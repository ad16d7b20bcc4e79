' Backs the tooling-system selection screen. At construction it turns the process's tooling
' systems into item view models, and it supplies the screen's title and description texts and
' private-label images. Choosing an item through SelectCommand marks the app busy, reports the
' chosen tooling system through OnToolingSystemChanged, and hides the selection by clearing
' IsToolingSystemShown.
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input

Partial Public Class ToolingSystemSelectionViewModel
    Inherits ViewModel

    Private _SelectCommand As ICommand
    ''' <summary>
    ''' Starts True; a selection sets it to False.
    ''' </summary>
    Private _IsToolingSystemShown As Boolean = True

    Private _objGenLogicProcess As DBController.GenLogic.Process
    Private _objOperator As DBController.clsEnums.enmOperator
    Private _objToolingSystems As List(Of ToolingSystemViewModel)

    Public ReadOnly Property IsToolingSystemShown
        Get
            Return _IsToolingSystemShown
        End Get
    End Property

    ''' <summary>
    ''' Returns the operator enum boxed as Object.
    ''' </summary>
    Public ReadOnly Property OperatorApp As Object
        Get
            Return _objOperator
        End Get
    End Property

    ''' <summary>
    ''' Read from the process on each access, so it follows the process's current label.
    ''' </summary>
    Public ReadOnly Property PrivateLabel() As DBController.clsEnums.enmPrivateLabel
        Get
            Return _objGenLogicProcess.PrivateLabel
        End Get
    End Property

    ''' <summary>
    ''' Sorts the process's list with SortByToolingSystem and then reverses it, so items appear in
    ''' the opposite of that sort order.
    ''' </summary>
    Private Sub InitToolingSystems(ByRef rToolingSystems As List(Of ToolingSystemViewModel))
        Dim objToolingSystems As New List(Of ToolingSystemViewModel)
        Dim objToolingSystemList = _objGenLogicProcess.ToolingSystemList

        objToolingSystemList.SortByToolingSystem()

        objToolingSystemList.Reverse()

        For Each objToolingSystem As DBController.clsToolingSystem In objToolingSystemList
            objToolingSystems.Add(New ToolingSystemViewModel(objToolingSystem))
        Next

        rToolingSystems = objToolingSystems
    End Sub

    ''' <summary>
    ''' Looks up one UI entity by designation at index 0 and returns its localized text through
    ''' rText.
    ''' </summary>
    Private Sub InitText(Designation As String, ByRef rText As String)
        Dim objUIEntity As DBController.clsUIEntity = Nothing
        DBController.GenLogic.GenLogicHelper.GetUIEntity(Designation, 0, objUIEntity, Generator.Helpers.Requester, False)
        rText = objUIEntity.TextLocalized
    End Sub

    Public Sub New(objOperator As DBController.clsEnums.enmOperator, objGenLogicProcess As DBController.GenLogic.Process)
        _objOperator = objOperator
        _objGenLogicProcess = objGenLogicProcess
        InitToolingSystems(_objToolingSystems)
    End Sub


    Public ReadOnly Property ToolingSystems As List(Of ToolingSystemViewModel)
        Get
            Return _objToolingSystems
        End Get
    End Property

    ''' <summary>
    ''' Both images apply only when a private label is set; with None the binding gets Nothing.
    ''' </summary>
    Public ReadOnly Property MainTextImage() As String
        Get
            If PrivateLabel = DBController.clsEnums.enmPrivateLabel.None Then
                Return Nothing
            Else
                Return "LogoMainText.png"
            End If
        End Get
    End Property

    Public ReadOnly Property BackgroundImage() As String
        Get
            If PrivateLabel = DBController.clsEnums.enmPrivateLabel.None Then
                Return Nothing
            Else
                Return "LogoMainBackground.jpg"
            End If
        End Get
    End Property

    Private _MainTitle As String
    Public ReadOnly Property MainTitle() As String
        Get
            ' Cached after the first successful lookup; a Nothing text makes the lookup run again
            ' on the next read.
            If _MainTitle Is Nothing Then InitText("Generator.MainTitle", _MainTitle)
            Return _MainTitle
        End Get
    End Property

    Private _Description As String
    Public ReadOnly Property Description() As String
        Get
            If _Description Is Nothing Then InitText("Generator.Description", _Description)
            Return _Description
        End Get
    End Property


    Public ReadOnly Property SelectCommand As ICommand
        Get
            If _SelectCommand Is Nothing Then
                _SelectCommand = New RelayCommand(Of ToolingSystemViewModel)(AddressOf ExecuteSelectCommand)
            End If

            Return _SelectCommand
        End Get
    End Property

    Private Sub ExecuteSelectCommand(objToolingSystem As ToolingSystemViewModel)
        ' The busy state is set before the change is raised, and the selection is hidden only
        ' after that call returns.
        UiServices.SetBusyState()
        OnToolingSystemChanged(objToolingSystem.ToolingSystem)
        _IsToolingSystemShown = False
        OnPropertyChanged("IsToolingSystemShown")
    End Sub
End Class
