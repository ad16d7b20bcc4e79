' Stand-in for the Xceed WPF toolkit, a library that no package registry here serves. Only what
' the Generator calls is here: a ChildWindow shows its content over its parent while its
' WindowState is Open and hides it when Closed. Its look is in Themes\Generic.xaml.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")>
<Assembly: ThemeInfo(ResourceDictionaryLocation.None, ResourceDictionaryLocation.SourceAssembly)>

Public Enum WindowState
    Closed
    Open
End Enum

Public Class ChildWindow
    Inherits ContentControl

#Region "Properties"
    Public Shared ReadOnly WindowStateProperty As DependencyProperty = DependencyProperty.Register("WindowState", GetType(WindowState), GetType(ChildWindow), New FrameworkPropertyMetadata(WindowState.Closed, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnWindowStateChanged))
    Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.Register("Title", GetType(String), GetType(ChildWindow))
    Public Shared ReadOnly CloseButtonVisibilityProperty As DependencyProperty = DependencyProperty.Register("CloseButtonVisibility", GetType(Visibility), GetType(ChildWindow), New PropertyMetadata(Visibility.Visible))
    Private _bolDialogResult As Boolean?
#End Region

#Region "Properties - Get/Set"
    Public Property WindowState As WindowState
        Get
            Return CType(GetValue(WindowStateProperty), WindowState)
        End Get
        Set(value As WindowState)
            SetValue(WindowStateProperty, value)
        End Set
    End Property

    Public Property Title As String
        Get
            Return CStr(GetValue(TitleProperty))
        End Get
        Set(value As String)
            SetValue(TitleProperty, value)
        End Set
    End Property

    Public Property CloseButtonVisibility As Visibility
        Get
            Return CType(GetValue(CloseButtonVisibilityProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(CloseButtonVisibilityProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Setting a result closes the window.
    ''' </summary>
    Public Property DialogResult As Boolean?
        Get
            Return _bolDialogResult
        End Get
        Set(value As Boolean?)
            _bolDialogResult = value
            WindowState = WindowState.Closed
        End Set
    End Property
#End Region

    Public Event Closed As EventHandler

#Region "Constructors"
    Shared Sub New()
        DefaultStyleKeyProperty.OverrideMetadata(GetType(ChildWindow), New FrameworkPropertyMetadata(GetType(ChildWindow)))
    End Sub

    Public Sub New()
        Visibility = Visibility.Collapsed
    End Sub
#End Region

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        Dim objCloseButton As Button = TryCast(GetTemplateChild("PART_CloseButton"), Button)
        If objCloseButton IsNot Nothing Then AddHandler objCloseButton.Click, Sub() WindowState = WindowState.Closed
    End Sub

    Private Shared Sub OnWindowStateChanged(objSender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(objSender, ChildWindow).ShowOrHide()
    End Sub

    ''' <summary>
    ''' This stub only switches Visibility. The toolkit's ChildWindow also offers modal display
    ''' through IsModal, which this stub lacks.
    ''' </summary>
    Private Sub ShowOrHide()
        If WindowState = WindowState.Open Then
            Visibility = Visibility.Visible
        Else
            Visibility = Visibility.Collapsed
            RaiseEvent Closed(Me, EventArgs.Empty)
        End If
    End Sub

End Class
