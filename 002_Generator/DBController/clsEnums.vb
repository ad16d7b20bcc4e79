''' <summary>
''' The enums of the Generator. Where the Generator writes one thing under two names, both names
''' share one value.
''' </summary>
Public Class clsEnums
#Region "Enums"
    Public Enum enmPrivateLabel
        None = 0
        All = 1
        Lanvirio = 2
        Zalritro = 2
        Ixrivik = 3
        Jalrelix = 4
        Generator = 4
    End Enum

    Public Enum enmLanguage
        English = 1
        German = 2
    End Enum

    Public Enum enmOperator
        Solrotor = 0
        Internal = 0
        NWP = 1
        Configurator = 2
    End Enum

    ''' <summary>
    ''' 0 is "unset".
    ''' </summary>
    Public Enum enmMeasuringSystem
        Metric = 1
        American = 2
    End Enum

    Public Enum enmFaultSeverity
        OK = 0
        Comment = 1
        [Error] = 2
    End Enum

    Public Enum enmTask
        ToolingSystem = 1
        Material = 2
        Tooling = 3
        Cutting_Data = 4
        Summary = 5
        Execution = 5
    End Enum

    Public Enum enmUserControl
        ComboBox = 1
        ComboOrText = 2
        TextBox = 3
        TMToolingGrid = 4
        TTToolingGrid = 5
        Chamfer = 6
        CuttingSpeed = 7
        UpDownText = 8
        CheckAndControl = 9
        RadialPasses = 10
    End Enum

    Public Enum enmHelpScreenControl
        PhotoText = 1
        TextGrid = 2
        ToolDisplayer = 3
        Grid = 4
        MaterialGroupGrid = 5
        CascadeChapter = 6
    End Enum

    ''' <summary>
    ''' 0 is "none chosen".
    ''' </summary>
    Public Enum enmToolingSystem
        TM = 1
        TT = 2
    End Enum
#End Region

    ''' <summary>
    ''' Takes a language code ("en") or a language name ("English", as the menu saves it) from the
    ''' Language table. Anything else gives English.
    ''' </summary>
    Public Shared Function TranslateEnmLanguage(ByVal pLanguage As String) As enmLanguage
        Dim objRow As DataRow = csLanguage.FindRow(pLanguage)
        If objRow Is Nothing Then Return enmLanguage.English
        Return CInt(objRow("ID"))
    End Function
End Class

Public Module EnumExtensions
    ''' <summary>
    ''' The folder name of a label; a label with two names gives the first name.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function FastToString(ByVal enmLabel As clsEnums.enmPrivateLabel) As String
        Select Case enmLabel
            Case clsEnums.enmPrivateLabel.Lanvirio
                Return "Lanvirio"
            Case clsEnums.enmPrivateLabel.Ixrivik
                Return "Ixrivik"
            Case clsEnums.enmPrivateLabel.Jalrelix
                Return "Jalrelix"
            Case Else
                Return enmLabel.ToString()
        End Select
    End Function
End Module
