Imports System.Globalization
Imports System.Net
Imports System.Text

Namespace GenLogic

    ''' <summary>
    ''' The thread being generated: the answers so far and what is computed from them. Lengths are
    ''' held in mm and speeds in m/min; the American measuring system shows inch and ft/min.
    ''' Milling makes an internal thread, turning an external one (ISO 60° profile).
    ''' </summary>
    Public Class GeneratedObject

#Region "Declarations"
        ''' <summary>
        ''' Set once by the constructor and left alone by Clear, so another measuring or tooling
        ''' system needs a new GeneratedObject.
        ''' </summary>
        Friend ReadOnly MeasuringSystem As clsEnums.enmMeasuringSystem
        Friend ReadOnly ToolingSystem As clsEnums.enmToolingSystem
        ''' <summary>
        ''' The header of the tooling system's row, shown in the HTML title and in the CNC program
        ''' name.
        ''' </summary>
        Friend ReadOnly ToolingSystemName As String
        ''' <summary>
        ''' Question and answer text of every answered parameter.
        ''' </summary>
        Friend Answers As New List(Of String())
        Friend MaterialName As String = ""
        ''' <summary>
        ''' The material's cutting speed in m/min, as the data file holds it.
        ''' </summary>
        Friend MaterialSpeed As Decimal
        ''' <summary>
        ''' Feed per tooth for milling, per revolution for the chamfer on the lathe (mm).
        ''' </summary>
        Friend MaterialFeed As Decimal
        Friend ThreadName As String = ""
        ''' <summary>
        ''' ThreadD, ThreadP and ThreadLength are in mm and stay 0 until the thread and its length
        ''' are answered.
        ''' </summary>
        Friend ThreadD As Decimal
        Friend ThreadP As Decimal
        Friend ThreadLength As Decimal
        Friend ToolName As String = ""
        ''' <summary>
        ''' Stays 0 when turning, where the rotating diameter is the thread's.
        ''' </summary>
        Friend ToolD As Decimal
        Friend ToolFlutes As Integer
        ''' <summary>
        ''' Multiplies the material speed to give the recommended speed; it comes from the chosen
        ''' insert.
        ''' </summary>
        Friend ToolSpeedFactor As Decimal
        ''' <summary>
        ''' In m/min, whatever unit the user typed.
        ''' </summary>
        Friend CuttingSpeed As Decimal
        Friend RadialPasses As Integer
        Friend FinishingPasses As Integer
        Friend FinishingDepth As Decimal
        Friend InfeedPasses As Integer
        Friend ChamferLength As Decimal
        Friend ChamferAngle As Decimal
