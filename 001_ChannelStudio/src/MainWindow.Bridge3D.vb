' Draws a bridge at one river cross section onto Canvas3D as flat WPF Path shapes: pier faces,
' plus a deck with pavement, rails and a centre stripe. Both routines read the section's
' station-elevation table StaEl and build outline points in section coordinates. They shift those
' points so the section's CLSta lines up with section 1's, give each point two depths at RiverSta
' plus or minus half of BrWid, and project it onto the Z = 0 plane as seen from the eye point (Xu,
' Yu, Zu). The projected points go through XCanvas3D and YCanvas3D and are joined into closed
' path-markup strings for Geometry.Parse. Loop counters X, Y and Z and scratch values such as
' X1..Y2, Xt..Zt and sData are class-level fields shared by both routines, so a call made inside
' either routine's loops would overwrite them.
Imports System.Windows
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window
#Region "Declarations"
#End Region
#Region "Plot 3D River Cross Section Bridge Pier"
#Region "Renders 3D River Cross Section Bridge Pier"
    ''' <summary>
    ''' For every pier slot with a positive station and width at section SNo, builds a four-corner
    ''' outline from the ground under each pier edge up to the low chord LCrdEl(SNo). It adds one
    ''' filled path for the face chosen by position: 1 for the face at RiverSta minus half the
    ''' width, 2 for the face at plus half. Slots with a zero or negative station or width are
    ''' skipped.
    ''' </summary>
    Private Sub PlotBridgePier3D(ByVal SNo As Integer, ByVal position As Integer)
        Dim PierUZ As Single = LCrdEl(SNo)
        Dim str As Single
        Dim DkLevel1X As Single, DkLevel1Z As Single
        ' Every section's stations are shifted by CLpier - CLSta(SNo) so all sections line up in
        ' the 3D view; e.g. CLSta(1) = 500 and CLSta(SNo) = 480 move every point 20 to the right.
        Dim CLpier As Single = CLSta(1)
        Dim bpath As New System.Windows.Shapes.Path

        For Z = 1 To MaxPiers
            If PierStaWid(Z, 1, SNo) > 0 And PierStaWid(Z, 0, SNo) > 0 Then
                Dim Rect3D(4, 2) As Windows.Media.Media3D.Point3D
                ' Pier edges are its centre station plus or minus half its width, e.g. centre 50
                ' and width 4 give edges 48 and 52.
                Dim LdX As Single = PierStaWid(Z, 0, SNo) - PierStaWid(Z, 1, SNo) * 0.5 'stationing
                Dim rdX As Single = PierStaWid(Z, 0, SNo) + PierStaWid(Z, 1, SNo) * 0.5
                DkLevel1X = LdX
                ' Finds the ground under the left edge by linear interpolation between the two
                ' StaEl points that bracket it, or takes a point's elevation directly when its
                ' station equals the edge. If nothing matches, DkLevel1Z keeps its earlier value,
                ' which for later piers is the previous pier's right-edge ground.
                For X = 1 To MaxSecPts
                    If StaEl(X - 1, 0, SNo) < LdX And StaEl(X, 0, SNo) > LdX Then
                        Dy = (StaEl(X - 1, 1, SNo) - StaEl(X, 1, SNo))
                        Dx = Math.Abs(StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo))
                        str = StaEl(X, 0, SNo) - LdX
                        ' Worked example: points (10, 100) and (20, 90) with LdX = 14 give Dy =
                        ' 10, Dx = 10, str = 6 * 10 / 10 = 6 and ground 96, which lies on the line
                        ' between them.
                        str = str * Dy / Dx
                        DkLevel1Z = StaEl(X, 1, SNo) + str
                        Exit For
                    ElseIf StaEl(X, 0, SNo) = LdX Then
                        DkLevel1Z = StaEl(X, 1, SNo)
                        Exit For
                    End If
                Next

                X1 = DkLevel1X
                Y1 = DkLevel1Z
                ' Corners go left ground, left top, right top, right ground, so the path walks
                ' around the pier without crossing itself.
                Rect3D(1, 1).X = DkLevel1X
                Rect3D(1, 1).Y = DkLevel1Z
                X2 = X1
                Y2 = PierUZ
                Rect3D(2, 1).X = DkLevel1X
                Rect3D(2, 1).Y = PierUZ
                X2 = rdX
                Y2 = PierUZ
                Rect3D(3, 1).X = rdX
                Rect3D(3, 1).Y = PierUZ
                DkLevel1X = rdX

                ' Same interpolation for the right edge rdX.
                For X = 1 To MaxSecPts
                    If StaEl(X - 1, 0, SNo) < rdX And StaEl(X, 0, SNo) > rdX Then
                        Dy = (StaEl(X - 1, 1, SNo) - StaEl(X, 1, SNo))
                        Dx = Math.Abs(StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo))
                        str = StaEl(X, 0, SNo) - rdX
                        str = str * Dy / Dx
                        DkLevel1Z = StaEl(X, 1, SNo) + str
                        Exit For
                    ElseIf StaEl(X, 0, SNo) = rdX Then
                        DkLevel1Z = StaEl(X, 1, SNo)
                        Exit For
                    End If
                Next
                X2 = DkLevel1X
                Y2 = DkLevel1Z
                Rect3D(4, 1).X = DkLevel1X
                Rect3D(4, 1).Y = DkLevel1Z
                For X = 1 To 4
                    Rect3D(X, 1).X = Rect3D(X, 1).X + CLpier - CLSta(SNo)
                Next
                For X = 1 To 4
                    ' Second index 1 is the face at RiverSta minus half of BrWid, index 2 the face
                    ' at plus half; both share the same X and Y.
                    Rect3D(X, 1).Z = RiverSta(SNo) - BrWid(SNo) * 0.5
                    Rect3D(X, 2).X = Rect3D(X, 1).X
                    Rect3D(X, 2).Y = Rect3D(X, 1).Y
                    Rect3D(X, 2).Z = RiverSta(SNo) + BrWid(SNo) * 0.5
                Next
                Dim Rect2D(4, 2) As Windows.Point
                For X = 1 To 4
                    For Y = 1 To 2
                        Xt = Rect3D(X, Y).X
                        Yt = Rect3D(X, Y).Y
                        Zt = Rect3D(X, Y).Z
                        ' Central projection onto Z = 0: the ray from the eye (Xu, Yu, Zu) through
                        ' the point meets that plane at X = (Xu*Zt - Xt*Zu)/(Zt - Zu), and
                        ' likewise for Y. E.g. eye (0, 0, -10) and point (5, 0, 10) give (0 + 50)
                        ' / 20 = 2.5. The divisor is zero when a point has the eye's depth.
                        Rect2D(X, Y).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                        Rect2D(X, Y).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                    Next
                Next
                ' Only the face selected by position is drawn; Y serves as that face index.
                Y = position
                bpath = New System.Windows.Shapes.Path
                With bpath
                    .ToolTip = "Pier " & Z.ToString
                    .Stroke = Windows.Media.Brushes.DarkGray
                    .StrokeThickness = 1.0R
                    .Fill = PierBrush
                End With
                X1 = XCanvas3D(Rect2D(1, Y).X)
                Y1 = YCanvas3D(Rect2D(1, Y).Y)
                ' Coordinates are written with the invariant culture so the decimal point stays a
                ' dot under any locale and the markup parses the same way; the comma separates X
                ' from Y.
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                For X = 2 To 4
                    X2 = XCanvas3D(Rect2D(X, Y).X)
                    Y2 = YCanvas3D(Rect2D(X, Y).Y)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Next
                ' Repeating the first point closes the outline.
                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                bpath.Data = Windows.Media.Geometry.Parse(sData)

                Canvas3D.Children.Add(bpath)

            End If
        Next
    End Sub
#End Region
#Region "Bridge ROW Section Marked"
    ''' <summary>
    ''' Builds the deck outline in section coordinates between the high chord HCrdEl and the low
    ''' chord LCrdEl, fitted to the banks where the chords meet the ground. It then draws both deck
    ''' faces, the pavement between them, two white rails and a centre stripe.
    ''' </summary>
    Private Sub PlotBridgeDeck3D(ByVal SNo As Integer)
        Dim str As Single
        Dim PierUZ As Single = LCrdEl(SNo)
        Dim bpath As System.Windows.Shapes.Path
        Dim CLpier As Single = CLSta(1)
        ' Any exception inside, such as an index beyond pr's bounds, ends the routine through the
        ' empty Catch with no message; paths already added to Canvas3D stay.
        Try
            Dim pr(MaxSecPts, 2) As Windows.Media.Media3D.Point3D
            Dim idx As Integer = 0
            Dim topripEL As Single = 0
            ' topripEL is the highest elevation in the section, starting from 0, so it stays 0 if
            ' every elevation is zero or below.
            For X = 1 To MaxSecPts
                If StaEl(X, 1, SNo) > topripEL Then topripEL = StaEl(X, 1, SNo)
            Next
            ' The deck is drawn only when the low chord is above the channel invert ChInvEl, the
            ' high chord is above the low chord, and the low chord is below the section's top;
            ' otherwise nothing is added.
            If LCrdEl(SNo) > ChInvEl(SNo) And HCrdEl(SNo) > LCrdEl(SNo) And LCrdEl(SNo) < topripEL Then
                Dim hcrdE1 As Single = HCrdEl(SNo)
                sData = ""
                Z = 0
                X = 0
                ' When the high chord clears the whole section, the outline starts at the first
                ' station at high chord level and drops straight to the first ground point; X = 1
                ' makes the left-bank scan start at the first point.
                If hcrdE1 > topripEL Then
                    X1 = StaEl(1, 0, SNo)
                    Y1 = hcrdE1
                    idx += 1
                    pr(idx, 1).X = X1
                    pr(idx, 1).Y = Y1
                    X2 = X1
                    Y2 = StaEl(1, 1, SNo)
                    idx += 1
                    pr(idx, 1).X = X2
                    pr(idx, 1).Y = Y2

                    X = 1
                Else
                    Dim rx As Single = 0
                    Dim ry As Single = 0
                    ' Otherwise looks for where the left bank falls below the high chord, skipping
                    ' points whose station and elevation are both zero. At the first point under
                    ' the chord, the crossing is interpolated if the previous point is at or above
                    ' it. If the previous point is also below, the scan stops with no crossing.
                    For X = 1 To MaxSecPts
                        If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then

                            If hcrdE1 > StaEl(X, 1, SNo) And X > 1 Then
                                If hcrdE1 <= StaEl(X - 1, 1, SNo) Then
                                    str = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                                    str = str * (hcrdE1 - StaEl(X, 1, SNo))
                                    ' Worked example: (0, 110) then (10, 100) with high chord 105
                                    ' give str = 10 * 5 / 10 = 5, so the crossing is at station 10
                                    ' - 5 = 5.
                                    str = str / Math.Abs(StaEl(X, 1, SNo) - StaEl(X - 1, 1, SNo))
                                    ry = hcrdE1
                                    rx = StaEl(X, 0, SNo) - str
                                    Exit For
                                Else
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    ' No crossing found: fall back to the first station at high chord level and
                    ' scan the bank from the first point.
                    If rx = 0 And ry = 0 Then
                        rx = StaEl(1, 0, SNo)
                        ry = hcrdE1
                        X = 1
                    End If

                    X1 = rx
                    Y1 = ry

                    idx += 1

                    pr(idx, 1).X = X1
                    pr(idx, 1).Y = Y1
                End If

                ' Z holds the index where the left scan stopped. From there, adds bank points that
                ' lie between the two chords and stops at the first point below the low chord.
                Z = X
                For X = Z To MaxSecPts
                    If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) >= PierUZ Then

                        If hcrdE1 > StaEl(X, 1, SNo) And StaEl(X, 1, SNo) >= PierUZ Then

                            Y2 = StaEl(X, 1, SNo)
                            X2 = StaEl(X, 0, SNo)
                            idx += 1

                            pr(idx, 1).X = X2
                            pr(idx, 1).Y = Y2

                        End If
                    End If
                    If StaEl(X, 1, SNo) < PierUZ Then
                        Exit For
                    End If
                Next

                ' The underside runs across the opening at low chord level from AbL3D to AbR3D.
                X2 = AbL3D
                Y2 = PierUZ
                idx += 1

                pr(idx, 1).X = X2
                pr(idx, 1).Y = Y2
                X2 = AbR3D
                idx += 1

                pr(idx, 1).X = X2
                pr(idx, 1).Y = Y2

                ' Adds every point beyond AbR3D that is below the high chord, scanning the whole
                ' table. Z ends at the last such index and is where the right-bank crossing scan
                ' starts.
                For X = 1 To MaxSecPts
                    If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                        If hcrdE1 > StaEl(X, 1, SNo) And StaEl(X, 0, SNo) > AbR3D Then

                            Y2 = StaEl(X, 1, SNo)
                            X2 = StaEl(X, 0, SNo)
                            idx += 1

                            pr(idx, 1).X = X2
                            pr(idx, 1).Y = Y2

                            Z = X
                        End If
                    End If
                Next

                ' High chord above the whole section: closes at the largest station among points
                ' with positive elevation. It goes from the first point's elevation up to high
                ' chord level there.
                If hcrdE1 > topripEL Then
                    Dim xLeft As Single = 0
                    For Z = 1 To MaxSecPts
                        If StaEl(Z, 1, SNo) > 0 Then
                            If StaEl(Z, 0, SNo) > xLeft Then xLeft = StaEl(Z, 0, SNo)
                        End If
                    Next
                    X2 = xLeft
                    Y2 = StaEl(1, 1, SNo)
                    idx += 1
                    pr(idx, 1).X = X2
                    pr(idx, 1).Y = Y2
                    Y2 = hcrdE1
                    idx += 1
                    pr(idx, 1).X = X2
                    pr(idx, 1).Y = Y2
                Else
                    Dim rx As Single = 0
                    Dim ry As Single = 0
                    ' Otherwise finds where the right bank beyond AbR3D rises to the high chord
                    ' and interpolates from the previous point. If the previous point is already
                    ' above the chord, the scan stops. With no crossing, rx stays 0 and falls back
                    ' to the station at index Z.
                    For X = Z To MaxSecPts
                        If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                            If hcrdE1 <= StaEl(X, 1, SNo) And StaEl(X, 0, SNo) > AbR3D Then

                                If hcrdE1 >= StaEl(X - 1, 1, SNo) Then
                                    str = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                                    str = str * (hcrdE1 - StaEl(X - 1, 1, SNo))
                                    ' Worked example: (90, 100) then (100, 110) with high chord
                                    ' 104 give str = 10 * 4 / 10 = 4, so the crossing is at
                                    ' station 94.
                                    str = str / Math.Abs(StaEl(X, 1, SNo) - StaEl(X - 1, 1, SNo))
                                    ry = hcrdE1
                                    rx = StaEl(X - 1, 0, SNo) + str
                                    Exit For
                                Else
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    If rx = 0 Then
                        rx = StaEl(Z, 0, SNo)
                    End If

                    X2 = rx
                    Y2 = hcrdE1
                    idx += 1

                    pr(idx, 1).X = X2
                    pr(idx, 1).Y = Y2
                End If
                ' idx is capped at MaxSecPts, the upper bound of pr, so the shift, depth and
                ' projection loops stay inside the array.
                If idx > MaxSecPts Then idx = MaxSecPts
                For X = 1 To idx
                    pr(X, 1).X = pr(X, 1).X + CLpier - CLSta(SNo)
                Next
                For X = 1 To idx
                    pr(X, 1).Z = RiverSta(SNo) - BrWid(SNo) * 0.5
                    pr(X, 2).X = pr(X, 1).X
                    pr(X, 2).Y = pr(X, 1).Y
                    pr(X, 2).Z = RiverSta(SNo) + BrWid(SNo) * 0.5
                Next
                ' p2 holds the projected outline for both faces, using the same projection as the
                ' piers.
                Dim p2(idx, 2) As Windows.Point

                For X = 1 To idx
                    For Y = 1 To 2
                        Xt = pr(X, Y).X
                        Yt = pr(X, Y).Y
                        Zt = pr(X, Y).Z

                        p2(X, Y).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                        p2(X, Y).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                    Next
                Next
                ' dz sets the width of the rail and stripe strips: one unit scaled by SIFt.
                Dim dz As Single = 1 * SIFt
                ' pr2 holds three thin quads that span from the first to the last outline point at
                ' their X and Y. Quad 1 starts 0.45 of the width before RiverSta and extends
                ' outward by dz. Quad 2 is centred on RiverSta with width dz. Quad 3 starts 0.45
                ' past RiverSta and extends by dz/2. For BrWid = 10, RiverSta = 0 and dz = 1, the
                ' depths are -4.5 to -5.5, -0.5 to 0.5 and 4.5 to 5.0.
                Dim pr2(4, 3) As Windows.Media.Media3D.Point3D
                pr2(1, 1).X = pr(1, 1).X
                pr2(1, 1).Y = pr(1, 1).Y
                pr2(1, 1).Z = RiverSta(SNo) - BrWid(SNo) * 0.45
                pr2(2, 1).X = pr(1, 1).X
                pr2(2, 1).Y = pr(1, 1).Y
                pr2(2, 1).Z = RiverSta(SNo) - BrWid(SNo) * 0.45 - dz
                pr2(3, 1).X = pr(idx, 1).X
                pr2(3, 1).Y = pr(idx, 1).Y
                pr2(3, 1).Z = RiverSta(SNo) - BrWid(SNo) * 0.45 - dz
                pr2(4, 1).X = pr(idx, 1).X
                pr2(4, 1).Y = pr(idx, 1).Y
                pr2(4, 1).Z = RiverSta(SNo) - BrWid(SNo) * 0.45

                pr2(1, 2).X = pr(1, 1).X
                pr2(1, 2).Y = pr(1, 1).Y
                pr2(1, 2).Z = RiverSta(SNo) + dz * 0.5
                pr2(2, 2).X = pr(1, 1).X
                pr2(2, 2).Y = pr(1, 1).Y
                pr2(2, 2).Z = RiverSta(SNo) - dz * 0.5
                pr2(3, 2).X = pr(idx, 1).X
                pr2(3, 2).Y = pr(idx, 1).Y
                pr2(3, 2).Z = RiverSta(SNo) - dz * 0.5
                pr2(4, 2).X = pr(idx, 1).X
                pr2(4, 2).Y = pr(idx, 1).Y
                pr2(4, 2).Z = RiverSta(SNo) + dz * 0.5

                pr2(1, 3).X = pr(1, 1).X
                pr2(1, 3).Y = pr(1, 1).Y
                pr2(1, 3).Z = RiverSta(SNo) + BrWid(SNo) * 0.45
                pr2(2, 3).X = pr(1, 1).X
                pr2(2, 3).Y = pr(1, 1).Y
                pr2(2, 3).Z = RiverSta(SNo) + BrWid(SNo) * 0.45 + dz * 0.5
                pr2(3, 3).X = pr(idx, 1).X
                pr2(3, 3).Y = pr(idx, 1).Y
                pr2(3, 3).Z = RiverSta(SNo) + BrWid(SNo) * 0.45 + dz * 0.5
                pr2(4, 3).X = pr(idx, 1).X
                pr2(4, 3).Y = pr(idx, 1).Y
                pr2(4, 3).Z = RiverSta(SNo) + BrWid(SNo) * 0.45

                Dim p4(4, 3) As Windows.Point
                For X = 1 To 4
                    For Y = 1 To 3
                        Xt = pr2(X, Y).X
                        Yt = pr2(X, Y).Y
                        Zt = pr2(X, Y).Z

                        p4(X, Y).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                        p4(X, Y).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                    Next
                Next

                ' Face 2 is added first, then the pavement, then face 1, with the rails and stripe
                ' last; later children paint over earlier ones, so this order decides what
                ' overlaps.
                bpath = New System.Windows.Shapes.Path
                Y = 2
                With bpath
                    .ToolTip = "Bridge Deck"
                    .Stroke = Windows.Media.Brushes.DarkGray
                    .StrokeThickness = 2.0R
                    .Fill = BrDeckBrush
                End With
                X1 = XCanvas3D(p2(1, Y).X)
                Y1 = YCanvas3D(p2(1, Y).Y)
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                For X = 2 To idx
                    X2 = XCanvas3D(p2(X, Y).X)
                    Y2 = YCanvas3D(p2(X, Y).Y)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Next
                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                bpath.Data = Windows.Media.Geometry.Parse(sData)

                Canvas3D.Children.Add(bpath)
                '... Pavement
                bpath = New System.Windows.Shapes.Path
                With bpath
                    .Stroke = PavementColor
                    .Fill = PavementColor
                    .Opacity = 1
                    .StrokeThickness = 1
                End With

                ' The pavement joins the first and last outline points on both faces. In every
                ' branch both of these are set at high chord level, so the pavement is the top of
                ' the deck.
                X1 = XCanvas3D(p2(1, 1).X)
                Y1 = YCanvas3D(p2(1, 1).Y)
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                X2 = XCanvas3D(p2(1, 2).X)
                Y2 = YCanvas3D(p2(1, 2).Y)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                X2 = XCanvas3D(p2(idx, 2).X)
                Y2 = YCanvas3D(p2(idx, 2).Y)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                X2 = XCanvas3D(p2(idx, 1).X)
                Y2 = YCanvas3D(p2(idx, 1).Y)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                bpath.Data = Windows.Media.Geometry.Parse(sData)

                Canvas3D.Children.Add(bpath)

                Y = 1
                bpath = New System.Windows.Shapes.Path
                With bpath
                    .ToolTip = "Bridge Deck"
                    .Stroke = Windows.Media.Brushes.DarkGray
                    .StrokeThickness = 2.0R
                    .Fill = BrDeckBrush
                End With
                X1 = XCanvas3D(p2(1, Y).X)
                Y1 = YCanvas3D(p2(1, Y).Y)
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                For X = 2 To idx
                    X2 = XCanvas3D(p2(X, Y).X)
                    Y2 = YCanvas3D(p2(X, Y).Y)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                Next
                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                bpath.Data = Windows.Media.Geometry.Parse(sData)

                Canvas3D.Children.Add(bpath)


                '... Rails
                bpath = New System.Windows.Shapes.Path
                With bpath
                    .Stroke = Windows.Media.Brushes.White
                    .StrokeThickness = 1.0R
                    .Fill = Windows.Media.Brushes.White
                    .Opacity = 0.9
                End With

                ' The two white rails use pr2 quads 1 and 3, projected into p4.
                X1 = XCanvas3D(p4(1, 1).X)
                Y1 = YCanvas3D(p4(1, 1).Y)
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                For X = 2 To 4
                    X2 = XCanvas3D(p4(X, 1).X)
                    Y2 = YCanvas3D(p4(X, 1).Y)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                Next
                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                bpath.Data = Windows.Media.Geometry.Parse(sData)

                Canvas3D.Children.Add(bpath)
                bpath = New System.Windows.Shapes.Path
                With bpath
                    .Stroke = Windows.Media.Brushes.White
                    .StrokeThickness = 1.0R
                    .Fill = Windows.Media.Brushes.White
                    .Opacity = 0.9
                End With

                X1 = XCanvas3D(p4(1, 3).X)
                Y1 = YCanvas3D(p4(1, 3).Y)
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                For X = 2 To 4
                    X2 = XCanvas3D(p4(X, 3).X)
                    Y2 = YCanvas3D(p4(X, 3).Y)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                Next
                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                bpath.Data = Windows.Media.Geometry.Parse(sData)

                Canvas3D.Children.Add(bpath)
                ' The centre stripe uses quad 2 with its own solid brush.
                Dim cb As New Windows.Media.SolidColorBrush
                cb.Color = Windows.Media.Color.FromRgb(255, 194, 14)
                bpath = New System.Windows.Shapes.Path
                With bpath
                    .Fill = cb
                    .Stroke = cb
                    .StrokeThickness = 1.0R
                    .Opacity = 0.9
                End With

                X1 = XCanvas3D(p4(1, 2).X)
                Y1 = YCanvas3D(p4(1, 2).Y)
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                For X = 2 To 4
                    X2 = XCanvas3D(p4(X, 2).X)
                    Y2 = YCanvas3D(p4(X, 2).Y)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                Next
                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                bpath.Data = Windows.Media.Geometry.Parse(sData)

                Canvas3D.Children.Add(bpath)


            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region
#End Region
End Class
