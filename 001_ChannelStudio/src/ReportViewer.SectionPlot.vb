' Draws one channel cross-section, chosen by index, onto CanvasCh, and redraws the whole plot on
' every call. The method first scans the section's station-elevation points, any scour depths,
' structure, water-surface and ground-surface elevations to find the data extents. It snaps these
' to tick spacings Scx and Scy and stores the plot limits in class-level fields (BeginX, XTicks,
' xMinS, xMaxS, yMinS, yMaxS). All limits are settled before the first XCanvasCh or YCanvasCh
' call. It then adds children in paint order: grid and axis labels, the title, water-surface fills
' and structures, ineffective flow, ground surface, the channel line, bank-station markers, the
' legend row, an optional centerline marker and point dots.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Globalization

Partial Public Class ReportViewer
    Inherits Window

    ''' <summary>
    ''' SNo selects the section in every per-section array. EGL adds dashed energy-grade segments
    ''' and their legend entry. SCL adds the numbered centerline marker. SCOUR lowers the plot floor
    ''' by scour depth and enables scour drawing and its legend. A section index of zero, or extents
    ''' that come out non-positive, leave the canvas empty.
    ''' </summary>
    Private Sub PlotChSec(ByVal SNo As Integer, ByVal EGL As Boolean, ByVal SCL As Boolean, ByVal SCOUR As Boolean)

        Dim YL As Single
        Dim GRNDSURF As Boolean

        ' Clearing first means repeated calls never stack drawings. Every element below is a fresh
        ' child, and later children paint over earlier ones.
        CanvasCh.Children.Clear()
        Dim MinSurveyElev As Single = 0
        Dim MaxPierScour As Single = 0
        Dim XOff As Single = 0.75
        Dim Lbl As Label
        Dim TextSize As Size
        Dim tsize As Double = 12
        ' Begin and finish are both the requested section, so the extent loop below runs exactly
        ' once.
        Dim SecBegin As Integer = SNo
        Dim SecFinish As Integer = SNo
        Dim ScourAtSec As Single = 0
        Dim ScourAtPier As Single = 0

        Dim BeginY As Integer
        Dim YMx As Single
        Dim TICS As Integer = 5
        Dim MaxSurveyElev As Single = 0

        Dim tHtMn As Single
        Dim dX As Single
        Dim StaElDraw As Integer
        Dim MaxPoints As Integer
        Dim LevPt As Single
        Dim Path1, Path2 As Windows.Shapes.Path
        Dim NoPts As Integer
        Dim PathEG As Windows.Shapes.Path
        Dim LastEmergedPoint, EmergePointR, LX1, LY1, YLev, HgElev As Single
        Dim LPath1 As String
        Dim HGLPath As Windows.Shapes.Path
        Dim LimitSecFlow As Boolean
        Dim NewFlagA As Boolean
        Dim PathH As Windows.Shapes.Path
        Dim PathXY As Windows.Shapes.Ellipse

        ' The extent fields start from sentinels, a huge minimum and a zero maximum, so the first
        ' real value always replaces them. They must be reset here because the fields persist
        ' between calls.
        BeginX = 0
        XTicks = 0
        yMinS = 1000000
        yMaxS = 0
        xMaxS = 0
        xMinS = 10000000

        For Z = SecBegin To SecFinish

            If ChInvEl(Z) < yMinS Then yMinS = ChInvEl(Z)

            ' Scour only counts when results are current and a positive D50 is set. The floor is
            ' lowered by the deepest of the five abutment and bed depths plus the deepest pier
            ' depth. Example: abutment 4.1, bed 3.2 and pier 2.5 give 6.6, so an invert of 90
            ' drops the minimum to 83.4.
            If SCOUR And ScourD50(Z) > 0! And ResultsAreCurrent Then

                If ScourDepthAbutL(Z) > ScourAtSec Then ScourAtSec = ScourDepthAbutL(Z)
                If ScourDepthBedLOB(Z) > ScourAtSec Then ScourAtSec = ScourDepthBedLOB(Z)
                If ScourDepthBedCh(Z) > ScourAtSec Then ScourAtSec = ScourDepthBedCh(Z)
                If ScourDepthBedROB(Z) > ScourAtSec Then ScourAtSec = ScourDepthBedROB(Z)
                If ScourDepthAbutR(Z) > ScourAtSec Then ScourAtSec = ScourDepthAbutR(Z)

                ' Only the single largest pier depth across all piers is kept, and it is added on
                ' top of the largest non-pier depth.
                For X = 1 To MaxPiers
                    If ScourDepthPiers(X, Z) > ScourAtPier Then ScourAtPier = ScourDepthPiers(X, Z)
                Next

                ScourAtSec += ScourAtPier
                yMinS -= ScourAtSec
            End If

            ' Only points with a positive elevation widen the extents. Station min and max come
            ' from those same points, so a zero-elevation slot is treated as empty.
            For X = 1 To MaxSecPts
                If StaEl(X, 1, Z) > 0! Then

                    If StaEl(X, 0, Z) > xMaxS Then xMaxS = StaEl(X, 0, Z)

                    If StaEl(X, 0, Z) < xMinS Then xMinS = StaEl(X, 0, Z)

                    If StaEl(X, 1, Z) > yMaxS Then yMaxS = StaEl(X, 1, Z)

                End If

            Next

        Next
        ' A non-positive minimum, which deep scour or no data can produce, aborts after the clear.
        ' So does a zero section index.
        If xMaxS <= 0! Or yMinS <= 0! Or (SNo = 0) Then Exit Sub

        ' For structure sections the high chord elevation can sit above all ground points, so it
        ' raises the top limit to keep the deck on the plot.
        If HCrdEl(SNo) > yMaxS And (SectionType(SNo) = "Bridge" Or SectionType(SNo) = "Culvert" Or SectionType(SNo) = "Weir") Then yMaxS = HCrdEl(SNo)

        If ResultsAreCurrent And ChHGL(SNo) > yMaxS Then yMaxS = ChHGL(SNo)

        GRNDSURF = False
        ' When a surface is shown, ground profile points are fetched and merged into the extents.
        ' GrndSta and GrndEl are read as zero-based arrays up to their upper bound.
        If SurfaceON Then
            GetGroundProfPts(SNo, True)
            For X = 0 To UBound(GrndSta)
                If GrndEl(X) > 0! Then
                    If GrndSta(X) > xMaxS Then xMaxS = GrndSta(X)
                    If GrndEl(X) > yMaxS Then yMaxS = GrndEl(X)
                    If GrndEl(X) < yMinS Then yMinS = GrndEl(X)
                    ' The ground line is only drawn later if at least one ground elevation differs
                    ' from the matching section point by more than half of SIFt. The index is
                    ' offset by one because section points start at 1.
                    If Math.Abs(StaEl(X + 1, 1, SecNo) - GrndEl(X)) > (0.5 * SIFt) Then GRNDSURF = True
                End If
            Next
        End If

        If ResultsAreCurrent And HgJ(SNo) > yMaxS Then yMaxS = HgJ(SNo)

        ' This rounds the top up to an integer. For 102.4, Fix(103.4)=103 and 103-102.4=0.6, not
        ' above 1, so the top becomes 103. An exact 102 also becomes 103. For a negative -2.3 the
        ' difference is 1.3, so the top becomes Fix(-2.3)=-2.
        If Fix(yMaxS + 1) - yMaxS > 1 Then
            yMaxS = Fix(yMaxS)
        Else
            yMaxS = Fix(yMaxS + 1)
        End If

        ' The unrounded minimum is kept in MaxSurveyElev for the final baseline nudge. yMinS is
        ' then truncated toward zero.
        MaxSurveyElev = yMinS
        yMinS = Fix(yMinS)

        'Get scale factors
        Scx = GetScx(xMaxS, xMinS)

        ' The right edge becomes two tick widths past the truncated maximum. Example: a maximum of
        ' 430 with Scx 50 gives Fix(8.6)=8, plus 2 is 10, so the edge is 500.
        xMaxS = (Fix(xMaxS / Scx) + 2) * Scx

        ' Continuing the example with a minimum of 0: Int(500/50)+1 = 11 ticks. Since 11*50=550
        ' reaches 500, the edge is pushed one more tick.
        XTicks = Int((xMaxS - xMinS) / Scx) + 1

        If (XTicks * Scx) >= xMaxS Then xMaxS += Scx

        ' Six vertical intervals are the starting target. In feet the baseline sits one unit below
        ' the truncated minimum; in metric it sits at the minimum.
        TICS = 6
        If GoMetric Then
            BeginY = CInt(Fix(yMinS))
        Else
            BeginY = CInt(Fix(yMinS) - 1)
        End If

        ' A quarter of the range is added as headroom for labels. Example: baseline 94, top 111
        ' gives 111+17*0.25=115.25, and Fix((115.25-94)/6)=3 becomes the raw step.
        YMx = CSng(yMaxS + (yMaxS - yMinS) * 0.25)
        Scy = Fix((YMx - BeginY) / TICS)
        tHtMn = Scy

        ' The raw step is snapped down to the largest multiple of 25, 20, 10, 5, 2 or 1 that is
        ' not zero. For a raw step of 3, the multiples of 25, 20, 10 and 5 all give 0, and 2 gives
        ' Fix(1.5)*2=2.
        tHtMn = Fix(Scy / 25) * 25
        If tHtMn = 0! Then
            tHtMn = Fix(Scy / 20) * 20
            If tHtMn = 0! Then
                tHtMn = Fix(Scy / 10) * 10
                If tHtMn = 0! Then
                    tHtMn = Fix(Scy / 5) * 5
                    If tHtMn = 0! Then
                        tHtMn = Fix(Scy / 2) * 2
                        If tHtMn = 0! Then
                            tHtMn = Fix(Scy)
                            If tHtMn = 0! Then
                                ' Below one unit the step is recomputed without truncation. It
                                ' becomes 0.5 if at least half a unit fits, otherwise 0.25.
                                Scy = (YMx - CSng(BeginY)) / TICS
                                tHtMn = CSng(Fix(Scy / 0.5) * 0.5)
                                If tHtMn = 0! Then
                                    tHtMn = 0.25
                                Else
                                    tHtMn = 0.5
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' CInt rounds half to even, so 21.25/2=10.6 gives 11. Exactly one of the two branches
        ' always runs, so the count then moves one tick up when the ticks fall short of the top,
        ' or one tick down otherwise.
        TICS = CInt((YMx - BeginY) / tHtMn)
        If (BeginY + (tHtMn * TICS)) < YMx Then

            TICS += 1

        ElseIf (BeginY + (tHtMn * TICS)) >= YMx Then

            TICS -= 1

        End If
        Scy = tHtMn
        ' If two steps above the baseline are still at or below the rounded minimum, the baseline
        ' moves up a step and one tick is dropped. If the baseline is not below the minimum, as in
        ' metric where both equal Fix(min), it moves down and a tick is added.
        If (BeginY + (2 * Scy)) <= yMinS Then

            BeginY = BeginY + Scy
            TICS = TICS - 1

        ElseIf BeginY >= yMinS Then

            If Scy < 1! Then
                ' For steps under one unit, this expression amounts to lowering the baseline by
                ' one whole unit rather than by the fractional step, because BeginY is an Integer.
                BeginY = CInt(BeginY - ((1 / Scy) * Scy))
            Else
                BeginY = BeginY - Scy
            End If

            TICS += 1

        End If

        ' The baseline is nudged one unit toward the unrounded minimum. It rises if it sits more
        ' than a step plus one unit below, and drops if it is not below. Example: minimum 95.3,
        ' step 2 and baseline 94 leave the baseline unchanged.
        If (BeginY + 1) < (MaxSurveyElev - Scy) Then

            BeginY += 1

        ElseIf BeginY >= MaxSurveyElev Then

            BeginY -= 1

        End If

        ' The top is recomputed so that it lands exactly on a tick.
        YMx = BeginY + (Scy * TICS)

        'Final limits for units in feet
        BeginX = xMinS

        ' The visible window adds margins around the ticked area. The top gets 30% extra, the
        ' bottom gets 0.3 times the span (the 0.15 factor is applied to twice the span), and the
        ' sides get 17.5%. Example: baseline 94, step 2 and 11 ticks give a span of 22, so the
        ' window runs from 87.4 to 122.6.
        yMaxS = BeginY + 1.3 * (Scy * TICS)
        yMinS = BeginY - 0.15 * (BeginY + 2 * (Scy * TICS) - BeginY)
        xMaxS = xMinS + 1.175 * (Scx * XTicks)
        xMinS = xMinS - 0.175 * (Scx * XTicks)
        'Start to draw

        Dim path As New Windows.Shapes.Path
        sData = ""
        path.Stroke = Windows.Media.Brushes.LightGray
        path.StrokeThickness = 1.0#
        path.IsHitTestVisible = False
        ' The number of minor lines per elevation tick depends on the step. A step of 2 gives 4,
        ' one every 0.5 units. A step of 10 gives 20, halved to 10, then capped to 5. A step of
        ' 0.25 gives CInt(0.5)=0, so the inner loop draws no minor lines.
        dX = CInt(Scy * 2)
        If dX > 10 Then dX /= 2
        If dX >= 10 Then dX = 5

        ' Minor lines span exactly the ticked station range, from the first to the last vertical
        ' grid line.
        X1 = XCanvasCh(BeginX)
        X2 = XCanvasCh(BeginX + (XTicks * Scx))

        ' LevPt steps through X+1/dX up to X+1 within each major interval, so the last minor line
        ' of each interval coincides with the next major tick.
        For X = 0 To TICS - 1
            LevPt = X
            For Y = 1 To dX
                LevPt += (1 / dX)
                Y1 = YCanvasCh(BeginY + (LevPt * Scy))
                Y2 = Y1
                ' Geometry.Parse reads a path mini-language that needs '.' as the decimal mark.
                ' Formatting with the invariant culture keeps the strings parsable where the
                ' user's culture writes decimal commas.
                sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next Y
        Next X

        path.Data = Windows.Media.Geometry.Parse(sData)

        CanvasCh.Children.Add(path)
        path = New Windows.Shapes.Path
        StaElDraw = 0
        sData = ""
        path.Stroke = Windows.Media.Brushes.DarkSlateGray
        path.StrokeThickness = 1.0#
        path.IsHitTestVisible = False
        ' There is one vertical line per station tick, including both ends. Each starts 1% of the
        ' canvas height below the baseline, since canvas y grows downward, so the line pokes past
        ' the axis.
        For X = 0 To XTicks
            X1 = XCanvasCh(BeginX + (X * Scx))
            Y1 = YCanvasCh(BeginY) + (0.01 * CanvasCh.Height)
            X2 = X1
            Y2 = YCanvasCh(YMx)
            sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Lbl = New Label
            Lbl.IsHitTestVisible = False
            ' Section data are drawn shifted right by one Scx, so each tick label subtracts Scx to
            ' read the true station. Example: with BeginX 0 and Scx 50, the grid line at 100 is
            ' labelled 50.
            Dim Sta As Single = (BeginX + (X * Scx)) - StaElDraw - Scx
            ' Whole-number labels are used for steps of at least one unit; finer steps get one
            ' decimal.
            If Scx >= 1 Then
                Lbl.Content = Format(Sta, "0")
            Else
                Lbl.Content = Format(Sta, "0.0")
            End If
            Lbl.Foreground = Windows.Media.Brushes.Black
            Lbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Lbl.FontSize = tsize
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSize = Lbl.DesiredSize
            Canvas.SetLeft(Lbl, X1 - 0.5 * TextSize.Width)
            Canvas.SetTop(Lbl, Y1)
            CanvasCh.Children.Add(Lbl)
        Next X
        path.Data = Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(path)
        'Labels for X
        Lbl = New Label
        Lbl.IsHitTestVisible = False
        ' ChType 1 labels the axis as station; any other type uses a plain X label.
        If ChType(SNo) = 1 Then
            Lbl.Content = "Sta (" & UnitFeet & ")"
        Else
            Lbl.Content = "X (" & UnitFeet & ")"
        End If

        Lbl.Foreground = Windows.Media.Brushes.Black
        Lbl.FontFamily = New Windows.Media.FontFamily("Arial")
        Lbl.FontSize = tsize
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = Lbl.DesiredSize
        X1 = XCanvasCh(BeginX + ((XTicks * Scx) * 1))
        Y1 = YCanvasCh(BeginY)
        Canvas.SetLeft(Lbl, X1 - 0.5 * TextSize.Width)
        Canvas.SetTop(Lbl, Y1 + 1.1 * TextSize.Height)
        CanvasCh.Children.Add(Lbl)
        'Dir of flow label

        Lbl = New Label
        Lbl.IsHitTestVisible = False
        ' This view caption sits under the left end of the axis, one label height below the
        ' baseline.
        Lbl.Content = "Looking upstream"
        Lbl.Foreground = Windows.Media.Brushes.Black
        Lbl.FontFamily = New Windows.Media.FontFamily("Arial Italic")
        Lbl.FontSize = 10
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = Lbl.DesiredSize
        X1 = XCanvasCh(BeginX)
        Y1 = YCanvasCh(BeginY)
        Canvas.SetLeft(Lbl, X1)
        Canvas.SetTop(Lbl, Y1 + 1.1 * TextSize.Height)
        CanvasCh.Children.Add(Lbl)

        path = New Windows.Shapes.Path
        sData = ""
        path.Stroke = Windows.Media.Brushes.DarkSlateGray
        path.StrokeThickness = 1.0#
        path.IsHitTestVisible = False
        ' There is one horizontal line per tick, extended 1% of the canvas width past both sides.
        ' Each gets an elevation label on the left and a depth label on the right.
        For Y As Integer = 0 To TICS
            X1 = XCanvasCh(BeginX) - (0.01 * CanvasCh.Width)
            X2 = XCanvasCh(BeginX + XTicks * Scx) + (0.01 * CanvasCh.Width)
            Y1 = YCanvasCh(BeginY + (Y * Scy))
            Y2 = Y1
            sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Lbl = New Label
            ' Elevations are truncated, not rounded, to two decimals before formatting.
            Lbl.Content = Format(Fix((BeginY + (Y * Scy)) * 100) / 100, UnitFormat)
            Lbl.Foreground = Windows.Media.Brushes.Black
            Lbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Lbl.FontSize = tsize
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSize = Lbl.DesiredSize
            Canvas.SetLeft(Lbl, X1 - (1.2 * TextSize.Width))
            Canvas.SetTop(Lbl, Y1 - 0.5 * TextSize.Height)
            CanvasCh.Children.Add(Lbl)

            'Label to instert invert elevation
            Lbl = New Label
            Lbl.IsHitTestVisible = False
            ' The right label is the depth above this section's invert. Example: a tick at 100
            ' with an invert of 94.5 shows 5.5. Ticks below the invert show negative depths.
            Lbl.Content = Format(Fix((BeginY + (Y * Scy)) * 100) / 100 - ChInvEl(SNo), UnitFormat)
            Lbl.Foreground = Windows.Media.Brushes.Black
            Lbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Lbl.FontSize = tsize
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSize = Lbl.DesiredSize
            Canvas.SetLeft(Lbl, X2 + (0.01 * CanvasCh.Width))
            Canvas.SetTop(Lbl, Y1 - 0.5 * TextSize.Height)
            CanvasCh.Children.Add(Lbl)

        Next Y
        path.Data = Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(path)
        'Labels for y
        Lbl = New Label
        Lbl.IsHitTestVisible = False
        ' The elevation caption goes above the left end of the top tick, and the depth caption
        ' goes above the right end.
        Lbl.Content = "Elev (" & UnitFeet & ")"
        Lbl.Foreground = Windows.Media.Brushes.Black
        Lbl.FontFamily = New Windows.Media.FontFamily("Arial")
        Lbl.FontSize = tsize
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = Lbl.DesiredSize
        X1 = XCanvasCh(BeginX) - (0.01 * CanvasCh.Width)
        Y1 = YCanvasCh(YMx)
        Canvas.SetLeft(Lbl, X1 - 1.1 * TextSize.Width)
        Canvas.SetTop(Lbl, Y1 - 1.5 * TextSize.Height)
        CanvasCh.Children.Add(Lbl)
        Lbl = New Label
        Lbl.IsHitTestVisible = False
        Lbl.Content = "Depth (" & UnitFeet & ")"
        Lbl.Foreground = Windows.Media.Brushes.Black
        Lbl.FontFamily = New Windows.Media.FontFamily("Arial")
        Lbl.FontSize = tsize
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = Lbl.DesiredSize
        X1 = XCanvasCh(BeginX + (XTicks * Scx))
        Y1 = YCanvasCh(YMx)
        Canvas.SetLeft(Lbl, X1 - (0.0 * TextSize.Width))
        Canvas.SetTop(Lbl, Y1 - 1.5 * TextSize.Height)
        CanvasCh.Children.Add(Lbl)
        'Label for section Id
        Lbl = New Label
        Lbl.IsHitTestVisible = False
        ' The content starts empty when there is no id, so the title then begins directly with the
        ' river station.
        If SecId(SNo) <> "" Then Lbl.Content = SecId(SNo) & " - "

        Dim RSta As Single = RiverSta(SNo)
        Dim RStaM As Integer
        Dim RStaC As Single
        ' The river station is split into hundreds and remainder. Example: 1234.6 gives 12 and
        ' 34.6, shown as 12+35. A remainder of 99.5 or more rolls over, so 1299.7 shows 13+00
        ' instead of 12+100.
        RStaM = CInt(Fix(RSta / 100))
        RStaC = RSta - (RStaM * 100)
        If RStaC >= 99.5! Then
            RStaM = RStaM + 1
            RStaC = 0!
        End If
        Lbl.Content = Lbl.Content & "River Sta " & Format(RStaM, "0") & "+" & Format(RStaC, "00")

        ' Total flow is appended only when results are current, so stale values are never shown.
        If ResultsAreCurrent Then Lbl.Content = Lbl.Content & " - " & Format(QTot(SNo), UnitFormat) & " " & UnitQ

        Lbl.Foreground = Windows.Media.Brushes.Gray
        Lbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")
        Lbl.FontSize = 18
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = Lbl.DesiredSize
        X1 = XCanvasCh(CSng(BeginX + ((XTicks * Scx) * 0.5)))
        Y1 = YCanvasCh(YMx)
        Canvas.SetLeft(Lbl, X1 - 0.5 * TextSize.Width)
        Canvas.SetTop(Lbl, Y1 - 1.5 * TextSize.Height)
        CanvasCh.Children.Add(Lbl)

        ' Without current results, structures are drawn here, under everything that follows. With
        ' results they are drawn inside the water-surface loop so they paint over the water fill.
        Select Case SectionType(SNo)
            Case "Bridge"
                If Not ResultsAreCurrent Then DrawBridgeDeck(SNo, Scx)
            Case "Culvert"
                If Not ResultsAreCurrent Then DrawCulvert(SNo, Scx)
            Case "Weir"
                If Not ResultsAreCurrent Then DrawWeir(SNo, Scx)
        End Select
        ' Bridges and culverts get two fill passes, upstream then downstream; channels and weirs
        ' get one. Any other section type gets zero passes, so the loop body never runs.
        NoPts = 0

        Select Case SectionType(SNo)
            Case "Channel"
                NoPts = 1
            Case "Bridge", "Culvert"
                NoPts = 2
            Case "Weir"
                NoPts = 1
        End Select

        If ResultsAreCurrent Then

            Try
                ' Passes run from the highest number down. The upstream level (pass 2) is
                ' therefore drawn first and the pass-1 fill paints over it.
                For Z As Integer = NoPts To 1 Step -1
                    PathEG = New Windows.Shapes.Path
                    Select Case SectionType(SNo)
                        Case "Bridge"
                            ' For bridges, pass 2 uses the upstream grade and pass 1 the
                            ' downstream grade.
                            If Z = 2 Then YL = HgUp(SNo) Else YL = HgDn(SNo)
                        Case "Culvert"
                            ' For culverts, pass 2 uses the junction level when QOT is positive,
                            ' otherwise the upstream grade. Pass 1 uses zero, which finds no
                            ' crossing for positive-elevation points and so adds no fill.
                            If Z = 2 Then
                                If QOT(SNo) > 0! Then
                                    YL = HgJ(SNo)
                                Else
                                    YL = HgUp(SNo)
                                End If
                            Else
                                YL = 0!
                            End If
                        Case "Channel"
                            YL = ChHGL(SNo)
                        Case "Weir"
                            YL = ChHGL(SNo)
                    End Select

                    ' The fill level is capped at the first point's elevation, so water never
                    ' spills past the left end of the profile.
                    If YL > StaEl(1, 1, SNo) Then YL = StaEl(1, 1, SNo)

                    YLev = YL
                    PathEG = New Windows.Shapes.Path
                    PathEG.Stroke = HGLBrush
                    PathEG.StrokeThickness = 1.0#
                    PathEG.Fill = HGLBrush
                    PathEG.Opacity = 0.6
                    PathEG.IsHitTestVisible = False

                    ' Each pass builds its own path strings and crossing state from scratch.
                    sData = ""
                    LX1 = 0 : LY1 = 0
                    LPath1 = ""

                    ' Points are walked left to right. Each stretch below the level becomes a
                    ' closed polygon: a move at the entering crossing, lines along the submerged
                    ' points, then lines back along the water line.
                    For X = 1 To MaxSecPts
                        If StaEl(X, 0, SNo) > 0! Or StaEl(X, 1, SNo) > 0! Then
                            ' This handles a descent into water, where the previous point is at or
                            ' above the level and this one is below. Example: previous (10,105),
                            ' current (20,95), level 100 gives dX=10*5/10=5, so the crossing is at
                            ' station 15.
                            If YL > StaEl(X, 1, SNo) And X > 1 Then
                                If YL <= StaEl(X - 1, 1, SNo) Then
                                    dX = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                                    dX = dX * (YL - StaEl(X, 1, SNo))
                                    dX = dX / Math.Abs((StaEl(X, 1, SNo)) - StaEl(X - 1, 1, SNo))
                                    LY1 = YL
                                    LX1 = StaEl(X, 0, SNo) - dX
                                    LimitSecFlow = True
                                Else
                                    ' Both this point and the previous one are under water, so the
                                    ' outline simply continues to this point.
                                    LY1 = StaEl(X, 1, SNo)
                                    LX1 = StaEl(X, 0, SNo)
                                    If LY1 = YL Then LimitSecFlow = True
                                End If
                            ElseIf YL <= StaEl(X, 1, SNo) And X > 1 And YL > StaEl(X - 1, 1, SNo) Then
                                ' This handles a rise out of water, where the previous point is
                                ' below and this one is at or above the level. Example: previous
                                ' (30,95), current (40,105), level 100 gives 10*5/10=5, so the
                                ' crossing is at station 35.
                                If YL < StaEl(X, 1, SNo) Then
                                    dX = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                                    dX = dX * (YL - StaEl(X - 1, 1, SNo))
                                    dX = dX / ((StaEl(X, 1, SNo)) - StaEl(X - 1, 1, SNo))
                                    LY1 = YL
                                    LX1 = StaEl(X - 1, 0, SNo) + dX
                                    NewFlagA = True
                                Else
                                    LY1 = StaEl(X, 1, SNo)
                                    LX1 = StaEl(X, 0, SNo)
                                    NewFlagA = True
                                End If
                            ElseIf YL = StaEl(X, 1, SNo) Then
                                ' A point exactly at the level, with the previous point also not
                                ' below it, starts a new submerged stretch at that point.
                                LY1 = StaEl(X, 1, SNo)
                                LX1 = StaEl(X, 0, SNo)
                                LimitSecFlow = True
                            End If

                            ' A zero crossing state means the walk is above water, so nothing is
                            ' emitted.
                            If LX1 > 0! Or LY1 > 0! Then
                                ' A new stretch begins here. The move goes to the entering
                                ' crossing and its station is remembered as the left edge. The
                                ' state is then pointed at the current point so the next line
                                ' reaches it.
                                If LimitSecFlow Then
                                    X1 = LX1 + Scx
                                    Y1 = LY1
                                    sData = sData + " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                                    LastEmergedPoint = LX1
                                    LY1 = StaEl(X, 1, SNo)
                                    LX1 = StaEl(X, 0, SNo)
                                    LimitSecFlow = False
                                End If

                                ' Every emitted x adds Scx to match the shifted channel line.
                                X2 = LX1 + Scx
                                Y2 = LY1
                                sData = sData + " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

                                ' On leaving water, a line runs back along the water line to the
                                ' left edge and then to the starting move point, closing the
                                ' polygon. The right edge is kept for scour drawing.
                                If NewFlagA Then
                                    EmergePointR = LX1
                                    X2 = LastEmergedPoint + Scx
                                    Y2 = LY1 : sData = sData + " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                                    NewFlagA = False
                                    sData = sData + " L " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                                    ' The energy-grade segment spans only the wetted width between
                                    ' the two crossings, drawn at ChEGL.
                                    LPath1 = LPath1 + " M " & Convert.ToString(XCanvasCh(LastEmergedPoint + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChEGL(SNo)), CultureInfo.InvariantCulture)
                                    LPath1 = LPath1 + " L " & Convert.ToString(XCanvasCh(EmergePointR + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChEGL(SNo)), CultureInfo.InvariantCulture)
                                    ' Clearing the state stops points above water from being drawn
                                    ' until the next entering crossing.
                                    LX1 = 0 : LY1 = 0
                                End If
                            End If
                        End If
                    Next
                    ' A pass that found no submerged stretch adds no fill path.
                    If sData <> "" Then
                        PathEG.Data = Windows.Media.Geometry.Parse(sData)
                        CanvasCh.Children.Add(PathEG)
                        ' Energy-grade segments are skipped for bridges and culverts even when EGL
                        ' is requested.
                        If EGL And SectionType(SNo) <> "Bridge" And SectionType(SNo) <> "Culvert" Then
                            HGLPath = New Windows.Shapes.Path
                            HGLPath.Stroke = LineColor
                            HGLPath.StrokeThickness = 1.0#
                            HGLPath.StrokeDashArray = LineDashArray
                            HGLPath.Data = Windows.Media.Geometry.Parse(LPath1)
                            CanvasCh.Children.Add(HGLPath)
                        End If
                    End If

                    'SecHGL Lines
                    Select Case SectionType(SNo)
                        ' The level tested for overtopping mirrors the fill's choice, but is not
                        ' capped at the first point.
                        Case "Channel"
                            HgElev = ChHGL(SNo)
                        Case "Bridge"
                            HgElev = HgUp(SNo)
                        Case "Culvert"
                            If QOT(SNo) > 0! Then
                                HgElev = HgJ(SNo)
                            Else
                                HgElev = HgUp(SNo)
                            End If
                        Case "Weir"
                            HgElev = ChHGL(SNo)
                    End Select
                    ' On the last pass, a level above the first point's elevation draws a 2-pixel
                    ' line across the section's full station range and a warning under the axis
                    ' captions.
                    If HgElev > StaEl(1, 1, SNo) And Z = 1 Then

                        PathEG = New Windows.Shapes.Path
                        PathEG.Stroke = HGLBrush
                        PathEG.StrokeThickness = 2.0#

                        X1 = StaEl(1, 0, SNo) + Scx
                        Y1 = HgElev
                        sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                        X2 = FindMaxSta(SNo) + Scx
                        Y2 = Y1
                        sData = sData + " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                        PathEG.Data = Windows.Media.Geometry.Parse(sData)
                        CanvasCh.Children.Add(PathEG)
                        Lbl = New Label
                        Lbl.IsHitTestVisible = False
                        Lbl.Content = "WARNING: Water Surface Exceeds Geometric Channel Data"
                        Lbl.Foreground = Windows.Media.Brushes.Black
                        Lbl.FontFamily = New Windows.Media.FontFamily("Arial Italic")
                        Lbl.FontSize = 10
                        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        TextSize = Lbl.DesiredSize
                        X1 = XCanvasCh(BeginX)
                        Y1 = YCanvasCh(BeginY)
                        Canvas.SetLeft(Lbl, X1)
                        ' The warning sits 1.8 label heights below the baseline, under the view
                        ' caption placed at 1.1.
                        Canvas.SetTop(Lbl, Y1 + 1.8 * TextSize.Height)
                        CanvasCh.Children.Add(Lbl)
                    End If

                    ' Bridge scour and the deck are drawn only after the downstream fill. Scour
                    ' receives the uncapped level and the last stretch's left and right crossing
                    ' stations.
                    If SectionType(SNo) = "Bridge" And Z = 1 Then
                        If SCOUR And ScourD50(SecNo) > 0! Then DrawBridgeScour(SNo, YLev, Scx, LastEmergedPoint, EmergePointR)
                        DrawBridgeDeck(SNo, Scx)
                    End If
                    ' The culvert is drawn after the upstream pass, so it is not covered by any
                    ' later fill.
                    If SectionType(SNo) = "Culvert" And Z = 2 Then DrawCulvert(SNo, Scx)
                    If SectionType(SNo) = "Weir" And Z = 1 Then DrawWeir(SNo, Scx)
                    ' These are reset so that values from the upstream pass cannot leak into the
                    ' next pass.
                    sData = "" : LastEmergedPoint = 0 : EmergePointR = 0 : LX1 = 0 : LY1 = 0
                Next Z
                ' And binds tighter than Or in VB, so this reads as current results with the
                ' option on and any centroid depth, and then either a channel whose grade reaches
                ' Cd above the invert (within 0.0001) or any bridge.
                If ResultsAreCurrent And PlotOBFlowPath And (CentroidLOBY(SNo) > 0! Or CentroidY(SNo) > 0! Or CentroidROBY(SNo) > 0!) And (SectionType(SNo) = "Channel" And ChHGL(SNo) + 0.0001 >= Cd(SNo) + ChInvEl(SNo) Or SectionType(SNo) = "Bridge") Then
                    PathXY = New Windows.Shapes.Ellipse
                    If CentroidLOBY(SNo) > 0! Then
                        PathXY = New Windows.Shapes.Ellipse
                        PathXY.Stroke = HGLBrush
                        PathXY.StrokeThickness = 1.0#
                        PathXY.Fill = HGLBrush
                        PathXY.Opacity = 0.6
                        PathXY.Height = 6
                        PathXY.Width = PathXY.Height
                        X1 = XCanvasCh(CentroidLOBX(SNo) + Scx)
                        If SectionType(SNo) = "Bridge" Then

                            ' The centroid's vertical value is measured down from the water
                            ' surface: the upstream grade for bridges and the section grade
                            ' otherwise.
                            Y1 = YCanvasCh(HgUp(SNo) - CentroidLOBY(SNo))
                        Else

                            Y1 = YCanvasCh(ChHGL(SNo) - CentroidLOBY(SNo))
                        End If
                        Canvas.SetLeft(PathXY, X1 - 0.5 * PathXY.Width)
                        Canvas.SetTop(PathXY, Y1 - 0.5 * PathXY.Height)
                        CanvasCh.Children.Add(PathXY)
                    End If

                    ' The main-channel dot is gated on its station being positive, while the
                    ' overbank dots are gated on their vertical values.
                    If CentroidX(SNo) > 0! Then
                        PathXY = New Windows.Shapes.Ellipse
                        PathXY.Fill = HGLBrush
                        PathXY.Opacity = 0.7
                        PathXY.Height = 6
                        PathXY.Width = PathXY.Height
                        X1 = XCanvasCh(CentroidX(SNo) + Scx)
                        If SectionType(SNo) = "Bridge" Then

                            Y1 = YCanvasCh(HgUp(SNo) - CentroidY(SNo))
                        Else

                            Y1 = YCanvasCh(ChHGL(SNo) - CentroidY(SNo))
                        End If

                        Canvas.SetLeft(PathXY, X1 - 0.5 * PathXY.Width)
                        Canvas.SetTop(PathXY, Y1 - 0.5 * PathXY.Height)
                        CanvasCh.Children.Add(PathXY)
                    End If

                    If CentroidROBY(SNo) > 0! Then
                        PathXY = New Windows.Shapes.Ellipse
                        PathXY.Stroke = HGLBrush
                        PathXY.StrokeThickness = 1.0#
                        PathXY.Fill = HGLBrush
                        PathXY.Opacity = 0.6
                        PathXY.Height = 6
                        PathXY.Width = PathXY.Height
                        X1 = XCanvasCh(CentroidROBX(SNo) + Scx)
                        If SectionType(SNo) = "Bridge" Then

                            Y1 = YCanvasCh(HgUp(SNo) - CentroidROBY(SNo))
                        Else

                            Y1 = YCanvasCh(ChHGL(SNo) - CentroidROBY(SNo))
                        End If
                        Canvas.SetLeft(PathXY, X1 - 0.5 * PathXY.Width)
                        Canvas.SetTop(PathXY, Y1 - 0.5 * PathXY.Height)
                        CanvasCh.Children.Add(PathXY)
                    End If
                End If
            Catch
                ' Any exception in the water-surface block stops the remaining passes and shows a
                ' message. Elements already added stay on the canvas and the rest of the plot
                ' still draws.
                Msg = "An error occurred during water surface rendering." & vbCr & "Please check channel data for integrity."
                MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK)
            End Try
        End If
        ' IneffFlow is cleared before DrawIneffectFlow runs and is read again by the legend.
        IneffFlow = False
        DrawIneffectFlow(SNo)
        ' The ground profile is drawn only when it differs noticeably from the section points, as
        ' decided during the extent scan.
        If SurfaceON And GRNDSURF Then 'Draw groundsurface
            Dim PathGrnd As New Windows.Shapes.Path
            PathGrnd.Stroke = Windows.Media.Brushes.DarkGoldenrod
            PathGrnd.StrokeThickness = 2.0#
            PathGrnd.IsHitTestVisible = False
            Dim UbGd As Integer = UBound(GrndSta)
            X1 = XCanvasCh(GrndSta(0) + 1 * Scx)
            Y1 = YCanvasCh(GrndEl(0))
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            For X = 1 To UbGd
                X2 = XCanvasCh(GrndSta(X) + 1 * Scx)
                Y2 = YCanvasCh(GrndEl(X))
                ' The filter is on canvas coordinates, not data values. The first ground point is
                ' always used as the start.
                If X2 > 0! Or Y2 > 0! Then
                    sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                End If
            Next
            PathGrnd.Data = Windows.Media.Geometry.Parse(sData)
            CanvasCh.Children.Add(PathGrnd)
        End If
        'Draw chain
        Path1 = New Windows.Shapes.Path
        ' This is the thick channel outline.
        Path1 = New Windows.Shapes.Path
        Path1.Stroke = LineColor
        Path1.StrokeThickness = 3.0#
        X1 = StaEl(1, 0, SNo)
        Y1 = StaEl(1, 1, SNo)
        ' The outline starts at the first point without the Scx shift and then lines to the
        ' shifted first point. This draws a one-tick horizontal lead-in on the left.
        sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
        For X = 1 To MaxSecPts
            X2 = StaEl(X, 0, SNo)
            Y2 = StaEl(X, 1, SNo)
            If X2 > 0! Or Y2 > 0! Then
                sData = sData + " L " & Convert.ToString(XCanvasCh(X2 + 1 * Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                LX1 = X2
                LY1 = Y2
            End If
        Next
        ' The outline ends one tick past the shifted last point, at the last elevation, which
        ' mirrors the left lead-in.
        X2 = LX1 + 2 * Scx
        Y2 = LY1
        sData = sData + " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
        Path1.Data = Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(Path1)
        ' A left bank station above zero gets a dashed vertical marker.
        If BStaL(SNo) > 0! Then
            Path2 = New Windows.Shapes.Path
            sData = ""
            Path2.Stroke = Windows.Media.Brushes.DarkGreen
            Path2.Opacity = 0.5
            Path2.StrokeThickness = 3.0#
            Path2.StrokeDashArray = LineDashArray
            X1 = (BStaL(SNo) + Scx)
            ' The ground elevation comes from a point whose station equals the bank station
            ' exactly. With no match, Y1 keeps whatever value it held.
            For X = 1 To MaxSecPts
                If BStaL(SNo) = StaEl(X, 0, SNo) Then
                    Y1 = StaEl(X, 1, SNo)
                    Exit For
                End If
            Next
            sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
            X2 = X1
            ' Channels and bridges draw the marker up to the water level (never below ground) when
            ' results are current, otherwise to the first point's elevation. Culverts and weirs
            ' draw a zero-length marker.
            Select Case SectionType(SNo)
                Case "Channel"
                    If ResultsAreCurrent Then
                        Y2 = ChHGL(SNo)
                        If Y2 < Y1 Then Y2 = Y1
                    Else
                        Y2 = StaEl(1, 1, SNo)
                    End If
                Case "Bridge"
                    If ResultsAreCurrent Then
                        Y2 = HgDn(SNo)
                        If Y2 < Y1 Then Y2 = Y1
                    Else
                        Y2 = StaEl(1, 1, SNo)
                    End If
                    ' For bridges, a positive low chord caps the marker so it stops at the deck
                    ' underside.
                    If Y2 > LCrdEl(SNo) And LCrdEl(SNo) > 0! Then Y2 = LCrdEl(SNo)
                Case "Culvert"
                    Y2 = Y1
                Case "Weir"
                    Y2 = Y1
            End Select
            sData = sData + " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
            Path2.Data = Windows.Media.Geometry.Parse(sData)
            CanvasCh.Children.Add(Path2)
        End If
        ' The right bank gets a marker only when it lies left of the section's maximum station.
        If BStaR(SNo) < FindMaxSta(SNo) Then
            Path2 = New Windows.Shapes.Path
            sData = ""
            Path2.Stroke = Windows.Media.Brushes.DarkGreen
            Path2.Opacity = 0.5
            Path2.StrokeThickness = 3.0#
            Path2.StrokeDashArray = LineDashArray
            X1 = (BStaR(SNo) + Scx)
            For X = 1 To MaxSecPts
                If BStaR(SNo) = StaEl(X, 0, SNo) Then
                    Y1 = StaEl(X, 1, SNo)
                    Exit For
                End If
            Next
            sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
            X2 = X1
            Select Case SectionType(SNo)
                Case "Channel"
                    If ResultsAreCurrent Then
                        Y2 = ChHGL(SNo)
                        If Y2 < Y1 Then Y2 = Y1
                    Else
                        Y2 = StaEl(1, 1, SNo)
                    End If
                Case "Bridge"
                    If ResultsAreCurrent Then
                        Y2 = HgDn(SNo)
                        If Y2 < Y1 Then Y2 = Y1
                    Else
                        Y2 = StaEl(1, 1, SNo)
                    End If
                    If Y2 > LCrdEl(SNo) And LCrdEl(SecNo) > 0! Then Y2 = LCrdEl(SNo)
                Case "Culvert"
                    Y2 = Y1
                Case "Weir"
                    Y2 = Y1
            End Select
            sData = sData + " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
            Path2.Data = Windows.Media.Geometry.Parse(sData)
            CanvasCh.Children.Add(Path2)
        End If
        'Draw legend for each section
        X1 = XCanvasCh(BeginX)
        ' The legend row sits 60% of the way up from the bottom limit to the baseline, inside the
        ' lower margin.
        Y1 = YCanvasCh(yMinS + ((BeginY - yMinS) * 0.6))
        If IneffFlow Then
            Lbl = New Label
            Lbl.Content = "Ineffective Flow Area "
            Lbl.Foreground = Windows.Media.Brushes.Black
            Lbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Lbl.FontSize = tsize
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSize = Lbl.DesiredSize
            Canvas.SetLeft(Lbl, X1)
            Canvas.SetTop(Lbl, Y1 - TextSize.Height * 0.5)
            CanvasCh.Children.Add(Lbl)
            PathH = New Windows.Shapes.Path
            PathH.Stroke = Windows.Media.Brushes.DarkGreen
            PathH.Opacity = 0.5
            PathH.StrokeThickness = 5.0#
            ' Each legend entry advances X1 by its text width plus a swatch of 4.5% of the canvas
            ' width. The next entry therefore starts where this swatch ends.
            X1 = X1 + TextSize.Width
            X2 = X1 + (0.045 * CanvasCh.Width)
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            PathH.Data = Windows.Media.Geometry.Parse(sData)
            CanvasCh.Children.Add(PathH)
            X1 = X2
        End If
        ' The overbank entry appears when either bank marker was drawn, but only for channels and
        ' bridges.
        If (BStaL(SNo) > 0! Or BStaR(SNo) < FindMaxSta(SNo)) And (SectionType(SNo) = "Channel" Or SectionType(SNo) = "Bridge") Then

            Lbl = New Label
            Lbl.Content = "  Overbank Sta "
            Lbl.Foreground = Windows.Media.Brushes.Black
            Lbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Lbl.FontSize = tsize
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSize = Lbl.DesiredSize
            Canvas.SetLeft(Lbl, X1)
            Canvas.SetTop(Lbl, Y1 - TextSize.Height * 0.5)
            CanvasCh.Children.Add(Lbl)
            PathH = New Windows.Shapes.Path
            PathH.Stroke = Windows.Media.Brushes.DarkGreen
            PathH.Opacity = 0.5
            PathH.StrokeThickness = 3.0#
            PathH.StrokeDashArray = LineDashArray

            X1 = X1 + TextSize.Width
            X2 = X1 + (0.045 * CanvasCh.Width)
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            PathH.Data = Windows.Media.Geometry.Parse(sData)
            CanvasCh.Children.Add(PathH)
            X1 = X2
        End If

        If ResultsAreCurrent Then
            Lbl = New Label
            Lbl.Content = "  Water Surface, " & ProfileName & " "
            Lbl.Foreground = Windows.Media.Brushes.Black
            Lbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Lbl.FontSize = tsize
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSize = Lbl.DesiredSize
            Canvas.SetLeft(Lbl, X1)
            Canvas.SetTop(Lbl, Y1 - TextSize.Height * 0.5)
            CanvasCh.Children.Add(Lbl)
            PathH = New Windows.Shapes.Path
            PathH.Stroke = HGLBrush
            PathH.StrokeThickness = 5.0#
            X1 = X1 + TextSize.Width
            X2 = X1 + (0.045 * CanvasCh.Width)
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            PathH.Data = Windows.Media.Geometry.Parse(sData)
            CanvasCh.Children.Add(PathH)
            X1 = X2
        End If
        ' This uses the same condition as the centroid dots, so the entry appears exactly when
        ' dots were drawn.
        If ResultsAreCurrent And PlotOBFlowPath And (CentroidLOBY(SNo) > 0! Or CentroidY(SNo) > 0! Or CentroidROBY(SNo) > 0!) And (SectionType(SNo) = "Channel" And ChHGL(SNo) + 0.0001 >= Cd(SNo) + ChInvEl(SNo) Or SectionType(SNo) = "Bridge") Then

            Lbl = New Label
            Lbl.Content = "  Flow Path Centroid "
            Lbl.Foreground = Windows.Media.Brushes.Black
            Lbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Lbl.FontSize = tsize
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSize = Lbl.DesiredSize
            Canvas.SetLeft(Lbl, X1)
            Canvas.SetTop(Lbl, Y1 - TextSize.Height * 0.5)
            CanvasCh.Children.Add(Lbl)
            Y2 = Y1
            PathXY = New Windows.Shapes.Ellipse
            PathXY = New Windows.Shapes.Ellipse
            PathXY.Stroke = HGLBrush
            PathXY.StrokeThickness = 1.0#
            PathXY.Fill = HGLBrush
            PathXY.Opacity = 0.6
            PathXY.Height = 6
            PathXY.Width = PathXY.Height
            X1 = X1 + TextSize.Width
            ' The swatch here is a single dot, so the row advances only one dot width.
            X2 = X1 + (1 * PathXY.Width)
            Canvas.SetLeft(PathXY, X1 - 0.5 * PathXY.Width)
            Canvas.SetTop(PathXY, Y1 - 0.5 * PathXY.Height)
            CanvasCh.Children.Add(PathXY)
            X1 = X2
        End If

        If EGL And ResultsAreCurrent Then
            Lbl = New Label
            Lbl.Content = "  Energy Grade Line  "
            Lbl.Foreground = Windows.Media.Brushes.Black
            Lbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Lbl.FontSize = tsize
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSize = Lbl.DesiredSize
            Canvas.SetLeft(Lbl, X1)
            Canvas.SetTop(Lbl, Y1 - TextSize.Height * 0.5)
            CanvasCh.Children.Add(Lbl)
            PathH = New Windows.Shapes.Path
            PathH.Stroke = Windows.Media.Brushes.Gray
            PathH.StrokeThickness = 2.0#
            PathH.StrokeDashArray = LineDashArray
            X1 = X1 + TextSize.Width
            X2 = X1 + (0.045 * CanvasCh.Width)
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            PathH.Data = Windows.Media.Geometry.Parse(sData)
            CanvasCh.Children.Add(PathH)
            X1 = X2
        End If

        If SurfaceON And GRNDSURF Then 'Draw groundsurface
            Lbl = New Label
            Lbl.Content = "  TIN Surface  "
            Lbl.Foreground = Windows.Media.Brushes.Black
            Lbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Lbl.FontSize = tsize
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSize = Lbl.DesiredSize
            Canvas.SetLeft(Lbl, X1)
            Canvas.SetTop(Lbl, Y1 - TextSize.Height * 0.5)
            CanvasCh.Children.Add(Lbl)
            PathH = New Windows.Shapes.Path
            PathH.Stroke = Windows.Media.Brushes.DarkGoldenrod
            PathH.StrokeThickness = 2.0#
            X1 = X1 + TextSize.Width
            X2 = X1 + (0.045 * CanvasCh.Width)
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            PathH.Data = Windows.Media.Geometry.Parse(sData)
            CanvasCh.Children.Add(PathH)
            X1 = X2
        End If

        ' The scour entries are gated on SCOUR and current results as well as a positive D50.
        If ResultsAreCurrent And ScourD50(SecNo) > 0! And SCOUR Then
            Lbl = New Label
            Lbl.Content = "   Contraction Scour "
            Lbl.Foreground = Windows.Media.Brushes.Black
            Lbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Lbl.FontSize = tsize
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSize = Lbl.DesiredSize
            Canvas.SetLeft(Lbl, X1)
            Canvas.SetTop(Lbl, Y1 - TextSize.Height * 0.5)
            CanvasCh.Children.Add(Lbl)
            PathH = New Windows.Shapes.Path
            PathH.Stroke = Windows.Media.Brushes.DarkGoldenrod
            PathH.StrokeThickness = 4.0#
            X1 = X1 + TextSize.Width
            X2 = X1 + (0.045 * CanvasCh.Width)
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            PathH.Data = Windows.Media.Geometry.Parse(sData)
            CanvasCh.Children.Add(PathH)
            X1 = X2

            ' The pier entry is added only when at least one pier has a positive scour depth.
            Dim IsPierScour As Boolean = False

            For X = 1 To MaxPiers
                If ScourDepthPiers(X, SecNo) > 0! Then
                    IsPierScour = True
                    Exit For
                End If
            Next

            If IsPierScour Then
                Lbl = New Label
                Lbl.Content = "   Pier Scour "
                Lbl.Foreground = Windows.Media.Brushes.Black
                Lbl.FontFamily = New Windows.Media.FontFamily("Arial")
                Lbl.FontSize = tsize
                Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                TextSize = Lbl.DesiredSize
                Canvas.SetLeft(Lbl, X1)
                Canvas.SetTop(Lbl, Y1 - TextSize.Height * 0.5)
                CanvasCh.Children.Add(Lbl)
                PathH = New Windows.Shapes.Path
                PathH.Stroke = Windows.Media.Brushes.DarkGoldenrod
                PathH.StrokeThickness = 4.0#
                PathH.StrokeDashArray = LineDashArray
                X1 = X1 + TextSize.Width
                X2 = X1 + (0.045 * CanvasCh.Width)
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                Y2 = Y1
                sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                PathH.Data = Windows.Media.Geometry.Parse(sData)
                CanvasCh.Children.Add(PathH)

            End If

        End If
        'Draw channel label
        If SCL Then
            ' The centerline runs from just below the baseline to one tick under the top. It is
            ' capped by a white-filled circle holding the section number.
            PathH = New Windows.Shapes.Path
            PathH.Stroke = Windows.Media.Brushes.Red
            PathH.Fill = Windows.Media.Brushes.White
            PathH.StrokeThickness = 3.0#
            PathH.Opacity = 1

            X1 = XCanvasCh(CLSta(SNo) + Scx)
            Y1 = YCanvasCh(BeginY) + (0.01 * CanvasCh.Height)
            X2 = X1
            ' Stopping one step below the top leaves room for the circle under the title.
            Y2 = YCanvasCh(YMx - Scy)

            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' The arc's rightmost point is placed r to the right of and r above the line top. This
            ' puts the circle's center directly over the line, with its bottom touching the line's
            ' end.
            Dim r As Single = 16
            X2 = X2 + r
            Y2 = Y2 - r
            ' An arc whose endpoints coincide draws nothing. Starting 0.01 above the end point
            ' lets the large arc trace an almost complete circle.
            sData = sData & " M " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2 - 0.01, CultureInfo.InvariantCulture) & " A " & Convert.ToString(r, CultureInfo.InvariantCulture) & "," & Convert.ToString(r, CultureInfo.InvariantCulture) & ",0,1,0," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            PathH.Data = Windows.Media.Geometry.Parse(sData)
            CanvasCh.Children.Add(PathH)
            Dim NoText As New TextBlock
            NoText.Text = SNo.ToString
            NoText.Foreground = Windows.Media.Brushes.Black
            NoText.FontFamily = New Windows.Media.FontFamily("Arial")
            NoText.FontSize = r
            NoText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSize = NoText.DesiredSize
            ' The number is centered on the circle's center, which is r left of the arc's start
            ' point.
            Canvas.SetLeft(NoText, X2 - r - (TextSize.Width * 0.5))
            Canvas.SetTop(NoText, Y2 - TextSize.Height * 0.5)
            CanvasCh.Children.Add(NoText)

        End If
        ' Only points with both a positive station and a positive elevation are counted here,
        ' while the dots below need only one of them.
        MaxPoints = 0
        For X = 1 To MaxSecPts
            If StaEl(X, 0, SNo) > 0! And StaEl(X, 1, SNo) > 0! Then MaxPoints += 1
        Next
        ' Sections with more than 25 such points skip the dots, so dense profiles are not
        ' cluttered.
        If MaxPoints > 25 Then Exit Sub
        For X = 1 To MaxSecPts
            X2 = StaEl(X, 0, SNo) + Scx
            Y2 = StaEl(X, 1, SNo)
            ' Dots use the same Scx shift as the outline, so each dot sits on a vertex of the
            ' drawn channel line.
            If StaEl(X, 0, SNo) > 0! Or Y2 > 0! Then
                PathXY = New Windows.Shapes.Ellipse
                PathXY = New Windows.Shapes.Ellipse
                PathXY.Stroke = Windows.Media.Brushes.DarkRed
                PathXY.StrokeThickness = 1.0#
                PathXY.Fill = Windows.Media.Brushes.DarkRed
                PathXY.Height = 7
                PathXY.Width = PathXY.Height
                X1 = XCanvasCh(X2)
                Y1 = YCanvasCh(Y2)
                Canvas.SetLeft(PathXY, X1 - 0.5 * PathXY.Width)
                Canvas.SetTop(PathXY, Y1 - 0.5 * PathXY.Height)
                CanvasCh.Children.Add(PathXY)
            End If
        Next
    End Sub

End Class
