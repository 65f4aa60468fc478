' Draws the parts of the profile view on Canvas2: an arch cross-section where a line meets a
' manhole, an arrowhead added to a path string, the size and slope label along a line, and rotated
' station and elevation labels at junctions. Every position passes through XCanvas2 and YCanvas2,
' which map station and elevation into canvas pixels from the xMin2, xMax2, yMin2 and yMax2
' extents and the ProfReversed flag. XWorld2 and YWorld2 undo that mapping. Path outlines are
' built as text in the shared sData string and then parsed with Geometry.Parse, so each routine
' must reset or extend sData before it parses. Positions pass between steps through the shared
' CurrentX, CurrentY, EndX and MainMod.EndY values.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Globalization
Partial Public Class CompositeReportWindow
    Inherits Window

    ''' <summary>
    ''' Draws a half-ellipse arch outline for line L against the manhole wall. The centre line CLX
    ''' sits MHRad*cos(DAngle) to the right of alignX for "plus" and to the left for any other
    ''' value. For example, MHRad 2 and DAngle 60 give an offset of 1. Sections on the hidden side
    ''' are drawn dashed and unfilled instead of filled.
    ''' </summary>
    Sub DrawArchSection(ByVal L As Integer, ByVal alignX As Single, ByVal PipeSpan As Single, ByVal PipeRise As Single, ByVal MHRad As Single, ByVal DAngle As Double, ByVal UpStr As Boolean, ByVal plusorminus As String, ByVal Prof3DOn As Boolean)
        Dim I As Double
        Dim Nx As Integer
        Nx = 20       'Number of increments along the arch
        Dim Adjust As Single
        Dim Yx(Nx) As Single
        Dim CX(Nx) As Single
        Dim LwrInv As Single
        Adjust = 0

        ' The arch rests on the upstream invert of line L. Yx runs from a2 to 2*a2, so subtracting
        ' PipeRise later puts the springline at LwrInv and the crown at LwrInv + PipeRise.
        LwrInv = InvU(L)
        Dim CLX As Double

        Select Case plusorminus
            Case "plus"
                CLX = alignX + MHRad * Math.Cos(DAngle * Math.PI / 180)
            Case Else
                CLX = alignX - MHRad * Math.Cos(DAngle * Math.PI / 180)
        End Select

        ' Adjust moves the outline one canvas pixel. Its sign flips with the side ("minus" or not)
        ' and with whether DAngle is above 90 degrees.
        If plusorminus = "minus" Then
            If DAngle > 90 Then
                Adjust = -1
            Else
                Adjust = 1
            End If
        Else
            If DAngle > 90 Then
                Adjust = 1
            Else
                Adjust = -1
            End If
        End If

        Dim FlowspanX As Double
        ' The visible span shrinks by sin² of the angle. A span of 4 at 45 degrees becomes 2,
        ' while at 90 degrees sin² is 1 and the full span is kept.
        FlowspanX = PipeSpan * (Math.Sin(DAngle * Math.PI / 180)) ^ 2
        If FlowspanX < PipeSpan Then
            PipeSpan = FlowspanX

            'correction added July 2016 to slightly reduce the ASPan for right and left angles to prevent archsect intrusion into MH
            Dim test As Double
            ' Caps the span so its far edge stays inside the manhole radius. For example, span 4
            ' at 60 degrees gives FlowspanX 3 and test 1 with MHRad 2. Since 1 + 1.5 > 2, the span
            ' becomes (2 - 1) * 2 = 2.
            test = MHRad * Math.Cos(DAngle * Math.PI / 180)   'half-span at u/s or d/s face MH
            If test + PipeSpan * 0.5 > MHRad Then PipeSpan = (MHRad - test) * 2  'reduced span
        End If

        Dim a2, B2 As Single      'a2 is the vertical radius, B2 is the horizontal radius - same as Rise and 0.5*Span
        a2 = PipeRise
        B2 = PipeSpan * 0.5


        'Cartesian equations for the Elipse: x = a * Cos(t) ,  y = b * Sin(t) ,where 0 =< t =< 2*PI 

        CursorX = -1

        ' Steps the parameter from 0 to π in Nx increments, tracing from +B2 (point 0) to -B2
        ' (point Nx). CursorX is a shared counter, and the CursorX <= Nx guard stops accumulated
        ' floating-point steps from writing past the 21-element arrays.
        For I = 0 To Math.PI Step Math.PI / Nx
            CursorX += 1
            If CursorX <= Nx Then
                CX(CursorX) = B2 * Math.Cos(I)                'array of X coordinates of arch
                Yx(CursorX) = a2 * Math.Sin(I) + a2           'array of Y coordinates of arch
            End If
        Next

        Dim PathArch As Windows.Shapes.Path
        PathArch = New Windows.Shapes.Path

        ' In 3D profile mode the section is a filled gray solid. Otherwise it is a white-filled
        ' outline, slate gray for the metal arch brush or the current LineColor.
        If Prof3DOn = True Then
            PathArch.Fill = Windows.Media.Brushes.LightGray
            PathArch.Stroke = Windows.Media.Brushes.Gray
            PathArch.StrokeThickness = 2
        Else
            If LineBrushArchProf Is MetalBrushArch Then
                PathArch.Stroke = Windows.Media.Brushes.SlateGray
            Else
                PathArch.Stroke = LineColor
            End If
            PathArch.Fill = Windows.Media.Brushes.White
            PathArch.StrokeThickness = 2
        End If

        ' At the upstream end, a positive DAngle (or a negative one when the profile is reversed)
        ' gives a thin, dashed, unfilled outline. The downstream end uses the opposite signs.
        If UpStr = True Then
            If (DAngle > 0 And ProfReversed = False) Or (DAngle < 0 And ProfReversed = True) Then
                PathArch.Fill = Nothing
                PathArch.StrokeDashArray = LineDashArray
                PathArch.StrokeThickness = 1
            End If
        Else
            If (DAngle < 0 And ProfReversed = False) Or (DAngle > 0 And ProfReversed = True) Then
                PathArch.Fill = Nothing

                PathArch.StrokeDashArray = LineDashArray
                PathArch.StrokeThickness = 1
            End If
        End If

        ' Starts at point 0, one pixel above the computed canvas Y, and then visits every arch
        ' point. The closing point repeats point 0 shifted one more pixel right, which draws the
        ' base. InvariantCulture keeps a period as the decimal separator that the geometry syntax
        ' requires.
        sData = " M " & Convert.ToString(XCanvas2(CX(0) + CLX) + Adjust, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas2(Yx(0) + LwrInv - PipeRise) - 1, CultureInfo.InvariantCulture)

        For CursorX = 1 To Nx
            sData = sData & " L " & Convert.ToString(XCanvas2(CX(CursorX) + CLX) + Adjust, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas2(Yx(CursorX) + LwrInv - PipeRise) - 1, CultureInfo.InvariantCulture)
        Next

        sData = sData & " L " & Convert.ToString(XCanvas2(CX(0) + CLX) + Adjust + 1, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas2(Yx(0) + LwrInv - PipeRise) - 1, CultureInfo.InvariantCulture)
        PathArch.Data = Geometry.Parse(sData)
        Canvas2.Children.Add(PathArch)

    End Sub
    ''' <summary>
    ''' Linear map from station to canvas X. With xMin2 0, xMax2 200 and width 400, X = 50 gives 100
    ''' normally and 300 when ProfReversed flips the axis.
    ''' </summary>
    Private Function XCanvas2(ByVal X As Single) As Single
        If ProfReversed = True Then
            XCanvas2 = (xMax2 - X) * Canvas2.Width / (xMax2 - xMin2)
        Else
            XCanvas2 = (X - xMin2) * Canvas2.Width / (xMax2 - xMin2)
        End If
    End Function
    ''' <summary>
    ''' Flips the vertical axis so higher elevations sit higher on screen. yMin2 maps to
    ''' Canvas2.Height and yMax2 maps to 0.
    ''' </summary>
    Private Function YCanvas2(ByVal Y As Single) As Single
        YCanvas2 = Canvas2.Height - (Y - yMin2) * Canvas2.Height / (yMax2 - yMin2)
    End Function
    ''' <summary>
    ''' Inverse of XCanvas2, turning a canvas X back into a station and honouring ProfReversed in
    ''' the same way.
    ''' </summary>
    Private Function XWorld2(ByVal X As Single) As Single
        If ProfReversed = True Then
            XWorld2 = xMax2 - X * (xMax2 - xMin2) / Canvas2.Width
        Else
            XWorld2 = X * (xMax2 - xMin2) / Canvas2.Width + xMin2
        End If
    End Function
    ''' <summary>
    ''' Inverse of YCanvas2. A canvas Y of Canvas2.Height returns yMin2, and 0 returns yMax2.
    ''' </summary>
    Private Function YWorld2(ByVal Y As Single) As Single
        YWorld2 = yMin2 - (Y - Canvas2.Height) * (yMax2 - yMin2) / Canvas2.Height
    End Function
    ''' <summary>
    ''' Adds an arrowhead at the downstream point to sData as a closed move-line-line subpath
    ''' without resetting the string, so the caller must parse sData afterwards. The two barbs lie 8
    ''' pixels back from the tip at ±25 degrees from the flow direction.
    ''' </summary>
    Sub DrawLineArrow(ByVal DnXcrd As Single, ByVal UpXcrd As Single, ByVal DnYcrd As Single, ByVal UpYcrd As Single)
        Dim Dx, Dy As Single
        Dim ArrowHd As Single                   'arrow head length
        Dim Theta As Single                   'angle between pipe and north
        Dim Theta1, Theta2 As Single          'angle between the pipe & arrow heads 1 and 2
        Dim ArrY1, ArrY2, ArrX1, ArrX2 As Single
        Dx = DnXcrd - UpXcrd                    'pipe x length
        Dy = DnYcrd - UpYcrd                    'pipe y length

        ArrowHd = 8
        ' Atan only covers -π/2 to π/2, so π is added when Dx is negative to recover the full
        ' direction. For example, Dx -10 and Dy 0 give Theta π, which places the barbs about 7.25
        ' pixels to the right of a tip that points left. Vertical segments skip Atan to avoid
        ' dividing by zero.
        If Dx <> 0 Then
            Theta = Math.Atan(Dy / Dx)
            If Dx < 0 Then Theta = Theta + Math.PI
        Else
            If Dy < 0 Then
                Theta = Math.PI * 1.5
            Else
                Theta = Math.PI / 2
            End If
        End If
        ' Brings Theta into the range 0 to 2π. The barbs are still computed from ±25 degrees
        ' around it.
        If Theta < 0 Then Theta = Theta + 2 * Math.PI

        Theta1 = Theta + 25 * Math.PI / 180
        Theta2 = Theta - 25 * Math.PI / 180

        ArrY1 = DnYcrd - ArrowHd * Math.Sin(Theta1)
        ArrY2 = DnYcrd - ArrowHd * Math.Sin(Theta2)
        ArrX1 = DnXcrd - ArrowHd * Math.Cos(Theta1)
        ArrX2 = DnXcrd - ArrowHd * Math.Cos(Theta2)

        sData = sData & " M " & Convert.ToString(ArrX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ArrY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(DnXcrd, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnYcrd, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ArrX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ArrY2, CultureInfo.InvariantCulture) & " Z"
    End Sub
    ''' <summary>
    ''' Builds the "length - size @ slope%" label for line LNo, centred between junction 0 and
    ''' junction 1 (LastJNo is fixed at 1) and rotated to the pipe slope. When the label is too wide
    ''' for the gap, it is placed level above or below the line instead, and a right-angle leader is
    ''' drawn to it.
    ''' </summary>
    Private Sub DrawProfileLineLabel(ByVal LNo As Integer)
        Dim TOPMETRIC As Boolean = True
        Dim PipeRise As Single
        Dim LastJNo As Integer
        LastJNo = 1
        ' A zero rise falls back to MnPS / InchesPerFt for placement only. The text then reads
        ' TBD.
        If PRise(LNo) = 0 Then
            PipeRise = MnPS / InchesPerFt
        Else
            PipeRise = PRise(LNo)
        End If
        Const TOPENGLISH As Boolean = False

        Dim Ldr1Lab As Label
        Dim DesSize As Size
        Dim FSize As Double
        Dim RightAngleLead As Single
        Dim RotateAngle As Double
        Dim DistX, DistY As Double
        Dim LSpan, DSpan As Single

        Dim RisesAndSpan As String = ""                    'the diameter label drawn at top of profile

        ' GoMetric = TOPENGLISH means GoMetric is False. Both unit branches scale rise and span by
        ' InchesPerFt and round to whole units. The English branch marks inches with a double
        ' quote (Chr(34)), and the metric branch appends UnitIn.
        If GoMetric = TOPENGLISH Then                          'draws inches label
            Select Case LType(LNo)
                Case 0    'circ
                    RisesAndSpan = Format(PRise(LNo) * InchesPerFt, "0") & Chr(34)
                Case 1  'rect
                    RisesAndSpan = Format(PRise(LNo) * InchesPerFt, "0") & Chr(34) & " x " & Format(PSpan(LNo) * InchesPerFt, "0") & Chr(34)
                    RisesAndSpan = RisesAndSpan & " Rect"
                Case 2    'ell or elliptical
                    RisesAndSpan = Format(PRise(LNo) * InchesPerFt, "0") & Chr(34) & " x " & Format(PSpan(LNo) * InchesPerFt, "0") & Chr(34)
                    RisesAndSpan = RisesAndSpan & " Ell"
                Case 3    'channel
                    RisesAndSpan = Format(PSpan(LNo), UnitFormatB) & UnitFeet & " open channel"
                Case 4    'arch
                    RisesAndSpan = Format(PRise(LNo) * InchesPerFt, "0") & Chr(34) & " x " & Format(PSpan(LNo) * InchesPerFt, "0") & Chr(34)
                    RisesAndSpan = RisesAndSpan & " Arch"

            End Select

            If PRise(LNo) = 0 Then RisesAndSpan = "TBD" & Chr(34)
        Else
            ' GoMetric is Boolean, so whenever this test is reached it holds.
            If GoMetric = TOPMETRIC Then
                Select Case LType(LNo)      'draws metric label
                    Case 0
                        RisesAndSpan = Format(PRise(LNo) * InchesPerFt, "0") & " " & UnitIn
                    Case 1
                        RisesAndSpan = Format(PRise(LNo) * InchesPerFt, "0") & " x " & Format(PSpan(LNo) * InchesPerFt, "0") & " " & UnitIn
                        RisesAndSpan = RisesAndSpan & " Rect"
                    Case 2
                        RisesAndSpan = Format(PRise(LNo) * InchesPerFt, "0") & " x " & Format(PSpan(LNo) * InchesPerFt, "0") & " " & UnitIn
                        RisesAndSpan = RisesAndSpan & " Ell"
                    Case 3
                        RisesAndSpan = Format(PSpan(LNo), UnitFormatB) & UnitFeet & " open channel"
                    Case 4
                        RisesAndSpan = Format(PRise(LNo) * InchesPerFt, "0") & " x " & Format(PSpan(LNo) * InchesPerFt, "0") & " " & UnitIn
                        RisesAndSpan = RisesAndSpan & " Arch"
                End Select

                If PRise(LNo) = 0 Then RisesAndSpan = "TBD " & UnitIn
            End If
        End If
        ' Multiple barrels add a count suffix, so BaseNodeCount 2 adds " (2b)".
        If BaseNodeCount(LNo) > 1 Then
            RisesAndSpan = RisesAndSpan & " (" & Format(BaseNodeCount(LNo), "0") & "b)"
        End If


        ' SLInv is stored as a fraction, so 0.005 becomes 0.5 before UnitFormat is applied.
        RisesAndSpan = RisesAndSpan & " @ " & Format(SLInv(LNo) * 100, UnitFormat) & "%"

        ' The reach length goes in front, as whole feet with "Lf" or as metres with two decimals.
        If GoMetric = TOPENGLISH Then
            RisesAndSpan = Format(ReachLengths(LNo), "0") & "Lf - " & RisesAndSpan
        Else
            RisesAndSpan = Format(ReachLengths(LNo), "0.00") & "m - " & RisesAndSpan
        End If

        Ldr1Lab = New Label
        Ldr1Lab.Content = RisesAndSpan
        Ldr1Lab.Foreground = Windows.Media.Brushes.Black
        Ldr1Lab.FontFamily = New Windows.Media.FontFamily("Arial")
        Ldr1Lab.FontSize = 12

        ' The base size of 12 is shifted by ProfFontScale and clamped to 4 through 36. Measuring
        ' with unlimited space then gives the label's natural width, which the fitting test below
        ' uses.
        FSize = Ldr1Lab.FontSize
        FSize = FSize + ProfFontScale
        If FSize < 4 Then FSize = 4
        If FSize > 36 Then FSize = 36
        Ldr1Lab.FontSize = FSize
        Ldr1Lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        DesSize = Ldr1Lab.DesiredSize

        RightAngleLead = 0
        ' The label moves off the pipe when its width plus 10% exceeds the canvas gap between the
        ' facing edges of the two junction structures, each trimmed by half of DStrLen. If the
        ' downstream invert is more than ScaleY above BeginY, the label goes ScaleY below that
        ' invert (less 5 pixels). Otherwise it goes 1.5 label heights below BeginY. A
        ' RightAngleLead of 0 means the label fits.
        If DesSize.Width * 1.1 > Math.Abs(XCanvas2(XCord(LastJNo) - DStrLen * 0.5) - XCanvas2(XCord(LastJNo - 1) + DStrLen * 0.5)) Then
            If InvD(LNo) > BeginY + ScaleY Then
                RightAngleLead = YCanvas2(InvD(LNo) - ScaleY) - LastJNo * 5
            Else
                RightAngleLead = YCanvas2(BeginY) + (1.5 * DesSize.Height)
            End If
        Else
            RightAngleLead = 0
        End If

        ' CurrentX starts at the canvas midpoint between the two junctions.
        CurrentX = XCanvas2(XCord(LastJNo - 1) + (XCord(LastJNo) - XCord(LastJNo - 1)) * 0.5)
        If RightAngleLead = 0 Then
            ' With HGL or EGL results shown, the label sits half a height below the mid invert to
            ' keep clear of those lines. Otherwise open channels go one height above the mid
            ' invert, and pipes are centred at mid-rise.
            If (ProfHGLOn = True Or LineEGLOn = True) And ResultsAreCurrent = True Then
                CurrentY = YCanvas2(((InvU(LNo) - InvD(LNo)) * 0.5) + InvD(LNo))
                CurrentY = CurrentY + (0.5 * DesSize.Height)
            Else
                If LType(LNo) = 3 Then
                    CurrentY = YCanvas2(((InvU(LNo) - InvD(LNo)) * 0.5) + InvD(LNo)) - DesSize.Height
                Else
                    CurrentY = YCanvas2(((InvU(LNo) - InvD(LNo)) * 0.5) + (PipeRise * 0.5) + InvD(LNo))
                End If
            End If
            ' Centres the label horizontally on the midpoint.
            CurrentX = CurrentX - (DesSize.Width * 0.5)
        Else
            ' An off-pipe label starts 10% of its width right of the midpoint, which leaves room
            ' for the leader's horizontal tick.
            CurrentY = RightAngleLead
            CurrentX = CurrentX + 0.1 * DesSize.Width
        End If


        ' LSpan trims the downstream junction side and DSpan trims the upstream side. Each is
        ' zeroed for Inltype values of 7 or more.
        LSpan = DStrLen
        DSpan = DStrLen
        If Inltype(DnsLn(LNo)) >= 7 Then LSpan = 0
        If Inltype(LNo) >= 7 Then DSpan = 0            'If the current junct  is a manhole

        DistX = XCanvas2(XCord(LastJNo) - DSpan * 0.5) - XCanvas2(XCord(LastJNo - 1) + LSpan * 0.5)
        DistY = YCanvas2(InvU(LNo)) - YCanvas2(InvD(LNo))
        ' The angle comes from canvas rise over run, and the Tan term shifts the left-end Y so the
        ' label's middle, not its start, lands on the sloped line. For example, DistY 10, DistX
        ' 100 and width 80 give about 5.7 degrees and a shift of 4 pixels. Angles under 2 degrees,
        ' and all off-pipe labels, are drawn level.
        RotateAngle = Math.Atan(DistY / DistX)
        CurrentY = CurrentY - (0.5 * DesSize.Width * Math.Tan(RotateAngle))
        RotateAngle = RotateAngle * 180 / Math.PI
        If Math.Abs(RotateAngle) < 2 Or RightAngleLead <> 0 Then RotateAngle = 0
        Ldr1Lab.RenderTransformOrigin = New Point(0, 0)
        Ldr1Lab.RenderTransform = New RotateTransform(RotateAngle)
        Canvas.SetLeft(Ldr1Lab, CurrentX)
        ' Open channels with current results keep CurrentY as the top edge. Every other label is
        ' centred vertically on CurrentY.
        If LType(LNo) = 3 And ResultsAreCurrent = True Then
            Canvas.SetTop(Ldr1Lab, CurrentY)
        Else
            Canvas.SetTop(Ldr1Lab, CurrentY - (0.5 * DesSize.Height))
        End If

        Canvas2.Children.Add(Ldr1Lab)

        ' The leader runs from the middle of the pipe (or the mid invert for channels) straight to
        ' the label height, then a short horizontal tick reaches the label's left edge. CurrentX
        ' is first returned to the midpoint.
        If RightAngleLead <> 0 Then
            Dim Path0 As Windows.Shapes.Path
            Path0 = New Windows.Shapes.Path
            sData = ""
            Path0.Stroke = Windows.Media.Brushes.Black
            Path0.StrokeThickness = 1
            CurrentX = CurrentX - 0.1 * DesSize.Width
            If LType(LNo) = 3 Then     'for open channel keep label down
                CurrentY = YCanvas2((((InvU(LNo) - InvD(LNo)) * 0.5) + InvD(LNo)))    'this is the left end of open channel label  
                Canvas.SetTop(Ldr1Lab, RightAngleLead - (0.5 * DesSize.Height))
            Else    'for pipes put the label on the pipe
                CurrentY = YCanvas2(((InvU(LNo) - InvD(LNo)) * 0.5) + (PipeRise * 0.5) + InvD(LNo))
                Canvas.SetTop(Ldr1Lab, RightAngleLead - (0.5 * DesSize.Height))
            End If


            EndX = CurrentX
            ' EndX and MainMod.EndY are shared values overwritten here with canvas coordinates.
            MainMod.EndY = RightAngleLead
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
            EndX = EndX + 0.1 * DesSize.Width
            sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            Path0.Data = Geometry.Parse(sData)
            Canvas2.Children.Add(Path0)
        End If

    End Sub
    ''' <summary>
    ''' Places two rotated text blocks at junction JNo, one with the station and line name and one
    ''' with elevations, then draws a leader from the junction up to them. Junction 0 is treated as
    ''' the downstream end of line LNo and junction 1 (LastJNo) as its upstream end.
    ''' </summary>
    Private Sub DrawProfileJunctLabel(ByVal JNo As Integer, ByVal Top As Single, ByVal LNo As Integer)
        Dim DesSize As Size
        Dim Sta As Single
        Dim NowSta As String
        Dim StaWhole As Integer
        Dim StaFraction As Single
        Dim FSize As Double

        Dim LastJNo As Integer
        LastJNo = 1

        FSize = 12
        FSize += ProfFontScale
        If FSize < 4 Then FSize = 4
        If FSize > 36 Then FSize = 36

        ' A LeaderLabY of 0 means no stored position, so the label goes ScaleY above Top. A stored
        ' position is clamped between Top + 0.7*ScaleY and EndY - 0.2*ScaleY.
        If LeaderLabY(JNo) = 0 Then
            CurrentY = YCanvas2(Top + ScaleY)
        Else
            If LeaderLabY(JNo) < Top + 0.7 * ScaleY Then
                CurrentY = YCanvas2(Top + 0.7 * ScaleY)
            ElseIf LeaderLabY(JNo) >= EndY - 0.2 * ScaleY Then
                CurrentY = YCanvas2(EndY - 0.2 * ScaleY)
            Else
                CurrentY = YCanvas2(LeaderLabY(JNo))
            End If
        End If

        ' The station splits at 1000 for metric and 100 otherwise, so an English station of 1234.5
        ' reads "Sta 12+34.5". When the fraction rounds to a full unit, as 199.999 does to 100, it
        ' carries into the whole part, and 199.999 reads as station 2 with a zero fraction.
        Sta = XCord(JNo)

        If GoMetric = True Then
            StaWhole = Fix(Sta / 1000)
            StaFraction = Sta - (StaWhole * 1000)
            If Format(StaFraction, "#00.##") = "1000" Then
                StaWhole += 1
                StaFraction = 0
            End If
            NowSta = "Sta " & Format(StaWhole, "0") & "+" & Format(StaFraction, "#00.##")
        Else
            StaWhole = Fix(Sta / 100)
            StaFraction = Sta - (StaWhole * 100)
            If Format(StaFraction, "#00.##") = "100" Then
                StaWhole += 1
                StaFraction = 0
            End If
            NowSta = "Sta " & Format(StaWhole, "0") & "+" & Format(StaFraction, "#00.##")
        End If


        ' At junction 0 the name is that of the downstream line, using its InLid or else "Line:
        ' n", or "Outfall" when DnsLn is 0. Other junctions use LNo's own name.
        If LastJNo = 1 And DnsLn(LNo) > 0 And JNo = 0 Then
            If InLid(DnsLn(LNo)) = "" Then
                NowSta = NowSta & " - Line: " & Format(DnsLn(LNo), "0")
            Else
                NowSta = NowSta & " - " & InLid(DnsLn(LNo))
            End If
        Else
            If DnsLn(LNo) = 0 And JNo = 0 Then
                NowSta = NowSta & " - Outfall"
            ElseIf DnsLn(LNo) > 0 And JNo = 0 Then
                If InLid(DnsLn(LNo)) = "" Then
                    NowSta = NowSta & " - Line: " & Format(DnsLn(LNo), "0")
                Else
                    NowSta = NowSta & " - " & InLid(DnsLn(LNo))
                End If
            Else
                If InLid(LNo) = "" Then
                    NowSta = NowSta & " - Line: " & Format(LNo, "0")
                Else
                    NowSta = NowSta & " - " & InLid(LNo)
                End If
            End If
        End If


        ' Rotating by -90 about the top-left corner makes the text read upward from CurrentY.
        ' Shifting left by 1.1 heights places it just left of the leader's vertical run.
        Dim Ldr0Lab As TextBlock
        Ldr0Lab = New TextBlock
        Ldr0Lab.Text = NowSta
        Ldr0Lab.Foreground = Windows.Media.Brushes.Black
        Ldr0Lab.FontFamily = New Windows.Media.FontFamily("Arial")
        Ldr0Lab.FontSize = FSize
        Ldr0Lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        DesSize = Ldr0Lab.DesiredSize
        CurrentX = XCanvas2(LeaderLabX(JNo))
        Ldr0Lab.RenderTransformOrigin = New Point(0, 0)
        Ldr0Lab.RenderTransform = New RotateTransform(-90)
        Canvas.SetLeft(Ldr0Lab, CurrentX - 1.1 * DesSize.Height)
        Canvas.SetTop(Ldr0Lab, CurrentY)
        Canvas2.Children.Add(Ldr0Lab)

        ' Inltype 7 and 8 always show ground elevation. Other types show ground only at junction 0
        ' when the line drains to an outfall or to an open channel (LType 3), and show rim
        ' elevation everywhere else.
        Select Case Inltype(LNo)
            Case 7, 8
                NowSta = "Grnd. El. " & Format(Top, UnitFormat)
            Case Else               'Inltype 1-6
                If (DnsLn(LNo) = 0 Or LType(DnsLn(LNo)) = 3) And JNo = 0 Then
                    NowSta = "Grnd. El. " & Format(Top, UnitFormat)
                Else
                    NowSta = "Rim El. " & Format(Top, UnitFormat)
                End If
        End Select

        ' The "Out" invert at the upstream junction is InvU of LNo, shown only when LNo drains to
        ' another line. At junction 0 it is InvU of the downstream line.
        If JNo > 0 Then
            If DnsLn(LNo) > 0 Then
                NowSta = NowSta & vbCr & "Inv. El. " & Format(InvU(LNo), UnitFormat)
                NowSta = NowSta & " Out"
            End If
        Else
            If LastJNo = 1 And DnsLn(LNo) > 0 Then
                NowSta = NowSta & vbCr & "Inv. El. " & Format(InvU(DnsLn(LNo)), UnitFormat)
                NowSta = NowSta & " Out"
            End If
        End If

        ' At an outfall junction 0, LNo's InvD is listed without a suffix. At other junction 0
        ' cases, every line sharing LNo's downstream line lists its InvD, LNo included. At
        ' junction 1, only lines numbered above LNo that drain into LNo are listed. Entries are
        ' separated by vbCr.
        If JNo < LastJNo Then
            If DnsLn(LNo) = 0 And JNo = 0 Then
                NowSta = NowSta & vbCr & "Inv. El. " & Format(InvD(LNo), UnitFormat)
            Else
                For ConnectingScanIndex = 1 To LastLineNo
                    If JNo = 0 Then
                        If DnsLn(ConnectingScanIndex) = DnsLn(LNo) Then
                            NowSta = NowSta & vbCr & "Inv. El. " & Format(InvD(ConnectingScanIndex), UnitFormat)
                            NowSta = NowSta & " In"
                        End If
                    Else
                        If DnsLn(ConnectingScanIndex) = LNo Then
                            NowSta = NowSta & vbCr & "Inv. El. " & Format(InvD(ConnectingScanIndex), UnitFormat)
                            NowSta = NowSta & " In"
                        End If
                    End If
                Next
            End If
        Else
            If LastJNo = 1 And JNo = 1 Then
                For ConnectingScanIndex = LNo + 1 To LastLineNo
                    If DnsLn(ConnectingScanIndex) = LNo Then
                        NowSta = NowSta & vbCr & "Inv. El. " & Format(InvD(ConnectingScanIndex), UnitFormat)
                        NowSta = NowSta & " In"
                    End If
                Next
            End If
        End If

        ' HGL entries follow the same out and in pattern. At junction 0 only LNo's own HgDn is
        ' listed, while an outfall uses HgDn of SelSet(1). At junction 1 the lines draining into
        ' LNo are listed, or the junction value HgJa(LNo) when LNo is the last line.
        If ProfHGLOn = True And ResultsAreCurrent = True Then
            If JNo > 0 Then
                NowSta = NowSta & vbCr & "HGL " & Format(HgUp(LNo), UnitFormat)
                NowSta = NowSta & " Out"
            Else
                If LastJNo = 1 And DnsLn(LNo) > 0 And JNo = 0 Then
                    NowSta = NowSta & vbCr & "HGL " & Format(HgUp(DnsLn(LNo)), UnitFormat)
                    NowSta = NowSta & " Out"
                End If
            End If

            If JNo < LastJNo Then
                If DnsLn(LNo) = 0 And JNo = 0 Then
                    NowSta = NowSta & vbCr & "HGL " & Format(HgDn(SelSet(JNo + 1)), UnitFormat)
                Else
                    For ConnectingScanIndex = 1 To LastLineNo
                        If JNo = 0 Then
                            If LNo = ConnectingScanIndex Then
                                NowSta = NowSta & vbCr & "HGL " & Format(HgDn(ConnectingScanIndex), UnitFormat)
                                NowSta = NowSta & " In"
                            End If
                        Else
                            If DnsLn(ConnectingScanIndex) = LNo And SelSet(JNo + 1) = ConnectingScanIndex Then
                                NowSta = NowSta & vbCr & "HGL " & Format(HgDn(ConnectingScanIndex), UnitFormat)
                                NowSta = NowSta & " In"
                            End If
                        End If
                    Next
                End If
            Else
                If LastJNo = 1 And JNo = 1 And LNo < LastLineNo Then
                    For ConnectingScanIndex = LNo + 1 To LastLineNo
                        If DnsLn(ConnectingScanIndex) = LNo Then
                            NowSta = NowSta & vbCr & "HGL " & Format(HgDn(ConnectingScanIndex), UnitFormat)
                            NowSta = NowSta & " In"
                        End If
                    Next
                Else
                    If JNo = LastJNo Then
                        NowSta = NowSta & vbCr & "HGL " & Format(HgJa(LNo), UnitFormat)
                        NowSta = NowSta & " In"
                    End If
                End If
            End If
        End If

        ' EGL entries repeat the HGL logic using EgU, EgD and EgJa.
        If LineEGLOn = True And ResultsAreCurrent = True Then
            If JNo > 0 Then
                NowSta = NowSta & vbCr & "EGL " & Format(EgU(LNo), UnitFormat)
                NowSta = NowSta & " Out"
            Else    ' D/S line at D/S junction
                If LastJNo = 1 And DnsLn(LNo) > 0 And JNo = 0 Then
                    NowSta = NowSta & vbCr & "EGL " & Format(EgU(DnsLn(LNo)), UnitFormat)
                    NowSta = NowSta & " Out"
                End If
            End If

            If JNo < LastJNo Then
                If DnsLn(LNo) = 0 And JNo = 0 Then
                    NowSta = NowSta & vbCr & "EGL " & Format(EgD(SelSet(JNo + 1)), UnitFormat)
                Else
                    For ConnectingScanIndex = 1 To LastLineNo
                        If JNo = 0 Then
                            If LNo = ConnectingScanIndex Then
                                NowSta = NowSta & vbCr & "EGL " & Format(EgD(ConnectingScanIndex), UnitFormat)
                                NowSta = NowSta & " In"
                            End If
                        Else
                            If DnsLn(ConnectingScanIndex) = LNo And SelSet(JNo + 1) = ConnectingScanIndex Then
                                NowSta = NowSta & vbCr & "EGL " & Format(EgD(ConnectingScanIndex), UnitFormat)
                                NowSta = NowSta & " In"
                            End If
                        End If
                    Next
                End If
            Else
                If LastJNo = 1 And JNo = 1 And LNo < LastLineNo Then
                    For ConnectingScanIndex = LNo + 1 To LastLineNo
                        If DnsLn(ConnectingScanIndex) = LNo Then
                            NowSta = NowSta & vbCr & "EGL " & Format(EgD(ConnectingScanIndex), UnitFormat)
                            NowSta = NowSta & " In"
                        End If
                    Next
                Else
                    If JNo = LastJNo Then
                        NowSta = NowSta & vbCr & "EGL " & Format(EgJa(LNo), UnitFormat)
                        NowSta = NowSta & " In"
                    End If
                End If
            End If
        End If

        ' The name carries the junction number padded to three digits, for example ProfLdrText005
        ' for junction 5. It is placed right at the leader X, so it sits beside the station text.
        Dim Ldr0Text As TextBlock
        Ldr0Text = New TextBlock
        Ldr0Text.Name = "ProfLdrText" & Format(JNo, "000")
        Ldr0Text.ToolTip = "Drag to move"
        Ldr0Text.Cursor = Cursors.Hand
        Ldr0Text.FontSize = FSize
        Ldr0Text.Foreground = Windows.Media.Brushes.Black
        Ldr0Text.Text = NowSta
        Ldr0Text.RenderTransformOrigin = New Point(0, 0)
        Ldr0Text.RenderTransform = New RotateTransform(-90)
        Canvas.SetLeft(Ldr0Text, CurrentX)
        Canvas.SetTop(Ldr0Text, CurrentY)
        Canvas2.Children.Add(Ldr0Text)

        ' The leader starts 0.2*ScaleY above Top at the junction station. It slants to LeaderLabX
        ' at 0.5*ScaleY above Top, then runs vertically to the canvas height of EndY - 0.2*ScaleY.
        Dim LeadrLinePath As Windows.Shapes.Path
        LeadrLinePath = New Windows.Shapes.Path
        sData = ""
        LeadrLinePath.Stroke = Windows.Media.Brushes.Black
        LeadrLinePath.StrokeThickness = 1
        CurrentX = XCanvas2(XCord(JNo))
        CurrentY = YCanvas2(Top + (0.2 * ScaleY))
        EndX = XCanvas2(LeaderLabX(JNo))
        MainMod.EndY = YCanvas2(Top + (0.5 * ScaleY))
        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
        MainMod.EndY = YCanvas2(EndY - (0.2 * ScaleY))
        sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
        LeadrLinePath.Data = Geometry.Parse(sData)
        Canvas2.Children.Add(LeadrLinePath)

    End Sub


End Class
