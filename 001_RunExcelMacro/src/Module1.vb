' Runs a macro inside an Excel workbook from the command line. Main checks the argument count,
' turns relative paths into absolute ones, attaches to a running Excel or starts a new one, opens
' the first path as a workbook and calls its CreateFinalToolSheet_external procedure with the next
' one or two paths. Logging is on only when a log file already exists next to the exe; that file
' is reset at start, and each LogPrint call then appends a timestamped entry. Errors anywhere in
' Main are sent to one handler at its end, which logs them and sets exit code 1.
Imports EX = Microsoft.Office.Interop.Excel
Imports System.Windows.Forms
Imports System.Threading
Imports System.Globalization
Imports System.IO

Module Module1
    ''' <summary>
    ''' Version text shown in the message box title and in the log header.
    ''' </summary>
    Dim _appVersion As String = "2010_08_11"

    Private _exeDirectory As String = My.Application.Info.DirectoryPath
    Private _sLOGfile As String = Path.Combine(_exeDirectory, "RunExcelMacro.log")
    ''' <summary>
    ''' Set only by Main when the log file exists; LogPrint writes nothing while it is False.
    ''' </summary>
    Private _bLogON As Boolean = False

    Sub Main()
        Dim a As Integer
        Dim sArg As Object
        Dim sTitleMsg As String = My.Application.Info.Title & " - Ver.:" & _appVersion
        On Error GoTo ErrorHandler

        Dim objExcelApp As EX.Application
        Dim objWorkBook As EX.Workbook

        Dim asCmdLineArgs() As String

        Dim MyCurrentCultureInfo As CultureInfo

        Dim sMsg As String
        Dim MyMsgBoxResult As MsgBoxResult

        ' The file acts as a switch: deleting it and reopening it for Output starts each run with
        ' a log that holds only the header.
        If File.Exists(_sLOGfile) Then
            _bLogON = True
            Kill(_sLOGfile)
            FileOpen(1, _sLOGfile, OpenMode.Output)
            PrintLine(1, "--- Ativity log of RunExcelMacro.exe ver.:" & _appVersion & " --- (" & Date.Now.ToString & ")")
            PrintLine(1, "")
            FileClose(1)
            LogPrint("CommandLineArgs=" & Command())
            LogPrint("My.Application.CommandLineArgs.Count=" & My.Application.CommandLineArgs.Count.ToString)
        End If

        ' The current process always matches its own module name, so a count above 1 means another
        ' copy is running; this copy then leaves without showing a message.
        If Process.GetProcessesByName(IO.Path.GetFileNameWithoutExtension(Process.GetCurrentProcess.MainModule.ModuleName)).Length > 1 Then
            LogPrint("Another instance of the program is already running")
            LogPrint("Unexpected applicaton exit!")
            Exit Sub
        End If


        ' With fewer than three arguments only the usage text is shown, and Excel is never
        ' touched.
        If My.Application.CommandLineArgs.Count < 3 Then
            sMsg = String.Format("This utility runs Excel macros." & "{0}" & _
                                  "{0}These three parameters must be used with RunExcelMacro.exe to run this macro: ""*.xls_TemplateFullPath"" ""d.xml_FullFilePath"" ""*.xls_ResultFullPath""" & "{0}(Quotes are necessary)" & "{0}" & _
                                  "{0}To start with monitoring and writing of activity log, you have to create and place a RunExcelMacro.log text file next to this .exe", vbCrLf)
            LogPrint(sMsg)
            MyMsgBoxResult = MsgBox(sMsg, MsgBoxStyle.Information, sTitleMsg)
            GoTo ApplicationExit
        End If

        ReDim asCmdLineArgs(My.Application.CommandLineArgs.Count - 1)
        a = 0
        For Each sArg In My.Application.CommandLineArgs
            ' Quotes are stripped; a path without ":\" that is not a "\\server\share" path is taken
            ' relative to the exe folder, e.g. "data\d.xml" becomes the exe folder plus "\data\d.xml".
            asCmdLineArgs(a) = Trim(Replace(CStr(sArg), """", ""))
            ' A path such as "C:\t.xls" or "\\srv\s\t.xls" is left unchanged.
            If InStr(1, asCmdLineArgs(a), ":\") = 0 AndAlso Left(asCmdLineArgs(a), 2) <> "\\" Then
                If Left(asCmdLineArgs(a), 1) = "\" Then
                    asCmdLineArgs(a) = My.Application.Info.DirectoryPath & asCmdLineArgs(a)
                Else
                    asCmdLineArgs(a) = My.Application.Info.DirectoryPath & "\" & asCmdLineArgs(a)
                End If
            End If
            LogPrint("sArgsArray(" & a.ToString & ")=" & asCmdLineArgs(a))
            a += 1
        Next

        ' a holds the number of arguments read in the loop above.
        If a >= 2 Then
            ' Returns Nothing when no Excel is running, and a new instance is then created.
            objExcelApp = GetExcelObject("Excel.Application")

            If objExcelApp Is Nothing Then
                LogPrint("New instance of Excel will be started")
                objExcelApp = CreateObject("Excel.Application")

                If objExcelApp Is Nothing Then
                    ' MS Excel is not installed please install or reinstall the tool kit
                    sMsg = String.Format("It appears MS Excel is not installed on your PC. Excel must be installed before running this utility." & "{0}" & _
                                         "{0}This utility will be now terminated.", vbCrLf)
                    LogPrint(sMsg)
                    MyMsgBoxResult = MsgBox(sMsg, MsgBoxStyle.Information, sTitleMsg)
                    GoTo ApplicationExit
                Else
                    ' Kept hidden while the workbook is opened and the macro runs.
                    objExcelApp.Visible = False
                End If
            Else
                LogPrint("Found that Excel is already runnig.")
                objExcelApp.Visible = False
            End If

            ' The user's culture is saved so that it can be restored after the Excel calls, which
            ' are made under en-US.
            MyCurrentCultureInfo = Thread.CurrentThread.CurrentCulture
            Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

            objWorkBook = objExcelApp.Workbooks.Open(asCmdLineArgs(0))
            LogPrint("Starting Macro")
            If a > 2 Then
                ' Only the second and third paths are passed, so any argument after the third is
                ' ignored.
                objExcelApp.Run("ThisWorkbook.CreateFinalToolSheet_external", asCmdLineArgs(1), asCmdLineArgs(2))
            Else
                objExcelApp.Run("ThisWorkbook.CreateFinalToolSheet_external", asCmdLineArgs(1))
            End If
            LogPrint("Macro finished")

            LogPrint("Closing template")
            ' False closes the template without saving it, so this run does not change the
            ' template file.
            objWorkBook.Close(False)

            Thread.CurrentThread.CurrentCulture = MyCurrentCultureInfo

            ' Excel is made visible again and is not quit, so the instance stays open for the
            ' user.
            objExcelApp.Visible = True

            LogPrint("CleanUp memory (objWorkBook, objExcelApp)")
            objWorkBook = Nothing
            objExcelApp = Nothing
        Else
            sMsg = String.Format("These three parameters must be added to the RunExcelMacro.exe to run this macro: {0}" & _
                                 "%*.xls_TemplateFullPath% %d.xml_FullFilePath%" & _
                                 "%*.xls_ResultFullPath%{0}" & _
                                 "{0}You have incorrectly defined: {1}", vbCrLf, Command())
            LogPrint(sMsg)
            MyMsgBoxResult = MsgBox(sMsg, MsgBoxStyle.Exclamation, sTitleMsg)
        End If

ApplicationExit:
        LogPrint("Applicaton exit")
        Exit Sub

' Every error is logged and execution resumes at the statement after the one that failed, so a
' failing step does not stop the remaining steps from running; the exit code 1 tells the caller.
ErrorHandler:
        ' {0} is a line break, {1} the error number, {2} its source and {3} its description.
        LogPrint(String.Format("Error #{1} was generated by: {2}{0}Error description: {3}", vbCrLf, Err.Number.ToString, Err.Source, Err.Description))
        ' Once set, the exit code stays 1 even if the later steps succeed.
        Environment.ExitCode = 1
        Resume Next
    End Sub

    ''' <summary>
    ''' GetObject with no path attaches to a running Excel; if none is running, On Error Resume Next
    ''' hides the error and the function returns Nothing.
    ''' </summary>
    Function GetExcelObject(ByVal ClassName As String) As EX.Application
        On Error Resume Next
        GetExcelObject = GetObject(, "Excel.Application")
    End Function


    ''' <summary>
    ''' Opens, appends to and closes file number 1 on each call, so the log is not held open between
    ''' entries; time parts are not zero-padded, e.g. 9:5:3.
    ''' </summary>
    Sub LogPrint(ByVal LineToPrint As String)

        If _bLogON Then
            FileOpen(1, _sLOGfile, OpenMode.Append)
            PrintLine(1, "")
            PrintLine(1, "-> (" & Date.Now.Hour.ToString & ":" & Date.Now.Minute.ToString & ":" & Date.Now.Second.ToString & ")")
            PrintLine(1, LineToPrint)
            FileClose(1)
        End If

    End Sub

End Module
