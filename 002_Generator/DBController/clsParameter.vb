''' <summary>
''' One question of the wizard with its alternatives and the choice made. GenLogic.Process fills it.
''' </summary>
Public Class clsParameter
#Region "Properties"
    Public Property Task As clsEnums.enmTask
    Public Property UserControl As clsEnums.enmUserControl
    Public Property HelpScreenControl As clsEnums.enmHelpScreenControl
    Public Property NameText As String = ""
    Public Property ExtraText As String = ""
    Public Property HeaderText As String = ""
    Public Property MainText As String = ""
    Public Property Alternatives As New clsAlternativeCol
    ''' <summary>
    ''' Nothing while no choice is made.
    ''' </summary>
    Public Property Choice As clsAlternative
    Public Property HelpDisplayGridData As DataTableEnhanced
    Public Property PassThroughObject As New Dictionary(Of String, Object)
#End Region
End Class
