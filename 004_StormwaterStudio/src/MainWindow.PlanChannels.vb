' Renders open-channel reaches on the plan canvas as WPF shapes. DrawChannels draws the channel
' body as a thick rotated Line whose width follows the channel's top width. DrawChannelWater draws
' the computed water surface as a filled, rotated Path whose edges follow the downstream and
' upstream depths, with a step where a jump is flagged. Both methods write shared class fields
' such as PipeSpan, sData, CurrentX/Y and EndX/Y, and map model coordinates through
' XCanvas/YCanvas and xMin/xMax. When the downstream line is type 3, each also adds a band joining
' this reach's downstream end to the downstream reach, bent by Ang(L).
Imports System.Math
Imports System.Threading.Thread
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Automation.Peers
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Draws the water surface for line L only when DepU(L) &gt; 0, plus a transition band when
    ''' ShollowChan is set. The shape is built unrotated along the x axis, ending at ReachEndXs(L),
    ''' and is then rotated by Bearing(L) about that end.
    ''' </summary>
    Public Sub DrawChannelWater(L As Integer)
        'draws both surfaces of channels

        Dim DnsShift As Double = 0
        Dim UpsShift As Double = 0
        Dim ShollowChan As Boolean = False
        Dim p As Path

        ' Top width in model units is the bottom span plus side slope times rise on each side,
        ' e.g. span 4, InSx 2, rise 3 gives 4 + 2*(2*3) = 16. A zero result falls back to twice
        ' MnPS divided by InchesPerFt before scaling to pixels by Canvas1.Width/(xMax - xMin).
        PipeSpan = PSpan(L) + 2 * (InSx(L) * PRise(L))
        If PipeSpan = 0 Then PipeSpan = MnPS * 2 / InchesPerFt
        PipeSpan = PipeSpan * Canvas1.Width / (xMax - xMin)
        Dim sToolTip As String = "Open Channel Water Surface"

        ' Picks how far to pull the downstream end (DnsShift) and upstream end (UpsShift) inward.
        ' A type 3 downstream line gives half the span and sets ShollowChan; other lines give 0.6
        ' of it; inlet type 7 gives one SiFeetFactor unit; no downstream line uses
        ' PSpan(DnsLn(L)), i.e. PSpan(0). Because And does not short-circuit, Inltype and LType
        ' are read at index 0 even when there is no downstream line.
        If Inltype(DnsLn(L)) <> 7 And DnsLn(L) <> 0 Then
            If LType(DnsLn(L)) = 3 Then 'upstream shallow grading feeds downstream channel
                DnsShift = PipeSpan * 0.5
                ShollowChan = True
            Else
                DnsShift = PipeSpan * 0.6
                ShollowChan = False
            End If
            UpsShift = PipeSpan * 0.25
        ElseIf Inltype(DnsLn(L)) = 7 And DnsLn(L) <> 0 Then
            DnsShift = 1 * SiFeetFactor * Canvas1.Width / (xMax - xMin)
            UpsShift = PipeSpan * 0.25
        Else
            DnsShift = PSpan(DnsLn(L)) * Canvas1.Width / (xMax - xMin)
            UpsShift = PipeSpan * 0.25
        End If

        'check for downsteam grading with shallow UPSTREAM channel (not set 0)
        If DnsLn(L) = 0 Then ShollowChan = False
        ' Only lines numbered above L are scanned. The first type 3 line that drains into L widens
        ' the upstream pull-back to half the span.
        For i As Integer = L + 1 To LastLineNo
            If DnsLn(i) = L And LType(i) = 3 Then
                UpsShift = PipeSpan * 0.5
                Exit For
            End If
        Next

        ' These are Single, so the Double results stored in them are narrowed.
        Dim WD, WU, Db, Yb As Single
        Dim JCW1, JCW2 As Single
        Dim EP As Integer
        Dim aTransform As RotateTransform

        If DepU(L) > 0 Then
            p = New Path
            p.Name = "ChWater" & Format(L, "000")
            p.Cursor = Cursors.Hand
            p.ToolTip = "Open channel computed water surface"
            p.Stroke = HGLBrush
            p.StrokeThickness = 0
            p.Fill = HGLBrush
            p.Opacity = 1
            sData = ""

            ' Water top widths at the downstream and upstream depths use the top-width formula
            ' with depth in place of rise, e.g. PSpan 4, InSx 2, DepD 1.5 gives 4 + 2*1.5*2 = 10,
            ' so each edge lies 5 units from the centerline.
            WD = PSpan(L) + InSx(L) * DepD(L) * 2
            WU = PSpan(L) + InSx(L) * DepU(L) * 2
            CenterlineX = ReachEndXs(L)
            CenterlineY = Ycrd(L)
            PipeLen = ReachLengths(L)

            'start water surface at centerline of downstream metering section
            CurrentX = XCanvas(CenterlineX - PipeLen) + DnsShift - 1
            ' The outline starts at the downstream end on one edge, runs upstream along that edge,
            ' crosses the upstream end, and returns along the opposite edge.
            CurrentY = YCanvas(CenterlineY + (WD * 0.5))
            sData += " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

            ' JCW1 is the depth at the jump start: HgJ2 minus the invert, taken as InvD plus the
            ' slope times JmpLoc. For example, HgJ2 105, InvD 100, SLInv 0.01 and JmpLoc 50 give
            ' 105 - 100 - 0.5 = 4.5.
            If Jump(L) Then
                'do downstream portion of jump
                JCW1 = HgJ2(L) - InvD(L) - SLInv(L) * JmpLoc(L)
                Db = PSpan(L) + InSx(L) * (JCW1) * 2
                EndX = XCanvas(CenterlineX - PipeLen + JmpLoc(L))
                EndY = YCanvas(CenterlineY + (Db * 0.5))
                sData += " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                'do upstream portion of jump
                JCW2 = HgJ1(L) - InvD(L) - SLInv(L) * (JmpLoc(L) + JmpLen(L))
                ' Yb uses HgJ1 at JmpLoc + JmpLen, so the two vertices make the width change
                ' across the jump length.
                Yb = PSpan(L) + InSx(L) * (JCW2) * 2
                EndX = XCanvas(CenterlineX - PipeLen + JmpLoc(L) + JmpLen(L))
                EndY = YCanvas(CenterlineY + (Yb * 0.5))
                sData += " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            End If

            ' Ends UpsShift short of the upstream end; the +1 pairs with the -1 at the downstream
            ' start.
            EndX = XCanvas(CenterlineX) - UpsShift + 1
            EndY = YCanvas(CenterlineY + (WU * 0.5))
            sData += " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

            ' r is half the upstream water width in pixels. An arc with equal radii r, large-arc
            ' and sweep flags set, crosses to the opposite edge as a rounded upstream end.
            Dim r As Single = WU * 0.5 * Canvas1.Width / (xMax - xMin)
            Dim Sw As Single = r
            EndY = YCanvas(CenterlineY - (WU * 0.5))

            'check for downsteam grading with shallow UPSTREAM channel
            EP = -1
            ' Repeats the upstream type 3 scan. When such a line joins, the end is closed with a
            ' straight segment instead of the round cap, matching the half-span UpsShift set
            ' earlier.
            For i As Integer = L + 1 To LastLineNo
                If DnsLn(i) = L And LType(i) = 3 Then
                    EP = i
                    Exit For
                End If
            Next
            If EP = -1 Then
                sData += " A " & Convert.ToString(r, CultureInfo.InvariantCulture) & "," & Convert.ToString(Sw, CultureInfo.InvariantCulture) & ",90,1,1," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            Else
                sData += " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            End If

            ' The jump vertices are revisited in reverse order on the return edge. Yb and Db are
            ' set only by the earlier Jump(L) block, and this block runs under the same test.
            If Jump(L) Then
                'do upstream portion of jump
                EndX = XCanvas(CenterlineX - PipeLen + JmpLoc(L) + JmpLen(L))
                EndY = YCanvas(CenterlineY - (Yb * 0.5))
                sData += " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                'do downstream portion of jump
                EndX = XCanvas(CenterlineX - PipeLen + JmpLoc(L))
                EndY = YCanvas(CenterlineY - (Db * 0.5))
                sData += " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            End If

            ' Returns to the downstream end on the opposite edge and then back to the start point
            ' explicitly; no close command is used.
            EndX = CurrentX
            EndY = YCanvas(CenterlineY - (WD * 0.5))
            sData += " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            sData += " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

            ' Rotates about the reach's upstream end (ReachEndXs, Ycrd). WPF angles are in
            ' degrees, clockwise on screen.
            aTransform = New RotateTransform()
            aTransform.CenterX = XCanvas(CenterlineX)
            aTransform.CenterY = YCanvas(CenterlineY)
            aTransform.Angle = Bearing(L)
            p.RenderTransform = aTransform
            ' Every number is written with InvariantCulture because Geometry.Parse expects '.'
            ' decimals; a comma decimal separator would split coordinate pairs.
            p.Data = Geometry.Parse(sData)
            Canvas1.Children.Add(p)
        End If

        Dim UpL, UpR, DnL, DnR As Point
        ' Builds a four-cornered band at the junction. UpL/UpR lie across the downstream channel,
        ' using half its water width at its own DepU. DnL/DnR lie across this reach, using half
        ' its water width at DepD.
        If ShollowChan Then
            Dim ChannelSpan As Double = PSpan(DnsLn(L)) + 2 * (InSx(DnsLn(L)) * PRise(DnsLn(L)))
            If ChannelSpan = 0 Then ChannelSpan = MnPS * 2 / InchesPerFt
            ChannelSpan = ChannelSpan * Canvas1.Width / (xMax - xMin)
            ChannelSpan *= 0.5
            Dim chanAngle As Double = Bearing(DnsLn(L))
            ' Steps back by ChannelSpan along the direction (cos, sin) of the downstream bearing
            ' in canvas coordinates. With bearing 0 and half-span 10, the point is 10 px left of
            ' ReachStartXs(L).
            CurrentX = XCanvas(ReachStartXs(L)) - ChannelSpan * Cos(chanAngle * PI / 180.0)
            CurrentY = YCanvas(YcrdD(L)) + ChannelSpan * Sin(chanAngle * PI / 180.0) * -1.0
            ChannelSpan = PSpan(DnsLn(L)) + 2 * (InSx(DnsLn(L)) * DepU(DnsLn(L)))
            ChannelSpan = ChannelSpan * Canvas1.Width / (xMax - xMin)
            ChannelSpan *= 0.5
            ' (sin, -cos) is perpendicular to the bearing direction, so UpR and UpL sit on
            ' opposite edges.
            UpR.X = CurrentX + ChannelSpan * Sin(chanAngle * PI / 180.0)
            UpR.Y = CurrentY - ChannelSpan * Cos(chanAngle * PI / 180.0)
            UpL.X = CurrentX - ChannelSpan * Sin(chanAngle * PI / 180.0)
            UpL.Y = CurrentY + ChannelSpan * Cos(chanAngle * PI / 180.0)
            ChannelSpan = PSpan(L) + 2 * (InSx(L) * PRise(L))
            If ChannelSpan = 0 Then ChannelSpan = MnPS * 2 / InchesPerFt
            ChannelSpan = ChannelSpan * Canvas1.Width / (xMax - xMin)
            ChannelSpan *= 0.5
            ' Adding the deflection Ang(L) turns the second cross-section to this reach's own
            ' direction. Its centre steps forward by ChannelSpan along (cos, sin), the mirror of
            ' the first step.
            chanAngle = Bearing(DnsLn(L)) + Ang(L)
            EndX = XCanvas(ReachStartXs(L)) + ChannelSpan * Cos(chanAngle * PI / 180.0)
            EndY = YCanvas(YcrdD(L)) - ChannelSpan * Sin(chanAngle * PI / 180.0) * -1.0
            ChannelSpan = PSpan(L) + 2 * (InSx(L) * DepD(L))
            ChannelSpan = ChannelSpan * Canvas1.Width / (xMax - xMin)
            ChannelSpan *= 0.5
            DnR.X = EndX + ChannelSpan * Sin(chanAngle * PI / 180.0)
            DnR.Y = EndY - ChannelSpan * Cos(chanAngle * PI / 180.0)
            DnL.X = EndX - ChannelSpan * Sin(chanAngle * PI / 180.0)
            DnL.Y = EndY + ChannelSpan * Cos(chanAngle * PI / 180.0)
            Dim tp = New Path
            tp.Name = "ChWater" & Format(L, "000")
            tp.Cursor = Cursors.Hand
            tp.ToolTip = "Open channel computed water surface"
            tp.Stroke = HGLBrush
            tp.Fill = tp.Stroke
            tp.StrokeThickness = 0

            'check for intersecting lines (acute angle)
            Dim IntPt As Point = GetIntersectionPt(UpL, UpR, DnL, DnR, False)
            ' The code treats (-1, -1) from GetIntersectionPt as no crossing. In that case, or
            ' when the deflection is under 5 degrees, the band is a straight quadrilateral
            ' UpL-DnL-DnR-UpR.
            If (IntPt.X = -1 And IntPt.Y = -1) Or Abs(Ang(L)) < 5 Then
                'draw straight lines
                sData = " M " & Convert.ToString(UpL.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(UpL.Y, CultureInfo.InvariantCulture)
                sData += " L " & Convert.ToString(DnL.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnL.Y, CultureInfo.InvariantCulture)
                sData += " L " & Convert.ToString(DnR.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnR.Y, CultureInfo.InvariantCulture)
                sData += " L " & Convert.ToString(UpR.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(UpR.Y, CultureInfo.InvariantCulture)
                sData += " L " & Convert.ToString(UpL.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(UpL.Y, CultureInfo.InvariantCulture)
            Else
                ' Otherwise both sides become arcs centred on the crossing point, with radii equal
                ' to its distance to UpL and to DnR. The large-arc flag is set when |Ang| is at
                ' least 180. The sweep follows the sign of Ang and is flipped for the return arc,
                ' which runs the other way; e.g. Ang -30 gives la 0, sw 0, then sw 1.
                Dim r = GetDistBetweenTwoPts(IntPt, UpL)
                Dim sw As Integer
                Dim la As Integer = 0
                Dim a = Math.Abs(Ang(L))
                If a >= 180.0 Then la = 1 Else la = 0
                If Ang(L) < 0.0 Then sw = 0 Else sw = 1
                sData = " M " & Convert.ToString(UpL.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(UpL.Y, CultureInfo.InvariantCulture)
                ' The rotation field receives |Ang|, but with equal radii it does not change the
                ' arc.
                sData += " A " & Convert.ToString(r, CultureInfo.InvariantCulture) & "," & Convert.ToString(r, CultureInfo.InvariantCulture) & "," & Convert.ToString(Math.Abs(Ang(L)), CultureInfo.InvariantCulture) & "," & Convert.ToString(la, CultureInfo.InvariantCulture) & "," & Convert.ToString(sw, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnL.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnL.Y, CultureInfo.InvariantCulture)
                sData += " L " & Convert.ToString(DnR.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnR.Y, CultureInfo.InvariantCulture)
                r = GetDistBetweenTwoPts(IntPt, DnR)
                If sw = 0 Then sw = 1 Else sw = 0
                sData += " A " & Convert.ToString(r, CultureInfo.InvariantCulture) & "," & Convert.ToString(r, CultureInfo.InvariantCulture) & "," & Convert.ToString(Math.Abs(Ang(L)), CultureInfo.InvariantCulture) & "," & Convert.ToString(la, CultureInfo.InvariantCulture) & "," & Convert.ToString(sw, CultureInfo.InvariantCulture) & "," & Convert.ToString(UpR.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(UpR.Y, CultureInfo.InvariantCulture)
                sData += " L " & Convert.ToString(UpL.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(UpL.Y, CultureInfo.InvariantCulture)
            End If

            ' This band takes the same name, "ChWater" plus L, as the main surface path.
            tp.Data = Geometry.Parse(sData)
            Canvas1.Children.Add(tp)

        End If

    End Sub

    ''' <summary>
    ''' Draws the channel body as a Line of the top width in pixels. The line caps mark connections:
    ''' round toward a downstream line, flat toward a type 3 line, and triangle when there is no
    ''' downstream line. The upstream end is round unless a type 3 line joins there.
    ''' </summary>
    Public Sub DrawChannels(ByVal L As Integer)
        'draws open channel pipe or line

        If ShowSurface And ResultsAreCurrent Then Exit Sub 'just show water surfaces

        Dim DnsShift As Double = 0
        Dim UpsShift As Double = 0
        Dim ShollowChan As Boolean = False

        Dim ChanLine = New Line
        PipeSpan = PSpan(L) + 2 * (InSx(L) * PRise(L))
        If PipeSpan = 0 Then PipeSpan = MnPS * 2 / InchesPerFt
        PipeSpan = PipeSpan * Canvas1.Width / (xMax - xMin)
        ' A rectangular section (InSx 0) with a positive span gets 8 extra pixels, and any
        ' thickness is then raised to at least 10 px.
        If PSpan(L) > 0 And InSx(L) = 0 Then 'add a spacer
            PipeSpan += 8
        End If
        ChanLine.StrokeThickness = PipeSpan
        If ChanLine.StrokeThickness < 10 Then ChanLine.StrokeThickness = 10
        ' The tooltip shows length, unit and slope in percent, e.g. SLInv 0.005 shows 0.5%.
        Dim sToolTip As String = Format(ReachLengths(L), UnitFormatB) & " " & UnitFeet & " "
        sToolTip += "Open Channel"
        sToolTip += " @ " & Format(SLInv(L) * 100, UnitFormat) & "%"
        ChanLine.Opacity = 1
        ChanLine.Stroke = Brushes.YellowGreen
        ChanLine.StrokeStartLineCap = PenLineCap.Flat
        ChanLine.StrokeEndLineCap = PenLineCap.Round

        ' Same shift rules as DrawChannelWater, but based on StrokeThickness, which includes the
        ' spacer and the 10 px floor. For narrow channels the ends therefore differ from the water
        ' path.
        If Inltype(DnsLn(L)) <> 7 And DnsLn(L) <> 0 Then
            ChanLine.StrokeStartLineCap = PenLineCap.Round
            If LType(DnsLn(L)) = 3 Then 'upstream shallow grading feeds downstream channel
                DnsShift = ChanLine.StrokeThickness * 0.5
                ChanLine.StrokeStartLineCap = PenLineCap.Flat
                ShollowChan = True
            Else
                DnsShift = ChanLine.StrokeThickness * 0.6
                ShollowChan = False
            End If
            UpsShift = ChanLine.StrokeThickness * 0.25
        ElseIf Inltype(DnsLn(L)) = 7 And DnsLn(L) <> 0 Then
            DnsShift = 1 * SiFeetFactor * Canvas1.Width / (xMax - xMin)
            UpsShift = ChanLine.StrokeThickness * 0.25
        Else
            DnsShift = PSpan(DnsLn(L)) * Canvas1.Width / (xMax - xMin)
            UpsShift = ChanLine.StrokeThickness * 0.25
        End If
        'brand downstream end point indicator
        If DnsLn(L) = 0 Then
            ' The triangle start cap marks a reach with no downstream line.
            ChanLine.StrokeStartLineCap = PenLineCap.Triangle
            ShollowChan = False
        End If

        'check for downsteam grading with shallow UPSTREAM channel
        For i As Integer = L + 1 To LastLineNo
            ' A joining type 3 line flattens the upstream cap so the transition band meets it
            ' squarely.
            If DnsLn(i) = L And LType(i) = 3 Then
                UpsShift = ChanLine.StrokeThickness * 0.5
                ChanLine.StrokeEndLineCap = PenLineCap.Flat
                Exit For
            End If
        Next
        ChanLine.Opacity = 1
        ' The line being edited in the grid is drawn dark red.
        If GridEditing And L = LineNo Then ChanLine.Stroke = Brushes.DarkRed
        ChanLine.Name = "Line" & Format(L, "000")
        ChanLine.Cursor = Cursors.Hand
        ChanLine.ToolTip = sToolTip
        ' The line runs along x from the downstream end (ReachEndXs minus ReachLengths) to
        ' ReachEndXs at Ycrd, then is rotated by Bearing(L) about the upstream end.
        ChanLine.X1 = XCanvas(ReachEndXs(L) - ReachLengths(L)) + DnsShift - 1  'offset by one pixel so as not to draw over gridlines
        ChanLine.Y1 = YCanvas(Ycrd(L))
        ChanLine.X2 = XCanvas(ReachEndXs(L)) - UpsShift + 1 'offset by one pixel so as not to draw over gridlines
        ChanLine.Y2 = ChanLine.Y1
        Dim avr = New RotateTransform()
        avr.CenterX = XCanvas(ReachEndXs(L))
        avr.CenterY = YCanvas(Ycrd(L))
        avr.Angle = Bearing(L)
        ChanLine.RenderTransform = avr
        Canvas1.Children.Add(ChanLine) 'channel

        Dim UpL, UpR, DnL, DnR As Point
        ' Builds the same junction band as DrawChannelWater, but it uses top widths from PRise
        ' instead of water depths, adds the spacer, and takes the channel's colour. The corner
        ' order for UpL/UpR and DnL/DnR is written the other way round, giving the same points.
        If ShollowChan Then

            Dim ChannelSpan As Double = PSpan(DnsLn(L)) + 2 * (InSx(DnsLn(L)) * PRise(DnsLn(L)))
            If ChannelSpan = 0 Then ChannelSpan = MnPS * 2 / InchesPerFt
            ChannelSpan = ChannelSpan * Canvas1.Width / (xMax - xMin)
            If PSpan(DnsLn(L)) > 0 And InSx(DnsLn(L)) = 0 Then 'add a spacer
                ChannelSpan += 8
            End If
            ChannelSpan *= 0.5
            ' Half-widths are floored at 5 px so the band is never thinner than a 10 px channel
            ' line.
            If ChannelSpan < 5 Then ChannelSpan = 5
            Dim chanAngle As Double = Bearing(DnsLn(L))
            CurrentX = XCanvas(ReachStartXs(L)) - ChannelSpan * Cos(chanAngle * PI / 180.0)
            CurrentY = YCanvas(YcrdD(L)) + ChannelSpan * Sin(chanAngle * PI / 180.0) * -1.0
            UpL.X = CurrentX - ChannelSpan * Sin(chanAngle * PI / 180.0)
            UpL.Y = CurrentY + ChannelSpan * Cos(chanAngle * PI / 180.0)
            UpR.X = CurrentX + ChannelSpan * Sin(chanAngle * PI / 180.0)
            UpR.Y = CurrentY - ChannelSpan * Cos(chanAngle * PI / 180.0)

            ChannelSpan = PSpan(L) + 2 * (InSx(L) * PRise(L))
            If ChannelSpan = 0 Then ChannelSpan = MnPS * 2 / InchesPerFt
            ChannelSpan = ChannelSpan * Canvas1.Width / (xMax - xMin)
            If PSpan(L) > 0 And InSx(L) = 0 Then 'add a spacer
                ChannelSpan += 8
            End If
            ChannelSpan *= 0.5
            If ChannelSpan < 5 Then ChannelSpan = 5
            chanAngle = Bearing(DnsLn(L)) + Ang(L)
            EndX = XCanvas(ReachStartXs(L)) + ChannelSpan * Cos(chanAngle * PI / 180.0)
            EndY = YCanvas(YcrdD(L)) - ChannelSpan * Sin(chanAngle * PI / 180.0) * -1.0
            DnL.X = EndX - ChannelSpan * Sin(chanAngle * PI / 180.0)
            DnL.Y = EndY + ChannelSpan * Cos(chanAngle * PI / 180.0)
            DnR.X = EndX + ChannelSpan * Sin(chanAngle * PI / 180.0)
            DnR.Y = EndY - ChannelSpan * Cos(chanAngle * PI / 180.0)

            Dim tp = New Path
            ' Named "ChTran" so it is distinct from the channel Line, which is named "Line" plus
            ' L.
            tp.Name = "ChTran" & Format(L, "000")
            tp.Cursor = Cursors.Hand
            tp.ToolTip = sToolTip
            tp.Stroke = ChanLine.Stroke
            tp.Fill = tp.Stroke
            tp.StrokeThickness = 0

            'check for intersecting lines (acute angle)
            Dim IntPt As Point = GetIntersectionPt(UpL, UpR, DnL, DnR, False)
            ' Same straight-or-arc choice as in DrawChannelWater: arcs centred on the crossing of
            ' the two cross-sections, with the sweep flipped for the return side.
            If (IntPt.X = -1 And IntPt.Y = -1) Or Abs(Ang(L)) < 5 Then
                'draw straight lines
                sData = " M " & Convert.ToString(UpL.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(UpL.Y, CultureInfo.InvariantCulture)
                sData += " L " & Convert.ToString(DnL.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnL.Y, CultureInfo.InvariantCulture)
                sData += " L " & Convert.ToString(DnR.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnR.Y, CultureInfo.InvariantCulture)
                sData += " L " & Convert.ToString(UpR.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(UpR.Y, CultureInfo.InvariantCulture)
                sData += " L " & Convert.ToString(UpL.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(UpL.Y, CultureInfo.InvariantCulture)
            Else
                Dim r = GetDistBetweenTwoPts(IntPt, UpL)
                Dim sw As Integer
                Dim la As Integer = 0
                Dim a = Math.Abs(Ang(L))
                If a >= 180.0 Then la = 1 Else la = 0
                If Ang(L) < 0.0 Then sw = 0 Else sw = 1
                sData = " M " & Convert.ToString(UpL.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(UpL.Y, CultureInfo.InvariantCulture)
                sData += " A " & Convert.ToString(r, CultureInfo.InvariantCulture) & "," & Convert.ToString(r, CultureInfo.InvariantCulture) & "," & Convert.ToString(Math.Abs(Ang(L)), CultureInfo.InvariantCulture) & "," & Convert.ToString(la, CultureInfo.InvariantCulture) & "," & Convert.ToString(sw, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnL.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnL.Y, CultureInfo.InvariantCulture)
                sData += " L " & Convert.ToString(DnR.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnR.Y, CultureInfo.InvariantCulture)
                r = GetDistBetweenTwoPts(IntPt, DnR)
                If sw = 0 Then sw = 1 Else sw = 0
                sData += " A " & Convert.ToString(r, CultureInfo.InvariantCulture) & "," & Convert.ToString(r, CultureInfo.InvariantCulture) & "," & Convert.ToString(Math.Abs(Ang(L)), CultureInfo.InvariantCulture) & "," & Convert.ToString(la, CultureInfo.InvariantCulture) & "," & Convert.ToString(sw, CultureInfo.InvariantCulture) & "," & Convert.ToString(UpR.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(UpR.Y, CultureInfo.InvariantCulture)
                sData += " L " & Convert.ToString(UpL.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(UpL.Y, CultureInfo.InvariantCulture)
            End If

            ' The band is added after the channel Line, so it draws on top of the line's flat or
            ' round cap.
            tp.Data = Geometry.Parse(sData)
            Canvas1.Children.Add(tp)

        End If
    End Sub

End Class
