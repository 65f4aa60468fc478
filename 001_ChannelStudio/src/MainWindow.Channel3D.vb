' Builds a pseudo-3D picture of the study reach on Canvas3D from the cross-section station and
' elevation tables. PlotChannel3D first clamps the section range. It then places each surveyed
' point in 3D as shifted station, elevation and river station, and projects it to 2D through a
' single eye point. A padded drawing window is fitted once and kept for later calls. The canvas is
' then filled with ground strips, optional overbank lines, section markers and, when results are
' current, water-surface polygons with jumps, bridges, culverts and weirs. Shapes are added in a
' set order because later canvas children cover earlier ones, and the legend is drawn last.
Imports System.Windows.Threading
Imports System.Windows.Media.Media3D
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Relies on shared arrays (StaEl, RiverSta, CLSta, SectionType and the hydraulic results) and
    ''' on StartSec3D and EndSec3D, which it rewrites and echoes to their labels. Any exception
    ''' inside the Try shows a message box and returns before the legend is drawn.
    ''' </summary>
    Private Sub PlotChannel3D()

        ' Signed half of BrWid: a positive value puts a point on the face at RiverSta + BrWid/2, a
        ' negative value on the face at RiverSta - BrWid/2.
        Dim HD As Single

        ' A strip joins two sections, so with fewer than two sections the panel is hidden and
        ' nothing is drawn.
        If TotSec < 2 Then
            Dock3D.Visibility = Windows.Visibility.Collapsed
            Exit Sub
        End If

        Dock3D.Visibility = Windows.Visibility.Visible

        Try

            Dim WSZ As Single = 0
            Dim HTemp As Double
            Dim HGL As Double
            Dim CLR As Single = 0
            ' Unprojected points, indexed by point number and section. Slots whose elevation is
            ' not positive are never filled and stay at the origin.
            Dim Pt3D(MaxSecPts, TotSec) As Point3D

            '     Plot Cross Sections
            '     Find the Maximum and Minimum Stations for all XSs
            '     in the Study Reach.

            Dim xMax As Single = -1000000
            ' These starting values act as sentinels, so the first real point replaces them. xMin
            ' and xMax are reused later to size the section markers.
            Dim xMin As Single = 1000000
            Dim yMax As Single = -1000000
            Dim yMin As Single = 1000000
            Dim zMax As Single = -100000

            ' Both arrays are reallocated on every call with one zeroed slot per section index
            ' from 0 to TotSec. The bridge code reads them when it computes abutment offsets.
            ABL3DElev = New Single(TotSec) {}
            ABR3DElev = New Single(TotSec) {}

            Dim X As Integer

            ' With the all-sections box checked, the range becomes 1..TotSec before the clamps
            ' below, replacing any range set earlier.
            If Check3DAll.IsChecked Then
                StartSec3D = 1
                Label3DSecDn.Content = StartSec3D.ToString
                EndSec3D = TotSec
                Label3DSecUp.Content = EndSec3D.ToString
            End If

            ' The four clamps run in this order so that the result always satisfies 1 <=
            ' StartSec3D < EndSec3D <= TotSec. With TotSec 10, Start 10 and End 0 become End 10,
            ' then Start 9. Start 5 and End 3 become End 6. Each change is written back to its
            ' label.
            If StartSec3D < 1 Then
                StartSec3D = 1
                Label3DSecDn.Content = StartSec3D.ToString
            End If
            If EndSec3D = 0 Or EndSec3D > TotSec Then
                EndSec3D = TotSec
                Label3DSecUp.Content = EndSec3D.ToString
            End If
            If StartSec3D >= TotSec Then
                StartSec3D = TotSec - 1
                Label3DSecDn.Content = StartSec3D.ToString
            End If
            If EndSec3D <= StartSec3D Then
                EndSec3D = StartSec3D + 1
                Label3DSecUp.Content = EndSec3D.ToString
            End If

            ' Each pass assigns the same value, so TotDist3D ends as the river-station distance
            ' between the last and the first shown sections.
            For X = StartSec3D To EndSec3D
                TotDist3D = RiverSta(EndSec3D) - RiverSta(StartSec3D)
            Next

            For X = StartSec3D To EndSec3D
                WSZ = 0
                WSZ = FindMaxSta(X)

                ' CLR is taken from section 1 whether or not that section is in the shown range,
                ' so every section is aligned to section 1.
                CLR = CLSta(1)

                '*  New method of processing X-sections for 3D Plotting   
                '   Get X, Y, and Z values
                '	  X = Plot Distance (Scale) to left
                '		  of left station which is at X=0
                '	  Y = Channel Elevations
                '	  Z = Survey Station for a given cross section

                For Y = 1 To MaxStaIndex
                    ' A positive elevation marks a surveyed point. The same test is used for every
                    ' drawing below, so a point at or below zero elevation never appears.
                    If StaEl(Y, 1, X) > 0 Then
                        ' The horizontal offset is the station shifted by CLSta(1) - CLSta(X). For
                        ' example, with CLSta(1) 100 and CLSta(5) 140, a station of 150 on section
                        ' 5 lands at 110, which lines up section 5's CLSta with section 1's.
                        Pt3D(Y, X).X = CDbl(StaEl(Y, 0, X) + CLR - CLSta(X))
                        If Pt3D(Y, X).X > xMax Then xMax = Pt3D(Y, X).X
                        If Pt3D(Y, X).X < xMin Then xMin = Pt3D(Y, X).X
                        Pt3D(Y, X).Y = CDbl(StaEl(Y, 1, X))
                        If Pt3D(Y, X).Y > yMax Then yMax = Pt3D(Y, X).Y
                        If Pt3D(Y, X).Y < yMin Then yMin = Pt3D(Y, X).Y
                        ' The depth coordinate is the section's river station, so sections spread
                        ' apart by their actual distance along the reach.
                        Pt3D(Y, X).Z = RiverSta(X)
                        If Pt3D(Y, X).Z > zMax Then zMax = Pt3D(Y, X).Z
                    End If
                Next Y
            Next X

            ' Rotate the Points through Angles in X, Y, and Z

            If PFX = 0 Then PFX = 0.5
            ' Zero factors are replaced by defaults (PFX 0.5, PFY 1, PFZ -150 * SIFt). Because
            ' they are stored, any nonzero factors already set are kept on later calls.
            If PFY = 0 Then PFY = 1
            If PFZ = 0 Then PFZ = -150 * SIFt

            ' The eye point (Xu, Yu, Zu) sits at a fraction of the widest offset across, a
            ' multiple of the highest ground elevation up, and at PFZ along the reach. PFZ is
            ' negative by default, so the eye is on the negative side of the Z = 0 plane.
            Xu = xMax * PFX
            Yu = yMax * PFY
            Zu = PFZ

            ' Projected 2D points in the same layout as Pt3D. Slots that are skipped stay at (0,
            ' 0).
            Dim PtRot(MaxSecPts, TotSec) As Point

            For X = StartSec3D To EndSec3D
                For Y = 1 To MaxSecPts
                    If StaEl(Y, 1, X) > 0 Then
                        Xt = Pt3D(Y, X).X
                        Yt = Pt3D(Y, X).Y
                        Zt = Pt3D(Y, X).Z

                        ' Central projection from the eye onto the plane Z = 0: a point with Zt =
                        ' 0 keeps its Xt, and points at greater depth are pulled toward Xu. For
                        ' example, Xu 50, Zu -150, Xt 100 and Zt 150 give (7500 + 15000) / 300 =
                        ' 75. Y uses the same formula with Yu. A point with Zt equal to Zu would
                        ' make the denominator zero.
                        PtRot(Y, X).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                        PtRot(Y, X).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                    End If
                Next
            Next

            ' Projected point 1 of each section, used as the foot of that section's number marker.
            Dim PtCLRot(TotSec) As Point
            For X = StartSec3D To EndSec3D
                PtCLRot(X) = PtRot(1, X)
            Next

            ' Scale Finding
            Dim xScl As Double
            Dim XrA, YrA, XrS, YrS As Single
            ' The window is computed only while xMax3D and yMax3D are both zero. Once set, later
            ' calls reuse it until both are set back to zero.
            If xMax3D = 0 And yMax3D = 0 Then
                xMax3D = -10000000
                xMin3D = 10000000
                yMax3D = -10000000
                yMin3D = 10000000

                For X = StartSec3D To EndSec3D
                    For Y = 1 To MaxSecPts
                        If StaEl(Y, 1, X) > 0 Then
                            If PtRot(Y, X).X > xMax3D Then xMax3D = PtRot(Y, X).X
                            If PtRot(Y, X).X < xMin3D Then xMin3D = PtRot(Y, X).X
                            If PtRot(Y, X).Y > yMax3D Then yMax3D = PtRot(Y, X).Y
                            If PtRot(Y, X).Y < yMin3D Then yMin3D = PtRot(Y, X).Y
                        End If
                    Next Y
                Next X

                ' The canvas aspect ratio. The shorter projected extent is widened evenly on both
                ' sides to match it. With an 800 x 400 canvas (ratio 2), an x range of 100 and a y
                ' range of 30: 100 / 2 = 50 >= 30, so y grows by 10 on each side to a range of 50.
                xScl = Me.Canvas3D.ActualWidth / Me.Canvas3D.ActualHeight

                If (xMax3D - xMin3D) / xScl >= yMax3D - yMin3D Then
                    YrS = CSng(yMax3D - yMin3D)
                    YrA = CSng((xMax3D - xMin3D) / xScl)
                    yMax3D = yMax3D + ((YrA - YrS) * 0.5)
                    yMin3D = yMin3D - ((YrA - YrS) * 0.5)
                Else
                    XrS = CSng(xMax3D - xMin3D)
                    XrA = CSng((yMax3D - yMin3D) * xScl)
                    xMax3D = xMax3D + ((XrA - XrS) * 0.5)
                    xMin3D = xMin3D - ((XrA - XrS) * 0.5)
                End If
                ' A 10 percent margin is then added on every side. In the example above, x gains
                ' 10 on each side and y gains 5.
                Dim XFEt As Single = CSng(xMax3D - xMin3D)
                Dim YFEt As Single = CSng(yMax3D - yMin3D)
                xMax3D = xMax3D + (0.1 * XFEt)
                xMin3D = xMin3D - (0.1 * XFEt)
                yMax3D = yMax3D + (0.1 * YFEt)
                yMin3D = yMin3D - (0.1 * YFEt)
            End If

            ' Every call rebuilds the whole view, so clearing first keeps shapes from earlier
            ' calls from piling up.
            Me.Canvas3D.Children.Clear()
            Dim CPath As New Path

            ' Strips are added from the highest section index downward, so strips with lower
            ' indexes are added later and paint over the others. No strip starts at StartSec3D,
            ' because each strip joins section X to section X - 1.
            For X = EndSec3D To StartSec3D + 1 Step -1

                CPath = New Path

                If Check3DColor.IsChecked Then
                    CPath.Stroke = Brushes.DarkGreen
                    CPath.Fill = EmbankBrushSec
                    CPath.StrokeThickness = 1
                Else
                    CPath.Stroke = Brushes.Black
                    CPath.Fill = Brushes.White
                    CPath.StrokeThickness = 1
                End If

                ' Format pads the number to three digits, so section 7 gives Section007. The
                ' marker circle and number below use the same name for each section.
                CPath.Name = "Section" & Format(X, "000")
                CPath.Cursor = Cursors.Hand

                sData = ""

                ' The path text uses WPF path markup. Invariant culture keeps the period as the
                ' decimal separator, which Geometry.Parse needs whatever the user's locale.
                X1 = XCanvas3D(PtRot(1, X).X)
                Y1 = YCanvas3D(PtRot(1, X).Y)

                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                For Y = 2 To MaxSecPts
                    If StaEl(Y, 1, X) > 0 Then
                        X2 = XCanvas3D(PtRot(Y, X).X)
                        Y2 = YCanvas3D(PtRot(Y, X).Y)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    End If
                Next Y

                ' Do right side
                If X - 1 < StartSec3D Then GoTo JumpRight

                Dim YC As Integer = 0
                Dim XLBank As Single = 0

                ' Finds the highest-numbered point on the section below that has both a positive
                ' station and a positive elevation, so the return trace skips empty trailing
                ' slots. If none qualifies, YC stays 0 and the return loop adds nothing.
                For YI As Integer = MaxSecPts To 1 Step -1
                    If StaEl(YI, 1, X - 1) > 0 And StaEl(YI, 0, X - 1) > 0 Then
                        XLBank = StaEl(YI, 0, X - 1)
                        YC = YI
                        Exit For
                    End If
                Next

                If YC > MaxSecPts Then
                    YC = MaxSecPts
                End If

                ' Walks section X - 1 back from that point to point 1. The closing line then
                ' returns to the start, so the ring is closed and Fill shades the ground between
                ' the two sections.
                For Y = YC To 1 Step -1
                    If StaEl(Y, 1, X - 1) > 0 Then
                        X2 = XCanvas3D(PtRot(Y, X - 1).X)
                        Y2 = YCanvas3D(PtRot(Y, X - 1).Y)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    End If
                Next Y

                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

JumpRight:
                CPath.Data = Windows.Media.Geometry.Parse(sData)

                With Me
                    Me.Canvas3D.Children.Add(CPath)
                    ' Structures and ineffective areas are drawn right after their strip only when
                    ' no current water surface will be shown. Otherwise the water pass below draws
                    ' them interleaved with the water so the layers stack correctly.
                    If Check3DWS.IsChecked <> True Or ResultsAreCurrent <> True Then
                        Select Case SectionType(X)
                            Case "Bridge"
                                PlotBridgeSec3D(X)
                                PlotBridgePier3D(X, 2)
                                PlotBridgePier3D(X, 1)
                                PlotBridgeDeck3D(X)

                            Case "Culvert"
                                PlotCulvert3D(X)
                            Case "Weir"
                                PlotWeir3D(X)
                        End Select
                    End If
                    If Check3DWS.IsChecked <> True Or ResultsAreCurrent <> True Then
                        If InEffLB(X) = True Or InEffRB(X) = True Then
                            PlotIneffArea3D(X, False)
                        End If
                        ' The strip loop stops above StartSec3D, so that section's ineffective
                        ' area is drawn together with the last strip.
                        If X = StartSec3D + 1 Then
                            If InEffLB(StartSec3D) = True Or InEffRB(StartSec3D) = True Then
                                PlotIneffArea3D(StartSec3D, False)
                            End If
                        End If
                    End If

                End With
            Next X

            ' The left overbank line passes through the point on each section whose station equals
            ' BStaL exactly. The right line does the same with BStaR. A section with no exact
            ' match adds no point, and the right line also skips sections where BStaR is not
            ' greater than BStaL.
            If Check3DOB.IsChecked = True Then
                CPath = New Path
                If Check3DColor.IsChecked = True Then
                    CPath.Stroke = Brushes.DarkGreen
                    CPath.StrokeThickness = 1
                    CPath.StrokeDashArray = LineDashArray
                    CPath.Opacity = 0.7
                Else
                    CPath.Stroke = Brushes.Black
                    CPath.StrokeThickness = 1
                    CPath.StrokeDashArray = LineDashArray
                    CPath.Opacity = 0.7

                End If

                sData = ""

                For Y = 1 To MaxSecPts
                    ' Exit For keeps only the first matching point of a section.
                    If BStaL(StartSec3D) = StaEl(Y, 0, StartSec3D) And StaEl(Y, 1, StartSec3D) > 0 Then
                        X1 = XCanvas3D(PtRot(Y, StartSec3D).X)
                        Y1 = YCanvas3D(PtRot(Y, StartSec3D).Y)

                        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        Exit For
                    End If
                Next

                For X = StartSec3D + 1 To EndSec3D
                    For Y = 1 To MaxSecPts
                        If BStaL(X) = StaEl(Y, 0, X) And StaEl(Y, 1, X) > 0 Then
                            X2 = XCanvas3D(PtRot(Y, X).X)
                            Y2 = YCanvas3D(PtRot(Y, X).Y)

                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Exit For
                        End If
                    Next
                Next X

                ' 3. RIGHT SIDE
                For Y = 1 To MaxSecPts
                    ' A new M starts the right bank as a separate figure in the same geometry, so
                    ' no segment joins the two bank lines.
                    If BStaR(StartSec3D) = StaEl(Y, 0, StartSec3D) And BStaR(StartSec3D) > BStaL(StartSec3D) And StaEl(Y, 1, StartSec3D) > 0 Then
                        X1 = XCanvas3D(PtRot(Y, StartSec3D).X)
                        Y1 = YCanvas3D(PtRot(Y, StartSec3D).Y)

                        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        Exit For
                    End If
                Next

                ' Go to next section upstream

                For X = StartSec3D + 1 To EndSec3D
                    For Y = 1 To MaxSecPts
                        If BStaR(X) = StaEl(Y, 0, X) And BStaR(X) > BStaL(X) And StaEl(Y, 1, X) > 0 Then
                            X2 = XCanvas3D(PtRot(Y, X).X)
                            Y2 = YCanvas3D(PtRot(Y, X).Y)

                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Exit For
                        End If

                    Next
                Next X

                CPath.Data = Windows.Media.Geometry.Parse(sData)
                Me.Canvas3D.Children.Add(CPath)

            End If

            ' Add Embankment bottom at X-Section
            CPath = New Path
            ' In colour mode, the first shown section is traced again shifted 4 units in canvas Y
            ' with an 8-unit stroke, which forms a solid band along its base. In plain mode it is
            ' a 1-unit black line on the section itself.
            Dim GrnThick As Double = 0

            X = StartSec3D
            If Check3DColor.IsChecked Then
                GrnThick = 4
                CPath.Stroke = EmbankBrushPlan
                CPath.StrokeThickness = GrnThick * 2
            Else
                CPath.Stroke = Brushes.Black
                CPath.StrokeThickness = 1
                GrnThick = 0
            End If

            X1 = XCanvas3D(PtRot(1, X).X)
            Y1 = YCanvas3D(PtRot(1, X).Y)

            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1 + GrnThick, CultureInfo.InvariantCulture)
            For Y = 2 To MaxSecPts
                If StaEl(Y, 1, X) > 0 Then
                    X2 = XCanvas3D(PtRot(Y, X).X)
                    Y2 = YCanvas3D(PtRot(Y, X).Y)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2 + GrnThick, CultureInfo.InvariantCulture)
                End If
            Next Y

            CPath.Data = Windows.Media.Geometry.Parse(sData)
            Me.Canvas3D.Children.Add(CPath)

            ' Plot Section Circles at upstream end of cross
            '   sections.
            If Me.Check3DSec.IsChecked Then
                Dim LbSecCir As New TextBlock
                Dim SecCirPath As New Path
                ' Markers are added after all strips, from the last section to the first, so they
                ' sit above the ground.
                For X = EndSec3D To StartSec3D Step -1
                    SecCirPath = New Path
                    sData = ""

                    ' The current section SecNo is drawn red and ignores hit tests. Every other
                    ' marker can be hit and shows a hand cursor.
                    If X = SecNo Then
                        SecCirPath.Stroke = Brushes.Red
                        SecCirPath.IsHitTestVisible = False
                    Else
                        If Check3DColor.IsChecked = True Then
                            SecCirPath.Stroke = Brushes.DarkSlateBlue
                            SecCirPath.IsHitTestVisible = True
                        Else
                            SecCirPath.Stroke = Brushes.Black
                            SecCirPath.IsHitTestVisible = True
                        End If
                    End If

                    ' The heavier stroke is used only in colour mode and only when ten or fewer
                    ' section gaps are shown.
                    If Check3DColor.IsChecked = True And EndSec3D - StartSec3D <= 10 Then
                        SecCirPath.StrokeThickness = 1.5
                    Else
                        SecCirPath.StrokeThickness = 1
                    End If

                    SecCirPath.Name = "Section" & Format(X, "000")
                    SecCirPath.Cursor = Cursors.Hand
                    ' The marker radius scales SecCirRad by the canvas Width over the unprojected
                    ' offset spread. For example, SecCirRad 10, Width 800 and a spread of 400 give
                    ' RX = 15. A spread of zero would make the divisor zero.
                    Dim RX As Single = CSng(SecCirRad * 0.75 * Me.Canvas3D.Width / (xMax - xMin))

                    ' A vertical stick rises 2 * RX from the projected point 1 of the section.
                    X1 = XCanvas3D(PtCLRot(X).X)
                    Y1 = YCanvas3D(PtCLRot(X).Y)
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    Y2 = YCanvas3D(PtCLRot(X).Y) - (RX * 2)
                    sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    ' The circle is one arc that starts 0.01 above its end point. An arc whose
                    ' start and end coincide draws nothing, so this tiny gap with the large-arc
                    ' flag set gives an almost full circle of radius RX. Its centre is (X1, Y1 - 3
                    ' RX), so it rests on the top of the stick.
                    X2 = XCanvas3D(PtCLRot(X).X) + RX
                    Y2 = YCanvas3D(PtCLRot(X).Y) - (RX * 3)
                    sData = sData & " M " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2 - 0.01, CultureInfo.InvariantCulture)
                    sData = sData & " A " & Convert.ToString(RX, CultureInfo.InvariantCulture) & "," & Convert.ToString(RX, CultureInfo.InvariantCulture) & ",0,1,0," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    SecCirPath.Data = Windows.Media.Geometry.Parse(sData)
                    Canvas3D.Children.Add(SecCirPath)

                    '-------Adding section number to the circle marker
                    Dim SECTIONNUMBER As New TextBlock
                    SECTIONNUMBER.Name = "Section" & Format(X, "000")
                    SECTIONNUMBER.IsHitTestVisible = True
                    SECTIONNUMBER.Text = X.ToString
                    SECTIONNUMBER.Cursor = Cursors.Hand

                    SECTIONNUMBER.Foreground = Brushes.Black
                    SECTIONNUMBER.FontFamily = New FontFamily("Arial")

                    ' The font size uses the same ratio without the 0.75 factor, with a floor of
                    ' 4. The example above gives 20.
                    Dim DFONT As Double = SecCirRad * Me.Canvas3D.Width / (xMax - xMin)
                    If DFONT < 4 Then DFONT = 4
                    SECTIONNUMBER.FontSize = DFONT
                    ' Measuring with unlimited space gives the text's natural size, so it can be
                    ' centred exactly.
                    SECTIONNUMBER.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

                    Dim s As Size = SECTIONNUMBER.DesiredSize
                    ' The number is centred on the circle centre. Y2 still holds that centre's Y
                    ' from the arc step, so nothing may overwrite Y2 in between.
                    Canvas.SetLeft(SECTIONNUMBER, (XCanvas3D(PtCLRot(X).X) - (s.Width * 0.5)))
                    Canvas.SetTop(SECTIONNUMBER, (Y2 - (s.Height * 0.5)))
                    Me.Canvas3D.Children.Add(SECTIONNUMBER)
                Next
            End If

            ' Add water surface between cross sections

            If Check3DWS.IsChecked = True And ResultsAreCurrent = True Then
                ' Water is drawn only when its box is ticked and the results are current. In any
                ' other case the structures were already drawn in the strip loop.
                Dim WSSta As Single = 0
                Dim WSEl As Single = 0
                Dim DSta As Single
                ' Left edge (1) and right edge (2) of the water for each section, in the same 3D
                ' space as the ground.
                Dim WSPt3D(2, TotSec) As Point3D

                ' This loop and several below count with MainMod.X rather than the local X.
                For MainMod.X = StartSec3D To EndSec3D
                    ' Each section type picks its water elevation from a different result array.
                    ' Any other type keeps the WSEl of the previous section.
                    Select Case SectionType(MainMod.X)
                        Case "Channel", "Weir"
                            WSEl = ChHGL(MainMod.X)
                        Case "Bridge"
                            WSEl = HgUp(MainMod.X)
                        Case "Culvert"
                            If QOT(MainMod.X) > 0 Then
                                WSEl = HgJ(MainMod.X)
                            Else
                                WSEl = HgUp(MainMod.X)
                            End If
                    End Select

                    ' Left edge of the water surface
                    For Z = 1 To MaxSecPts
                        ' Scans from the left for the first point below the water.
                        If StaEl(Z, 0, MainMod.X) > 0 Or StaEl(Z, 1, MainMod.X) > 0 Then
                            If WSEl > StaEl(Z, 1, MainMod.X) And Z > 0 Then
                                ' If the previous point is at or above the water, the crossing
                                ' lies between the two points and is interpolated linearly. For
                                ' example, with point Z-1 at station 10, elevation 105, point Z at
                                ' station 20, elevation 95, and WSEl 100: DSta = 10 * 5 / 10 = 5,
                                ' so the edge is at station 15.
                                If WSEl <= StaEl(Z - 1, 1, MainMod.X) Then
                                    DSta = StaEl(Z, 0, MainMod.X) - StaEl(Z - 1, 0, MainMod.X)
                                    DSta *= WSEl - StaEl(Z, 1, MainMod.X)
                                    DSta /= Math.Abs(StaEl(Z, 1, MainMod.X) - StaEl(Z - 1, 1, MainMod.X))
                                    WSSta = StaEl(Z, 0, MainMod.X) - DSta
                                    ' When the left bank is flagged ineffective and the water is
                                    ' not above StaInEffL(1), an edge left of StaInEffL(0) is
                                    ' pulled in to that station.
                                    If WSSta < StaInEffL(0, MainMod.X) And WSEl <= StaInEffL(1, MainMod.X) And InEffLB(MainMod.X) Then WSSta = StaInEffL(0, MainMod.X)
                                    Exit For
                                End If
                                ' If the previous point is also below the water, the edge is taken
                                ' at this point's station.
                                WSSta = StaEl(Z, 0, MainMod.X)
                                If WSSta < StaInEffL(0, MainMod.X) And WSEl <= StaInEffL(1, MainMod.X) And InEffLB(MainMod.X) Then WSSta = StaInEffL(0, MainMod.X)
                                Exit For
                            End If
                        End If
                    Next

                    ' The edge uses the same shift as the ground. For bridges and culverts, the
                    ' edge is placed on the face at RiverSta + BrWid/2.
                    WSPt3D(1, MainMod.X).X = CDbl(WSSta + CLR - CLSta(MainMod.X))
                    WSPt3D(1, MainMod.X).Y = CDbl(WSEl)
                    If SectionType(MainMod.X) = "Bridge" Or SectionType(MainMod.X) = "Culvert" Then
                        WSPt3D(1, MainMod.X).Z = RiverSta(MainMod.X) + BrWid(MainMod.X) * 0.5
                    Else
                        WSPt3D(1, MainMod.X).Z = RiverSta(MainMod.X)
                    End If

                    ' Right edge of the water surface
                    WSSta = 0
                    ' Scans from the last slot leftward and interpolates toward Z + 1. As a mirror
                    ' example, point Z at station 40, elevation 95, point Z+1 at station 50,
                    ' elevation 105, and WSEl 100 put the edge at 45. If no point is below the
                    ' water, WSSta stays 0.
                    For Z = MaxSecPts To 0 Step -1
                        If StaEl(Z, 0, MainMod.X) > 0 Or StaEl(Z, 1, MainMod.X) > 0 Then
                            If WSEl > StaEl(Z, 1, MainMod.X) And Z > 0 Then
                                If WSEl <= StaEl(Z + 1, 1, MainMod.X) Then
                                    DSta = StaEl(Z + 1, 0, MainMod.X) - StaEl(Z, 0, MainMod.X)
                                    DSta *= WSEl - StaEl(Z, 1, MainMod.X)
                                    DSta /= Math.Abs(StaEl(Z + 1, 1, MainMod.X) - StaEl(Z, 1, MainMod.X))
                                    WSSta = StaEl(Z, 0, MainMod.X) + DSta
                                    ' When the right bank is flagged ineffective and the water is
                                    ' not above StaInEffR(1), an edge at or beyond StaInEffR(0) is
                                    ' pulled back to that station.
                                    If WSSta >= StaInEffR(0, MainMod.X) And WSEl <= StaInEffR(1, MainMod.X) And InEffRB(MainMod.X) Then WSSta = StaInEffR(0, MainMod.X)
                                    Exit For
                                End If
                                WSSta = StaEl(Z, 0, MainMod.X)
                                If WSSta >= StaInEffR(0, MainMod.X) And WSEl <= StaInEffR(1, MainMod.X) And InEffRB(MainMod.X) Then WSSta = StaInEffR(0, MainMod.X)
                                Exit For
                            End If
                        End If
                    Next

                    WSPt3D(2, MainMod.X).X = CDbl(WSSta + CLR - CLSta(MainMod.X))
                    WSPt3D(2, MainMod.X).Y = CDbl(WSEl)
                    If SectionType(MainMod.X) = "Bridge" Or SectionType(MainMod.X) = "Culvert" Then
                        WSPt3D(2, MainMod.X).Z = RiverSta(MainMod.X) + BrWid(MainMod.X) * 0.5
                    Else
                        WSPt3D(2, MainMod.X).Z = RiverSta(MainMod.X)
                    End If
                Next

                ' Both edges of every section are projected with the same eye point as the ground.
                Dim WSRot(2, TotSec) As Point
                For X = StartSec3D To EndSec3D
                    For Y = 1 To 2
                        Xt = WSPt3D(Y, X).X
                        Yt = WSPt3D(Y, X).Y
                        Zt = WSPt3D(Y, X).Z
                        WSRot(Y, X).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                        WSRot(Y, X).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                    Next
                Next

                ' Hydraulic jumps
                Dim JmpPt3D(4, TotSec) As Point3D
                Dim JmpRot(4, TotSec) As Point
                Dim JmpSta As Single = 0

                For MainMod.X = StartSec3D To EndSec3D
                    ' A channel section flagged with a jump gets four points built on the geometry
                    ' of the section below it (XDn). K1 and K4 use HgJ1 at RiverSta(XDn) + JmpLoc
                    ' + JmpLen. K2 and K3 use HgJ2 at RiverSta(XDn) + JmpLoc. With RiverSta(XDn)
                    ' 1000, JmpLoc 30 and JmpLen 12, K1 and K4 sit at 1042 and K2 and K3 at 1030.
                    If SectionType(MainMod.X) = "Channel" And Jump(MainMod.X) Then
                        Dim XDn As Integer = MainMod.X - 1

                        ' The left points come farther point first, matching the order in which
                        ' the water polygon walks down its left side.
                        For K As Integer = 1 To 2
                            Select Case K
                                Case 1
                                    WSEl = HgJ1(MainMod.X)
                                    JmpSta = RiverSta(XDn) + JmpLoc(MainMod.X) + JmpLen(MainMod.X)
                                Case 2
                                    WSEl = HgJ2(MainMod.X)
                                    JmpSta = RiverSta(XDn) + JmpLoc(MainMod.X)
                            End Select

                            For Z = 1 To MaxSecPts
                                If StaEl(Z, 0, XDn) > 0 Or StaEl(Z, 1, XDn) > 0 Then
                                    If WSEl > StaEl(Z, 1, XDn) And Z > 0 Then
                                        If WSEl <= StaEl(Z - 1, 1, XDn) Then
                                            DSta = StaEl(Z, 0, XDn) - StaEl(Z - 1, 0, XDn)
                                            DSta *= WSEl - StaEl(Z, 1, XDn)
                                            DSta /= Math.Abs(StaEl(Z, 1, XDn) - StaEl(Z - 1, 1, XDn))
                                            WSSta = StaEl(Z, 0, XDn) - DSta
                                            If WSSta < StaInEffL(0, XDn) And WSEl <= StaInEffL(1, XDn) And InEffLB(XDn) Then WSSta = StaInEffL(0, XDn)
                                            Exit For
                                        End If
                                        WSSta = StaEl(Z, 0, XDn)
                                        If WSSta < StaInEffL(0, XDn) And WSEl <= StaInEffL(1, XDn) And InEffLB(XDn) Then WSSta = StaInEffL(0, XDn)
                                        Exit For
                                    End If
                                End If
                            Next

                            JmpPt3D(K, MainMod.X).X = CDbl(WSSta + CLR - CLSta(XDn))
                            JmpPt3D(K, MainMod.X).Y = CDbl(WSEl)
                            JmpPt3D(K, MainMod.X).Z = CDbl(JmpSta)
                        Next

                        ' The right points come nearer point first, because the polygon walks its
                        ' right side back up.
                        For K As Integer = 3 To 4
                            Select Case K
                                Case 3
                                    WSEl = HgJ2(MainMod.X)
                                    JmpSta = RiverSta(XDn) + JmpLoc(MainMod.X)
                                Case 4
                                    WSEl = HgJ1(MainMod.X)
                                    JmpSta = RiverSta(XDn) + JmpLoc(MainMod.X) + JmpLen(MainMod.X)
                            End Select

                            WSSta = 0
                            For Z = MaxSecPts To 0 Step -1
                                If StaEl(Z, 0, XDn) > 0 Or StaEl(Z, 1, XDn) > 0 Then
                                    If WSEl > StaEl(Z, 1, XDn) And Z > 0 Then
                                        If WSEl <= StaEl(Z + 1, 1, XDn) Then
                                            DSta = StaEl(Z + 1, 0, XDn) - StaEl(Z, 0, XDn)
                                            DSta *= WSEl - StaEl(Z, 1, XDn)
                                            DSta /= Math.Abs(StaEl(Z + 1, 1, XDn) - StaEl(Z, 1, XDn))
                                            WSSta = StaEl(Z, 0, XDn) + DSta
                                            If WSSta >= StaInEffR(0, XDn) And WSEl <= StaInEffR(1, XDn) And InEffRB(XDn) Then WSSta = StaInEffR(0, XDn)
                                            Exit For
                                        End If
                                        WSSta = StaEl(Z, 0, XDn)
                                        If WSSta >= StaInEffR(0, XDn) And WSEl <= StaInEffR(1, XDn) And InEffRB(XDn) Then WSSta = StaInEffR(0, XDn)
                                        Exit For
                                    End If
                                End If
                            Next

                            JmpPt3D(K, MainMod.X).X = CDbl(WSSta + CLR - CLSta(XDn))
                            JmpPt3D(K, MainMod.X).Y = CDbl(WSEl)
                            JmpPt3D(K, MainMod.X).Z = CDbl(JmpSta)
                        Next

                        ' The whole range is reprojected each time a jump is built, which
                        ' refreshes JmpRot for every jump found so far.
                        For X = StartSec3D To EndSec3D
                            For Y = 1 To 4
                                Xt = JmpPt3D(Y, X).X
                                Yt = JmpPt3D(Y, X).Y
                                Zt = JmpPt3D(Y, X).Z
                                JmpRot(Y, X).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                                JmpRot(Y, X).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                            Next
                        Next
                    End If
                Next

                ' Bridges and culverts
                Dim BrPt3D(8, TotSec) As Point3D
                Dim BrRot(8, TotSec) As Point
                Dim NumBrPts As Integer = 0

                For MainMod.X = StartSec3D To EndSec3D
                    Select Case SectionType(MainMod.X)
                        Case "Bridge"
                            Dim AbutOff As Single
                            ' An 8-point outline is built when the downstream water is below the
                            ' low chord or above the high chord, or QOT is positive. Otherwise a
                            ' 4-point piece is built. The drawing pass repeats this test to pick
                            ' the matching count.
                            If HgDn(MainMod.X) < LCrdEl(MainMod.X) Or HgDn(MainMod.X) > HCrdEl(MainMod.X) Or QOT(MainMod.X) > 0 Then
                                ' Abutment elevations are refreshed only for sloped abutments.
                                If AbutSl(MainMod.X) <> 0 Then GetBrAbutElev3D(MainMod.X)
                                NumBrPts = 8

                                ' K1 is the left edge at HgUp on the +BrWid/2 face. K2 and K3 are
                                ' the left edge at HgDn on the -BrWid/2 face.
                                For K As Integer = 1 To 3
                                    Select Case K
                                        Case 1
                                            WSEl = HgUp(MainMod.X)
                                            HD = CSng(BrWid(MainMod.X) * 0.5)
                                        Case 2, 3
                                            WSEl = HgDn(MainMod.X)
                                            HD = CSng(BrWid(MainMod.X) * 0.5 * -1)
                                    End Select

                                    ' AbutOff is the horizontal set-back of a sloped abutment at
                                    ' the water level. For example, WSEl 102, ABL3DElev 100 and
                                    ' AbutSl 2 give 4, so the left limit becomes StaAbL - 4.
                                    AbutOff = (WSEl - ABL3DElev(MainMod.X)) * AbutSl(MainMod.X)
                                    For Z = 1 To MaxSecPts
                                        If StaEl(Z, 0, MainMod.X) > 0 Or StaEl(Z, 1, MainMod.X) > 0 Then
                                            If WSEl > StaEl(Z, 1, MainMod.X) And Z > 0 Then
                                                If WSEl <= StaEl(Z - 1, 1, MainMod.X) Then
                                                    DSta = StaEl(Z, 0, MainMod.X) - StaEl(Z - 1, 0, MainMod.X)
                                                    DSta *= WSEl - StaEl(Z, 1, MainMod.X)
                                                    DSta /= Math.Abs(StaEl(Z, 1, MainMod.X) - StaEl(Z - 1, 1, MainMod.X))
                                                    WSSta = StaEl(Z, 0, MainMod.X) - DSta
                                                    ' The clamp applies to K1 and K2 only (K < 3), and
                                                    ' only when StaAbL is positive and the water is not
                                                    ' above the low chord. K3 keeps the free edge on the
                                                    ' same face.
                                                    If WSSta < StaAbL(MainMod.X) - AbutOff And WSEl <= LCrdEl(MainMod.X) And StaAbL(MainMod.X) > 0 And K < 3 Then WSSta = StaAbL(MainMod.X) - AbutOff
                                                    Exit For
                                                End If
                                                WSSta = StaEl(Z, 0, MainMod.X)
                                                If WSSta < StaAbL(MainMod.X) - AbutOff And WSEl <= LCrdEl(MainMod.X) And StaAbL(MainMod.X) > 0 And K < 3 Then WSSta = StaAbL(MainMod.X) - AbutOff
                                                Exit For
                                            End If
                                        End If
                                    Next

                                    BrPt3D(K, MainMod.X).X = CDbl(WSSta + CLR - CLSta(MainMod.X))
                                    BrPt3D(K, MainMod.X).Y = CDbl(WSEl)
                                    BrPt3D(K, MainMod.X).Z = RiverSta(MainMod.X) + HD
                                Next

                                For K As Integer = 6 To 8
                                    Select Case K
                                        Case 6, 7
                                            WSEl = HgDn(MainMod.X)
                                            HD = CSng(BrWid(MainMod.X) * 0.5 * -1)
                                        Case 8
                                            WSEl = HgUp(MainMod.X)
                                            HD = CSng(BrWid(MainMod.X) * 0.5)
                                    End Select

                                    WSSta = 0
                                    AbutOff = (WSEl - ABR3DElev(MainMod.X)) * AbutSl(MainMod.X)
                                    For Z = MaxSecPts To 0 Step -1
                                        If StaEl(Z, 0, MainMod.X) > 0 Or StaEl(Z, 1, MainMod.X) > 0 Then
                                            If WSEl > StaEl(Z, 1, MainMod.X) And Z > 0 Then
                                                If WSEl <= StaEl(Z + 1, 1, MainMod.X) Then
                                                    DSta = StaEl(Z + 1, 0, MainMod.X) - StaEl(Z, 0, MainMod.X)
                                                    DSta *= WSEl - StaEl(Z, 1, MainMod.X)
                                                    DSta /= Math.Abs(StaEl(Z + 1, 1, MainMod.X) - StaEl(Z, 1, MainMod.X))
                                                    WSSta = StaEl(Z, 0, MainMod.X) + DSta
                                                    ' On the right, only K7 and K8 (K > 6) are clamped
                                                    ' to StaAbR + AbutOff. K6 keeps the free edge on the
                                                    ' downstream face.
                                                    If WSSta >= StaAbR(MainMod.X) + AbutOff And WSEl <= LCrdEl(MainMod.X) And K > 6 Then WSSta = StaAbR(MainMod.X) + AbutOff
                                                    Exit For
                                                End If
                                                WSSta = StaEl(Z, 0, MainMod.X)
                                                If WSSta >= StaAbR(MainMod.X) + AbutOff And WSEl <= LCrdEl(MainMod.X) And K > 6 Then WSSta = StaAbR(MainMod.X) + AbutOff
                                                Exit For
                                            End If
                                        End If
                                    Next

                                    BrPt3D(K, MainMod.X).X = CDbl(WSSta + CLR - CLSta(MainMod.X))
                                    BrPt3D(K, MainMod.X).Y = CDbl(WSEl)
                                    BrPt3D(K, MainMod.X).Z = RiverSta(MainMod.X) + HD
                                Next

                                ' Points 4 and 5 are the left and right water edges of the section
                                ' below. The ring therefore runs: upper-face left, lower-face left
                                ' twice, section below left then right, lower-face right twice,
                                ' upper-face right.
                                BrPt3D(4, MainMod.X) = WSPt3D(1, MainMod.X - 1)
                                BrPt3D(5, MainMod.X) = WSPt3D(2, MainMod.X - 1)

                                For Y = 1 To NumBrPts
                                    Xt = BrPt3D(Y, MainMod.X).X
                                    Yt = BrPt3D(Y, MainMod.X).Y
                                    Zt = BrPt3D(Y, MainMod.X).Z
                                    BrRot(Y, MainMod.X).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                                    BrRot(Y, MainMod.X).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                                Next
                            Else
                                ' When no outline is built at the bridge itself, the section-below
                                ' edges are used at their own station (points 2 and 3) and again
                                ' moved to the -BrWid/2 face (points 1 and 4), forming a flat
                                ' quad.
                                NumBrPts = 4
                                BrPt3D(1, MainMod.X).X = WSPt3D(1, MainMod.X - 1).X
                                BrPt3D(1, MainMod.X).Y = WSPt3D(1, MainMod.X - 1).Y
                                BrPt3D(1, MainMod.X).Z = RiverSta(MainMod.X) - BrWid(MainMod.X) * 0.5
                                BrPt3D(2, MainMod.X) = WSPt3D(1, MainMod.X - 1)
                                BrPt3D(3, MainMod.X) = WSPt3D(2, MainMod.X - 1)
                                BrPt3D(4, MainMod.X).X = WSPt3D(2, MainMod.X - 1).X
                                BrPt3D(4, MainMod.X).Y = WSPt3D(2, MainMod.X - 1).Y
                                BrPt3D(4, MainMod.X).Z = RiverSta(MainMod.X) - BrWid(MainMod.X) * 0.5

                                For Y = 1 To NumBrPts
                                    Xt = BrPt3D(Y, MainMod.X).X
                                    Yt = BrPt3D(Y, MainMod.X).Y
                                    Zt = BrPt3D(Y, MainMod.X).Z
                                    BrRot(Y, MainMod.X).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                                    BrRot(Y, MainMod.X).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                                Next
                            End If

                        Case "Culvert"
                            ' The culvert ring runs: K1 left at HgJ on the +BrWid/2 face, K2 left
                            ' at HgDn on the -BrWid/2 face, then the section below left and right
                            ' (3, 4), then K5 right at HgDn and K6 right at HgJ.
                            NumBrPts = 6

                            For K As Integer = 1 To 2
                                If K = 1 Then
                                    WSEl = HgJ(MainMod.X)
                                    HD = CSng(BrWid(MainMod.X) * 0.5)
                                Else
                                    WSEl = HgDn(MainMod.X)
                                    HD = CSng(BrWid(MainMod.X) * 0.5 * -1)
                                End If

                                For Z = 1 To MaxSecPts
                                    If StaEl(Z, 0, MainMod.X) > 0 Or StaEl(Z, 1, MainMod.X) > 0 Then
                                        If WSEl > StaEl(Z, 1, MainMod.X) And Z > 0 Then
                                            If WSEl <= StaEl(Z - 1, 1, MainMod.X) Then
                                                DSta = StaEl(Z, 0, MainMod.X) - StaEl(Z - 1, 0, MainMod.X)
                                                DSta *= WSEl - StaEl(Z, 1, MainMod.X)
                                                DSta /= Math.Abs(StaEl(Z, 1, MainMod.X) - StaEl(Z - 1, 1, MainMod.X))
                                                WSSta = StaEl(Z, 0, MainMod.X) - DSta
                                                Exit For
                                            End If
                                            WSSta = StaEl(Z, 0, MainMod.X)
                                            Exit For
                                        End If
                                    End If
                                Next

                                BrPt3D(K, MainMod.X).X = CDbl(WSSta + CLR - CLSta(MainMod.X))
                                BrPt3D(K, MainMod.X).Y = CDbl(WSEl)
                                BrPt3D(K, MainMod.X).Z = RiverSta(MainMod.X) + HD
                            Next

                            WSSta = 0
                            For K As Integer = 5 To 6
                                If K = 6 Then
                                    WSEl = HgJ(MainMod.X)
                                    HD = CSng(BrWid(MainMod.X) * 0.5)
                                Else
                                    WSEl = HgDn(MainMod.X)
                                    HD = CSng(BrWid(MainMod.X) * 0.5 * -1)
                                End If

                                For Z = MaxSecPts To 0 Step -1
                                    If StaEl(Z, 0, MainMod.X) > 0 Or StaEl(Z, 1, MainMod.X) > 0 Then
                                        If WSEl > StaEl(Z, 1, MainMod.X) And Z > 0 Then
                                            If WSEl <= StaEl(Z + 1, 1, MainMod.X) Then
                                                DSta = StaEl(Z + 1, 0, MainMod.X) - StaEl(Z, 0, MainMod.X)
                                                DSta *= WSEl - StaEl(Z, 1, MainMod.X)
                                                DSta /= Math.Abs(StaEl(Z + 1, 1, MainMod.X) - StaEl(Z, 1, MainMod.X))
                                                WSSta = StaEl(Z, 0, MainMod.X) + DSta
                                                Exit For
                                            End If
                                            WSSta = StaEl(Z, 0, MainMod.X)
                                            Exit For
                                        End If
                                    End If
                                Next

                                BrPt3D(K, MainMod.X).X = CDbl(WSSta + CLR - CLSta(MainMod.X))
                                BrPt3D(K, MainMod.X).Y = CDbl(WSEl)
                                BrPt3D(K, MainMod.X).Z = RiverSta(MainMod.X) + HD
                            Next

                            ' These are the section-below water edges, placed between the two left
                            ' points and the two right points of the ring.
                            BrPt3D(3, MainMod.X) = WSPt3D(1, MainMod.X - 1)
                            BrPt3D(4, MainMod.X) = WSPt3D(2, MainMod.X - 1)

                            For Y = 1 To NumBrPts
                                Xt = BrPt3D(Y, MainMod.X).X
                                Yt = BrPt3D(Y, MainMod.X).Y
                                Zt = BrPt3D(Y, MainMod.X).Z
                                BrRot(Y, MainMod.X).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                                BrRot(Y, MainMod.X).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                            Next
                    End Select
                Next

                ' Draw the water surface, reach by reach, going downstream
                Dim WSPath As New Path
                ' Water is drawn as one polygon for each run of channel sections, from SecUp down
                ' to SecDn. A run ends at a structure or an ineffective-flow section, and that
                ' section is handled before the next run starts.
                Dim SecUp As Integer = EndSec3D
                Dim SecDn As Integer = StartSec3D

                ' The top section's ineffective area goes in before any water, so the water covers
                ' it.
                If InEffLB(EndSec3D) Or InEffRB(EndSec3D) Then PlotIneffArea3D(EndSec3D, False)

                Do
                    ' Scans down for the first section whose neighbour below is not a channel or
                    ' has ineffective flow. With range 1..10 and a bridge at 6, the scan stops at
                    ' X = 7 and SecDn becomes 6. If the scan never exits, the counter ends one
                    ' below SecDn and the clamp returns SecDn to StartSec3D.
                    For MainMod.X = SecUp To SecDn Step -1
                        If SectionType(MainMod.X - 1) <> "Channel" Then Exit For
                        If InEffLB(MainMod.X - 1) Or InEffRB(MainMod.X - 1) Then Exit For
                    Next

                    SecDn = MainMod.X - 1
                    If SecDn < StartSec3D Then SecDn = StartSec3D

                    WSPath = New Path
                    WSPath.Stroke = HGLBrush
                    WSPath.StrokeThickness = 0
                    WSPath.Fill = HGLBrush
                    WSPath.Opacity = 0.7
                    WSPath.ToolTip = "Water Surface, " & ProfileName
                    ' The water ignores hit tests, so clicks reach the section shapes beneath it.
                    WSPath.IsHitTestVisible = False

                    sData = ""
                    X1 = XCanvas3D(WSRot(1, SecUp).X)
                    Y1 = YCanvas3D(WSRot(1, SecUp).Y)
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    ' A jump at the top section adds its left points right after the starting
                    ' corner.
                    If Jump(SecUp) And Not InEffLB(SecUp) And Not InEffRB(SecUp) Then
                        X2 = XCanvas3D(JmpRot(1, SecUp).X)
                        Y2 = YCanvas3D(JmpRot(1, SecUp).Y)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        X2 = XCanvas3D(JmpRot(2, SecUp).X)
                        Y2 = YCanvas3D(JmpRot(2, SecUp).Y)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    End If

                    ' Left side, going downstream
                    For X = SecUp - 1 To SecDn Step -1
                        ' Going down the left side, a section with a jump contributes its two jump
                        ' points instead of its own water edge. Culverts never do.
                        If Jump(X) And Not InEffLB(X) And Not InEffRB(X) And SectionType(X) <> "Culvert" Then
                            X2 = XCanvas3D(JmpRot(1, X).X)
                            Y2 = YCanvas3D(JmpRot(1, X).Y)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            X2 = XCanvas3D(JmpRot(2, X).X)
                            Y2 = YCanvas3D(JmpRot(2, X).Y)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        Else
                            X2 = XCanvas3D(WSRot(1, X).X)
                            Y2 = YCanvas3D(WSRot(1, X).Y)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        End If
                    Next

                    ' Crosses the downstream end to that section's right water edge.
                    X2 = XCanvas3D(WSRot(2, SecDn).X)
                    Y2 = YCanvas3D(WSRot(2, SecDn).Y)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    ' Right side, going upstream
                    For X = SecDn + 1 To SecUp
                        ' Going up the right side, the jump points 3 and 4 stand in for the
                        ' section's right edge.
                        If Jump(X) And Not InEffLB(X) And Not InEffRB(X) And SectionType(X) <> "Culvert" Then
                            X2 = XCanvas3D(JmpRot(3, X).X)
                            Y2 = YCanvas3D(JmpRot(3, X).Y)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            X2 = XCanvas3D(JmpRot(4, X).X)
                            Y2 = YCanvas3D(JmpRot(4, X).Y)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            ' At the top section, its right edge is added after the jump points,
                            ' because the jump points alone would leave the top right corner out.
                            If X = SecUp Then
                                X2 = XCanvas3D(WSRot(2, X).X)
                                Y2 = YCanvas3D(WSRot(2, X).Y)
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            End If
                        Else
                            X2 = XCanvas3D(WSRot(2, X).X)
                            Y2 = YCanvas3D(WSRot(2, X).Y)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        End If
                    Next

                    ' Returns to the first corner to close the polygon.
                    sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    WSPath.Data = Windows.Media.Geometry.Parse(sData)
                    Canvas3D.Children.Add(WSPath)

                    ' The ineffective area of the section just above the run's end is drawn after
                    ' the water (passing True), so it sits on top.
                    If InEffLB(SecDn + 1) Or InEffRB(SecDn + 1) Then PlotIneffArea3D(SecDn + 1, True)

                    If SecDn < StartSec3D Then Exit Do

                    ' The section type that ended the run decides what is drawn next and where the
                    ' next run begins.
                    Select Case SectionType(SecDn)
                        Case "Channel"
                            ' A channel that ended the run only through ineffective flow gets its
                            ' area drawn, and the next run starts at that same section.
                            PlotIneffArea3D(SecDn, False)
                            SecUp = SecDn
                            SecDn = StartSec3D

                        Case "Bridge"
                            PlotBridgeSec3D(SecDn)
                            ' NumBrPts still holds the count from the last structure built above,
                            ' so it is set again for this bridge.
                            If HgDn(SecDn) < LCrdEl(SecDn) Or HgDn(SecDn) > HCrdEl(SecDn) Or QOT(SecDn) > 0 Then NumBrPts = 8 Else NumBrPts = 4

                            ' The abutment outline is built from row 1 of PlotAbutL3D and closed
                            ' back to its first point. The path is declared As Object, so its
                            ' members are resolved at run time.
                            If StaAbL(SecDn) > 0 Then
                                Y = 1
                                Dim AbutLPath As Object = New Path
                                AbutLPath.Stroke = Brushes.DarkGray
                                AbutLPath.StrokeThickness = 1
                                AbutLPath.Fill = AbutBrush
                                X1 = XCanvas3D(PlotAbutL3D(1, Y).X)
                                Y1 = YCanvas3D(PlotAbutL3D(1, Y).Y)
                                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                For MainMod.X = 2 To UBound(PlotAbutL3D, 1)
                                    X2 = XCanvas3D(PlotAbutL3D(MainMod.X, Y).X)
                                    Y2 = YCanvas3D(PlotAbutL3D(MainMod.X, Y).Y)
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                Next
                                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                AbutLPath.Data = Windows.Media.Geometry.Parse(sData)
                                Canvas3D.Children.Add(AbutLPath)
                            End If

                            If StaAbR(SecDn) < FindMaxSta(SecDn) Then
                                Y = 1
                                Dim AbutRPath As Object = New Path
                                AbutRPath.Stroke = Brushes.DarkGray
                                AbutRPath.StrokeThickness = 1
                                AbutRPath.Fill = AbutBrush
                                X1 = XCanvas3D(PlotAbutR3D(1, Y).X)
                                Y1 = YCanvas3D(PlotAbutR3D(1, Y).Y)
                                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                For MainMod.X = 2 To UBound(PlotAbutR3D, 1)
                                    X2 = XCanvas3D(PlotAbutR3D(MainMod.X, Y).X)
                                    Y2 = YCanvas3D(PlotAbutR3D(MainMod.X, Y).Y)
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                Next
                                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                AbutRPath.Data = Windows.Media.Geometry.Parse(sData)
                                Canvas3D.Children.Add(AbutRPath)
                            End If

                            PlotBridgePier3D(SecDn, 2)

                            ' When the water sits between the chords, the lower pier and the deck
                            ' are drawn first and the full water outline is laid over them.
                            If HgDn(SecDn) > LCrdEl(SecDn) And HgUp(SecDn) < HCrdEl(SecDn) Then
                                PlotBridgePier3D(SecDn, 1)
                                PlotBridgeDeck3D(SecDn)

                                WSPath = New Path
                                WSPath.Stroke = HGLBrush
                                WSPath.StrokeThickness = 0
                                WSPath.Fill = HGLBrush
                                WSPath.Opacity = 0.7
                                WSPath.ToolTip = "Water Surface, " & ProfileName
                                sData = ""
                                X1 = XCanvas3D(BrRot(1, SecDn).X)
                                Y1 = YCanvas3D(BrRot(1, SecDn).Y)
                                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                For MainMod.X = 2 To NumBrPts
                                    X2 = XCanvas3D(BrRot(MainMod.X, SecDn).X)
                                    Y2 = YCanvas3D(BrRot(MainMod.X, SecDn).Y)
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                Next
                                WSPath.Data = Windows.Media.Geometry.Parse(sData)
                                Canvas3D.Children.Add(WSPath)

                            ElseIf HgDn(SecDn) < LCrdEl(SecDn) And QOT(SecDn) = 0 Then
                                ' When the downstream water is below the low chord with no
                                ' overflow, layers are added in order: the upper-face strip
                                ' (points 1, 2, 7, 8), then pier 1 and the abutments, then the
                                ' lower piece (3 to 6), then the deck. Each layer covers the one
                                ' before.
                                WSPath = New Path
                                WSPath.Stroke = HGLBrush
                                WSPath.StrokeThickness = 0
                                WSPath.Fill = HGLBrush
                                WSPath.Opacity = 0.7
                                WSPath.ToolTip = "Water Surface, " & ProfileName
                                sData = ""
                                X1 = XCanvas3D(BrRot(1, SecDn).X)
                                Y1 = YCanvas3D(BrRot(1, SecDn).Y)
                                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                X2 = XCanvas3D(BrRot(2, SecDn).X)
                                Y2 = YCanvas3D(BrRot(2, SecDn).Y)
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                X2 = XCanvas3D(BrRot(7, SecDn).X)
                                Y2 = YCanvas3D(BrRot(7, SecDn).Y)
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                X2 = XCanvas3D(BrRot(8, SecDn).X)
                                Y2 = YCanvas3D(BrRot(8, SecDn).Y)
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                WSPath.Data = Windows.Media.Geometry.Parse(sData)
                                Canvas3D.Children.Add(WSPath)

                                PlotBridgePier3D(SecDn, 1)

                                If StaAbL(SecDn) > 0 Then
                                    Y = 1
                                    Dim AbutLPath As Object = New Path
                                    AbutLPath.Stroke = Brushes.DarkGray
                                    AbutLPath.StrokeThickness = 1
                                    AbutLPath.Fill = AbutBrush
                                    X1 = XCanvas3D(PlotAbutL3D(1, Y).X)
                                    Y1 = YCanvas3D(PlotAbutL3D(1, Y).Y)
                                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                    For MainMod.X = 2 To UBound(PlotAbutL3D, 1)
                                        X2 = XCanvas3D(PlotAbutL3D(MainMod.X, Y).X)
                                        Y2 = YCanvas3D(PlotAbutL3D(MainMod.X, Y).Y)
                                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                    Next
                                    sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                    AbutLPath.Data = Windows.Media.Geometry.Parse(sData)
                                    Canvas3D.Children.Add(AbutLPath)
                                End If

                                If StaAbR(SecDn) < FindMaxSta(SecDn) Then
                                    Y = 1
                                    Dim AbutRPath As Object = New Path
                                    AbutRPath.Stroke = Brushes.DarkGray
                                    AbutRPath.StrokeThickness = 1
                                    AbutRPath.Fill = AbutBrush
                                    X1 = XCanvas3D(PlotAbutR3D(1, Y).X)
                                    Y1 = YCanvas3D(PlotAbutR3D(1, Y).Y)
                                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                    For MainMod.X = 2 To UBound(PlotAbutR3D, 1)
                                        X2 = XCanvas3D(PlotAbutR3D(MainMod.X, Y).X)
                                        Y2 = YCanvas3D(PlotAbutR3D(MainMod.X, Y).Y)
                                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                    Next
                                    sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                    AbutRPath.Data = Windows.Media.Geometry.Parse(sData)
                                    Canvas3D.Children.Add(AbutRPath)
                                End If

                                WSPath = New Path
                                WSPath.Stroke = HGLBrush
                                WSPath.StrokeThickness = 0
                                WSPath.Fill = HGLBrush
                                WSPath.Opacity = 0.7
                                WSPath.ToolTip = "Water Surface, " & ProfileName
                                sData = ""
                                X1 = XCanvas3D(BrRot(3, SecDn).X)
                                Y1 = YCanvas3D(BrRot(3, SecDn).Y)
                                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                X2 = XCanvas3D(BrRot(4, SecDn).X)
                                Y2 = YCanvas3D(BrRot(4, SecDn).Y)
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                X2 = XCanvas3D(BrRot(5, SecDn).X)
                                Y2 = YCanvas3D(BrRot(5, SecDn).Y)
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                X2 = XCanvas3D(BrRot(6, SecDn).X)
                                Y2 = YCanvas3D(BrRot(6, SecDn).Y)
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                WSPath.Data = Windows.Media.Geometry.Parse(sData)
                                Canvas3D.Children.Add(WSPath)

                                PlotBridgeDeck3D(SecDn)

                            ElseIf QOT(SecDn) > 0 Then
                                ' With overflow, the pier and deck are drawn first and the full
                                ' water outline goes over them.
                                PlotBridgePier3D(SecDn, 1)
                                PlotBridgeDeck3D(SecDn)

                                WSPath = New Path
                                WSPath.Stroke = HGLBrush
                                WSPath.StrokeThickness = 0
                                WSPath.Fill = HGLBrush
                                WSPath.Opacity = 0.7
                                WSPath.ToolTip = "Water Surface, " & ProfileName
                                sData = ""
                                X1 = XCanvas3D(BrRot(1, SecDn).X)
                                Y1 = YCanvas3D(BrRot(1, SecDn).Y)
                                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                For Y = 2 To NumBrPts
                                    X2 = XCanvas3D(BrRot(Y, SecDn).X)
                                    Y2 = YCanvas3D(BrRot(Y, SecDn).Y)
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                Next
                                WSPath.Data = Windows.Media.Geometry.Parse(sData)
                                Canvas3D.Children.Add(WSPath)
                            End If

                            ' The next run starts one section below the bridge.
                            SecUp = SecDn - 1
                            SecDn = StartSec3D

                        Case "Culvert"
                            PlotCulvert3D(SecDn)

                            WSPath = New Path
                            WSPath.Stroke = HGLBrush
                            WSPath.StrokeThickness = 0
                            WSPath.Fill = HGLBrush
                            WSPath.Opacity = 0.7
                            WSPath.ToolTip = "Water Surface, " & ProfileName

                            Dim PtFrom, PtTo As Integer
                            ' With QOT positive, all six points are used. Otherwise the
                            ' upstream-face points 1 and 6 at HgJ are left out.
                            If QOT(SecDn) > 0 Then
                                PtFrom = 1
                                PtTo = 6
                            Else
                                PtFrom = 2
                                PtTo = 5
                            End If

                            X1 = XCanvas3D(BrRot(PtFrom, SecDn).X)
                            Y1 = YCanvas3D(BrRot(PtFrom, SecDn).Y)
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            ' This loop also counts with MainMod.X.
                            For MainMod.X = PtFrom + 1 To PtTo
                                X2 = XCanvas3D(BrRot(MainMod.X, SecDn).X)
                                Y2 = YCanvas3D(BrRot(MainMod.X, SecDn).Y)
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Next
                            WSPath.Data = Windows.Media.Geometry.Parse(sData)
                            Canvas3D.Children.Add(WSPath)

                            ' The next run starts one section below the culvert.
                            SecUp = SecDn - 1
                            SecDn = StartSec3D

                        Case "Weir"
                            PlotWeir3D(SecDn)
                            ' After a weir, the next run starts at the weir section itself.
                            SecUp = SecDn
                            SecDn = StartSec3D
                    End Select
                Loop While SecDn < SecUp
            End If

        Catch ex As Exception
            ' The exception message is shown, and the Exit Sub skips the legend.
            Msg = "Oops! Something went wrong." & vbCrLf & vbCrLf & String.Format("Error: {0}", ex.Message)
            MessageBox.Show(Msg, "Plot 3D Model View", MessageBoxButton.OK)
            Exit Sub
        End Try

        ' The legend is drawn only after every shape has been added without error.
        PlotLegend3D()

    End Sub
End Class
