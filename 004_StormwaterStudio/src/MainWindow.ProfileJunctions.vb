' Draws the labelled junction details of a sewer profile onto Canvas2. It draws arch-pipe sections
' as filled or dashed paths, extends the shared sData path string with HGL and EGL transitions
' across a junction, and adds rotated station and elevation leader labels with their leader lines.
' The routines communicate through shared fields rather than return values: sData, CursorX, EndX,
' MainMod.EndY, CurrentX/CurrentY and ConnectingScanIndex are all read or overwritten here.
' ProfLeaderCoords sizes and fills LeaderLabX and clears LeaderLabY for positions 0..NLines. It
' must run before DrawProfileJunctLabel, which indexes those arrays by the same position number.
#Region "Imports"
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

#End Region

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Draws one pipe's arch as a half-ellipse of NSeg+1 points, turned into a WPF Path on Canvas2.
    ''' The base sits at the upstream invert InvU(L) and the crown sits PipeRise above it.
    ''' Horizontally the arch is centred MHRad·cos(DAngle) to the right ("plus") or left of alignX.
    ''' Its drawn span is narrowed by the pipe's angle and kept within the manhole radius.
    ''' </summary>
    Public Sub DrawArchSection(ByVal L As Integer, ByVal alignX As Single, _
                                    ByVal PipeSpan As Single, _
                                    ByVal PipeRise As Single, _
                                    ByVal MHRad As Single, _
                                    ByVal DAngle As Double, _
                                    ByVal UpStr As Boolean, _
                                    ByVal plusorminus As String)

        ' draw circle 
        ' segment number
        Const NSeg As Integer = 20
        Dim D2 As Single, VOff As Single
        ' VB array bounds are inclusive, so each array holds NSeg+1 = 21 points, indices 0..20.
        Dim X(NSeg) As Single, Y(NSeg) As Single
        Dim V1 As Single
        Dim XCtr As Double
        Dim HOffCtr As Double
        Dim MoveLeft As Double
        Dim RsUstr As Single
        Dim MyPath As Path
        'upstream pipe is drawn as a polyline aproximation to an arc.
        'We will set up coordinates with identical spacing between x(1) and x(nseg) as 
        ' between y(1) and y(nseg) for a circle of diameter pspan

        V1 = InvU(L) 'Upstream invert
        ' Only the exact string "plus" puts the centre to the right; any other value, including
        ' "minus", puts it to the left.
        If plusorminus = "plus" Then
            'pipeangle>0
            XCtr = alignX + MHRad * Math.Cos(DAngle * Math.PI / 180)
        Else
            'pipeangle<0
            XCtr = alignX - MHRad * Math.Cos(DAngle * Math.PI / 180)
        End If
        ' RsUstr is a ±1 canvas-unit horizontal nudge added to every point. Here only the exact
        ' string "minus" selects the first rule, and it flips sign when DAngle passes 90.
        If plusorminus = "minus" Then
            If DAngle > 90 Then
                RsUstr = -1 'Rise upstream i.e. downwards
            Else
                RsUstr = 1 'Rise upstream i.e. upwards
            End If
        Else
            If DAngle > 90 Then
                RsUstr = 1
            Else
                RsUstr = -1
            End If
        End If

        ' The apparent span shrinks with sin² of the angle: at 90° HOffCtr equals PipeSpan, at 30°
        ' it is 0.25·PipeSpan, and at 0° it is zero.
        HOffCtr = PipeSpan * Math.Pow(Math.Sin(DAngle * Math.PI / 180), 2)

        ' Worked case: with MHRad 2, DAngle 60 and span 3, HOffCtr = 2.25 and MoveLeft = 1. Since
        ' 1 + 1.125 > 2, the span is clipped to (2 − 1)·2 = 2, so the arch stays inside the
        ' manhole outline.
        If HOffCtr < PipeSpan Then
            PipeSpan = HOffCtr
            MoveLeft = MHRad * Math.Cos(DAngle * Math.PI / 180)
            If MoveLeft + PipeSpan * 0.5 > MHRad Then PipeSpan = (MHRad - MoveLeft) * 2
        End If

        VOff = PipeRise
        D2 = PipeSpan * 0.5
        ' CursorX is a shared field, not a local. This routine overwrites it and leaves it at
        ' NSeg+1 after the drawing loop, so callers must not rely on its earlier value.
        CursorX = -1
        Dim A3 As Double
        ' The step accumulates floating-point error, so the loop may run one time more or fewer
        ' than NSeg+1. The index guard below keeps writes within 0..NSeg.
        For A3 = 0 To Math.PI Step Math.PI / NSeg
            CursorX += 1
            If CursorX <= NSeg Then
                ' X runs from +D2 to −D2 as the angle goes 0..π. Y runs from VOff at the ends to
                ' 2·VOff at the crown; the later "− PipeRise" shift brings the base back down to
                ' the invert.
                X(CursorX) = D2 * Math.Cos(A3)
                Y(CursorX) = VOff * Math.Sin(A3) + VOff
            End If
        Next

        MyPath = New Path 'System.Windows.Shapes.Path 
        ' The 3D profile mode always uses a gray filled style, whatever the line brush setting.
        If Prof3DOn Then
            MyPath.Fill = System.Windows.Media.Brushes.LightGray
            MyPath.Stroke = System.Windows.Media.Brushes.Gray
            MyPath.StrokeThickness = 2
        Else
            ' Is compares object identity, so only the exact MetalBrushArch instance selects the
            ' slate-gray stroke.
            If LineBrushArchProf Is MetalBrushArch Then
                MyPath.Stroke = System.Windows.Media.Brushes.SlateGray
            Else
                MyPath.Stroke = LineColor
            End If
            MyPath.Fill = System.Windows.Media.Brushes.White
            MyPath.StrokeThickness = 2
        End If

        'dashes for overlaps
        If UpStr Then
            ' VB evaluates And before Or, so this reads (DAngle>0 And Not ProfReversed) Or
            ' (DAngle<0 And ProfReversed). An overlapping section is drawn unfilled, dashed and
            ' thinner so the lines behind it stay visible; DAngle = 0 never counts as overlap.
            If DAngle > 0 And Not ProfReversed Or DAngle < 0 And ProfReversed Then
                'overlap
                MyPath.Fill = Nothing
                MyPath.StrokeDashArray = LineDashArray
                MyPath.StrokeThickness = 1
            Else  'no overlap

            End If
        Else 'DnStr
            ' The downstream test mirrors the upstream one with the signs of DAngle swapped.
            If DAngle < 0 And Not ProfReversed Or DAngle > 0 And ProfReversed Then
                'overlap
                MyPath.Fill = Nothing
                MyPath.StrokeDashArray = LineDashArray
                MyPath.StrokeThickness = 1
            Else

            End If
        End If
        MyPath.ToolTip = "Line " & L.ToString

        'draw new pipe
        '+1 or -1 to obscure transition inverts flatter than 1:1 
        sData = " M " & Convert.ToString(XCanvas2(X(0) + XCtr) + RsUstr, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas2(Y(0) + V1 - PipeRise) - 1, CultureInfo.InvariantCulture)
        ' Each point is offset by XCtr and V1 − PipeRise, then mapped by XCanvas2/YCanvas2 and
        ' shifted by RsUstr and −1 canvas unit. InvariantCulture keeps a period as the decimal
        ' mark; Geometry.Parse needs this because commas separate coordinates in path markup.
        For CursorX = 1 To NSeg
            sData = sData & " L " & Convert.ToString(XCanvas2(X(CursorX) + XCtr) + RsUstr, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas2(Y(CursorX) + V1 - PipeRise) - 1, CultureInfo.InvariantCulture)
        Next
        ' The final segment returns to the start point plus one unit rather than closing with Z,
        ' giving a stroked base line. WPF still fills the open figure as if it were closed.
        sData = sData & " L " & Convert.ToString(XCanvas2(X(0) + XCtr) + RsUstr + 1, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas2(Y(0) + V1 - PipeRise) - 1, CultureInfo.InvariantCulture)

        ' Geometry.Parse throws if the markup is malformed, for example if a coordinate came out
        ' as NaN.
        MyPath.Data = Geometry.Parse(sData)
        Canvas2.Children.Add(MyPath)

    End Sub

    ''' <summary>
    ''' Appends the HGL trace across the junction at profile position CursorX to sData, which the
    ''' caller must already have started. It first draws a straight segment to one pipe rise
    ''' upstream of the junction, at the HGL interpolated along the reach slope. It then joins the
    ''' manhole face XCord − MHRad with either a curve or a level line.
    ''' </summary>
    Public Sub UpstreamChnTrans(ByVal MHRad As Single)
        Dim InChn As Boolean
        Dim HG As Single
        InChn = False
        ' HG is the HGL drop per unit length; for example, HgUp 105, HgDn 103 over 200 gives 0.01,
        ' so one rise of 1.5 upstream sits at 104.985. A zero reach length yields Infinity or NaN
        ' with Single division rather than an exception.
        HG = (HgUp(SelSet(CursorX)) - HgDn(SelSet(CursorX))) / ReachLengths(SelSet(CursorX))
        EndX = XCanvas2(XCord(CursorX) - PRise(SelSet(CursorX)))
        MainMod.EndY = YCanvas2(HgUp(SelSet(CursorX)) - HG * PRise(SelSet(CursorX)))
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
        ' Searches later line numbers for one whose downstream line is this one.
        ' ConnectingScanIndex is a shared field left at the first match, which the curve branch
        ' reads.
        For ConnectingScanIndex = SelSet(CursorX) + 1 To LastLineNo
            If DnsLn(ConnectingScanIndex) = SelSet(CursorX) Then InChn = True : Exit For
        Next
        ' Both Bezier control points share the x halfway into the rise. The first keeps this
        ' line's slope, the second sits near the connecting line's HgDn, and the curve ends at
        ' that HgDn on the manhole face.
        If InChn Then
            'There is an open channel section on this line
            Dim CntlY1 As Single = YCanvas2(HgUp(SelSet(CursorX)) - HG * PRise(SelSet(CursorX)) * 0.5)
            Dim CntlX1 As Single = XCanvas2(XCord(CursorX) - (PRise(SelSet(CursorX))) * 0.5)
            Dim CntlY2 As Single = YCanvas2(HgDn(ConnectingScanIndex) - HG * PRise(SelSet(CursorX)) * 0.5)
            Dim CntlX2 As Single = CntlX1
            EndX = XCanvas2(XCord(CursorX) - MHRad)
            MainMod.EndY = YCanvas2(HgDn(ConnectingScanIndex))
            sData = sData & " C " & Convert.ToString(CntlX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CntlY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CntlX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CntlY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
        Else
            ' With no connecting line, the trace continues level at this line's HgUp to the
            ' manhole face.
            EndX = XCanvas2(XCord(CursorX) - MHRad)
            MainMod.EndY = YCanvas2(HgUp(SelSet(CursorX)))
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
        End If
    End Sub

    ''' <summary>
    ''' Same construction as UpstreamChnTrans, using the energy grade values EgU/EgD in place of
    ''' HgUp/HgDn.
    ''' </summary>
    Public Sub UpstreamChnTransEGL(ByVal MHRad As Single)
        Dim InChn As Boolean
        Dim EG As Single
        InChn = False
        EG = (EgU(SelSet(CursorX)) - EgD(SelSet(CursorX))) / ReachLengths(SelSet(CursorX))
        EndX = XCanvas2(XCord(CursorX) - PRise(SelSet(CursorX)))
        MainMod.EndY = YCanvas2(EgU(SelSet(CursorX)) - EG * PRise(SelSet(CursorX)))
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
        For ConnectingScanIndex = SelSet(CursorX) + 1 To LastLineNo
            If DnsLn(ConnectingScanIndex) = SelSet(CursorX) Then InChn = True : Exit For
        Next
        If InChn Then
            'There is an open channel section on this line
            Dim CntlY1 As Single = YCanvas2(EgU(SelSet(CursorX)) - EG * (PRise(SelSet(CursorX))) * 0.5)
            Dim CntlX1 As Single = XCanvas2(XCord(CursorX) - (PRise(SelSet(CursorX))) * 0.5)
            Dim CntlY2 As Single = YCanvas2(EgD(ConnectingScanIndex) - EG * (PRise(SelSet(CursorX))) * 0.5)
            Dim CntlX2 As Single = CntlX1
            EndX = XCanvas2(XCord(CursorX) - MHRad)
            MainMod.EndY = YCanvas2(EgD(ConnectingScanIndex))
            sData = sData & " C " & Convert.ToString(CntlX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CntlY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CntlX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CntlY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
        Else
            EndX = XCanvas2(XCord(CursorX) - MHRad)
            MainMod.EndY = YCanvas2(EgU(SelSet(CursorX)))
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
        End If
    End Sub

    ''' <summary>
    ''' Draws three items for profile position JNo (0..NLines): a rotated station label, a rotated
    ''' stack of rim, invert, HGL and EGL elevations, and a leader line from the junction to the
    ''' labels. Top is the rim or ground elevation in user units. Nothing is drawn when leaders are
    ''' off or no lines are selected.
    ''' </summary>
    Private Sub DrawProfileJunctLabel(ByVal JNo As Integer, ByVal Top As Single)

        If Not (ProfLeadersOn) Then Exit Sub
        If NLines <= 0 Then Exit Sub
        'Draw leaders at junctions 
        Dim FontSize As Double
        ' Four or fewer lines use 12, more use 10. The slider offset is then added and the result
        ' clamped to 4..36.
        If NLines <= 4 Then
            FontSize = 12
        Else
            FontSize = 10
        End If
        FontSize += ProfFontScale
        If FontSize < 4 Then FontSize = 4
        If FontSize > 36 Then FontSize = 36
        ' A LeaderLabY of 0 means no stored height, so the default of one Scy above the rim is
        ' used. Any other value is clamped to at least Top + 0.7·Scy and below EndY − 0.2·Scy;
        ' when both limits conflict, the lower one wins because it is tested first.
        If LeaderLabY(JNo) = 0 Then
            CurrentY = YCanvas2(Top + Scy)
        ElseIf LeaderLabY(JNo) < Top + 0.7 * Scy Then
            CurrentY = YCanvas2(Top + 0.7 * Scy)
        ElseIf LeaderLabY(JNo) >= EndY - 0.2 * Scy Then
            CurrentY = YCanvas2(EndY - 0.2 * Scy)
        Else
            CurrentY = YCanvas2(LeaderLabY(JNo))
        End If

        Dim Labx As Single
        Labx = XCord(JNo)
        Dim SLabx As Integer, S100x As Single
        Dim SLine As String
        ' Stations split at 1000 (metric) or 100; for example, 1234.5 gives "Sta 1+234.5" metric
        ' or "Sta 12+34.5" otherwise. "#00.##" pads to two integer digits, so 5.25 shows as
        ' "05.25".
        If GoMetric Then
            SLabx = CInt(Fix(Labx / 1000))
            S100x = Labx - SLabx * 1000
            ' Rounding to two decimals can turn a remainder such as 999.996 into "1000", so the
            ' station is carried up by one and the remainder reset.
            If Format(S100x, "#00.##") = "1000" Then
                SLabx += 1
                S100x = 0
            End If
            SLine = "Sta " & Format(SLabx, "0") & "+" & Format(S100x, "#00.##")
        Else
            SLabx = CInt(Fix(Labx / 100))
            S100x = Labx - SLabx * 100
            ' Same carry for the 100-based station, for example 99.996 becoming the next whole
            ' station "+00".
            If Format(S100x, "#00.##") = "100" Then
                SLabx += 1
                S100x = 0
            End If
            SLine = "Sta " & Format(SLabx, "0") & "+" & Format(S100x, "#00.##")
        End If
        ' At position 0 the label names the downstream line, or "Outfall" when there is none;
        ' elsewhere it names the selected line at JNo. An empty InLid falls back to "Line: n".
        If NLines = 1 And DnsLn(SelSet(1)) > 0 And JNo = 0 Then  'first label for single line
            If InLid(DnsLn(SelSet(1))) = "" Then
                SLine = SLine & " - Line: " & Format(DnsLn(SelSet(1)), "0")
            Else
                SLine = SLine & " - " & InLid(DnsLn(SelSet(1)))
            End If
        ElseIf DnsLn(SelSet(1)) = 0 And JNo = 0 Then
            SLine = SLine & " - Outfall"
        ElseIf DnsLn(SelSet(1)) > 0 And JNo = 0 Then
            If InLid(DnsLn(SelSet(1))) = "" Then
                SLine = SLine & " - Line: " & Format(DnsLn(SelSet(1)), "0")
            Else
                SLine = SLine & " - " & InLid(DnsLn(SelSet(1)))
            End If
        Else
            If InLid(SelSet(JNo)) = "" Then
                SLine = SLine & " - Line: " & Format(SelSet(JNo), "0")
            Else
                SLine = SLine & " - " & InLid(SelSet(JNo))
            End If
        End If

        ' The label is measured unconstrained so its line height can be used to place it beside
        ' the elevation stack.
        Dim tb As New TextBlock()
        tb.Text = SLine
        tb.Foreground = System.Windows.Media.Brushes.Black
        tb.FontFamily = New System.Windows.Media.FontFamily("Arial")
        tb.FontSize = FontSize
        tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim labelSize As Size = tb.DesiredSize

        'Label centerline location
        CurrentX = XCanvas2(LeaderLabX(JNo))
        ' Rotating −90° about the top-left corner makes the text read upward from (Left, Top). The
        ' block's height then extends to the right, so a Left of CurrentX − 1.1·height puts the
        ' station label just left of the stack at CurrentX with a 0.1-height gap.
        tb.RenderTransformOrigin = New System.Windows.Point(0.0, 0.0)
        tb.RenderTransform = New RotateTransform(-90)
        Canvas.SetLeft(tb, CurrentX - 1.1 * labelSize.Height)
        Canvas.SetTop(tb, CurrentY)
        Canvas2.Children.Add(tb)

        ' Types 7 and 8, and position 0 when there is no downstream line or it has LType 3, are
        ' labelled as ground rather than rim elevation.
        Select Case Inltype(SelSet(JNo))
            Case 7, 8 'special manhole node
                SLine = "Grnd. El. " & Format(Top, UnitFormat)
            Case Else
                If (DnsLn(SelSet(1)) = 0 Or LType(DnsLn(SelSet(1))) = 3) And JNo = 0 Then
                    SLine = "Grnd. El. " & Format(Top, UnitFormat)
                Else
                    SLine = "Rim El. " & Format(Top, UnitFormat)
                End If
        End Select

        ' The "Out" invert is the upstream invert of the line leaving this position, or of the
        ' downstream line at position 0 in a single-line profile.
        If DnsLn(SelSet(JNo)) > 0 Or JNo > 0 Then  'upstream pipe, if any, upstream rim elevation
            SLine = SLine & vbCr & "Inv. El. " & Format(InvU(SelSet(JNo)), UnitFormat) & " Out"
        ElseIf NLines = 1 And DnsLn(SelSet(1)) > 0 And JNo = 0 Then
            SLine = SLine & vbCr & "Inv. El. " & Format(InvU(DnsLn(SelSet(1))), UnitFormat) & " Out"
        End If
        ' Every line draining to this junction adds its own "In" row, so a junction fed by three
        ' lines lists three downstream inverts.
        If JNo < NLines Then
            ' downstream rim elevation (and other junction elevations) -- to adjoining pipes
            If DnsLn(SelSet(1)) = 0 And JNo = 0 Then    'outfall
                SLine = SLine & vbCr & "Inv. El. " & Format(InvD(SelSet(JNo + 1)), UnitFormat)
            Else
                For ConnectingScanIndex = 1 To LastLineNo
                    If JNo = 0 Then
                        If DnsLn(ConnectingScanIndex) = DnsLn(SelSet(1)) Then
                            SLine = SLine & vbCr & "Inv. El. " & Format(InvD(ConnectingScanIndex), UnitFormat) & " In"
                        End If
                    Else
                        If DnsLn(ConnectingScanIndex) = SelSet(JNo) Then
                            SLine = SLine & vbCr & "Inv. El. " & Format(InvD(ConnectingScanIndex), UnitFormat) & " In"
                        End If
                    End If
                Next
            End If
        ElseIf NLines = 1 And JNo = 1 Then
            'Multiple outfalls from one node do not appear in DNSLn array.  To find them, we must check all lines
            For ConnectingScanIndex = SelSet(1) + 1 To LastLineNo
                ' Only lines numbered after SelSet(1) are scanned here; each match adds one "In"
                ' row.
                If DnsLn(ConnectingScanIndex) = SelSet(1) Then
                    SLine = SLine & vbCr & "Inv. El. " & Format(InvD(ConnectingScanIndex), UnitFormat) & " In"
                End If
            Next
        End If

        ' HGL rows appear only with current results. Unlike inverts, the "In" row at an interior
        ' position is limited to the next selected line, SelSet(JNo+1). At the last position the
        ' fallback shows HgJa, unless the single-line scan above applies.
        If ProfHGLOn And ResultsAreCurrent Then
            If DnsLn(SelSet(JNo)) > 0 Or JNo > 0 Then  'HGL U/S
                SLine = SLine & vbCr & "HGL " & Format(HgUp(SelSet(JNo)), UnitFormat) & " Out"
            ElseIf NLines = 1 And DnsLn(SelSet(1)) > 0 And JNo = 0 Then
                SLine = SLine & vbCr & "HGL " & Format(HgUp(DnsLn(SelSet(1))), UnitFormat) & " Out"
            End If
            If JNo < NLines Then
                ' HGL downstream (and other junction levels -- to adjoining pipes)
                If DnsLn(SelSet(1)) = 0 And JNo = 0 Then    'outlet
                    SLine = SLine & vbCr & "HGL " & Format(HgDn(SelSet(JNo + 1)), UnitFormat)
                Else
                    For ConnectingScanIndex = 1 To LastLineNo
                        If JNo = 0 Then
                            If SelSet(1) = ConnectingScanIndex Then
                                SLine = SLine & vbCr & "HGL " & Format(HgDn(ConnectingScanIndex), UnitFormat) & " In"
                            End If
                        Else
                            If DnsLn(ConnectingScanIndex) = SelSet(JNo) And SelSet(JNo + 1) = ConnectingScanIndex Then
                                SLine = SLine & vbCr & "HGL " & Format(HgDn(ConnectingScanIndex), UnitFormat) & " In"
                            End If
                        End If
                    Next
                End If
            ElseIf NLines = 1 And JNo = 1 And SelSet(1) < LastLineNo Then
                'Multiple outfalls from one node do not appear in DNSLn array.  To find them, we must check all lines
                For ConnectingScanIndex = SelSet(1) + 1 To LastLineNo
                    If DnsLn(ConnectingScanIndex) = SelSet(1) Then
                        SLine = SLine & vbCr & "HGL " & Format(HgDn(ConnectingScanIndex), UnitFormat) & " In"
                    End If
                Next
            ElseIf JNo = NLines Then
                SLine = SLine & vbCr & "HGL " & Format(HgJa(SelSet(JNo)), UnitFormat) & " In"
            End If
        End If

        ' EGL rows follow the same selection rules as the HGL rows, using EgU, EgD and EgJa.
        If ProfEGLOn And ResultsAreCurrent Then
            If DnsLn(SelSet(JNo)) > 0 Or JNo > 0 Then  'EGL U/S
                SLine = SLine & vbCr & "EGL " & Format(EgU(SelSet(JNo)), UnitFormat) & " Out"
            ElseIf NLines = 1 And DnsLn(SelSet(1)) > 0 And JNo = 0 Then
                SLine = SLine & vbCr & "EGL " & Format(EgU(DnsLn(SelSet(1))), UnitFormat) & " Out"
            End If
            If JNo < NLines Then
                ' EGL downstream (and other junction levels -- to adjoining pipes)
                If DnsLn(SelSet(1)) = 0 And JNo = 0 Then    'outlet
                    SLine = SLine & vbCr & "EGL " & Format(EgD(SelSet(JNo + 1)), UnitFormat)
                Else
                    For ConnectingScanIndex = 1 To LastLineNo
                        If JNo = 0 Then
                            If SelSet(1) = ConnectingScanIndex Then
                                SLine = SLine & vbCr & "EGL " & Format(EgD(ConnectingScanIndex), UnitFormat) & " In"
                            End If
                        Else
                            If DnsLn(ConnectingScanIndex) = SelSet(JNo) And SelSet(JNo + 1) = ConnectingScanIndex Then
                                SLine = SLine & vbCr & "EGL " & Format(EgD(ConnectingScanIndex), UnitFormat) & " In"
                            End If
                        End If
                    Next
                End If
            ElseIf NLines = 1 And JNo = 1 And SelSet(1) < LastLineNo Then
                'Multiple outfalls from one node do not appear in DNSLn array.  To find them, we must check all lines
                For ConnectingScanIndex = SelSet(1) + 1 To LastLineNo
                    If DnsLn(ConnectingScanIndex) = SelSet(1) Then
                        SLine = SLine & vbCr & "EGL " & Format(EgD(ConnectingScanIndex), UnitFormat) & " In"
                    End If
                Next
            ElseIf JNo = NLines Then
                SLine = SLine & vbCr & "EGL " & Format(EgJa(SelSet(JNo)), UnitFormat) & " In"
            End If
        End If

        'label font size bigger if set by slider bar
        Dim tbp As New TextBlock()
        ' The name zero-pads the position number, for example "ProfLdrText007", which keeps it a
        ' valid element name.
        tbp.Name = "ProfLdrText" & Format(JNo, "000")
        tbp.ToolTip = "Drag to move"
        tbp.Cursor = System.Windows.Input.Cursors.Hand
        tbp.FontSize = FontSize
        tbp.Foreground = System.Windows.Media.Brushes.Black
        tbp.Text = SLine
        ' While this particular label is being dragged it is made invisible to hit testing, so
        ' pointer events pass through it.
        If ImMovingProfLdr And PendingLabelNo = JNo Then tbp.IsHitTestVisible = False Else tbp.IsHitTestVisible = True
        tbp.RenderTransformOrigin = New System.Windows.Point(0.0, 0.0)
        tbp.RenderTransform = New RotateTransform(-90)
        Canvas.SetLeft(tbp, CurrentX)
        Canvas.SetTop(tbp, CurrentY)
        Canvas2.Children.Add(tbp)

        ' The leader runs from just above the rim at the junction, slants to the label column at
        ' Top + 0.5·Scy, then rises vertically to EndY − 0.2·Scy. It overwrites the shared
        ' CurrentX/CurrentY and MainMod.EndY.
        Dim MyPath As New Path
        sData = ""
        MyPath.Stroke = System.Windows.Media.Brushes.Black
        MyPath.StrokeThickness = 1
        CurrentX = XCanvas2(XCord(JNo))
        CurrentY = YCanvas2(Top + 0.2 * Scy)
        EndX = XCanvas2(LeaderLabX(JNo))
        MainMod.EndY = YCanvas2(Top + 0.5 * Scy)
        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
        MainMod.EndY = YCanvas2(EndY - 0.2 * Scy)
        sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
        MyPath.Data = Geometry.Parse(sData)
        Canvas2.Children.Add(MyPath)

    End Sub

    ''' <summary>
    ''' Computes LeaderLabX for positions 0..NLines in user x units, spacing labels so their rotated
    ''' blocks do not overlap. ReDim without Preserve also resets every LeaderLabY to 0, so each
    ''' label starts at its default height.
    ''' </summary>
    Private Sub ProfLeaderCoords()
        ' careful to check for label overlap in the Setup of Profile

        If NLines <= 0 Then Exit Sub

        ReDim LeaderLabX(0 To NLines)
        ReDim LeaderLabY(0 To NLines)

        'Simulate Label content "Sta xxx+xxxx" to find width of label
        Dim lbl As New Label()
        lbl.Foreground = System.Windows.Media.Brushes.Black
        lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
        lbl.FontSize = 10
        'increase label size only using slider bar 
        Dim FontSize As Double
        FontSize = lbl.FontSize
        FontSize += ProfFontScale
        If FontSize < 4 Then FontSize = 4
        If FontSize > 36 Then FontSize = 36
        lbl.FontSize = FontSize
        lbl.Content = "Sta"
        lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim labelSize As Size = lbl.DesiredSize
        ' A rotated label's horizontal footprint equals its line height. The height in pixels is
        ' therefore scaled by the x range per canvas width; for example, 15 px with 1000 units
        ' over 750 px gives Width0 = 20.
        Dim Width0 As Double = labelSize.Height * (xMax2 - xMin2) / Canvas2.Width  'to convert to user coordinates


        Dim FirstLabGap As Double, LaterLabGap As Double
        Dim LeaderOffset As Double, FirstLeaderOffset As Double
        FirstLabGap = Width0
        ' Gaps grow with the number of text rows in each stack; for example, with Width0 20 and
        ' both HGL and EGL shown, LaterLabGap = 140 and LeaderOffset = 80.
        If ProfHGLOn And ProfEGLOn Then
            LaterLabGap = Width0 * 7
            LeaderOffset = Width0 * 4
        ElseIf ProfEGLOn Or ProfHGLOn Then
            LaterLabGap = Width0 * 5
            LeaderOffset = Width0 * 3
        Else
            LaterLabGap = Width0 * 3
            LeaderOffset = Width0 * 2
        End If
        FirstLeaderOffset = Width0 * 1.5

        'first label
        If DnsLn(SelSet(1)) <> 0 Then
            ' When a downstream line exists the first label sits at the junction; otherwise it is
            ' pushed right to clear the outfall.
            LeaderLabX(0) = XCord(0)
        Else
            If ProfReversed Then
                LeaderLabX(0) = XCord(0) + LeaderOffset
            Else
                LeaderLabX(0) = XCord(0) + FirstLeaderOffset
            End If
        End If
        ' Uses CursorX, a shared field, as the index; with one line this loop does not run. A
        ' label stays at its junction when both neighbours leave room. If it cannot, it shifts
        ' left by LaterLabGap when that clears the previous label, or else is pushed right past
        ' the previous one.
        For CursorX = 1 To NLines - 1
            'interior labels are placed and adjusted for overlap
            If LeaderLabX(CursorX - 1) + LaterLabGap < XCord(CursorX) - FirstLabGap Then
                If XCord(CursorX + 1) - FirstLabGap > XCord(CursorX) + LaterLabGap Then
                    LeaderLabX(CursorX) = XCord(CursorX)
                ElseIf XCord(CursorX) - FirstLabGap - LaterLabGap > LeaderLabX(CursorX - 1) + LaterLabGap Then
                    LeaderLabX(CursorX) = XCord(CursorX) - LaterLabGap
                Else
                    ' Example with gaps 60 and 20: a previous label at 100 and a junction at 200
                    ' with a neighbour at 230 gives 180. That is within 20 of the junction, so the
                    ' label snaps back to 200.
                    LeaderLabX(CursorX) = LeaderLabX(CursorX - 1) + LaterLabGap + FirstLabGap
                    If Math.Abs(LeaderLabX(CursorX) - XCord(CursorX)) <= FirstLabGap Then LeaderLabX(CursorX) = XCord(CursorX)
                End If
            Else
                ' Crowded case: the previous label at 100 with the junction at 150 fails the first
                ' test, so the label goes to 100 + 60 + 20 = 180.
                LeaderLabX(CursorX) = LeaderLabX(CursorX - 1) + LaterLabGap + FirstLabGap
            End If
        Next

        'last label
        CursorX = NLines
        ' The last label starts at its junction and is pulled left so its offset stays within the
        ' axis end BeginX + Scx·XTicks.
        LeaderLabX(CursorX) = XCord(CursorX)
        Select Case ProfReversed
            Case False
                If LeaderLabX(CursorX) + LeaderOffset > BeginX + Scx * XTicks Then LeaderLabX(CursorX) = BeginX + Scx * XTicks - LeaderOffset
                ' If that crowds the previous label, the last label is pushed right of it again;
                ' this push is applied after the axis limit.
                If LeaderLabX(CursorX - 1) + LaterLabGap >= XCord(CursorX) - FirstLabGap Then LeaderLabX(CursorX) = LeaderLabX(CursorX - 1) + LaterLabGap + FirstLabGap
            Case True
                If LeaderLabX(CursorX) + LeaderOffset > BeginX + Scx * XTicks Then LeaderLabX(CursorX) = BeginX + Scx * XTicks - LeaderOffset
                Dim X1 As Single
                ' In a reversed profile, the first label is shifted right by LaterLabGap − Scx
                ' (never negative) when the test below finds it crowding the near end.
                X1 = LaterLabGap - Scx
                If X1 < 0 Then X1 = 0
                If LeaderLabX(0) - LaterLabGap < XCord(0) - Scx Then
                    LeaderLabX(0) = LeaderLabX(0) + X1
                End If
        End Select

    End Sub

End Class
