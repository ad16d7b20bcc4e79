Public Class CommandLineArgs
  Implements ICommandLineArgs


  ''' <summary>
  ''' Gives the activation data when the app domain has activation arguments; otherwise it gives
  ''' Nothing, not an empty array.
  ''' </summary>
  Public Function GetArgs() As String() Implements ICommandLineArgs.GetArgs
    'http://msdn.microsoft.com/en-us/library/system.appdomainsetup.activationarguments.aspx

    Dim arar() As String = Nothing
    Dim objActAr = AppDomain.CurrentDomain.SetupInformation.ActivationArguments
    If objActAr IsNot Nothing Then arar = objActAr.ActivationData

    Return arar
  End Function


End Class
