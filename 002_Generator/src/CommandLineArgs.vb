''' <summary>
''' Returns the current AppDomain's activation data as the argument array, or Nothing when the
''' domain was started without activation arguments.
''' </summary>
Public Class CommandLineArgs
  Implements ICommandLineArgs


  Public Function GetArgs() As String() Implements ICommandLineArgs.GetArgs
    'http://msdn.microsoft.com/en-us/library/system.appdomainsetup.activationarguments.aspx

    Dim astrArgs() As String = Nothing
    Dim objActivationArguments = AppDomain.CurrentDomain.SetupInformation.ActivationArguments
    If objActivationArguments IsNot Nothing Then astrArgs = objActivationArguments.ActivationData

    Return astrArgs
  End Function


End Class
