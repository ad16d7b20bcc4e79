Namespace Tools
    ''' <summary>
    ''' Appends to "&lt;product name&gt;.log" beside the running program.
    ''' </summary>
    Public Class LogToTextFile
        Public Shared Sub WriteMessage(ByVal pMessage As String, ByVal pProductName As String)
            ' Each call opens the file, appends to it and closes it, creating it if missing. An
            ' entry is the local time to the second, a tab, the message and CRLF.
            File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, pProductName & ".log"), Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & pMessage & vbCrLf)
        End Sub

        Public Shared Sub WriteException(ByVal pMessage As String, ByVal pException As Exception, ByVal pProductName As String)
            ' The exception's full text starts on its own line, below the message.
            WriteMessage(pMessage & vbCrLf & pException.ToString(), pProductName)
        End Sub
    End Class
End Namespace
