' Draws the scour profile for the current cross section SecNo onto the CanvasCh canvas as WPF Path
' shapes built from path-markup strings. One solid line follows the ground points between two
' horizontal limits. Each point is lowered by a bed-scour depth chosen by whether its station lies
' in the left overbank, the channel or the right overbank. A dashed, trough-shaped outline is then
' added for each pier that has scour, and solid ones for the left and right abutments. Ground
' elevations at abutment and pier stations come from linear interpolation between adjacent StaEl
' points, and every station is shifted by Scx before it is converted to canvas units.
Imports Microsoft.VisualBasic.Logging
Imports C1.WPF.FlexGrid
Imports C1.WPF
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
	Inherits Window
    ''' <summary>
    ''' Inside DrawBridgeScour the parameter of the same name hides this field, so that method uses
    ''' the offset passed in and neither reads nor changes this field.
    ''' </summary>
    Dim Scx As Single

    ''' <summary>
    ''' Adds one bed-scour path plus one path per scoured pier and per scoured abutment to CanvasCh,
    ''' without removing anything already on it. wse is the end elevation used when no abutment
    ''' clamps a limit, leftInt and rightInt bound the line, and Scx is added to every station
    ''' before XCanvasCh.
    ''' </summary>
    Public Sub DrawBridgeScour(wse As Single, Scx As Single, leftInt As Single, rightInt As Single)
        Dim Ysize, yleft, yright As Single
        Dim X0, Y0 As Single

        Ysize = LCrdEl(SecNo)
        yleft = wse
        yright = wse
        Dim Path As New Path
        Path.Stroke = Brushes.DarkGoldenrod
        Path.StrokeThickness = 3
        Path.IsHitTestVisible = False
        sData = ""
        ' When the left limit lies left of a positive left abutment station, the limit moves to
        ' the abutment and the left end elevation becomes the ground there instead of wse. Points
        ' whose station and elevation are both zero are skipped.
        If leftInt < StaAbL(SecNo) And StaAbL(SecNo) > 0 Then
            leftInt = StaAbL(SecNo)
            For X = 1 To MaxSecPts
                If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) > 0 Then
                    If StaEl(X, 0, SecNo) > StaAbL(SecNo) And X > 1 Then
                        If StaEl(X - 1, 0, SecNo) <= StaAbL(SecNo) Then
                            ' Linear interpolation back from point X: with points (10, 100) and
                            ' (20, 90) and the abutment at 15, Dy = 10, Dx = 10, Y0 = 5 * 10 / 10
                            ' = 5, giving 90 + 5 = 95.
                            Dy = StaEl(X - 1, 1, SecNo) - StaEl(X, 1, SecNo)
                            Dx = Math.Abs(StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo))
                            Y0 = StaEl(X, 0, SecNo) - StaAbL(SecNo)
                            Y0 = Y0 * Dy / Dx
                            Y1 = StaEl(X, 1, SecNo) + Y0
                        Else
                            ' Reached when point X-1 is itself past the abutment, for example when
                            ' the first point already lies right of it and X > 1 rejected it; the
                            ' elevation of point X is then taken without interpolation.
                            Y1 = StaEl(X, 1, SecNo)
                        End If
                        Exit For
                    End If
                End If
            Next
            yleft = Y1
        End If

        ' Same search for the right end, applied only when the right limit is past the right
        ' abutment and that abutment lies left of the largest station returned by FindMaxSta; it
        ' finds the first point right of StaAbR and interpolates back toward point X-1.
        If rightInt > StaAbR(SecNo) And StaAbR(SecNo) < FindMaxSta(SecNo) Then
            rightInt = StaAbR(SecNo)
            For X = 1 To MaxSecPts
                If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) > 0 Then
                    If StaEl(X, 0, SecNo) > StaAbR(SecNo) And X > 1 Then
                        If StaEl(X - 1, 0, SecNo) <= StaAbR(SecNo) Then
                            Dy = StaEl(X - 1, 1, SecNo) - StaEl(X, 1, SecNo)
                            Dx = Math.Abs(StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo))
                            Y0 = StaEl(X, 0, SecNo) - StaAbR(SecNo)
                            Y0 = Y0 * Dy / Dx
                            Y1 = StaEl(X, 1, SecNo) + Y0
                        Else
                            Y1 = StaEl(X, 1, SecNo)
                        End If
                        Exit For
                    End If
                End If
            Next
            yright = Y1
        End If

        ' The line starts at the left limit on the end elevation and drops straight down by the
        ' bed depth of the zone holding that station: left overbank below BStaL, channel from
        ' BStaL to BStaR inclusive, right overbank above BStaR.
        Dim ScourBed As Single = 0
        X1 = leftInt
        Y1 = yleft
        ' InvariantCulture keeps the decimal separator a period, so Geometry.Parse can read the
        ' markup even where the system culture writes decimals with a comma.
        sData = " M " & Convert.ToString(XCanvasCh(X1 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
        X2 = X1
        If X2 < BStaL(SecNo) Then
            ScourBed = ScourDepthBedLOB(SecNo)
        ElseIf X2 >= BStaL(SecNo) And X2 <= BStaR(SecNo) Then
            ScourBed = ScourDepthBedCh(SecNo)
        ElseIf X2 > BStaR(SecNo) Then
            ScourBed = ScourDepthBedROB(SecNo)
        End If
        Y2 = Y1 - ScourBed
        sData &= " L " & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
        ' Walks the section points with stations strictly right of leftInt and up to rightInt,
        ' lowering each by its zone's bed depth; the line only runs left to right if StaEl is
        ' stored in increasing station order.
        For Y = 1 To MaxSecPts
            If StaEl(Y, 0, SecNo) > leftInt And StaEl(Y, 0, SecNo) <= rightInt Then
                X2 = StaEl(Y, 0, SecNo)
                If X2 < BStaL(SecNo) Then
                    ScourBed = ScourDepthBedLOB(SecNo)
                ElseIf X2 = BStaL(SecNo) Then
                    ScourBed = ScourDepthBedLOB(SecNo)
                    Y2 = StaEl(Y, 1, SecNo) - ScourBed
                    sData &= " L " & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                    ScourBed = ScourDepthBedCh(SecNo)
                ElseIf X2 > BStaL(SecNo) And X2 < BStaR(SecNo) Then
                    ScourBed = ScourDepthBedCh(SecNo)
                ElseIf X2 = BStaR(SecNo) Then
                    ScourBed = ScourDepthBedCh(SecNo)
                    Y2 = StaEl(Y, 1, SecNo) - ScourBed
                    sData &= " L " & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                    ScourBed = ScourDepthBedROB(SecNo)
                ElseIf X2 > BStaR(SecNo) And X2 <= rightInt Then
                    ScourBed = ScourDepthBedROB(SecNo)
                ElseIf X2 <= rightInt Then
                    ScourBed = ScourDepthBedROB(SecNo)
                End If
                Y2 = StaEl(Y, 1, SecNo) - ScourBed
                sData &= " L " & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
            End If
        Next
        ' Closes at the right limit using the depth of the last zone reached, then rises
        ' vertically to the right end elevation, mirroring the drop at the left end.
        X2 = rightInt
        Y2 = yright - ScourBed
        sData &= " L " & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
        Y2 = yright
        sData &= " L " & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
        Path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(Path)

        'Draw Pier Scour
        For Z = 1 To MaxPiers
            ' Each pier with a positive scour depth gets its own dashed path; PierStaWid holds the
            ' pier's center station at index 0 and its width at index 1.
            If ScourDepthPiers(Z, SecNo) > 0 Then
                Dim piercenter, ypiercenter, Dy, Dx As Single
                Dim X1a, Y1a As Single
                ScourBed = 0
                piercenter = PierStaWid(Z, 0, SecNo)

                ' Finds the ground elevation at the pier center from the first pair of consecutive
                ' points that straddles it, or from a point lying exactly on it; the comparison
                ' reads StaEl at X - 1, so the scan starts from slot 0.
                For X = 1 To MaxSecPts
                    If StaEl(X - 1, 0, SecNo) < piercenter And StaEl(X, 0, SecNo) > piercenter Then
                        Dy = StaEl(X - 1, 1, SecNo) - StaEl(X, 1, SecNo)
                        Dx = Math.Abs(StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo))
                        Y0 = StaEl(X, 0, SecNo) - piercenter
                        Y0 = Y0 * Dy / Dx
                        ypiercenter = StaEl(X, 1, SecNo) + Y0
                        Exit For
                    ElseIf StaEl(X, 0, SecNo) = piercenter Then
                        ypiercenter = StaEl(X, 1, SecNo)
                        Exit For
                    End If
                Next

                Path = New Path
                Path.Stroke = Brushes.DarkGoldenrod
                Path.StrokeThickness = 3
                Path.StrokeDashArray = LineDashArray
                Path.IsHitTestVisible = False
                sData = ""
                ' The hole starts at the left scour limit stored in ScourPierStaElL as station
                ' (index 0) and elevation (index 1), lowered by the bed depth of that station's
                ' zone.
                If ScourPierStaElL(Z, 0, SecNo) < BStaL(SecNo) Then
                    ScourBed = ScourDepthBedLOB(SecNo)
                ElseIf ScourPierStaElL(Z, 0, SecNo) >= BStaL(SecNo) And ScourPierStaElL(Z, 0, SecNo) <= BStaR(SecNo) Then
                    ScourBed = ScourDepthBedCh(SecNo)
                ElseIf ScourPierStaElL(Z, 0, SecNo) > BStaR(SecNo) Then
                    ScourBed = ScourDepthBedROB(SecNo)
                End If
                X1 = ScourPierStaElL(Z, 0, SecNo)
                Y1 = ScourPierStaElL(Z, 1, SecNo) - ScourBed
                sData = " M " & Convert.ToString(XCanvasCh(X1 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)

                If PierStaWid(Z, 0, SecNo) < BStaL(SecNo) Then
                    ScourBed = ScourDepthBedLOB(SecNo)
                ElseIf PierStaWid(Z, 0, SecNo) >= BStaL(SecNo) And PierStaWid(Z, 0, SecNo) <= BStaR(SecNo) Then
                    ScourBed = ScourDepthBedCh(SecNo)
                ElseIf PierStaWid(Z, 0, SecNo) > BStaR(SecNo) Then
                    ScourBed = ScourDepthBedROB(SecNo)
                End If
                ' The bottom begins at the pier's left face, center minus half the width, and sits
                ' the pier scour depth plus the bed depth at the center below the ground there.
                ' Center 100, width 4, ground 95, pier scour 6 and bed 1 give a bottom from 98 to
                ' 102 at elevation 88.
                X2 = PierStaWid(Z, 0, SecNo) - PierStaWid(Z, 1, SecNo) * 0.5
                Y2 = ypiercenter - ScourDepthPiers(Z, SecNo) - ScourBed
                X0 = X2
                X1a = X1
                Y0 = Y1
                Y1a = Y2
                ' Cubic Bezier whose first control point lies above the end at the start elevation
                ' and whose second lies below the start at the end elevation, so the side leaves
                ' the start and meets the bottom horizontally.
                sData = sData & " C " & Convert.ToString(XCanvasCh(X0 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y0), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasCh(X1a + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1a), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

                ' Flat bottom across the full pier width at the same elevation.
                X2 = PierStaWid(Z, 0, SecNo) + PierStaWid(Z, 1, SecNo) * 0.5
                sData &= " L " & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

                If ScourPierStaElR(Z, 0, SecNo) < BStaL(SecNo) Then
                    ScourBed = ScourDepthBedLOB(SecNo)
                ElseIf ScourPierStaElR(Z, 0, SecNo) >= BStaL(SecNo) And ScourPierStaElR(Z, 0, SecNo) <= BStaR(SecNo) Then
                    ScourBed = ScourDepthBedCh(SecNo)
                ElseIf ScourPierStaElR(Z, 0, SecNo) > BStaR(SecNo) Then
                    ScourBed = ScourDepthBedROB(SecNo)
                End If
                ' The rising side runs from the pier's right face up to ScourPierStaElR using the
                ' mirror construction, again horizontal at both ends.
                X2 = ScourPierStaElR(Z, 0, SecNo)
                Y2 = ScourPierStaElR(Z, 1, SecNo) - ScourBed
                X0 = X2
                X1a = PierStaWid(Z, 0, SecNo) + PierStaWid(Z, 1, SecNo) * 0.5
                Y0 = Y1a
                Y1a = Y2
                sData = sData & " C " & Convert.ToString(XCanvasCh(X0 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y0), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasCh(X1a + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1a), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                Path.Data = Geometry.Parse(sData)
                CanvasCh.Children.Add(Path)
            End If
        Next

        'Draw Left Abutment Scour
        If ScourDepthAbutL(SecNo) > 0 Then
            Dim piercenter, Dy, Dx As Single
            Dim ypiercenter As Single
            Dim X1a, Y1a As Single
            ' The left abutment hole is centered on StaAbL and uses slot 1 of ScourAbutStaElL and
            ' ScourAbutStaElR as its outer limits; unlike the pier paths it is drawn solid.
            ScourBed = 0
            piercenter = StaAbL(SecNo)

            For X = 1 To MaxSecPts
                ' Same straddle-or-exact search as for piers, giving the ground elevation at the
                ' left abutment station.
                If StaEl(X - 1, 0, SecNo) < piercenter And StaEl(X, 0, SecNo) > piercenter Then
                    Dy = StaEl(X - 1, 1, SecNo) - StaEl(X, 1, SecNo)
                    Dx = Math.Abs(StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo))
                    Y0 = StaEl(X, 0, SecNo) - piercenter
                    Y0 = Y0 * Dy / Dx
                    ypiercenter = StaEl(X, 1, SecNo) + Y0
                    Exit For
                ElseIf StaEl(X, 0, SecNo) = piercenter Then
                    ypiercenter = StaEl(X, 1, SecNo)
                    Exit For
                End If
            Next

            Path = New Path
            Path.Stroke = Brushes.DarkGoldenrod
            Path.StrokeThickness = 3
            Path.IsHitTestVisible = False
            sData = ""
            If ScourAbutStaElL(1, 0, SecNo) < BStaL(SecNo) Then
                ScourBed = ScourDepthBedLOB(SecNo)
            ElseIf ScourAbutStaElL(1, 0, SecNo) >= BStaL(SecNo) And ScourAbutStaElL(1, 0, SecNo) <= BStaR(SecNo) Then
                ScourBed = ScourDepthBedCh(SecNo)
            ElseIf ScourAbutStaElL(1, 0, SecNo) > BStaR(SecNo) Then
                ScourBed = ScourDepthBedROB(SecNo)
            End If
            X1 = ScourAbutStaElL(1, 0, SecNo)
            Y1 = ScourAbutStaElL(1, 1, SecNo) - ScourBed
            sData = " M " & Convert.ToString(XCanvasCh(X1 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)

            If StaAbL(SecNo) < BStaL(SecNo) Then
                ScourBed = ScourDepthBedLOB(SecNo)
            ElseIf StaAbL(SecNo) >= BStaL(SecNo) And StaAbL(SecNo) <= BStaR(SecNo) Then
                ScourBed = ScourDepthBedCh(SecNo)
            ElseIf StaAbL(SecNo) > BStaR(SecNo) Then
                ScourBed = ScourDepthBedROB(SecNo)
            End If
            ' The flat bottom is as wide as the abutment scour depth, split evenly about the
            ' station: StaAbL 50 with depth 6 gives a bottom from 47 to 53.
            X2 = StaAbL(SecNo) - ScourDepthAbutL(SecNo) * 0.5
            Y2 = ypiercenter - ScourDepthAbutL(SecNo) - ScourBed
            X0 = X2
            X1a = X1
            Y0 = Y1
            Y1a = Y2
            sData = sData & " C " & Convert.ToString(XCanvasCh(X0 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y0), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasCh(X1a + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1a), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

            X2 = StaAbL(SecNo) + ScourDepthAbutL(SecNo) * 0.5
            sData &= " L " & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

            If ScourAbutStaElR(1, 0, SecNo) < BStaL(SecNo) Then
                ScourBed = ScourDepthBedLOB(SecNo)
            ElseIf ScourAbutStaElR(1, 0, SecNo) >= BStaL(SecNo) And ScourAbutStaElR(1, 0, SecNo) <= BStaR(SecNo) Then
                ScourBed = ScourDepthBedCh(SecNo)
            ElseIf ScourAbutStaElR(1, 0, SecNo) > BStaR(SecNo) Then
                ScourBed = ScourDepthBedROB(SecNo)
            End If
            X2 = ScourAbutStaElR(1, 0, SecNo)
            Y2 = ScourAbutStaElR(1, 1, SecNo) - ScourBed
            X0 = X2
            X1a = StaAbL(SecNo) + ScourDepthAbutL(SecNo) * 0.5
            ' The rising side starts from an elevation recomputed with the bed depth chosen for
            ' the right scour limit, so it matches the flat bottom only when both stations fall in
            ' the same zone.
            Y0 = ypiercenter - ScourDepthAbutL(SecNo) - ScourBed
            Y1a = Y2
            sData = sData & " C " & Convert.ToString(XCanvasCh(X0 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y0), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasCh(X1a + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1a), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
            Path.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(Path)
        End If

        'Draw Right Abutment Scour
        If ScourDepthAbutR(SecNo) > 0 Then
            Dim Dy, Dx As Single
            Dim X1a, Y1a As Single
            ScourBed = 0
            Dim ypiercenter As Single
            ' The right abutment hole is centered on StaAbR and uses slot 2 of the abutment scour
            ' arrays; otherwise it is built exactly like the left one.
            Dim piercenter As Single = StaAbR(SecNo)
            For X = 1 To MaxSecPts
                If StaEl(X - 1, 0, SecNo) < piercenter And StaEl(X, 0, SecNo) > piercenter Then
                    Dy = StaEl(X - 1, 1, SecNo) - StaEl(X, 1, SecNo)
                    Dx = Math.Abs(StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo))
                    Y0 = StaEl(X, 0, SecNo) - piercenter
                    Y0 = Y0 * Dy / Dx
                    ypiercenter = StaEl(X, 1, SecNo) + Y0
                    Exit For
                ElseIf StaEl(X, 0, SecNo) = piercenter Then
                    ypiercenter = StaEl(X, 1, SecNo)
                    Exit For
                End If
            Next

            Path = New Path
            Path.Stroke = Brushes.DarkGoldenrod
            Path.StrokeThickness = 3
            Path.IsHitTestVisible = False
            sData = ""
            If ScourAbutStaElL(2, 0, SecNo) < BStaL(SecNo) Then
                ScourBed = ScourDepthBedLOB(SecNo)
            ElseIf ScourAbutStaElL(2, 0, SecNo) >= BStaL(SecNo) And ScourAbutStaElL(2, 0, SecNo) <= BStaR(SecNo) Then
                ScourBed = ScourDepthBedCh(SecNo)
            ElseIf ScourAbutStaElL(2, 0, SecNo) > BStaR(SecNo) Then
                ScourBed = ScourDepthBedROB(SecNo)
            End If
            X1 = ScourAbutStaElL(2, 0, SecNo)
            Y1 = ScourAbutStaElL(2, 1, SecNo) - ScourBed
            sData = " M " & Convert.ToString(XCanvasCh(X1 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)

            If StaAbR(SecNo) < BStaL(SecNo) Then
                ScourBed = ScourDepthBedLOB(SecNo)
            ElseIf StaAbR(SecNo) >= BStaL(SecNo) And StaAbR(SecNo) <= BStaR(SecNo) Then
                ScourBed = ScourDepthBedCh(SecNo)
            ElseIf StaAbR(SecNo) > BStaR(SecNo) Then
                ScourBed = ScourDepthBedROB(SecNo)
            End If
            ' Bottom half-width is half the right abutment scour depth, measured about StaAbR.
            X2 = StaAbR(SecNo) - ScourDepthAbutR(SecNo) * 0.5
            Y2 = ypiercenter - ScourDepthAbutR(SecNo) - ScourBed
            X0 = X2
            X1a = X1
            Y0 = Y1
            Y1a = Y2
            sData = sData & " C " & Convert.ToString(XCanvasCh(X0 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y0), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasCh(X1a + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1a), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

            X2 = StaAbR(SecNo) + ScourDepthAbutR(SecNo) * 0.5
            sData &= " L " & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

            If ScourAbutStaElR(2, 0, SecNo) < BStaL(SecNo) Then
                ScourBed = ScourDepthBedLOB(SecNo)
            ElseIf ScourAbutStaElR(2, 0, SecNo) >= BStaL(SecNo) And ScourAbutStaElR(2, 0, SecNo) <= BStaR(SecNo) Then
                ScourBed = ScourDepthBedCh(SecNo)
            ElseIf ScourAbutStaElR(2, 0, SecNo) > BStaR(SecNo) Then
                ScourBed = ScourDepthBedROB(SecNo)
            End If
            X2 = ScourAbutStaElR(2, 0, SecNo)
            Y2 = ScourAbutStaElR(2, 1, SecNo) - ScourBed
            X0 = X2
            X1a = StaAbR(SecNo) + ScourDepthAbutR(SecNo) * 0.5
            ' As on the left, this start elevation uses the bed depth picked for the right scour
            ' limit rather than the one used for the flat bottom.
            Y0 = ypiercenter - ScourDepthAbutR(SecNo) - ScourBed
            Y1a = Y2
            sData = sData & " C " & Convert.ToString(XCanvasCh(X0 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y0), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasCh(X1a + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1a), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasCh(X2 + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

            Path.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(Path)
        End If

    End Sub

End Class