#End Region

        Friend Sub New(enmMeasuringSystem As clsEnums.enmMeasuringSystem, enmToolingSystem As clsEnums.enmToolingSystem, strToolingSystemName As String)
            MeasuringSystem = enmMeasuringSystem
            ToolingSystem = enmToolingSystem
            ToolingSystemName = strToolingSystemName
            ' Clear sets the starting values, so a new object starts in the same state as one
            ' whose answers were all taken back.
            Clear()
        End Sub

        ''' <summary>
        ''' Takes back every answer.
        ''' </summary>
        Friend Sub Clear()
            Answers.Clear()
            MaterialName = "" : MaterialSpeed = 0 : MaterialFeed = 0
            ThreadName = "" : ThreadD = 0 : ThreadP = 0 : ThreadLength = 0
            ' ToolSpeedFactor resets to 1, not 0, so RecommendedSpeed equals MaterialSpeed before
            ' a tool is chosen.
            ToolName = "" : ToolD = 0 : ToolFlutes = 0 : ToolSpeedFactor = 1
            ' RadialPasses resets to 1, so the milling depths and the finishing grid work with one
            ' roughing pass until the radial passes are answered.
            CuttingSpeed = 0 : RadialPasses = 1 : FinishingPasses = 0 : FinishingDepth = 0 : InfeedPasses = 0
            ChamferLength = 0 : ChamferAngle = 0
        End Sub

#Region "Units"
        Friend ReadOnly Property IsAmerican As Boolean
            Get
                Return MeasuringSystem = clsEnums.enmMeasuringSystem.American
            End Get
        End Property

        Friend ReadOnly Property LengthUnit As String
            Get
                Return If(IsAmerican, "in", "mm")
            End Get
        End Property

        Friend ReadOnly Property SpeedUnit As String
            Get
                Return If(IsAmerican, "ft/min", "m/min")
            End Get
        End Property

        Friend Function ToUser(decMM As Decimal) As Decimal
            ' Example: 25.4 mm gives 1 in when American; the metric value is returned unchanged.
            Return If(IsAmerican, decMM / 25.4D, decMM)
        End Function

        Friend Function FromUser(decValue As Decimal) As Decimal
            ' The inverse of ToUser: 0.5 in gives 12.7 mm.
            Return If(IsAmerican, decValue * 25.4D, decValue)
        End Function

        Friend Function SpeedToUser(decMPerMin As Decimal) As Decimal
            ' Example: 100 m/min gives about 328.084 ft/min.
            Return If(IsAmerican, decMPerMin / 0.3048D, decMPerMin)
        End Function

        Friend Function SpeedFromUser(decValue As Decimal) As Decimal
            Return If(IsAmerican, decValue * 0.3048D, decValue)
        End Function

        ''' <summary>
        ''' A length in the user's unit: 3 decimals for mm, 4 for inch.
        ''' </summary>
        Friend Function Fmt(decMM As Decimal) As String
            ' Rounds away from zero, then formats with the invariant culture, so the decimal
            ' separator is a point in every culture. Example: 10 mm shows "10.000" for metric and
            ' "0.3937" for American.
            Return Math.Round(ToUser(decMM), If(IsAmerican, 4, 3), MidpointRounding.AwayFromZero).ToString(If(IsAmerican, "0.0000", "0.000"), CultureInfo.InvariantCulture)
        End Function
#End Region

