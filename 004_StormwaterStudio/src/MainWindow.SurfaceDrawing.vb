' Draws a plan, section or apron view of the selected line onto Canvas3, as one partial piece of
' MainWindow. DrawSurface first makes sure a line is selected and enables or disables the apron
' and plan toggle buttons for that line's data. It then hands off to the section or apron drawers,
' or builds the plan view itself. For the plan view it sizes the world extents xMin3..yMax3 and
' the centre CenterlineX/CenterlineY, clears the canvas and draws shapes for each Inltype. Along
' the way it reads PipeSpan after calls to DrawOutGoingPipe and DrawIncomingPipe, and on one path
' it changes LineNo for the duration of those calls.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Rebuilds the surface display for LineNo on every call. It reads many per-line arrays indexed
    ''' by LineNo and writes the shared view fields xMin3, xMax3, yMin3, yMax3, CenterlineX,
    ''' CenterlineY, DragDeltaX and DragDeltaY, which are reused as they stand on later calls made
    ''' while IsEditingSurface is True. The order in which shapes go into Canvas3.Children is the
    ''' z-order, so shapes added later paint over earlier ones.
    ''' </summary>
    Private Sub DrawSurface()
        If LineNo = 0 And LastLineNo > 0 Then
            LineNo = 1
            SelSet(1) = 1
            UpdateLinesInputGrid()
        ElseIf LastLineNo = 0 Then
            ' This early exit skips the button logic and the line label at the end, so
            ' LabelSurLineNo keeps whatever text it had before.
            Canvas3.Children.Clear()
            Exit Sub
        End If

        'set which view buttons are enabled
        'SURFACE APRON VIEW
        If DnsLn(LineNo) = 0 And OutFallType(LineNo) = 4 Then
            ' The apron view is offered only when DnsLn(LineNo) is 0 and OutFallType(LineNo) is 4.
            ' Any other combination disables it.
            BtnSurfApron.IsEnabled = True
        Else
            ' The button is unchecked before it is disabled so a disabled button is never left
            ' selected. Checking the section button means the dispatch below still finds a view to
            ' draw. IsChecked is a nullable Boolean, and an If on Nothing takes the false branch.
            If BtnSurfApron.IsChecked Then
                BtnSurfApron.IsChecked = False
                BtnSurfSection.IsChecked = True
            End If
            BtnSurfApron.IsEnabled = False
        End If

        'SURFACE PLAN VIEW
        If Inltype(LineNo) = 7 Or LType(LineNo) = 3 Then
            ' Plan view is turned off for Inltype 7 or LType 3, with the same fallback to the
            ' section view when plan was the selected one.
            BtnSurfPlan.IsEnabled = False
            If BtnSurfPlan.IsChecked Then
                BtnSurfPlan.IsChecked = False
                BtnSurfSection.IsChecked = True
            End If
        Else
            BtnSurfPlan.IsEnabled = True
        End If

        ' Section and apron are tested first. When neither is checked, the plan view is drawn in
        ' this method whatever the plan toggle's state.
        If BtnSurfSection.IsChecked Then
            DrawSurfaceSection()

        ElseIf BtnSurfApron.IsChecked Then
            ' ApronSectionView chooses between the two apron drawers. Neither apron path, nor the
            ' section path, reaches the data refresh and line label at the end of the plan branch.
            If ApronSectionView = False Then
                DrawSurfaceApronPlan()
            Else
                DrawSurfaceApron()
            End If
        Else
            'draw plan view
            'draw common features before going to specific loop
            'plot details
            Dim InLength As Single = DInletLength
            ' GrateLength and GrateWidth, like InLength just above, start from DGrateLength,
            ' DGrateWidth and DInletLength and take the per-line value only when it is positive. A
            ' zero or negative GtL, GtW or InL therefore keeps the default.
            Dim GrateLength As Single = DGrateLength
            Dim GrateWidth As Single = DGrateWidth
            If GtL(LineNo) > 0 Then GrateLength = GtL(LineNo)
            If GtW(LineNo) > 0 Then GrateWidth = GtW(LineNo)
            If InL(LineNo) > 0 Then InLength = InL(LineNo)
            ' Spread is the larger of GutterSpread and InletSpread for the line; for example, 4.2
            ' and 5.0 give 5.0.
            Dim Spread As Single = GutterSpread(LineNo)
            If InletSpread(LineNo) > Spread Then Spread = InletSpread(LineNo)
            Dim SpreadBy As Single = 0
            ' SpreadBy is the narrower spread drawn past the inlet. On grade (InlSag 0), types 1,
            ' 2, 3 and 6 get it from BypassSpread and type 5 from BypassSpreadDrop, both fed with
            ' Qby(LineNo). In a sag, and for type 4, it equals Spread. Types 0, 7 and 8 and any
            ' other value zero both values, which also drops the Spread terms from the view sizing
            ' below.
            Select Case Inltype(LineNo)
                Case 1, 2, 3, 6
                    If InlSag(LineNo) = 0 Then
                        SpreadBy = BypassSpread(LineNo, Qby(LineNo))
                    Else
                        SpreadBy = Spread
                    End If
                Case 5
                    If InlSag(LineNo) = 0 Then
                        SpreadBy = BypassSpreadDrop(LineNo, Qby(LineNo))
                    Else
                        SpreadBy = Spread
                    End If
                Case 4
                    SpreadBy = Spread
                Case Else
                    SpreadBy = 0
                    Spread = 0
            End Select
            ' PipeWidth is 0.5 times SiFeetFactor. Besides pipes, it sets the thickness of the
            ' band below the gutter for types 1 to 3 and the padding around the type 4 grate.
            Dim PipeWidth As Single = 0.5 * SiFeetFactor
            ' This is a pixel stroke width for grate bars and outlines, so it stays the same
            ' whatever the view extents.
            Dim GridMinorPathThickness As Double = 6
            ' When IsEditingSurface is True this whole sizing block is skipped, so the extents and
            ' centre left by the previous call are kept as they are.
            If IsEditingSurface = False Then
                ' MaxReach is the widest x-extent allowed. Types 0, 8, 4 and 5 raise it to 50
                ' times SiFeetFactor below.
                Dim MaxReach As Single = 28 * SiFeetFactor 'standard screen shows 28 feet across
                Select Case Inltype(LineNo)
                    Case 0, 8 'generic, junction box
                        ' Generic and junction-box views use a fixed width of 50 times
                        ' SiFeetFactor.
                        MaxReach = 50 * SiFeetFactor
                        xMax3 = MaxReach
                    Case 1 ' Curb Inlet
                        ' The width is four times the whole-number inlet length, capped at
                        ' MaxReach. CInt rounds halves to even, so an InLength of 4.5 gives 4 and
                        ' a width of 16. With SiFeetFactor 1, an InLength of 10 gives 40, which is
                        ' cut back to 28.
                        xMax3 = CInt(InLength) * 4
                        If xMax3 > MaxReach Then xMax3 = MaxReach
                    Case 2
                        ' Grate inlets apply the same rule to GrateLength; a 3-unit grate gives a
                        ' width of 12.
                        xMax3 = CInt(GrateLength) * 4
                        If xMax3 > MaxReach Then xMax3 = MaxReach
                    Case 3
                        ' A combination inlet sizes on whichever of InLength and GrateLength is
                        ' longer.
                        If InLength >= GrateLength Then xMax3 = CInt(InLength) * 4 Else xMax3 = CInt(GrateLength) * 4
                        If xMax3 > MaxReach Then xMax3 = MaxReach
                    Case 4
                        If InL(LineNo) > 0 Then
                            ' For type 4 the height is set first and the width follows from
                            ' CanvasSizeRatio3, the width-to-height proportion kept throughout. An
                            ' InL of 10 gives yMax3 = 10 × 0.25 × 6 = 15.
                            yMax3 = CInt(InL(LineNo)) * 0.25 * 6 ' used as yMax2 to make the orientation in the y direction in looking down an inlet on grade
                            xMax3 = yMax3 * CanvasSizeRatio3
                        Else
                            ' Without a positive InL, the height is six default inlet lengths.
                            yMax3 = DInletLength * 6
                            xMax3 = yMax3 * CanvasSizeRatio3
                        End If
                        ' With current results the view must hold the water square around the
                        ' grate, whose half-side is Spread + InLength/8 + PipeWidth; the height
                        ' becomes 2.5 times that. Spread 6, InLength 8 and PipeWidth 0.5 give 7.5
                        ' and a height of 18.75. The width uses xMin3 and yMin3 as they stand,
                        ' before they are reset to 0 further down.
                        If yMax3 < (Spread + InLength / 8 + PipeWidth) * 2.5 And ResultsAreCurrent Then
                            yMax3 = (Spread + InLength / 8 + PipeWidth) * 2.5
                            xMax3 = xMin3 + (yMax3 - yMin3) * CanvasSizeRatio3
                        End If
                        ' MaxReach becomes 50 times SiFeetFactor for type 4, and the general cap
                        ' further down then applies it.
                        MaxReach = 50 * SiFeetFactor
                    Case 5 'ditch
                        ' A sag ditch inlet sizes on the grate's smaller side times four. When
                        ' GrateWidth is not larger than GrateLength, the height is four grate
                        ' widths. Otherwise the width is four grate lengths times CanvasSizeRatio3
                        ' and the height follows from it. A grate of 2 by 3 gives a height of 8
                        ' either way round.
                        If InlSag(LineNo) = 1 Then
                            If GrateWidth <= GrateLength Then
                                yMax3 = GrateWidth * 4
                                xMax3 = yMax3 * CanvasSizeRatio3
                            Else
                                xMax3 = GrateLength * 4 * CanvasSizeRatio3
                                yMax3 = xMax3 / CanvasSizeRatio3
                            End If
                            ' With current results the height grows to 2.5 times Spread +
                            ' GrateWidth so the water band fits.
                            If yMax3 < (Spread + GrateWidth) * 2.5 And ResultsAreCurrent Then
                                yMax3 = (Spread + GrateWidth) * 2.5
                                xMax3 = xMin3 + (yMax3 - yMin3) * CanvasSizeRatio3
                            End If
                        Else
                            ' A ditch inlet on grade takes its height as four times InGw(LineNo).
                            yMax3 = InGw(LineNo) * 4
                            xMax3 = yMax3 * CanvasSizeRatio3
                        End If
                        MaxReach = 50 * SiFeetFactor
                    Case 6 'median
                        ' Types 6 and 7 take the height from PSpan times six. When PSpan is not
                        ' positive, xMax3 keeps the value it held before this call. Either way the
                        ' width is then raised to at least 25 times SiFeetFactor.
                        If PSpan(LineNo) > 0 Then
                            yMax3 = PSpan(LineNo) * 6
                            xMax3 = yMax3 * CanvasSizeRatio3
                        End If
                        If xMax3 < 25 * SiFeetFactor Then xMax3 = 25 * SiFeetFactor
                    Case 7 ' dropdown
                        If PSpan(LineNo) > 0 Then
                            yMax3 = PSpan(LineNo) * 6
                            xMax3 = yMax3 * CanvasSizeRatio3
                        End If
                        If xMax3 < 25 * SiFeetFactor Then xMax3 = 25 * SiFeetFactor
                End Select

                ' From here the x-range always starts at 0 with a floor of 12 times SiFeetFactor,
                ' and the height is recomputed from the width so every type keeps the canvas
                ' proportion. A height set above survives only through the width derived from it;
                ' for example, a width of 30 with a ratio of 1.5 gives a height of 20.
                xMin3 = 0
                If xMax3 < 12 * SiFeetFactor Then xMax3 = 12 * SiFeetFactor
                yMin3 = 0
                yMax3 = yMin3 + (xMax3 - xMin3) / CanvasSizeRatio3
                ' With current results the view must show 1.5 times Spread vertically. A Spread of
                ' 20 at ratio 1.5 lifts the height to 30 and the width to 45.
                If yMax3 < Spread * 1.5 And ResultsAreCurrent Then
                    yMax3 = Spread * 1.5
                    xMax3 = xMin3 + (yMax3 - yMin3) * CanvasSizeRatio3
                End If
                ' The MaxReach cap shrinks both axes together. Types 0 and 5 are exempt, so a sag
                ' ditch sized on a large spread can exceed its MaxReach.
                If xMax3 > MaxReach And Inltype(LineNo) <> 0 And Inltype(LineNo) <> 5 Then
                    xMax3 = MaxReach
                    yMax3 = yMin3 + (xMax3 - xMin3) / CanvasSizeRatio3
                End If
                ' Lines of LType 3 joined to this one can still enlarge the view after the cap.
                ' The downstream line and each later-numbered line draining here propose a height
                ' of 2.5 × (PSpan + InSx × PRise × 2), and the largest wins. PSpan 3, InSx 0.25
                ' and PRise 2 give (3 + 1) × 2.5 = 10.
                Dim xMaxtemp As Single = 0
                If LType(DnsLn(LineNo)) = 3 Then
                    xMaxtemp = (PSpan(DnsLn(LineNo)) + InSx(DnsLn(LineNo)) * PRise(DnsLn(LineNo)) * 2) * 2.5
                    If xMaxtemp > yMax3 Then
                        yMax3 = xMaxtemp
                        xMax3 = xMin3 + (yMax3 - yMin3) * CanvasSizeRatio3
                    End If
                End If
                ' Only lines numbered from LineNo + 1 up to Max are scanned. A lower-numbered line
                ' draining here does not affect the view size.
                For Z As Integer = LineNo + 1 To Max
                    If LType(Z) = 3 And DnsLn(Z) = LineNo Then
                        xMaxtemp = (PSpan(Z) + InSx(Z) * PRise(Z) * 2) * 2.5
                        If xMaxtemp > yMax3 Then
                            yMax3 = xMaxtemp
                            xMax3 = xMin3 + (yMax3 - yMin3) * CanvasSizeRatio3
                        End If
                    End If
                Next
                ' Types 0, 4, 5, 6, 7 and 8 are centred in the middle of the region, so their
                ' shapes draw symmetrically around the centre.
                Select Case Inltype(LineNo) ' find center of region
                    Case 0, 6, 7, 8
                        CenterlineX = xMin3 + (xMax3 - xMin3) * 0.5
                        CenterlineY = yMin3 + (yMax3 - yMin3) * 0.5
                    Case 4
                        CenterlineX = xMin3 + (xMax3 - xMin3) * 0.5
                        CenterlineY = yMin3 + (yMax3 - yMin3) * 0.5
                        'for type 4, adjust xmin, xmax and yMin and yMax to magnify by 20%
                        DragDeltaX = xMax3 - xMin3
                        ' The spans are saved in DragDeltaX and DragDeltaY before widening. x
                        ' grows by 10% on each side and yMin3 drops by 10%. yMax3 is rebuilt from
                        ' the new width, and because the height already matched the width it also
                        ' rises by 10%. A view of 0..30 by 0..20 becomes −3..33 by −2..22, and the
                        ' centre computed beforehand stays in the middle.
                        DragDeltaY = yMax3 - yMin3
                        xMin3 = xMin3 - 0.1 * DragDeltaX
                        xMax3 = xMax3 + 0.1 * DragDeltaX
                        yMin3 = yMin3 - 0.1 * DragDeltaY
                        yMax3 = yMin3 + (xMax3 - xMin3) / CanvasSizeRatio3 ' force preserves aspect ratio
                    Case 5
                        If InlSag(LineNo) = 1 Then
                            CenterlineX = xMin3 + (xMax3 - xMin3) * 0.5
                            CenterlineY = yMin3 + (yMax3 - yMin3) * 0.5
                            'for type 5, adjust xmin, xmax and yMin and yMax to magnify by 20%
                            DragDeltaX = xMax3 - xMin3
                            ' The same 20% widening applies only to the sag ditch inlet; on grade
                            ' the region is centred without it.
                            DragDeltaY = yMax3 - yMin3
                            xMin3 = xMin3 - 0.1 * DragDeltaX
                            xMax3 = xMax3 + 0.1 * DragDeltaX
                            yMin3 = yMin3 - 0.1 * DragDeltaY
                            yMax3 = yMin3 + (xMax3 - xMin3) / CanvasSizeRatio3 ' force preserves aspect ratio
                        Else
                            CenterlineX = xMin3 + (xMax3 - xMin3) * 0.5
                            CenterlineY = yMin3 + (yMax3 - yMin3) * 0.5
                        End If
                    Case Else
                        ' Types 1, 2 and 3 put the centre low: at 30% of the height when water is
                        ' drawn and 40% otherwise. This leaves room above for the spread, which is
                        ' drawn toward larger y. A height of 0..20 gives CenterlineY 6 with water
                        ' and 8 without.
                        If ResultsAreCurrent And SurfWaterOn Then
                            CenterlineX = xMin3 + (xMax3 - xMin3) * 0.5
                            CenterlineY = yMin3 + (yMax3 - yMin3) * 0.3
                        Else
                            CenterlineX = xMin3 + (xMax3 - xMin3) * 0.5
                            CenterlineY = yMin3 + (yMax3 - yMin3) * 0.4
                        End If
                End Select
            End If 'if IsEditingSurface=false

            ' The canvas is rebuilt from scratch on every call. The data grid is shown by default
            ' and hidden again for types 0 and 8.
            Canvas3.Children.Clear()
            SurfaceDataGrid.Visibility = Visibility.Visible

            ' Each branch draws one inlet type in plan, converting world coordinates to pixels
            ' with XCanvas3 and YCanvas3. The code relies on YCanvas3 placing larger world y
            ' higher on the canvas. That is why each rectangle's top comes from its larger y, and
            ' its height is the lower edge's canvas y minus the upper edge's.
            Select Case Inltype(LineNo)
                '------------------------------------------------------reset max and min coordinates to view the entire surface------------------------------------------------------------
                Case 0 'generic inlet
                    SurfaceDataGrid.Visibility = Visibility.Collapsed 'for generic
                    '-----------------------------------------Draw Outgoing Pipe-----------------------------------------------------------------------------

                    Dim dx As Double
                    Dim dy As Double
                    Dim MyPipeSpan As Single = 0
                    ' DrawOutGoingPipe and DrawIncomingPipe both leave a span in PipeSpan, which
                    ' is read right after each call. MyPipeSpan keeps the larger of the two, and
                    ' that value sizes the wall in the "Rect" case.
                    DrawOutGoingPipe()
                    If PipeSpan > MyPipeSpan Then MyPipeSpan = PipeSpan 'adjust grid width for incoming Pipes
                    '-----------------------------------------Draw Incoming Pipes-----------------------------------------------------------------------------
                    DrawIncomingPipe()
                    If PipeSpan > MyPipeSpan Then MyPipeSpan = PipeSpan 'adjust grid width for incoming Pipes

                    ' The opening is sized on the PipeSpan left after the incoming pipes,
                    ' multiplied by BaseNodeCount(LineNo). A span of 1.5 with a count of 2 gives
                    ' 3.
                    PipeSpan = PipeSpan * BaseNodeCount(LineNo)

                    If Inltype(LineNo) = 0 Then
                        ' DStrType chooses a round or square wall. Any other value draws no wall
                        ' but still draws the opening below.
                        Select Case DStrType
                            Case "Cir"
                                If GoMetric Then 'based on standard circular pipe sizes
                                    ' For round walls, MyPipeSpan is replaced by a wall diameter
                                    ' picked from the scaled PipeSpan, and the first matching
                                    ' bound wins. A metric PipeSpan of 1.0 falls under the 1.05
                                    ' bound and gives 1.83, and anything above 2.4 gives 4. The
                                    ' metric values are used without SiFeetFactor.
                                    Select Case PipeSpan
                                        Case <= 0.525
                                            MyPipeSpan = 1.235
                                        Case <= 0.75
                                            MyPipeSpan = 1.52
                                        Case <= 1.05
                                            MyPipeSpan = 1.83
                                        Case <= 1.35
                                            MyPipeSpan = 2.1
                                        Case <= 1.8
                                            MyPipeSpan = 2.45
                                        Case <= 2.1
                                            MyPipeSpan = 3
                                        Case <= 2.4
                                            MyPipeSpan = 3.65
                                        Case Else
                                            MyPipeSpan = 4
                                    End Select
                                Else  'based on standard circular pipe sizes from 15-90 inches dia
                                    ' The imperial table compares against inch sizes divided by
                                    ' InchesPerFt and returns whole multiples of SiFeetFactor. A
                                    ' span between the 24- and 36-inch bounds gives 6 times
                                    ' SiFeetFactor, and anything past the 90-inch bound gives 12.
                                    Select Case PipeSpan
                                        Case <= 15 / InchesPerFt
                                            MyPipeSpan = 4 * SiFeetFactor
                                        Case <= 24 / InchesPerFt
                                            MyPipeSpan = 5 * SiFeetFactor
                                        Case <= 36 / InchesPerFt
                                            MyPipeSpan = 6 * SiFeetFactor
                                        Case <= 48 / InchesPerFt
                                            MyPipeSpan = 7 * SiFeetFactor
                                        Case <= 60 / InchesPerFt
                                            MyPipeSpan = 8 * SiFeetFactor
                                        Case <= 90 / InchesPerFt
                                            MyPipeSpan = 10 * SiFeetFactor
                                        Case Else
                                            MyPipeSpan = 12 * SiFeetFactor
                                    End Select
                                End If

                                Dim PSwall As New Ellipse
                                ' A diversion line gets an orange ring and a tooltip naming its
                                ' mate from DivMateLine. Otherwise the ring is drawn with zero
                                ' stroke thickness.
                                If IsDiversion(LineNo) Then ' its a diversion and requires an XBar
                                    PSwall.Stroke = Brushes.Orange
                                    PSwall.StrokeThickness = 3
                                    PSwall.Fill = MHBrush
                                    PSwall.ToolTip = "Main Diversion" + vbCr + "Splits Flows With Line " + DivMateLine(LineNo).ToString
                                Else
                                    PSwall.Stroke = Brushes.DarkGray
                                    PSwall.StrokeThickness = 0
                                    PSwall.Fill = MHBrush
                                End If

                                ' The ellipse's box spans MyPipeSpan around the centre. Width and
                                ' height both take the pixel height dy, so the wall stays circular
                                ' even if the two axes have different pixel scales; dx is computed
                                ' but not used for it.
                                CurrentX = XCanvas3(CenterlineX - MyPipeSpan * 0.5)
                                EndX = XCanvas3(CenterlineX + MyPipeSpan * 0.5)
                                CurrentY = YCanvas3(CenterlineY + MyPipeSpan * 0.5)
                                EndY = YCanvas3(CenterlineY - MyPipeSpan * 0.5)
                                dx = EndX - CurrentX
                                dy = Math.Abs(EndY - CurrentY)
                                PSwall.Height = dy
                                PSwall.Width = dy
                                Canvas.SetLeft(PSwall, CurrentX)
                                Canvas.SetTop(PSwall, CurrentY)
                                Canvas3.Children.Add(PSwall)
                            ' The square wall's edges sit a full MyPipeSpan from the centre, so
                            ' its side is 2 × MyPipeSpan. MyPipeSpan here is the larger raw pipe
                            ' span and never passes through the size tables.
                            Case "Rect"
                                Dim PSwall2 As New Rectangle
                                If IsDiversion(LineNo) Then ' its a diversion and requires an XBar 
                                    PSwall2.Stroke = Brushes.Orange
                                    PSwall2.StrokeThickness = 4
                                    PSwall2.Fill = Brushes.WhiteSmoke
                                    PSwall2.ToolTip = "Main Diversion" + vbCr + "Splits Flows With Line " + DivMateLine(LineNo).ToString
                                Else
                                    PSwall2.Stroke = Brushes.LightGray
                                    PSwall2.StrokeThickness = 4
                                    PSwall2.Fill = Brushes.WhiteSmoke
                                End If
                                CurrentX = XCanvas3(CenterlineX - MyPipeSpan * 1) ' mypipespan is the maximum span width
                                EndX = XCanvas3(CenterlineX + MyPipeSpan * 1)
                                CurrentY = YCanvas3(CenterlineY + MyPipeSpan * 1)
                                EndY = YCanvas3(CenterlineY - MyPipeSpan * 1)

                                dx = EndX - CurrentX
                                dy = Math.Abs(CurrentY - EndY)
                                PSwall2.Height = dy
                                PSwall2.Width = dx
                                Canvas.SetLeft(PSwall2, CurrentX)
                                Canvas.SetTop(PSwall2, CurrentY)
                                Canvas3.Children.Add(PSwall2)
                        End Select
                        '----------------------------------------Draw Opening--------------------------------------


                        Dim SW As New Ellipse
                        ' The opening turns blue with a tooltip when results are current and
                        ' HgJa(LineNo) is at or above EndElevations(LineNo). The outer ring spans
                        ' the scaled PipeSpan.
                        If ResultsAreCurrent And HgJa(LineNo) >= EndElevations(LineNo) Then
                            SW.Stroke = Brushes.Gray
                            SW.StrokeThickness = 6
                            SW.Fill = Brushes.DodgerBlue
                            SW.ToolTip = "Rim Elevation is Surcharged"
                        Else
                            SW.Stroke = Brushes.Gray
                            SW.StrokeThickness = 6
                            SW.Fill = Brushes.DarkGray
                        End If
                        CurrentX = XCanvas3(CenterlineX - PipeSpan * 0.5)
                        EndX = XCanvas3(CenterlineX + PipeSpan * 0.5)
                        CurrentY = YCanvas3(CenterlineY + PipeSpan * 0.5)
                        EndY = YCanvas3(CenterlineY - PipeSpan * 0.5)
                        dx = EndX - CurrentX
                        dy = Math.Abs(EndY - CurrentY)
                        SW.Height = dy
                        SW.Width = dy
                        Canvas.SetLeft(SW, CurrentX)
                        Canvas.SetTop(SW, CurrentY)
                        Canvas3.Children.Add(SW)

                        ' An inner disc 0.6 times the opening's diameter is layered on top,
                        ' coloured by the same test.
                        SW = New Ellipse
                        If ResultsAreCurrent And HgJa(LineNo) >= EndElevations(LineNo) Then
                            SW.Stroke = Brushes.LightBlue
                            SW.StrokeThickness = 2
                            SW.Fill = Brushes.LightBlue
                            SW.ToolTip = "Rim Elevation is Surcharged"
                        Else
                            SW.Stroke = Brushes.Gray
                            SW.StrokeThickness = 2
                            SW.Fill = Brushes.Gray
                        End If
                        CurrentX = XCanvas3(CenterlineX - PipeSpan * 0.3)
                        EndX = XCanvas3(CenterlineX + PipeSpan * 0.3)
                        CurrentY = YCanvas3(CenterlineY + PipeSpan * 0.3)
                        EndY = YCanvas3(CenterlineY - PipeSpan * 0.3)
                        dx = EndX - CurrentX
                        dy = Math.Abs(EndY - CurrentY)
                        SW.Height = dy
                        SW.Width = dy
                        Canvas.SetLeft(SW, CurrentX)
                        Canvas.SetTop(SW, CurrentY)
                        Canvas3.Children.Add(SW)
                        '-------------------------------------------------------------------------------------------
                    End If
                    '------------------------------------------------------------------
                Case 8 'junction box
                    ' The junction box draws its outgoing pipe, then looks for a diversion whose
                    ' mate is this line. When none exists, only the outgoing pipe appears.
                    SurfaceDataGrid.Visibility = Visibility.Collapsed 'for diversion

                    Dim dx As Double
                    Dim dy As Double
                    Dim MyPipeSpan As Single = 0

                    '-----------------------------------------Draw Outgoing Pipe-----------------------------------------------------------------------------
                    DrawOutGoingPipe()
                    '-----------------------------------------Draw diverted flow if applicable--------------------------------------------------------------
                    For z As Integer = 1 To LastLineNo
                        ' Only the first line z in ascending order with IsDiversion set and
                        ' DivMateLine equal to LineNo is used, because the loop exits after
                        ' drawing it.
                        If IsDiversion(z) And DivMateLine(z) = LineNo Then ' for flow into a deflector from the other side
                            ' The pipe helpers draw for whatever LineNo holds, so LineNo is
                            ' switched to z for the two calls and restored right after. Everything
                            ' later in the method, including the data refresh and the line label,
                            ' depends on the restore.
                            Dim ActualLN As Integer = LineNo
                            LineNo = z ' go to the divereted flow branch
                            DrawOutGoingPipe()
                            '-----------------------------------------Draw Incoming Pipes-----------------------------------------------------------------------------
                            DrawIncomingPipe()
                            LineNo = ActualLN

                            ' The span used here is the one DrawIncomingPipe left for line z,
                            ' scaled by BaseNodeCount(z). It then goes through the same wall-size
                            ' tables as the generic inlet.
                            PipeSpan = PipeSpan * BaseNodeCount(z)

                            If PipeSpan > MyPipeSpan Then MyPipeSpan = PipeSpan 'adjust grid width for incoming Pipes
                            Select Case DStrType
                                Case "Cir"
                                    If GoMetric Then 'based on standard circular pipe sizes
                                        Select Case PipeSpan
                                            Case <= 0.525
                                                MyPipeSpan = 1.235
                                            Case <= 0.75
                                                MyPipeSpan = 1.52
                                            Case <= 1.05
                                                MyPipeSpan = 1.83
                                            Case <= 1.35
                                                MyPipeSpan = 2.1
                                            Case <= 1.8
                                                MyPipeSpan = 2.45
                                            Case <= 2.1
                                                MyPipeSpan = 3
                                            Case <= 2.4
                                                MyPipeSpan = 3.65
                                            Case Else
                                                MyPipeSpan = 4
                                        End Select
                                    Else  'based on standard circular pipe sizes from 15-90 inches dia
                                        Select Case PipeSpan
                                            Case <= 15 / InchesPerFt
                                                MyPipeSpan = 4 * SiFeetFactor
                                            Case <= 24 / InchesPerFt
                                                MyPipeSpan = 5 * SiFeetFactor
                                            Case <= 36 / InchesPerFt
                                                MyPipeSpan = 6 * SiFeetFactor
                                            Case <= 48 / InchesPerFt
                                                MyPipeSpan = 7 * SiFeetFactor
                                            Case <= 60 / InchesPerFt
                                                MyPipeSpan = 8 * SiFeetFactor
                                            Case <= 90 / InchesPerFt
                                                MyPipeSpan = 10 * SiFeetFactor
                                            Case Else
                                                MyPipeSpan = 12 * SiFeetFactor
                                        End Select
                                    End If

                                    ' The junction's round wall always uses the diversion style,
                                    ' orange with the mate's number from DivMateLine(z).
                                    Dim PSwall As New Ellipse
                                    PSwall.Stroke = Brushes.Orange
                                    PSwall.StrokeThickness = 3
                                    PSwall.Fill = MHBrush
                                    PSwall.ToolTip = "Main Diversion" + vbCr + "Splits Flows With Line " + DivMateLine(z).ToString

                                    CurrentX = XCanvas3(CenterlineX - MyPipeSpan * 0.5)
                                    EndX = XCanvas3(CenterlineX + MyPipeSpan * 0.5)
                                    CurrentY = YCanvas3(CenterlineY + MyPipeSpan * 0.5)
                                    EndY = YCanvas3(CenterlineY - MyPipeSpan * 0.5)
                                    dx = EndX - CurrentX
                                    dy = Math.Abs(EndY - CurrentY)
                                    PSwall.Height = dy
                                    PSwall.Width = dy
                                    Canvas.SetLeft(PSwall, CurrentX)
                                    Canvas.SetTop(PSwall, CurrentY)
                                    Canvas3.Children.Add(PSwall)
                                Case "Rect"
                                    Dim PSwall2 As New Rectangle
                                    PSwall2.Stroke = Brushes.Orange
                                    PSwall2.StrokeThickness = 4
                                    PSwall2.Fill = Brushes.WhiteSmoke
                                    PSwall2.ToolTip = "Main Diversion" + vbCr + "Splits Flows With Line " + DivMateLine(z).ToString

                                    CurrentX = XCanvas3(CenterlineX - MyPipeSpan * 1)
                                    EndX = XCanvas3(CenterlineX + MyPipeSpan * 1)
                                    CurrentY = YCanvas3(CenterlineY + MyPipeSpan * 1)
                                    EndY = YCanvas3(CenterlineY - MyPipeSpan * 1)
                                    dx = EndX - CurrentX
                                    dy = Math.Abs(CurrentY - EndY)
                                    PSwall2.Height = dy
                                    PSwall2.Width = dx
                                    Canvas.SetLeft(PSwall2, CurrentX)
                                    Canvas.SetTop(PSwall2, CurrentY)
                                    Canvas3.Children.Add(PSwall2)
                            End Select
                            '----------------------------------------Draw Opening--------------------------------------

                            Dim SW As New Ellipse
                            ' The opening uses line z's scaled span and has a 0.6-size inner disc.
                            ' Unlike the generic inlet, it has no surcharge colouring.
                            Dim OpeningSpan As Single = PipeSpan
                            SW.Stroke = Brushes.Gray
                            SW.StrokeThickness = 6
                            SW.Fill = Brushes.DarkGray
                            CurrentX = XCanvas3(CenterlineX - OpeningSpan * 0.5)
                            EndX = XCanvas3(CenterlineX + OpeningSpan * 0.5)
                            CurrentY = YCanvas3(CenterlineY + OpeningSpan * 0.5)
                            EndY = YCanvas3(CenterlineY - OpeningSpan * 0.5)
                            dx = EndX - CurrentX
                            dy = Math.Abs(EndY - CurrentY)
                            SW.Height = dy
                            SW.Width = dy
                            Canvas.SetLeft(SW, CurrentX)
                            Canvas.SetTop(SW, CurrentY)
                            Canvas3.Children.Add(SW)

                            SW = New Ellipse
                            SW.Stroke = Brushes.Gray
                            SW.StrokeThickness = 2
                            SW.Fill = Brushes.Gray
                            CurrentX = XCanvas3(CenterlineX - OpeningSpan * 0.3)
                            EndX = XCanvas3(CenterlineX + OpeningSpan * 0.3)
                            CurrentY = YCanvas3(CenterlineY + OpeningSpan * 0.3)
                            EndY = YCanvas3(CenterlineY - OpeningSpan * 0.3)
                            dx = EndX - CurrentX
                            dy = Math.Abs(EndY - CurrentY)
                            SW.Height = dy
                            SW.Width = dy
                            Canvas.SetLeft(SW, CurrentX)
                            Canvas.SetTop(SW, CurrentY)
                            Canvas3.Children.Add(SW)
                            '-------------------------------------------------------------------------------------------
                            Exit For 'once you get the lateral line go with it
                        End If

                    Next
                    '------------------------------------------------------------------------------------------------    
                    '------------------------------------------------------------------
                Case 2, 1, 3
                    ' Types 1, 2 and 3 show a gutter seen from above, running along x between
                    ' CenterlineY − InGw/2 and CenterlineY + InGw/2. A band PipeWidth thick lies
                    ' below the lower edge, and water spread is measured upward from that lower
                    ' edge.
                    Dim dx As Double
                    Dim dy As Double

                    'Draw Cross-Section

                    Dim Curb As New Rectangle
                    Curb.Stroke = Brushes.DarkGray
                    Curb.StrokeThickness = 2

                    ' The first rectangle fills the gutter and the band below it across the whole
                    ' x-range. The second repaints only the band in solid WhiteSmoke on top.
                    DepBBrush = New LinearGradientBrush(Colors.White, Colors.Gainsboro, 90)
                    Curb.Fill = DepBBrush
                    CurrentY = YCanvas3(CenterlineY + InGw(LineNo) * 0.5)
                    EndY = YCanvas3(CenterlineY - InGw(LineNo) * 0.5 - PipeWidth)
                    dy = Math.Abs(EndY - CurrentY)
                    Curb.Height = dy
                    CurrentX = XCanvas3(xMin3)
                    EndX = XCanvas3(xMax3)
                    dx = EndX - CurrentX
                    Curb.Width = dx
                    Canvas.SetLeft(Curb, CurrentX)
                    Canvas.SetTop(Curb, CurrentY)
                    Canvas3.Children.Add(Curb)
                    'right side curb
                    Curb = New Rectangle
                    Curb.Stroke = Brushes.DarkGray
                    Curb.StrokeThickness = 2
                    Curb.Fill = Brushes.WhiteSmoke
                    CurrentY = YCanvas3(CenterlineY - InGw(LineNo) * 0.5)
                    EndY = YCanvas3(CenterlineY - InGw(LineNo) * 0.5 - PipeWidth)
                    dy = Math.Abs(EndY - CurrentY)
                    Curb.Height = dy
                    CurrentX = XCanvas3(xMin3)
                    EndX = XCanvas3(xMax3)
                    dx = EndX - CurrentX
                    Curb.Width = dx
                    Canvas.SetLeft(Curb, CurrentX)
                    Canvas.SetTop(Curb, CurrentY)
                    Canvas3.Children.Add(Curb)

                    ' The label is centred on CenterlineX, with its top on the band's lower edge
                    ' so it sits just below the band. Measure with an unbounded size gives the
                    ' natural size used for centring.
                    Dim DepTxt = New Label()
                    DepTxt.Content = "Back of Curb"
                    DepTxt.Foreground = Brushes.Black
                    DepTxt.FontFamily = New FontFamily("Arial")
                    DepTxt.FontSize = 10
                    DepTxt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim TxtSize As Size = DepTxt.DesiredSize
                    CurrentX = XCanvas3(CenterlineX) - TxtSize.Width * 0.5
                    CurrentY = YCanvas3(CenterlineY - InGw(LineNo) * 0.5 - PipeWidth)
                    Canvas.SetLeft(DepTxt, CurrentX)
                    Canvas.SetTop(DepTxt, CurrentY)
                    Canvas3.Children.Add(DepTxt)

                    'draw curb face and bottom above depLb
                    Dim CurbFace As New Rectangle
                    ' The strip from +InGw/2 up to 12 times SiFeetFactor beyond it is shaded
                    ' across the full width above the gutter.
                    DepBBrush = New LinearGradientBrush(Colors.White, Color.FromRgb(230, 230, 230), 90)
                    CurbFace.Stroke = Brushes.LightGray
                    CurbFace.StrokeThickness = 1
                    CurbFace.Fill = DepBBrush
                    CurrentY = YCanvas3(CenterlineY + InGw(LineNo) * 0.5 + 12 * SiFeetFactor)
                    EndY = YCanvas3(CenterlineY + InGw(LineNo) * 0.5)
                    dy = Math.Abs(EndY - CurrentY)
                    CurbFace.Height = dy
                    CurrentX = XCanvas3(xMin3)
                    EndX = XCanvas3(xMax3)
                    dx = EndX - CurrentX
                    CurbFace.Width = dx
                    Canvas.SetLeft(CurbFace, CurrentX)
                    Canvas.SetTop(CurbFace, CurrentY)
                    Canvas3.Children.Add(CurbFace)

                    ' LipH is DepInl times 10 / InchesPerFt; a DepInl of 0.3 gives 3 /
                    ' InchesPerFt. It widens the gutter wall past each end of the opening and also
                    ' offsets the water shape and arrows below. The wall and its two end pieces
                    ' are drawn only when DepInl is positive.
                    Dim LipH As Single = DepInl(LineNo) * 10 / InchesPerFt
                    If DepInl(LineNo) > 0 Then 'draw gutter cross-section if applicable

                        DepBBrush = New LinearGradientBrush(Colors.White, Colors.LightGray, 90)
                        Dim GutterWall As New Rectangle
                        GutterWall.Stroke = Brushes.DarkGray
                        GutterWall.StrokeThickness = 2
                        GutterWall.Fill = DepBBrush
                        CurrentY = YCanvas3(CenterlineY + InGw(LineNo) * 0.5)
                        EndY = YCanvas3(CenterlineY - InGw(LineNo) * 0.5)
                        dy = Math.Abs(EndY - CurrentY)
                        GutterWall.Height = dy
                        ' The opening's x-span depends on type: type 1 is InLength centred, type 2
                        ' is GrateLength centred, and type 3 is an InLength-long run starting at
                        ' the grate's left end. The combination inlet's curb opening is therefore
                        ' aligned with the grate's left edge.
                        If Inltype(LineNo) = 1 Then
                            CurrentX = XCanvas3(CenterlineX - InLength * 0.5 - LipH)
                            EndX = XCanvas3(CenterlineX + InLength * 0.5 + LipH)
                        ElseIf Inltype(LineNo) = 2 Then
                            CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5 - LipH)
                            EndX = XCanvas3(CenterlineX + GrateLength * 0.5 + LipH)
                        Else
                            CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5 - LipH)
                            EndX = XCanvas3(CenterlineX - GrateLength * 0.5 + InLength + LipH)
                        End If
                        dx = EndX - CurrentX
                        GutterWall.Width = dx
                        Canvas.SetLeft(GutterWall, CurrentX)
                        Canvas.SetTop(GutterWall, CurrentY)
                        Canvas3.Children.Add(GutterWall)

                        'draw curb face and bottom above depLb
                        DepBBrush = New LinearGradientBrush(Colors.DarkGray, Colors.WhiteSmoke, 0)
                        ' Each end piece is a triangle. It runs along the lower gutter edge across
                        ' the LipH width, up to the outer end at the upper edge, and back. The +1
                        ' on the upper point moves it one pixel down into the gutter so the pieces
                        ' meet the wall without a gap.
                        Dim CurbBase As New Path()
                        sData = ""
                        CurbBase.Stroke = Brushes.DarkGray
                        CurbBase.StrokeThickness = 1
                        CurbBase.Fill = DepBBrush
                        If Inltype(LineNo) = 1 Then
                            CurrentX = XCanvas3(CenterlineX + InLength * 0.5)
                            EndX = XCanvas3(CenterlineX + InLength * 0.5 + LipH)
                        ElseIf Inltype(LineNo) = 2 Then
                            CurrentX = XCanvas3(CenterlineX + GrateLength * 0.5)
                            EndX = XCanvas3(CenterlineX + GrateLength * 0.5 + LipH)
                        Else
                            CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5 + InLength)
                            EndX = XCanvas3(CenterlineX - GrateLength * 0.5 + InLength + LipH)
                        End If
                        CurrentY = YCanvas3(CenterlineY - InGw(LineNo) * 0.5)
                        EndY = CurrentY
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        EndY = YCanvas3(CenterlineY + InGw(LineNo) * 0.5) + 1
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        CurbBase.Data = Geometry.Parse(sData)
                        Canvas3.Children.Add(CurbBase)

                        DepBBrush = New LinearGradientBrush(Colors.WhiteSmoke, Colors.DarkGray, 0)
                        ' This is the mirror triangle at the opening's left end, extending LipH
                        ' further left. Types 2 and 3 share the same left end at the grate's edge.
                        Dim CurbFace2 As New Path()
                        sData = ""
                        CurbFace2.Stroke = Brushes.DarkGray
                        CurbFace2.StrokeThickness = 1
                        CurbFace2.Fill = DepBBrush
                        If Inltype(LineNo) = 1 Then
                            CurrentX = XCanvas3(CenterlineX - InLength * 0.5)
                            EndX = XCanvas3(CenterlineX - InLength * 0.5 - LipH)
                        ElseIf Inltype(LineNo) = 2 Then
                            CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5)
                            EndX = XCanvas3(CenterlineX - GrateLength * 0.5 - LipH)
                        Else
                            CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5)
                            EndX = XCanvas3(CenterlineX - GrateLength * 0.5 - LipH)
                        End If
                        CurrentY = YCanvas3(CenterlineY - InGw(LineNo) * 0.5)
                        EndY = CurrentY
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        EndY = YCanvas3(CenterlineY + InGw(LineNo) * 0.5) + 1
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        CurbFace2.Data = Geometry.Parse(sData)
                        Canvas3.Children.Add(CurbFace2)
                    End If

                    ' draw curb and gutter
                    ' Draw the vertical line for the inlet
                    Dim CurbL As New Path()
                    ' Short vertical marks cross the band at each end of the curb opening. Type 3
                    ' marks the grate's left end and the point InLength to its right. Type 2 adds
                    ' none, so this path's data stays empty.
                    sData = ""
                    CurbL.Stroke = Brushes.DarkGray
                    CurbL.StrokeThickness = 3
                    If Inltype(LineNo) <> 2 Then
                        If Inltype(LineNo) = 1 Then
                            CurrentX = XCanvas3(CenterlineX - InLength * 0.5)
                        Else
                            CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5)
                        End If
                        CurrentY = YCanvas3(CenterlineY - InGw(LineNo) * 0.5)
                        EndX = CurrentX
                        EndY = YCanvas3(CenterlineY - InGw(LineNo) * 0.5 - PipeWidth)
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        If Inltype(LineNo) = 1 Then
                            CurrentX = XCanvas3(CenterlineX + InLength * 0.5)
                        Else
                            CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5 + InLength)
                        End If
                        CurrentY = YCanvas3(CenterlineY - InGw(LineNo) * 0.5)
                        EndX = CurrentX
                        EndY = YCanvas3(CenterlineY - InGw(LineNo) * 0.5 - PipeWidth)
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    End If
                    CurbL.Data = Geometry.Parse(sData)
                    Canvas3.Children.Add(CurbL)

                    ' Types 2 and 3 also get a grate, drawn from the lower gutter edge upward by
                    ' GrateWidth.
                    If Inltype(LineNo) > 1 Then
                        'draw grate
                        Dim LongBar As New Path()
                        sData = ""
                        LongBar.Stroke = Brushes.DimGray
                        LongBar.StrokeThickness = GridMinorPathThickness
                        '--------------------------------------draw transverse bars--------------------------------
                        Dim nGratebars As Integer = CInt(GrateLength * 3 / SiFeetFactor) 'need this to be an integer so that calculations go faster
                        ' The bar count is CInt(GrateLength × 3 / SiFeetFactor), and the spacing
                        ' splits GrateLength evenly. A 2-unit grate with SiFeetFactor 1 gives 6
                        ' gaps and 5 interior bars 1/3 apart. A count of 0 or 1 leaves the loop
                        ' empty.
                        Dim GpathL As Single = GrateLength / nGratebars
                        Dim OutlineHeight As Double
                        For ConnectingScanIndex = 1 To nGratebars - 1
                            CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5 + ConnectingScanIndex * GpathL)
                            CurrentY = YCanvas3(CenterlineY - InGw(LineNo) * 0.5)
                            EndX = CurrentX
                            ' The bars use the defaulted GrateWidth.
                            EndY = YCanvas3(CenterlineY - InGw(LineNo) * 0.5 + GrateWidth)
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        Next
                        ' The outline's pixel height is taken from the last transverse bar, which
                        ' spans the full grate width.
                        OutlineHeight = Math.Abs(EndY - CurrentY)

                        ' A spacing of GrateWidth / 4 puts the three longitudinal bars at 1/4, 1/2
                        ' and 3/4 of the grate width.
                        GpathL = GrateWidth / 4
                        'back edge of grate
                        For ConnectingScanIndex = 1 To 3 '1/8 1/4 3/8 distance apart
                            CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5)
                            CurrentY = YCanvas3(CenterlineY - InGw(LineNo) * 0.5 + ConnectingScanIndex * GpathL)
                            EndX = XCanvas3(CenterlineX + GrateLength * 0.5)
                            EndY = CurrentY
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        Next
                        ' The width comes from the last longitudinal bar, which spans the whole
                        ' grate length. CurrentX still holds that bar's left end and becomes the
                        ' outline's left edge below, so these steps must stay in this order.
                        Dim OutlineWidth As Double = Math.Abs(EndX - CurrentX)

                        LongBar.Data = Geometry.Parse(sData)
                        Canvas3.Children.Add(LongBar)
                        'Draw Incoming Grate-----------------------------------------------------------------------------
                        Dim GrateOutline As New Rectangle
                        GrateOutline.Stroke = Brushes.DimGray
                        GrateOutline.StrokeThickness = GridMinorPathThickness
                        GrateOutline.Height = OutlineHeight
                        GrateOutline.Width = OutlineWidth
                        ' The outline's top edge is the +GrateWidth side, that is, the larger y.
                        CurrentY = YCanvas3(CenterlineY - InGw(LineNo) * 0.5 + GrateWidth)
                        Canvas.SetLeft(GrateOutline, CurrentX)
                        Canvas.SetTop(GrateOutline, CurrentY)
                        Canvas3.Children.Add(GrateOutline)

                    End If
                    'Draw Spread Width
                    If ResultsAreCurrent And SurfWaterOn Then
                        'draw spread width upstream of inlet
                        If InlSag(LineNo) = 0 Then 'inlet is on grade
                            ' On grade the water is one closed shape. It starts at the right edge
                            ' at Spread above the lower gutter edge and runs to the inlet's right
                            ' end. A Bézier then carries it to the opening's left end at SpreadBy,
                            ' and it continues to xMin3, down to the gutter edge, across to xMax3
                            ' and back up. Both control points sit at CenterlineX, one at each
                            ' height, so the edge bends from Spread to SpreadBy over the opening.
                            Dim WL As New Path()
                            sData = ""
                            WL.Stroke = Brushes.SteelBlue
                            WL.StrokeThickness = 2
                            WL.Fill = Brushes.DodgerBlue
                            WL.Opacity = 0.25
                            CurrentX = XCanvas3(xMax3)
                            If Inltype(LineNo) = 1 Then
                                EndX = XCanvas3(CenterlineX + InLength * 0.5)
                            ElseIf Inltype(LineNo) = 2 Then
                                EndX = XCanvas3(CenterlineX + GrateLength * 0.5)

                            Else
                                EndX = XCanvas3(CenterlineX - GrateLength * 0.5 + InLength)

                            End If
                            CurrentY = YCanvas3(CenterlineY - 0.5 * InGw(LineNo) + Spread)
                            EndY = CurrentY
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            Dim xC As Double = XCanvas3(CenterlineX)
                            Dim yC As Double = CurrentY
                            Dim xD As Double = xC
                            Dim yD As Double = YCanvas3(CenterlineY - 0.5 * InGw(LineNo) + SpreadBy)
                            If Inltype(LineNo) = 1 Then
                                EndX = XCanvas3(CenterlineX - InLength * 0.5 - LipH)
                            ElseIf Inltype(LineNo) = 2 Then
                                EndX = XCanvas3(CenterlineX - GrateLength * 0.5 - LipH)
                            Else
                                EndX = XCanvas3(CenterlineX - GrateLength * 0.5 - LipH)
                            End If

                            EndY = yD

                            ' The "C" command takes two control points and then the end point. The
                            ' end x includes LipH, so the narrower band begins past the gutter
                            ' wall.
                            sData = sData & " C " & Convert.ToString(xC, CultureInfo.InvariantCulture) & "," & Convert.ToString(yC, CultureInfo.InvariantCulture) & "," & Convert.ToString(xD, CultureInfo.InvariantCulture) & "," & Convert.ToString(yD, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(xMin3)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndY = YCanvas3(CenterlineY - 0.5 * InGw(LineNo))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(xMax3)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            WL.Data = Geometry.Parse(sData)
                            Canvas3.Children.Add(WL)
                        Else
                            ' In a sag the water is a plain rectangle of height Spread across the
                            ' full x-range.
                            Dim WL As New Rectangle
                            sData = ""
                            WL.Stroke = Brushes.SteelBlue
                            WL.StrokeThickness = 2
                            WL.Fill = Brushes.DodgerBlue
                            WL.Opacity = 0.25
                            CurrentX = XCanvas3(xMin3)
                            EndX = XCanvas3(xMax3)
                            CurrentY = YCanvas3(CenterlineY - 0.5 * InGw(LineNo) + Spread)
                            EndY = YCanvas3(CenterlineY - 0.5 * InGw(LineNo))
                            WL.Width = EndX - CurrentX
                            WL.Height = Math.Abs(EndY - CurrentY)
                            Canvas.SetLeft(WL, CurrentX)
                            Canvas.SetTop(WL, CurrentY)
                            Canvas3.Children.Add(WL)
                        End If
                    End If

                    'Draw Water Density behind curb
                    Dim Gw As Single = InGw(LineNo)
                    ' Gw and Sh set the heights of the two flow arrows, which sit at half of each
                    ' above the lower gutter edge. Without results they are InGw and half of InGw,
                    ' or InGw for both in a sag. With current results they become Spread and
                    ' SpreadBy. Either is replaced by yMax3 when its spread value exceeds it.
                    Dim Sh As Single = InGw(LineNo) * 0.5
                    If InlSag(LineNo) = 1 Then 'for UD gutter setting water surface as Gw=Sh=h2
                        Sh = Gw
                    End If
                    If ResultsAreCurrent Then Gw = Spread
                    If Spread > yMax3 Then Gw = yMax3
                    If ResultsAreCurrent Then Sh = SpreadBy
                    If SpreadBy > yMax3 Then Sh = yMax3
                    Dim FD As New Path()
                    sData = ""
                    FD.Stroke = Brushes.DodgerBlue
                    FD.StrokeThickness = 5
                    FD.Opacity = 0.5
                    ' And binds tighter than Or, so the left arrow is drawn unless results are
                    ' current and SpreadBy is 0. With no bypass spread, only the right arrow
                    ' remains.
                    If ResultsAreCurrent And SpreadBy > 0 Or Not ResultsAreCurrent Then
                        If Inltype(LineNo) = 1 Then
                            ' The left arrow runs from 1.25 to 0.75 lengths left of the centre,
                            ' shifted a further LipH. For type 3, the offsets are InLength-based
                            ' and measured from the grate's right end.
                            CurrentX = XCanvas3(CenterlineX - InLength * 1.25 - LipH)
                            EndX = XCanvas3(CenterlineX - InLength * 0.75 - LipH)
                        ElseIf Inltype(LineNo) = 2 Then
                            CurrentX = XCanvas3(CenterlineX - GrateLength * 1.25 - LipH)
                            EndX = XCanvas3(CenterlineX - GrateLength * 0.75 - LipH)
                        Else
                            CurrentX = XCanvas3(CenterlineX + GrateLength * 0.5 - InLength * 1.75 - LipH)
                            EndX = XCanvas3(CenterlineX + GrateLength * 0.5 - InLength * 1.25 - LipH)
                        End If
                        CurrentY = YCanvas3(CenterlineY - 0.5 * InGw(LineNo) + Sh * 0.5)
                        EndY = CurrentY
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        ' In a sag the first two arguments to DrawLineArrow are passed in the
                        ' opposite order from the grade case. The right arrow below uses one order
                        ' in both cases.
                        If InlSag(LineNo) = 1 Then
                            DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
                        Else
                            DrawLineArrow(CurrentX, EndX, EndY, CurrentY)
                        End If
                    End If

                    ' The right arrow mirrors the left one about CenterlineX, and types 2 and 3
                    ' both use GrateLength here.
                    If Inltype(LineNo) = 1 Then
                        EndX = XCanvas3(CenterlineX + InLength * 1.25 + LipH)
                        CurrentX = XCanvas3(CenterlineX + InLength * 0.75 + LipH)
                    ElseIf Inltype(LineNo) = 2 Then
                        EndX = XCanvas3(CenterlineX + GrateLength * 1.25 + LipH)
                        CurrentX = XCanvas3(CenterlineX + GrateLength * 0.75 + LipH)
                    Else
                        EndX = XCanvas3(CenterlineX + GrateLength * 1.25 + LipH)
                        CurrentX = XCanvas3(CenterlineX + GrateLength * 0.75 + LipH)
                    End If
                    CurrentY = YCanvas3(CenterlineY - 0.5 * InGw(LineNo) + Gw * 0.5)
                    EndY = CurrentY
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    DrawLineArrow(CurrentX, EndX, EndY, CurrentY)
                    ' Both arrow segments share the one FD path, so they reach the canvas together
                    ' in a single add.
                    FD.Data = Geometry.Parse(sData)
                    Canvas3.Children.Add(FD)

                    '-----------------------------------------------------------------------------
                Case 4 'grate inlet
                    '-----------------------------------------Draw Outgoing Pipe-----------------------------------------------------------------------------
                    DrawOutGoingPipe()
                    '-----------------------------------------Draw Incoming Pipes-----------------------------------------------------------------------------
                    DrawIncomingPipe()

                    'fill inlet pad region solid from top to bottom just inside curb 
                    Dim Pad As New Rectangle
                    ' Type 4 is a square grate seen from above. Pad is the water square, whose
                    ' half-side adds Spread to InLength/8 + PipeWidth, so a Spread of 0 makes it
                    ' the same size as the grate pad. Each height is the lower edge's canvas y
                    ' minus the upper edge's.
                    Pad.Stroke = Brushes.DodgerBlue
                    Pad.StrokeThickness = 2
                    Pad.Fill = Brushes.DodgerBlue
                    Pad.Opacity = 0.5
                    CurrentY = YCanvas3(CenterlineY + InLength / 8 + PipeWidth + Spread)
                    EndY = YCanvas3(CenterlineY - InLength / 8 - PipeWidth - Spread)
                    Pad.Height = EndY - CurrentY
                    CurrentX = XCanvas3(CenterlineX - InLength / 8 - PipeWidth - Spread)
                    EndX = XCanvas3(CenterlineX + InLength / 8 + PipeWidth + Spread)
                    Pad.Width = EndX - CurrentX
                    Canvas.SetLeft(Pad, CurrentX)
                    Canvas.SetTop(Pad, CurrentY)

                    'Draw Inlet Pad
                    Dim GratePad As New Rectangle
                    GratePad.Stroke = Brushes.DimGray
                    GratePad.StrokeThickness = 2
                    GratePad.Fill = Brushes.Gainsboro
                    CurrentY = YCanvas3(CenterlineY + InLength / 8 + PipeWidth)
                    EndY = YCanvas3(CenterlineY - InLength / 8 - PipeWidth)
                    GratePad.Height = EndY - CurrentY
                    CurrentX = XCanvas3(CenterlineX - InLength / 8 - PipeWidth)
                    EndX = XCanvas3(CenterlineX + InLength / 8 + PipeWidth)
                    GratePad.Width = EndX - CurrentX
                    Canvas.SetLeft(GratePad, CurrentX)
                    Canvas.SetTop(GratePad, CurrentY)

                    'Draw grate outline
                    Dim GrateOutline As New Path()
                    ' The dashed outline is made of two horizontal and two vertical lines at
                    ' ±InLength/8 from the centre. Each line runs the grate pad's full size,
                    ' dividing the pad into a grid.
                    sData = ""
                    GrateOutline.Stroke = Brushes.Gray
                    GrateOutline.StrokeThickness = 1
                    GrateOutline.StrokeDashArray = LineDashArray
                    CurrentX = XCanvas3(CenterlineX - InLength / 8 - PipeWidth)
                    EndX = XCanvas3(CenterlineX + InLength / 8 + PipeWidth)
                    CurrentY = YCanvas3(CenterlineY + InLength / 8)
                    EndY = CurrentY
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    CurrentY = YCanvas3(CenterlineY - InLength / 8)
                    EndY = CurrentY
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    CurrentX = XCanvas3(CenterlineX - InLength / 8)
                    EndX = CurrentX
                    CurrentY = YCanvas3(CenterlineY + InLength / 8 + PipeWidth)
                    EndY = YCanvas3(CenterlineY - InLength / 8 - PipeWidth)
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    CurrentX = XCanvas3(CenterlineX + InLength / 8)
                    EndX = CurrentX
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    GrateOutline.Data = Geometry.Parse(sData)

                    ' The shapes are built first and added here so their z-order can change. In
                    ' deeper water the translucent pad goes on top of the grate, and in shallower
                    ' water beneath it. Without current results, or with SurfWaterOn off, the pad
                    ' is left out.
                    If InletDepth(LineNo) > (InTh(LineNo) / InchesPerFt + PipeWidth) And ResultsAreCurrent And SurfWaterOn Then 'pipe in deep water only
                        Canvas3.Children.Add(GratePad)
                        Canvas3.Children.Add(GrateOutline)
                        Canvas3.Children.Add(Pad)
                    ElseIf InletDepth(LineNo) <= InTh(LineNo) + PipeWidth And ResultsAreCurrent And SurfWaterOn Then
                        Canvas3.Children.Add(Pad)
                        Canvas3.Children.Add(GratePad)
                        Canvas3.Children.Add(GrateOutline)
                    Else
                        Canvas3.Children.Add(GratePad)
                        Canvas3.Children.Add(GrateOutline)
                    End If

                    '-----------------------------------------------------------------------------
                Case 5 'ditch inlet
                    If InlSag(LineNo) = 1 Then 'inlet is on a sag
                        '-----------------------------------------Draw Outgoing Pipe-----------------------------------------------------------------------------

                        Dim dx As Double
                        Dim dy As Double

                        DrawOutGoingPipe()
                        '-----------------------------------------Draw Incoming Pipes-----------------------------------------------------------------------------
                        DrawIncomingPipe()

                        ' A sag ditch inlet is a grate box of GrateLength by GrateWidth centred on
                        ' the centre point, with its top edge at the +GrateWidth/2 side.
                        Dim GrateWall As New Rectangle
                        GrateWall.Stroke = Brushes.Gainsboro
                        GrateWall.StrokeThickness = GridMinorPathThickness
                        GrateWall.Fill = Brushes.Gainsboro
                        CurrentY = YCanvas3(CenterlineY - GrateWidth * 0.5)
                        EndY = YCanvas3(CenterlineY + GrateWidth * 0.5)
                        dy = Math.Abs(EndY - CurrentY)
                        GrateWall.Height = dy
                        CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5)
                        EndX = XCanvas3(CenterlineX + GrateLength * 0.5)
                        dx = EndX - CurrentX
                        GrateWall.Width = dx
                        CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5)
                        CurrentY = YCanvas3(CenterlineY + GrateWidth * 0.5)
                        Canvas.SetLeft(GrateWall, CurrentX)
                        Canvas.SetTop(GrateWall, CurrentY)
                        Canvas3.Children.Add(GrateWall)

                        '--------------------------------------draw transverse bars--------------------------------
                        Dim LongBar As New Path()
                        sData = ""
                        LongBar.Stroke = Brushes.DimGray
                        LongBar.StrokeThickness = GridMinorPathThickness


                        ' The count is taken from GrateWidth, but the spacing divides GrateLength,
                        ' so the bars span the full grate length. A GrateWidth of 2 and
                        ' GrateLength of 3 with SiFeetFactor 1 give 6 gaps of 0.5.
                        Dim nGratebars As Integer = CInt(GrateWidth * 3 / SiFeetFactor) 'need this to be an integer so that calculations go faster
                        Dim GpathL As Single = GrateLength / nGratebars

                        For ConnectingScanIndex = 1 To nGratebars - 1
                            CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5 + ConnectingScanIndex * GpathL)
                            CurrentY = YCanvas3(CenterlineY - GrateWidth * 0.5)
                            EndX = CurrentX
                            EndY = YCanvas3(CenterlineY + GrateWidth * 0.5)

                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        Next

                        GpathL = GrateWidth / 4
                        'back edge of grate
                        For ConnectingScanIndex = 1 To 3 '1/8 1/4 3/8 distance apart
                            CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5)
                            CurrentY = YCanvas3(CenterlineY - GrateWidth * 0.5 + ConnectingScanIndex * GpathL)
                            EndX = XCanvas3(CenterlineX + GrateLength * 0.5)
                            EndY = CurrentY
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        Next
                        LongBar.Data = Geometry.Parse(sData)
                        Canvas3.Children.Add(LongBar)

                        'Draw Incoming Grate
                        Dim GrateOutline As New Rectangle
                        GrateOutline.Stroke = Brushes.DimGray
                        GrateOutline.StrokeThickness = GridMinorPathThickness
                        ' The outline reuses dx and dy from the grate box, so the two have the
                        ' same size.
                        GrateOutline.Height = dy
                        GrateOutline.Width = dx
                        CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5)
                        CurrentY = YCanvas3(CenterlineY + GrateWidth * 0.5)
                        Canvas.SetLeft(GrateOutline, CurrentX)
                        Canvas.SetTop(GrateOutline, CurrentY)
                        Canvas3.Children.Add(GrateOutline)

                        '----------------------------------------------------------------------------------------------------------------------
                        If ResultsAreCurrent And SurfWaterOn Then
                            'draw water density
                            Dim WL As New Rectangle
                            WL.Stroke = Brushes.DodgerBlue
                            WL.StrokeThickness = 2
                            WL.Fill = Brushes.DodgerBlue
                            WL.Opacity = 0.5
                            ' The water band is Spread tall and centred, and extends
                            ' InletDepth(LineNo) / InSx(LineNo) beyond each end of the grate. A
                            ' depth of 0.3 with an InSx of 0.1 adds 3 on each side.
                            CurrentY = YCanvas3(CenterlineY + Spread * 0.5)
                            EndY = YCanvas3(CenterlineY - Spread * 0.5)
                            WL.Height = EndY - CurrentY
                            CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5 - InletDepth(LineNo) / InSx(LineNo))
                            EndX = XCanvas3(CenterlineX + GrateLength * 0.5 + InletDepth(LineNo) / InSx(LineNo))
                            WL.Width = EndX - CurrentX
                            Canvas.SetLeft(WL, CurrentX)
                            Canvas.SetTop(WL, CurrentY)
                            Canvas3.Children.Add(WL)
                        End If
                        ' The two labels are placed from multiples of CenterlineY rather than from
                        ' the grate size. The upper one hangs below CenterlineY × 1.9, and the
                        ' lower one is raised by its own height so it sits on CenterlineY × 0.1.
                        Dim Txt2 = New Label()
                        Txt2.Content = "Slope, Sx"
                        Txt2.Foreground = Brushes.Black
                        Txt2.FontFamily = New FontFamily("Arial")
                        Txt2.FontSize = DefaultFontSize
                        Txt2.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim TxtSize As Size = Txt2.DesiredSize
                        CurrentX = XCanvas3(CenterlineX) - TxtSize.Width * 0.5
                        CurrentY = YCanvas3(CenterlineY * 1.9)
                        Canvas.SetLeft(Txt2, CurrentX)
                        Canvas.SetTop(Txt2, CurrentY)
                        Canvas3.Children.Add(Txt2)

                        Txt2 = New Label()
                        Txt2.Content = "Slope, Sx"
                        Txt2.Foreground = Brushes.Black
                        Txt2.FontFamily = New FontFamily("Arial")
                        Txt2.FontSize = DefaultFontSize
                        Txt2.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        TxtSize = Txt2.DesiredSize
                        CurrentX = XCanvas3(CenterlineX) - TxtSize.Width * 0.5
                        CurrentY = YCanvas3(CenterlineY - CenterlineY * 0.9) - TxtSize.Height
                        Canvas.SetLeft(Txt2, CurrentX)
                        Canvas.SetTop(Txt2, CurrentY)
                        Canvas3.Children.Add(Txt2)
                    Else 'on a grade or pitched surface

                        ' On grade the ditch is a channel along x. It has a band InGw tall around
                        ' the centre, shaded slopes above and below, a centred grate, and flow
                        ' arrows and water from both sides.
                        Dim dx As Double
                        Dim dy As Double
                        'DitchInlet
                        'Draw Cross-Section
                        Dim Curb As New Rectangle
                        Curb.Stroke = Brushes.DarkGray
                        Curb.StrokeThickness = 2
                        DepBBrush = New LinearGradientBrush(Colors.White, Colors.Gainsboro, 90)
                        Curb.Fill = Brushes.WhiteSmoke
                        CurrentY = YCanvas3(CenterlineY + InGw(LineNo) * 0.5)
                        EndY = YCanvas3(CenterlineY - InGw(LineNo) * 0.5)
                        dy = Math.Abs(EndY - CurrentY)
                        Curb.Height = dy
                        CurrentX = XCanvas3(xMin3)
                        EndX = XCanvas3(xMax3)
                        dx = EndX - CurrentX
                        Curb.Width = dx
                        Canvas.SetLeft(Curb, CurrentX)
                        Canvas.SetTop(Curb, CurrentY)
                        Canvas3.Children.Add(Curb)

                        '--------------------------------------------------------------divi
                        Curb = New Rectangle
                        ' The upper slope fills from +InGw/2 up to twice CenterlineY, with its top
                        ' taken from that upper bound. The lower slope below fills from −InGw/2
                        ' down to y = 0.
                        Curb.Stroke = Brushes.DarkGray
                        Curb.StrokeThickness = 0
                        DepBBrush = New LinearGradientBrush(Colors.White, Colors.Gainsboro, 90)
                        Curb.Fill = DepBBrush
                        CurrentY = YCanvas3(CenterlineY + InGw(LineNo) * 0.5)
                        EndY = YCanvas3(CenterlineY * 2)
                        dy = Math.Abs(EndY - CurrentY)
                        Curb.Height = dy
                        CurrentX = XCanvas3(xMin3)
                        EndX = XCanvas3(xMax3)
                        dx = EndX - CurrentX
                        Curb.Width = dx
                        Canvas.SetLeft(Curb, CurrentX)
                        Canvas.SetTop(Curb, EndY)
                        Canvas3.Children.Add(Curb)
                        'right side curb
                        Curb = New Rectangle
                        Curb.Stroke = Brushes.DarkGray
                        Curb.StrokeThickness = 0
                        DepBBrush = New LinearGradientBrush(Colors.Gainsboro, Colors.White, 90)
                        Curb.Fill = DepBBrush
                        CurrentY = YCanvas3(CenterlineY - InGw(LineNo) * 0.5)
                        EndY = YCanvas3(0)
                        dy = Math.Abs(EndY - CurrentY)
                        Curb.Height = dy
                        CurrentX = XCanvas3(xMin3)
                        EndX = XCanvas3(xMax3)
                        dx = EndX - CurrentX
                        Curb.Width = dx
                        Canvas.SetLeft(Curb, CurrentX)
                        Canvas.SetTop(Curb, CurrentY)
                        Canvas3.Children.Add(Curb)

                        '--------------------------------------draw transverse bars--------------------------------
                        Dim LongBar As New Path()
                        sData = ""
                        LongBar.Stroke = Brushes.DimGray
                        LongBar.StrokeThickness = GridMinorPathThickness

                        ' The bar layout matches the sag ditch: the count comes from GrateWidth
                        ' and the spacing from GrateLength.
                        Dim nGratebars As Integer = CInt(GrateWidth * 3 / SiFeetFactor) 'need this to be an integer so that calculations go faster
                        Dim GpathL As Single = GrateLength / nGratebars

                        For ConnectingScanIndex = 1 To nGratebars - 1
                            CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5 + ConnectingScanIndex * GpathL)
                            CurrentY = YCanvas3(CenterlineY - GrateWidth * 0.5)
                            EndX = CurrentX
                            EndY = YCanvas3(CenterlineY + GrateWidth * 0.5)
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        Next

                        GpathL = GrateWidth / 4
                        'back edge of grate
                        For ConnectingScanIndex = 1 To 3 '1/8 1/4 3/8 distance apart
                            CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5)
                            CurrentY = YCanvas3(CenterlineY - GrateWidth * 0.5 + ConnectingScanIndex * GpathL)
                            EndX = XCanvas3(CenterlineX + GrateLength * 0.5)
                            EndY = CurrentY
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        Next
                        LongBar.Data = Geometry.Parse(sData)
                        Canvas3.Children.Add(LongBar)

                        'draw grate

                        Dim GrateRect As New Rectangle
                        GrateRect.Stroke = Brushes.DimGray
                        GrateRect.StrokeThickness = GridMinorPathThickness
                        ' The height is the lower edge's canvas y minus the upper's, and the
                        ' top-left corner is the grate's left end at +GrateWidth/2.
                        CurrentY = YCanvas3(CenterlineY - GrateWidth * 0.5)
                        EndY = YCanvas3(CenterlineY + GrateWidth * 0.5)
                        GrateRect.Height = CurrentY - EndY
                        CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5)
                        EndX = XCanvas3(CenterlineX + GrateLength * 0.5)
                        GrateRect.Width = EndX - CurrentX
                        CurrentX = XCanvas3(CenterlineX - GrateLength * 0.5)
                        CurrentY = YCanvas3(CenterlineY + GrateWidth * 0.5)
                        Canvas.SetLeft(GrateRect, CurrentX)
                        Canvas.SetTop(GrateRect, CurrentY)
                        Canvas3.Children.Add(GrateRect)

                        ' Two flow segments lie along the centreline, each running between two
                        ' grate lengths and one grate length from the centre, one on each side.
                        Dim FD As New Path()
                        sData = ""
                        FD.Stroke = Brushes.DodgerBlue
                        FD.StrokeThickness = 5
                        FD.Opacity = 0.5
                        CurrentX = XCanvas3(CenterlineX + GrateLength * 2)
                        EndX = XCanvas3(CenterlineX + GrateLength)
                        CurrentY = YCanvas3(CenterlineY)
                        EndY = CurrentY
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        ' The right segment's ends go to DrawLineArrow in reverse order and the
                        ' left segment's in forward order, so the two calls mirror each other.
                        DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
                        CurrentX = XCanvas3(CenterlineX - GrateLength * 2)
                        EndX = XCanvas3(CenterlineX - GrateLength)
                        CurrentY = YCanvas3(CenterlineY)
                        EndY = CurrentY
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        DrawLineArrow(CurrentX, EndX, EndY, CurrentY)
                        FD.Data = Geometry.Parse(sData)
                        Canvas3.Children.Add(FD)

                        ' The labels sit 1.3 × InGw from the centre on each side, and the upper
                        ' one is raised by its own height. Both stay clear of the marks drawn
                        ' between 1.3 and 1.0 × InGw.
                        Dim Txt2 = New Label()
                        Txt2.Content = "Slope, Sx"
                        Txt2.Foreground = Brushes.Black
                        Txt2.FontFamily = New FontFamily("Arial")
                        Txt2.FontSize = DefaultFontSize
                        Txt2.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim TxtSize As Size = Txt2.DesiredSize
                        CurrentX = XCanvas3(CenterlineX) - TxtSize.Width * 0.5
                        CurrentY = YCanvas3(CenterlineY + InGw(LineNo) * 1.3) - TxtSize.Height
                        Canvas.SetLeft(Txt2, CurrentX)
                        Canvas.SetTop(Txt2, CurrentY)
                        Canvas3.Children.Add(Txt2)

                        Txt2 = New Label()
                        Txt2.Content = "Slope, Sx"
                        Txt2.Foreground = Brushes.Black
                        Txt2.FontFamily = New FontFamily("Arial")
                        Txt2.FontSize = DefaultFontSize
                        Txt2.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        TxtSize = Txt2.DesiredSize
                        CurrentX = XCanvas3(CenterlineX) - TxtSize.Width * 0.5
                        CurrentY = YCanvas3(CenterlineY - InGw(LineNo) * 1.3)
                        Canvas.SetLeft(Txt2, CurrentX)
                        Canvas.SetTop(Txt2, CurrentY)
                        Canvas3.Children.Add(Txt2)

                        ' Two short gray marks run at CenterlineX from 1.3 to 1.0 × InGw on each
                        ' side of the centre. Each is followed by a DrawLineArrow call with its
                        ' ends in the same order.
                        Dim FilPath As New Path()
                        sData = ""
                        FilPath.Stroke = Brushes.Gray
                        FilPath.StrokeThickness = 2
                        FilPath.Fill = Brushes.Gray
                        CurrentX = XCanvas3(CenterlineX)
                        EndX = CurrentX
                        CurrentY = YCanvas3(CenterlineY + InGw(LineNo) * 1.3)
                        EndY = YCanvas3(CenterlineY + InGw(LineNo) * 1)
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
                        CurrentY = YCanvas3(CenterlineY - InGw(LineNo) * 1.3)
                        EndY = YCanvas3(CenterlineY - InGw(LineNo) * 1)
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
                        FilPath.Data = Geometry.Parse(sData)
                        Canvas3.Children.Add(FilPath)

                        ' Water is drawn as two mirrored shapes, one on each side of the
                        ' centreline. ConnectingScanIndex takes −1 and then 1, and only flips the
                        ' sign of the y-offsets.
                        If ResultsAreCurrent And SurfWaterOn Then
                            'draw triangular density
                            Dim WL As New Path()
                            For ConnectingScanIndex = -1 To 1 Step 2
                                WL = New Path()
                                sData = ""
                                WL.Stroke = Brushes.DodgerBlue
                                WL.StrokeThickness = 0
                                WL.Fill = Brushes.DodgerBlue
                                WL.Opacity = 0.25
                                ' Each shape starts at the right edge at half of Spread from the
                                ' centreline and runs to the grate's right end. A Bézier with both
                                ' control points at CenterlineX carries it to half of SpreadBy at
                                ' the grate's left end. It then goes to xMin3, back along the
                                ' centreline to xMax3, and closes. With Spread 4 and SpreadBy 1,
                                ' the water narrows from 2 to 0.5 on each side.
                                CurrentX = XCanvas3(xMax3)
                                EndX = XCanvas3(CenterlineX + GrateLength * 0.5)
                                CurrentY = YCanvas3(CenterlineY + Spread * 0.5 * ConnectingScanIndex)
                                EndY = CurrentY
                                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                Dim xC As Double = XCanvas3(CenterlineX)
                                Dim yC As Double = CurrentY
                                Dim xD As Double = xC
                                Dim yD As Double = YCanvas3(CenterlineY + SpreadBy * 0.5 * ConnectingScanIndex)

                                EndX = XCanvas3(CenterlineX - GrateLength * 0.5)
                                EndY = yD

                                sData = sData & " C " & Convert.ToString(xC, CultureInfo.InvariantCulture) & "," & Convert.ToString(yC, CultureInfo.InvariantCulture) & "," & Convert.ToString(xD, CultureInfo.InvariantCulture) & "," & Convert.ToString(yD, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                EndX = XCanvas3(xMin3)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                EndY = YCanvas3(CenterlineY)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                EndX = XCanvas3(xMax3)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                WL.Data = Geometry.Parse(sData)
                                Canvas3.Children.Add(WL)
                            Next

                        End If 'end of filter if
                    End If ' End of Type 5
                    '------------------------------------------------------------------
                Case 6 ' median inlet
                    ' The median block starts at the default grate size and grows to twice the
                    ' outgoing PipeSpan in each direction when that is larger. A PipeSpan of 2
                    ' lifts a 3 by 2 default to 4 by 4. The incoming pipes are drawn after this
                    ' test and do not affect it.
                    Dim MyGrateWidth As Single = DGrateWidth
                    Dim MyGrateLength As Single = DGrateLength

                    '-----------------------------------------Draw Outgoing Pipe-----------------------------------------------------------------------------
                    DrawOutGoingPipe()
                    If (PipeSpan * 2) > MyGrateWidth Then MyGrateWidth = PipeSpan * 2
                    If (PipeSpan * 2) > MyGrateLength Then MyGrateLength = PipeSpan * 2
                    '-----------------------------------------Draw Incoming Pipes-----------------------------------------------------------------------------
                    DrawIncomingPipe()

                    'Draw inlet block
                    Dim InletBlock As New Rectangle
                    InletBlock.Stroke = Brushes.DimGray
                    InletBlock.StrokeThickness = GridMinorPathThickness
                    InletBlock.Fill = Brushes.WhiteSmoke
                    CurrentY = YCanvas3(CenterlineY - MyGrateWidth * 0.5)
                    EndY = YCanvas3(CenterlineY + MyGrateWidth * 0.5)
                    InletBlock.Height = CurrentY - EndY
                    CurrentX = XCanvas3(CenterlineX - MyGrateLength * 0.5)
                    EndX = XCanvas3(CenterlineX + MyGrateLength * 0.5)
                    InletBlock.Width = EndX - CurrentX
                    CurrentX = XCanvas3(CenterlineX - MyGrateLength * 0.5)
                    CurrentY = YCanvas3(CenterlineY + MyGrateWidth * 0.5)
                    Canvas.SetLeft(InletBlock, CurrentX)
                    Canvas.SetTop(InletBlock, CurrentY)
                    Canvas3.Children.Add(InletBlock)

                    ' When results are current and water display is on, the same rectangle is
                    ' drawn again in translucent blue on top.
                    If ResultsAreCurrent And SurfWaterOn Then
                        'Draw depth above Median Inlet
                        InletBlock = New Rectangle
                        InletBlock.Fill = Brushes.DodgerBlue
                        InletBlock.Opacity = 0.25
                        InletBlock.Stroke = Brushes.DodgerBlue
                        InletBlock.StrokeThickness = 0
                        CurrentY = YCanvas3(CenterlineY - MyGrateWidth * 0.5)
                        EndY = YCanvas3(CenterlineY + MyGrateWidth * 0.5)
                        InletBlock.Height = CurrentY - EndY
                        CurrentX = XCanvas3(CenterlineX - MyGrateLength * 0.5)
                        EndX = XCanvas3(CenterlineX + MyGrateLength * 0.5)
                        InletBlock.Width = EndX - CurrentX
                        CurrentX = XCanvas3(CenterlineX - MyGrateLength * 0.5)
                        CurrentY = YCanvas3(CenterlineY + MyGrateWidth * 0.5)
                        Canvas.SetLeft(InletBlock, CurrentX)
                        Canvas.SetTop(InletBlock, CurrentY)
                        Canvas3.Children.Add(InletBlock)
                    End If

                    ' The label's measured size is used to offset it by half in each direction,
                    ' centring it on the centre point; vbCr splits it onto two lines.
                    Dim Txt = New Label()
                    Txt.Content = "Generic" & vbCr & "Inlet"
                    Txt.Foreground = Brushes.Black
                    Txt.FontFamily = New FontFamily("Arial")
                    Txt.FontSize = DefaultFontSize
                    Txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim TxtSize As Size = Txt.DesiredSize
                    CurrentX = XCanvas3(CenterlineX) - TxtSize.Width * 0.5
                    CurrentY = YCanvas3(CenterlineY) - TxtSize.Height * 0.5
                    Canvas.SetLeft(Txt, CurrentX)
                    Canvas.SetTop(Txt, CurrentY)
                    Canvas3.Children.Add(Txt)

                    ' The flow segments lie along the centreline, each running from two block
                    ' lengths to one block length on either side.
                    Dim FD As New Path()
                    sData = ""
                    FD.Stroke = Brushes.DodgerBlue
                    FD.StrokeThickness = 5
                    FD.Opacity = 0.5
                    CurrentX = XCanvas3(CenterlineX + MyGrateLength * 2)
                    EndX = XCanvas3(CenterlineX + MyGrateLength)
                    CurrentY = YCanvas3(CenterlineY)
                    EndY = CurrentY
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
                    CurrentX = XCanvas3(CenterlineX - MyGrateLength * 2)
                    EndX = XCanvas3(CenterlineX - MyGrateLength)
                    CurrentY = YCanvas3(CenterlineY)
                    EndY = CurrentY
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    DrawLineArrow(CurrentX, EndX, EndY, CurrentY)
                    FD.Data = Geometry.Parse(sData)
                    Canvas3.Children.Add(FD)

                    '-----------------------------------------------------------------------------
                Case 7 ' dropbox
                    ' Entrance records whether a later-numbered line of LType 3 drains into this
                    ' one. It decides the block's shift, its draw order, and whether the flow
                    ' arrow and water are drawn.
                    Dim Entrance As Boolean = False
                    ' PipeSpace is 0.33 times SiFeetFactor and sets the wall thickness and the
                    ' inner offsets of the outline below.
                    Dim PipeSpace As Single = 0.33 * SiFeetFactor
                    'DropBox
                    '-----------------------------------------Draw Outgoing Pipe-----------------------------------------------------------------------------
                    DrawOutGoingPipe()
                    ' PipeSpan is reset from PSpan and BaseNodeCount here, so the value
                    ' DrawOutGoingPipe left is not used. ymax starts at half of that plus a
                    ' quarter of PSpan; a PSpan of 2 with a count of 1 gives 1 + 0.5 = 1.5.
                    PipeSpan = PSpan(LineNo) * BaseNodeCount(LineNo)

                    Dim ymax As Single = PipeSpan * 0.5 + PSpan(LineNo) * 0.25
                    Dim TheBearing As Double = Bearing(LineNo)
                    '-----------------------------------------Draw Incoming Pipes-----------------------------------------------------------------------------
                    For z As Integer = LineNo + 1 To LastLineNo
                        ' For the first matching line, TheBearing switches to that line's Bearing
                        ' and ymax is recomputed from its size, then kept at least PipeSpan. PSpan
                        ' 3, InSx 0.25 and PRise 2 give 4; divided by 3.535 that is about 1.13,
                        ' and less 0.33 × 0.707 it is about 0.90 with SiFeetFactor 1. A zero size
                        ' falls back to MnPS / InchesPerFt.
                        If LType(z) = 3 And DnsLn(z) = LineNo Then
                            Entrance = True
                            TheBearing = Bearing(z)
                            ymax = PSpan(z) + InSx(z) * PRise(z) * 2 'approximately larger than the thing you are adding on to
                            If ymax = 0 Then ymax = MnPS / InchesPerFt 'default if not specified
                            ymax = ymax / 3.535 ' adjust it to the pipe height normal
                            ymax = ymax - PipeSpace * Math.Cos(Math.PI / 4) 'adjust it back so that it matches the width of the pipe entering it
                            If ymax < PipeSpan Then ymax = PipeSpan
                            Exit For
                        End If
                    Next

                    ' The wings are 1.5 times ymax long; with ymax 0.9 they reach 1.35, about 0.95
                    ' along each axis at 45 degrees.
                    Dim xmax As Single = ymax * 1.5

                    'Draw triangle block for Drop Inlet
                    DepBBrush = New LinearGradientBrush(Colors.WhiteSmoke, Colors.LightGray, 0)
                    ' The outline is symmetric about CenterlineY. A vertical back edge runs from
                    ' −ymax to +ymax at CenterlineX, with a wing PipeSpace thick flaring out at 45
                    ' degrees from each end. An inner wall sits at CenterlineX + PipeSpace, with
                    ' its ends pulled in by PipeSpace × sin(π/8).
                    Dim DB As New Path()
                    sData = ""
                    DB.Stroke = Brushes.DarkGray
                    DB.Fill = DepBBrush
                    DB.StrokeThickness = 2
                    CurrentX = XCanvas3(CenterlineX)
                    CurrentY = YCanvas3(CenterlineY)
                    EndX = XCanvas3(CenterlineX)
                    EndY = YCanvas3(CenterlineY + ymax)
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(CenterlineX + xmax * Math.Cos(Math.PI / 4))
                    EndY = YCanvas3(CenterlineY + ymax + xmax * Math.Sin(Math.PI / 4))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(CenterlineX + xmax * Math.Cos(Math.PI / 4) + PipeSpace * Math.Cos(Math.PI / 4))
                    EndY = YCanvas3(CenterlineY + ymax + xmax * Math.Sin(Math.PI / 4) - PipeSpace * Math.Sin(Math.PI / 4))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3((CenterlineX + PipeSpace))
                    EndY = YCanvas3((CenterlineY + ymax - PipeSpace * Math.Sin(Math.PI / 8)))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndY = YCanvas3((CenterlineY - ymax + PipeSpace * Math.Sin(Math.PI / 8)))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3((CenterlineX + xmax * Math.Cos(Math.PI / 4) + PipeSpace * Math.Cos(Math.PI / 4)))
                    EndY = YCanvas3((CenterlineY - ymax - xmax * Math.Sin(Math.PI / 4) + PipeSpace * Math.Sin(Math.PI / 4)))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(CenterlineX + xmax * Math.Cos(Math.PI / 4))
                    EndY = YCanvas3(CenterlineY - ymax - xmax * Math.Sin(Math.PI / 4))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(CenterlineX)
                    EndY = YCanvas3(CenterlineY - ymax)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(CenterlineX)
                    EndY = YCanvas3(CenterlineY)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    DB.Data = Geometry.Parse(sData)

                    ' A TransformGroup applies its children in order. With an entrance the block
                    ' first shifts left by xmax × cos 45° and is then rotated about the centre by
                    ' TheBearing. The shift converts world units to pixels with Canvas3.Width /
                    ' (xMax3 − xMin3); xmax 1.35 on a 600-pixel canvas spanning 30 units moves it
                    ' about 19 pixels.
                    Dim RT As New TransformGroup
                    If Entrance Then
                        Dim TT As New TranslateTransform
                        TT.X = xmax * 1 * Math.Cos(Math.PI / 4) * -1 * Canvas3.Width / (xMax3 - xMin3)
                        RT.Children.Add(TT)
                    End If
                    Dim RTa As New RotateTransform
                    RTa.CenterX = XCanvas3(CenterlineX)
                    RTa.CenterY = YCanvas3(CenterlineY)
                    RTa.Angle = TheBearing
                    RT.Children.Add(RTa)
                    DB.RenderTransform = RT

                    'draw the back side of the inlet
                    Dim DB2 As New Path()
                    ' The back piece is the quadrilateral from the inner wall's top to the two
                    ' wings' inner corners and the inner wall's bottom. It shares RT with the
                    ' outline, so both move and turn together.
                    sData = ""
                    DB2.Stroke = Brushes.DarkGray
                    DepBBrush = New LinearGradientBrush(Colors.LightGray, Colors.WhiteSmoke, 0)
                    DB2.Fill = DepBBrush
                    DB2.StrokeThickness = 1
                    CurrentX = XCanvas3(CenterlineX + PipeSpace)
                    CurrentY = YCanvas3((CenterlineY + ymax - PipeSpace * Math.Sin(Math.PI / 8)))
                    EndX = XCanvas3(CenterlineX + xmax * Math.Cos(Math.PI / 4) + PipeSpace * Math.Cos(Math.PI / 4))
                    EndY = YCanvas3(CenterlineY + ymax + xmax * Math.Sin(Math.PI / 4) - PipeSpace * Math.Sin(Math.PI / 4))
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3((CenterlineX + xmax * Math.Cos(Math.PI / 4) + PipeSpace * Math.Cos(Math.PI / 4)))
                    EndY = YCanvas3((CenterlineY - ymax - xmax * Math.Sin(Math.PI / 4) + PipeSpace * Math.Sin(Math.PI / 4)))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3((CenterlineX + PipeSpace))
                    EndY = YCanvas3((CenterlineY - ymax + PipeSpace * Math.Sin(Math.PI / 8)))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

                    CurrentX = XCanvas3(CenterlineX + PipeSpace)
                    CurrentY = YCanvas3((CenterlineY + ymax - PipeSpace * Math.Sin(Math.PI / 8)))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    DB2.Data = Geometry.Parse(sData)
                    DB2.RenderTransform = RT
                    ' Without an entrance the block is added now, back piece first so the outline
                    ' paints over it. With an entrance the incoming pipe is drawn first, so the
                    ' block covers the pipe's end.
                    If Entrance = False Then
                        Canvas3.Children.Add(DB2)
                        Canvas3.Children.Add(DB)
                    End If

                    If Entrance Then
                        DrawIncomingPipe()
                        Canvas3.Children.Add(DB2)
                        Canvas3.Children.Add(DB)
                    Else
                        ' The flow segment lies on the centreline from 3 × PipeSpace to 2 ×
                        ' PipeSpace + xmax beyond the wing tips' x. It is rotated by
                        ' Bearing(LineNo) about the centre, without any entrance shift.
                        Dim pipelength As Single = xmax
                        Dim flowpath As New Path
                        flowpath.Opacity = 0.75
                        sData = ""
                        flowpath.Stroke = Brushes.DodgerBlue
                        flowpath.StrokeThickness = 5
                        CurrentX = XCanvas3(CenterlineX + xmax * Math.Cos(Math.PI / 4) + PipeSpace * Math.Cos(Math.PI / 4) + PipeSpace * 3)
                        CurrentY = YCanvas3(CenterlineY)
                        EndX = XCanvas3(CenterlineX + xmax * Math.Cos(Math.PI / 4) + PipeSpace * Math.Cos(Math.PI / 4) + PipeSpace * 2 + pipelength)
                        EndY = CurrentY
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        DrawLineArrow(CurrentX, EndX, CurrentY, EndY)

                        Dim RT2 As New RotateTransform
                        RT2.CenterX = XCanvas3(CenterlineX)
                        RT2.CenterY = YCanvas3(CenterlineY)
                        RT2.Angle = Bearing(LineNo)
                        flowpath.RenderTransform = RT2
                        flowpath.Data = Geometry.Parse(sData)
                        Canvas3.Children.Add(flowpath)

                        If ResultsAreCurrent And SurfWaterOn Then
                            'draw the water at the front of the inlet
                            Dim DW As New Path()
                            ' The water fills the mouth between the wing tips and extends to xMax3
                            ' at the tips' outer y values. It gets the same rotation about the
                            ' centre as the flow segment.
                            sData = ""
                            DW.Stroke = Brushes.SteelBlue
                            DW.StrokeThickness = 2
                            DW.Fill = Brushes.DodgerBlue
                            DW.Opacity = 0.25
                            CurrentX = XCanvas3(CenterlineX + PipeSpace)
                            CurrentY = YCanvas3((CenterlineY + ymax - PipeSpace * Math.Sin(Math.PI / 8)))
                            EndX = XCanvas3(CenterlineX + xmax * Math.Cos(Math.PI / 4) + PipeSpace * Math.Cos(Math.PI / 4))
                            EndY = YCanvas3(CenterlineY + ymax + xmax * Math.Sin(Math.PI / 4) - PipeSpace * Math.Sin(Math.PI / 4))
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(xMax3)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndY = YCanvas3((CenterlineY - ymax - xmax * Math.Sin(Math.PI / 4) + PipeSpace * Math.Sin(Math.PI / 4)))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3((CenterlineX + xmax * Math.Cos(Math.PI / 4) + PipeSpace * Math.Cos(Math.PI / 4)))
                            EndY = YCanvas3((CenterlineY - ymax - xmax * Math.Sin(Math.PI / 4) + PipeSpace * Math.Sin(Math.PI / 4)))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3((CenterlineX + PipeSpace))
                            EndY = YCanvas3((CenterlineY - ymax + PipeSpace * Math.Sin(Math.PI / 8)))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            CurrentX = XCanvas3(CenterlineX + PipeSpace)
                            CurrentY = YCanvas3((CenterlineY + ymax - PipeSpace * Math.Sin(Math.PI / 8)))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            DW.Data = Geometry.Parse(sData)
                            RT2 = New RotateTransform
                            RT2.CenterX = XCanvas3(CenterlineX)
                            RT2.CenterY = YCanvas3(CenterlineY)
                            RT2.Angle = Bearing(LineNo)
                            DW.RenderTransform = RT2
                            Canvas3.Children.Add(DW)
                        End If

                    End If

            End Select
            ' The surface data refresh and the line label run only after a plan drawing; the
            ' section and apron branches skip both.
            UpdateSurfaceData()

            LabelSurLineNo.Content = "Line " & LineNo.ToString
        End If
    End Sub

End Class
