' Draws one culvert crossing, selected by SNo, as a perspective picture on Canvas3D. It builds 3D
' points, projects them from the viewpoint (Xu, Yu, Zu) onto the plane Z = 0, maps them to the
' canvas and adds them as WPF Path shapes. The section profile in StaEl is clipped at elevation
' HCrdEl into an outline, which is copied to two faces at RiverSta ± BrWid/2. The Nb culvert
' openings (circles, boxes or half-ellipses) are drawn on the face at the smaller Z, and strips
' are laid across the top between the outline's end points. Later shapes paint over earlier ones,
' so the order of the Children.Add calls decides what is visible. X, Y, X1, Y1, X2, Y2, Xt, Yt, Zt
' and sData are not declared in this method, so they are shared state that it overwrites; any
' exception ends the method silently and keeps the shapes already added.
Option Strict Off
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports System.Windows.Shapes
Imports System.Deployment.Application
Imports System.Windows.Threading
Imports System.Data.OleDb
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' SNo selects the section in every per-section array read here, while CLSta is also read at
    ''' the fixed index 1 as the common x reference for all sections. Nothing is returned: the
    ''' result is the set of Path shapes appended to Canvas3D.
    ''' </summary>
    Private Sub PlotCulvert3D(ByVal SNo As Integer)
        Try
            Dim TopFound, BotFound As Boolean
            ' Outline points of the clipped section. The first index counts stored points from 1,
            ' so slot 0 stays unused. The second index is 1 for the face at RiverSta − BrWid/2 and
            ' 2 for the face at RiverSta + BrWid/2.
            Dim P(MaxSecPts, 2) As Point3D
            Dim i As Integer
            Dim xShift As Single
            Dim xmax As Single
            Dim ytop, s, xtop, xb1, yb1 As Single
            Dim Pta(,) As System.Windows.Point
            Dim P1 As Path
            Dim xr, xw, X0, rx, ry As Single
            Dim iC As Integer
            Dim xp(), yp() As Single
            Dim Wt, W2 As Single
            Dim nEl1() As Point3D
            Dim Pt() As System.Windows.Point
            Dim PrevPt(,) As System.Windows.Point
            Dim cPath As Path
            Dim ptf As Path
            Dim PL2 As Path
            Dim yb, ybt, xrt, cRad As Single
            Dim dj, dk As Integer

            i = 0
            ' Every x taken from StaEl or CLStaCulv is shifted by CLSta(1) − CLSta(SNo), so each
            ' section is drawn relative to the first section's CLSta value.
            xShift = CLSta(1)
            xmax = 0
            For X = 1 To MaxSecPts
                If StaEl(X, 1, SNo) > xmax Then
                    xmax = StaEl(X, 1, SNo)
                End If
            Next X
            ' xb1 and yb1 start at 0 and are set only by a crossing or by a point at or below
            ' ytop. The store step further down therefore skips the leading points that lie above
            ' ytop.
            xb1 = 0
            yb1 = 0
            ytop = HCrdEl(SNo)

            'Establish Bridge Topwidth Upper Coord
            For X = 1 To MaxSecPts
                ' Entries whose station and elevation are both zero or negative are skipped, so
                ' zero-filled slots past the end of the section add nothing.
                If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                    ' Falling crossing: this point is below ytop and the previous one is at or
                    ' above it, so the x where the profile passes ytop is interpolated back from
                    ' this point. Example: previous (10, 105), this (20, 95) and ytop 100 give s =
                    ' 10 × 5 / 10 = 5 and xb1 = 15. For X = 1 the previous point is slot 0 of
                    ' StaEl.
                    If ytop > StaEl(X, 1, SNo) And X > 0 Then
                        If ytop <= StaEl(X - 1, 1, SNo) Then
                            s = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                            s = s * (ytop - StaEl(X, 1, SNo))
                            s = s / Math.Abs(StaEl(X, 1, SNo) - StaEl(X - 1, 1, SNo))
                            yb1 = ytop
                            xb1 = StaEl(X, 0, SNo) - s
                            TopFound = True
                        Else
                            ' This point and the previous one are both below ytop, so the section
                            ' point itself is stored.
                            yb1 = StaEl(X, 1, SNo)
                            xb1 = StaEl(X, 0, SNo)
                            If yb1 = ytop Then
                                TopFound = True
                            End If
                        End If
                    ElseIf ytop <= StaEl(X, 1, SNo) And X > 1 And ytop > StaEl(X - 1, 1, SNo) Then
                        If ytop < StaEl(X, 1, SNo) Then
                            ' Interpolated forward from the previous point. Example: previous (40,
                            ' 95), this (50, 105) and ytop 100 give s = 10 × 5 / 10 = 5 and xb1 =
                            ' 45.
                            s = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                            s = s * (ytop - StaEl(X - 1, 1, SNo))
                            s = s / (StaEl(X, 1, SNo) - StaEl(X - 1, 1, SNo))
                            yb1 = ytop
                            xb1 = StaEl(X - 1, 0, SNo) + s
                            BotFound = True
                        Else
                            ' The point lies exactly on ytop, so it is itself the closing point
                            ' and needs no interpolation.
                            yb1 = StaEl(X, 1, SNo)
                            xb1 = StaEl(X, 0, SNo)
                            BotFound = True
                        End If
                    ElseIf ytop = StaEl(X, 1, SNo) Then
                        ' Reached only when this point equals ytop and the rising-crossing test
                        ' did not match, for example a first entry sitting on ytop. It opens the
                        ' outline the same way a falling crossing does.
                        yb1 = StaEl(X, 1, SNo)
                        xb1 = StaEl(X, 0, SNo)
                        TopFound = True
                    End If

                    If xb1 > 0 Or yb1 > 0 Then
                        'Draw Top width
                        If TopFound = True Then
                            ' X1 and Y1 keep the top crossing.
                            X1 = xb1
                            Y1 = yb1
                            ' The crossing takes its own slot. xb1 and yb1 are then reset to the
                            ' section point, so the store below adds that point right after the
                            ' crossing.
                            i = i + 1
                            P(i, 1).X = xb1
                            P(i, 1).Y = yb1
                            xtop = xb1
                            yb1 = StaEl(X, 1, SNo)
                            xb1 = StaEl(X, 0, SNo)
                            TopFound = False
                        End If

                        ' X2 and Y2 keep the last stored point, which the vertical end after the
                        ' loop reuses when no rising crossing is met.
                        X2 = xb1
                        Y2 = yb1
                        i = i + 1
                        P(i, 1).X = xb1
                        P(i, 1).Y = yb1

                        ' Only the first dip below ytop is outlined; any later dip in the section
                        ' is ignored.
                        If BotFound = True Then
                            Exit For
                        End If
                    End If
                End If
            Next X
            ' If there is no rising crossing, close with a point above the last stored one at the
            ' road elevation ytop. This gives the outline a vertical end.
            If BotFound = False And i > 0 Then
                i = i + 1
                P(i, 1).X = X2
                P(i, 1).Y = ytop
            End If

            For X = 1 To i
                ' Example: with CLSta(1) = 500 and CLSta(SNo) = 520, a point at station 530
                ' becomes 510.
                P(X, 1).X = P(X, 1).X + xShift - CLSta(SNo)
            Next X
            For X = 1 To i
                ' Face 1 sits at RiverSta − BrWid/2 and face 2 at RiverSta + BrWid/2, with the
                ' same X and Y on both. Example: RiverSta 1000 and BrWid 40 give Z = 980 and 1020.
                P(X, 1).Z = RiverSta(SNo) - BrWid(SNo) * 0.5
                P(X, 2).X = P(X, 1).X
                P(X, 2).Y = P(X, 1).Y
                P(X, 2).Z = RiverSta(SNo) + BrWid(SNo) * 0.5
            Next X

            ReDim Pta(i, 2)

            For X = 1 To i
                For Y = 1 To 2
                    Xt = P(X, Y).X
                    Yt = P(X, Y).Y
                    Zt = P(X, Y).Z
                    ' Central projection from the viewpoint (Xu, Yu, Zu) onto the plane Z = 0: the
                    ' line from the viewpoint through the point meets that plane at these
                    ' coordinates. Example: viewpoint (0, 0, −100) and point (10, 5, 100) give X =
                    ' 1000 / 200 = 5 and Y = 500 / 200 = 2.5. A point whose Zt equals Zu has no
                    ' projection, because the divisor is zero.
                    Pta(X, Y).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                    Pta(X, Y).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                Next Y
            Next X

            ' The face at RiverSta + BrWid/2 (Y = 2) is added first, so the face at RiverSta −
            ' BrWid/2, added next, paints over it where they overlap.
            P1 = New Path

            Y = 2
            ' The checkbox chooses between EmbankBrushSec with a dark green stroke and AbutBrush
            ' with a black stroke. Both faces use the same choice.
            If Check3DColor.IsChecked Then
                P1.Stroke = Brushes.DarkGreen
                P1.StrokeThickness = 1.0
                P1.Fill = EmbankBrushSec
            Else
                P1.Stroke = Brushes.Black
                P1.Fill = AbutBrush
                P1.StrokeThickness = 1.0
            End If

            ' XCanvas3D and YCanvas3D turn projected coordinates into canvas coordinates before
            ' they go into the path string.
            X1 = XCanvas3D(Pta(1, Y).X)
            Y1 = YCanvas3D(Pta(1, Y).Y)
            ' Numbers are written with the invariant culture so the decimal separator is a period.
            ' In the path mini-language a comma separates x from y, so a comma decimal separator
            ' would make Geometry.Parse misread or reject the string.
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            For X = 2 To i
                X2 = XCanvas3D(Pta(X, Y).X)
                Y2 = YCanvas3D(Pta(X, Y).Y)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next X

            ' Returning to the first point completes the stroked outline. The fill would close the
            ' figure on its own.
            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            P1.Data = System.Windows.Media.Geometry.Parse(sData)
            Me.Canvas3D.Children.Add(P1)

            ' The same outline, now for the face at RiverSta − BrWid/2, drawn over the other face.
            Y = 1

            P1 = New Path
            If Check3DColor.IsChecked Then
                P1.Stroke = Brushes.DarkGreen
                P1.StrokeThickness = 1.0
                P1.Fill = EmbankBrushSec
            Else
                P1.Stroke = Brushes.Black
                P1.Fill = AbutBrush
                P1.StrokeThickness = 1.0
            End If

            X1 = XCanvas3D(Pta(1, Y).X)
            Y1 = YCanvas3D(Pta(1, Y).Y)
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            For X = 2 To i
                X2 = XCanvas3D(Pta(X, Y).X)
                Y2 = YCanvas3D(Pta(X, Y).Y)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next X

            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            P1.Data = System.Windows.Media.Geometry.Parse(sData)
            Me.Canvas3D.Children.Add(P1)

            ' Opening x positions are measured from this shifted culvert station, which uses the
            ' same CLSta(1) − CLSta(SNo) shift as the outline.
            xr = CLStaCulv(SNo) + xShift - CLSta(SNo)
            xw = 0
            iC = 0
            ReDim xp(iC), yp(iC)
            Wt = 0.8
            ' Runs before any opening path reads CulvWallColor.
            GetCulvWallColor(SNo)
            ' X0 and rx start one step before the first opening because each shape case adds 1
            ' before using them. With Nb = 3, X0 starts at −2 and takes the values −1, 0 and 1, so
            ' circle and arch centres are PSpan × PWT apart around xr. rx starts at −2.5 and takes
            ' −1.5, −0.5 and 0.5 as the left edges of boxes of outer width PSpan × PWT, which
            ' keeps the group centred.
            X0 = Nb(SNo) - 1
            X0 = X0 * -0.5 - 1.0
            ry = Nb(SNo) - 1
            ry = ry * -0.5 - 1.5
            rx = Nb(SNo) - 1
            rx = rx * -0.5 - 1.5

            ' W2 is half the extra size that comes from scaling PRise by PWT: PRise 6 and PWT 1.2
            ' give W2 = 0.6. Every branch yields the same value, and the Box case in the loop
            ' below replaces it with a value based on PSpan.
            Select Case CuShape(SNo)

                Case CulvertShape.Box
                    W2 = PRise(SNo) * (PWT - 1) * 0.5

                Case CulvertShape.Arch, CulvertShape.Pipe
                    W2 = PRise(SNo) * (PWT - 1) * 0.5

                Case Else
                    W2 = PRise(SNo) * (PWT - 1) * 0.5

            End Select

            ' With at least one opening and InlEdge 1, a dark gray rectangle enclosing all
            ' openings is drawn on the face at RiverSta − BrWid/2. It is added before the
            ' openings, so they paint over it.
            If Nb(SNo) > 0 And InlEdge(SNo) = 1 Then
                Dim Pse(4) As Point3D

                ' The half-width covers Nb openings of PSpan × PWT plus 3 × W2. Example: Nb 2,
                ' PSpan 4, PWT 1.25 and PRise 3 give W2 = 0.375 and x from −6.125 to 6.125 about
                ' xr. The top is then at InvD + 4.125 and the bottom at InvD − 0.75.
                X1 = 0 - Nb(SNo) * 0.5 * (PSpan(SNo) * PWT) - 3 * W2
                Y1 = InvD(SNo) + PRise(SNo) + 3 * W2
                Pse(1).X = X1 + xr
                Pse(1).Y = Y1
                X2 = 0 + Nb(SNo) * 0.5 * (PSpan(SNo) * PWT) + 3 * W2
                Y2 = Y1
                Pse(2).X = X2 + xr
                Pse(2).Y = Y2
                Y2 = InvD(SNo) - 2 * W2
                Pse(3).X = X2 + xr
                Pse(3).Y = Y2
                X2 = X1
                Pse(4).X = X2 + xr
                Pse(4).Y = Y2

                For X = 1 To 4
                    Pse(X).Z = RiverSta(SNo) - BrWid(SNo) * 0.5
                Next X

                ' Pt is reused as the list of projected 2D points; index 0 is not used for this
                ' rectangle.
                ReDim Pt(4)

                For X = 1 To 4
                    Xt = Pse(X).X
                    Yt = Pse(X).Y
                    Zt = Pse(X).Z
                    Pt(X).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                    Pt(X).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                Next X

                PL2 = New Path
                PL2.Fill = Brushes.DarkGray
                PL2.Stroke = Brushes.DarkGray
                PL2.StrokeThickness = 1.0
                X1 = XCanvas3D(Pt(1).X)
                Y1 = YCanvas3D(Pt(1).Y)
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                For X = 2 To 4
                    X2 = XCanvas3D(Pt(X).X)
                    Y2 = YCanvas3D(Pt(X).Y)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Next X

                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                PL2.Data = Geometry.Parse(sData)
                Me.Canvas3D.Children.Add(PL2)
            End If

            ' Y counts openings but is not read inside the loop. Each position comes from the
            ' running X0 or rx, so openings are laid out by increasing x whatever the loop
            ' direction.
            For Y = Nb(SNo) To 1 Step -1
                Select Case CuShape(SNo)

                    Case CulvertShape.Circle
                        ' The circle is sampled at 40 equal angle steps of 9° each.
                        iC = 40
                        ReDim xp(iC), yp(iC)
                        X0 = X0 + 1
                        xw = (PSpan(SNo) * PWT * X0)
                        yb = InvD(SNo) - W2
                        ' The outer ring has radius PRise/2 + W2 and centre height yb + cRad =
                        ' InvD + PRise/2. The inner ring below uses the same centre, so the two
                        ' are concentric.
                        cRad = PRise(SNo) * 0.5 + W2

                        'Circle Shaped Culvert
                        X = -1
                        ' Rounding in the accumulated step decides whether the final angle 2π is
                        ' reached. The guard below keeps X within the arrays in either case.
                        For AngX As Double = 0 To 2 * Math.PI Step 2 * Math.PI / iC
                            X = X + 1
                            If X <= iC Then
                                xp(X) = CSng(cRad * Math.Cos(AngX) + xw)
                                yp(X) = CSng(cRad * Math.Sin(AngX) + yb + cRad)
                            End If
                        Next AngX

                        ' ReDim clears every Z to 0, so each Z that the projection uses must be
                        ' set below.
                        ReDim nEl1(iC)

                        X1 = xp(0) + xr
                        Y1 = yp(0)
                        nEl1(0).X = X1
                        nEl1(0).Y = Y1

                        For X = 1 To iC
                            X1 = xp(X) + xr
                            Y1 = yp(X)
                            nEl1(X).X = X1
                            nEl1(X).Y = Y1
                        Next X

                        If InlEdge(SNo) = 2 Then

                            Dim dL As Single

                            ' dL = PRise / 20. Points 10 (top, 90°) through 30 (bottom, 270°) move
                            ' toward smaller Z by 0 to 20 × dL, so the bottom stands PRise out
                            ' from the face. Example: PRise 4 gives dL = 0.2, the leftmost point
                            ' 20 sits 2.0 out and the bottom point sits 4.0 out.
                            dL = PRise(SNo) * 1 / (iC * 0.5)
                            dj = -1
                            For X = 10 To 30
                                dj = dj + 1
                                nEl1(X).Z = RiverSta(SNo) - BrWid(SNo) * 0.5 - (dL * dj)
                            Next X

                            dj = -1
                            ' The right half runs from point 9 down through 0 and then wraps to
                            ' 39..31 via iC + X, getting offsets of 0 to 18 × dL. Point iC is not
                            ' assigned here.
                            For X = 9 To -9 Step -1
                                If X >= 0 Then
                                    dk = X
                                Else
                                    dk = iC + X
                                End If
                                dj = dj + 1
                                nEl1(dk).Z = RiverSta(SNo) - BrWid(SNo) * 0.5 - (dL * dj)
                            Next X

                        Else

                            For X = 0 To iC
                                ' Without InlEdge 2, the ring lies flat on the face at RiverSta −
                                ' BrWid/2.
                                nEl1(X).Z = RiverSta(SNo) - BrWid(SNo) * 0.5
                            Next X

                        End If

                        ReDim Pt(iC)

                        For X = 0 To iC
                            Xt = nEl1(X).X
                            Yt = nEl1(X).Y
                            Zt = nEl1(X).Z
                            Pt(X).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                            Pt(X).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                        Next X

                        cPath = New Path
                        cPath.Fill = CulvWallColor
                        cPath.Stroke = CulvWallColor
                        cPath.StrokeThickness = 0.0

                        ' InlEdge 1 replaces the wall colour with a dark gray fill and a dashed
                        ' edge in PavementColor.
                        If InlEdge(SNo) = 1 Then
                            cPath.Fill = Brushes.DarkGray
                            cPath.StrokeDashArray = LineDashArray
                            cPath.Stroke = PavementColor
                            cPath.StrokeThickness = 0.75
                        End If

                        X1 = XCanvas3D(Pt(0).X)
                        Y1 = YCanvas3D(Pt(0).Y)
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                        ' Point iC repeats point 0 at angle 2π and is left out. In the InlEdge 2
                        ' case its Z would still be the 0 from ReDim. The fill closes the open
                        ' figure on its own.
                        For X = 1 To iC - 1
                            X2 = XCanvas3D(Pt(X).X)
                            Y2 = YCanvas3D(Pt(X).Y)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        Next X

                        cPath.Data = System.Windows.Media.Geometry.Parse(sData)
                        Me.Canvas3D.Children.Add(cPath)

                        ' Inner ring: same centre, radius PRise/2, painted light gray over the
                        ' outer ring. Only a band of width W2 keeps the wall colour.
                        yb = InvD(SNo)
                        cRad = PRise(SNo) * 0.5

                        X = -1
                        For AngX As Double = 0 To 2 * Math.PI Step 2 * Math.PI / iC
                            X = X + 1
                            If X <= iC Then
                                xp(X) = CSng(cRad * Math.Cos(AngX) + xw)
                                yp(X) = CSng(cRad * Math.Sin(AngX) + yb + cRad)
                            End If
                        Next AngX

                        ReDim nEl1(iC)
                        X1 = xp(0) + xr
                        Y1 = yp(0)
                        nEl1(0).X = X1
                        nEl1(0).Y = Y1

                        For X = 1 To iC
                            X1 = xp(X) + xr
                            Y1 = yp(X)
                            nEl1(X).X = X1
                            nEl1(X).Y = Y1
                        Next X
                        ' The inner ring gets the same Z treatment as the outer one, so both edges
                        ' tilt together.
                        If InlEdge(SNo) = 2 Then
                            Dim dL As Single

                            dL = PRise(SNo) * 1 / (iC * 0.5)
                            dj = -1
                            For X = 10 To 30
                                dj = dj + 1
                                nEl1(X).Z = RiverSta(SNo) - BrWid(SNo) * 0.5 - (dL * dj)
                            Next X

                            dj = -1
                            For X = 9 To -9 Step -1
                                If X >= 0 Then
                                    dk = X
                                Else
                                    dk = iC + X
                                End If
                                dj = dj + 1
                                nEl1(dk).Z = RiverSta(SNo) - BrWid(SNo) * 0.5 - (dL * dj)
                            Next X

                        Else

                            For X = 0 To iC
                                nEl1(X).Z = RiverSta(SNo) - BrWid(SNo) * 0.5
                            Next X

                        End If

                        ReDim Pt(iC)

                        For X = 0 To iC
                            Xt = nEl1(X).X
                            Yt = nEl1(X).Y
                            Zt = nEl1(X).Z
                            Pt(X).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                            Pt(X).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                        Next X

                        cPath = New Path
                        cPath.Fill = Brushes.LightGray
                        cPath.Stroke = Brushes.LightGray
                        cPath.StrokeThickness = 0.0
                        X1 = XCanvas3D(Pt(0).X)
                        Y1 = YCanvas3D(Pt(0).Y)
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                        For X = 1 To iC - 1
                            X2 = XCanvas3D(Pt(X).X)
                            Y2 = YCanvas3D(Pt(X).Y)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        Next X

                        cPath.Data = System.Windows.Media.Geometry.Parse(sData)
                        Me.Canvas3D.Children.Add(cPath)

                    Case CulvertShape.Box
                        'Draw Culvert (top surface)
                        iC = 4
                        ReDim xp(iC), yp(iC)
                        ' For boxes, W2 is computed from PSpan instead, and the new value stays in
                        ' W2 for the remaining openings. Example: PSpan 4 and PWT 1.25 give W2 =
                        ' 0.5.
                        W2 = PSpan(SNo) * (PWT - 1) * 0.5
                        rx = rx + 1
                        ' xw is the box's left outer edge. With Nb 1, rx is −0.5 and xw = −2.5, so
                        ' the outer box spans −2.5 to 2.5 about xr.
                        xw = (PSpan(SNo) * PWT * rx)
                        xp(1) = xw
                        ' Corners run top-left, top-right, bottom-right, bottom-left. The outer
                        ' box reaches W2 above InvD + PRise and W2 below InvD.
                        yp(1) = InvD(SNo) + PRise(SNo) + W2
                        xp(2) = xp(1) + PSpan(SNo) + 2 * W2
                        yp(2) = yp(1)
                        xp(3) = xp(2)
                        yp(3) = InvD(SNo) - W2
                        xp(4) = xp(1)
                        yp(4) = yp(3)
                        ReDim nEl1(iC)
                        X1 = xp(1) + xr
                        Y1 = yp(1)
                        nEl1(1).X = X1
                        nEl1(1).Y = Y1

                        For X = 2 To iC
                            X1 = xp(X) + xr
                            Y1 = yp(X)
                            nEl1(X).X = X1
                            nEl1(X).Y = Y1
                        Next X

                        For X = 1 To iC
                            nEl1(X).Z = RiverSta(SNo) - BrWid(SNo) * 0.5
                        Next X

                        ' With iC = 4, dL = PRise / 2. Only the bottom corners 3 and 4 move toward
                        ' smaller Z, which tilts the outline.
                        If InlEdge(SNo) = 2 Then
                            Dim dL As Single

                            dL = PRise(SNo) * 1 / (iC * 0.5)
                            nEl1(3).Z = RiverSta(SNo) - BrWid(SNo) * 0.5 - dL
                            nEl1(4).Z = RiverSta(SNo) - BrWid(SNo) * 0.5 - dL

                        End If

                        ReDim Pt(iC)

                        For X = 1 To iC
                            Xt = nEl1(X).X
                            Yt = nEl1(X).Y
                            Zt = nEl1(X).Z
                            Pt(X).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                            Pt(X).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                        Next X

                        ptf = New Path
                        ptf.Fill = CulvWallColor
                        ptf.Stroke = CulvWallColor
                        ptf.StrokeThickness = 1.0

                        If InlEdge(SNo) = 1 Then
                            ptf.Fill = Brushes.DarkGray
                            ptf.StrokeDashArray = LineDashArray
                            ptf.Stroke = PavementColor
                            ptf.StrokeThickness = 0.75
                        End If

                        X1 = XCanvas3D(Pt(1).X)
                        Y1 = YCanvas3D(Pt(1).Y)
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                        For X = 2 To iC
                            X2 = XCanvas3D(Pt(X).X)
                            Y2 = YCanvas3D(Pt(X).Y)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        Next X

                        ptf.Data = System.Windows.Media.Geometry.Parse(sData)
                        Me.Canvas3D.Children.Add(ptf)

                        'Opening
                        xp(1) = xw + W2
                        ' The opening is inset by W2 on each side and runs from InvD to InvD +
                        ' PRise. With the numbers above it spans x from −2.0 to 2.0 about xr.
                        yp(1) = InvD(SNo) + PRise(SNo)
                        xp(2) = xp(1) + PSpan(SNo)
                        yp(2) = yp(1)
                        xp(3) = xp(2)
                        yp(3) = InvD(SNo)
                        xp(4) = xp(1)
                        yp(4) = InvD(SNo)
                        ReDim nEl1(iC)
                        X1 = xp(1) + xr
                        Y1 = yp(1)
                        nEl1(1).X = X1
                        nEl1(1).Y = Y1

                        For X = 2 To iC
                            X1 = xp(X) + xr
                            Y1 = yp(X)
                            nEl1(X).X = X1
                            nEl1(X).Y = Y1
                        Next X

                        For X = 1 To iC
                            nEl1(X).Z = RiverSta(SNo) - BrWid(SNo) * 0.5
                        Next X

                        If InlEdge(SNo) = 2 Then
                            Dim dL As Single

                            dL = PRise(SNo) * 1 / (iC * 0.5)
                            nEl1(3).Z = RiverSta(SNo) - BrWid(SNo) * 0.5 - dL
                            nEl1(4).Z = RiverSta(SNo) - BrWid(SNo) * 0.5 - dL

                        End If

                        ReDim Pt(iC)

                        For X = 1 To iC
                            Xt = nEl1(X).X
                            Yt = nEl1(X).Y
                            Zt = nEl1(X).Z
                            Pt(X).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                            Pt(X).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                        Next X

                        ptf = New Path
                        ' The light gray opening is drawn after the outer box, which leaves a
                        ' wall-coloured frame W2 wide.
                        ptf.Fill = Brushes.LightGray
                        ptf.Stroke = Brushes.LightGray
                        ptf.StrokeThickness = 1.0
                        X1 = XCanvas3D(Pt(1).X)
                        Y1 = YCanvas3D(Pt(1).Y)
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                        For X = 2 To iC
                            X2 = XCanvas3D(Pt(X).X)
                            Y2 = YCanvas3D(Pt(X).Y)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        Next X

                        ptf.Data = System.Windows.Media.Geometry.Parse(sData)
                        Me.Canvas3D.Children.Add(ptf)

                    ' Arch and Pipe share the same half-ellipse drawing.
                    Case CulvertShape.Arch, CulvertShape.Pipe
                        'UP arch
                        Dim CulvBotRise As Single = 0
                        ' 40 steps over a half turn, 4.5° each.
                        iC = 40
                        ReDim xp(iC), yp(iC)
                        X0 = X0 + 1
                        xw = (PSpan(SNo) * PWT * X0)
                        yb = InvD(SNo) - W2
                        ' CulvBotRise is fixed at 0 here, so adding or subtracting it leaves the
                        ' values unchanged.
                        yb = yb + CulvBotRise
                        ' Outer arch: vertical semi-axis PRise + 2 × W2 rising from base InvD −
                        ' W2, which puts the crown at InvD + PRise + W2. The horizontal semi-axis
                        ' is PSpan/2 + W2 about the centre xw.
                        ybt = PRise(SNo) - CulvBotRise + W2 * 2
                        xrt = PSpan(SNo) * 0.5 + W2

                        X = -1
                        ' Angles 0 to π trace the upper half-ellipse from the right base (point 0)
                        ' over the crown (point 20) to the left base (point 40).
                        For AngX As Double = 0 To Math.PI Step Math.PI / iC
                            X = X + 1
                            If X <= iC Then
                                xp(X) = CSng(xrt * Math.Cos(AngX) + xw)
                                yp(X) = CSng(ybt * Math.Sin(AngX) + yb)
                            End If
                        Next AngX

                        'Top Width
                        ReDim nEl1(iC)
                        X1 = xp(0) + xr
                        Y1 = yp(0)
                        nEl1(0).X = X1
                        nEl1(0).Y = Y1

                        For X = 1 To iC
                            X1 = xp(X) + xr
                            Y1 = yp(X)
                            nEl1(X).X = X1
                            nEl1(X).Y = Y1
                        Next X

                        If InlEdge(SNo) = 2 Then
                            Dim dL As Single

                            ' dL = PRise / 20. Moving out from the crown, points 20..40 shift
                            ' toward smaller Z by 0 to 20 × dL and points 19..0 by 0 to 19 × dL.
                            ' The left base therefore stands PRise out and the right base 0.95 ×
                            ' PRise out.
                            dL = PRise(SNo) * 1 / (iC * 0.5)
                            dj = -1
                            For X = 20 To 40
                                dj = dj + 1
                                nEl1(X).Z = RiverSta(SNo) - BrWid(SNo) * 0.5 - (dL * dj)
                            Next X

                            dj = -1
                            For X = 19 To 0 Step -1
                                dj = dj + 1
                                nEl1(X).Z = RiverSta(SNo) - BrWid(SNo) * 0.5 - (dL * dj)
                            Next X
                        Else
                            For X = 0 To iC
                                nEl1(X).Z = RiverSta(SNo) - BrWid(SNo) * 0.5
                            Next X
                        End If

                        ReDim Pt(iC)

                        For X = 0 To iC
                            Xt = nEl1(X).X
                            Yt = nEl1(X).Y
                            Zt = nEl1(X).Z
                            Pt(X).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                            Pt(X).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                        Next X

                        cPath = New Path
                        cPath.Fill = CulvWallColor
                        cPath.Stroke = CulvWallColor
                        cPath.StrokeThickness = 1.0

                        If InlEdge(SNo) = 1 Then
                            cPath.Fill = Brushes.DarkGray
                            cPath.StrokeDashArray = LineDashArray
                            cPath.Stroke = PavementColor
                            cPath.StrokeThickness = 0.75
                        End If

                        X1 = XCanvas3D(Pt(0).X)
                        Y1 = YCanvas3D(Pt(0).Y)
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                        ' Both base points are included, and the fill closes the half-ellipse
                        ' along the straight base.
                        For X = 1 To iC
                            X2 = XCanvas3D(Pt(X).X)
                            Y2 = YCanvas3D(Pt(X).Y)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        Next X

                        cPath.Data = System.Windows.Media.Geometry.Parse(sData)
                        Me.Canvas3D.Children.Add(cPath)

                        'Bot Width
                        yb = InvD(SNo)
                        ' Inner arch: base at InvD with semi-axes PSpan/2 and PRise, drawn light
                        ' gray over the outer arch.
                        yb = yb + CulvBotRise
                        ybt = PRise(SNo) - CulvBotRise
                        xrt = PSpan(SNo) * 0.5

                        X = -1
                        For AngX As Double = 0 To Math.PI Step Math.PI / iC
                            X = X + 1
                            If X <= iC Then
                                xp(X) = CSng(xrt * Math.Cos(AngX) + xw)
                                yp(X) = CSng(ybt * Math.Sin(AngX) + yb)
                            End If
                        Next AngX

                        ReDim nEl1(iC)
                        X1 = xp(0) + xr
                        Y1 = yp(0)
                        nEl1(0).X = X1
                        nEl1(0).Y = Y1

                        For X = 1 To iC
                            X1 = xp(X) + xr
                            Y1 = yp(X)
                            nEl1(X).X = X1
                            nEl1(X).Y = Y1
                        Next X

                        ' Same Z tilt as the outer arch, so both edges stay aligned.
                        If InlEdge(SNo) = 2 Then
                            Dim dL As Single

                            dL = PRise(SNo) * 1 / (iC * 0.5)
                            dj = -1
                            For X = 20 To 40
                                dj = dj + 1
                                nEl1(X).Z = RiverSta(SNo) - BrWid(SNo) * 0.5 - (dL * dj)
                            Next X

                            dj = -1
                            For X = 19 To 0 Step -1
                                dj = dj + 1
                                nEl1(X).Z = RiverSta(SNo) - BrWid(SNo) * 0.5 - (dL * dj)
                            Next X
                        Else
                            For X = 0 To iC
                                nEl1(X).Z = RiverSta(SNo) - BrWid(SNo) * 0.5
                            Next X
                        End If

                        ReDim Pt(iC)

                        For X = 0 To iC
                            Xt = nEl1(X).X
                            Yt = nEl1(X).Y
                            Zt = nEl1(X).Z
                            Pt(X).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                            Pt(X).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                        Next X

                        cPath = New Path
                        cPath.Fill = Brushes.LightGray
                        cPath.Stroke = Brushes.LightGray
                        cPath.StrokeThickness = 1.0
                        X1 = XCanvas3D(Pt(0).X)
                        Y1 = YCanvas3D(Pt(0).Y)
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                        For X = 1 To iC
                            X2 = XCanvas3D(Pt(X).X)
                            Y2 = YCanvas3D(Pt(X).Y)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        Next X

                        cPath.Data = System.Windows.Media.Geometry.Parse(sData)
                        Me.Canvas3D.Children.Add(cPath)

                End Select

            Next Y

            'Invert
            Dim dLW As Single
            Dim dTW As Single

            ' Four quads are built across the top from the first to the last outline point. dTW
            ' spans 90% of BrWid about RiverSta, and dLW = 1.5 × SIFt is the width of the three
            ' narrow strips.
            dTW = BrWid(SNo) * 0.9
            dLW = 1.5 * SIFt
            ' PPt(corner, strip): corners 1 and 2 sit at the first outline point and corners 3 and
            ' 4 at the last, with the strip's two Z values set below. The quads take the elevation
            ' of those end points, which is ytop when the outline starts at a crossing.
            Dim PPt(4, 4) As Point3D
            PPt(1, 1).X = P(1, 1).X
            PPt(1, 1).Y = P(1, 1).Y
            ' Strip 1 runs from RiverSta − 0.4 × BrWid a further dLW toward the face at RiverSta −
            ' BrWid/2.
            PPt(1, 1).Z = RiverSta(SNo) - BrWid(SNo) * 0.4
            PPt(2, 1).X = P(1, 1).X
            PPt(2, 1).Y = P(1, 1).Y
            PPt(2, 1).Z = RiverSta(SNo) - BrWid(SNo) * 0.4 - dLW
            PPt(3, 1).X = P(i, 1).X
            PPt(3, 1).Y = P(i, 1).Y
            PPt(3, 1).Z = RiverSta(SNo) - BrWid(SNo) * 0.4 - dLW
            PPt(4, 1).X = P(i, 1).X
            PPt(4, 1).Y = P(i, 1).Y
            PPt(4, 1).Z = RiverSta(SNo) - BrWid(SNo) * 0.4

            PPt(1, 2).X = P(1, 1).X
            PPt(1, 2).Y = P(1, 1).Y
            ' Strip 2 is dLW wide and centred on RiverSta.
            PPt(1, 2).Z = RiverSta(SNo) + dLW * 0.5
            PPt(2, 2).X = P(1, 1).X
            PPt(2, 2).Y = P(1, 1).Y
            PPt(2, 2).Z = RiverSta(SNo) - dLW * 0.5
            PPt(3, 2).X = P(i, 1).X
            PPt(3, 2).Y = P(i, 1).Y
            PPt(3, 2).Z = RiverSta(SNo) - dLW * 0.5
            PPt(4, 2).X = P(i, 1).X
            PPt(4, 2).Y = P(i, 1).Y
            PPt(4, 2).Z = RiverSta(SNo) + dLW * 0.5

            PPt(1, 3).X = P(1, 1).X
            PPt(1, 3).Y = P(1, 1).Y
            ' Strip 3 mirrors strip 1 on the other side, from RiverSta + 0.4 × BrWid to dLW beyond
            ' it.
            PPt(1, 3).Z = RiverSta(SNo) + BrWid(SNo) * 0.4
            PPt(2, 3).X = P(1, 1).X
            PPt(2, 3).Y = P(1, 1).Y
            PPt(2, 3).Z = RiverSta(SNo) + BrWid(SNo) * 0.4 + dLW
            PPt(3, 3).X = P(i, 1).X
            PPt(3, 3).Y = P(i, 1).Y
            PPt(3, 3).Z = RiverSta(SNo) + BrWid(SNo) * 0.4 + dLW
            PPt(4, 3).X = P(i, 1).X
            PPt(4, 3).Y = P(i, 1).Y
            PPt(4, 3).Z = RiverSta(SNo) + BrWid(SNo) * 0.4

            PPt(1, 4).X = P(1, 1).X
            PPt(1, 4).Y = P(1, 1).Y
            ' Strip 4 is the widest, dTW centred on RiverSta.
            PPt(1, 4).Z = RiverSta(SNo) + dTW * 0.5
            PPt(2, 4).X = P(1, 1).X
            PPt(2, 4).Y = P(1, 1).Y
            PPt(2, 4).Z = RiverSta(SNo) - dTW * 0.5
            PPt(3, 4).X = P(i, 1).X
            PPt(3, 4).Y = P(i, 1).Y
            PPt(3, 4).Z = RiverSta(SNo) - dTW * 0.5
            PPt(4, 4).X = P(i, 1).X
            PPt(4, 4).Y = P(i, 1).Y
            PPt(4, 4).Z = RiverSta(SNo) + dTW * 0.5

            ' Projected with the same viewpoint formula as the outline points.
            ReDim PrevPt(4, 4)
            For X = 1 To 4
                For Y = 1 To 4
                    Xt = PPt(X, Y).X
                    Yt = PPt(X, Y).Y
                    Zt = PPt(X, Y).Z
                    PrevPt(X, Y).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                    PrevPt(X, Y).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                Next Y
            Next X

            ' Top surface: a quad joining the first and last outline points of both faces. It is
            ' drawn before the strips, so they lie over it.
            cPath = New Path
            cPath.Stroke = Brushes.DarkGreen
            cPath.StrokeThickness = 1.0
            cPath.Fill = EmbankBrushSec
            X1 = XCanvas3D(Pta(1, 1).X)
            Y1 = YCanvas3D(Pta(1, 1).Y)
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            X2 = XCanvas3D(Pta(1, 2).X)
            Y2 = YCanvas3D(Pta(1, 2).Y)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            X2 = XCanvas3D(Pta(i, 2).X)
            Y2 = YCanvas3D(Pta(i, 2).Y)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            X2 = XCanvas3D(Pta(i, 1).X)
            Y2 = YCanvas3D(Pta(i, 1).Y)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            cPath.Data = System.Windows.Media.Geometry.Parse(sData)
            Me.Canvas3D.Children.Add(cPath)

            ' Strip 4 is filled with PavementColor first. The narrower strips then follow, each
            ' painted over the shapes before it.
            Dim Pc As Path
            Pc = New Path
            Pc.Stroke = PavementColor
            Pc.Fill = PavementColor
            Pc.Opacity = 1.0
            Pc.StrokeThickness = 1.0

            X1 = XCanvas3D(PrevPt(1, 4).X)
            Y1 = YCanvas3D(PrevPt(1, 4).Y)
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            For X = 2 To 4
                X2 = XCanvas3D(PrevPt(X, 4).X)
                Y2 = YCanvas3D(PrevPt(X, 4).Y)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next X

            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            Pc.Data = System.Windows.Media.Geometry.Parse(sData)
            Me.Canvas3D.Children.Add(Pc)
            Dim Pz As Path

            Pz = New Path
            Pz.Stroke = Brushes.White
            Pz.StrokeThickness = 1.0
            Pz.Fill = Brushes.White
            ' An opacity of 0.9 lets a little of the pavement beneath show through the white
            ' strip.
            Pz.Opacity = 0.9
            X1 = XCanvas3D(PrevPt(1, 1).X)
            Y1 = YCanvas3D(PrevPt(1, 1).Y)
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            'Start-- Fill Culvert Invert Area 
            For X = 2 To 4
                X2 = XCanvas3D(PrevPt(X, 1).X)
                Y2 = YCanvas3D(PrevPt(X, 1).Y)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next X

            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Pz.Data = System.Windows.Media.Geometry.Parse(sData)
            Me.Canvas3D.Children.Add(Pz)

            Pz = New Path
            Pz.Stroke = Brushes.White
            Pz.StrokeThickness = 1.0
            Pz.Fill = Brushes.White
            Pz.Opacity = 0.9
            X1 = XCanvas3D(PrevPt(1, 3).X)
            Y1 = YCanvas3D(PrevPt(1, 3).Y)
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            'Start-- Fill Culvert Invert Area 
            For X = 2 To 4
                X2 = XCanvas3D(PrevPt(X, 3).X)
                Y2 = YCanvas3D(PrevPt(X, 3).Y)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next X

            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            Pz.Data = System.Windows.Media.Geometry.Parse(sData)
            Me.Canvas3D.Children.Add(Pz)

            ' Strip 2, in the RGB colour set on Bx, is added last, so it sits on top of the
            ' pavement strip.
            Dim Bx As New SolidColorBrush
            Bx.Color = Color.FromRgb(255, 194, 14)
            Pz = New Path
            Pz.Fill = Bx
            Pz.Stroke = Bx
            Pz.StrokeThickness = 1.0
            Pz.Opacity = 0.9
            X1 = XCanvas3D(PrevPt(1, 2).X)
            Y1 = YCanvas3D(PrevPt(1, 2).Y)
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            'Start-- Fill Culvert Invert Area 
            For X = 2 To 4
                X2 = XCanvas3D(PrevPt(X, 2).X)
                Y2 = YCanvas3D(PrevPt(X, 2).Y)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next X

            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Pz.Data = System.Windows.Media.Geometry.Parse(sData)
            Me.Canvas3D.Children.Add(Pz)

        Catch ex As Exception
        End Try
    End Sub

End Class
