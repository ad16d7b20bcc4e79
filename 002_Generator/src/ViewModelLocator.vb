Public Class ViewModelLocator
    Inherits ViewModel

#Region "Properties of VIews"
    Private _MainWindowViewModel As MainWindowViewModel = Nothing
    Public ReadOnly Property MainWindowViewModel() As MainWindowViewModel
        Get
            ' This is created on first read. After ExecuteRestart clears the field, the next read
            ' builds a fresh view model with new services.
            If _MainWindowViewModel Is Nothing Then _MainWindowViewModel = New MainWindowViewModel(New DialogService, New Settings, New CommandLineArgs, New SummaryService)
            Return _MainWindowViewModel
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        ' Subscribe to ViewModel Events
        AddHandler RequestRestart, AddressOf RestartRequested
        ' These handlers are never removed, so every ViewModelLocator created stays subscribed and
        ' acts on each request.
        AddHandler RequestFullRestart, AddressOf FullRestartRequested
    End Sub

#End Region

#Region "Commands"

#Region "Properties for Commands"
    Private _cmdRestartCommand As System.Windows.Input.ICommand = Nothing
#End Region

#Region "Commands Implementation"
    Public ReadOnly Property RestartCommand As System.Windows.Input.ICommand
        Get
            If _cmdRestartCommand Is Nothing Then _cmdRestartCommand = New RelayCommand(AddressOf ExecuteRestart)
            Return _cmdRestartCommand
        End Get
    End Property

    ''' <summary>
    ''' Restart command, which is called from RestartRequested() or via Action Binding
    ''' </summary>
    ''' <remarks>Keep param in command for command bindings</remarks>
    Sub ExecuteRestart(param As Object)
        UiServices.SetBusyState()
        ' Destroy ViewmodelLocator.Property Of MainwindowviewModel
        _MainWindowViewModel = Nothing
        ' Raising this makes bindings read the property again, which builds the new
        ' MainWindowViewModel.
        OnPropertyChanged("MainWindowViewModel")
    End Sub

    ''' <summary>
    ''' Restart Requested From ViewModel
    ''' </summary>
    ''' <remarks>Needed for RequestRestart Event from ViewModel to call Executerestart().  RELAY COMMAND EXECUTE ARGUMENT WILL NOT WORK</remarks>
    Public Sub RestartRequested(sender As Object, e As EventArgs)
        ExecuteRestart(Nothing)
    End Sub

    ''' <summary>
    ''' Required 
    ''' </summary>
    Sub ExecuteFullRestart(param As Object)

        ' Restart the program
        Call System.Windows.Forms.Application.Restart()

        ' Shutdown this program.
        Call Application.Current.Shutdown()

    End Sub

    Public Sub FullRestartRequested(sender As Object, e As EventArgs)
        ' The new instance is launched first, then the running WPF application shuts down.
        ExecuteFullRestart(Nothing)
    End Sub

#End Region

#End Region


End Class
