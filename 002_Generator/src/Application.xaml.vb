' At startup the app shows a splash screen and applies the saved culture (en-US when empty) to
' both thread cultures and to the WPF element language. It then reads the first command-line
' argument. When that argument starts with "SC,", a named mutex allows only one instance, and a
' second instance shows a message and shuts down. Otherwise the main window is chosen from the
' private label exposed through the ViewModelLocator resource. On exit the app releases the mutex
' if it holds it.
Imports System.Globalization
Imports System.Threading
Imports System.Windows
Imports System.Windows.Markup
Imports DBController

Class Application

    ''' <summary>
    ''' This is set only when the app is launched with the "SC," switch and gets ownership; the
    ''' failed-acquire path resets it to Nothing.
    ''' </summary>
    Private _Mutex As Mutex = Nothing

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs)
        Dim objSplash As New SplashScreen("/images/LogoAbout.jpg")
        ' The arguments are autoClose and topMost, so the splash stays on top and closes once the
        ' application has loaded.
        objSplash.Show(True, True)

        Dim currentCulture As String = My.Settings.Culture
        If currentCulture = "" Then currentCulture = "en-US"
        System.Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(currentCulture, True)
        System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(currentCulture, True)
        ' OverrideMetadata can run only once per type, so this must run before any element exists
        ' and only once per process.
        FrameworkElement.LanguageProperty.OverrideMetadata(GetType(FrameworkElement), New FrameworkPropertyMetadata(XmlLanguage.GetLanguage(CultureInfo.CurrentUICulture.IetfLanguageTag)))


        '' get the parameter
        Dim mySwitch As String = ""
        Dim myNewArgs As New CommandLineArgs
        Dim myCommandLineParams As String() = myNewArgs.GetArgs
        If myCommandLineParams IsNot Nothing Then
            If myCommandLineParams.Length > 0 Then
                mySwitch = myCommandLineParams(0)
            End If
        End If
        ''is SOLIDCAM executing syrotra?
        If mySwitch.StartsWith("SC,") Then
            ''yes, it is solidcam calling this routine

            _Mutex = New Mutex(False, "SolidCamSyroTraius")
            ' A timeout of zero returns at once; False means another process already owns the
            ' named mutex.
            If Not _Mutex.WaitOne(0, False) Then
                _Mutex.Close()
                If _Mutex IsNot Nothing Then _Mutex.Dispose()
                _Mutex = Nothing
                ' The hidden window only gives the message box an owner.
                Dim objOwner As New Window With {.Visibility = Visibility.Hidden}
                objOwner.Show()
                System.Windows.MessageBox.Show(objOwner, "SyroTraius already running", "SyroTraius")
                System.Windows.Application.Current.Shutdown()
                Exit Sub
            End If
        End If
        ' This needs a "ViewModelLocator" resource of that type; otherwise the lookup or cast
        ' throws.
        Dim myViewModelLocator As ViewModelLocator = CType(Application.Current.FindResource("ViewModelLocator"), ViewModelLocator)
        Select Case myViewModelLocator.MainWindowViewModel.GenLogicProcess.PrivateLabel
            Case clsEnums.enmPrivateLabel.Generator
                Dim objMainW As New MainWindowJalrelix
                objMainW.Show()
            Case Else
                Dim objMainW As New MainWindow
                objMainW.Show()
        End Select



    End Sub

    Private Sub Application_Exit(sender As Object, e As ExitEventArgs)
        If _Mutex IsNot Nothing Then
            ' ReleaseMutex is valid here because _Mutex is non-Nothing only after WaitOne
            ' succeeded.
            _Mutex.ReleaseMutex()
            _Mutex.Close()
            If _Mutex IsNot Nothing Then _Mutex.Dispose()
            _Mutex = Nothing
        End If
    End Sub

End Class
