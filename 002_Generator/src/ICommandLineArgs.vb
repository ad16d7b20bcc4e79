''' <summary>
''' Abstracts access to command-line arguments, returned as an array of strings.
''' </summary>
Public Interface ICommandLineArgs
    Function GetArgs() As String()
End Interface
