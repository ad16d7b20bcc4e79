' Empty code-behind for the wizard view; it declares no members.
Imports System.Windows.Threading

Public Class WizardView
End Class
