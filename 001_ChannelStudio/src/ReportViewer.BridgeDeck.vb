' Draws one cross-section's bridge onto the CanvasCh canvas as filled WPF Path shapes: a left
' abutment block, a right abutment block, one block per pier, and a deck outline. Each shape is
' built as a path-markup string in sData from the points in StaEl(point, 0 or 1, SNo), where index
' 0 is the station and index 1 the elevation. Stations are shifted right by Scx and both values
' are mapped through XCanvasCh and YCanvasCh before Geometry.Parse turns the string into geometry.
' The level Xf taken from LCrdEl(SNo) is the shared edge: abutments and piers fill from the bed up
' to it, and the deck's underside lies on it. Order matters, because the left abutment stores its
' crossing in Leadd and the right one stores its crossing in LeadR, and the deck outline reuses
' both.
Imports System.Windows
Imports System.Windows.Shapes
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Globalization

Partial Public Class ReportViewer
    Inherits Window


#Region "Draw Bridge and Abutments"


    ''' <summary>
    ''' SNo selects the section in every per-section array, and Scx is a horizontal shift added to
    ''' each station before XCanvasCh. Nothing is returned; the results are the Path children added
    ''' to CanvasCh. X, Z, X1 to Y3, Dx, Dy and sData are not declared here, so their last values
    ''' outlast the call.
    ''' </summary>
    Public Sub DrawBridgeDeck(ByVal SNo As Integer, ByVal Scx As Single)
        ' Any exception is caught and dropped, so drawing stops at that point and the paths
        ' already added stay on the canvas.
        Try
            Dim Xf As Single
            Dim Leadd As Single
            Dim LeadR As Single
            Dim TLead As Single
            Dim DiffLead As Single

            ' Xf is the level every shape below is measured against: abutments and piers are
            ' filled from the bed up to it, and the deck's underside is drawn on it.
            Xf = LCrdEl(SNo)

            Dim BPath As Path
            BPath = New Path

            BPath.Stroke = Brushes.DarkGray
            BPath.StrokeThickness = 1
            BPath.Fill = AbutBrush
            ' sData is the shared path-markup buffer, and each shape resets it before building its
            ' outline.
            sData = ""


            Dim XAbut As Single
            Dim YT As Single

            XAbut = 0
            YT = 0

            'LHS Abutment

            For X = 1 To MaxSecPts
                ' A point counts as present when its station or elevation is positive; entries
                ' with both at zero are skipped.
                If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                    ' Looks for the first point after point 1 where the bed has dropped below Xf.
                    ' The X > 1 test guarantees a previous point to interpolate from.
                    If Xf > StaEl(X, 1, SNo) And X > 1 Then
                        If Xf <= StaEl(X - 1, 1, SNo) Then
                            TLead = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                            ' Linear interpolation back from point X toward X-1 to where the bed
                            ' crosses Xf. Example: points (10, 105) and (20, 95) with Xf = 100
                            ' give TLead = 10 × 5 / 10 = 5, so XAbut = 20 - 5 = 15.
                            TLead = TLead * (Xf - StaEl(X, 1, SNo)) / Math.Abs(StaEl(X, 1, SNo) - StaEl(X - 1, 1, SNo))
                            YT = Xf
                            XAbut = StaEl(X, 0, SNo) - TLead
                            Exit For
                        Else
                            ' The previous point is also below Xf, so the crossing is taken at
                            ' point X itself.
                            YT = Xf
                            XAbut = StaEl(X, 0, SNo)
                            Exit For
                        End If
                    End If
                End If
            Next X
            ' If no crossing is found, the loop falls through with XAbut = 0 and YT = 0, so the
            ' shape starts at station 0 plus Scx and elevation 0.
            X1 = XAbut + Scx
            Y1 = YT

            ' InvariantCulture forces '.' as the decimal separator. With a comma-decimal culture
            ' the numbers would run into the ',' between x and y, and Geometry.Parse would misread
            ' or reject the string.
            sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
            ' Leadd keeps the left crossing already shifted by Scx. The right-side search
            ' subtracts Scx again, and the deck outline uses it directly as a corner.
            Leadd = X1

            'LHS Channel X-Sec start

            Z = X
            ' Starting from the crossing index, this traces every present bed point below Xf that
            ' lies left of StaAbL(SNo). The loop never exits early, so all such points are added
            ' in index order.
            For X = Z To MaxSecPts
                If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                    If Xf > StaEl(X, 1, SNo) And StaEl(X, 0, SNo) < StaAbL(SNo) Then
                        YT = StaEl(X, 1, SNo)
                        XAbut = StaEl(X, 0, SNo)
                        X2 = XAbut + Scx
                        Y2 = YT
                        sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                    End If
                End If
            Next X

            'LC  LHS
            XAbut = 0
            YT = 0

            For X = 1 To MaxSecPts
                If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                    ' Finds the first point past StaAbL(SNo) to get the bed level at the abutment
                    ' face.
                    If StaEl(X, 0, SNo) > StaAbL(SNo) And X > 1 Then
                        If StaEl(X - 1, 0, SNo) <= StaAbL(SNo) Then
                            Dy = StaEl(X - 1, 1, SNo) - StaEl(X, 1, SNo)
                            Dx = Math.Abs(StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo))
                            TLead = StaEl(X, 0, SNo) - StaAbL(SNo)
                            ' Interpolates the bed elevation at StaAbL from points X-1 and X.
                            ' Example: (40, 90) and (50, 80) with StaAbL = 45 give Dy = 10, Dx =
                            ' 10 and TLead = 5 × 10 / 10 = 5, so YT = 85.
                            TLead = TLead * Dy / Dx
                            YT = StaEl(X, 1, SNo) + TLead
                            ' If the bed at the face is already above Xf there is nothing to fill,
                            ' so the vertex collapses onto the start point.
                            If YT > Xf Then
                                X2 = X1
                                Y2 = Y1
                            Else
                                XAbut = StaAbL(SNo)
                                X2 = XAbut + Scx
                                Y2 = YT
                            End If
                        Else
                            ' Point X-1 does not lie at or left of StaAbL, so the elevation of
                            ' point X stands in for the bed at the face.
                            YT = StaEl(X, 1, SNo)
                            XAbut = StaAbL(SNo)
                            X2 = XAbut + Scx
                            Y2 = YT
                        End If
                        sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                        Exit For
                    End If
                End If
            Next X

            'Bridge deck top LHS
            X3 = X2
            ' Rises from the bed at the face back to the starting level Y1. The block runs from
            ' the start crossing along the bed points to the face at bed level, up the face, and
            ' back to the start.
            Y3 = Y1

            sData = sData & " L " & Convert.ToString(XCanvasCh(X3), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y3), CultureInfo.InvariantCulture)

            'Bridge deck bottom LHS
            sData = sData & " L " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)

            ' The last "L" back to the start point closes the outline so the fill covers the whole
            ' block.
            BPath.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(BPath)

            'RHS Abutment

            Dim BPath1 As Path = New Path

            BPath1.Stroke = Brushes.DarkGray
            BPath1.StrokeThickness = 1
            BPath1.Fill = AbutBrush
            sData = ""

            XAbut = 0
            YT = 0
            ' X1 and Y1 are cleared because the right block's start vertex is set only if a usable
            ' face point is found.
            X1 = 0
            Y1 = 0
            'BC  RHS

            For X = 1 To MaxSecPts
                If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                    If StaEl(X, 0, SNo) > StaAbR(SNo) And X > 1 Then
                        If StaEl(X - 1, 0, SNo) <= StaAbR(SNo) Then

                            Dy = StaEl(X - 1, 1, SNo) - StaEl(X, 1, SNo)
                            Dx = Math.Abs(StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo))
                            TLead = StaEl(X, 0, SNo) - StaAbR(SNo)
                            TLead = TLead * Dy / Dx
                            YT = StaEl(X, 1, SNo) + TLead
                            ' The bed at StaAbR is above Xf, so the loop leaves without starting a
                            ' path. sData stays empty and the right block is not drawn.
                            If YT > Xf Then
                                Exit For
                            End If
                            XAbut = StaAbR(SNo)
                            X1 = XAbut + Scx
                            Y1 = YT
                            ' Start vertex at the abutment face, with the bed level interpolated
                            ' exactly as for StaAbL on the left.
                            sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                            Exit For
                        Else
                            YT = StaEl(X, 1, SNo)
                            XAbut = StaAbR(SNo)
                            X1 = XAbut + Scx
                            Y1 = YT
                            sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                            Exit For
                        End If
                    End If
                End If
            Next

            'RHS Channel X-Sec start

            If sData <> "" Then
                Z = X
                ' Adds every present bed point below Xf that lies right of StaAbR, scanning from
                ' the first point. This runs only when a start vertex exists.
                For X = 1 To MaxSecPts
                    If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                        If Xf > StaEl(X, 1, SNo) And StaEl(X, 0, SNo) > StaAbR(SNo) Then
                            YT = StaEl(X, 1, SNo)
                            XAbut = StaEl(X, 0, SNo)
                            X2 = XAbut + Scx
                            Y2 = YT
                            sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                        End If
                    End If
                Next X
            End If

            'LC RHS

            XAbut = 0
            YT = 0

            For X = 1 To MaxSecPts
                ' Searches for where the bed rises back to Xf on the right. Only points at or
                ' right of the left crossing (Leadd minus the Scx shift) with a positive elevation
                ' are considered.
                If StaEl(X, 0, SNo) >= Leadd - Scx And StaEl(X, 1, SNo) > 0 Then
                    If Xf <= StaEl(X, 1, SNo) And X > 1 Then
                        If Xf >= StaEl(X - 1, 1, SNo) Then
                            TLead = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                            ' Interpolates forward from point X-1. Example: (80, 95) and (90, 105)
                            ' with Xf = 100 give TLead = 10 × 5 / 10 = 5, so XAbut = 80 + 5 = 85.
                            TLead = TLead * (Xf - StaEl(X - 1, 1, SNo)) / Math.Abs(StaEl(X, 1, SNo) - StaEl(X - 1, 1, SNo))
                            YT = Xf
                            XAbut = StaEl(X - 1, 0, SNo) + TLead
                            Exit For

                        Else
                            YT = Xf
                            XAbut = StaEl(X, 0, SNo)
                            Exit For

                        End If
                    End If
                End If
            Next X
            X2 = XAbut + Scx
            Y2 = YT

            ' LeadR is set even when the right block is skipped. The deck outline reuses it as a
            ' corner and, minus Scx, as a station bound.
            LeadR = X2
            If sData <> "" Then
                sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

                ' Corner at the abutment face on level Xf, followed by a line back to the face's
                ' bed point that closes the block.
                X3 = StaAbR(SNo) + Scx
                Y3 = Xf
                sData = sData & " L " & Convert.ToString(XCanvasCh(X3), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y3), CultureInfo.InvariantCulture)

                sData = sData & " L " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)

                BPath1.Data = Geometry.Parse(sData)
                CanvasCh.Children.Add(BPath1)
            End If


            'Draw Pier section
            Dim PPath1 As Path
            PPath1 = New Path

            For Z = 1 To MaxPiers
                ' A pier is drawn only when both its station (index 0) and its width (index 1) are
                ' positive.
                If PierStaWid(Z, 1, SNo) > 0 And PierStaWid(Z, 0, SNo) > 0 Then
                    PPath1 = New Path
                    PPath1.Stroke = Brushes.DarkGray
                    PPath1.StrokeThickness = 1
                    PPath1.Fill = PierBrush
                    ' When ScourD50(SNo) and ScourPierShp(SNo) are both positive, the pier takes
                    ' AbutBrush instead of PierBrush.
                    If ScourD50(SNo) > 0 Then
                        If ScourPierShp(SNo) > 0 Then
                            PPath1.Fill = AbutBrush
                        End If
                    End If
                    sData = ""

                    Dim XPierL, XPierR As Single

                    ' The pier edges are the centre station plus or minus half the width. For
                    ' example, centre 60 and width 2 give edges 59 and 61.
                    XPierL = PierStaWid(Z, 0, SNo) - PierStaWid(Z, 1, SNo) * 0.5
                    XPierR = PierStaWid(Z, 0, SNo) + PierStaWid(Z, 1, SNo) * 0.5

                    XAbut = XPierL
                    For X = 1 To MaxSecPts
                        ' Looks for the neighbouring pair of points that straddles the left edge,
                        ' reading index X-1 = 0 on the first pass, and interpolates the bed there.
                        ' An exact station match takes that point's elevation directly.
                        If StaEl(X - 1, 0, SNo) < XPierL And StaEl(X, 0, SNo) > XPierL Then
                            Dy = StaEl(X - 1, 1, SNo) - StaEl(X, 1, SNo)
                            Dx = Math.Abs(StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo))
                            TLead = StaEl(X, 0, SNo) - XPierL
                            TLead = TLead * Dy / Dx
                            YT = StaEl(X, 1, SNo) + TLead
                            Exit For
                        ElseIf StaEl(X, 0, SNo) = XPierL Then
                            YT = StaEl(X, 1, SNo)
                            Exit For
                        End If
                    Next X

                    X1 = XAbut + Scx
                    Y1 = YT
                    sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)

                    ' The outline goes up the left face to Xf, across the top at Xf to the right
                    ' edge, and then down to the bed at the right edge.
                    X2 = X1
                    Y2 = Xf
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

                    X2 = XPierR + Scx
                    Y2 = Xf
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                    'Draw and locate Pier
                    XAbut = XPierR
                    For X = 1 To MaxSecPts
                        If StaEl(X - 1, 0, SNo) < XPierR And StaEl(X, 0, SNo) > XPierR Then
                            Dy = StaEl(X - 1, 1, SNo) - StaEl(X, 1, SNo)
                            Dx = Math.Abs(StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo))
                            TLead = StaEl(X, 0, SNo) - XPierR
                            TLead = TLead * Dy / Dx
                            YT = StaEl(X, 1, SNo) + TLead
                            Exit For
                        ElseIf StaEl(X, 0, SNo) = XPierR Then
                            YT = StaEl(X, 1, SNo)
                            Exit For
                        End If
                    Next X
                    X2 = XAbut + Scx
                    Y2 = YT
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

                    ' Bed points strictly between the two edges are added from the highest index
                    ' down, so the bottom edge runs back toward the left face before the outline
                    ' closes.
                    For X = MaxSecPts To 1 Step -1
                        If StaEl(X, 0, SNo) > XPierL And StaEl(X, 0, SNo) < XPierR Then
                            YT = StaEl(X, 1, SNo)
                            XAbut = StaEl(X, 0, SNo)
                            X2 = XAbut + Scx
                            Y2 = YT
                            sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                        End If
                    Next X


                    sData = sData & " L " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)

                    PPath1.Data = Geometry.Parse(sData)
                    CanvasCh.Children.Add(PPath1)
                End If
            Next Z

            'Draw Bridge ........
            Dim DckBL As Single
            Dim BPath2 As Path

            'Find Bottom of Steel Girder
            DckBL = 0
            ' DckBL ends as the highest bed elevation in the section, or 0 if no elevation is
            ' positive.
            For X = 1 To MaxSecPts
                If StaEl(X, 1, SNo) > DckBL Then DckBL = StaEl(X, 1, SNo)
            Next X

            ' The deck is drawn only when LCrdEl lies above ChInvEl and below DckBL, and HCrdEl
            ' lies above LCrdEl.
            If LCrdEl(SNo) > ChInvEl(SNo) And HCrdEl(SNo) > LCrdEl(SNo) And LCrdEl(SNo) < DckBL Then

                Dim HDEck As Single

                HDEck = HCrdEl(SNo)

                BPath2 = New Path

                BPath2.Stroke = Brushes.DarkGray
                BPath2.StrokeThickness = 2
                BPath2.Fill = BrDeckBrush
                sData = ""

                Z = 0
                X = 0

                'Bridge Deck Top
                If HDEck > DckBL Then
                    ' The top is above every bed point, so the outline starts at point 1's station
                    ' on HDEck and drops to point 1's elevation. Setting X = 1 makes the face
                    ' trace below start from point 1.
                    X1 = StaEl(1, 0, SNo) + Scx
                    Y1 = HDEck
                    sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                    X2 = X1
                    Y2 = StaEl(1, 1, SNo)
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                    X = 1
                Else
                    XAbut = 0
                    YT = 0

                    For X = 1 To MaxSecPts
                        If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                            ' Otherwise this finds where the bed first falls below HDEck,
                            ' interpolated as for the left abutment. If that point's predecessor
                            ' is also below HDEck, the search ends with nothing set.
                            If HDEck > StaEl(X, 1, SNo) And X > 1 Then
                                If HDEck <= StaEl(X - 1, 1, SNo) Then
                                    TLead = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                                    TLead = TLead * (HDEck - StaEl(X, 1, SNo)) / Math.Abs(StaEl(X, 1, SNo) - StaEl(X - 1, 1, SNo))
                                    YT = HDEck
                                    XAbut = StaEl(X, 0, SNo) - TLead
                                    Exit For
                                Else
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    ' Fallback when no crossing was set: start at point 1's station on level HDEck
                    ' and trace from point 1.
                    If XAbut = 0 And YT = 0 Then
                        XAbut = StaEl(1, 0, SNo)
                        YT = HDEck
                        X = 1
                    End If
                    X1 = XAbut + Scx
                    Y1 = YT
                    sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                End If

                'Bridge Deck Downstream Face
                Z = X
                ' From the start index, adds bed points whose elevation is at least Xf and below
                ' HDEck. The loop stops at the first point whose elevation is below Xf.
                For X = Z To MaxSecPts
                    If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) >= Xf Then
                        If HDEck > StaEl(X, 1, SNo) And StaEl(X, 1, SNo) >= Xf Then
                            YT = StaEl(X, 1, SNo)
                            XAbut = StaEl(X, 0, SNo)
                            X2 = XAbut + Scx
                            Y2 = YT
                            sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                        End If
                    End If
                    If StaEl(X, 1, SNo) < Xf Then Exit For
                Next X
                'Bridge Deck Bottom Ds
                X2 = Leadd
                Y2 = Xf
                sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

                'Bridge Deck Top Ds
                X2 = LeadR
                sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

                'Bridge Deck Bottom
                For X = 1 To MaxSecPts
                    If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                        If HDEck > StaEl(X, 1, SNo) And StaEl(X, 0, SNo) > LeadR - Scx Then
                            YT = StaEl(X, 1, SNo)
                            XAbut = StaEl(X, 0, SNo)
                            X2 = XAbut + Scx
                            Y2 = YT
                            sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                            Z = X
                        End If
                    End If
                Next X

                ' When the top is above every bed point, the right end mirrors the left: it drops
                ' to point 1's elevation at the largest positive-elevation station, then rises to
                ' HDEck.
                If HDEck > DckBL Then
                    'Bridge Superstruture
                    DiffLead = 0
                    For Z = 1 To MaxSecPts
                        ' Reads section SNo. The largest station there with a positive
                        ' elevation sets the right edge of the superstructure.
                        If StaEl(Z, 1, SNo) > 0 Then
                            'Find XT of downstream bed level
                            If StaEl(Z, 0, SNo) > DiffLead Then DiffLead = StaEl(Z, 0, SNo)
                        End If
                    Next Z

                    X2 = DiffLead + Scx
                    Y2 = StaEl(1, 1, SNo)
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                    Y2 = HDEck
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                Else
                    XAbut = 0
                    YT = 0

                    ' Otherwise this searches from Z for the point right of LeadR where the bed
                    ' reaches HDEck, and interpolates forward from X-1. Example: (100, 104) and
                    ' (110, 108) with HDEck = 106 give TLead = 10 × 2 / 4 = 5, so XAbut = 105.
                    For X = Z To MaxSecPts
                        If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                            If HDEck <= StaEl(X, 1, SNo) And StaEl(X, 0, SNo) > LeadR - Scx Then
                                If HDEck >= StaEl(X - 1, 1, SNo) Then
                                    TLead = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                                    TLead = TLead * (HDEck - StaEl(X - 1, 1, SNo)) / Math.Abs(StaEl(X, 1, SNo) - StaEl(X - 1, 1, SNo))
                                    YT = HDEck
                                    XAbut = StaEl(X - 1, 0, SNo) + TLead
                                    Exit For
                                Else
                                    Exit For
                                End If
                            End If
                        End If
                    Next X
                    ' When no crossing was found, the station of point Z is used as the right end
                    ' of the top.
                    If XAbut = 0 Then XAbut = StaEl(Z, 0, SNo)

                    X2 = XAbut + Scx
                    Y2 = HDEck
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                End If
                ' Returning to the start vertex X1, Y1 closes the deck outline, which is drawn
                ' with a 2-unit stroke and BrDeckBrush.
                sData = sData & " L " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)

                BPath2.Data = Geometry.Parse(sData)
                CanvasCh.Children.Add(BPath2)
            End If

        Catch ex As Exception

        End Try

    End Sub

#End Region

End Class
