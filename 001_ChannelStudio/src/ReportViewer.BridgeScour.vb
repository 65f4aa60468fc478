' Draws bridge scour onto the channel cross-section canvas CanvasCh for one section. It draws a
' solid DarkGoldenrod outline of bed scour lowered below the ground points between two station
' limits, plus one dashed outline for each pier that has pier scour. Ground elevations come from
' the StaEl station/elevation table. Scour depths come from per-section left overbank, channel and
' right overbank arrays, chosen by comparing a station with BStaL and BStaR. Every station is
' shifted by Scx before XCanvasCh and YCanvasCh map it to the canvas, and the method leaves its
' last values in the class-level SecNo, X1, Y1, X2, Y2, Dx, Dy and sData.
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class ReportViewer
    Inherits Window





    Public Sub DrawBridgeScour(SNo As Integer, wse As Single, Scx As Single, leftInt As Single, rightInt As Single)

        ' SecNo is set first because every array lookup below is indexed by it.
        SecNo = SNo

        Dim SNx As Single = LCrdEl(SecNo)
        ' Both ends of the outline start at the water surface wse unless a limit is clamped to an
        ' abutment below.
        Dim SNy As Single = wse
        Dim SX As Single = wse

        Dim Path As New Path
        Path.Stroke = System.Windows.Media.Brushes.DarkGoldenrod
        Path.StrokeThickness = 3
        Path.IsHitTestVisible = False
        ' The outline is built as WPF path-markup text and parsed once it is complete.
        sData = ""

        Dim ScourD As Single

        Dim TX As Single
        ' A left limit short of StaAbL is moved to StaAbL, and the ground elevation there becomes
        ' the left end height instead of wse.
        If leftInt < StaAbL(SecNo) And StaAbL(SecNo) > 0 Then
            leftInt = StaAbL(SecNo)
            For X = 1 To MaxSecPts
                ' Points whose station and elevation are both zero are treated as empty slots and
                ' skipped.
                If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) > 0 Then
                    If StaEl(X, 0, SecNo) > StaAbL(SecNo) And X > 1 Then
                        If StaEl(X - 1, 0, SecNo) <= StaAbL(SecNo) Then
                            ' Linear interpolation between the bracketing points, e.g. (10, 100)
                            ' and (20, 95) with StaAbL 12: Dy 5, Dx 10, TX 8*5/10 = 4, Y1 = 95+4 =
                            ' 99.
                            Dy = StaEl(X - 1, 1, SecNo) - StaEl(X, 1, SecNo)
                            Dx = Math.Abs(StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo))
                            TX = StaEl(X, 0, SecNo) - StaAbL(SecNo)
                            TX = TX * Dy / Dx
                            Y1 = StaEl(X, 1, SecNo) + TX
                            Exit For
                        Else
                            ' If the previous point is already past StaAbL, that point's elevation
                            ' is used without interpolation.
                            Y1 = StaEl(X, 1, SecNo)
                            Exit For
                        End If
                    End If
                End If
            Next
            SNy = Y1
        End If

        ' The right limit is clamped the same way, but only when StaAbR lies inside the section,
        ' i.e. below its largest station.
        If rightInt > StaAbR(SecNo) And StaAbR(SecNo) < FindMaxSta(SecNo) Then
            rightInt = StaAbR(SecNo)
            For X = 1 To MaxSecPts
                If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) > 0 Then
                    If StaEl(X, 0, SecNo) > StaAbR(SecNo) And X > 1 Then
                        If StaEl(X - 1, 0, SecNo) <= StaAbR(SecNo) Then
                            Dy = StaEl(X - 1, 1, SecNo) - StaEl(X, 1, SecNo)
                            Dx = Math.Abs(StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo))
                            TX = StaEl(X, 0, SecNo) - StaAbR(SecNo)
                            TX = TX * Dy / Dx
                            Y1 = StaEl(X, 1, SecNo) + TX
                            Exit For
                        Else
                            Y1 = StaEl(X, 1, SecNo)
                            Exit For
                        End If
                    End If
                End If
            Next
            SX = Y1
        End If


        'Find scour at leftInt
        ScourD = 0.0
        X1 = leftInt
        Y1 = SNy

        ' Invariant culture keeps the decimal point a period, so the commas stay unambiguous
        ' separators in the markup that Geometry.Parse reads.
        sData = " M " & Convert.ToString(XCanvasCh(X1 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)

        'Now add bed scour points at leftInt bank and right bank
        X2 = X1
        ' The scour depth for a station depends on its zone: left overbank before BStaL, channel
        ' from BStaL to BStaR, right overbank after BStaR.
        If X2 < BStaL(SecNo) Then
            ScourD = ScourDepthBedLOB(SecNo)
        ElseIf X2 >= BStaL(SecNo) And X2 <= BStaR(SecNo) Then
            ScourD = ScourDepthBedCh(SecNo)
        ElseIf X2 > BStaR(SecNo) Then
            ScourD = ScourDepthBedROB(SecNo)
        End If

        ' The outline first drops vertically from the left end height by the scour depth for that
        ' zone.
        Y2 = Y1 - ScourD

        sData = sData & " L " & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

        For Y = 1 To MaxSecPts
            ' Only points strictly past leftInt are taken, since leftInt itself was already
            ' emitted above.
            If StaEl(Y, 0, SecNo) > leftInt And StaEl(Y, 0, SecNo) <= rightInt Then

                X2 = StaEl(Y, 0, SecNo)

                If X2 < BStaL(SecNo) Then
                    ScourD = ScourDepthBedLOB(SecNo)
                ElseIf X2 = BStaL(SecNo) Then
                    ScourD = ScourDepthBedLOB(SecNo)
                    Y2 = StaEl(Y, 1, SecNo) - ScourD
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                    ScourD = ScourDepthBedCh(SecNo)
                ElseIf X2 > BStaL(SecNo) And X2 < BStaR(SecNo) Then
                    ScourD = ScourDepthBedCh(SecNo)
                ElseIf X2 = BStaR(SecNo) Then
                    ScourD = ScourDepthBedCh(SecNo)
                    Y2 = StaEl(Y, 1, SecNo) - ScourD
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                    ScourD = ScourDepthBedROB(SecNo)
                ElseIf X2 > BStaR(SecNo) And X2 <= rightInt Then
                    ScourD = ScourDepthBedROB(SecNo)
                ElseIf X2 <= rightInt Then
                    ScourD = ScourDepthBedROB(SecNo)
                End If

                ' Each ground point inside the limits is lowered by its zone depth, e.g. elevation
                ' 96 with channel scour 2 gives a vertex at 94.
                Y2 = StaEl(Y, 1, SecNo) - ScourD
                sData = sData & " L " & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

            End If
        Next


        X2 = rightInt
        ' The right end reuses the last ScourD chosen in the loop, or the leftInt depth if no
        ' points fell inside the limits, then rises back to SX.
        Y2 = SX - ScourD

        sData = sData & " L " & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

        Y2 = SX
        sData = sData & " L " & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

        Path.Data = Geometry.Parse(sData)
        ' Non-hit-testable paths added to CanvasCh overlay the section without taking mouse input.
        CanvasCh.Children.Add(Path)

        Dim WelD As Single

        For Z = 1 To MaxPiers
            ' Only piers with a positive scour depth get a hole outline.
            If ScourDepthPiers(Z, SecNo) > 0 Then
                ScourD = 0.0

                Dim PierWid As Single = PierStaWid(Z, 0, SecNo)
                Dim PierDx As Single
                Dim PierDy As Single
                For X = 1 To MaxSecPts
                    ' PierStaWid(Z, 0) is used as the pier centre station; the ground elevation
                    ' there is interpolated between the bracketing points, or taken directly on an
                    ' exact station match.
                    If StaEl(X - 1, 0, SecNo) < PierWid And StaEl(X, 0, SecNo) > PierWid Then

                        PierDy = StaEl(X - 1, 1, SecNo) - StaEl(X, 1, SecNo)
                        PierDx = Math.Abs(StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo))
                        TX = StaEl(X, 0, SecNo) - PierWid
                        TX = TX * PierDy / PierDx
                        Dim C2 As Single = StaEl(X, 1, SecNo) + TX
                        WelD = C2
                        Exit For

                    ElseIf StaEl(X, 0, SecNo) = PierWid Then

                        WelD = StaEl(X, 1, SecNo)
                        Exit For

                    End If
                Next

                ' Each pier gets its own dashed Path, built and added independently of the bed
                ' outline.
                Path = New Path
                Path.Stroke = System.Windows.Media.Brushes.DarkGoldenrod
                Path.StrokeThickness = 3
                Path.StrokeDashArray = LineDashArray
                Path.IsHitTestVisible = False
                sData = ""

                ' The hole's left rim sits on the ScourPierStaElL point, lowered by the bed scour
                ' for that point's zone.
                If ScourPierStaElL(Z, 0, SecNo) < BStaL(SecNo) Then
                    ScourD = ScourDepthBedLOB(SecNo)
                ElseIf ScourPierStaElL(Z, 0, SecNo) >= BStaL(SecNo) And ScourPierStaElL(Z, 0, SecNo) <= BStaR(SecNo) Then
                    ScourD = ScourDepthBedCh(SecNo)
                ElseIf ScourPierStaElL(Z, 0, SecNo) > BStaR(SecNo) Then
                    ScourD = ScourDepthBedROB(SecNo)
                End If

                X1 = ScourPierStaElL(Z, 0, SecNo)
                Y1 = ScourPierStaElL(Z, 1, SecNo) - ScourD
                sData = " M " & Convert.ToString(XCanvasCh(X1 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)

                If PierStaWid(Z, 0, SecNo) < BStaL(SecNo) Then
                    ScourD = ScourDepthBedLOB(SecNo)
                ElseIf PierStaWid(Z, 0, SecNo) >= BStaL(SecNo) And PierStaWid(Z, 0, SecNo) <= BStaR(SecNo) Then
                    ScourD = ScourDepthBedCh(SecNo)
                ElseIf PierStaWid(Z, 0, SecNo) > BStaR(SecNo) Then
                    ScourD = ScourDepthBedROB(SecNo)
                End If

                ' The left pier face is the centre minus half the width in PierStaWid(Z, 1).
                X2 = PierStaWid(Z, 0, SecNo) - PierStaWid(Z, 1, SecNo) * 0.5
                ' The hole bottom stacks pier scour on bed scour below the ground at the pier,
                ' e.g. WelD 95, pier scour 3, channel scour 1 gives 91.
                Y2 = WelD - ScourDepthPiers(Z, SecNo) - ScourD

                Dim x4 As Single = X2
                Dim x3 As Single = X1
                Dim y3 As Single = Y1
                Dim y4 As Single = Y2

                ' The cubic Bezier's control points pair the face station with the rim height and
                ' the rim station with the bottom height, giving a curved side wall instead of a
                ' straight slope.
                sData = sData & " C " & Convert.ToString(XCanvasCh(x4 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(y3), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasCh(x3 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(y4), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

                X2 = PierStaWid(Z, 0, SecNo) + PierStaWid(Z, 1, SecNo) * 0.5
                ' A flat segment across the pier width forms the hole floor at HoleY.
                sData = sData & " L " & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                Dim HoleY As Single = Y2


                If ScourPierStaElR(Z, 0, SecNo) < BStaL(SecNo) Then
                    ScourD = ScourDepthBedLOB(SecNo)
                ElseIf ScourPierStaElR(Z, 0, SecNo) >= BStaL(SecNo) And ScourPierStaElR(Z, 0, SecNo) <= BStaR(SecNo) Then
                    ScourD = ScourDepthBedCh(SecNo)
                ElseIf ScourPierStaElR(Z, 0, SecNo) > BStaR(SecNo) Then
                    ScourD = ScourDepthBedROB(SecNo)
                End If

                X2 = ScourPierStaElR(Z, 0, SecNo)
                Y2 = ScourPierStaElR(Z, 1, SecNo) - ScourD

                ' The right wall mirrors the left, curving up from the right face to the
                ' ScourPierStaElR point lowered by its zone depth.
                x4 = X2
                x3 = PierStaWid(Z, 0, SecNo) + PierStaWid(Z, 1, SecNo) * 0.5
                y3 = HoleY
                y4 = Y2

                sData = sData & " C " & Convert.ToString(XCanvasCh(x4 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(y3), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasCh(x3 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(y4), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

                Path.Data = Geometry.Parse(sData)
                CanvasCh.Children.Add(Path)

            End If

        Next

    End Sub


End Class