#Region "Rules"
        Friend ReadOnly Property IsInternal As Boolean
            Get
                ' Only the TM tooling system counts as internal, which means milling; every other
                ' value is handled as turning.
                Return ToolingSystem = clsEnums.enmToolingSystem.TM
            End Get
        End Property

        ''' <summary>
        ''' The profile depth of a pitch: 0.541266 P inside (H1), 0.613435 P outside (h3).
        ''' </summary>
        Friend Function DepthOf(decPitch As Decimal) As Decimal
            ' Example: a pitch of 1.5 gives 0.8119 inside (0.811899) and 0.9202 outside
            ' (0.9201525), each rounded to 4 decimals.
            Return Math.Round(If(IsInternal, 0.541266D, 0.613435D) * decPitch, 4)
        End Function

        Friend ReadOnly Property ThreadDepth As Decimal
            Get
                ' Follows ThreadP, so it is 0 until a thread is answered.
                Return DepthOf(ThreadP)
            End Get
        End Property

        Friend ReadOnly Property MinorDiameter As Decimal
            Get
                ' Example: external D 10, P 1.5 gives 10 - 2 × 0.9202 = 8.1596.
                Return ThreadD - 2 * ThreadDepth
            End Get
        End Property

        Friend ReadOnly Property RecommendedSpeed As Decimal
            Get
                Return MaterialSpeed * ToolSpeedFactor
            End Get
        End Property

        ''' <summary>
        ''' The turning diameter: the tool's when milling, the thread's when turning.
        ''' </summary>
        Private ReadOnly Property RotatingDiameter As Decimal
            Get
                ' While milling, before a tool is chosen, ToolD is 0 and so is this diameter.
                Return If(IsInternal, ToolD, ThreadD)
            End Get
        End Property

        ''' <summary>
        ''' n = Vc * 1000 / (pi * D), Vc in m/min, D in mm.
        ''' </summary>
        Friend Function SpindleSpeed(decCuttingSpeed As Decimal) As Decimal
            ' Returns 0 rpm instead of dividing by zero while the diameter is still unknown.
            If RotatingDiameter = 0 Then Return 0
            ' Example: Vc 100 m/min at D 12 mm gives 100000 / (π × 12) ≈ 2652.6 rpm.
            Return decCuttingSpeed * 1000 / (CDec(Math.PI) * RotatingDiameter)
        End Function

        ''' <summary>
        ''' Vc = n * pi * D / 1000.
        ''' </summary>
        Friend Function CuttingSpeedOf(decSpindleSpeed As Decimal) As Decimal
            ' The inverse of SpindleSpeed: 2653 rpm at D 12 gives about 100.0 m/min.
            Return decSpindleSpeed * CDec(Math.PI) * RotatingDiameter / 1000
        End Function

        ''' <summary>
        ''' The feed of the tool centre on the helix (mm/min): fz * z * n at the edge, reduced by
        ''' (D - d) / D for the inner path.
        ''' </summary>
        Private ReadOnly Property MillingFeed As Decimal
            Get
                ' Guards the (D - d) / D ratio against a thread not yet chosen.
                If ThreadD = 0 Then Return 0
                ' The spindle speed is rounded to whole rpm, as in the S word of the program, so
                ' the feed and the program agree. Example: fz 0.05, 3 flutes, D 16, d 12, Vc 100:
                ' 0.05 × 3 × 2653 × 4 / 16 ≈ 99.49 mm/min.
                Return MaterialFeed * ToolFlutes * Math.Round(SpindleSpeed(CuttingSpeed)) * (ThreadD - ToolD) / ThreadD
            End Get
        End Property

        ''' <summary>
        ''' The total radial depth after each milling pass: the roughing passes share what the
        ''' finishing passes leave.
        ''' </summary>
        Friend Function MillingDepths(intRoughing As Integer, intFinishing As Integer, decFinishingDepth As Decimal) As List(Of Decimal)
            Dim objDepths As New List(Of Decimal)
            ' The depth left for roughing after the finishing passes. FinishingGrid refuses
            ' finishing totals at or above the thread depth, so for values it accepted this stays
            ' above 0.
            Dim decRoughing As Decimal = ThreadDepth - intFinishing * decFinishingDepth
            For intPass As Integer = 1 To intRoughing
                ' Roughing depths grow in equal steps up to decRoughing. Example: depth 0.8119, 3
                ' roughing passes and 1 finishing pass of 0.08 give 0.2440, 0.4879 and 0.7319.
                objDepths.Add(Math.Round(decRoughing * intPass / intRoughing, 4))
            Next
            For intPass As Integer = 1 To intFinishing
                ' Each finishing pass adds its depth, so the last entry reaches the full thread
                ' depth: 0.7319 + 0.08 = 0.8119.
                objDepths.Add(Math.Round(decRoughing + intPass * decFinishingDepth, 4))
            Next
            Return objDepths
        End Function

        ''' <summary>
        ''' The total depth after each turning pass, a = h * sqrt(i / n), so every pass removes
        ''' about the same chip area.
        ''' </summary>
        Friend Function TurningDepths(intPasses As Integer) As List(Of Decimal)
            Dim objDepths As New List(Of Decimal)
            For intPass As Integer = 1 To intPasses
                ' Example: depth 0.9202 and 4 passes give 0.4601, 0.6507, 0.7969 and 0.9202, so
                ' the infeed steps shrink from pass to pass.
                objDepths.Add(Math.Round(ThreadDepth * CDec(Math.Sqrt(intPass / intPasses)), 4))
            Next
            Return objDepths
        End Function

        Private ReadOnly Property Depths As List(Of Decimal)
            Get
                ' The passes set by the answers so far; InfeedPasses is 0 until answered, which
                ' gives an empty list for turning.
                Return If(IsInternal, MillingDepths(RadialPasses, FinishingPasses, FinishingDepth), TurningDepths(InfeedPasses))
            End Get
        End Property

        Private Function Num(decValue As Decimal, strFormat As String) As String
            ' Invariant culture, so the page and the CNC program always use a point as decimal
            ' separator.
            Return decValue.ToString(strFormat, CultureInfo.InvariantCulture)
        End Function
#End Region

