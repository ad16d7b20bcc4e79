Imports System.Globalization
Imports DBController
Imports DBController.GenLogic
Imports Xunit

''' <summary>
''' GenLogic.Process driven as the wizard and its rows drive it: each test sets the active
''' parameter's Choice the way the row's view model does and calls HandleParameterChoiceMade.
''' </summary>
Public Class ProcessTests

    ''' <summary>
    ''' A single requester instance is built once and passed to the Process constructor and to every
    ''' Set and Handle call in every test, so each process always sees the requester it was created
    ''' with.
    ''' </summary>
    Private Shared ReadOnly _objRequester As New clsRequester

    ''' <summary>
    ''' Each setting is asserted OK in the order measuring system, tooling unit system, tooling
    ''' system, so a setup fault stops the test here rather than at a later answer. Tooling units
    ''' stay Metric even when the measuring system is American.
    ''' </summary>
    Private Shared Function Start(enmToolingSystem As clsEnums.enmToolingSystem, Optional enmMeasuringSystem As clsEnums.enmMeasuringSystem = clsEnums.enmMeasuringSystem.Metric) As Process
        ' Setting the invariant culture lets typed text such as "0.1" parse with a point and keeps
        ' formatted numbers like "30.000" stable on any machine.
        CultureInfo.CurrentCulture = CultureInfo.InvariantCulture
        Dim objProcess As New Process(clsEnums.enmOperator.Solrotor, _objRequester)
        Assert.True(objProcess.SetMeasuringSystem(enmMeasuringSystem, _objRequester).isOK)
        Assert.True(objProcess.SetToolingAmericanMetric(clsEnums.enmMeasuringSystem.Metric, _objRequester).isOK)
        Assert.True(objProcess.SetToolingSystem(enmToolingSystem, _objRequester).isOK)
        Return objProcess
    End Function

    ''' <summary>
    ''' Answers the active parameter: a list row by ID, or a typed value as the text rows give it
    ''' (ID -1), or a value written into the choice the row holds.
    ''' </summary>
    Private Shared Function Answer(objProcess As Process, Optional intID As Integer = 0, Optional strTyped As String = Nothing, Optional strValue As String = Nothing) As clsFault
        ' Only the parameter that is active when Answer is called is touched. If more than one
        ' mode is given, the last assignment to Choice wins.
        Dim objParameter As clsParameter = objProcess.ActiveParameter
        ' Zero means "no list pick", so an alternative whose ID is 0 cannot be chosen through this
        ' argument.
        If intID <> 0 Then objParameter.Choice = objParameter.Alternatives.FindByID(intID)
        If strTyped IsNot Nothing Then objParameter.Choice = New clsAlternative With {.ID = -1, .Value = strTyped}
        ' Both statements after the colon belong to the single-line If. The first alternative is
        ' made the choice and then its own Value is overwritten, which changes that object inside
        ' the list.
        If strValue IsNot Nothing Then objParameter.Choice = objParameter.Alternatives(0) : objParameter.Choice.Value = strValue
        ' The fault is returned without asserting on it, so tests can check both accepted and
        ' rejected answers.
        Return objProcess.HandleParameterChoiceMade(_objRequester)
    End Function

    Private Shared Function ToolKey(objGrid As DataTableEnhanced, strColumn As String, strValue As String) As Integer
        ' First throws if no row matches, which fails the test. The row's Key is then passed to
        ' Answer as an alternative ID, so grid keys and alternative IDs are expected to be the
        ' same numbers.
        Return CInt(objGrid.Rows.Cast(Of DataRow).First(Function(objRow) CStr(objRow(strColumn)) = strValue)("Key"))
    End Function

    <Fact>
    Public Sub ThreadMilling_RunsToTheEnd_AndTheResultFollowsTheAnswers()
        Dim objProcess As Process = Start(clsEnums.enmToolingSystem.TM)
        Dim objControls As New List(Of clsEnums.enmUserControl)
        ' The control is recorded before each answer, giving one entry per parameter in the order
        ' the process asks for them.
        objControls.Add(objProcess.ActiveParameter.UserControl)
        Assert.True(Answer(objProcess, 1).isOK)                               ' P1 Unalloyed steel, 180 m/min
        objControls.Add(objProcess.ActiveParameter.UserControl)
        Assert.True(Answer(objProcess, 2).isOK)                               ' M20x2.5
        objControls.Add(objProcess.ActiveParameter.UserControl)
        Assert.True(Answer(objProcess, strTyped:="30").isOK)                  ' typed thread length
        objControls.Add(objProcess.ActiveParameter.UserControl)
        ' The parameter hands out its tool collection under the type's name. Only two rows fit
        ' M20x2.5 at this length.
        Dim objTools As clsTMToolingSelectionCol = objProcess.ActiveParameter.PassThroughObject("clsTMToolingSelectionCol")
        Assert.Equal(2, objTools.UserDisplayGridData.Rows.Count)
        Assert.True(Answer(objProcess, ToolKey(objTools.UserDisplayGridData, "HolderFamilyName", "TMS")).isOK)   ' D 15, 3 flutes
        objControls.Add(objProcess.ActiveParameter.UserControl)
        ' The speed is preset from the material's 180 m/min before it is overridden with 150.
        Assert.Equal("180", objProcess.ActiveParameter.Choice.Value)
        Assert.True(Answer(objProcess, strValue:="150").isOK)
        objControls.Add(objProcess.ActiveParameter.UserControl)
        Assert.True(Answer(objProcess, 5).isOK)                               ' several radial passes ...
        objControls.Add(objProcess.ActiveParameter.UserControl)
        ' The value packs flag#count#depth, the same Boolean, Integer and String that the
        ' finishing grid builder takes. "F" alone means unchecked.
        Assert.True(Answer(objProcess, strValue:="T#1#0.1").isOK)             ' ... after the first: 2, then 1 finishing pass of 0.1

        Assert.Equal({clsEnums.enmUserControl.ComboBox, clsEnums.enmUserControl.ComboBox, clsEnums.enmUserControl.ComboOrText, clsEnums.enmUserControl.TMToolingGrid,
                      clsEnums.enmUserControl.CuttingSpeed, clsEnums.enmUserControl.RadialPasses, clsEnums.enmUserControl.CheckAndControl}, objControls)
        ' After the last answer the process reports complete and leaves no active parameter.
        Assert.True(objProcess.IsComplete)
        Assert.Null(objProcess.ActiveParameter)
        Assert.Contains("M20x2.5", objProcess.CompletedPopupText)
        ' n = 150 * 1000 / (pi * 15) = 3183; F = 0.08 * 3 * 3183 * (20 - 15) / 20 = 191.0;
        ' depth 0.541266 * 2.5 = 1.3532, radius at full depth (20 - 15) / 2 = 2.5.
        Dim strCNC As String = objProcess.GeneratedObject.CNCText
        Assert.Contains("G00 G54 X0 Y0 S3183 M03", strCNC)
        Assert.Contains("G01 X1.773 Y0 F191.0", strCNC)
        Assert.Contains("G03 X2.500 Y0 Z-27.500 I-2.500 J0", strCNC)
        ' Three arcs means one per pass. The 0.1 finishing allowance leaves 1.3532 - 0.1 = 1.2532
        ' for two equal radial passes of 0.6266, so the summary shows cumulative depths of 0.627,
        ' 1.253 and 1.353.
        Assert.Equal(3, strCNC.Split(vbLf).Count(Function(strLine) strLine.StartsWith("G03")))
        Dim strSummary As String = objProcess.GeneratedObject.SummaryPageHTML
        Assert.Contains("<tr><td>Thread length</td><td>30.000 mm</td></tr>", strSummary)
        Assert.Contains("<tr><td>Cutting speed</td><td>150 m/min, 3183 rpm</td></tr>", strSummary)
        Assert.Contains("<tr><td>Depth after each pass</td><td>0.627, 1.253, 1.353 mm</td></tr>", strSummary)
    End Sub

    <Fact>
    Public Sub ThreadTurning_RunsToTheEnd_AndTheResultFollowsTheAnswers()
        Dim objProcess As Process = Start(clsEnums.enmToolingSystem.TT)
        Dim objControls As New List(Of clsEnums.enmUserControl)
        objControls.Add(objProcess.ActiveParameter.UserControl)
        Assert.True(Answer(objProcess, 3).isOK)                               ' N1 Aluminium alloy, 400 m/min
        objControls.Add(objProcess.ActiveParameter.UserControl)
        Assert.True(Answer(objProcess, 1).isOK)                               ' M16x2
        objControls.Add(objProcess.ActiveParameter.UserControl)
        Assert.True(Answer(objProcess, strTyped:="20").isOK)                  ' typed into the text box
        objControls.Add(objProcess.ActiveParameter.UserControl)
        Dim objTools As clsTTToolingSelectionCol = objProcess.ActiveParameter.PassThroughObject("clsTTToolingSelectionCol")
        ' Holder and Grade are the columns the grid offers for filtering.
        Assert.Equal({"Holder", "Grade"}, objTools.UserDisplayGridData.FilterColumns.Select(Function(objColumn) objColumn.ColumnName))
        Assert.Equal(4, objTools.UserDisplayGridData.Rows.Count)             ' 2 holders x 2 inserts for pitch 2
        ' The M20P grade scales the aluminium speed of 400 m/min by 0.8, which yields the 320
        ' preset checked next.
        Assert.True(Answer(objProcess, ToolKey(objTools.UserDisplayGridData, "Grade", "M20P")).isOK)   ' speed factor 0.8
        objControls.Add(objProcess.ActiveParameter.UserControl)
        Assert.Equal("320", objProcess.ActiveParameter.Choice.Value)
        Assert.True(Answer(objProcess, strValue:="320").isOK)
        objControls.Add(objProcess.ActiveParameter.UserControl)
        Assert.Equal("9", objProcess.ActiveParameter.Choice.Value)           ' 1.2269 / 0.15 rounded up
        ' Five passes are used instead of the suggested nine, and these five set the sqrt(1/5)
        ' first depth traced below.
        Assert.True(Answer(objProcess, strValue:="5").isOK)
        objControls.Add(objProcess.ActiveParameter.UserControl)
        ' The default suggests a 1.22 chamfer length at 45 degrees. The answer changes only the
        ' second field to 1, which the summary then shows as "1.000 mm x 45".
        Assert.Equal("1#1.22#1.2269#45", objProcess.ActiveParameter.Choice.Value)
        Assert.True(Answer(objProcess, strValue:="1#1#1.2269#45").isOK)

        Assert.Equal({clsEnums.enmUserControl.ComboBox, clsEnums.enmUserControl.ComboBox, clsEnums.enmUserControl.TextBox, clsEnums.enmUserControl.TTToolingGrid,
                      clsEnums.enmUserControl.CuttingSpeed, clsEnums.enmUserControl.UpDownText, clsEnums.enmUserControl.Chamfer}, objControls)
        Assert.True(objProcess.IsComplete)
        ' n = 320 * 1000 / (pi * 16) = 6366; depth 0.613435 * 2 = 1.2269; first pass
        ' 1.2269 * sqrt(1 / 5) = 0.5487, X = 16 - 2 * 0.5487.
        Dim strCNC As String = objProcess.GeneratedObject.CNCText
        Assert.Contains("G97 S6366 M03", strCNC)
        ' The chamfer move starts at the 16 mm major diameter and runs 1 mm along Z, matching the
        ' chamfer length given.
        Assert.Contains("G01 X16.000 Z-1.000", strCNC)
        ' 16 - 2 * 0.5487 = 14.9026 is the first pass diameter. Z-20 is the typed thread length
        ' and F2.000 is the pitch.
        Assert.Contains("G92 X14.903 Z-20.000 F2.000", strCNC)
        ' The full-depth pass is 16 - 2 * 1.2269 = 13.5462. Splitting on CR and LF shows it as a
        ' line holding only the X word, after the G92 line.
        Assert.Contains("X13.546", strCNC.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries))
        Dim strSummary As String = objProcess.GeneratedObject.SummaryPageHTML
        Assert.Contains("<tr><td>Chamfer</td><td>1.000 mm x 45&#176;</td></tr>", strSummary)
        Assert.Contains("<tr><td>Threading tool</td><td>SER 2020 K16 + 16ER AG60</td></tr>", strSummary)
        Assert.Contains("<tr><td>Minor diameter</td><td>13.546 mm</td></tr>", strSummary)
    End Sub

    <Fact>
    Public Sub ChangeActiveParameter_TakesBackTheLaterAnswers()
        Dim objProcess As Process = Start(clsEnums.enmToolingSystem.TM)
        Answer(objProcess, 1)
        Dim objThread As clsParameter = objProcess.ActiveParameter
        Answer(objProcess, 2)                                                 ' M20x2.5
        ' Choosing 1.5 x D moves the active parameter on to the tooling grid, and the summary
        ' already carries the length.
        Answer(objProcess, 2)                                                 ' 1.5 x D = 30
        Assert.Contains("30.000 mm", objProcess.GeneratedObject.SummaryPageHTML)

        ' Going back to the thread parameter drops every answer made after it: the length leaves
        ' the summary while the earlier material stays.
        Assert.True(objProcess.ChangeActiveParameter(objThread, _objRequester).isOK)
        Assert.Same(objThread, objProcess.ActiveParameter)
        Assert.False(objProcess.IsComplete)
        Assert.DoesNotContain("30.000 mm", objProcess.GeneratedObject.SummaryPageHTML)
        Assert.Contains("P1 Unalloyed steel", objProcess.GeneratedObject.SummaryPageHTML)
        Assert.True(Answer(objProcess, 1).isOK)                               ' M16x2 now
        ' The length parameter's help grid shows the new nominal diameter as its first value.
        Assert.Equal("16.000", CStr(objProcess.ActiveParameter.HelpDisplayGridData.Rows(0)("Value")))
        Assert.True(Answer(objProcess, 2).isOK)                               ' 1.5 x 16 = 24
        ' After the 24 mm length, the tooling list holds one mill.
        Assert.Single(objProcess.ActiveParameter.Alternatives)                ' only D 11.7 fits the 13.835 bore
        ' A parameter that is not part of this process is refused with a fault.
        Assert.False(objProcess.ChangeActiveParameter(New clsParameter, _objRequester).isOK)
    End Sub

    <Fact>
    Public Sub SpeedConversions_GoBothWays_InTheUnitsOfTheMeasuringSystem()
        For Each enmSystem As clsEnums.enmMeasuringSystem In {clsEnums.enmMeasuringSystem.Metric, clsEnums.enmMeasuringSystem.American}
            Dim objProcess As Process = Start(clsEnums.enmToolingSystem.TT, enmSystem)
            Answer(objProcess, 1)
            Answer(objProcess, 1)                                             ' M16x2, turned at D 16 mm = 0.63 in
            ' The thread length is typed in the units of the measuring system, 20 mm or 0.8 in.
            Answer(objProcess, strTyped:=If(enmSystem = clsEnums.enmMeasuringSystem.Metric, "20", "0.8"))
            Answer(objProcess, objProcess.ActiveParameter.Alternatives(0).ID)
            ' Converters are handed out under keys made of a name, a "#", and their delegate type.
            Dim fncToSpindle As Func(Of Decimal, Decimal) = objProcess.ActiveParameter.PassThroughObject("pConvertToSpindleSpeed#Func(Of Decimal, Decimal)")
            Dim fncToCutting As Func(Of Decimal, Decimal) = objProcess.ActiveParameter.PassThroughObject("pConvertToCuttingSpeed#Func(Of Decimal, Decimal)")
            ' 180 m/min: 180000 / (pi * 16) = 3581 rpm; 500 ft/min: 500 * 12 / (pi * 16 / 25.4) = 3032 rpm.
            Dim decSpeed As Decimal = If(enmSystem = clsEnums.enmMeasuringSystem.Metric, 180, 500)
            Dim decRPM As Decimal = fncToSpindle(decSpeed)
            Assert.Equal(If(enmSystem = clsEnums.enmMeasuringSystem.Metric, 3581, 3032), Math.Round(decRPM))
            ' Converting back must give the starting speed to six decimals, so the two functions
            ' are inverses. For example, 180 m/min gives 3580.99 rpm, and 3032 rpm comes from 6000
            ' / (pi * 0.62992).
            Assert.Equal(decSpeed, Math.Round(fncToCutting(decRPM), 6))
        Next
    End Sub

    <Fact>
    Public Sub ChamferRule_SaysOK_OrWhyTheChamferDoesNotFit()
        Dim objProcess As Process = Start(clsEnums.enmToolingSystem.TT)
        Answer(objProcess, 1)
        Answer(objProcess, 1)                                                 ' M16x2, depth 1.2269
        Answer(objProcess, strTyped:="3")
        Dim objGen As GeneratedObject = objProcess.GeneratedObject
        Dim decLongest As Decimal
        ' The first argument is written by the call with the longest chamfer that fits, which is
        ' the depth divided by tan of the angle. The result is "OK" or a reason text.
        Assert.Equal("OK", ObjectElement.Machining.Calculate_ChamferValues(decLongest, Nothing, "1", "45", objGen))
        Assert.Equal(1.2269D, decLongest)
        Assert.Equal("OK", ObjectElement.Machining.Calculate_ChamferValues(decLongest, Nothing, "2", "30", objGen))
        Assert.Equal(2.1251D, decLongest)                                     ' 1.2269 / tan 30
        ' 1.5 exceeds the 1.2269 that fits at 45 degrees, and the message quotes that limit.
        Assert.Contains("1.2269", ObjectElement.Machining.Calculate_ChamferValues(decLongest, Nothing, "1.5", "45", objGen))
        ' Angles must lie strictly between 0 and 90 degrees, so 90 itself is refused.
        Assert.Contains("between 0 and 90", ObjectElement.Machining.Calculate_ChamferValues(decLongest, Nothing, "1", "90", objGen))
        ' At 10 degrees the depth rule allows 1.2269 / tan 10 = 6.958, but a 3 mm chamfer equals
        ' the 3 mm thread length and is refused, so the chamfer must be strictly shorter.
        Assert.Contains("shorter than the thread length", ObjectElement.Machining.Calculate_ChamferValues(decLongest, Nothing, "3", "10", objGen))
    End Sub

    <Fact>
    Public Sub GridBuilders_GiveTheDepthOfEachPass_OrAFault()
        Dim objProcess As Process = Start(clsEnums.enmToolingSystem.TT)
        Answer(objProcess, 1)
        Answer(objProcess, 1)
        Answer(objProcess, strTyped:="20")
        Answer(objProcess, objProcess.ActiveParameter.Alternatives(0).ID)
        Answer(objProcess, strValue:="300")
        Dim objChoice As clsAlternative = objProcess.ActiveParameter.Choice
        Dim fncGrid As Func(Of Integer, clsAlternative, clsFault) = objProcess.ActiveParameter.PassThroughObject("pCreateGridInAlternative#Func(Of Integer, clsAlternative, clsFault)")
        Assert.True(fncGrid(4, objChoice).isOK)
        ' The depth after pass k of n is 1.2269 * sqrt(k / n). With n = 4 this gives 0.6135,
        ' 0.8676, 1.0625 and 1.2269.
        Assert.Equal({"0.613", "0.868", "1.063", "1.227"}, objChoice.HelpDisplayGridData.Rows.Cast(Of DataRow).Select(Function(objRow) CStr(objRow("Depth"))))
        ' The first infeed equals the first depth, because it starts from zero.
        Assert.Equal("0.613", CStr(objChoice.HelpDisplayGridData.Rows(0)("Infeed")))
        ' Zero passes is refused with a fault.
        Assert.False(fncGrid(0, objChoice).isOK)
        ' The header panel shows the parameter's text as it stands; the help grid fills {0} in the choice's.
        Assert.DoesNotContain("{0}", objProcess.ActiveParameter.MainText)
        Assert.EndsWith(". {0} passes.", objChoice.MainText)

        objProcess = Start(clsEnums.enmToolingSystem.TM)
        Answer(objProcess, 1)
        ' 0.541266 * 2 = 1.0825 is the depth of an M16x2 thread in milling.
        Answer(objProcess, 1)                                                 ' M16x2, depth 1.0825
        Answer(objProcess, 1)
        Answer(objProcess, objProcess.ActiveParameter.Alternatives(0).ID)
        Answer(objProcess, strValue:="150")
        Answer(objProcess, 4)                                                 ' one radial pass
        Dim fncFinish As Func(Of Boolean, Integer, String, clsAlternative, clsFault) = objProcess.ActiveParameter.PassThroughObject("pCreateGridInAlternative#Func(Of Boolean, Integer, String, clsAlternative, clsFault)")
        objChoice = objProcess.ActiveParameter.Choice
        ' One roughing row comes first, then one row per finishing pass.
        Assert.True(fncFinish(True, 2, "0.1", objChoice).isOK)
        Assert.Equal({"Roughing", "Finishing", "Finishing"}, objChoice.HelpDisplayGridData.Rows.Cast(Of DataRow).Select(Function(objRow) CStr(objRow("Kind"))))
        Assert.False(fncFinish(True, 3, "0.4", objChoice).isOK)              ' 1.2 is deeper than the thread
        ' The same rule applies when the packed value goes through Answer, not only when the
        ' builder is called directly.
        Assert.False(Answer(objProcess, strValue:="T#3#0.4").isOK)
        Assert.True(Answer(objProcess, strValue:="F").isOK)                   ' unchecked
        Assert.Contains("<tr><td>Finishing passes</td><td>None</td></tr>", objProcess.GeneratedObject.SummaryPageHTML)
    End Sub

    <Fact>
    Public Sub Faults_ForABadSettingOrABadAnswer_LeaveTheProcessWhereItWas()
        Dim objProcess As Process = Start(clsEnums.enmToolingSystem.TT)
        ' Enum values outside the defined members are refused, and the measuring system keeps its
        ' earlier value.
        Assert.False(objProcess.SetMeasuringSystem(CType(0, clsEnums.enmMeasuringSystem), _objRequester).isOK)
        Assert.False(objProcess.SetToolingAmericanMetric(CType(7, clsEnums.enmMeasuringSystem), _objRequester).isOK)
        Assert.Equal(clsEnums.enmMeasuringSystem.Metric, objProcess.MeasuringSystem)
        Assert.False(objProcess.SetToolingSystem(0, _objRequester).isOK)

        Answer(objProcess, 1)
        Answer(objProcess, 1)
        Dim objLength As clsParameter = objProcess.ActiveParameter
        ' Text that does not parse as a number is refused, and the message quotes what was typed.
        Dim objFault As clsFault = Answer(objProcess, strTyped:="abc")
        Assert.False(objFault.isOK)
        Assert.Contains("'abc'", objFault.StringForMessageBox)
        ' 60 exceeds 3 x 16 = 48, so the length is refused, and the active parameter stays on the
        ' length.
        Assert.False(Answer(objProcess, strTyped:="60").isOK)                ' longer than 3 x D
        Assert.Same(objLength, objProcess.ActiveParameter)
        ' Calling HandleParameterChoiceMade with no choice set is also a fault.
        objLength.Choice = Nothing
        Assert.False(objProcess.HandleParameterChoiceMade(_objRequester).isOK)

        objProcess = Start(clsEnums.enmToolingSystem.TM)
        Answer(objProcess, 1)
        Answer(objProcess, 1)
        ' 2 x D gives 32 mm, longer than any mill's 30 mm cutting length, so no tool fits and the
        ' length stays active with its combo-or-text control.
        Assert.Contains("No thread mill fits M16x2", Answer(objProcess, 3).StringForMessageBox)   ' 2 x D = 32 > 30 cutting length
        Assert.Equal(clsEnums.enmUserControl.ComboOrText, objProcess.ActiveParameter.UserControl)
    End Sub

End Class
