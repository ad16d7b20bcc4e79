Imports System.Globalization

Namespace GenLogic

    ''' <summary>
    ''' The wizard engine. It holds the settings, starts the parameter sequence of a tooling system,
    ''' applies each answer to the GeneratedObject and builds the next parameter from the answers so
    ''' far. The sequences, texts, materials, threads and tools are rows of the data file (Process*
    ''' tables); the rules that compute from them are here and in GeneratedObject.
    ''' </summary>
    Public Class Process

#Region "Declarations"
        ''' <summary>
        ''' The requester given to the constructor; the Disclaimer and the measuring-system lists
        ''' are read in its language.
        ''' </summary>
        Private _objRequester As clsRequester
        ''' <summary>
        ''' Set once in the constructor from the app setting.
        ''' </summary>
        Private _enmPrivateLabel As clsEnums.enmPrivateLabel
        ''' <summary>
        ''' The display unit. It reaches a GeneratedObject only when SetToolingSystem creates one,
        ''' so a change takes effect from the next SetToolingSystem.
        ''' </summary>
        Private _enmMeasuringSystem As clsEnums.enmMeasuringSystem = clsEnums.enmMeasuringSystem.Metric
        ''' <summary>
        ''' The thread standard. Its enum name filters ProcessThread by Standard when the thread
        ''' parameter is built, so a change shows the next time that parameter is built.
        ''' </summary>
        Private _enmToolingAmericanMetric As clsEnums.enmMeasuringSystem = clsEnums.enmMeasuringSystem.Metric
        ''' <summary>
        ''' Keeps its previous value when SetToolingSystem rejects an ID.
        ''' </summary>
        Private _enmToolingSystem As clsEnums.enmToolingSystem
        ''' <summary>
        ''' The parameter rows of the chosen tooling system in their order.
        ''' </summary>
        Private _objSequence As New List(Of DataRow)
        ''' <summary>
        ''' The parameters handed out so far: the answered ones, then the active one.
        ''' </summary>
        Private _objParameters As New List(Of clsParameter)
        ''' <summary>
        ''' Either the last element of _objParameters or Nothing.
        ''' </summary>
        Private _objActiveParameter As clsParameter
        ''' <summary>
        ''' Nothing until the first SetToolingSystem; the answer methods and grid builders all read
        ''' this object.
        ''' </summary>
        Private _objGeneratedObject As GeneratedObject
        ''' <summary>
        ''' Set only after the answer to the last sequence row is applied; SetToolingSystem and
        ''' ChangeActiveParameter clear it.
        ''' </summary>
        Private _bolIsComplete As Boolean
        ''' <summary>
        ''' The three lists below are built on first read and then kept.
        ''' </summary>
        Private _objLanguageList As clsComboList
        Private _objMeasuringSystemList As clsComboList
        Private _objToolingAmericanMetricList As clsComboList
        Private Const _strIdent As String = "DBC-GenLogic-Process"
#End Region

#Region "Properties"
        Public ReadOnly Property PrivateLabel As clsEnums.enmPrivateLabel
            Get
                Return _enmPrivateLabel
            End Get
        End Property

        Public ReadOnly Property Disclaimer As String
            Get
                Dim objUIEntity As clsUIEntity = Nothing
                ' The helper's result is not checked; a missing entity yields the text of the
                ' empty clsUIEntity it hands back.
                GenLogicHelper.GetUIEntity("Generator.Disclaimer", 0, objUIEntity, _objRequester, False)
                Return objUIEntity.TextLocalized
            End Get
        End Property

        Public ReadOnly Property MeasuringSystem As clsEnums.enmMeasuringSystem
            Get
                Return _enmMeasuringSystem
            End Get
        End Property

        Public ReadOnly Property ToolingAmericanMetric As clsEnums.enmMeasuringSystem
            Get
                Return _enmToolingAmericanMetric
            End Get
        End Property

        ''' <summary>
        ''' Keyed by enmLanguage, whose ToString the menu saves and csLanguage reads back.
        ''' </summary>
        Public ReadOnly Property LanguageList As clsComboList
            Get
                If _objLanguageList Is Nothing Then
                    _objLanguageList = New clsComboList
                    For Each objRow As DataRow In ccData.Rows("Language")
                        ' The ID column is cast to enmLanguage; an ID that names no member keeps
                        ' its number, and its ToString is then that number.
                        _objLanguageList.Add(New clsComboListMember(CType(CInt(ccData.Text(objRow, "ID")), clsEnums.enmLanguage), ccData.Text(objRow, "Name")))
                    Next
                End If
                Return _objLanguageList
            End Get
        End Property

        ''' <summary>
        ''' Built once, like LanguageList, so a member found in it is an item of the list a menu shows.
        ''' </summary>
        Public ReadOnly Property MeasuringSystemList As clsComboList
            Get
                ' Built by the shared helper; the tooling standard list is a second, separate
                ' build, so the two menus do not share member objects.
                If _objMeasuringSystemList Is Nothing Then _objMeasuringSystemList = MeasuringSystemComboList()
                Return _objMeasuringSystemList
            End Get
        End Property

        Public ReadOnly Property ToolingAmericanMetricList As clsComboList
            Get
                If _objToolingAmericanMetricList Is Nothing Then _objToolingAmericanMetricList = MeasuringSystemComboList()
                Return _objToolingAmericanMetricList
            End Get
        End Property

        ''' <summary>
        ''' A new list on every read, so a caller may sort and reverse it.
        ''' </summary>
        Public ReadOnly Property ToolingSystemList As clsToolingSystemCol
            Get
                Dim objList As New clsToolingSystemCol
                For Each objRow As DataRow In ccData.Rows("ProcessToolingSystem")
                    ' Header, MainText and Picture are taken from the row as they are; no
                    ' UIEntityText lookup is made for the requester's language.
                    objList.Add(New clsToolingSystem With {.ToolingSystem = CType(CInt(ccData.Text(objRow, "ID")), clsEnums.enmToolingSystem), .HeaderTextLocalized = ccData.Text(objRow, "Header"), .MainTextLocalized = ccData.Text(objRow, "MainText"), .PictureFileNameLocalized = ccData.Text(objRow, "Picture")})
                Next
                Return objList
            End Get
        End Property

        ''' <summary>
        ''' 0 while none is chosen.
        ''' </summary>
        Public ReadOnly Property ToolingSystem As clsEnums.enmToolingSystem
            Get
                Return _enmToolingSystem
            End Get
        End Property

        ''' <summary>
        ''' Nothing before a tooling system is chosen and after the last answer.
        ''' </summary>
        Public ReadOnly Property ActiveParameter As clsParameter
            Get
                Return _objActiveParameter
            End Get
        End Property

        Public ReadOnly Property IsComplete As Boolean
            Get
                Return _bolIsComplete
            End Get
        End Property

        Public ReadOnly Property CompletedPopupText As String
            Get
                ' Empty until completion, so the popup has nothing to show.
                If Not _bolIsComplete Then Return ""
                Return "The summary and the CNC program for " & _objGeneratedObject.ThreadName & " (" & _objGeneratedObject.ToolingSystemName & ") are ready."
            End Get
        End Property

        Public ReadOnly Property GeneratedObject As GeneratedObject
            Get
                Return _objGeneratedObject
            End Get
        End Property
#End Region

#Region "Constructor"
        ''' <summary>
        ''' The private label comes from the SyroTraerator.PL app setting: N, K or G.
        ''' </summary>
        Public Sub New(objOperator As clsEnums.enmOperator, objRequester As clsRequester)
            _objRequester = objRequester
            ' A missing key gives Nothing and, like any unknown letter, falls through to Case
            ' Else.
            Select Case MyController.GetConfigValueFromAppSetting("SyroTraerator.PL")
                Case "N"
                    _enmPrivateLabel = clsEnums.enmPrivateLabel.Lanvirio
                Case "K"
                    _enmPrivateLabel = clsEnums.enmPrivateLabel.Ixrivik
                Case "G"
                    _enmPrivateLabel = clsEnums.enmPrivateLabel.Jalrelix
                Case Else
                    _enmPrivateLabel = clsEnums.enmPrivateLabel.None
            End Select
        End Sub
#End Region

#Region "Settings"
        Public Function SetMeasuringSystem(enmMeasuringSystem As clsEnums.enmMeasuringSystem, objRequester As clsRequester) As clsFault
            ' IsDefined catches integers cast to the enum that name no member; the setting is left
            ' unchanged on failure.
            If Not [Enum].IsDefined(GetType(clsEnums.enmMeasuringSystem), enmMeasuringSystem) Then Return Fault(4001, "Measuring system " & CInt(enmMeasuringSystem) & " does not exist.", "Choose Metric or American in the menu.")
            _enmMeasuringSystem = enmMeasuringSystem
            Return New clsFault
        End Function

        ''' <summary>
        ''' The standard of the threads offered: Metric (ISO) or American (UN).
        ''' </summary>
        Public Function SetToolingAmericanMetric(enmMeasuringSystem As clsEnums.enmMeasuringSystem, objRequester As clsRequester) As clsFault
            ' The same check as for the measuring system; the numbers 4001 and 4002 tell the two
            ' settings apart.
            If Not [Enum].IsDefined(GetType(clsEnums.enmMeasuringSystem), enmMeasuringSystem) Then Return Fault(4002, "Tooling standard " & CInt(enmMeasuringSystem) & " does not exist.", "Choose Metric or American in the menu.")
            _enmToolingAmericanMetric = enmMeasuringSystem
            Return New clsFault
        End Function

        Private Function MeasuringSystemComboList() As clsComboList
            Dim objList As New clsComboList
            ' One member for each enum value, in value order, with the UserText stored under its
            ' name, or the name itself where that text is empty.
            For Each enmValue As clsEnums.enmMeasuringSystem In [Enum].GetValues(GetType(clsEnums.enmMeasuringSystem))
                Dim strText As String = ccHelper.GetLocalizedUIText("UserText", enmValue.ToString(), Nothing, _objRequester)
                objList.Add(New clsComboListMember(enmValue, If(strText = "", enmValue.ToString(), strText)))
            Next
            Return objList
        End Function
#End Region

#Region "Sequence"
        ''' <summary>
        ''' Starts the parameter sequence of the tooling system; its first parameter becomes active.
        ''' </summary>
        Public Function SetToolingSystem(enmToolingSystem As clsEnums.enmToolingSystem, objRequester As clsRequester) As clsFault
            ' The ID column is compared with the integer written as text.
            Dim objRow As DataRow = ccData.Rows("ProcessToolingSystem").FirstOrDefault(Function(objR) ccData.Text(objR, "ID") = CInt(enmToolingSystem).ToString())
            ' Nothing is reset on this fault, so the earlier process stays as it was.
            If objRow Is Nothing Then Return Fault(4003, "Tooling system " & CInt(enmToolingSystem) & " does not exist.", "Choose a tooling system of the list.")
            _enmToolingSystem = enmToolingSystem
            ' Rows with System "0" belong to every tooling system, the rest only to this one. They
            ' are ordered by Sequence as an integer; OrderBy is stable, so rows with the same
            ' Sequence keep their data-file order.
            _objSequence = ccData.Rows("ProcessParameter").Where(Function(objR) ccData.Text(objR, "System") = "0" OrElse ccData.Text(objR, "System") = ccData.Text(objRow, "ID")).OrderBy(Function(objR) CInt(ccData.Text(objR, "Sequence"))).ToList()
            _objParameters.Clear()
            ' A fresh GeneratedObject for this system, fixed to the measuring system chosen now.
            _objGeneratedObject = New GeneratedObject(_enmMeasuringSystem, _enmToolingSystem, ccData.Text(objRow, "Header"))
            _bolIsComplete = False
            ' Resetting before the build means a failing first parameter leaves an empty list and
            ' no active parameter.
            _objActiveParameter = Nothing
            Dim objParameter As clsParameter = Nothing
            ' The first row is built from a cleared GeneratedObject, so only the unit names of the
            ' answers-to-be are known.
            Dim objFault As clsFault = BuildParameter(_objSequence(0), objParameter)
            If Not objFault.isOK Then Return objFault
            ' Index 0 of _objParameters now pairs with index 0 of _objSequence; every later step
            ' keeps this pairing.
            _objParameters.Add(objParameter)
            _objActiveParameter = objParameter
            Return objFault
        End Function

        ''' <summary>
        ''' Applies the active parameter's Choice and makes the next parameter active, or completes
        ''' the process after the last one. On a fault the active parameter stays.
        ''' </summary>
        Public Function HandleParameterChoiceMade(objRequester As clsRequester) As clsFault
            If _objActiveParameter Is Nothing Then Return Fault(4010, "There is no question to answer.", "Choose a tooling system first.")
            ' The active parameter is the last one handed out, and its row has the same index in
            ' the sequence.
            Dim intIndex As Integer = _objParameters.Count - 1
            ' ApplyChoice may already have set some GeneratedObject fields when it fails.
            Dim objFault As clsFault = ApplyChoice(_objSequence(intIndex), _objActiveParameter)
            If Not objFault.isOK Then
                ' Replaying the earlier answers undoes any partial change made by the failed one;
                ' the active parameter stays, so the user can correct it.
                Replay(intIndex)
                Return objFault
            End If
            ' The last row has been answered: no further parameter, and the process is complete.
            If intIndex + 1 = _objSequence.Count Then
                _objActiveParameter = Nothing
                _bolIsComplete = True
                Return objFault
            End If
            Dim objParameter As clsParameter = Nothing
            ' The next parameter is built from the answers including the one just applied, e.g.
            ' the tool grid uses the thread length just entered.
            objFault = BuildParameter(_objSequence(intIndex + 1), objParameter)
            If Not objFault.isOK Then
                ' When the next parameter cannot be built, e.g. because no tool fits (4020),
                ' Replay(intIndex) also takes back the answer just applied, which was already
                ' written to the GeneratedObject, and the active parameter stays.
                Replay(intIndex)
                Return objFault
            End If
            _objParameters.Add(objParameter)
            _objActiveParameter = objParameter
            Return objFault
        End Function

        ''' <summary>
        ''' Takes back every answer after the parameter and makes it active again.
        ''' </summary>
        Public Function ChangeActiveParameter(objParameter As clsParameter, objRequester As clsRequester) As clsFault
            ' Looks the parameter object up in the handed-out list; Nothing or a parameter from an
            ' earlier run gives -1.
            Dim intIndex As Integer = _objParameters.IndexOf(objParameter)
            If intIndex < 0 Then Return Fault(4011, "The question '" & If(objParameter Is Nothing, "", objParameter.NameText) & "' is not one of this tooling system.", "Start again from the tooling system.")
            ' Example: with five parameters, index 1 removes three, leaving the chosen one as the
            ' last.
            _objParameters.RemoveRange(intIndex + 1, _objParameters.Count - intIndex - 1)
            ' The parameter keeps its alternatives and its old Choice; it is not rebuilt, as the
            ' answers it was built from are unchanged.
            _objActiveParameter = objParameter
            _bolIsComplete = False
            ' Reapplies only the answers before it; its own answer is applied again by
            ' HandleParameterChoiceMade.
            Replay(intIndex)
            Return New clsFault
        End Function

        ''' <summary>
        ''' Rebuilds the GeneratedObject from the first intCount answers.
        ''' </summary>
        Private Sub Replay(intCount As Integer)
            ' Clear also empties Answers, so the summary rows are rebuilt in sequence order.
            _objGeneratedObject.Clear()
            For intIndex As Integer = 0 To intCount - 1
                ' The results are not read: each of these answers was accepted when it was given.
                ' ApplyChoice also refreshes the pass grids of the finishing and infeed choices.
                ApplyChoice(_objSequence(intIndex), _objParameters(intIndex))
            Next
        End Sub

        Private Shared Function Fault(intNumber As Integer, strMessage As String, strAction As String) As clsFault
            ' Every fault raised here is an error carrying this class's identifier.
            Return New clsFault(clsEnums.enmFaultSeverity.Error, intNumber, strMessage, strAction, _strIdent)
        End Function
#End Region

#Region "Parameters"
        ''' <summary>
        ''' Makes the parameter of a ProcessParameter row with its alternatives, help data and
        ''' PassThroughObject, from the answers so far.
        ''' </summary>
        Private Function BuildParameter(objRow As DataRow, ByRef objParameter As clsParameter) As clsFault
            ' The lambdas below capture this object, so they read its fields as they are when the
            ' view calls them, until SetToolingSystem replaces it.
            Dim objGen As GeneratedObject = _objGeneratedObject
            ' Task, UserControl and HelpScreen are enum names read from the row; a name that is no
            ' member throws. ExtraText is a format string with {0} as the length unit and {1} as
            ' the speed unit, e.g. "in" and "ft/min" for American.
            objParameter = New clsParameter With {
                .Task = [Enum].Parse(GetType(clsEnums.enmTask), ccData.Text(objRow, "Task")),
                .UserControl = [Enum].Parse(GetType(clsEnums.enmUserControl), ccData.Text(objRow, "UserControl")),
                .HelpScreenControl = [Enum].Parse(GetType(clsEnums.enmHelpScreenControl), ccData.Text(objRow, "HelpScreen")),
                .NameText = ccData.Text(objRow, "Name"),
                .HeaderText = ccData.Text(objRow, "Header"),
                .MainText = ccData.Text(objRow, "MainText"),
                .ExtraText = String.Format(ccData.Text(objRow, "ExtraText"), objGen.LengthUnit, objGen.SpeedUnit)}
            Dim objAlternatives As clsAlternativeCol = objParameter.Alternatives
            ' Alternative rows belong to the parameter whose ID their Parameter column holds.
            For Each objAltRow As DataRow In ccData.Rows("ProcessAlternative").Where(Function(objR) ccData.Text(objR, "Parameter") = ccData.Text(objRow, "ID"))
                objAlternatives.Add(New clsAlternative With {.ID = CInt(ccData.Text(objAltRow, "ID")), .SortOrder = CInt(ccData.Text(objAltRow, "SortOrder")), .Value = ccData.Text(objAltRow, "Value"), .ValueText = ccData.Text(objAltRow, "ValueText"),
                                    .HeaderText = ccData.Text(objAltRow, "Header"), .MainText = ccData.Text(objAltRow, "MainText"), .PictureFileName = ccData.Text(objAltRow, "Picture")})
            Next
            ' A typed or entered answer with no rows of its own gets one alternative made of the
            ' parameter's texts.
            If objAlternatives.Count = 0 AndAlso objParameter.UserControl <> clsEnums.enmUserControl.ComboBox AndAlso ccData.Text(objRow, "Rule") <> "Tool" Then
                ' ID 1 is what ApplyChoice finds with FindByID for a listed answer; a typed value
                ' comes back with ID -1.
                objAlternatives.Add(New clsAlternative With {.ID = 1, .SortOrder = 1, .ValueText = objParameter.NameText, .HeaderText = objParameter.HeaderText, .MainText = (objParameter.MainText & " " & ccData.Text(objRow, "AlternativeMainText")).Trim(), .PictureFileName = ccData.Text(objRow, "Picture")})
            End If

            ' A rule not listed here leaves the parameter as built above.
            Select Case ccData.Text(objRow, "Rule")
                Case "Material"
                    ' The "Header" entry holds the help table's column captions separated by "#";
                    ' every other entry maps a material's text to its speed.
                    Dim objDictionary As New Dictionary(Of String, String) From {{"Header", "Material#Cutting speed (" & objGen.SpeedUnit & ")"}}
                    For Each objMatRow As DataRow In ccData.Rows("ProcessMaterial")
                        Dim strText As String = ccData.Text(objMatRow, "Key") & " " & ccData.Text(objMatRow, "Name")
                        ' The data file holds m/min; the text shows the user's unit rounded to a
                        ' whole number, e.g. 200 m/min as 656 ft/min.
                        Dim strSpeed As String = Math.Round(objGen.SpeedToUser(Num(objMatRow, "Vc"))).ToString(CultureInfo.InvariantCulture)
                        ' In a VB With initializer, .ID reads the value set just before it, so
                        ' SortOrder equals the ID.
                        objAlternatives.Add(New clsAlternative With {.ID = CInt(ccData.Text(objMatRow, "ID")), .SortOrder = .ID, .Value = ccData.Text(objMatRow, "Key"), .ValueText = strText,
                                            .HeaderText = strText, .MainText = "Cutting speed " & strSpeed & " " & objGen.SpeedUnit})
                        ' Key plus Name must be unique over ProcessMaterial, since Dictionary.Add
                        ' throws on a repeated key.
                        objDictionary.Add(strText, strSpeed)
                    Next
                    objParameter.PassThroughObject("Dictionary(Of String, String)") = objDictionary

                Case "Thread"
                    Dim objGrid As New DataTableEnhanced("Threads")
                    ' The hidden Key column holds the thread name, the same text as the Thread
                    ' column.
                    objGrid.AddColumn("Key", "Key", pIsKey:=True)
                    objGrid.AddColumn("Thread", "Thread")
                    objGrid.AddColumn("D", "D (" & objGen.LengthUnit & ")", pAlignment:=DataColumEnhanced.enmAlignment.Right)
                    objGrid.AddColumn("P", "P (" & objGen.LengthUnit & ")", pAlignment:=DataColumEnhanced.enmAlignment.Right)
                    objGrid.AddColumn("Depth", "Depth (" & objGen.LengthUnit & ")", pAlignment:=DataColumEnhanced.enmAlignment.Right)
                    ' Only threads of the chosen standard: the Standard column must equal the enum
                    ' name.
                    For Each objThreadRow As DataRow In ccData.Rows("ProcessThread").Where(Function(objR) ccData.Text(objR, "Standard") = _enmToolingAmericanMetric.ToString())
                        Dim strName As String = ccData.Text(objThreadRow, "Name")
                        Dim decD As Decimal = Num(objThreadRow, "D"), decP As Decimal = Num(objThreadRow, "Pitch")
                        ' The ID is the ProcessThread ID, which ApplyChoice uses to read D and
                        ' Pitch again.
                        objAlternatives.Add(New clsAlternative With {.ID = CInt(ccData.Text(objThreadRow, "ID")), .SortOrder = .ID, .Value = strName, .ValueText = strName,
                                            .HeaderText = strName, .MainText = "D " & objGen.Fmt(decD) & ", P " & objGen.Fmt(decP) & " " & objGen.LengthUnit})
                        ' Every length goes through Fmt, so it is in the user's unit; the depth
                        ' follows the tooling system, inside or outside.
                        objGrid.Rows.Add(strName, strName, objGen.Fmt(decD), objGen.Fmt(decP), objGen.Fmt(objGen.DepthOf(decP)))
                    Next
                    objParameter.HelpDisplayGridData = objGrid

                Case "ThreadLength"
                    ' The thread's dimensions for the Grid help; the first alternative names the thread.
                    Dim objGrid As New DataTableEnhanced("ThreadDimensions")
                    objGrid.AddColumn("Dimension", "Dimension")
                    objGrid.AddColumn("Value", objGen.LengthUnit, pAlignment:=DataColumEnhanced.enmAlignment.Right)
                    ' The values come from the thread answered before; with no thread answered
                    ' they would all show 0.
                    objGrid.Rows.Add("Major diameter D", objGen.Fmt(objGen.ThreadD))
                    objGrid.Rows.Add("Pitch P", objGen.Fmt(objGen.ThreadP))
                    ' Example: D 10 and P 1.5 give 10 - 0.974279, shown as 9.026.
                    objGrid.Rows.Add("Pitch diameter", objGen.Fmt(objGen.ThreadD - 0.649519D * objGen.ThreadP))
                    objGrid.Rows.Add("Minor diameter", objGen.Fmt(objGen.MinorDiameter))
                    objGrid.Rows.Add("Thread depth", objGen.Fmt(objGen.ThreadDepth))
                    ' Three times D is also the upper limit ApplyChoice accepts for the thread
                    ' length.
                    objGrid.Rows.Add("Longest thread 3 x D", objGen.Fmt(3 * objGen.ThreadD))
                    objParameter.HelpDisplayGridData = objGrid
                    For Each objAlternative As clsAlternative In objAlternatives
                        ' Each header gets the thread name and a space in front.
                        objAlternative.HeaderText = objGen.ThreadName & " " & objAlternative.HeaderText
                        ' The unit shown beside a typed length.
                        objAlternative.TextForUnitsOfMeasure = objGen.LengthUnit
                    Next

                Case "Tool"
                    ' Returns at once, so nothing after the Select runs. Tool rows also get no
                    ' generic alternative, so the alternatives are only the tool combinations.
                    Return BuildTools(objParameter)

                Case "CuttingSpeed"
                    ' The parameter's first alternative, from the data rows or the generic one
                    ' made above.
                    Dim objAlternative As clsAlternative = objAlternatives(0)
                    objAlternative.TextForUnitsOfMeasure = objGen.SpeedUnit
                    ' The recommended speed in the user's unit, rounded and written in the current
                    ' culture, which UserNumber parses back.
                    objAlternative.Value = Math.Round(objGen.SpeedToUser(objGen.RecommendedSpeed)).ToString(CultureInfo.CurrentCulture)
                    objAlternative.MainText &= " Recommended for " & objGen.MaterialName & " with " & objGen.ToolName & ": " & objAlternative.Value & " " & objGen.SpeedUnit & "."
                    ' Preset as the Choice, so the recommendation stands as the answer unless the
                    ' user types another.
                    objParameter.Choice = objAlternative
                    ' Converts a speed in the user's unit to rpm, going through m/min first, as
                    ' SpindleSpeed expects.
                    objParameter.PassThroughObject("pConvertToSpindleSpeed#Func(Of Decimal, Decimal)") = New Func(Of Decimal, Decimal)(Function(decSpeed) objGen.SpindleSpeed(objGen.SpeedFromUser(decSpeed)))
                    ' Converts rpm back to a cutting speed in the user's unit.
                    objParameter.PassThroughObject("pConvertToCuttingSpeed#Func(Of Decimal, Decimal)") = New Func(Of Decimal, Decimal)(Function(decRPM) objGen.SpeedToUser(objGen.CuttingSpeedOf(decRPM)))

                Case "FinishingPasses"
                    Dim objAlternative As clsAlternative = objAlternatives(0)
                    objAlternative.TextForUnitsOfMeasure = objGen.LengthUnit
                    ' The default finishing depth is a tenth of the thread depth, rounded to 2
                    ' decimals in mm or 4 in inch; e.g. 0.8119 mm gives 0.08.
                    Dim decDepth As Decimal = Math.Round(objGen.ToUser(objGen.ThreadDepth / 10), If(objGen.IsAmerican, 4, 2))
                    ' One checked finishing pass of that depth, in the form ApplyChoice splits on
                    ' "#".
                    objAlternative.Value = "T#1#" & decDepth.ToString(CultureInfo.CurrentCulture)
                    objParameter.Choice = objAlternative
                    Dim fncGrid As New Func(Of Boolean, Integer, String, clsAlternative, clsFault)(
                        Function(bolChecked, intCount, strDepth, objChoice) FinishingGrid(bolChecked, intCount, strDepth, objChoice))
                    ' Called once now, so the default choice already shows its pass grid; its
                    ' result is not read.
                    fncGrid(True, 1, decDepth.ToString(CultureInfo.CurrentCulture), objAlternative)
                    objParameter.PassThroughObject("pCreateGridInAlternative#Func(Of Boolean, Integer, String, clsAlternative, clsFault)") = fncGrid

                Case "InfeedPasses"
                    Dim objAlternative As clsAlternative = objAlternatives(0)
                    ' At least 3 passes, and enough that a pass averages no more than 0.15 mm;
                    ' e.g. depth 0.9202 gives ceiling(6.13) = 7.
                    Dim intPasses As Integer = CInt(Math.Max(3, Math.Ceiling(objGen.ThreadDepth / 0.15D)))
                    objAlternative.Value = intPasses.ToString()
                    objParameter.Choice = objAlternative
                    Dim fncGrid As New Func(Of Integer, clsAlternative, clsFault)(Function(intCount, objChoice) InfeedGrid(intCount, objChoice))
                    ' Fills the pass grid of the default choice.
                    fncGrid(intPasses, objAlternative)
                    objParameter.PassThroughObject("pCreateGridInAlternative#Func(Of Integer, clsAlternative, clsFault)") = fncGrid

                Case "Chamfer"
                    ' The chamfer alternative starts at the longest chamfer of 45 degrees the thread takes.
                    Dim objAlternative As clsAlternative = objAlternatives.Find(Function(objA) objA.Value <> "0#0#0#0")
                    Dim decLongest As Decimal
                    ' Only decLongest is used: at 45° the longest chamfer equals the thread depth
                    ' in the user's unit, since tan 45° is 1. "1" and "45" have no separators, so
                    ' they parse in every culture.
                    ObjectElement.Machining.Calculate_ChamferValues(decLongest, Nothing, "1", "45", objGen)
                    ' Floored to two decimals, so the default length never exceeds the longest;
                    ' e.g. 0.9202 gives 0.92.
                    Dim decLength As Decimal = Math.Floor(decLongest * 100) / 100
                    ' The alternative's own Value stays as the mode part, followed by length,
                    ' longest and angle, in the layout ApplyChoice splits.
                    objAlternative.Value = objAlternative.Value & "#" & decLength.ToString(CultureInfo.CurrentCulture) & "#" & decLongest.ToString("0.0000", CultureInfo.CurrentCulture) & "#45"
                    objParameter.Choice = objAlternative
                    ' Lets the view check typed chamfers with Calculate_ChamferValues.
                    objParameter.PassThroughObject("GeneratedObject") = objGen
            End Select
            Return New clsFault
        End Function

        ''' <summary>
        ''' The tool combinations (holder and insert) of the tooling system that fit the thread: the
        ''' pitch is in the insert's range; for milling the holder fits the bore and the insert's
        ''' cutting length covers the thread. An alternative's ID is holder ID * 100 + insert ID.
        ''' </summary>
        Private Function BuildTools(objParameter As clsParameter) As clsFault
            Dim objGen As GeneratedObject = _objGeneratedObject
            ' Milling is told by the parameter's user control here, not by the tooling system.
            Dim bolMilling As Boolean = objParameter.UserControl = clsEnums.enmUserControl.TMToolingGrid
            Dim objGrid As New DataTableEnhanced("Tools")
            ' The Key column holds the alternative's ID as an Integer.
            objGrid.AddColumn("Key", "Key", GetType(Integer), pIsKey:=True)
            ' Family shows only in the milling grid; Holder and Grade are the filter columns of
            ' the turning grid.
            objGrid.AddColumn("HolderFamilyName", "Family", pIsVisible:=bolMilling)
            objGrid.AddColumn("Holder", "Holder", pIsFilter:=Not bolMilling)
            objGrid.AddColumn("Insert", "Insert")
            ' D and Flutes exist only when milling, so the columns after them sit at other
            ' positions in the two grids.
            If bolMilling Then objGrid.AddColumn("D", "D (" & objGen.LengthUnit & ")", pAlignment:=DataColumEnhanced.enmAlignment.Right)
            If bolMilling Then objGrid.AddColumn("Flutes", "Flutes", pAlignment:=DataColumEnhanced.enmAlignment.Right)
            objGrid.AddColumn("Grade", "Grade", pIsFilter:=Not bolMilling)
            Dim objTMCol As New clsTMToolingSelectionCol With {.UserDisplayGridData = objGrid}
            Dim strSystem As String = CInt(_enmToolingSystem).ToString()
            ' Every holder of the system is paired with every insert of the system.
            For Each objHolder As DataRow In ccData.Rows("ProcessHolder").Where(Function(objR) ccData.Text(objR, "System") = strSystem)
                For Each objInsert As DataRow In ccData.Rows("ProcessInsert").Where(Function(objR) ccData.Text(objR, "System") = strSystem)
                    ' The pitch must lie in the insert's range, both ends included.
                    If objGen.ThreadP < Num(objInsert, "PitchMin") OrElse objGen.ThreadP > Num(objInsert, "PitchMax") Then Continue For
                    ' For milling, the holder's D must be below the minor diameter, and the
                    ' insert's cutting length must reach the thread length; e.g. a minor diameter
                    ' of 13.8 refuses a 14 mm holder.
                    If bolMilling AndAlso (Num(objHolder, "D") >= objGen.MinorDiameter OrElse Num(objInsert, "Length") < objGen.ThreadLength) Then Continue For
                    Dim objAlternative As clsAlternative = ToolAlternative(objHolder, objInsert)
                    objParameter.Alternatives.Add(objAlternative)
                    ' Only the first four columns are filled by position, as they sit in the same
                    ' place in both grids; the rest are set by name below.
                    objGrid.Rows.Add(objAlternative.ID, ccData.Text(objHolder, "Family"), ccData.Text(objHolder, "Name"), ccData.Text(objInsert, "Name"))
                    Dim objGridRow As DataRow = objGrid.Rows(objGrid.Rows.Count - 1)
                    If bolMilling Then
                        objGridRow("D") = objGen.Fmt(Num(objHolder, "D"))
                        objGridRow("Flutes") = ccData.Text(objHolder, "Flutes")
                    End If
                    objGridRow("Grade") = ccData.Text(objInsert, "Grade")
                    ' One entry per combination, so a holder paired with several inserts appears
                    ' once for each.
                    objTMCol.Add(New clsTMToolingSelection With {.HolderFamilyID = CInt(ccData.Text(objHolder, "ID")), .HolderFamilyName = ccData.Text(objHolder, "Family")})
                Next
            Next
            ' When no combination fits, this fault goes back to HandleParameterChoiceMade, which
            ' takes back the answer just applied.
            If objGrid.Rows.Count = 0 Then Return Fault(4020, "No " & objParameter.NameText.ToLower() & " fits " & objGen.ThreadName & " with a thread length of " & objGen.Fmt(objGen.ThreadLength) & " " & objGen.LengthUnit & ".", "Choose another thread or a shorter thread length.")
            If bolMilling Then
                ' The milling view gets the selection collection holding the grid; the turning
                ' view gets a turning collection with the same grid.
                objParameter.PassThroughObject("clsTMToolingSelectionCol") = objTMCol
            Else
                objParameter.PassThroughObject("clsTTToolingSelectionCol") = New clsTTToolingSelectionCol With {.UserDisplayGridData = objGrid}
            End If
            Return New clsFault
        End Function

        ''' <summary>
        ''' A tool combination with its help: pictures, holder, insert, spare-part and cutting-data grids.
        ''' </summary>
        Private Function ToolAlternative(objHolder As DataRow, objInsert As DataRow) As clsAlternative
            Dim objGen As GeneratedObject = _objGeneratedObject
            Dim strName As String = ccData.Text(objHolder, "Name") & " + " & ccData.Text(objInsert, "Name")
            ' The ID is holder ID × 100 + insert ID, which ApplyChoice splits with \ 100 and Mod
            ' 100; e.g. holder 3 and insert 7 give 307. The split holds while insert IDs stay
            ' below 100. The two picture names are joined by "|".
            Dim objAlternative As New clsAlternative With {.ID = CInt(ccData.Text(objHolder, "ID")) * 100 + CInt(ccData.Text(objInsert, "ID")), .SortOrder = .ID, .Value = strName, .ValueText = strName,
                .HeaderText = strName, .MainText = ccData.Text(objHolder, "MainText") & " " & ccData.Text(objInsert, "MainText"),
                .PictureFileName = ccData.Text(objHolder, "Picture") & "|" & ccData.Text(objInsert, "Picture")}
            ' An empty D or Flutes shows "-" instead of being parsed.
            objAlternative.HolderDimensionsGridData = ItemGrid("Holder", {"Designation", ccData.Text(objHolder, "Name")}, {"Family", ccData.Text(objHolder, "Family")},
                                                               {"Cutting diameter (" & objGen.LengthUnit & ")", If(ccData.Text(objHolder, "D") = "", "-", objGen.Fmt(Num(objHolder, "D")))}, {"Flutes", If(ccData.Text(objHolder, "Flutes") = "", "-", ccData.Text(objHolder, "Flutes"))})
            objAlternative.InsertDimensionsGridData = ItemGrid("Insert", {"Designation", ccData.Text(objInsert, "Name")}, {"Pitch (" & objGen.LengthUnit & ")", objGen.Fmt(Num(objInsert, "PitchMin")) & " - " & objGen.Fmt(Num(objInsert, "PitchMax"))},
                                                               {"Cutting length (" & objGen.LengthUnit & ")", If(ccData.Text(objInsert, "Length") = "", "-", objGen.Fmt(Num(objInsert, "Length")))}, {"Grade", ccData.Text(objInsert, "Grade")})
            Dim objSpares As New DataTableEnhanced("SpareParts")
            objSpares.AddColumn("Part", "Part")
            objSpares.AddColumn("Designation", "Designation")
            ' The Spares column holds "part=designation" entries separated by ";", and each entry
            ' becomes one row.
            For Each strSpare As String In ccData.Text(objHolder, "Spares").Split(";"c)
                objSpares.Rows.Add(strSpare.Split("="c)(0), strSpare.Split("="c)(1))
            Next
            objAlternative.SparePartsGridData = objSpares
            ' This insert's speed in m/min: material speed times the insert's factor, the same as
            ' RecommendedSpeed once this tool is chosen.
            Dim decSpeed As Decimal = objGen.MaterialSpeed * Num(objInsert, "VcFactor")
            ' The same choice as RotatingDiameter, but with this holder's D, since ToolD is not
            ' set yet.
            Dim decDiameter As Decimal = If(objGen.IsInternal, Num(objHolder, "D"), objGen.ThreadD)
            ' rpm by n = Vc × 1000 / (π × D); e.g. 150 m/min at D 12 gives 3979.
            objAlternative.HelpDisplayGridData = ItemGrid("Details", {"Cutting speed (" & objGen.SpeedUnit & ")", Math.Round(objGen.SpeedToUser(decSpeed)).ToString(CultureInfo.InvariantCulture)},
                                                          {"Spindle speed (rpm)", Math.Round(decSpeed * 1000 / (CDec(Math.PI) * decDiameter)).ToString(CultureInfo.InvariantCulture)})
            Return objAlternative
        End Function

        Private Shared Function ItemGrid(strName As String, ParamArray arrRows As String()()) As DataTableEnhanced
            Dim objGrid As New DataTableEnhanced(strName)
            ' The grid's name is also the caption of its first column.
            objGrid.AddColumn("Item", strName)
            objGrid.AddColumn("Value", "", pAlignment:=DataColumEnhanced.enmAlignment.Right)
            For Each arrRow As String() In arrRows
                objGrid.Rows.Add(arrRow(0), arrRow(1))
            Next
            Return objGrid
        End Function

        ''' <summary>
        ''' The grid builder of the finishing passes (CheckAndControl): the radial depth of every
        ''' milling pass from the entered values.
        ''' </summary>
        Private Function FinishingGrid(bolChecked As Boolean, intCount As Integer, strDepth As String, objChoice As clsAlternative) As clsFault
            Dim objGen As GeneratedObject = _objGeneratedObject
            Dim decDepth As Decimal
            ' Unchecked means no finishing passes, whatever count was entered.
            If Not bolChecked Then intCount = 0
            ' The depth is parsed only when checked, in the current culture.
            If bolChecked AndAlso Not Decimal.TryParse(strDepth, NumberStyles.Number, CultureInfo.CurrentCulture, decDepth) Then Return Fault(4031, "The finishing depth '" & strDepth & "' is not a number.", "Type the radial depth of a finishing pass.")
            ' Converted to mm; when unchecked it stays 0.
            decDepth = objGen.FromUser(decDepth)
            ' The total must stay below the thread depth so roughing has depth left; e.g. with a
            ' depth of 0.8119, 10 × 0.09 = 0.9 is refused.
            If bolChecked AndAlso (intCount < 1 OrElse decDepth <= 0 OrElse intCount * decDepth >= objGen.ThreadDepth) Then Return Fault(4032, intCount & " finishing passes of " & strDepth & " " & objGen.LengthUnit & " do not fit the thread depth of " & objGen.Fmt(objGen.ThreadDepth) & " " & objGen.LengthUnit & ".", "Take fewer or shallower finishing passes.")
            ' The grid uses the RadialPasses the GeneratedObject holds now, which is 1 until the
            ' radial passes are answered.
            objChoice.HelpDisplayGridData = PassGrid(objGen.MillingDepths(objGen.RadialPasses, intCount, decDepth), objGen.RadialPasses)
            Return New clsFault
        End Function

        ''' <summary>
        ''' The grid builder of the infeed passes (UpDownText): the depth and diameter of every
        ''' turning pass.
        ''' </summary>
        Private Function InfeedGrid(intCount As Integer, objChoice As clsAlternative) As clsFault
            If intCount < 1 OrElse intCount > 30 Then Return Fault(4033, intCount & " infeed passes are not possible.", "Take 1 to 30 passes.")
            ' For turning every pass counts as roughing, since intRoughing equals the count.
            objChoice.HelpDisplayGridData = PassGrid(_objGeneratedObject.TurningDepths(intCount), intCount)
            Return New clsFault
        End Function

        Private Function PassGrid(objDepths As List(Of Decimal), intRoughing As Integer) As DataTableEnhanced
            Dim objGen As GeneratedObject = _objGeneratedObject
            Dim objGrid As New DataTableEnhanced("Passes")
            objGrid.AddColumn("Pass", "Pass", pAlignment:=DataColumEnhanced.enmAlignment.Right)
            objGrid.AddColumn("Kind", "Kind")
            objGrid.AddColumn("Infeed", "Infeed (" & objGen.LengthUnit & ")", pAlignment:=DataColumEnhanced.enmAlignment.Right)
            objGrid.AddColumn("Depth", "Depth (" & objGen.LengthUnit & ")", pAlignment:=DataColumEnhanced.enmAlignment.Right)
            For intIndex As Integer = 0 To objDepths.Count - 1
                ' Infeed is the step from the previous depth; e.g. depths 0.4601 and 0.6507 give
                ' infeeds 0.4601 and 0.1906. Passes below intRoughing are roughing.
                objGrid.Rows.Add((intIndex + 1).ToString(), If(intIndex < intRoughing, "Roughing", "Finishing"), objGen.Fmt(objDepths(intIndex) - If(intIndex = 0, 0, objDepths(intIndex - 1))), objGen.Fmt(objDepths(intIndex)))
            Next
            Return objGrid
        End Function
#End Region

#Region "Answers"
        ''' <summary>
        ''' Checks the parameter's Choice and writes it to the GeneratedObject with its summary text.
        ''' </summary>
        Private Function ApplyChoice(objRow As DataRow, objParameter As clsParameter) As clsFault
            Dim objGen As GeneratedObject = _objGeneratedObject
            Dim objChoice As clsAlternative = objParameter.Choice
            ' ID 0 counts as no answer.
            If objChoice Is Nothing OrElse objChoice.ID = 0 Then Return Fault(4040, "'" & objParameter.NameText & "' has no answer.", "Choose or type an answer.")
            ' ID -1 marks a typed answer and is not looked up; any other ID must be one of the
            ' parameter's alternatives.
            If objChoice.ID <> -1 AndAlso objParameter.Alternatives.FindByID(objChoice.ID) Is Nothing Then Return Fault(4041, "The answer " & objChoice.ID & " is not one of '" & objParameter.NameText & "'.", "Choose an answer of the list.")
            ' The default summary text; the rules below replace it where a unit or a computed
            ' number belongs.
            Dim strAnswer As String = objChoice.ValueText
            Dim decValue As Decimal
            Select Case ccData.Text(objRow, "Rule")
                Case "Material"
                    ' FindRow throws when no row has the ID; the material alternatives carry the
                    ' ProcessMaterial IDs.
                    Dim objMatRow As DataRow = FindRow("ProcessMaterial", objChoice.ID)
                    objGen.MaterialName = objChoice.ValueText
                    ' Speed and feed stay in the data file's units, m/min and mm.
                    objGen.MaterialSpeed = Num(objMatRow, "Vc")
                    objGen.MaterialFeed = Num(objMatRow, "Feed")

                Case "Thread"
                    Dim objThreadRow As DataRow = FindRow("ProcessThread", objChoice.ID)
                    objGen.ThreadName = ccData.Text(objThreadRow, "Name")
                    objGen.ThreadD = Num(objThreadRow, "D")
                    objGen.ThreadP = Num(objThreadRow, "Pitch")

                Case "ThreadLength"
                    ' A typed length is in the user's unit and is converted to mm.
                    If objChoice.ID = -1 Then
                        If Not UserNumber(objChoice.Value, decValue) Then Return NotANumber(objParameter, objChoice.Value)
                        decValue = objGen.FromUser(decValue)
                    Else
                        ' A listed alternative's Value is a multiple of D in the invariant
                        ' culture; e.g. "1.5" with D 10 gives 15 mm.
                        decValue = Decimal.Parse(objChoice.Value, CultureInfo.InvariantCulture) * objGen.ThreadD
                    End If
                    ' Above 0 and at most 3 × D; e.g. D 10 allows up to 30 mm.
                    If decValue <= 0 OrElse decValue > 3 * objGen.ThreadD Then Return Fault(4043, "A thread length of " & objGen.Fmt(decValue) & " " & objGen.LengthUnit & " does not fit " & objGen.ThreadName & ".", "Type a length above 0 and up to " & objGen.Fmt(3 * objGen.ThreadD) & " " & objGen.LengthUnit & ".")
                    objGen.ThreadLength = decValue
                    strAnswer = objGen.Fmt(decValue) & " " & objGen.LengthUnit

                Case "Tool"
                    ' Splits the combined ID made in ToolAlternative back into holder and insert.
                    Dim objHolder As DataRow = FindRow("ProcessHolder", objChoice.ID \ 100)
                    Dim objInsert As DataRow = FindRow("ProcessInsert", objChoice.ID Mod 100)
                    objGen.ToolName = objChoice.ValueText
                    ' Turning leaves ToolD at 0 and uses one flute; the spindle speed then uses
                    ' the thread diameter.
                    objGen.ToolD = If(objGen.IsInternal, Num(objHolder, "D"), 0)
                    objGen.ToolFlutes = If(objGen.IsInternal, CInt(ccData.Text(objHolder, "Flutes")), 1)
                    objGen.ToolSpeedFactor = Num(objInsert, "VcFactor")

                Case "CuttingSpeed"
                    If Not UserNumber(objChoice.Value, decValue) Then Return NotANumber(objParameter, objChoice.Value)
                    ' Only whole numbers above 0, in the user's unit.
                    If decValue <= 0 OrElse decValue <> Math.Round(decValue) Then Return Fault(4044, "A cutting speed of " & objChoice.Value & " " & objGen.SpeedUnit & " is not possible.", "Type a whole number above 0.")
                    objGen.CuttingSpeed = objGen.SpeedFromUser(decValue)
                    ' The summary shows the typed speed and the resulting rpm, e.g. "100 m/min,
                    ' 2653 rpm" for a 12 mm milling tool.
                    strAnswer = decValue.ToString(CultureInfo.InvariantCulture) & " " & objGen.SpeedUnit & ", " & Math.Round(objGen.SpindleSpeed(objGen.CuttingSpeed)).ToString(CultureInfo.InvariantCulture) & " rpm"

                Case "RadialPasses"
                    Dim intPasses As Integer
                    ' Integer.TryParse without a culture argument uses the current culture.
                    If Not Integer.TryParse(objChoice.Value, intPasses) Then Return NotANumber(objParameter, objChoice.Value)
                    If intPasses < 1 OrElse intPasses > 10 Then Return Fault(4045, intPasses & " radial passes are not possible.", "Take 1 to 10 passes.")
                    objGen.RadialPasses = intPasses
                    strAnswer = intPasses.ToString()

                Case "FinishingPasses"
                    ' "F..." is unchecked; "T#<count>[c]#<depth>" is checked.
                    Dim arrParts As String() = objChoice.Value.Split("#"c)
                    ' Only "T" as the first part counts as checked; anything else is unchecked.
                    Dim bolChecked As Boolean = arrParts(0) = "T"
                    Dim intCount As Integer
                    ' A "c" in the count is dropped before parsing, e.g. "T#2c#0.05" gives 2
                    ' passes of 0.05.
                    If bolChecked AndAlso (arrParts.Length < 3 OrElse Not Integer.TryParse(arrParts(1).Replace("c", ""), intCount)) Then Return NotANumber(objParameter, objChoice.Value)
                    ' FinishingGrid checks the count and depth and rebuilds the choice's pass
                    ' grid; unchecked passes "0" as depth.
                    Dim objFault As clsFault = FinishingGrid(bolChecked, intCount, If(bolChecked, arrParts(2), "0"), objChoice)
                    If Not objFault.isOK Then Return objFault
                    objGen.FinishingPasses = If(bolChecked, intCount, 0)
                    ' This second parse cannot fail, as FinishingGrid parsed the same text in the
                    ' same culture.
                    objGen.FinishingDepth = If(bolChecked, objGen.FromUser(Decimal.Parse(arrParts(2), NumberStyles.Number, CultureInfo.CurrentCulture)), 0)
                    ' Reads e.g. "2 x 0.050 mm".
                    strAnswer = If(bolChecked, intCount & " x " & objGen.Fmt(objGen.FinishingDepth) & " " & objGen.LengthUnit, "None")

                Case "InfeedPasses"
                    Dim intPasses As Integer
                    If Not Integer.TryParse(objChoice.Value, intPasses) Then Return NotANumber(objParameter, objChoice.Value)
                    ' InfeedGrid checks the 1 to 30 range and refreshes the choice's grid.
                    Dim objFault As clsFault = InfeedGrid(intPasses, objChoice)
                    If Not objFault.isOK Then Return objFault
                    objGen.InfeedPasses = intPasses
                    strAnswer = intPasses.ToString()

                Case "Chamfer"
                    ' "0#..." is no chamfer; otherwise "mode#length#longest#angle".
                    Dim arrParts As String() = objChoice.Value.Split("#"c)
                    ' Four parts are needed even for no chamfer, which is written "0#0#0#0".
                    If arrParts.Length < 4 Then Return NotANumber(objParameter, objChoice.Value)
                    If arrParts(0) = "0" Then
                        objGen.ChamferLength = 0
                        objGen.ChamferAngle = 0
                        strAnswer = objChoice.ValueText
                    Else
                        Dim decLongest As Decimal
                        ' Checks the length and angle against the thread and the thread length
                        ' answered before.
                        Dim strResult As String = ObjectElement.Machining.Calculate_ChamferValues(decLongest, Nothing, arrParts(1), arrParts(3), objGen)
                        If strResult <> "OK" Then Return Fault(4046, strResult, "Change the chamfer length or angle.")
                        ' The parse results are not checked, since Calculate_ChamferValues parsed
                        ' both parts with the same UserNumber.
                        UserNumber(arrParts(1), decValue)
                        objGen.ChamferLength = objGen.FromUser(decValue)
                        UserNumber(arrParts(3), decValue)
                        ' Kept in degrees; the CNC chamfer takes its tangent.
                        objGen.ChamferAngle = decValue
                        strAnswer = objGen.Fmt(objGen.ChamferLength) & " " & objGen.LengthUnit & " x " & decValue.ToString(CultureInfo.InvariantCulture) & "°"
                    End If
            End Select
            ' Reached only after every check passes, so a rejected answer adds no summary row.
            objGen.Answers.Add(New String() {objParameter.NameText, strAnswer})
            Return New clsFault
        End Function

        Private Function NotANumber(objParameter As clsParameter, strValue As String) As clsFault
            Return Fault(4042, "'" & strValue & "' is not a valid answer to '" & objParameter.NameText & "'.", "Type a number.")
        End Function

        ''' <summary>
        ''' A number the user typed, in the user's culture as the view models parse it.
        ''' </summary>
        Friend Shared Function UserNumber(strValue As String, ByRef decValue As Decimal) As Boolean
            Return Decimal.TryParse(strValue, NumberStyles.Number, CultureInfo.CurrentCulture, decValue)
        End Function

        ''' <summary>
        ''' A number of the data file.
        ''' </summary>
        Private Shared Function Num(objRow As DataRow, strColumn As String) As Decimal
            ' Invariant culture, so the data file uses "." as decimal point in every user culture;
            ' an empty or non-numeric cell throws.
            Return Decimal.Parse(ccData.Text(objRow, strColumn), CultureInfo.InvariantCulture)
        End Function

        Private Shared Function FindRow(strTable As String, intID As Integer) As DataRow
            ' The ID is compared as text; First throws when no row has it.
            Return ccData.Rows(strTable).First(Function(objR) ccData.Text(objR, "ID") = intID.ToString())
        End Function
#End Region

    End Class

    ''' <summary>
    ''' The tooling systems a process offers.
    ''' </summary>
    Public Class clsToolingSystemCol
        Inherits List(Of clsToolingSystem)

        Public Sub SortByToolingSystem()
            ' Ascending by the enum's value.
            Sort(Function(x, y) x.ToolingSystem.CompareTo(y.ToolingSystem))
        End Sub
    End Class

End Namespace
