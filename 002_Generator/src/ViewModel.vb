Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Base for the view models. PropertyChanged is per instance, but the other events are Shared, so a
''' handler added once receives the request from whichever view model raises it.
''' </summary>
Public Class ViewModel
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Raised when a property on this object has a new value.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raised when the application needs to restart the program
    ''' during activate run.
    ''' </summary>
    ''' <remarks>This module is stateful</remarks>
    Public Shared Event RequestRestart As EventHandler

    ''' <summary>
    ''' Raised when the application needs to restart program
    ''' The files are restore to the original state.  Like the flat files, and settings.
    ''' MDB file are NOT restored to original state.
    ''' </summary>
    Public Shared Event RequestFullRestart As EventHandler

    ''' <summary>
    ''' Raised when a user selects Quit in menu.
    ''' </summary>
    Public Shared Event RequestClose As EventHandler

    ''' <summary>
    ''' Raised when a menu is shown
    ''' </summary>
    Public Shared Event MenuShown As EventHandler

    ''' <summary>
    ''' Raised when a menu is hidden
    ''' </summary>
    Public Shared Event MenuHidden As EventHandler

    ''' <summary>
    ''' Raised when the program is changing the pick between InPro and ExPro, and Transfer System.
    ''' </summary>
    Public Shared Event ToolingSystemChanged As EventHandler(Of ToolingSystemChangedEventArgs)

    ''' <summary>
    ''' Raised when hyperlink is clicked or a menu item has ulr
    ''' </summary>
    Public Shared Event RequestNavigateUrl As EventHandler(Of RequestNavigateUrlEventArgs)

    ''' <summary>
    ''' Raises this object's PropertyChanged event.
    ''' </summary>
    ''' <param name="strPropertyName">The property that has a new value.</param>
    Protected Overridable Sub OnPropertyChanged(ByVal strPropertyName As String)
        ' Reading the event's backing delegate into a local means the null check and the call use
        ' the same delegate, even if a handler is removed in between.
        Dim objhandler As System.ComponentModel.PropertyChangedEventHandler = PropertyChangedEvent
        If objhandler IsNot Nothing Then
            objhandler.Invoke(Me, New System.ComponentModel.PropertyChangedEventArgs(strPropertyName))
        End If
    End Sub

    ''' <summary>
    ''' Shared function to raise RequestRestart Event
    ''' </summary>
    ''' <remarks>This function should live in each module's ExecuteRestart()</remarks>
    Protected Sub OnRequestRestart()
        ' The event is Shared, so every subscriber, such as each ViewModelLocator, handles this
        ' request. The sender is the raising view model.
        RaiseEvent RequestRestart(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Shared function to raise RequestFullRestart Event
    ''' </summary>
    ''' <remarks>This function should live an Executefullrestart() in ViewModelLocator, and that should call here</remarks>
    Protected Sub OnRequestFullRestart()
        ' Subscribers stay referenced by the Shared event for the life of the program unless they
        ' remove their handlers.
        RaiseEvent RequestFullRestart(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Shared function to raise RequestClose Event
    ''' </summary>
    ''' <remarks>While this function will be called by OnRequestClose() in ViewModelLocator.  This function should not be in Viewmodel.</remarks>
    Protected Sub OnRequestClose()
        RaiseEvent RequestClose(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Shared function to raise MenuShow Event
    ''' </summary>
    ''' <remarks>This should be called from a module when it wants to activatemenus again.  (Ambassador Uses This)</remarks>
    Protected Sub OnMenuShown()
        RaiseEvent MenuShown(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Shared function to raise MenuHidden Event
    ''' </summary>
    ''' <remarks>This should be called from a module when it wants to deactivatemenus.  (Ambassador Uses This)</remarks>
    Protected Sub OnMenuHidden()
        RaiseEvent MenuHidden(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Shared function to raise ToolingSystemChanged Event
    ''' </summary>
    ''' <remarks>This should be called from ViewModel Locator, but MainWindow is listening and calling it also.</remarks>
    Protected Sub OnToolingSystemChanged(ToolingSystem As clsEnums.enmToolingSystem)
        ' Each raise builds new arguments carrying the chosen system. Listeners read the value
        ' from the arguments, not from the sender.
        RaiseEvent ToolingSystemChanged(Me, New ToolingSystemChangedEventArgs(ToolingSystem))
    End Sub

    ''' <summary>
    ''' Shared function to raise RequestNavigateUrl Event
    ''' </summary>
    ''' <remarks>This causes an URL to load in browser.</remarks>
    Protected Sub OnRequestNavigateUrl(Url As String)
        ' The Url is handed on exactly as given. Nothing is checked here, so an empty or Nothing
        ' value reaches the listener as is.
        RaiseEvent RequestNavigateUrl(Me, New RequestNavigateUrlEventArgs(Url))
    End Sub

End Class

''' <summary>
''' Event argument to set ToolingSystem. changed from Mainwindowviewmodel
''' </summary>
Public Class ToolingSystemChangedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The setter is public, so a handler can change the value and later handlers see that change.
    ''' </summary>
    Public Property ToolingSystem As clsEnums.enmToolingSystem

    Public Sub New(objToolingSystem As clsEnums.enmToolingSystem)
        Me.ToolingSystem = objToolingSystem
    End Sub
End Class

''' <summary>
''' Event argument to request browser to navigate to Url.
''' </summary>
Public Class RequestNavigateUrlEventArgs
    Inherits EventArgs

    Public Property Url As String

    Public Sub New(objUrl As String)
        Me.Url = objUrl
    End Sub
End Class
