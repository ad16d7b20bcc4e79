' Shared helpers used across the application. StartUp logs in with a user name and password taken
' from configuration and keeps the resulting requester. UITranslate and the menu view model's help
' lookup depend on that requester, so StartUp has to run first. The reporting helpers show a
' message box and write the same text to a log file. The location helpers derive the picture and
' help folders from the brand code in the app settings. An attached property lets a WebBrowser
' show an HTML string, and UiServices shows a wait cursor until the dispatcher is idle.
Option Explicit On
Imports System.Drawing.SystemIcons
Imports System.IO
Imports DBController
Imports System.Drawing
Imports System.ComponentModel
Imports System.Xml.XPath
Imports System.Xml.Serialization

Public Class Helpers
#Region "Properties"
    Private Shared _ClassName As String = "modWinF"
    Private Shared _Requester As clsRequester
    ''' <summary>
    ''' Cached brand label, filled lazily by GetDrawingsLocation.
    ''' </summary>
    Private Shared _PrivateLabel As DBController.clsEnums.enmPrivateLabel

#End Region
#Region "Properties - Get"
    Friend Shared ReadOnly Property Requester() As DBController.clsRequester
        Get
            Return _Requester
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Each of the three steps reports a failure and then ends the process with exit code 0, so a
    ''' failed login never returns to the caller.
    ''' </summary>
    Friend Shared Sub StartUp()
        'Requester wird durch LogIn(..) gesetzt und über ReturnCode zurück übergeben. 
        Dim strFctName As String = "StartUp"
        Dim objFault As New DBController.clsFault
        ' The config lookup reports its status in this string. Only a value starting with "ok;",
        ' in any case, counts as success.
        Dim strSecurity As String = ""

        Dim strUser As String = DBController.MyController.GetConfigValueFromApplicationSetting(My.Settings.UserName, strSecurity)
        If Not strSecurity.StartsWith("ok;", StringComparison.OrdinalIgnoreCase) Then
            Helpers.SendMessage(strFctName & ": Login Failed", "Failed getting the UserName", "TRGT-170207-1822", False)
            Environment.Exit(0)
        End If

        ' Cleared so the password check cannot pass on the status left over from the user name
        ' lookup.
        strSecurity = ""
        Dim strPassword As String = DBController.MyController.GetConfigValueFromApplicationSetting(My.Settings.Pwd, strSecurity)
        If Not strSecurity.StartsWith("ok;", StringComparison.OrdinalIgnoreCase) Then
            Helpers.SendMessage(strFctName & ": Login Failed", "Failed getting the Pwd", "TRGT-170207-1824", False)
            Environment.Exit(0)
        End If

        ' The stored language setting is translated to the enum value the login call expects.
        Dim enmLang As DBController.clsEnums.enmLanguage = DBController.clsEnums.TranslateEnmLanguage(My.Settings.Language)
        objFault = DBController.ccSecurity.LogInByNamePwd(strUser, strPassword, enmLang, _Requester, Nothing, "")
        If objFault.isOK = False Then
            Helpers.SendMessage(strFctName & ": Login Failed", objFault.StringForMessageBox, "TRGT-111201-171601", True)
            Environment.Exit(0)
        End If
    End Sub

    ''' <summary>
    ''' Till we have an email address, this actually only provides a Messagebox
    ''' </summary>
    ''' <param name="vSubject"></param>
    ''' <param name="vMessage"></param>
    ''' <returns></returns>
    Friend Shared Function SendMessage(ByVal vSubject As String, ByVal vMessage As String, ByVal vUniqueCode As String, ByVal vSendMail As Boolean) As String

        ' The brand code picks the company named in the box: N keeps the default, while K and G
        ' select the other two names. Any other code shows a warning and returns the warning text
        ' at once, so the message itself is neither shown nor logged. Otherwise the result is
        ' "OK".
        Dim strPL As String = DBController.MyController.GetConfigValueFromAppSetting("SyroTraerator.PL")
        Dim strCompany As String = "Lanvirio"
        If strPL <> "N" Then
            If strPL = "K" Then
                strCompany = "Ixrivik"
            ElseIf strPL = "G" Then
                strCompany = "Jalrelix"
            Else
                MsgBox("Can only handle N or K or G", MsgBoxStyle.Exclamation)
                Return "Can only handle N or K or G"
            End If
        End If

        MsgBox(vSubject & vbNewLine & vMessage & vbNewLine & "Code: " & vUniqueCode & vbNewLine & "Please contact " & strCompany & ".", MsgBoxStyle.Critical)
        ' Produces a log line such as "StartUp: Login Failed: Failed getting the Pwd; <code>",
        ' written under the product name.
        Dim strLogString As String = vSubject & ": " & vMessage & "; " & vUniqueCode
        DBController.Tools.LogToTextFile.WriteMessage(strLogString, My.Application.Info.ProductName)
        Return "OK"
    End Function
    ''' <summary>
    ''' Always names Lanvirio, whatever the brand setting, and logs the exception with the
    ''' message.
    ''' </summary>
    Friend Shared Function SendException(ByVal vSubject As String, ByVal vMessage As String, ByVal vUniqueCode As String, ByVal vException As Exception, ByVal vSendMail As Boolean) As String
        MsgBox(vSubject & vbNewLine & vMessage & vbNewLine & "Code: " & vUniqueCode & vbNewLine & "Please contact Lanvirio", MsgBoxStyle.Critical)
        DBController.Tools.LogToTextFile.WriteException(vSubject & ": " & vMessage & "; " & vUniqueCode, vException, My.Application.Info.ProductName)
        Return "OK"
    End Function

    ''' <summary>
    ''' Gets the directory where the drawings exist. 
    ''' </summary>
    ''' <returns></returns>
    Friend Shared Function GetDrawingsLocation() As String
        ' Loads the label whenever the field still holds its default value. GetPrivateLabel ends
        ' the process on an unknown code.
        If _PrivateLabel = Nothing Then _PrivateLabel = GetPrivateLabel()

        ' The root is used unchanged if it is the app's own "\images\" folder or already ends in
        ' "\<label>\". Otherwise the label text is appended with no trailing separator: root
        ' "D:\Pics\" with label X gives "D:\Pics\X".
        If MyController.PictureRootFolder.Equals(My.Application.Info.DirectoryPath & "\images\", StringComparison.OrdinalIgnoreCase) OrElse MyController.PictureRootFolder.EndsWith("\" & _PrivateLabel.FastToString() & "\", StringComparison.OrdinalIgnoreCase) Then
            Return MyController.PictureRootFolder
        Else
            Return (MyController.PictureRootFolder & _PrivateLabel.FastToString)
        End If
    End Function
    Friend Shared Function GetHelpLocation() As String
        ' The whole path is lowercased before every "images" is replaced. For example,
        ' "C:\App\images\" becomes "c:\app\Help\".
        Dim strDir As String = GetDrawingsLocation().ToLowerInvariant().Replace("images", "Help")

        If strDir.Equals(My.Application.Info.DirectoryPath & "\help\", StringComparison.OrdinalIgnoreCase) Then
            ' Only the app's own help folder is unpacked before use. Any other location is
            ' returned as it is.
            ccHelper.UnZipUpdateFolder(strDir)
        End If
        Return strDir
    End Function
    Friend Shared Function GetPrivateLabel() As DBController.clsEnums.enmPrivateLabel
        ' Maps N, K and G to the three labels. Any other code shows a critical box and ends the
        ' process, so the Return Nothing after Exit is not reached.
        Dim strPL As String = DBController.MyController.GetConfigValueFromAppSetting("SyroTraerator.PL")
        If strPL = "N" Then
            Return DBController.clsEnums.enmPrivateLabel.Lanvirio
        ElseIf strPL = "K" Then
            Return DBController.clsEnums.enmPrivateLabel.Ixrivik
        ElseIf strPL = "G" Then
            Return DBController.clsEnums.enmPrivateLabel.Jalrelix
        Else
            MsgBox("I can only handle N for Lanvirio, K for Zenrolin, G for Jalrelix", MsgBoxStyle.Critical)
            System.Environment.Exit(0)
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Looks if text of pattern $text$ exists in database. If yes, translations are taken. If not, $text$ (dollar sign and text) is shown so that you know that the translation is missing
    ''' </summary>
    ''' <param name="pText"></param>
    ''' <returns></returns>
    Friend Shared Function UITranslate(ByVal pText As String) As String
        ' Reads _Requester, so StartUp must have run. When no translation is stored, English
        ' returns the text unchanged: "Save" stays "Save", while a non-English UI shows "$Save$".
        Dim strUIText As String = ""
        Dim strReturn As String = ccHelper.GetLocalizedUIText("UserText", pText, Nothing, _Requester)

        If (strReturn <> "") Then strUIText = strReturn

        If _Requester.UILang <> DBController.clsEnums.enmLanguage.English Then
            If (strReturn = "") Then
                strUIText = "$" & pText & "$"
            End If
        Else
            If (strReturn = "") Then
                strUIText = pText
            End If
        End If

        Return strUIText
    End Function

