' Drives the disclaimer window. WindowState opens and closes it, and each change is sent to
' bindings. Continue records in the injected settings that the disclaimer was accepted, saves it,
' closes the window and asks for a restart. Cancel only asks for the window to close. The commands
' are created the first time they are read and then reused.
Imports Xceed.Wpf.Toolkit

Partial Public Class DisclaimerViewModel
    Inherits ViewModel

    ''' <summary>
    ''' Starts Closed, so the window appears only after ShowCommand runs. The setter raises a change
    ''' notification on every assignment, even when the value has not changed.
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

    Private _cmdShowCommand As System.Windows.Input.ICommand
    Private _cmdContinueCommand As System.Windows.Input.ICommand
    Private _cmdCancelCommand As System.Windows.Input.ICommand

    Private _Disclaimer As String
    Private _Settings As Generator.ISettings

    Public ReadOnly Property Settings() As Generator.ISettings
        Get
            Return Me._Settings
        End Get
    End Property

    Public ReadOnly Property Disclaimer() As String
        Get
            Return Me._Disclaimer
        End Get
    End Property

    ''' <summary>
    ''' Created on first read and cached. Later reads return the same command instance, and so does
    ''' each of the other two command properties.
    ''' </summary>
    Public ReadOnly Property ShowCommand() As System.Windows.Input.ICommand
        Get
            If Me._cmdShowCommand Is Nothing Then
                Me._cmdShowCommand = New RelayCommand(AddressOf Me.ExecuteShow)
            End If

            Return Me._cmdShowCommand
        End Get
    End Property

    Public ReadOnly Property ContinueCommand() As System.Windows.Input.ICommand
        Get
            If Me._cmdContinueCommand Is Nothing Then
                Me._cmdContinueCommand = New RelayCommand(AddressOf Me.ExecuteSave)
            End If

            Return Me._cmdContinueCommand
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
    ''' <summary>
    ''' A bare file name. No folder is added here.
    ''' </summary>
    Public ReadOnly Property CompanyLogoImage() As String
        Get
            Return "LogoCompany.jpg"
        End Get
    End Property
    Public Sub New(ByVal strDisclaimer As String, ByVal objSettings As Generator.ISettings)
        Me._Disclaimer = strDisclaimer
        Me._Settings = objSettings
    End Sub

    Private Sub ExecuteShow(ByVal parm As Object)
        Me.WindowState = WindowState.Open
    End Sub

    Private Sub ExecuteSave(ByVal parm As Object)
        ' Shows the wait cursor. UiServices clears it once the dispatcher goes idle after this
        ' handler and the restart request have run.
        UiServices.SetBusyState()
        ' The flag is written and persisted before OnRequestRestart is raised. Whatever handles
        ' the restart therefore finds it already saved.
        Me.Settings("DisclaimerWasShown") = True
        Me.Settings.Save()
        Me.WindowState = WindowState.Closed
        Me.OnRequestRestart()
    End Sub

    ''' <summary>
    ''' Raises only the close request. WindowState and the saved flag are left as they were.
    ''' </summary>
    Private Sub ExecuteCancel(ByVal parm As Object)
        Me.OnRequestClose()
    End Sub

End Class