#Region "Result"
        ''' <summary>
        ''' An HTML page of every answer, the computed values and the CNC program.
        ''' </summary>
        Public ReadOnly Property SummaryPageHTML As String
            Get
                Dim objHtml As New StringBuilder
                ' Rounded the same way as in CNCText, so the page and the program show the same
                ' rpm.
                Dim strRPM As String = Num(Math.Round(SpindleSpeed(CuttingSpeed)), "0")
                objHtml.AppendLine("<!DOCTYPE html>")
                ' The names come from the data file and the answers, so they are HTML-encoded.
                objHtml.AppendLine("<html><head><meta charset=""utf-8""><title>" & WebUtility.HtmlEncode(ToolingSystemName & ": " & ThreadName) & "</title>")
                objHtml.AppendLine("<style>table{border-collapse:collapse}td,th{border:1px solid #999;padding:2px 8px;text-align:left}</style></head><body>")
                objHtml.AppendLine("<h1>" & WebUtility.HtmlEncode(ToolingSystemName & ": " & ThreadName) & "</h1>")
                objHtml.AppendLine("<h2>Answers</h2><table>")
                ' In the order the answers were applied; Replay rebuilds this list in sequence
                ' order.
                For Each arrAnswer As String() In Answers
                    objHtml.AppendLine(Row(arrAnswer(0), arrAnswer(1)))
                Next
                objHtml.AppendLine("</table><h2>Computed values</h2><table>")
                objHtml.AppendLine(Row("Major diameter", Fmt(ThreadD) & " " & LengthUnit))
                objHtml.AppendLine(Row("Minor diameter", Fmt(MinorDiameter) & " " & LengthUnit))
                objHtml.AppendLine(Row("Thread depth", Fmt(ThreadDepth) & " " & LengthUnit))
                objHtml.AppendLine(Row("Spindle speed", strRPM & " rpm"))
                If IsInternal Then
                    ' The centre feed is converted to the user's length unit per minute and shown
                    ' with one decimal.
                    objHtml.AppendLine(Row("Feed of the tool centre", Num(Math.Round(ToUser(MillingFeed), 1), "0.0") & " " & LengthUnit & "/min"))
                Else
                    ' On the lathe the feed per revolution equals the pitch.
                    objHtml.AppendLine(Row("Feed", Fmt(ThreadP) & " " & LengthUnit & "/rev"))
                End If
                objHtml.AppendLine(Row("Depth after each pass", String.Join(", ", Depths.Select(Function(decDepth) Fmt(decDepth))) & " " & LengthUnit))
                objHtml.AppendLine("</table><h2>CNC program</h2>")
                ' Encoded inside pre, so characters such as "<" in names show literally.
                objHtml.AppendLine("<pre>" & WebUtility.HtmlEncode(CNCText) & "</pre>")
                objHtml.AppendLine("</body></html>")
                Return objHtml.ToString()
            End Get
        End Property

        Private Shared Function Row(strName As String, strValue As String) As String
            ' Both cells are encoded here, so callers pass raw text.
            Return "<tr><td>" & WebUtility.HtmlEncode(strName) & "</td><td>" & WebUtility.HtmlEncode(strValue) & "</td></tr>"
        End Function

        ''' <summary>
        ''' The CNC program (ISO G-code): a helix per radial pass when milling, a G92 cycle per
        ''' infeed pass after the chamfer when turning.
        ''' </summary>
        Public ReadOnly Property CNCText As String
            Get
                Dim objCNC As New StringBuilder
                Dim strRPM As String = Num(Math.Round(SpindleSpeed(CuttingSpeed)), "0")
                objCNC.AppendLine("%")
                ' The program number O1000 is fixed; the title is upper-cased.
                objCNC.AppendLine("O1000 (" & (ThreadName & " " & ToolingSystemName).ToUpperInvariant() & ")")
                objCNC.AppendLine("(MATERIAL " & MaterialName.ToUpperInvariant() & ")")
                objCNC.AppendLine("(TOOL " & ToolName.ToUpperInvariant() & ")")
                objCNC.AppendLine("(THREAD LENGTH " & Fmt(ThreadLength) & " DEPTH " & Fmt(ThreadDepth) & ")")
                If IsInternal Then
                    Dim strFeed As String = Num(Math.Round(ToUser(MillingFeed), 1), "0.0")
                    ' G20 (inch) or G21 (mm) is chosen from the same flag that Fmt uses, so every
                    ' coordinate is in the unit the program declares.
                    objCNC.AppendLine("G90 G17 " & If(IsAmerican, "G20", "G21") & " G40 G80")
                    objCNC.AppendLine("T1 M06")
                    objCNC.AppendLine("G00 G54 X0 Y0 S" & strRPM & " M03")
                    ' Fmt(5) is a 5 mm clearance, written as 0.1969 in American programs.
                    objCNC.AppendLine("G43 H1 Z" & Fmt(5) & " M08")
                    Dim intPass As Integer = 0
                    For Each decDepth As Decimal In Depths
                        intPass += 1
                        ' The tool-centre radius is (minor diameter - tool D) / 2 plus the depth.
                        ' At the full depth this is (D - d) / 2, e.g. D 16 and d 12 give 2.000,
                        ' where the cutting edge reaches the major diameter.
                        Dim strRadius As String = Fmt((MinorDiameter - ToolD) / 2 + decDepth)
                        objCNC.AppendLine("(PASS " & intPass & " DEPTH " & Fmt(decDepth) & ")")
                        ' Every pass starts at the bottom of the thread, Z = -ThreadLength.
                        objCNC.AppendLine("G00 Z" & Fmt(-ThreadLength))
                        objCNC.AppendLine("G01 X" & strRadius & " Y0 F" & strFeed)
                        ' A full G03 circle, ending where it starts with its centre at I =
                        ' -radius, while Z rises by one pitch, so one helix turn cuts the thread
                        ' over that pitch.
                        objCNC.AppendLine("G03 X" & strRadius & " Y0 Z" & Fmt(-ThreadLength + ThreadP) & " I" & Fmt(-(MinorDiameter - ToolD) / 2 - decDepth) & " J0")
                        ' Back to the bore centre before the next pass goes down again.
                        objCNC.AppendLine("G01 X0 Y0")
                    Next
                    objCNC.AppendLine("G00 Z" & Fmt(5) & " M09")
                Else
                    ' The start sits 2 mm above the major diameter in X (a diameter) and three
                    ' pitches in front of the face in Z.
                    Dim strStartX As String = Fmt(ThreadD + 2)
                    Dim strStartZ As String = Fmt(3 * ThreadP)
                    objCNC.AppendLine("G18 " & If(IsAmerican, "G20", "G21") & " G40 G99")
                    objCNC.AppendLine("T0101")
                    objCNC.AppendLine("G97 S" & strRPM & " M03")
                    objCNC.AppendLine("G00 X" & strStartX & " Z" & strStartZ & " M08")
                    If ChamferLength > 0 Then
                        ' The radial drop of the chamfer is length × tan(angle); e.g. 1 mm at 45°
                        ' drops 1 mm, so the cut starts at X = D - 2 on the diameter.
                        Dim decDrop As Decimal = ChamferLength * CDec(Math.Tan(ChamferAngle * Math.PI / 180))
                        objCNC.AppendLine("(CHAMFER " & Fmt(ChamferLength) & " X " & Num(ChamferAngle, "0.###") & " DEG)")
                        objCNC.AppendLine("G00 X" & Fmt(ThreadD - 2 * decDrop))
                        ' The chamfer uses a feed per revolution (G99) taken from the material
                        ' feed and converted like a length.
                        objCNC.AppendLine("G01 Z0 F" & Fmt(MaterialFeed))
                        ' Cuts from the face out to the full diameter at Z = -ChamferLength.
                        objCNC.AppendLine("G01 X" & Fmt(ThreadD) & " Z" & Fmt(-ChamferLength))
                        objCNC.AppendLine("G00 X" & strStartX)
                        objCNC.AppendLine("G00 Z" & strStartZ)
                    End If
                    Dim bolFirst As Boolean = True
                    For Each decDepth As Decimal In Depths
                        ' Only the first line carries G92, Z and F; later lines give X alone and
                        ' repeat the modal cycle at the new diameter. Example: D 10 with depths
                        ' 0.4601 and 0.6507 gives X9.080 and X8.699.
                        objCNC.AppendLine(If(bolFirst, "G92 ", "") & "X" & Fmt(ThreadD - 2 * decDepth) & If(bolFirst, " Z" & Fmt(-ThreadLength) & " F" & Fmt(ThreadP), ""))
                        bolFirst = False
                    Next
                    ' Returns both axes to the reference position and turns the coolant off.
                    objCNC.AppendLine("G28 U0 W0 M09")
                End If
                objCNC.AppendLine("M05")
                objCNC.AppendLine("M30")
                objCNC.AppendLine("%")
                Return objCNC.ToString()
            End Get
        End Property
#End Region

    End Class

End Namespace
