' Draws blocked-obstruction and ineffective-flow areas for river cross sections on two WPF
' canvases. DrawBlockedObstrPlan walks the sections in order and works on the plan canvas
' CanvasPl. It draws each blocked area as a thick line along the section transect, and fills a
' quadrilateral to the same side of the previous section when that section was blocked too.
' DrawIneffectFlow handles only the section held in SecNo and works on the cross-section canvas
' CanvasCh, drawing the left and right areas as closed polygons that follow the ground profile
' below each stage. Both methods read the station/elevation table StaEl and the station and stage
' pairs in StaInEffL and StaInEffR. Both build WPF path-markup text in sData and parse it into a
' Geometry for each shape.
Imports System.IO
Imports System.Windows
Imports C1.WPF.FlexGrid
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Math
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Sections are visited from 1 to TotSec, so only sections that are next to each other in that
    ''' numbering are joined by a fill. The k variables carry the last drawn segment from one
    ''' section to the next. Any section without a block on a side resets them to zero, and that
    ''' stops a fill from being drawn across the gap.
    ''' </summary>
    Private Sub DrawBlockedObstrPlan()

        'Plan view - darw ineffective area

        Dim X1k As Single = 0.0 'previous X coord of the end of ineffective flow away from the bank
        Dim Y1k As Single = 0.0 'previous Y coord of the end of ineffective flow away from the bank
        Dim X2k As Single = 0.0 'previous X coord of the end of ineffective flow at bank
        Dim Y2k As Single = 0.0 'previous Y coord of the end of ineffective flow at bank

        ' Same four values as above but for the right-hand blocked area. They are kept apart from
        ' the left ones, so one side can keep joining sections while the other side breaks.
        Dim X1kR As Single = 0.0 'previous X coord of the end of ineffective flow away from the bank
        Dim Y1kR As Single = 0.0 'previous Y coord of the end of ineffective flow away from the bank
        Dim X2kR As Single = 0.0 'previous X coord of the end of ineffective flow at bank
        Dim Y2kR As Single = 0.0 'previous Y coord of the end of ineffective flow at bank

        For SecNo = 1 To TotSec
            ' If neither side is flagged, the Else branch at the end clears both carried segments.
            If InEffLB(SecNo) Or InEffRB(SecNo) Then

                ' Direction of the transect from the (XcrdSB, YcrdSB) end to the (XcrdST, YcrdST)
                ' end. Station offsets are later laid off from the ST end against this direction.
                Dx = XcrdST(SecNo) - XcrdSB(SecNo)
                Dy = YcrdST(SecNo) - YcrdSB(SecNo)
                Dim theta As Double 'angle of the cross section from x axis
                theta = Math.Atan(Dy / Dx)

                ' Atan only returns angles between -pi/2 and pi/2. So when Dx is negative, the
                ' angle is moved into the left half-plane by adding or subtracting pi, depending
                ' on the sign of Dy. Example: Dx = -1 and Dy = 1 give Atan = -pi/4, which is
                ' corrected to 3pi/4.
                If Dx >= 0 Then
                Else
                    If Dy >= 0 Then
                        theta = Math.PI + theta
                    Else
                        theta = -Math.PI + theta
                    End If
                End If


                ' This first shape is a thick 5-unit line along the transect over the blocked
                ' stretch. The fill between sections is a separate, thinner path built further
                ' down.
                Dim Shp As Shapes.Path
                Shp = New Shapes.Path
                Shp.Name = "IneffectiveFlowLeft"
                Shp.Stroke = Brushes.Gray
                Shp.StrokeThickness = 5
                Shp.ToolTip = "Blocked Obstruction Area Left"

                'Draw ineffective flow block at the left of the section
                'X1 X2    'varibles for a starting point of upstream - these values are critical   
                'Y1 Y2    'coordinates plan view for the transect and ineffective flow

                sData = ""
                Dim XL As Single = 0.0

                Dim Wse As Single
                ' Element 1 of StaInEffL holds the stage of the left area and element 0 holds its
                ' station. A stage of zero or less means no left segment is drawn and the carried
                ' left segment is cleared.
                Wse = StaInEffL(1, SecNo)

                If Wse > 0 And InEffLB(SecNo) Then

                    ' Finds the station where the ground, read from the first row onward, first
                    ' drops below the stage. Rows whose station and elevation are both zero or
                    ' less count as empty and are skipped.
                    For X = 1 To MaxSecPts
                        If StaEl(X, 0, SecNo) > 0 Or
                           StaEl(X, 1, SecNo) > 0 Then

                            ' The first point below the stage whose predecessor is at or above it
                            ' is interpolated back toward that predecessor. Example: points (10,
                            ' 105) and (20, 95) with stage 100 give zDY = 10 * 5 / 10 = 5, so XL =
                            ' 20 - 5 = 15. If the predecessor is also below the stage, the point's
                            ' own station is used. Row 1 is never tested, and XL stays 0 if no
                            ' point qualifies.
                            If Wse > StaEl(X, 1, SecNo) And X > 1 Then
                                If Wse <= StaEl(X - 1, 1, SecNo) Then
                                    Dim zDY As Single =
                                    StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo)
                                    zDY *= (Wse - StaEl(X, 1, SecNo))
                                    zDY /= Abs(StaEl(X, 1, SecNo) - StaEl(X - 1, 1, SecNo))
                                    XL = StaEl(X, 0, SecNo) - zDY
                                    Exit For
                                Else
                                    XL = StaEl(X, 0, SecNo)
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    X1 = XL 'cross section offset
                    ' Converts the station into plan coordinates by stepping back from the ST end
                    ' along the transect. For example, station 15 with theta = 0 lands 15 units
                    ' left of XcrdST, at the same Y.
                    Dx = X1 * Math.Cos(theta)
                    Dy = X1 * Math.Sin(theta)
                    X1 = XcrdST(SecNo) - Dx
                    Y1 = YcrdST(SecNo) - Dy

                    ' The other end of the line is the left area's own station, converted in the
                    ' same way.
                    X2 = StaInEffL(0, SecNo) 'cross section offset
                    Dx = X2 * Math.Cos(theta)
                    Dy = X2 * Math.Sin(theta)
                    X2 = XcrdST(SecNo) - Dx
                    Y2 = YcrdST(SecNo) - Dy
                    '---------------------------------------------------
                    sData = " M " & Convert.ToString(XCanvasPl(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPl(Y1), CultureInfo.InvariantCulture)
                    sData += " L " & Convert.ToString(XCanvasPl(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPl(Y2), CultureInfo.InvariantCulture)
                    ' InvariantCulture keeps the decimal point as a period. A culture with a comma
                    ' decimal separator would clash with the comma between X and Y, and the markup
                    ' would not parse as intended.
                    Shp.Data = System.Windows.Media.Geometry.Parse(sData)
                    CanvasPl.Children.Add(Shp)

                    ' A fill is drawn only when the previous section also had a left segment;
                    ' zeros in the carried X values mean it did not. The polygon joins the current
                    ' outer end, the current station end, the previous station end and the
                    ' previous outer end, then closes at the start.
                    If X1k > 0 And X2k > 0 Then
                        Shp = New Shapes.Path
                        Shp.Name = "IneffectiveFlowLeft"
                        Shp.Stroke = Brushes.Gray
                        Shp.StrokeThickness = 1
                        Shp.Fill = Brushes.Gray
                        Shp.ToolTip = "Blocked Obstruction Area Left"
                        sData = " M " & Convert.ToString(XCanvasPl(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPl(Y1), CultureInfo.InvariantCulture)
                        sData += " L " & Convert.ToString(XCanvasPl(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPl(Y2), CultureInfo.InvariantCulture)
                        sData += " L " & Convert.ToString(XCanvasPl(X2k), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPl(Y2k), CultureInfo.InvariantCulture)
                        sData += " L " & Convert.ToString(XCanvasPl(X1k), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPl(Y1k), CultureInfo.InvariantCulture)
                        sData += " L " & Convert.ToString(XCanvasPl(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPl(Y1), CultureInfo.InvariantCulture)

                        Shp.Data = System.Windows.Media.Geometry.Parse(sData)
                        CanvasPl.Children.Add(Shp)
                    End If

                    ' Keeps this section's segment so the next section can be joined to it.
                    X1k = X1
                    Y1k = Y1
                    X2k = X2
                    Y2k = Y2
                Else
                    ' No positive stage or no left flag, so the chain of left fills is broken
                    ' here.
                    X1k = 0.0
                    Y1k = 0.0
                    X2k = 0.0
                    Y2k = 0.0
                End If


                'Draw ineffective flow block at the right of the section
                'X1 X2    'varibles for a starting point of upstream - these values are critical 
                'Y1 Y2    'coordinates plan view for the transect and ineffective flow

                If StaInEffR(0, SecNo) > StaInEffL(0, SecNo) Then
                    ' The right block is considered only when its station lies right of the left
                    ' area's station. Otherwise the outer Else clears the carried right segment.
                    Shp = New Shapes.Path
                    Shp.Name = "IneffectiveFlowRight"
                    Shp.StrokeThickness = 5
                    Shp.Stroke = Brushes.Gray
                    Shp.Fill = Brushes.Gray
                    Shp.ToolTip = "Blocked Obstruction Area Right"

                    sData = ""
                    XL = 0.0
                    Dim YL As Single = 0.0

                    'X2 and y2 are endpoints located where the right Blocked Obstruction area sideway away from the bank
                    X1 = StaInEffR(0, SecNo) 'cross section offset
                    Y1 = 0
                    X2 = 0
                    Y2 = 0

                    Dim Wse1 As Single
                    ' Element 1 of StaInEffR is the right stage; zero or less skips the right
                    ' segment.
                    Wse1 = StaInEffR(1, SecNo) 'Wse elevation point
                    If Wse1 > 0 And InEffRB(SecNo) Then
                        XL = 0.0

                        ' Searches right of the right station for the first point where the ground
                        ' rises to the stage. When the predecessor is at or below the stage, the
                        ' station is interpolated between the two points. Example: (80, 95) and
                        ' (90, 105) with stage 100 give DZ = 10 * 5 / 10 = 5, so XL = 85. If no
                        ' point qualifies, XL stays 0 and the outer end falls on the ST end of the
                        ' transect.
                        For X = 1 To MaxSecPts
                            If StaEl(X, 0, SecNo) > X1 And
                               StaEl(X, 1, SecNo) > 0 Then
                                If Wse1 <= StaEl(X, 1, SecNo) And X > 1 Then
                                    If Wse1 >= StaEl(X - 1, 1, SecNo) Then

                                        Dim DZ As Single =
                                        StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo)
                                        DZ *= (Wse1 - StaEl(X - 1, 1, SecNo))
                                        DZ /= Abs(StaEl(X, 1, SecNo) - StaEl(X - 1, 1, SecNo))
                                        XL = StaEl(X - 1, 0, SecNo) + DZ
                                        Exit For
                                    Else
                                        XL = StaEl(X, 0, SecNo)
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                        ' On this side X1 is the inner end (the right station) and X2 the outer
                        ' end (the ground crossing), the reverse of the left side. Both ends use
                        ' the theta of the current section.
                        X2 = XL 'cross section offset
                        Dx = X1 * Math.Cos(theta)
                        Dy = X1 * Math.Sin(theta)
                        X1 = XcrdST(SecNo) - Dx
                        Y1 = YcrdST(SecNo) - Dy

                        Dx = X2 * Math.Cos(theta)
                        Dy = X2 * Math.Sin(theta)
                        X2 = XcrdST(SecNo) - Dx
                        Y2 = YcrdST(SecNo) - Dy


                        sData = " M " & Convert.ToString(XCanvasPl(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPl(Y1), CultureInfo.InvariantCulture)
                        sData += " L " & Convert.ToString(XCanvasPl(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPl(Y2), CultureInfo.InvariantCulture)

                        Shp.Data = System.Windows.Media.Geometry.Parse(sData)
                        CanvasPl.Children.Add(Shp)

                        ' Joins to the previous section's right segment, if one was carried, with
                        ' the same four-corner polygon as on the left.
                        If X1kR > 0 And X2kR > 0 Then
                            Shp = New Shapes.Path
                            Shp.Name = "IneffectiveFlowRight"
                            Shp.Stroke = Brushes.Gray
                            Shp.StrokeThickness = 1
                            Shp.Fill = Brushes.Gray
                            Shp.ToolTip = "Blocked Obstruction Area Right"
                            sData = " M " & Convert.ToString(XCanvasPl(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPl(Y1), CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(XCanvasPl(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPl(Y2), CultureInfo.InvariantCulture)

                            sData += " L " & Convert.ToString(XCanvasPl(X2kR), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPl(Y2kR), CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(XCanvasPl(X1kR), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPl(Y1kR), CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(XCanvasPl(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPl(Y1), CultureInfo.InvariantCulture)

                            Shp.Data = System.Windows.Media.Geometry.Parse(sData)
                            CanvasPl.Children.Add(Shp)
                        End If

                        ' Kept for the next section's right fill.
                        X1kR = X1
                        Y1kR = Y1
                        X2kR = X2
                        Y2kR = Y2
                    Else
                        X1kR = 0.0
                        Y1kR = 0.0
                        X2kR = 0.0
                        Y2kR = 0.0
                    End If
                Else
                    ' The right station is not past the left one, so no right segment exists and
                    ' the chain breaks.
                    X1kR = 0.0
                    Y1kR = 0.0
                    X2kR = 0.0
                    Y2kR = 0.0
                End If
            Else
                'We go to the next section ; that is not blcoked obstruction
                X1k = 0.0
                ' A section with neither flag breaks both chains, so no fill spans it.
                Y1k = 0.0
                X2k = 0.0
                Y2k = 0.0
                X1kR = 0.0
                Y1kR = 0.0
                X2kR = 0.0
                Y2kR = 0.0
            End If
        Next

    End Sub

    ''' <summary>
    ''' Works on the section in SecNo rather than a section passed in. Wse is used only to hide
    ''' areas whose stage lies below it while ResultsAreCurrent is set. Each side becomes a closed
    ''' polygon in station/elevation space. Stations are shifted by Scx and every point is mapped
    ''' through XCanvasCh and YCanvasCh.
    ''' </summary>
    Private Sub DrawIneffectFlow(Wse As Single)

        Dim Shp As Shapes.Path
        Dim Sxy As Single

        Shp = New Shapes.Path
        Shp.Name = "IneffectiveFlowLeft"
        ' While ImAddingIneffL is set, the shape is a dashed dark red outline that ignores hit
        ' testing, so mouse input reaches what lies beneath it. Its fill still shows whether the
        ' area is blocked (opaque gray) or only ineffective (half-transparent green).
        If ImAddingIneffL Then
            Shp.IsHitTestVisible = False
            Shp.Stroke = Brushes.DarkRed
            Shp.StrokeThickness = 3
            Shp.StrokeDashArray = LineDashArray
            If InEffLB(SecNo) Then
                Shp.Fill = Brushes.Gray
                Shp.Opacity = 1
            Else
                Shp.Fill = Brushes.Green
                Shp.Opacity = 0.5
            End If
        Else
            ' Outside editing, blocked areas are opaque gray with a matching tooltip, and
            ' ineffective areas are translucent green.
            If InEffLB(SecNo) Then ' draw as BOA
                Shp.Stroke = Brushes.Gray
                Shp.StrokeThickness = 1
                Shp.Fill = Brushes.Gray
                Shp.Opacity = 1
                Shp.ToolTip = "Blocked Obstruction Area Left"
            Else
                Shp.Stroke = Brushes.DarkGreen
                Shp.StrokeThickness = 1
                Shp.Fill = Brushes.Green
                Shp.Opacity = 0.5
                Shp.ToolTip = "Ineffective Flow Area Left"
            End If
        End If

        sData = ""
        Dim Xl As Single = 0.0 'X coods of end of ineffective flow away from bank
        Dim Yl As Single = 0.0 'Y coods of end of ineffective flow away from bank

        Dim Hl As Single 'Stage of the ineffective flow  at the left of the section
        Dim DZ As Single 'height of the triangle used for interpolations

        Hl = StaInEffL(1, SecNo)
        ' With current results, a stage below the given water surface is set to zero, so the left
        ' area is not drawn at all.
        If ResultsAreCurrent Then
            If Hl < Wse Then Hl = 0
        End If
        If Hl > 0 Then

            ' Uses the same descending-crossing search as the plan view: the start point is where
            ' the ground falls below Hl, interpolated between the crossing pair. Yl is set to Hl,
            ' so the polygon starts on the stage line.
            For X = 1 To MaxSecPts
                If StaEl(X, 0, SecNo) > 0 Or
                   StaEl(X, 1, SecNo) > 0 Then

                    If Hl > StaEl(X, 1, SecNo) And X > 1 Then
                        If Hl <= StaEl(X - 1, 1, SecNo) Then
                            DZ =
                            StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo)
                            DZ *= (Hl - StaEl(X, 1, SecNo))
                            DZ /= Abs(StaEl(X, 1, SecNo) - StaEl(X - 1, 1, SecNo))
                            Yl = Hl
                            Xl = StaEl(X, 0, SecNo) - DZ
                            Exit For
                        Else
                            Yl = Hl
                            Xl = StaEl(X, 0, SecNo)
                            Exit For
                        End If
                    End If
                End If
            Next

            X1 = Xl + Scx
            Y1 = Yl
            sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)

            Sxy = X1
            ' Z keeps the index where the search stopped. If no crossing was found, the loop ran
            ' to completion and Z is MaxSecPts + 1, so the next loop adds no ground points.
            Z = X

            ' Adds every ground point that lies below the stage and left of the area's station.
            ' This traces the bed under the area from the start point toward the station.
            For X = Z To MaxSecPts
                If StaEl(X, 0, SecNo) > 0 Or
                   StaEl(X, 1, SecNo) > 0 Then

                    If Hl > StaEl(X, 1, SecNo) And StaEl(X, 0, SecNo) < StaInEffL(0, SecNo) Then
                        Yl = StaEl(X, 1, SecNo)
                        Xl = StaEl(X, 0, SecNo)
                        X2 = Xl + Scx
                        Y2 = Yl

                        sData += " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                    End If

                End If
            Next

            Xl = 0.0
            Yl = 0.0
            ' Ends the bed trace at the area's station. For the first point right of the station
            ' whose predecessor is at or left of it, the ground elevation at the station is
            ' interpolated. Example: (40, 96) and (50, 92) with station 45 give Dy = 4, Dx = 10,
            ' DZ = 5 * 4 / 10 = 2, so Yl = 94. If that ground lies above the stage, the end point
            ' falls back onto the start point.
            For X = 1 To MaxSecPts
                If StaEl(X, 0, SecNo) > 0 Or
                   StaEl(X, 1, SecNo) > 0 Then
                    If StaEl(X, 0, SecNo) > StaInEffL(0, SecNo) And X > 1 Then
                        If StaEl(X - 1, 0, SecNo) <= StaInEffL(0, SecNo) Then
                            Dy = StaEl(X - 1, 1, SecNo) - StaEl(X, 1, SecNo)
                            Dx = Abs(StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo))
                            DZ = StaEl(X, 0, SecNo) - StaInEffL(0, SecNo)
                            DZ = DZ * Dy / Dx
                            Yl = StaEl(X, 1, SecNo) + DZ
                            If Yl > Hl Then
                                X2 = X1
                                Y2 = Y1
                            Else
                                Xl = StaInEffL(0, SecNo)
                                X2 = Xl + Scx
                                Y2 = Yl
                            End If
                            sData += " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                        Else
                            ' If the predecessor is also past the station, this point's own
                            ' elevation is placed at the station.
                            Yl = StaEl(X, 1, SecNo)
                            Xl = StaInEffL(0, SecNo)
                            X2 = Xl + Scx
                            Y2 = Yl

                            sData += " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                        End If
                        ' Only the first point past the station is used.
                        Exit For
                    End If
                End If
            Next


            'X1+ -----------X2
            '                \    X3
            '                 \   +
            '                  \  | dy
            '                   \ |
            '                    \|
            '                     +
            '                     Y1
            X3 = X2
            Y3 = Y1

            ' The vertical edge rises at the station's X up to the stage level Y1, and the last
            ' segment runs back along the stage to the start point, as in the sketch.
            sData += " L " & Convert.ToString(XCanvasCh(X3), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y3), CultureInfo.InvariantCulture)

            'Close the ineffective flow area
            sData += " L " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)

            'redefine the sData as geometry
            Shp.Data = System.Windows.Media.Geometry.Parse(sData)
            ' Reached only when Hl is positive, so a zero or suppressed stage leaves no left
            ' shape.
            CanvasCh.Children.Add(Shp)
        End If

        'right ineffective area
        '======================


        If StaInEffR(0, SecNo) > StaInEffL(0, SecNo) Then
            ' The right area is drawn only when its station lies right of the left station, using
            ' a new shape so the left one is not changed.
            Shp = New Shapes.Path
            Shp.Name = "IneffectiveFlowRight"
            ' Styling follows the left side, driven by ImAddingIneffR and InEffRB.
            If ImAddingIneffR Then
                Shp.IsHitTestVisible = False
                Shp.Stroke = Brushes.DarkRed
                Shp.StrokeThickness = 3
                Shp.StrokeDashArray = LineDashArray
                If InEffRB(SecNo) Then
                    Shp.Fill = Brushes.Gray
                    Shp.Opacity = 1
                Else
                    Shp.Fill = Brushes.Green
                    Shp.Opacity = 0.5
                End If
            Else
                If InEffRB(SecNo) Then ' draw as BOA
                    Shp.Stroke = Brushes.Gray
                    Shp.StrokeThickness = 1
                    Shp.Fill = Brushes.Gray
                    Shp.Opacity = 1
                    Shp.ToolTip = "Blocked Obstruction Area Right"
                Else
                    Shp.Stroke = Brushes.DarkGreen
                    Shp.StrokeThickness = 1
                    Shp.Fill = Brushes.Green
                    Shp.Opacity = 0.5
                    Shp.ToolTip = "Ineffective Flow Area Right"
                End If
            End If

            sData = ""
            Xl = 0.0 'X coods of end of ineffective flow away from bank
            Yl = 0.0 'Y coods of end of ineffective flow away from bank

            'draw caps
            X1 = 0.0
            ' X1 and Y1 are cleared so that a missing start point cannot reuse the left polygon's
            ' corner.
            Y1 = 0.0

            Dim Hr As Single 'Stage of the ineffective flow  at the right of the section

            Hr = StaInEffR(1, SecNo)
            ' Same suppression rule as for the left stage.
            If ResultsAreCurrent Then
                If Hr < Wse Then Hr = 0
            End If
            If Hr > 0 Then

                ' Sets the start point on the bed at the right station, interpolating the ground
                ' elevation there as on the left side. If that ground lies above Hr, the loop
                ' exits with sData still empty, and no right shape is produced.
                For X = 1 To MaxSecPts
                    If StaEl(X, 0, SecNo) > 0 Or
                       StaEl(X, 1, SecNo) > 0 Then

                        If StaEl(X, 0, SecNo) > StaInEffR(0, SecNo) And X > 1 Then
                            If StaEl(X - 1, 0, SecNo) <= StaInEffR(0, SecNo) Then
                                Dy = StaEl(X - 1, 1, SecNo) - StaEl(X, 1, SecNo)
                                Dx = Abs(StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo))
                                DZ = StaEl(X, 0, SecNo) - StaInEffR(0, SecNo)
                                DZ = DZ * Dy / Dx
                                Yl = StaEl(X, 1, SecNo) + DZ
                                If Yl > Hr Then
                                    Exit For 'break out of loop
                                Else
                                    Xl = StaInEffR(0, SecNo)
                                    X1 = Xl + Scx
                                    Y1 = Yl
                                    sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                                    Exit For
                                End If
                            Else
                                Yl = StaEl(X, 1, SecNo)
                                Xl = StaInEffR(0, SecNo)
                                X1 = Xl + Scx
                                Y1 = Yl
                                sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' Adds each ground point that lies right of the station and below the stage. Z
                ' ends on the last such point, so the crossing search below starts from there.
                If sData <> "" Then
                    Z = X

                    For X = 1 To MaxSecPts
                        If StaEl(X, 0, SecNo) > 0 Or
                           StaEl(X, 1, SecNo) > 0 Then

                            If Hr > StaEl(X, 1, SecNo) And StaEl(X, 0, SecNo) > StaInEffR(0, SecNo) Then
                                Yl = StaEl(X, 1, SecNo)
                                Xl = StaEl(X, 0, SecNo)
                                X2 = Xl + Scx
                                Y2 = Yl

                                sData += " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                                Z = X
                            End If

                        End If
                    Next
                End If

                '+------X3--------+
                '|                |
                '|Hr              |
                '|                |
                '|                |
                '+                X1+---X2
                '                           \ 
                '                            + 
                '                            |\ dy
                '                            | \
                '                            |  +


                Dim LowChanY As Single = StaInEffR(0, SecNo) 'This point is the low point on channel

                Yl = 0.0
                Xl = 0.0
                ' Looks for the point where the bed rises back to the stage Hr, interpolating
                ' upward between the crossing pair as the plan-view right search does. Xl and Yl
                ' stay 0 if no point qualifies.
                For X = Z To MaxSecPts
                    If StaEl(X, 0, SecNo) >= LowChanY - Scx And StaEl(X, 1, SecNo) > 0 Then
                        If Hr <= StaEl(X, 1, SecNo) And X > 1 Then
                            If Hr >= StaEl(X - 1, 1, SecNo) Then
                                DZ = StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo)
                                DZ *= (Hr - StaEl(X - 1, 1, SecNo))
                                DZ /= Abs(StaEl(X, 1, SecNo) - StaEl(X - 1, 1, SecNo))
                                Yl = Hr
                                Xl = StaEl(X - 1, 0, SecNo) + DZ
                                Exit For
                            Else
                                Yl = Hr
                                Xl = StaEl(X, 0, SecNo)
                                Exit For
                            End If
                        End If
                    End If
                Next

                X2 = Xl + Scx
                Y2 = Yl
                ' No start point was set, so the method returns before any right path is parsed.
                If sData = "" Then Exit Sub

                sData += " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

                ' The top corner sits at the right station on the stage. The polygon runs from the
                ' bed start along the bed to the crossing, across the stage to this corner, and
                ' down to the start.
                X3 = StaInEffR(0, SecNo) + Scx
                Y3 = Hr

                sData += " L " & Convert.ToString(XCanvasCh(X3), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y3), CultureInfo.InvariantCulture)

                'Close the ineffective flow area
                sData += " L " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)

                'redefine the sData as geometry
                Shp.Data = System.Windows.Media.Geometry.Parse(sData)
                ' The finished right polygon is added after the left one, so it is drawn over it
                ' where the two overlap.
                CanvasCh.Children.Add(Shp)
            End If
        End If

    End Sub
End Class
