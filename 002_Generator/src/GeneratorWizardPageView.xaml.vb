''' <summary>
''' Empty code-behind class for its view; it declares no members.
''' </summary>
Public Class GeneratorWizardPageView

End Class
