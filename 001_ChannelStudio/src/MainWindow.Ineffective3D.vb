' Draws the ineffective flow area blocks of cross section SNo into Canvas3D as filled perspective
' polygons, the left block first and then the right. For each side it builds a 2D outline from the
' ground points in StaEl and the block's station and elevation, shifts the stations so the section
' centreline lines up with the first section's, and places the outline at the section's RiverSta.
' It then projects the outline through the point (Xu, Yu, Zu) onto the plane Z = 0 and emits WPF
' path figures. When the previous section has a matching block, three points on it are built the
' same way so that connecting faces can be drawn. AbL3D and AbR3D, plus X1, Y1, X2, Y2, X, Z and
' sData, are written as shared state rather than locals.
Imports System.Data.OleDb
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading

Partial Public Class MainWindow
    Inherits Window

    'Plot inneffective flow area in 3D
    Private Sub PlotIneffArea3D(ByVal SNo As Integer, ByVal TopOnly As Boolean)
        ' Any exception is caught and ignored, so a failure partway through silently stops the
        ' remaining drawing, and shapes already added to Canvas3D stay on it.
        Try
            Dim XPos As Single
            Dim ZPos As Single
            Dim YPlot As Single
            Dim Hgl As Single
            Dim Dist As Single
            Dim AbutPoints() As Media.Media3D.Point3D
            ' PBack holds the outline of the block being built, from index 1 up to PC, and index 0
            ' is never used; its Z is filled in only after the outline is complete.
            Dim PBack(MaxSecPts) As Media.Media3D.Point3D
            Dim PC As Integer
            Dim SLevel As Single
            Dim Con As Boolean
            Dim PX() As Point
            Dim P() As Point
            ' Hgl is the minimum block elevation: a block lower than this water level is not
            ' drawn.
            Hgl = ChHGL(SNo)
            ' SLevel is the centreline station of section 1, which every section is shifted to
            ' match so their channels line up in the 3D view.
            SLevel = CLSta(1)
            ' Both ends are reset so they stay 0 for any side whose block is not drawn.
            AbL3D = 0
            AbR3D = 0

            'Plot left abutment
            If InEffLB(SNo) = True And StaInEffL(0, SNo) > 0 And StaInEffL(1, SNo) >= Hgl Then
                ' Reached only when the left block is switched on, has a positive station and its
                ' top is at or above Hgl; points whose station and elevation are both 0 are
                ' treated as unused slots throughout.
                PC = 0
                XPos = 0
                ZPos = 0
                YPlot = StaInEffL(1, SNo)
                ' Walks the ground from the left to find where it first drops below the block top
                ' YPlot, which gives the outer top corner of the left block.
                For X = 1 To MaxSecPts
                    If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                        If YPlot > StaEl(X, 1, SNo) And X > 1 Then
                            If YPlot <= StaEl(X - 1, 1, SNo) Then 'Left abutment is a single point
                                ' Linear interpolation on the descending segment, e.g. previous
                                ' point (10, 105), this point (20, 95), YPlot 100: Dist = 10*5/10
                                ' = 5, so XPos = 20 - 5 = 15.
                                Dist = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                                Dist *= YPlot - StaEl(X, 1, SNo)
                                Dist /= Math.Abs(StaEl(X, 1, SNo) - StaEl(X - 1, 1, SNo))
                                ZPos = YPlot
                                XPos = StaEl(X, 0, SNo) - Dist
                                Exit For
                            Else 'Left abutment is a ray
                                ' Here the previous point is already below YPlot, so the corner is
                                ' put straight at this point's station.
                                ZPos = YPlot
                                XPos = StaEl(X, 0, SNo)
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' The top corner becomes the first outline point and also sets AbL3D.
                PC += 1
                PBack(PC).X = XPos
                PBack(PC).Y = ZPos
                AbL3D = XPos

                ' After Exit For, X is the index of the crossing point; if no crossing was found,
                ' X ends as MaxSecPts + 1 and the next loop does not run.
                Z = X
                For X = Z To MaxSecPts
                    If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                        ' Adds every ground point under the block top that lies left of the
                        ' ineffective station, forming the block's bottom edge.
                        If YPlot > StaEl(X, 1, SNo) And StaEl(X, 0, SNo) < StaInEffL(0, SNo) Then
                            ZPos = StaEl(X, 1, SNo)
                            XPos = StaEl(X, 0, SNo)
                            PC += 1
                            PBack(PC).X = XPos
                            PBack(PC).Y = ZPos
                        End If
                    End If
                Next

                ' Finds the ground elevation exactly at the ineffective station, from the first
                ' segment that passes over it.
                XPos = 0
                ZPos = 0
                For X = 1 To MaxSecPts
                    If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                        If StaEl(X, 0, SNo) > StaInEffL(0, SNo) And X > 1 Then
                            If StaEl(X - 1, 0, SNo) <= StaInEffL(0, SNo) Then
                                ' Worked case: points (30, 90) and (40, 100) with the station at
                                ' 35 give Dy = -10, Dx = 10, Dist = 5*(-10)/10 = -5, so ZPos = 100
                                ' - 5 = 95.
                                Dy = CSng(StaEl(X - 1, 1, SNo) - StaEl(X, 1, SNo))
                                Dx = CSng(Math.Abs(StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)))
                                Dist = StaEl(X, 0, SNo) - StaInEffL(0, SNo)
                                Dist = CSng((Dist * Dy) / Dx)
                                ZPos = StaEl(X, 1, SNo) + Dist
                                ' When the ground at the station is above the block top, XPos
                                ' keeps its reset value of 0 instead of the station.
                                If ZPos > YPlot Then
                                    X2 = X1
                                    Y2 = Y1
                                Else
                                    XPos = StaInEffL(0, SNo)
                                    X2 = XPos
                                    Y2 = ZPos
                                End If
                                PC += 1
                                PBack(PC).X = XPos
                                PBack(PC).Y = ZPos
                                Exit For
                            Else
                                ' The previous point already lies past the station, so this
                                ' point's elevation is used at the station without interpolating.
                                ZPos = StaEl(X, 1, SNo)
                                XPos = StaInEffL(0, SNo)
                                PC += 1
                                PBack(PC).X = XPos
                                PBack(PC).Y = ZPos
                                X2 = XPos
                                Y2 = ZPos
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' Closing corner: the top of the block directly above the ineffective station.
                PC += 1
                PBack(PC).X = XPos
                PBack(PC).Y = YPlot

                ' AbutPoints and PX are used from index 1 to 3, matching P's 1-based use.
                ReDim AbutPoints(3)
                ReDim PX(3)
                Con = False
                ' Connecting faces are built only if the previous section also has a left block
                ' and this is not the first section shown in 3D.
                If InEffLB(SNo - 1) = True And StaInEffL(0, SNo - 1) > 0 And SNo > StartSec3D Then
                    XPos = 0
                    ZPos = 0
                    YPlot = StaInEffL(1, SNo - 1)
                    For X = 1 To MaxSecPts
                        If StaEl(X, 0, SNo - 1) > 0 Or StaEl(X, 1, SNo - 1) > 0 Then
                            If YPlot > StaEl(X, 1, SNo - 1) And X > 1 Then
                                If YPlot <= StaEl(X - 1, 1, SNo - 1) Then 'Left abutment is a single point
                                    Dist = StaEl(X, 0, SNo - 1) - StaEl(X - 1, 0, SNo - 1)
                                    Dist *= YPlot - StaEl(X, 1, SNo - 1)
                                    Dist /= Math.Abs(StaEl(X, 1, SNo - 1) - StaEl(X - 1, 1, SNo - 1))
                                    ZPos = YPlot
                                    XPos = StaEl(X, 0, SNo - 1) - Dist
                                    Exit For
                                Else 'Left abutment is a ray
                                    ZPos = YPlot
                                    XPos = StaEl(X, 0, SNo - 1)
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    ' Point 1 on the previous section is its outer top corner, found exactly as
                    ' for this section.
                    AbutPoints(1).X = XPos
                    AbutPoints(1).Y = ZPos
                    XPos = 0
                    ZPos = 0
                    For X = 1 To MaxSecPts
                        If StaEl(X, 0, SNo - 1) > 0 Or StaEl(X, 1, SNo - 1) > 0 Then
                            If StaEl(X, 0, SNo - 1) > StaInEffL(0, SNo - 1) And X > 1 Then
                                If StaEl(X - 1, 0, SNo - 1) <= StaInEffL(0, SNo - 1) Then
                                    Dy = CSng(StaEl(X - 1, 1, SNo - 1) - StaEl(X, 1, SNo - 1))
                                    Dx = CSng(Math.Abs(StaEl(X, 0, SNo - 1) - StaEl(X - 1, 0, SNo - 1)))
                                    Dist = StaEl(X, 0, SNo - 1) - StaInEffL(0, SNo - 1)
                                    Dist = CSng((Dist * Dy) / Dx)
                                    ZPos = StaEl(X, 1, SNo - 1) + Dist
                                    If ZPos > YPlot Then
                                        X2 = X1
                                        Y2 = Y1
                                    Else
                                        XPos = StaInEffL(0, SNo - 1)
                                        X2 = XPos
                                        Y2 = ZPos
                                    End If
                                    ' Point 2 on the previous section is its ground at the
                                    ' ineffective station.
                                    AbutPoints(2).X = XPos
                                    AbutPoints(2).Y = ZPos
                                    Exit For
                                Else
                                    ZPos = StaEl(X, 1, SNo - 1)
                                    XPos = StaInEffL(0, SNo - 1)
                                    AbutPoints(2).X = XPos
                                    AbutPoints(2).Y = ZPos
                                    X2 = XPos
                                    Y2 = ZPos
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    ' Point 3 is the top of the previous block above its ineffective station; XPos
                    ' still holds the value from the search above.
                    AbutPoints(3).X = XPos
                    AbutPoints(3).Y = YPlot
                    ' Same centreline shift as this section's outline, but using the previous
                    ' section's CLSta.
                    For X = 1 To 3
                        AbutPoints(X).X = AbutPoints(X).X + SLevel - CLSta(SNo - 1)
                    Next
                    For X = 1 To 3
                        ' The previous section sits at its own RiverSta depth, so the connecting
                        ' faces span the distance between the two sections.
                        AbutPoints(X).Z = RiverSta(SNo - 1)
                    Next
                    Con = True
                    For X = 1 To 3
                        Xt = CSng(AbutPoints(X).X)
                        Yt = CSng(AbutPoints(X).Y)
                        Zt = CSng(AbutPoints(X).Z)
                        ' This is where the line from (Xu, Yu, Zu) through the point meets Z = 0;
                        ' e.g. Xu 0, Zu -100, Xt 50, Zt 100 gives (0 - 50*(-100))/200 = 25.
                        PX(X).X = CSng(((Xu * Zt) - (Xt * Zu)) / (Zt - Zu))
                        PX(X).Y = CSng(((Yu * Zt) - (Yt * Zu)) / (Zt - Zu))
                    Next
                End If

                ' Shifts this section's outline so its centreline lands at SLevel.
                For X = 1 To PC
                    PBack(X).X = PBack(X).X + SLevel - CLSta(SNo)
                Next

                For X = 1 To PC
                    PBack(X).Z = RiverSta(SNo)
                Next

                ' P is the projected outline, indexed 1 to PC like PBack.
                ReDim P(PC)
                For X = 1 To PC
                    Xt = CSng(PBack(X).X)
                    Yt = CSng(PBack(X).Y)
                    Zt = CSng(PBack(X).Z)
                    P(X).X = CSng(((Xu * Zt) - (Xt * Zu)) / (Zt - Zu))
                    P(X).Y = CSng(((Yu * Zt) - (Yt * Zu)) / (Zt - Zu))
                Next

                Dim APath As New Shapes.Path
                ' The front face is skipped when only the top is wanted.
                If TopOnly = False Then
                    APath = New Shapes.Path
                    APath.Stroke = Brushes.DarkGray
                    APath.StrokeThickness = 1.0
                    APath.Fill = AbutBrush
                    sData = ""
                    X1 = XCanvas3D(CSng(P(1).X))
                    Y1 = YCanvas3D(CSng(P(1).Y))
                    ' Invariant culture keeps a period as the decimal separator so Geometry.Parse
                    ' reads the numbers the same way under any locale.
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    For X = 2 To PC
                        X2 = XCanvas3D(CSng(P(X).X))
                        Y2 = YCanvas3D(CSng(P(X).Y))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    Next
                    ' Ends with a line back to the first point, which closes the outline.
                    sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    APath.Data = Geometry.Parse(sData)
                    Canvas3D.Children.Add(APath)
                End If
                ' With a matching block on the previous section, faces join the two blocks.
                If Con = True Then
                    If TopOnly = False Then
                        APath = New Shapes.Path
                        APath.Stroke = Brushes.DarkGray
                        APath.StrokeThickness = 1.0
                        APath.Fill = AbutBrush
                        sData = ""
                        ' Side face: from ground at the station (P(PC - 1)) to the previous ground
                        ' (PX(2)), the previous top (PX(3)) and this top (P(PC)).
                        X1 = XCanvas3D(CSng(P(PC - 1).X))
                        Y1 = YCanvas3D(CSng(P(PC - 1).Y))
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        X2 = XCanvas3D(CSng(PX(2).X))
                        Y2 = YCanvas3D(CSng(PX(2).Y))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        X2 = XCanvas3D(CSng(PX(3).X))
                        Y2 = YCanvas3D(CSng(PX(3).Y))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        X2 = XCanvas3D(CSng(P(PC).X))
                        Y2 = YCanvas3D(CSng(P(PC).Y))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        APath.Data = Geometry.Parse(sData)
                        Canvas3D.Children.Add(APath)
                    End If
                    ' The top face is drawn even when TopOnly is set: this top corner, the
                    ' previous top corner, the previous top at the station, and this top at the
                    ' station.
                    APath = New Shapes.Path
                    APath.Stroke = Brushes.DarkGray
                    APath.StrokeThickness = 1.0
                    APath.Fill = AbutBrush
                    sData = ""
                    X1 = XCanvas3D(CSng(P(1).X))
                    Y1 = YCanvas3D(CSng(P(1).Y))
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    X2 = XCanvas3D(CSng(PX(1).X))
                    Y2 = YCanvas3D(CSng(PX(1).Y))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    X2 = XCanvas3D(CSng(PX(3).X))
                    Y2 = YCanvas3D(CSng(PX(3).Y))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    X2 = XCanvas3D(CSng(P(PC).X))
                    Y2 = YCanvas3D(CSng(P(PC).Y))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    APath.Data = Geometry.Parse(sData)
                    Canvas3D.Children.Add(APath)
                End If
            End If

            'Plot right abutment
            If InEffRB(SNo) = True And StaInEffR(0, SNo) < FindMaxSta(SNo) And StaInEffR(0, SNo) > StaInEffL(0, SNo) And StaInEffR(1, SNo) >= Hgl Then
                ' Reached only when the right block lies inside the section, lies right of the
                ' left block's station and has its top at or above Hgl.
                YPlot = StaInEffR(1, SNo)

                PC = 0
                ' Clears the left block's outline so no points from it remain.
                ReDim PBack(MaxSecPts)
                XPos = 0
                ZPos = 0
                X1 = 0
                Y1 = 0
                ' The first outline point is the ground at the right ineffective station,
                ' interpolated as for the left block.
                For X = 1 To MaxSecPts
                    If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                        If StaEl(X, 0, SNo) > StaInEffR(0, SNo) And X > 1 Then
                            If StaEl(X - 1, 0, SNo) <= StaInEffR(0, SNo) Then
                                Dy = CSng(StaEl(X - 1, 1, SNo) - StaEl(X, 1, SNo))
                                Dx = CSng(Math.Abs(StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)))
                                Dist = StaEl(X, 0, SNo) - StaInEffR(0, SNo)
                                Dist = CSng((Dist * Dy) / Dx)
                                ZPos = StaEl(X, 1, SNo) + Dist
                                ' If the ground there is above the block top, no point is added
                                ' and PC stays 0.
                                If ZPos > YPlot Then
                                    Exit For
                                End If
                                XPos = StaInEffR(0, SNo)
                                X1 = XPos
                                Y1 = ZPos
                                PC += 1
                                PBack(PC).X = XPos
                                PBack(PC).Y = ZPos
                                Exit For
                            Else
                                ' The previous point is past the station, so this point's
                                ' elevation is used at the station.
                                ZPos = StaEl(X, 1, SNo)
                                XPos = StaInEffR(0, SNo)
                                X1 = XPos
                                Y1 = ZPos
                                PC += 1
                                PBack(PC).X = XPos
                                PBack(PC).Y = ZPos
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' Ground points under the block are collected only when the station point was
                ' found.
                If PC > 0 Then
                    Z = X
                    For X = Z To MaxSecPts
                        If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                            ' Each ground point under the top and right of the station is added; Z
                            ' moves to the last one so the next search starts there.
                            If YPlot > StaEl(X, 1, SNo) And StaEl(X, 0, SNo) > StaInEffR(0, SNo) Then
                                ZPos = StaEl(X, 1, SNo)
                                XPos = StaEl(X, 0, SNo)
                                X2 = XPos
                                Y2 = ZPos
                                PC += 1
                                PBack(PC).X = XPos
                                PBack(PC).Y = ZPos
                                ' AbR3D ends as the station of the rightmost ground point under
                                ' the block.
                                AbR3D = XPos
                                Z = X
                            End If
                        End If
                    Next
                End If

                XPos = 0
                ZPos = 0
                ' Searches from Z for the point where the ground rises back up to the block top,
                ' the outer top corner of the right block.
                For X = Z To MaxSecPts
                    If StaEl(X, 0, SNo) >= 0 And StaEl(X, 1, SNo) > 0 Then
                        If YPlot <= StaEl(X, 1, SNo) And X > 1 Then
                            If YPlot >= StaEl(X - 1, 1, SNo) Then
                                Dist = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                                ' Worked case: (60, 95) then (70, 105) with YPlot 100 gives Dist =
                                ' 10*5/10 = 5, so XPos = 60 + 5 = 65.
                                Dist = (Dist * (YPlot - StaEl(X - 1, 1, SNo))) / Math.Abs(StaEl(X, 1, SNo) - StaEl(X - 1, 1, SNo))
                                ZPos = YPlot
                                XPos = StaEl(X - 1, 0, SNo) + Dist
                                PC += 1
                                PBack(PC).X = XPos
                                PBack(PC).Y = ZPos
                                Exit For
                            Else
                                ' The previous point is already at or above YPlot, so the corner
                                ' takes this point's station.
                                ZPos = YPlot
                                XPos = StaEl(X, 0, SNo)
                                PC += 1
                                PBack(PC).X = XPos
                                PBack(PC).Y = ZPos
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' X2 and Y2 keep the corner as canvas state, in section units, not canvas units.
                X2 = XPos
                Y2 = ZPos

                ' Closing corner: the top above the right ineffective station, so the outline runs
                ' station ground, bottom, outer corner, station top.
                PC += 1
                PBack(PC).X = StaInEffR(0, SNo)
                PBack(PC).Y = YPlot

                ReDim AbutPoints(3)
                ReDim PX(3)
                Con = False
                ' Connecting faces need a right block on the previous section that lies right of
                ' its left block, and a section before this one in the 3D range.
                If InEffRB(SNo - 1) = True And StaInEffR(0, SNo - 1) > StaInEffL(0, SNo - 1) And SNo > StartSec3D Then
                    XPos = 0
                    ZPos = 0
                    YPlot = StaInEffR(1, SNo - 1)
                    For X = 1 To MaxSecPts
                        If StaEl(X, 0, SNo - 1) > 0 Or StaEl(X, 1, SNo - 1) > 0 Then
                            If StaEl(X, 0, SNo - 1) > StaInEffR(0, SNo - 1) And X > 1 Then
                                If StaEl(X - 1, 0, SNo - 1) <= StaInEffR(0, SNo - 1) Then
                                    Dy = CSng(StaEl(X - 1, 1, SNo - 1) - StaEl(X, 1, SNo - 1))
                                    Dx = CSng(Math.Abs(StaEl(X, 0, SNo - 1) - StaEl(X - 1, 0, SNo - 1)))
                                    Dist = StaEl(X, 0, SNo - 1) - StaInEffR(0, SNo - 1)
                                    Dist = CSng((Dist * Dy) / Dx)
                                    ZPos = StaEl(X, 1, SNo - 1) + Dist
                                    ' Ground above the block top leaves AbutPoints(1) at its ReDim
                                    ' default of zero.
                                    If ZPos > YPlot Then
                                        Exit For
                                    End If
                                    XPos = StaInEffR(0, SNo - 1)
                                    X1 = XPos
                                    Y1 = ZPos
                                    AbutPoints(1).X = XPos
                                    AbutPoints(1).Y = ZPos
                                    Exit For
                                Else
                                    ZPos = StaEl(X, 1, SNo - 1)
                                    XPos = StaInEffR(0, SNo - 1)
                                    X1 = XPos
                                    Y1 = ZPos
                                    AbutPoints(1).X = XPos
                                    AbutPoints(1).Y = ZPos
                                    Exit For
                                End If
                            End If
                        End If
                    Next

                    ' This overwrites the AbL3D value set by the left block with the previous
                    ' section's right station, or 0 if it was not found.
                    AbL3D = XPos 'Left abutment end for 3D plotting

                    XPos = 0
                    ZPos = 0
                    For X = 1 To MaxSecPts
                        ' Only points at or right of that station are searched for the outer top
                        ' corner.
                        If StaEl(X, 0, SNo - 1) >= AbL3D And StaEl(X, 1, SNo - 1) > 0 Then
                            If YPlot <= StaEl(X, 1, SNo - 1) And X > 1 Then
                                If YPlot >= StaEl(X - 1, 1, SNo - 1) Then
                                    Dist = StaEl(X, 0, SNo - 1) - StaEl(X - 1, 0, SNo - 1)
                                    Dist = (Dist * (YPlot - StaEl(X - 1, 1, SNo - 1))) / Math.Abs(StaEl(X, 1, SNo - 1) - StaEl(X - 1, 1, SNo - 1))
                                    ZPos = YPlot
                                    XPos = StaEl(X - 1, 0, SNo - 1) + Dist
                                    AbutPoints(2).X = XPos
                                    AbutPoints(2).Y = ZPos
                                    Exit For
                                Else
                                    ZPos = YPlot
                                    XPos = StaEl(X, 0, SNo - 1)
                                    AbutPoints(2).X = XPos
                                    AbutPoints(2).Y = ZPos
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    X2 = XPos
                    Y2 = ZPos
                    ' Point 3 is the top of the previous block above its station.
                    AbutPoints(3).X = StaInEffR(0, SNo - 1)
                    AbutPoints(3).Y = YPlot
                    For X = 1 To 3
                        AbutPoints(X).X = AbutPoints(X).X + SLevel - CLSta(SNo - 1)
                    Next
                    For X = 1 To 3
                        AbutPoints(X).Z = RiverSta(SNo - 1)
                    Next
                    Con = True
                    For X = 1 To 3
                        Xt = CSng(AbutPoints(X).X)
                        Yt = CSng(AbutPoints(X).Y)
                        Zt = CSng(AbutPoints(X).Z)
                        PX(X).X = CSng(((Xu * Zt) - (Xt * Zu)) / (Zt - Zu))
                        PX(X).Y = CSng(((Yu * Zt) - (Yt * Zu)) / (Zt - Zu))
                    Next
                End If
                ' Outline shift, depth and projection follow the same steps as for the left block.
                For X = 1 To PC
                    PBack(X).X = PBack(X).X + SLevel - CLSta(SNo)
                Next
                For X = 1 To PC
                    PBack(X).Z = RiverSta(SNo)
                Next
                ReDim P(PC)
                For X = 1 To PC
                    Xt = CSng(PBack(X).X)
                    Yt = CSng(PBack(X).Y)
                    Zt = CSng(PBack(X).Z)
                    P(X).X = CSng(((Xu * Zt) - (Xt * Zu)) / (Zt - Zu))
                    P(X).Y = CSng(((Yu * Zt) - (Yt * Zu)) / (Zt - Zu))
                Next
                ' The right path is created and styled before the TopOnly check, so it is built
                ' even when it is not added.
                Dim APath As New Shapes.Path
                APath = New Shapes.Path
                APath.Stroke = Brushes.DarkGray
                APath.StrokeThickness = 1.0
                APath.Fill = AbutBrush

                ' Front face of the right block, closed back to its first point.
                If TopOnly = False Then
                    X1 = XCanvas3D(CSng(P(1).X))
                    Y1 = YCanvas3D(CSng(P(1).Y))
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    For X = 2 To PC
                        X2 = XCanvas3D(CSng(P(X).X))
                        Y2 = YCanvas3D(CSng(P(X).Y))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    Next
                    sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    APath.Data = Geometry.Parse(sData)
                    Canvas3D.Children.Add(APath)
                End If

                If Con = True Then
                    If TopOnly = False Then
                        ' Side face at the ineffective station: this ground point, previous
                        ' ground, previous top, this top.
                        APath = New Shapes.Path
                        APath.Stroke = Brushes.DarkGray
                        APath.StrokeThickness = 1.0
                        APath.Fill = AbutBrush
                        sData = ""
                        X1 = XCanvas3D(CSng(P(1).X))
                        Y1 = YCanvas3D(CSng(P(1).Y))
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        X2 = XCanvas3D(CSng(PX(1).X))
                        Y2 = YCanvas3D(CSng(PX(1).Y))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        X2 = XCanvas3D(CSng(PX(3).X))
                        Y2 = YCanvas3D(CSng(PX(3).Y))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        X2 = XCanvas3D(CSng(P(PC).X))
                        Y2 = YCanvas3D(CSng(P(PC).Y))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        APath.Data = Geometry.Parse(sData)
                        Canvas3D.Children.Add(APath)
                    End If
                    ' Top face drawn regardless of TopOnly: this top at the station, the previous
                    ' top at the station, the previous outer corner, and this outer corner P(PC -
                    ' 1).
                    APath = New Shapes.Path
                    APath.Stroke = Brushes.DarkGray
                    APath.StrokeThickness = 1.0
                    APath.Fill = AbutBrush
                    sData = ""
                    X1 = XCanvas3D(CSng(P(PC).X))
                    Y1 = YCanvas3D(CSng(P(PC).Y))
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    X2 = XCanvas3D(CSng(PX(3).X))
                    Y2 = YCanvas3D(CSng(PX(3).Y))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    X2 = XCanvas3D(CSng(PX(2).X))
                    Y2 = YCanvas3D(CSng(PX(2).Y))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    X2 = XCanvas3D(CSng(P(PC - 1).X))
                    Y2 = YCanvas3D(CSng(P(PC - 1).Y))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    APath.Data = Geometry.Parse(sData)
                    Canvas3D.Children.Add(APath)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
