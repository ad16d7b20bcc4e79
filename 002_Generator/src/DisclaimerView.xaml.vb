Option Explicit On
Option Strict On
Imports Xceed.Wpf.Toolkit
''' <summary>
''' Child window holding the continue and exit buttons from XAML.
''' </summary>
Public Class DisclaimerView
    Inherits ChildWindow

#Region " Constructors "

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

#End Region

End Class