#Region "Attached properties"
    ''' <summary>
    ''' The page a WebBrowser shows, bound as local:Helpers.Html="{Binding ...}". NavigateToString
    ''' refuses an empty string, so Nothing or "" shows a blank page.
    ''' </summary>
    Public Shared ReadOnly HtmlProperty As DependencyProperty = DependencyProperty.RegisterAttached("Html", GetType(String), GetType(Helpers), New PropertyMetadata(Nothing, AddressOf Html_Changed))

    ''' <summary>
    ''' These shared Get/Set accessors are what XAML calls for the attached property.
    ''' </summary>
    Public Shared Function GetHtml(ByVal objElement As DependencyObject) As String
        Return objElement.GetValue(HtmlProperty)
    End Function

    Public Shared Sub SetHtml(ByVal objElement As DependencyObject, ByVal value As String)
        objElement.SetValue(HtmlProperty, value)
    End Sub

    Private Shared Sub Html_Changed(ByVal objElement As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' Implicit conversion: when the value changes on any element other than a WebBrowser, this
        ' line throws.
        Dim objBrowser As System.Windows.Controls.WebBrowser = objElement
        If String.IsNullOrEmpty(e.NewValue) Then
            objBrowser.Navigate("about:blank")
        Else
            objBrowser.NavigateToString(e.NewValue)
        End If
    End Sub
#End Region

End Class

''' <summary>
''' Shows a wait cursor during a burst of UI work and removes it automatically once the dispatcher
''' is idle. The class has only shared members and a private constructor.
''' </summary>
Public NotInheritable Class UiServices
    ''' <summary>
    ''' Shared busy flag. A call that does not change it does nothing, so at most one timer is
    ''' started per busy period.
    ''' </summary>
    Private Shared IsBusy As Boolean

    Private Sub New()
    End Sub

    Public Shared Sub SetBusyState()
        SetBusyState(True)
    End Sub

    Private Shared Sub SetBusyState(busy As Boolean)
        If busy <> IsBusy Then
            IsBusy = busy
            ' Setting Nothing removes the override, so each element's own cursor returns.
            System.Windows.Input.Mouse.OverrideCursor = If(busy, System.Windows.Input.Cursors.Wait, Nothing)
            If IsBusy Then
                ' A zero-interval timer at ApplicationIdle priority. This constructor starts it at
                ' once, but it ticks only after all higher-priority queued work, such as layout
                ' and rendering, has run. The local variable is not needed afterwards because the
                ' dispatcher keeps the running timer.
                Dim _
                    dt As _
                        New System.Windows.Threading.DispatcherTimer(System.TimeSpan.FromSeconds(0),
                                                                     System.Windows.Threading.DispatcherPriority.
                                                                         ApplicationIdle,
                                                                     AddressOf dispatcherTimer_Tick,
                                                                     System.Windows.Application.Current.
                                                                         Dispatcher)
            End If
        End If
    End Sub

    Private Shared Sub dispatcherTimer_Tick(sender As Object, e As EventArgs)
        ' Clears the busy state and stops the timer, so the tick runs once per busy period.
        Dim dispatcherTimer As System.Windows.Threading.DispatcherTimer = TryCast(sender, System.Windows.Threading.DispatcherTimer)

        If dispatcherTimer IsNot Nothing Then
            SetBusyState(False)
            dispatcherTimer.Stop()
        End If
    End Sub
End Class
