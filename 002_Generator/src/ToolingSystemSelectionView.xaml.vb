Option Explicit On
Imports DBController
Imports System.Windows
Imports System.Windows.Threading

Public Class ToolingSystemSelectionView

    Private _objViewModel As ToolingSystemSelectionViewModel

    Private Sub ToolingSystemSelectionView_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        _objViewModel = DirectCast(Me.DataContext, ToolingSystemSelectionViewModel)

        With _objViewModel

            'if its a configurator run and their is only one tooling system then take the user to 
            'the tooling system options screen by selecting the system automatically.
            If .OperatorApp = DBController.clsEnums.enmOperator.Configurator AndAlso .ToolingSystems.Count = 1 Then
                StartTimer(.ToolingSystems(0))
            End If

        End With
    End Sub


    Private Sub SelectToolingSystem(sender As Object, e As EventArgs)
        Dim objTimer As DispatcherTimer = TryCast(sender, DispatcherTimer)

        If objTimer IsNot Nothing Then

            'determine to stop the animation from the timed call of this event.
            If _objViewModel.IsToolingSystemShown Then
                ' Selection is skipped when the system is not shown. The timer still stops, so it
                ' ticks at most once.
                _objViewModel.SelectCommand.Execute(objTimer.Tag)
            End If
            objTimer.Stop()
        End If

    End Sub

    Private Sub StartTimer(fToolingSystem As ToolingSystemViewModel)
        ' This constructor overload starts the timer at once. ApplicationIdle delays the tick
        ' until the loaded screen has settled.
        Dim timer As New System.Windows.Threading.DispatcherTimer(TimeSpan.FromSeconds(0.5), DispatcherPriority.ApplicationIdle, AddressOf SelectToolingSystem, Application.Current.Dispatcher)
        ' Tag carries the system to select into the tick handler.
        timer.Tag = fToolingSystem
    End Sub
End Class
