' Draws a cross-section of the structure at line LineNo onto Canvas3. Depending on the line, that
' is a curb or grate inlet in inlet or gutter view, a gutter, drop or slotted inlet, a headwall
' with barrels, or an open-channel junction. One method does the work in three passes. It first
' sizes a world window (xMin3 to yMax3, origin XZero and YZero, right limit MaxXSurf) unless
' IsEditingSurface is set. It then branches on Inltype(LineNo) to build path-markup strings
' through XCanvas3 and YCanvas3, and finally adds a title and refreshes the data grid. Drawing
' state lives in shared fields (CurrentX, CurrentY, EndX, EndY, sData) that every step overwrites,
' so assignment order matters.
Imports Microsoft.Win32
Imports C1.WPF
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Reads only class-level state: LineNo selects the row of every per-line array. The
    ''' world-window fields, MaxXSurf, PipeSpan and the shared coordinate fields are written as side
    ''' effects. For an inclined curb opening on a type 1 inlet it also overwrites DepInl(LineNo),
    ''' so any code reading that array afterwards sees the derived depression. Every call starts
    ''' from an empty canvas and ends, on each path out, with UpdateSurfaceData and the line-number
    ''' label.
    ''' </summary>
    Private Sub DrawSurfaceSection()

        ' TS1 holds the measured size of whichever label or text block was measured last; each
        ' placement uses it immediately after measuring, so reusing one variable for every label
        ' is enough.
        Dim TS1 As Windows.Size
        ' One Label variable is reused for many labels; each is added to Canvas3 before the
        ' variable is pointed at a new Label, so reassigning it never removes an earlier label
        ' from the view.
        Dim TsL As Label

        ' Default horizontal distance drawn behind the curb face for grate, drop and curb inlets.
        ' The first Select below may replace it per inlet type before the window is sized, because
        ' minimum widths are multiples of it. Fixed lengths here are written in feet times
        ' SiFeetFactor, so 4 becomes 4 × SiFeetFactor in drawing units.
        Dim InletToCrown As Single = 4 * SiFeetFactor
        ' Half-foot clearance reused throughout: the curb height above the throat, the gap between
        ' water and dimension lines, and, for gutter inlets, the wall thickness on each side of
        ' the opening.
        Dim clrFt As Single = 0.5 * SiFeetFactor
        ' Grate width falls back to DGrateWidth unless the line stores a positive GtW; zero or
        ' negative stored widths both use the default. It drives the bar layout (GrW / 11) and the
        ' slotted-inlet width dimension.
        Dim GrW As Single = DGrateWidth
        If GtW(LineNo) > 0 Then GrW = GtW(LineNo)

        Dim GuW As Single = 0.5 * SiFeetFactor
        ' Local copies of the line's gutter width and slopes. Later geometry mixes these locals
        ' with direct reads of InGw, InSw and InSx, so a default applied to a local copy does not
        ' reach those direct reads.
        Dim GuG As Single = InGw(LineNo)
        Dim GuS As Single = InSw(LineNo)
        Dim GuXs As Single = InSx(LineNo)
        ' Thickness is stored in inches and converted to drawing feet; InTh 6 with InchesPerFt 12
        ' gives GrTh 0.5. Drop inlets later force it to zero.
        Dim GrTh As Single = InTh(LineNo) / InchesPerFt

        ' A zero gutter width takes DGutterWidth so the gutter lip is not drawn on the curb face;
        ' only GuG changes, and InGw(LineNo) keeps its stored value.
        If GuG = 0 Then GuG = DGutterWidth

        ' Weir sizes stay zero unless a headwall branch computes them. WeirClr is the clearance
        ' added at each end of the weir crest when the wall face is widened to fit it.
        Dim WeirHeight As Single = 0
        Dim WeirLength As Single = 0
        Dim WeirClr As Single = 0.5 * SiFeetFactor

        ' The view is rebuilt from nothing on each call. Shapes then stack in the order they are
        ' added, so fills added earlier sit beneath outlines added later.
        Canvas3.Children.Clear()
        ' Visible by default. The manhole and junction-box branches hide the grid again, and the
        ' generic-inlet branch sets it visible explicitly.
        SurfaceDataGrid.Visibility = Windows.Visibility.Visible
        ' When results are stale both spreads are treated as zero. Every spread-based width below
        ' then falls back to its InletToCrown-based minimum, so old spreads never size the window.
        Dim GutS As Single = GutterSpread(LineNo)
        Dim InlS As Single = InletSpread(LineNo)
        If ResultsAreCurrent = False Then
            GutS = 0
            InlS = 0
        End If

        ' InletToCrown must be settled here, before the window is sized, because the minimum
        ' window widths below are multiples of it and the drawing uses it for the curb's back
        ' edge.
        Select Case Inltype(LineNo)
            Case 1, 2, 3 'Grate or Drop Inlet
                InletToCrown = 4 * SiFeetFactor
            Case 4 'Gutter Inlet
                ' Gutter inlet: a quarter of InL plus a clearance on each side. InL 8 with
                ' SiFeetFactor 1 gives 2 + 1 = 3, so the opening drawn between the two walls later
                ' spans exactly InL / 4.
                InletToCrown = InL(LineNo) / 4 + clrFt * 2
            Case 5 'Slotted Inlet
                ' Slotted inlet: the stored gutter width InGw is used as the inlet width. It later
                ' sets the base of the water trapezoid and the inner ends of the street arms.
                InletToCrown = InGw(LineNo)
            Case 7 'Headwall with Weir
                ' The headwall section is abandoned when overtopping is on but the weir sits below
                ' the pipe crown (InvU + PRise) or has zero length, or when no end elevation is
                ' stored. Example: InvU 100, PRise 3 and WeirElev 102 with overtopping on gives
                ' 102 < 103, so only the two notice labels are drawn.
                If (WeirOvertop(LineNo) = 1 And (WeirElev(LineNo) < InvU(LineNo) + PRise(LineNo) Or WeirLen(LineNo) = 0)) Or EndElevations(LineNo) = 0 Then
                    Dim TSL2 As New Label
                    TSL2.Content = "Headwall w/ Weir"
                    SurfaceDataGrid.Visibility = Windows.Visibility.Visible
                    TSL2.Foreground = Brushes.Gray
                    TSL2.FontFamily = New FontFamily("Arial Italic")
                    TSL2.FontSize = 18
                    ' Measuring with unbounded space makes DesiredSize the natural text size. Half
                    ' of it is then subtracted to centre the label on a point at half width and a
                    ' tenth of the height; the same pattern recurs for every label below.
                    TSL2.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    TS1 = TSL2.DesiredSize
                    CurrentX = Canvas3.Width * 0.5
                    CurrentY = Canvas3.Height * 0.1
                    Canvas.SetLeft(TSL2, CurrentX - TS1.Width * 0.5)
                    Canvas.SetTop(TSL2, CurrentY - TS1.Height * 0.5)
                    Canvas3.Children.Add(TSL2)

                    Dim tsL3 As New Label
                    ' Chr(13) breaks the message into two lines inside a single label, and the
                    ' larger light-gray text is centred in the canvas.
                    tsL3.Content = "Insufficient Data" & Chr(13) & "Cannot Draw Section"
                    tsL3.Foreground = Brushes.LightGray
                    tsL3.FontFamily = New FontFamily("Arial Italic")
                    tsL3.FontSize = 30
                    tsL3.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    TS1 = tsL3.DesiredSize
                    CurrentX = Canvas3.Width * 0.5
                    CurrentY = Canvas3.Height * 0.5
                    Canvas.SetLeft(tsL3, CurrentX - TS1.Width * 0.5)
                    Canvas.SetTop(tsL3, CurrentY - TS1.Height * 0.5)
                    Canvas3.Children.Add(tsL3)

                    ' Leaving here skips the title at the end, so the grid and line label are
                    ' refreshed before leaving.
                    UpdateSurfaceData()
                    ' Leaving here also skips window sizing, so the world-window fields keep the
                    ' values left by the previous call.
                    LabelSurLineNo.Content = "Line " & LineNo.ToString
                    Exit Sub
                End If
        End Select

        ' The world window is recomputed only when IsEditingSurface is False. Otherwise xMin3 to
        ' yMax3, XZero, YZero and MaxXSurf keep whatever values they already hold, and the drawing
        ' below reuses them unchanged.
        If IsEditingSurface = False Then
            Select Case Inltype(LineNo)
                ' Manholes and generic inlets draw only labels positioned by canvas size, so no
                ' window is computed for them.
                Case 0 'Manhole
                Case 1, 2, 3 'Grate or Drop Inlet
                    ' Window width is 1.5 times the gutter spread, but at least three curb
                    ' distances. GutS 10 with InletToCrown 4 gives 15; with stale results GutS is
                    ' 0, so the width is 12.
                    MaxXSurf = 1.5 * GutS
                    If MaxXSurf <= 3 * InletToCrown Then MaxXSurf = 3 * InletToCrown
                    xMin3 = 0
                    yMin3 = 0
                    xMax3 = MaxXSurf
                    ' Height is derived from width through CanvasSizeRatio3, so the window's
                    ' proportions follow that ratio. A width of 15 with a ratio of 2 gives a
                    ' height of 7.5.
                    yMax3 = yMin3 + (xMax3 - xMin3) / CanvasSizeRatio3
                    ' DragDeltaX and DragDeltaY hold the unpadded spans, then ten percent of each
                    ' is added on both sides. A width of 0..15 becomes -1.5..16.5 and a height of
                    ' 0..7.5 becomes -0.75..8.25.
                    DragDeltaX = xMax3 - xMin3
                    DragDeltaY = yMax3 - yMin3
                    xMin3 = xMin3 - 0.1 * DragDeltaX
                    xMax3 = xMax3 + 0.1 * DragDeltaX
                    yMin3 = yMin3 - 0.1 * DragDeltaY
                    yMax3 = yMax3 + 0.1 * DragDeltaY
                    ' The curb face is placed a third of the way across and at mid-height. That
                    ' leaves room for the curb to the left and the gutter and street to the right.
                    ' With -1.5..16.5, XZero is -1.5 + 18 × 0.33 = 4.44.
                    XZero = xMin3 + (xMax3 - xMin3) * 0.33
                    YZero = yMin3 + (yMax3 - yMin3) * 0.5
                Case 4 'Gutter Inlet
                    ' Gutter inlet: the spread lies on both sides of the opening, so the width is
                    ' twice the inlet spread plus the opening, still at least three curb
                    ' distances. The origin is centred horizontally and placed 36 percent up so
                    ' the rising street arms fit above it.
                    MaxXSurf = 2 * InlS + InletToCrown
                    If MaxXSurf <= 3 * InletToCrown Then MaxXSurf = 3 * InletToCrown
                    xMin3 = 0
                    yMin3 = 0
                    xMax3 = MaxXSurf
                    yMax3 = yMin3 + (xMax3 - xMin3) / CanvasSizeRatio3
                    DragDeltaX = xMax3 - xMin3
                    DragDeltaY = yMax3 - yMin3
                    xMin3 = xMin3 - 0.1 * DragDeltaX
                    xMax3 = xMax3 + 0.1 * DragDeltaX
                    yMin3 = yMin3 - 0.1 * DragDeltaY
                    yMax3 = yMax3 + 0.1 * DragDeltaY
                    XZero = xMin3 + (xMax3 - xMin3) * 0.5
                    YZero = yMin3 + (yMax3 - yMin3) * 0.36
                Case 5 'Slotted Inlet
                    ' Slotted inlet: twice the inlet spread, with the same three-InletToCrown
                    ' minimum, and the origin centred at 36 percent height as for the gutter
                    ' inlet.
                    MaxXSurf = 2 * InlS
                    If MaxXSurf <= 3 * InletToCrown Then MaxXSurf = 3 * InletToCrown
                    xMin3 = 0
                    yMin3 = 0
                    xMax3 = MaxXSurf
                    yMax3 = yMin3 + (xMax3 - xMin3) / CanvasSizeRatio3
                    DragDeltaX = xMax3 - xMin3
                    DragDeltaY = yMax3 - yMin3
                    xMin3 = xMin3 - 0.1 * DragDeltaX
                    xMax3 = xMax3 + 0.1 * DragDeltaX
                    yMin3 = yMin3 - 0.1 * DragDeltaY
                    yMax3 = yMax3 + 0.1 * DragDeltaY
                    XZero = xMin3 + (xMax3 - xMin3) * 0.5
                    YZero = yMin3 + (yMax3 - yMin3) * 0.36
                Case 6 'Generic Inlet
                Case 7 'Headwall with Weir
                    ' Barrels are drawn 1.075 spans apart centre to centre, so PipeSpan is the
                    ' width of the whole barrel row. WeirHeight is used as the half-width of the
                    ' headwall face (half the row plus a quarter span). WeirLength is the
                    ' horizontal run of each wingwall.
                    PipeSpan = PSpan(LineNo) * BaseNodeCount(LineNo) * 1.075
                    ' Example: PSpan 3 with two barrels gives PipeSpan 6.45 and WeirHeight 3.225 +
                    ' 0.75 = 3.975. WeirLength is then 3.975 × 1.5 × 0.7071 ≈ 4.22.
                    WeirHeight = PipeSpan * 0.5 + PSpan(LineNo) * 0.25
                    WeirLength = WeirHeight * 1.5 * Math.Cos(Math.PI / 4)
                    ' The wingwall run may not exceed the wall height EndElevations - InvU,
                    ' because each wing drops one unit for each unit of run. With a 4-foot wall,
                    ' the 4.22 above is cut to 4.
                    If WeirLength > EndElevations(LineNo) - InvU(LineNo) Then WeirLength = EndElevations(LineNo) - InvU(LineNo)
                    If WeirOvertop(LineNo) = 1 And WeirLen(LineNo) > 0 Then
                        ' If the face, 2 × WeirHeight wide, is narrower than the weir crest plus a
                        ' clearance at each end, the face is widened to fit and the wingwall run
                        ' is re-derived and capped again. WeirLen 10 with WeirClr 0.5 gives a face
                        ' of 11, so WeirHeight becomes 5.5.
                        If WeirHeight * 2 < WeirLen(LineNo) + 2 * WeirClr Then
                            WeirHeight = WeirLen(LineNo) + 2 * WeirClr
                            WeirHeight = WeirHeight * 0.5
                            WeirLength = WeirHeight * 1.5 * Math.Cos(Math.PI / 4)
                            If WeirLength > EndElevations(LineNo) - InvU(LineNo) Then WeirLength = EndElevations(LineNo) - InvU(LineNo)
                        End If
                    End If
                    ' The first later line of type 3 whose DnsLn points at this line replaces the
                    ' barrel-based sizing. The face then spans that channel's top width, bottom
                    ' PSpan plus InSx × PRise on each side, and no wingwalls are drawn. Example:
                    ' PSpan 4, InSx 2 and PRise 2 give 4 + 8 = 12, so WeirHeight ends as 6.
                    For I As Integer = LineNo + 1 To LastLineNo
                        If LType(I) = 3 And DnsLn(I) = LineNo Then
                            WeirHeight = PSpan(I) + InSx(I) * PRise(I) * 2
                            ' A zero channel width falls back to MnPS, converted from inches to
                            ' feet.
                            If WeirHeight = 0 Then WeirHeight = MnPS / InchesPerFt
                            If WeirOvertop(LineNo) = 1 And WeirLen(LineNo) > 0 Then
                                If WeirHeight < WeirLen(LineNo) Then WeirHeight = WeirLen(LineNo) + 2 * WeirClr
                            End If
                            WeirLength = 0
                            ' The face is never narrower than the barrel row. WeirHeight is halved
                            ' last because the drawing uses it as a half-width on each side of
                            ' XZero.
                            If WeirHeight < PipeSpan Then WeirHeight = PipeSpan
                            WeirHeight = WeirHeight * 0.5
                            Exit For
                        End If
                    Next
                    ' Width covers the face and both wings with a 25 percent margin and at least
                    ' six feet. With WeirHeight 3.975 and WeirLength 4 this is (7.95 + 8) × 1.25 ≈
                    ' 19.9.
                    MaxXSurf = WeirHeight * 2 + WeirLength * 2
                    MaxXSurf = MaxXSurf * 1.25
                    If MaxXSurf <= 6 * SiFeetFactor Then MaxXSurf = 6 * SiFeetFactor
                    xMin3 = 0
                    yMin3 = 0
                    xMax3 = MaxXSurf
                    yMax3 = yMin3 + (xMax3 - xMin3) / CanvasSizeRatio3
                    ' The window must also be at least 1.75 wall heights tall. When the height is
                    ' raised, the width is recomputed from CanvasSizeRatio3 so the proportions
                    ' hold; a 10-foot wall forces a height of 17.5.
                    If yMax3 < (EndElevations(LineNo) - InvU(LineNo)) * 1.75 Then
                        yMax3 = (EndElevations(LineNo) - InvU(LineNo)) * 1.75
                        xMax3 = xMin3 + (yMax3 - yMin3) * CanvasSizeRatio3
                    End If
                    DragDeltaX = xMax3 - xMin3
                    DragDeltaY = yMax3 - yMin3
                    xMin3 = xMin3 - 0.1 * DragDeltaX
                    xMax3 = xMax3 + 0.1 * DragDeltaX
                    yMin3 = yMin3 - 0.1 * DragDeltaY
                    yMax3 = yMax3 + 0.1 * DragDeltaY
                    XZero = xMin3 + (xMax3 - xMin3) * 0.5
                    ' The origin is the top of the wall, placed 65 percent up, so the wall,
                    ' barrels and water hang below it.
                    YZero = yMin3 + (yMax3 - yMin3) * 0.65
                Case 8 'Junction Box
                    ' Only open-channel lines (type 3) get a window here. For every other type the
                    ' junction-box drawing below shows only a notice, which needs no window.
                    Select Case LType(LineNo)
                        Case 0
                        Case 1
                        Case 2
                        Case 3
                            ' Window width is the channel's top width (bottom PSpan plus PRise ×
                            ' InSx on each side), with a 33 percent margin and a six-foot minimum.
                            ' PSpan 4, PRise 2 and InSx 2 give 12 × 1.33 ≈ 16.
                            MaxXSurf = PSpan(LineNo) + PRise(LineNo) * InSx(LineNo) * 2
                            MaxXSurf = MaxXSurf * 1.33
                            If MaxXSurf <= 6 * SiFeetFactor Then MaxXSurf = 6 * SiFeetFactor
                            xMin3 = 0
                            yMin3 = 0
                            xMax3 = MaxXSurf
                            yMax3 = yMin3 + (xMax3 - xMin3) / CanvasSizeRatio3
                            ' At least 1.5 channel depths tall; when raised, the width is
                            ' recomputed from the ratio as for the headwall.
                            If yMax3 < PRise(LineNo) * 1.5 Then
                                yMax3 = PRise(LineNo) * 1.5
                                xMax3 = xMin3 + (yMax3 - yMin3) * CanvasSizeRatio3
                            End If
                            DragDeltaX = xMax3 - xMin3
                            DragDeltaY = yMax3 - yMin3
                            xMin3 = xMin3 - 0.1 * DragDeltaX
                            xMax3 = xMax3 + 0.1 * DragDeltaX
                            yMin3 = yMin3 - 0.1 * DragDeltaY
                            yMax3 = yMax3 + 0.1 * DragDeltaY
                            XZero = xMin3 + (xMax3 - xMin3) * 0.5
                            ' Half a channel depth is added to the vertical centre, so YZero is
                            ' the top of bank. The channel, drawn down to YZero - PRise, then sits
                            ' centred in the window.
                            YZero = yMin3 + (yMax3 - yMin3) * 0.5 + PRise(LineNo) * 0.5
                        Case 4
                        Case 5
                        Case 6
                    End Select
            End Select
        End If

        ' Px, Py, Py1 and Px2 carry curve control points in canvas pixels. InclinTop is the rise
        ' of the gutter surface at the curb face, and StreetX is the slope used across the grate
        ' and gutter lip.
        Dim Px As Double = 0
        Dim Py As Double = 0
        Dim Py1 As Double = 0
        Dim Px2 As Double = 0
        Dim InclinTop As Single = 0
        Dim StreetX As Single = 0

        Select Case Inltype(LineNo)
            Case 0, 6 'Manhole, Generic Inlet
                ' Manholes and generic inlets get only a title and a notice; the grid is hidden
                ' for manholes only.
                TsL = New Label
                If Inltype(LineNo) = 0 Then
                    TsL.Content = "Manhole"
                    SurfaceDataGrid.Visibility = Windows.Visibility.Hidden
                Else
                    TsL.Content = "Generic Inlet"
                    SurfaceDataGrid.Visibility = Windows.Visibility.Visible
                End If
                TsL.Foreground = Brushes.Gray
                TsL.FontFamily = New FontFamily("Arial Italic")
                TsL.FontSize = 18
                TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                TS1 = TsL.DesiredSize
                CurrentX = Canvas3.Width * 0.5
                CurrentY = Canvas3.Height * 0.1
                Canvas.SetLeft(TsL, CurrentX - TS1.Width * 0.5)
                Canvas.SetTop(TsL, CurrentY - TS1.Height * 0.5)
                Canvas3.Children.Add(TsL)

                TsL = New Label
                TsL.Content = "Section View Not Available"
                TsL.Foreground = Brushes.LightGray
                TsL.FontFamily = New FontFamily("Arial Italic")
                TsL.FontSize = 30
                TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                TS1 = TsL.DesiredSize
                CurrentX = Canvas3.Width * 0.5
                CurrentY = Canvas3.Height * 0.5
                Canvas.SetLeft(TsL, CurrentX - TS1.Width * 0.5)
                Canvas.SetTop(TsL, CurrentY - TS1.Height * 0.5)
                Canvas3.Children.Add(TsL)

            Case 1, 2, 3 'Grate or Drop Inlet
                Dim StreetY As Single = YZero
                ' InclinSL is the world height of the curb top behind the opening. TopWidth is the
                ' height of the gutter invert at the curb face in gutter view when the inlet is
                ' depressed.
                Dim InclinSL As Single
                Dim TopWidth As Single

                ' For an inclined curb opening on a type 1 inlet, the depression is always derived
                ' from the slope difference across the gutter and written back into DepInl(LineNo)
                ' in inches. InSw 0.08, InSx 0.02 and InGw 2 give 0.12 feet, stored as 1.44 with
                ' InchesPerFt 12. Equal slopes leave it at zero.
                If DCurbOpening = "Inclined" And Inltype(LineNo) = 1 Then
                    DepInl(LineNo) = 0
                    If InSw(LineNo) <> InSx(LineNo) Then
                        InclinTop = InSw(LineNo) * InGw(LineNo)
                        InclinTop = InclinTop - InSx(LineNo) * InGw(LineNo)
                        DepInl(LineNo) = InclinTop * InchesPerFt
                    End If
                End If

                ' Drop inlets have no throat thickness, so their curb top sits directly on the
                ' depression or slope rise.
                If Inltype(LineNo) = 2 Then GrTh = 0

                ' With a depression, the slope across the gutter is the cross slope plus the
                ' depression spread over the stored gutter width, and the curb-face rise is the
                ' depression itself. DepInl 2, InSx 0.02 and InGw 2 give 0.02 + (2/12)/2 ≈ 0.103.
                ' Without one, the gutter slope applies and the rise is the slope difference times
                ' the gutter width.
                If DepInl(LineNo) <> 0 Then
                    StreetX = InSx(LineNo) + DepInl(LineNo) / InchesPerFt / InGw(LineNo)
                    InclinTop = DepInl(LineNo) / InchesPerFt
                Else
                    StreetX = InSw(LineNo)
                    InclinTop = InSw(LineNo) * InGw(LineNo)
                    InclinTop = InclinTop - InSx(LineNo) * InGw(LineNo)
                End If

                ' The curb top sits above the origin by the depression, or by the
                ' gutter-versus-cross-slope rise, plus the throat thickness. With DepInl 2 and
                ' GrTh 0.5 that is about 0.67 above YZero.
                If DepInl(LineNo) > 0 Then
                    InclinSL = YZero + DepInl(LineNo) / InchesPerFt + GrTh
                    StreetY = YZero + DepInl(LineNo) / InchesPerFt + GuXs * GuG - GuS * GuG
                Else
                    InclinSL = YZero + (GuS - GuXs) * GuG + GrTh
                    StreetY = YZero
                End If

                ' TopWidth is the depression plus (GuXs - GuS) × GuG. With DepInl 2, GuXs 0.02,
                ' GuS 0.08 and GuG 2 it is 0.167 + 0.04 - 0.16 ≈ 0.047, so the gutter-view invert
                ' sits just above the origin.
                TopWidth = DepInl(LineNo) / InchesPerFt + GuXs * GuG - GuS * GuG

                ' The inclined opening overrides the depression results above. The plain gutter
                ' slope is used across the gutter, and the curb top is only the throat thickness
                ' projected at 45 degrees above the origin.
                If DCurbOpening = "Inclined" And Inltype(LineNo) = 1 Then
                    StreetX = InSw(LineNo)
                    InclinTop = InSw(LineNo) * InGw(LineNo)
                    InclinTop = InclinTop - InSx(LineNo) * InGw(LineNo)
                    InclinSL = YZero + GrTh * Math.Sin(Math.PI / 4)
                End If

                ' Water is drawn only for current results with surface water switched on and more
                ' than 0.05 feet of depth at the inlet. Stale results, surface water off, or a
                ' film that thin leave the water and its spread dimension out.
                If ResultsAreCurrent = True And SurfWaterOn = True And InletDepth(LineNo) > 0.05 * SiFeetFactor Then
                    Dim Pth As New Windows.Shapes.Path
                    Pth.Stroke = Brushes.DodgerBlue
                    Pth.StrokeThickness = 1
                    Pth.Fill = Brushes.DodgerBlue
                    Pth.Opacity = 0.6

                    ' The water polygon starts at the curb face on the water surface. Inlet view
                    ' uses the inlet depth and spread above the origin. Gutter view uses the
                    ' gutter depth and spread and, with a depression, measures depth from the
                    ' raised invert YZero + TopWidth.
                    CurrentX = XCanvas3(XZero)
                    Dim InletDep As Single
                    Dim InletSprd As Single
                    If InletView = True Then
                        InletDep = InletDepth(LineNo)
                        InletSprd = InlS
                        CurrentY = YCanvas3(YZero + InletDep)
                    Else
                        InletDep = GutterDepth(LineNo)
                        InletSprd = GutS
                        If DepInl(LineNo) > 0 Then
                            CurrentY = YCanvas3(YZero + TopWidth + InletDep)
                        Else
                            CurrentY = YCanvas3(YZero + InletDep)
                        End If
                    End If

                    ' The outline runs across the surface to the spread, then down to the gutter
                    ' lip at GuG. The lip height follows the depressed cross slope for depressed
                    ' non-inclined curb inlets and for depressed grate types, and the gutter slope
                    ' InSw otherwise.
                    EndX = XCanvas3(XZero + InletSprd)
                    EndY = CurrentY
                    'Draw water surface...
                    Dim Ys As Single = YWorld3(CurrentY)
                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero + GuG)
                    If DepInl(LineNo) > 0 And DCurbOpening <> "Inclined" And Inltype(LineNo) = 1 Then
                        EndY = YCanvas3(YZero + DepInl(LineNo) / InchesPerFt + InSx(LineNo) * GuG)
                    ElseIf DepInl(LineNo) > 0 And Inltype(LineNo) > 1 Then
                        EndY = YCanvas3(YZero + DepInl(LineNo) / InchesPerFt + InSx(LineNo) * GuG)
                    Else
                        EndY = YCanvas3(YZero + InSw(LineNo) * GuG)
                    End If
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

                    ' The outline returns to the curb face at the invert: the origin in inlet
                    ' view, or the raised invert in gutter view for the same depressed cases as
                    ' the lip.
                    EndX = XCanvas3(XZero)
                    If InletView = True Then
                        EndY = YCanvas3(YZero)
                    Else
                        If DepInl(LineNo) > 0 And DCurbOpening <> "Inclined" And Inltype(LineNo) = 1 Then
                            EndY = YCanvas3(YZero + TopWidth)
                        ElseIf DepInl(LineNo) > 0 And Inltype(LineNo) > 1 Then
                            EndY = YCanvas3(YZero + TopWidth)
                        Else
                            EndY = YCanvas3(YZero)
                        End If
                    End If
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    If InletView = True Then 'Only a portion of inlet spread in inlet view
                        ' Inclined opening: water follows the 45-degree face to half a foot below
                        ' the origin. It then curves into a falling sheet whose reach grows with
                        ' inlet depth (0.5 and 1.5 times it at one foot down), and a quadratic
                        ' returns to the start.
                        If DCurbOpening = "Inclined" And Inltype(LineNo) = 1 Then
                            EndX = XCanvas3(XZero - 0.5 * SiFeetFactor)
                            EndY = YCanvas3(YZero - 0.5 * SiFeetFactor)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero - 0.5 * SiFeetFactor - InletDepth(LineNo) * 0.5)
                            EndY = YCanvas3(YZero - 1 * SiFeetFactor)
                            Px = EndX
                            Py = YCanvas3(YZero - 0.75 * SiFeetFactor)
                            sData = sData & " Q " & Convert.ToString(Px, CultureInfo.InvariantCulture) & "," & Convert.ToString(Py, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero - 0.5 * SiFeetFactor - InletDepth(LineNo) * 1.5)
                            EndY = YCanvas3(YZero - 1 * SiFeetFactor)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            Px = EndX
                            EndX = CurrentX
                            EndY = CurrentY
                            Py = CurrentY
                            sData = sData & " Q " & Convert.ToString(Px, CultureInfo.InvariantCulture) & "," & Convert.ToString(Py, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        ElseIf Inltype(LineNo) = 2 Then
                            ' Drop inlets close the polygon at the start point, with no sheet into
                            ' the opening.
                            sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        Else
                            ' Horizontal throat or grate: a falling sheet reaching one and then
                            ' two inlet depths behind the face, one foot below the origin.
                            EndX = XCanvas3(XZero - InletDepth(LineNo))
                            EndY = YCanvas3(YZero - 1 * SiFeetFactor)

                            Px = EndX
                            Py = YCanvas3(YZero - 0.5 * SiFeetFactor)
                            sData = sData & " Q " & Convert.ToString(Px, CultureInfo.InvariantCulture) & "," & Convert.ToString(Py, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero - InletDepth(LineNo) * 2)
                            EndY = YCanvas3(YZero - 1 * SiFeetFactor)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

                            ' When the surface is at or below the curb top, a quadratic returns to
                            ' the start. When it is higher, a cubic ends on the curb face at
                            ' curb-top height instead; the fill still encloses the figure because
                            ' WPF fills open figures as if closed.
                            If Ys <= InclinSL Then
                                Px = EndX
                                EndX = CurrentX
                                EndY = CurrentY
                                Py = CurrentY
                                sData = sData & " Q " & Convert.ToString(Px, CultureInfo.InvariantCulture) & "," & Convert.ToString(Py, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            Else
                                Px = EndX
                                ' Py1 carries the canvas X and Px2 the canvas Y of the cubic's
                                ' second control point, which is also its end point.
                                Py1 = XCanvas3(XZero)
                                Py = YCanvas3(YZero)
                                Px2 = YCanvas3(InclinSL)
                                EndX = Py1
                                EndY = Px2
                                Py = CurrentY
                                sData = sData & " C " & Convert.ToString(Px, CultureInfo.InvariantCulture) & "," & Convert.ToString(Py, CultureInfo.InvariantCulture) & "," & Convert.ToString(Py1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Px2, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            End If
                        End If
                    Else
                        sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    End If
                    ' Every number was written with the invariant culture, so decimals use
                    ' periods. The path parser needs this because commas separate coordinates,
                    ' whatever the user's locale.
                    Pth.Data = Windows.Media.Geometry.Parse(sData)
                    Canvas3.Children.Add(Pth)

                    Pth = New Windows.Shapes.Path
                    Pth.Stroke = Brushes.DimGray
                    Pth.StrokeThickness = 1
                    Pth.Fill = Brushes.DimGray
                    ' The spread dimension sits three quarters of a clearance above the curb top
                    ' (1.25 for the inclined curb) unless the water is higher; then it rides half
                    ' a clearance above the water. With InclinSL 1.0 and clrFt 0.5 it is 1.375;
                    ' water at 1.3 lifts it to 1.55.
                    Dim DimY As Single
                    DimY = InclinSL + clrFt * 0.75
                    If DCurbOpening = "Inclined" And Inltype(LineNo) = 1 Then
                        DimY = InclinSL + clrFt * 1.25
                    End If
                    If Ys + clrFt * 0.5 >= DimY Then
                        DimY = Ys + clrFt * 0.5
                    End If
                    sData = ""
                    ' Only the inclined curb gets an extension line at the curb face, from a
                    ' quarter clearance above the dimension to 8 pixels below it.
                    If DCurbOpening = "Inclined" And Inltype(LineNo) = 1 Then
                        CurrentX = XCanvas3(XZero)
                        CurrentY = YCanvas3(DimY + clrFt * 0.25)
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        EndX = CurrentX
                        EndY = YCanvas3(DimY) + 8
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    End If
                    ' Extension line at the spread edge, from above the dimension down to 10
                    ' pixels short of the water surface. Canvas Y grows downward, so subtracting
                    ' pixels moves a point up.
                    CurrentX = XCanvas3(XZero + InletSprd)
                    CurrentY = YCanvas3(DimY + clrFt * 0.25)
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = CurrentX
                    EndY = YCanvas3(Ys) - 10
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    ' The dimension line is inset 5 pixels at each end. It gets one DrawLineArrow
                    ' call per direction, made with the end points swapped.
                    CurrentX = XCanvas3(XZero) + 5
                    CurrentY = YCanvas3(DimY)
                    EndX = XCanvas3(XZero + InletSprd) - 5
                    EndY = CurrentY
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    DrawLineArrow(CurrentX, EndX, CurrentY, EndY)
                    DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
                    Pth.Data = Windows.Media.Geometry.Parse(sData)
                    Canvas3.Children.Add(Pth)

                    TsL = New Label
                    If InletView = True Then
                        TsL.Content = "Inlet Spread = "
                    Else
                        TsL.Content = "Gutter Spread = "
                    End If
                    ' The spread is formatted with UnitFormat and labelled with UnitFeet, so the
                    ' text follows the active unit settings.
                    TsL.Content = TsL.Content & Format(InletSprd, UnitFormat) & " " & UnitFeet
                    TsL.Foreground = Brushes.DimGray
                    TsL.FontFamily = New FontFamily("Arial")
                    TsL.FontSize = DefaultFontSize
                    TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    TS1 = TsL.DesiredSize
                    ' If the full text is wider than the dimension line, a new label holding only
                    ' the number replaces it. The longer label was never added to the canvas, so
                    ' it is simply dropped.
                    If TS1.Width > EndX - CurrentX Then
                        TsL = New Label
                        TsL.Foreground = Brushes.DimGray
                        TsL.FontFamily = New FontFamily("Arial")
                        TsL.FontSize = DefaultFontSize
                        TsL.Content = Format(InletSprd, UnitFormat) & " " & UnitFeet
                        TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        TS1 = TsL.DesiredSize
                    End If
                    ' The label is centred over the middle of the spread and sits one text height
                    ' above the dimension line, since CurrentY still holds that line's canvas Y.
                    CurrentX = XCanvas3(XZero + InletSprd * 0.5) - TS1.Width * 0.5
                    CurrentY = CurrentY - TS1.Height
                    Canvas.SetLeft(TsL, CurrentX)
                    Canvas.SetTop(TsL, CurrentY)
                    Canvas3.Children.Add(TsL)
                End If

                ' Inlet view draws the opening itself: the throat or face outline, grate bars for
                ' types 2 and 3, and a pavement band beneath the surface line.
                If InletView = True Then
                    ' The grate width is split into 11 equal parts. Six bars fill parts 0, 2, 4,
                    ' 6, 8 and 10, with the five gaps between them; GrW 2 gives parts of about
                    ' 0.18.
                    Dim GrDv As Single = GrW / 11
                    ' Ten canvas points outline the light pavement band. Points 0 to 2 follow the
                    ' throat, 3 is the gutter lip and 4 the far street edge; 5 to 9 retrace them
                    ' shifted down and to the right.
                    Dim Pnts(9) As Windows.Point
                    Dim Pth As New Windows.Shapes.Path
                    Pth.Stroke = Brushes.Gray
                    Pth.StrokeThickness = 2
                    ' Inclined throat: from one foot to half a foot below the origin, then up the
                    ' 45-degree face to the origin. These three points also seed the band.
                    If DCurbOpening = "Inclined" And Inltype(LineNo) = 1 Then
                        CurrentX = XCanvas3(XZero - 0.5 * SiFeetFactor)
                        CurrentY = YCanvas3(YZero - 1 * SiFeetFactor)
                        EndX = CurrentX
                        EndY = YCanvas3(YZero - 0.5 * SiFeetFactor)
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        Pnts(0).X = CurrentX
                        Pnts(0).Y = CurrentY
                        Pnts(1).X = EndX
                        Pnts(1).Y = EndY
                        EndX = XCanvas3(XZero)
                        EndY = YCanvas3(YZero)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        Pnts(2).X = EndX
                        Pnts(2).Y = EndY
                    ElseIf Inltype(LineNo) = 2 Or Inltype(LineNo) = 3 Then
                        ' Type 2 starts with a vertical segment from the curb-face rise down to
                        ' the origin; type 3 starts its outline only after the bars are drawn.
                        If Inltype(LineNo) = 2 Then
                            CurrentX = XCanvas3(XZero)
                            CurrentY = YCanvas3(YZero + InclinTop)
                            EndX = CurrentX
                            EndY = YCanvas3(YZero)
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        End If
                        Dim GrPth As Windows.Shapes.Path
                        Dim Cnt As Integer = -2
                        Dim Ss As String = ""
                        ' Each bar is a closed outline one division wide and one inch deep. It
                        ' follows the StreetX slope, so the grate lies on the depressed or gutter
                        ' surface rather than flat.
                        For CursorX = 1 To 6
                            GrPth = New Windows.Shapes.Path
                            GrPth.Stroke = Brushes.DimGray
                            GrPth.StrokeThickness = 2
                            GrPth.Fill = Brushes.DimGray
                            Cnt = Cnt + 2
                            CurrentX = XCanvas3(XZero + Cnt * GrDv)
                            CurrentY = YCanvas3(YZero + Cnt * GrDv * StreetX)
                            Ss = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero + Cnt * GrDv + GrDv)
                            EndY = YCanvas3(YZero + Cnt * GrDv * StreetX + GrDv * StreetX)
                            Ss = Ss & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndY = YCanvas3(YZero + Cnt * GrDv * StreetX + GrDv * StreetX - 1 / InchesPerFt)
                            Ss = Ss & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = CurrentX
                            EndY = YCanvas3(YZero + Cnt * GrDv * StreetX - 1 / InchesPerFt)
                            Ss = Ss & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            Ss = Ss & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            GrPth.Data = Windows.Media.Geometry.Parse(Ss)
                            Canvas3.Children.Add(GrPth)
                        Next

                        ' A frame line one inch below the surface runs from the curb face under
                        ' all the bars, then steps up to the surface at its far end.
                        GrPth = New Windows.Shapes.Path
                        GrPth.Stroke = Brushes.DimGray
                        GrPth.StrokeThickness = 2
                        CurrentX = XCanvas3(XZero)
                        CurrentY = YCanvas3(YZero - 1 / InchesPerFt)
                        Ss = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        ' The grate frame line runs to whichever is wider, GuG or GrW.
                        If GuG <= GrW Then
                            EndX = XCanvas3(XZero + GrW)
                            EndY = YCanvas3(YZero + GrW * StreetX - 1 / InchesPerFt)
                            CurrentY = YCanvas3(YZero + GrW * StreetX)
                        Else
                            EndX = XCanvas3(XZero + GuG)
                            EndY = YCanvas3(YZero + GuG * StreetX - 1 / InchesPerFt)
                            CurrentY = YCanvas3(YZero + GuG * StreetX)
                        End If
                        Ss = Ss & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        EndY = CurrentY
                        Ss = Ss & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        GrPth.Data = Windows.Media.Geometry.Parse(Ss)
                        Canvas3.Children.Add(GrPth)

                        ' Type 3 begins the surface outline at the origin here, since sData was
                        ' not started for it before the bars.
                        If Inltype(LineNo) = 3 Then
                            CurrentX = XCanvas3(XZero)
                            CurrentY = YCanvas3(YZero)
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        End If
                    Else
                        ' Horizontal throat: a vertical face from one foot below the origin up to
                        ' it. Points 0 and 1 coincide because there is no slanted segment.
                        CurrentX = XCanvas3(XZero)
                        CurrentY = YCanvas3(YZero - 1 * SiFeetFactor)
                        EndX = CurrentX
                        EndY = YCanvas3(YZero)
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        Pnts(0).X = CurrentX
                        Pnts(0).Y = CurrentY
                        Pnts(1).X = CurrentX
                        Pnts(1).Y = CurrentY
                        Pnts(2).X = EndX
                        Pnts(2).Y = EndY
                    End If

                    ' Gutter lip: with a depression, the height uses StreetX, which already
                    ' includes the depression; otherwise it uses the gutter slope InSw.
                    EndX = XCanvas3(XZero + GuG)
                    If DepInl(LineNo) > 0 Then
                        EndY = YCanvas3(YZero + StreetX * GuG)
                    Else
                        EndY = YCanvas3(YZero + InSw(LineNo) * GuG)
                    End If
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    Pnts(3).X = EndX
                    Pnts(3).Y = EndY
                    ' For grates the band starts 2 pixels right of the lip. Points 0 to 2 collapse
                    ' onto point 3, so the band does not cover the grate.
                    If Inltype(LineNo) = 2 Or Inltype(LineNo) = 3 Then
                        Pnts(3).X = Pnts(3).X + 2
                        Pnts(0).X = Pnts(3).X
                        Pnts(0).Y = Pnts(3).Y
                        Pnts(1).X = Pnts(3).X
                        Pnts(1).Y = Pnts(3).Y
                        Pnts(2).X = Pnts(3).X
                        Pnts(2).Y = Pnts(3).Y
                    End If
                    ' The surface continues to MaxXSurf on the cross slope GuXs, measured from the
                    ' curb-face rise when depressed or from the lip when not. Without a
                    ' depression, InSw 0.08, GuG 2, GuXs 0.02, XZero 4.44 and MaxXSurf 15 give
                    ' 0.16 + 0.02 × 8.56 ≈ 0.33 above the origin.
                    EndX = XCanvas3(MaxXSurf)
                    If DepInl(LineNo) > 0 Then
                        EndY = YCanvas3(YZero + InclinTop + GuXs * (MaxXSurf - XZero))
                    Else
                        EndY = YCanvas3(YZero + InSw(LineNo) * GuG + GuXs * (MaxXSurf - (XZero + GuG)))
                    End If
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    Pnts(4).X = EndX
                    Pnts(4).Y = EndY
                    ' The band's lower edge is the surface shifted 10 pixels down. Around the
                    ' throat the offsets depend on its shape, and for grates all throat points sit
                    ' under the lip.
                    Pnts(5).X = Pnts(4).X
                    Pnts(5).Y = Pnts(4).Y + 10
                    Pnts(6).X = Pnts(3).X
                    Pnts(6).Y = Pnts(3).Y + 10
                    If DCurbOpening = "Inclined" And Inltype(LineNo) = 1 Then
                        Pnts(7).X = Pnts(2).X + 7.1
                        Pnts(7).Y = Pnts(2).Y + 10
                        Pnts(8).X = Pnts(1).X + 10
                        Pnts(8).Y = Pnts(1).Y + 7.1
                        Pnts(9).X = Pnts(0).X + 10
                        Pnts(9).Y = Pnts(0).Y
                    ElseIf Inltype(LineNo) = 2 Or Inltype(LineNo) = 3 Then
                        Pnts(7).X = Pnts(3).X
                        Pnts(7).Y = Pnts(3).Y + 10
                        Pnts(8).X = Pnts(3).X
                        Pnts(8).Y = Pnts(3).Y + 10
                        Pnts(9).X = Pnts(3).X
                        Pnts(9).Y = Pnts(3).Y + 10
                    Else
                        Pnts(7).X = Pnts(2).X + 10
                        Pnts(7).Y = Pnts(2).Y + 10
                        Pnts(8).X = Pnts(1).X + 10
                        Pnts(8).Y = Pnts(1).Y
                        Pnts(9).X = Pnts(0).X + 10
                        Pnts(9).Y = Pnts(0).Y
                    End If

                    ' The band is added before the outline, so the gray surface line draws on top
                    ' of it.
                    Dim Pth2 As New Windows.Shapes.Path
                    Pth2.Stroke = Brushes.LightGray
                    Pth2.Fill = Brushes.LightGray
                    Pth2.StrokeThickness = 1
                    Dim Poly As String
                    Poly = " M " & Convert.ToString(Pnts(0).X, CultureInfo.InvariantCulture) & "," & Convert.ToString(Pnts(0).Y, CultureInfo.InvariantCulture)
                    For CursorX = 1 To 9
                        Poly = Poly & " L " & Convert.ToString(Pnts(CursorX).X, CultureInfo.InvariantCulture) & "," & Convert.ToString(Pnts(CursorX).Y, CultureInfo.InvariantCulture)
                    Next
                    Poly = Poly & " L " & Convert.ToString(Pnts(0).X, CultureInfo.InvariantCulture) & "," & Convert.ToString(Pnts(0).Y, CultureInfo.InvariantCulture)
                    Pth2.Data = Windows.Media.Geometry.Parse(Poly)
                    Canvas3.Children.Add(Pth2)

                    Pth.Data = Windows.Media.Geometry.Parse(sData)
                    Canvas3.Children.Add(Pth)

                    ' Only grate types get flow arrows when water is shown: five, one per gap.
                    ' Each is centred 1.5 divisions past an even bar index and runs from 2 to 5
                    ' inches below the sloped surface.
                    If ResultsAreCurrent = True And SurfWaterOn = True And (Inltype(LineNo) = 2 Or Inltype(LineNo) = 3) Then
                        Dim PthI As New Windows.Shapes.Path
                        Dim Cnt As Integer = -2
                        For CursorX = 1 To 5
                            PthI = New Windows.Shapes.Path
                            PthI.Stroke = Brushes.DodgerBlue
                            ' Stroke width is a fifth of a bar division, converted to pixels with
                            ' Canvas3.Width / (xMax3 - xMin3), so it scales with the world window.
                            PthI.StrokeThickness = GrDv * 0.2 * Canvas3.Width / (xMax3 - xMin3)
                            PthI.Fill = Brushes.DodgerBlue
                            PthI.Opacity = 0.6
                            Cnt = Cnt + 2
                            CurrentX = XCanvas3(XZero + Cnt * GrDv + GrDv * 1.5)
                            CurrentY = YCanvas3(YZero + Cnt * GrDv * StreetX - 2 / InchesPerFt)
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            EndX = CurrentX
                            EndY = YCanvas3(YZero + Cnt * GrDv * StreetX - 5 / InchesPerFt)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
                            PthI.Data = Windows.Media.Geometry.Parse(sData)
                            Canvas3.Children.Add(PthI)
                        Next
                    End If

                    ' The curb body: a light-filled outline with a tooltip naming the inlet type.
                    Dim Pth1 As New Windows.Shapes.Path
                    Pth1.Stroke = Brushes.Gray
                    Pth1.Fill = New SolidColorBrush(Color.FromRgb(232, 232, 232))
                    Pth1.StrokeThickness = 2
                    Pth1.ToolTip = GetInletName(Inltype(LineNo)) & " Inlet"

                    ' Inclined curb: from the lower corner of the slanted throat up the 45-degree
                    ' face by one clearance, a quadratic onto the curb top, back to InletToCrown,
                    ' down to InclinSL and back to the start.
                    If DCurbOpening = "Inclined" And Inltype(LineNo) = 1 Then
                        CurrentX = XCanvas3(XZero - GrTh * Math.Cos(Math.PI / 4))
                        CurrentY = YCanvas3(InclinSL)
                        EndX = XCanvas3(XZero - GrTh * Math.Cos(Math.PI / 4) + clrFt * Math.Cos(Math.PI / 4))
                        EndY = YCanvas3(InclinSL + clrFt * Math.Sin(Math.PI / 4))
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        Px = XCanvas3(XZero - GrTh * Math.Cos(Math.PI / 4) + clrFt)
                        Py = YCanvas3(InclinSL + clrFt)
                        EndY = Py
                        sData = sData & " Q " & Convert.ToString(Px, CultureInfo.InvariantCulture) & "," & Convert.ToString(Py, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        EndX = XCanvas3(XZero - InletToCrown)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        EndY = YCanvas3(InclinSL)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        EndX = CurrentX
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        Pth1.Data = Windows.Media.Geometry.Parse(sData)
                        Canvas3.Children.Add(Pth1)

                        'Draw pointer lines
                        If ResultsAreCurrent = False Or SurfWaterOn = False Then
                            ' Without water, the throat is dimensioned: a leader off the slanted
                            ' face, and a two-way dimension across the throat labelled in inches.
                            Dim PthL As New Windows.Shapes.Path
                            PthL.Stroke = Brushes.DodgerBlue
                            PthL.StrokeThickness = 1
                            PthL.Fill = Brushes.DodgerBlue
                            CurrentX = XCanvas3(XZero - GrTh * Math.Cos(Math.PI / 4) - 0.06 * SiFeetFactor)
                            CurrentY = YCanvas3(InclinSL - 0.06 * SiFeetFactor)
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero - GrTh * Math.Cos(Math.PI / 4) - 0.4 * SiFeetFactor)
                            EndY = YCanvas3(InclinSL - 0.4 * SiFeetFactor)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            PthL.Data = Windows.Media.Geometry.Parse(sData)
                            Canvas3.Children.Add(PthL)
                            PthL = New Windows.Shapes.Path
                            PthL.Stroke = Brushes.DodgerBlue
                            PthL.Fill = Brushes.DodgerBlue
                            PthL.StrokeThickness = 1
                            CurrentX = XCanvas3(XZero - 0.25 * SiFeetFactor) - 3
                            CurrentY = YCanvas3(YZero - 0.25 * SiFeetFactor) - 3
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero - 0.25 * SiFeetFactor - GrTh * Math.Cos(Math.PI / 4)) + 3
                            EndY = YCanvas3(YZero - 0.25 * SiFeetFactor + GrTh * Math.Sin(Math.PI / 4)) + 3
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            DrawLineArrow(CurrentX, EndX, CurrentY, EndY)
                            DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
                            PthL.Data = Windows.Media.Geometry.Parse(sData)
                            Canvas3.Children.Add(PthL)

                            TsL = New Label
                            ' Thickness is shown in inches with up to two decimals; GrTh 0.5 feet
                            ' with InchesPerFt 12 shows as 6.
                            TsL.Content = Format(GrTh * InchesPerFt, "0.##") & " " & UnitIn
                            TsL.Foreground = Brushes.DodgerBlue
                            TsL.FontFamily = New FontFamily("Arial")
                            TsL.FontSize = DefaultFontSize
                            TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            TS1 = TsL.DesiredSize
                            ' The label is placed at the midpoint of the throat dimension, a tenth
                            ' of its width left and one text height above.
                            CurrentX = CurrentX - (CurrentX - EndX) * 0.5 - TS1.Width * 0.1
                            CurrentY = CurrentY - (CurrentY - EndY) * 0.5 - TS1.Height * 1
                            Canvas.SetLeft(TsL, CurrentX)
                            Canvas.SetTop(TsL, CurrentY)
                            Canvas3.Children.Add(TsL)
                        End If
                    Else
                        ' Horizontal throat: up the curb face to three quarters of a clearance
                        ' above InclinSL, and a quadratic round to the curb top. It then runs back
                        ' to InletToCrown, down to InclinSL and back along it; the rounding width
                        ' scales with CanvasSizeRatio3.
                        CurrentX = XCanvas3(XZero)
                        CurrentY = YCanvas3(InclinSL)
                        Px = XCanvas3(XZero - clrFt * 0.25 * CanvasSizeRatio3)
                        Py = YCanvas3(InclinSL + clrFt)
                        EndX = XCanvas3(XZero - InletToCrown)
                        EndY = YCanvas3(InclinSL + clrFt * 0.75)
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        sData = sData & " Q " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(Py, CultureInfo.InvariantCulture) & "," & Convert.ToString(Px, CultureInfo.InvariantCulture) & "," & Convert.ToString(Py, CultureInfo.InvariantCulture)
                        sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                        sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
                        Pth1.Data = Windows.Media.Geometry.Parse(sData)
                        Canvas3.Children.Add(Pth1)

                        ' These pointers appear only with a positive curb-face rise and not for
                        ' drop inlets. They dimension the rise and the throat to the left of the
                        ' curb.
                        If (ResultsAreCurrent = False Or SurfWaterOn = False) And InclinTop > 0 And Inltype(LineNo) <> 2 Then 'Draw pointer lines
                            ' Dashed line from the gutter lip to the top of the rise at the curb
                            ' face, showing the slope that produces InclinTop.
                            Pth = New Windows.Shapes.Path
                            Pth.Stroke = Brushes.Gray
                            Pth.StrokeThickness = 1
                            Pth.StrokeDashArray = LineDashArray
                            CurrentX = XCanvas3(XZero + GuG)
                            CurrentY = YCanvas3(YZero + StreetX * GuG)
                            EndX = XCanvas3(XZero)
                            EndY = YCanvas3(YZero + InclinTop)
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            Pth.Data = Windows.Media.Geometry.Parse(sData)
                            Canvas3.Children.Add(Pth)

                            ' Two horizontal extension lines start 10 pixels left of the face and
                            ' run 40 pixels, at the origin and at the top of the rise. A vertical
                            ' line then runs between points 15 pixels inside those ends, up to the
                            ' throat top.
                            Dim Pth3 As New Windows.Shapes.Path
                            Pth3.Stroke = Brushes.DodgerBlue
                            Pth3.StrokeThickness = 1
                            Pth3.Fill = Brushes.DodgerBlue
                            CurrentX = XCanvas3(XZero) - 10
                            CurrentY = YCanvas3(YZero)
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            EndX = CurrentX - 40
                            EndY = CurrentY
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            CurrentY = YCanvas3(YZero + InclinTop)
                            EndY = CurrentY
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            CurrentX = EndX + 10
                            EndX = CurrentX
                            CurrentY = YCanvas3(YZero) + 15
                            EndY = YCanvas3(YZero + InclinTop + GrTh) - 15
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            Pth3.Data = Windows.Media.Geometry.Parse(sData)
                            Canvas3.Children.Add(Pth3)

                            ' Three 8-pixel dots, centred on the vertical line, mark the origin,
                            ' the top of the rise and the top of the throat.
                            Dim Echr As Double = 8
                            Dim Ellipse As New Shapes.Ellipse
                            Ellipse.Stroke = Brushes.DodgerBlue
                            Ellipse.Fill = Brushes.DodgerBlue
                            Ellipse.StrokeThickness = 1
                            CurrentX = CurrentX - Echr * 0.5
                            EndX = CurrentX + Echr * 0.5
                            CurrentY = YCanvas3(YZero) - Echr * 0.5
                            EndY = YCanvas3(YZero) + Echr * 0.5
                            Ellipse.Height = Echr
                            Ellipse.Width = Echr
                            Canvas.SetLeft(Ellipse, CurrentX)
                            Canvas.SetTop(Ellipse, CurrentY)
                            Canvas3.Children.Add(Ellipse)
                            Ellipse = New Shapes.Ellipse
                            Ellipse.Stroke = Brushes.DodgerBlue
                            Ellipse.Fill = Brushes.DodgerBlue
                            Ellipse.StrokeThickness = 1
                            CurrentY = YCanvas3(YZero + InclinTop) - Echr * 0.5
                            EndY = YCanvas3(YZero + InclinTop) + Echr * 0.5
                            Ellipse.Height = Echr
                            Ellipse.Width = Echr
                            Canvas.SetLeft(Ellipse, CurrentX)
                            Canvas.SetTop(Ellipse, CurrentY)
                            Canvas3.Children.Add(Ellipse)
                            Ellipse = New Shapes.Ellipse
                            Ellipse.Stroke = Brushes.DodgerBlue
                            Ellipse.Fill = Brushes.DodgerBlue
                            Ellipse.StrokeThickness = 1
                            CurrentY = YCanvas3(YZero + InclinTop + GrTh) - Echr * 0.5
                            EndY = YCanvas3(YZero + InclinTop + GrTh) + Echr * 0.5
                            Ellipse.Height = Echr
                            Ellipse.Width = Echr
                            Canvas.SetLeft(Ellipse, CurrentX)
                            Canvas.SetTop(Ellipse, CurrentY)
                            Canvas3.Children.Add(Ellipse)

                            ' The rise and the throat thickness are labelled in inches,
                            ' right-aligned 50 pixels left of the curb face and centred vertically
                            ' on their spans.
                            TsL = New Label
                            TsL.Content = Format(InclinTop * InchesPerFt, "0.##") & " " & UnitIn
                            TsL.Foreground = Brushes.DodgerBlue
                            TsL.FontFamily = New FontFamily("Arial")
                            TsL.FontSize = DefaultFontSize
                            TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            TS1 = TsL.DesiredSize
                            CurrentX = XCanvas3(XZero) - 50 - TS1.Width
                            CurrentY = YCanvas3(YZero + InclinTop * 0.5) - TS1.Height * 0.5
                            Canvas.SetLeft(TsL, CurrentX)
                            Canvas.SetTop(TsL, CurrentY)
                            Canvas3.Children.Add(TsL)

                            TsL = New Label
                            TsL.Content = Format(GrTh * InchesPerFt, "0.##") & " " & UnitIn
                            TsL.Foreground = Brushes.DodgerBlue
                            TsL.FontFamily = New FontFamily("Arial")
                            TsL.FontSize = DefaultFontSize
                            TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            TS1 = TsL.DesiredSize
                            CurrentX = XCanvas3(XZero) - 50 - TS1.Width
                            CurrentY = YCanvas3(YZero + InclinTop + GrTh * 0.5) - TS1.Height * 0.5
                            Canvas.SetLeft(TsL, CurrentX)
                            Canvas.SetTop(TsL, CurrentY)
                            Canvas3.Children.Add(TsL)
                        End If
                    End If

                    TsL = New Label
                    ' The subtitle names the inlet form, with type 1 split by DCurbOpening,
                    ' followed by In Sag or On Grade from InlSag.
                    If DCurbOpening = "Inclined" And Inltype(LineNo) = 1 Then
                        TsL.Content = "Inclined Throat Curb Inlet"
                    Else
                        If Inltype(LineNo) = 1 Then
                            TsL.Content = "Horizontal Throat Curb Inlet"
                        Else
                            TsL.Content = GetInletName(Inltype(LineNo)) & " Inlet"
                        End If
                    End If
                    If InlSag(LineNo) = 1 Then
                        TsL.Content = TsL.Content & " In Sag"
                    Else
                        TsL.Content = TsL.Content & " On Grade"
                    End If
                    TsL.Foreground = Brushes.Gray
                    TsL.FontFamily = New FontFamily("Arial Italic")
                    TsL.FontSize = 18
                    TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    TS1 = TsL.DesiredSize
                    CurrentX = Canvas3.Width * 0.5
                    CurrentY = Canvas3.Height * 0.1
                    Canvas.SetLeft(TsL, CurrentX - TS1.Width * 0.5)
                    Canvas.SetTop(TsL, CurrentY - TS1.Height * 0.5)
                    Canvas3.Children.Add(TsL)

                Else
                    ' Gutter view: the curb and gutter are one outline in path markup, and the
                    ' pavement is a thick band.
                    Dim Pth1 As New Windows.Shapes.Path
                    Pth1.Stroke = Brushes.Gray
                    Pth1.Fill = New SolidColorBrush(Color.FromRgb(232, 232, 232))
                    Pth1.StrokeThickness = 2
                    ' Start at the back of the curb one clearance above InclinSL, run to just
                    ' short of the face, and round the corner onto the face with a quadratic.
                    CurrentX = XCanvas3(XZero - InletToCrown)
                    CurrentY = YCanvas3(InclinSL + clrFt)
                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero - clrFt * 0.25 * CanvasSizeRatio3)
                    EndY = CurrentY
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndY = YCanvas3(InclinSL + clrFt * 0.75)
                    Px = XCanvas3(XZero)
                    Py = YCanvas3(InclinSL + clrFt)
                    EndX = XCanvas3(XZero)
                    sData = sData & " Q " & Convert.ToString(Px, CultureInfo.InvariantCulture) & "," & Convert.ToString(Py, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    ' The face runs down to a fifth of a clearance above the gutter invert (raised
                    ' by TopWidth when depressed). A small quadratic then turns into the gutter at
                    ' slope GuS.
                    If DepInl(LineNo) > 0 Then
                        EndY = YCanvas3(YZero + TopWidth + clrFt * 0.2)
                    Else
                        EndY = YCanvas3(YZero + clrFt * 0.2)
                    End If
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero + clrFt * 0.2 * CanvasSizeRatio3)
                    Px = XCanvas3(XZero)
                    If DepInl(LineNo) > 0 Then
                        Py = YCanvas3(YZero + TopWidth)
                        EndY = YCanvas3(YZero + TopWidth + GuS * clrFt * 0.2 * CanvasSizeRatio3)
                    Else
                        Py = YCanvas3(YZero)
                        EndY = YCanvas3(YZero + GuS * clrFt * 0.2 * CanvasSizeRatio3)
                    End If
                    sData = sData & " Q " & Convert.ToString(Px, CultureInfo.InvariantCulture) & "," & Convert.ToString(Py, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    ' Gutter lip: the depressed cross-slope height when DepInl is positive,
                    ' otherwise GuS × GuG.
                    EndX = XCanvas3(XZero + GuG)
                    If DepInl(LineNo) > 0 Then
                        EndY = YCanvas3(YZero + DepInl(LineNo) / InchesPerFt + InSx(LineNo) * GuG)
                    Else
                        EndY = YCanvas3(YZero + GuS * GuG)
                    End If
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    ' The concrete is closed below: half a foot under the invert, back to one foot
                    ' behind the face, up to InclinSL, out to InletToCrown and up to the curb top.
                    If DepInl(LineNo) > 0 Then
                        EndY = YCanvas3(YZero + TopWidth - 0.5 * SiFeetFactor)
                    Else
                        EndY = YCanvas3(YZero - 0.5 * SiFeetFactor)
                    End If
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero - 1 * SiFeetFactor)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndY = YCanvas3(InclinSL)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero - InletToCrown)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndY = YCanvas3(InclinSL + clrFt)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    ' A separate subpath draws a vertical line one foot behind the face, between
                    ' InclinSL and the curb top.
                    EndX = XCanvas3(XZero - 1 * SiFeetFactor)
                    EndY = YCanvas3(InclinSL)
                    sData = sData & " M " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndY = YCanvas3(InclinSL + clrFt)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

                    ' The pavement is a 10-pixel stroke offset 5 pixels below the street surface,
                    ' so its upper edge meets the surface line. The same surface segment is
                    ' appended to sData so the outline draws it too.
                    Dim Pth2 As New Windows.Shapes.Path
                    Pth2.Stroke = Brushes.LightGray
                    Pth2.Fill = Brushes.LightGray
                    Pth2.StrokeThickness = 10
                    Dim Ss As String
                    Ss = ""
                    EndX = XCanvas3(XZero + GuG)
                    If DepInl(LineNo) > 0 Then
                        EndY = YCanvas3(YZero + DepInl(LineNo) / InchesPerFt + InSx(LineNo) * GuG)
                    Else
                        EndY = YCanvas3(YZero + GuS * GuG)
                    End If
                    sData = sData & " M " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    Ss = " M " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY + 5, CultureInfo.InvariantCulture)
                    ' The far end follows InSx from the face when depressed, or from the lip when
                    ' not, matching the street line drawn in inlet view.
                    EndX = XCanvas3(MaxXSurf)
                    If DepInl(LineNo) > 0 Then
                        EndY = YCanvas3(YZero + DepInl(LineNo) / InchesPerFt + InSx(LineNo) * (MaxXSurf - XZero))
                    Else
                        EndY = YCanvas3(YZero + GuS * GuG + InSx(LineNo) * (MaxXSurf - (XZero + GuG)))
                    End If
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    Ss = Ss & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY + 5, CultureInfo.InvariantCulture)
                    Pth2.Data = Windows.Media.Geometry.Parse(Ss)
                    Canvas3.Children.Add(Pth2)

                    Pth1.Data = Windows.Media.Geometry.Parse(sData)
                    Canvas3.Children.Add(Pth1)

                    ' Sag inlets say In Sag; others show the longitudinal slope InGs in UnitSlope.
                    TsL = New Label
                    TsL.Content = "Upstream of " & GetInletName(Inltype(LineNo)) & " Inlet"
                    If InlSag(LineNo) = 1 Then
                        TsL.Content = TsL.Content & " In Sag"
                    Else
                        TsL.Content = TsL.Content & " @ " & Format(InGs(LineNo), UnitFormat) & " " & UnitSlope & " Longitudinal Slope"
                    End If
                    TsL.Foreground = Brushes.Gray
                    TsL.FontFamily = New FontFamily("Arial Italic")
                    TsL.FontSize = 18
                    TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    TS1 = TsL.DesiredSize
                    CurrentX = Canvas3.Width * 0.5
                    CurrentY = Canvas3.Height * 0.1
                    Canvas.SetLeft(TsL, CurrentX - TS1.Width * 0.5)
                    Canvas.SetTop(TsL, CurrentY - TS1.Height * 0.5)
                    Canvas3.Children.Add(TsL)
                End If

                ' Two clickable text blocks choose the view. Each has a Name, a tooltip and a hand
                ' cursor; the view currently shown is drawn LightGray and the other DarkGray.
                Dim TsL1 As New TextBlock
                TsL1.Text = "Inlet"
                TsL1.Name = "Inlet"
                TsL1.ToolTip = "View Inlet Section"
                TsL1.Cursor = System.Windows.Input.Cursors.Hand
                TsL1.IsHitTestVisible = True
                If InletView = True Then
                    TsL1.Foreground = Brushes.LightGray
                Else
                    TsL1.Foreground = Brushes.DarkGray
                End If
                TsL1.FontFamily = New FontFamily("Arial Bold")
                TsL1.FontSize = 24
                TsL1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                TS1 = TsL1.DesiredSize
                ' The pair sits at 90 percent height around the centre. Inlet ends 1.2 of its own
                ' width left of centre; Gutter starts 0.2 of its own width right of centre,
                ' reusing CurrentX and CurrentY.
                CurrentX = Canvas3.Width * 0.5
                CurrentY = Canvas3.Height * 0.9
                Canvas.SetLeft(TsL1, CurrentX - TS1.Width * 1.2)
                Canvas.SetTop(TsL1, CurrentY)
                Canvas3.Children.Add(TsL1)

                TsL1 = New TextBlock
                TsL1.Text = "Gutter"
                TsL1.Name = "Gutter"
                TsL1.ToolTip = "View Gutter Section"
                TsL1.Cursor = System.Windows.Input.Cursors.Hand
                TsL1.IsHitTestVisible = True
                If InletView = True Then
                    TsL1.Foreground = Brushes.DarkGray
                Else
                    TsL1.Foreground = Brushes.LightGray
                End If
                TsL1.FontFamily = New FontFamily("Arial Bold")
                TsL1.FontSize = 24
                TsL1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                TS1 = TsL1.DesiredSize
                Canvas.SetLeft(TsL1, CurrentX + TS1.Width * 0.2)
                Canvas.SetTop(TsL1, CurrentY)
                Canvas3.Children.Add(TsL1)

            Case 4 'Gutter Inlet
                ' Gutter inlet in sag, across the street: two walls one clearance thick on either
                ' side of the opening, a cap across both, water, the street arms and dimensions.
                Dim Pth1 As New Windows.Shapes.Path
                Pth1.Stroke = Brushes.Gray
                Pth1.Fill = New SolidColorBrush(Color.FromRgb(232, 232, 232))
                Pth1.StrokeThickness = 2
                ' Left wall outline, from half of InletToCrown left of XZero to one clearance
                ' inside that, between the throat thickness and the origin.
                CurrentX = XCanvas3(XZero - InletToCrown * 0.5)
                CurrentY = YCanvas3(YZero + GuS * clrFt)
                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                EndX = CurrentX
                EndY = YCanvas3(YZero + GrTh)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(XZero - InletToCrown * 0.5 + clrFt)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndY = YCanvas3(YZero)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                Pth1.Data = Windows.Media.Geometry.Parse(sData)
                Canvas3.Children.Add(Pth1)

                Pth1 = New Windows.Shapes.Path
                Pth1.Stroke = Brushes.Gray
                Pth1.Fill = New SolidColorBrush(Color.FromRgb(232, 232, 232))
                Pth1.StrokeThickness = 2
                ' Right wall, the mirror image of the left about XZero.
                CurrentX = XCanvas3(XZero + InletToCrown * 0.5)
                CurrentY = YCanvas3(YZero + GuS * clrFt)
                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                EndX = CurrentX
                EndY = YCanvas3(YZero + GrTh)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(XZero + InletToCrown * 0.5 - clrFt)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndY = YCanvas3(YZero)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                Pth1.Data = Windows.Media.Geometry.Parse(sData)
                Canvas3.Children.Add(Pth1)

                Pth1 = New Windows.Shapes.Path
                Pth1.Stroke = Brushes.Gray
                Pth1.Fill = New SolidColorBrush(Color.FromRgb(232, 232, 232))
                Pth1.StrokeThickness = 2
                ' Cap across both walls, from the throat thickness up one clearance, spanning the
                ' full InletToCrown.
                CurrentX = XCanvas3(XZero - InletToCrown * 0.5)
                CurrentY = YCanvas3(YZero + GrTh)
                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                EndX = CurrentX
                EndY = YCanvas3(YZero + GrTh + clrFt)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(XZero + InletToCrown * 0.5)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndY = CurrentY
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                Pth1.Data = Windows.Media.Geometry.Parse(sData)
                Canvas3.Children.Add(Pth1)

                ' The water is a trapezoid. Its bottom is the opening, InL/4 wide at the origin;
                ' its top adds the inlet spread on each side. InlS 3 and InL 8 give a top of 8 and
                ' a bottom of 2.
                If ResultsAreCurrent = True And SurfWaterOn = True And InletDepth(LineNo) > 0.02 * SiFeetFactor Then
                    Dim IWD As Single = InletDepth(LineNo)
                    Dim Ss As Single = InlS * 2 + InL(LineNo) / 4
                    Dim Pth As New Windows.Shapes.Path
                    sData = ""
                    Pth.Stroke = Brushes.DodgerBlue
                    Pth.StrokeThickness = 1
                    Pth.Fill = Brushes.DodgerBlue
                    Pth.Opacity = 0.6
                    CurrentX = XCanvas3(XZero - Ss * 0.5)
                    CurrentY = YCanvas3(YZero + IWD)
                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero + Ss * 0.5)
                    EndY = CurrentY
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero + InL(LineNo) / 8)
                    EndY = YCanvas3(YZero)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero - InL(LineNo) / 8)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    Pth.Data = Windows.Media.Geometry.Parse(sData)
                    Canvas3.Children.Add(Pth)
                End If

                Pth1 = New Windows.Shapes.Path
                Pth1 = New Windows.Shapes.Path
                Dim StreetSag As Integer
                Dim SagW As Single
                ' With water shown, the street is drawn with ChannelBrush, 6 pixels thick and
                ' pushed down 3 pixels so its upper edge lies on the surface. Each sloping arm is
                ' twice the inlet spread but at least InletToCrown long, and rises SagW × InSx.
                If ResultsAreCurrent = True And SurfWaterOn = True Then
                    StreetSag = 3
                    Pth1.Stroke = ChannelBrush
                    Pth1.StrokeThickness = StreetSag * 2
                    SagW = InlS * 2
                    If SagW < InletToCrown Then SagW = InletToCrown
                Else
                    Pth1.Stroke = Brushes.Gray
                    Pth1.StrokeThickness = 2
                    StreetSag = 0
                    SagW = InletToCrown
                End If
                CurrentX = XCanvas3(XZero - InletToCrown * 0.5 + clrFt - SagW)
                CurrentY = YCanvas3(YZero + SagW * InSx(LineNo)) + StreetSag
                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(XZero - InletToCrown * 0.5 + clrFt)
                EndY = YCanvas3(YZero) + StreetSag
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(XZero + InletToCrown * 0.5 - clrFt)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(XZero + InletToCrown * 0.5 - clrFt + SagW)
                EndY = CurrentY
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                Pth1.Data = Windows.Media.Geometry.Parse(sData)
                Canvas3.Children.Add(Pth1)

                TsL = New Label
                TsL.Content = GetInletName(Inltype(LineNo)) & " Inlet In Sag"
                TsL.Foreground = Brushes.Gray
                TsL.FontFamily = New FontFamily("Arial Italic")
                TsL.FontSize = 18
                TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                TS1 = TsL.DesiredSize
                CurrentX = Canvas3.Width * 0.5
                CurrentY = Canvas3.Height * 0.1
                Canvas.SetLeft(TsL, CurrentX - TS1.Width * 0.5)
                Canvas.SetTop(TsL, CurrentY - TS1.Height * 0.5)
                Canvas3.Children.Add(TsL)

                ' The dimension colour swaps: blue for the bare inlet, dim gray when water is
                ' present.
                Pth1 = New Windows.Shapes.Path
                If ResultsAreCurrent = True And SurfWaterOn = True Then
                    Pth1.Stroke = Brushes.DimGray
                    Pth1.Fill = Brushes.DimGray
                Else
                    Pth1.Stroke = Brushes.DodgerBlue
                    Pth1.Fill = Brushes.DodgerBlue
                End If
                Pth1.StrokeThickness = 1
                Dim InletTW As Single

                ' The width dimension sits two clearances above the origin, or above the water
                ' once the water plus half a clearance reaches that height. GrTh 0.5 and clrFt 0.5
                ' give 1.5; a depth of 1.2 (1.45 < 1.5) keeps 1.5.
                If InletDepth(LineNo) + clrFt * 0.5 >= GrTh + clrFt * 2 And ResultsAreCurrent = True And SurfWaterOn = True Then
                    InletTW = InletDepth(LineNo) + clrFt * 2
                Else
                    InletTW = GrTh + clrFt * 2
                End If
                ' Extension lines at both wall inner faces, starting 5 pixels above the cap, then
                ' the two-way dimension between them.
                CurrentX = XCanvas3(XZero - InletToCrown * 0.5 + clrFt)
                CurrentY = YCanvas3(YZero + GrTh + clrFt) - 5
                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                EndX = CurrentX
                EndY = YCanvas3(YZero + InletTW)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                CurrentX = XCanvas3(XZero + InletToCrown * 0.5 - clrFt)
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                EndX = CurrentX
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                CurrentX = XCanvas3(XZero - InletToCrown * 0.5 + clrFt) + 5
                CurrentY = YCanvas3(YZero + InletTW) + 5
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(XZero + InletToCrown * 0.5 - clrFt) - 5
                EndY = CurrentY
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                DrawLineArrow(CurrentX, EndX, CurrentY, EndY)
                DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
                TsL = New Label
                ' InletToCrown is InL/4 plus two clearances and the dimension spans the opening
                ' between the walls, so the label is InL/4.
                TsL.Content = Format(InL(LineNo) / 4, UnitFormat) & " " & UnitFeet
                TsL.Foreground = Pth1.Stroke
                TsL.FontFamily = New FontFamily("Arial")
                TsL.FontSize = DefaultFontSize
                TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                TS1 = TsL.DesiredSize
                CurrentX = XCanvas3(XZero) - TS1.Width * 0.5
                CurrentY = YCanvas3(YZero + InletTW) - TS1.Height
                Canvas.SetLeft(TsL, CurrentX)
                Canvas.SetTop(TsL, CurrentY)
                Canvas3.Children.Add(TsL)


                ' Without water, the throat thickness is dimensioned vertically at the centre and
                ' labelled in inches. Its subpath joins the same sData, so it takes the Pth1
                ' colour.
                If ResultsAreCurrent = False Or SurfWaterOn = False Then
                    CurrentX = XCanvas3(XZero)
                    CurrentY = YCanvas3(YZero) - 5
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = CurrentX
                    EndY = YCanvas3(YZero + GrTh) + 5
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    DrawLineArrow(CurrentX, EndX, CurrentY, EndY)
                    DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
                    TsL = New Label
                    TsL.Content = Format(GrTh * InchesPerFt, "0.##") & " " & UnitIn
                    TsL.Foreground = Pth1.Stroke
                    TsL.FontFamily = New FontFamily("Arial")
                    TsL.FontSize = DefaultFontSize
                    TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    TS1 = TsL.DesiredSize
                    CurrentX = XCanvas3(XZero) + 5
                    CurrentY = YCanvas3(YZero + GrTh * 0.5) - TS1.Height * 0.5
                    Canvas.SetLeft(TsL, CurrentX)
                    Canvas.SetTop(TsL, CurrentY)
                    Canvas3.Children.Add(TsL)
                End If

                ' With water, the spread on each side of the opening is dimensioned separately and
                ' both are labelled InlS. All these dimension subpaths build up in sData and are
                ' parsed as one path at the end.
                If ResultsAreCurrent = True And SurfWaterOn = True Then
                    Dim IWD As Single = InletDepth(LineNo)
                    CurrentX = XCanvas3(XZero - InletToCrown * 0.5 + clrFt - InlS)
                    CurrentY = YCanvas3(YZero + IWD) - 5
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = CurrentX
                    EndY = YCanvas3(YZero + InletTW)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    CurrentX = XCanvas3(XZero + InletToCrown * 0.5 - clrFt + InlS)
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = CurrentX
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    CurrentX = XCanvas3(XZero - InletToCrown * 0.5 + clrFt - InlS) + 5
                    CurrentY = YCanvas3(YZero + InletTW) + 5
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero - InletToCrown * 0.5 + clrFt) - 5
                    EndY = CurrentY
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    DrawLineArrow(CurrentX, EndX, CurrentY, EndY)
                    DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
                    CurrentX = XCanvas3(XZero + InletToCrown * 0.5 - clrFt + InlS) - 5
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero + InletToCrown * 0.5 - clrFt) + 5
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    DrawLineArrow(CurrentX, EndX, CurrentY, EndY)
                    DrawLineArrow(EndX, CurrentX, EndY, CurrentY)

                    TsL = New Label
                    TsL.Content = Format(InlS, UnitFormat) & " " & UnitFeet
                    TsL.Foreground = Pth1.Stroke
                    TsL.FontFamily = New FontFamily("Arial")
                    TsL.FontSize = DefaultFontSize
                    TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    TS1 = TsL.DesiredSize
                    ' Each spread label is centred over its own half of the dimension, one text
                    ' height above the line.
                    CurrentX = XCanvas3(XZero - InletToCrown * 0.5 + clrFt - InlS * 0.5) - TS1.Width * 0.5
                    CurrentY = YCanvas3(YZero + InletTW) - TS1.Height
                    Canvas.SetLeft(TsL, CurrentX)
                    Canvas.SetTop(TsL, CurrentY)
                    Canvas3.Children.Add(TsL)
                    TsL = New Label
                    TsL.Content = Format(InlS, UnitFormat) & " " & UnitFeet
                    TsL.Foreground = Pth1.Stroke
                    TsL.FontFamily = New FontFamily("Arial")
                    TsL.FontSize = DefaultFontSize
                    TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    TS1 = TsL.DesiredSize
                    CurrentX = XCanvas3(XZero + InletToCrown * 0.5 - clrFt + InlS * 0.5) - TS1.Width * 0.5
                    Canvas.SetLeft(TsL, CurrentX)
                    Canvas.SetTop(TsL, CurrentY)
                    Canvas3.Children.Add(TsL)
                End If
                Pth1.Data = Windows.Media.Geometry.Parse(sData)
                Canvas3.Children.Add(Pth1)

            Case 5 'Slotted Inlet
                ' Slotted inlet water: a trapezoid from the inlet spread at the top to the
                ' InletToCrown width at the origin.
                If ResultsAreCurrent = True And SurfWaterOn = True And InletDepth(LineNo) > 0.02 * SiFeetFactor Then
                    Dim IWD As Single = InletDepth(LineNo)
                    Dim Pth As New Windows.Shapes.Path
                    sData = ""
                    Pth.Stroke = Brushes.DodgerBlue
                    Pth.StrokeThickness = 1
                    Pth.Fill = Brushes.DodgerBlue
                    Pth.Opacity = 0.6
                    CurrentX = XCanvas3(XZero - InlS * 0.5)
                    CurrentY = YCanvas3(YZero + IWD)
                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero + InlS * 0.5)
                    EndY = CurrentY
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero + InletToCrown * 0.5)
                    EndY = YCanvas3(YZero)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero - InletToCrown * 0.5)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    Pth.Data = Windows.Media.Geometry.Parse(sData)
                    Canvas3.Children.Add(Pth)

                    Pth = New Windows.Shapes.Path
                    Pth.Stroke = Brushes.DimGray
                    Pth.Fill = Brushes.DimGray
                    Pth.StrokeThickness = 1
                    Dim InletTW As Single
                    ' The spread dimension sits a third of a foot above the water.
                    InletTW = IWD + 0.33 * SiFeetFactor
                    CurrentX = XCanvas3(XZero - InlS * 0.5)
                    CurrentY = YCanvas3(YZero + IWD) - 5
                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = CurrentX
                    EndY = YCanvas3(YZero + InletTW)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    CurrentX = XCanvas3(XZero + InlS * 0.5)
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = CurrentX
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    CurrentX = XCanvas3(XZero - InlS * 0.5) + 5
                    CurrentY = YCanvas3(YZero + InletTW) + 5
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero + InlS * 0.5) - 5
                    EndY = CurrentY
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    DrawLineArrow(CurrentX, EndX, CurrentY, EndY)
                    DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
                    Pth.Data = Windows.Media.Geometry.Parse(sData)
                    Canvas3.Children.Add(Pth)

                    TsL = New Label
                    TsL.Content = Format(InlS, UnitFormat) & " " & UnitFeet
                    TsL.Foreground = Pth.Stroke
                    TsL.FontFamily = New FontFamily("Arial")
                    TsL.FontSize = DefaultFontSize
                    TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    TS1 = TsL.DesiredSize
                    CurrentX = XCanvas3(XZero) - TS1.Width * 0.5
                    CurrentY = YCanvas3(YZero + InletTW) - TS1.Height * 0.75
                    Canvas.SetLeft(TsL, CurrentX)
                    Canvas.SetTop(TsL, CurrentY)
                    Canvas3.Children.Add(TsL)
                End If

                Dim StPth As New Windows.Shapes.Path
                StPth = New Windows.Shapes.Path
                Dim StreetSag As Integer
                Dim SagW As Single
                If ResultsAreCurrent = True And SurfWaterOn = True Then
                    ' Half an inch of street sag is converted to pixels with Canvas3.Height /
                    ' (yMax3 - yMin3); as an Integer it is rounded to a whole pixel.
                    StreetSag = 0.5 / InchesPerFt * Canvas3.Height / (yMax3 - yMin3)
                    StPth.Stroke = Brushes.LightGray
                    StPth.StrokeThickness = StreetSag * 2
                    ' Each street arm is the spread beyond the inlet width, but at least
                    ' InletToCrown.
                    SagW = InlS - InletToCrown
                    If SagW < InletToCrown Then SagW = InletToCrown
                Else
                    StPth.Stroke = Brushes.Gray
                    StPth.StrokeThickness = 2
                    StreetSag = 0
                    SagW = InletToCrown * 1
                End If
                CurrentX = XCanvas3(XZero - InletToCrown * 0.5 - SagW)
                CurrentY = YCanvas3(YZero + SagW * InSx(LineNo)) + StreetSag
                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(XZero - InletToCrown * 0.5)
                EndY = YCanvas3(YZero) + StreetSag
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(XZero + InletToCrown * 0.5)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(XZero + InletToCrown * 0.5 + SagW)
                EndY = CurrentY
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                StPth.Data = Windows.Media.Geometry.Parse(sData)
                Canvas3.Children.Add(StPth)

                ' Same six-bar, eleven-part layout as the grates, but centred on XZero, flat and
                ' one inch deep.
                Dim GrDv As Single = GrW / 11
                Dim Pth2 As Windows.Shapes.Path
                Dim Cnt As Integer = -2
                Dim Ss As String = ""
                For CursorX = 1 To 6
                    Pth2 = New Windows.Shapes.Path
                    Pth2.Stroke = Brushes.DimGray
                    Pth2.StrokeThickness = 2
                    Pth2.Fill = Brushes.DimGray
                    Cnt = Cnt + 2
                    CurrentX = XCanvas3(XZero - GrW * 0.5 + Cnt * GrDv)
                    CurrentY = YCanvas3(YZero)
                    Ss = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero - GrW * 0.5 + Cnt * GrDv + GrDv)
                    EndY = CurrentY
                    Ss = Ss & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndY = YCanvas3(YZero - 1 / InchesPerFt)
                    Ss = Ss & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = CurrentX
                    Ss = Ss & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    Ss = Ss & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    Pth2.Data = Windows.Media.Geometry.Parse(Ss)
                    Canvas3.Children.Add(Pth2)
                Next
                ' Top and bottom edges of the slot bars, as two straight lines across the full
                ' grate width.
                Pth2 = New Windows.Shapes.Path
                Pth2.Stroke = Brushes.DimGray
                Pth2.StrokeThickness = 2
                Pth2.Fill = Brushes.DimGray
                CurrentX = XCanvas3(XZero - GrW * 0.5)
                CurrentY = YCanvas3(YZero)
                Ss = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(XZero + GrW * 0.5)
                EndY = CurrentY
                Ss = Ss & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                CurrentX = XCanvas3(XZero - GrW * 0.5)
                CurrentY = YCanvas3(YZero - 1 / InchesPerFt)
                Ss = Ss & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(XZero + GrW * 0.5)
                EndY = CurrentY
                Ss = Ss & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                Pth2.Data = Windows.Media.Geometry.Parse(Ss)
                Canvas3.Children.Add(Pth2)

                ' Five flow arrows in the gaps, sized as for the grates.
                If ResultsAreCurrent = True And SurfWaterOn = True Then
                    Dim PthI As New Windows.Shapes.Path
                    Cnt = -2
                    For CursorX = 1 To 5
                        PthI = New Windows.Shapes.Path
                        PthI.Stroke = Brushes.DodgerBlue
                        PthI.StrokeThickness = GrDv * 0.2 * Canvas3.Width / (xMax3 - xMin3)
                        PthI.Fill = Brushes.DodgerBlue
                        PthI.Opacity = 0.6
                        Cnt = Cnt + 2
                        CurrentX = XCanvas3(XZero - GrW * 0.5 + Cnt * GrDv + GrDv * 1.5)
                        CurrentY = YCanvas3(YZero - 2 / InchesPerFt)
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        EndX = CurrentX
                        EndY = YCanvas3(YZero - 5 / InchesPerFt)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
                        PthI.Data = Windows.Media.Geometry.Parse(sData)
                        Canvas3.Children.Add(PthI)
                    Next
                End If

                Dim Pth1 As New Windows.Shapes.Path
                ' Without water, the bar width GrW is dimensioned a third of a foot up. If InGw is
                ' wider, a second dimension is added at two thirds of a foot.
                If ResultsAreCurrent = False Or SurfWaterOn = False Then
                    Pth1.Stroke = Brushes.DodgerBlue
                    Pth1.Fill = Brushes.DodgerBlue
                    Pth1.StrokeThickness = 1
                    Dim InletTW As Single
                    InletTW = 0.33 * SiFeetFactor
                    CurrentX = XCanvas3(XZero - GrW * 0.5)
                    CurrentY = YCanvas3(YZero) - 5
                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = CurrentX
                    EndY = YCanvas3(YZero + InletTW)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    CurrentX = XCanvas3(XZero + GrW * 0.5)
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = CurrentX
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    CurrentX = XCanvas3(XZero - GrW * 0.5) + 5
                    CurrentY = YCanvas3(YZero + InletTW) + 5
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero + GrW * 0.5) - 5
                    EndY = CurrentY
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    DrawLineArrow(CurrentX, EndX, CurrentY, EndY)
                    DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
                    Pth1.Data = Windows.Media.Geometry.Parse(sData)
                    Canvas3.Children.Add(Pth1)
                    TsL = New Label
                    TsL.Content = Format(GrW, UnitFormat) & " " & UnitFeet
                    TsL.Foreground = Pth1.Stroke
                    TsL.FontFamily = New FontFamily("Arial")
                    TsL.FontSize = DefaultFontSize
                    TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    TS1 = TsL.DesiredSize
                    CurrentX = XCanvas3(XZero) - TS1.Width * 0.5
                    CurrentY = YCanvas3(YZero + InletTW) - TS1.Height * 0.75
                    Canvas.SetLeft(TsL, CurrentX)
                    Canvas.SetTop(TsL, CurrentY)
                    Canvas3.Children.Add(TsL)

                    If InGw(LineNo) > GrW Then
                        Pth1 = New Windows.Shapes.Path
                        Pth1.Stroke = Brushes.DodgerBlue
                        Pth1.Fill = Brushes.DodgerBlue
                        Pth1.StrokeThickness = 1
                        InletTW = 0.66 * SiFeetFactor
                        CurrentX = XCanvas3(XZero - InGw(LineNo) * 0.5)
                        CurrentY = YCanvas3(YZero) - 5
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        EndX = CurrentX
                        EndY = YCanvas3(YZero + InletTW)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        CurrentX = XCanvas3(XZero + InGw(LineNo) * 0.5)
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        EndX = CurrentX
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        CurrentX = XCanvas3(XZero - InGw(LineNo) * 0.5) + 5
                        CurrentY = YCanvas3(YZero + InletTW) + 5
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        EndX = XCanvas3(XZero + InGw(LineNo) * 0.5) - 5
                        EndY = CurrentY
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        DrawLineArrow(CurrentX, EndX, CurrentY, EndY)
                        DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
                        Pth1.Data = Windows.Media.Geometry.Parse(sData)
                        Canvas3.Children.Add(Pth1)
                        TsL = New Label
                        TsL.Content = Format(InGw(LineNo), UnitFormat) & " " & UnitFeet
                        TsL.Foreground = Pth1.Stroke
                        TsL.FontFamily = New FontFamily("Arial")
                        TsL.FontSize = DefaultFontSize
                        TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        TS1 = TsL.DesiredSize
                        CurrentX = XCanvas3(XZero) - TS1.Width * 0.5
                        CurrentY = YCanvas3(YZero + InletTW) - TS1.Height * 0.75
                        Canvas.SetLeft(TsL, CurrentX)
                        Canvas.SetTop(TsL, CurrentY)
                        Canvas3.Children.Add(TsL)
                    End If
                End If

                ' The subtitle follows the same sag or slope wording as the gutter view.
                TsL = New Label
                TsL.Content = GetInletName(Inltype(LineNo)) & " Inlet"
                If InlSag(LineNo) = 1 Then
                    TsL.Content = TsL.Content & " In Sag"
                Else
                    TsL.Content = TsL.Content & " @ " & Format(InGs(LineNo), UnitFormat) & " " & UnitSlope & " Longitudinal Slope"
                End If
                TsL.Foreground = Brushes.Gray
                TsL.FontFamily = New FontFamily("Arial Italic")
                TsL.FontSize = 18
                TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                TS1 = TsL.DesiredSize
                CurrentX = Canvas3.Width * 0.5
                CurrentY = Canvas3.Height * 0.1
                Canvas.SetLeft(TsL, CurrentX - TS1.Width * 0.5)
                Canvas.SetTop(TsL, CurrentY - TS1.Height * 0.5)
                Canvas3.Children.Add(TsL)

            Case 7 'Headwall with Weir
                ' Headwall face looking downstream. The sizing repeats the window logic so the
                ' shapes fit the window; WSJumpWeir records whether an open-channel line set the
                ' width.
                Dim WSJumpWeir As Boolean = False
                PipeSpan = PSpan(LineNo) * BaseNodeCount(LineNo) * 1.075
                WeirHeight = PipeSpan * 0.5 + PSpan(LineNo) * 0.25
                WeirLength = WeirHeight * 1.5 * Math.Cos(Math.PI / 4)
                If WeirOvertop(LineNo) = 1 And WeirLen(LineNo) > 0 Then
                    If WeirHeight * 2 < WeirLen(LineNo) + 2 * WeirClr Then
                        WeirHeight = WeirLen(LineNo) + 2 * WeirClr
                        If WeirHeight < PipeSpan Then WeirHeight = PipeSpan
                        WeirHeight = WeirHeight * 0.5
                        WeirLength = WeirHeight * 1.5 * Math.Cos(Math.PI / 4)
                    End If
                End If
                For I As Integer = LineNo + 1 To LastLineNo
                    If LType(I) = 3 And DnsLn(I) = LineNo Then
                        WSJumpWeir = True
                        WeirHeight = PSpan(I) + InSx(I) * PRise(I) * 2
                        If WeirHeight = 0 Then WeirHeight = MnPS / InchesPerFt
                        If WeirOvertop(LineNo) = 1 And WeirLen(LineNo) > 0 Then
                            If WeirHeight < WeirLen(LineNo) + 2 * WeirClr Then WeirHeight = WeirLen(LineNo) + 2 * WeirClr
                        End If
                        WeirLength = 0
                        If WeirHeight < PipeSpan Then WeirHeight = PipeSpan
                        WeirHeight = WeirHeight * 0.5
                        Exit For
                    End If
                Next
                ' Here the wingwall cap is applied after the search. With an open-channel line
                ' WeirLength is already 0, so the cap only affects barrel-sized walls.
                If WeirLength > EndElevations(LineNo) - InvU(LineNo) Then WeirLength = EndElevations(LineNo) - InvU(LineNo)
                ' Face rectangle from the top of wall (YZero) down to the invert. With InlEdge 2
                ' it extends one third of a foot further, about the thickness of the slab drawn
                ' for other edges.
                Dim Pth1 As New Windows.Shapes.Path
                Pth1.Stroke = Brushes.DimGray
                Pth1.Fill = Brushes.LightGray
                Pth1.Opacity = 0.7
                Pth1.StrokeThickness = 1
                CurrentX = XCanvas3(XZero - WeirHeight)
                CurrentY = YCanvas3(YZero)
                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(XZero + WeirHeight)
                EndY = CurrentY
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                If InlEdge(LineNo) = 2 Then
                    EndY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)) - 0.33 * SiFeetFactor)
                Else
                    EndY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)))
                End If
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndX = CurrentX
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                Pth1.Data = Windows.Media.Geometry.Parse(sData)
                Canvas3.Children.Add(Pth1)

                ' Weir crest as a 3-pixel line WeirLen wide, shifted down half its thickness so it
                ' lies on the top of the wall.
                If WeirOvertop(LineNo) = 1 And WeirLen(LineNo) > 0 Then
                    Pth1 = New Windows.Shapes.Path
                    Pth1.Stroke = Brushes.DimGray
                    Pth1.StrokeThickness = 3
                    Pth1.Opacity = 0.7
                    CurrentX = XCanvas3(XZero - WeirLen(LineNo) * 0.5)
                    CurrentY = YCanvas3(YZero) + Pth1.StrokeThickness * 0.5
                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero + WeirLen(LineNo) * 0.5)
                    EndY = CurrentY
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    Pth1.Data = Windows.Media.Geometry.Parse(sData)
                    Canvas3.Children.Add(Pth1)
                End If

                ' Unless InlEdge is 2, wingwalls run from the face base out WeirLength and up to
                ' WeirLength below the top, which gives a 45-degree edge. A WhiteSmoke slab a
                ' third of a foot thick spans under both.
                If InlEdge(LineNo) <> 2 Then
                    Pth1 = New Windows.Shapes.Path
                    Pth1.Stroke = Brushes.DarkGray
                    Pth1.Fill = Brushes.LightGray
                    Pth1.StrokeThickness = 1
                    Pth1.Opacity = 0.9
                    CurrentX = XCanvas3(XZero - WeirHeight)
                    CurrentY = YCanvas3(YZero)
                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = CurrentX
                    EndY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero - WeirHeight - WeirLength)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndY = YCanvas3(YZero - WeirLength)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    Pth1.Data = Windows.Media.Geometry.Parse(sData)
                    Canvas3.Children.Add(Pth1)

                    Pth1 = New Windows.Shapes.Path
                    Pth1.Stroke = Brushes.DarkGray
                    Pth1.Fill = Brushes.LightGray
                    Pth1.StrokeThickness = 1
                    Pth1.Opacity = 0.9
                    CurrentX = XCanvas3(XZero + WeirHeight)
                    CurrentY = YCanvas3(YZero)
                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = CurrentX
                    EndY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero + WeirHeight + WeirLength)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndY = YCanvas3(YZero - WeirLength)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    Pth1.Data = Windows.Media.Geometry.Parse(sData)
                    Canvas3.Children.Add(Pth1)

                    Pth1 = New Windows.Shapes.Path
                    Pth1.Stroke = Brushes.DarkGray
                    Pth1.Fill = Brushes.WhiteSmoke
                    Pth1.StrokeThickness = 1
                    CurrentX = XCanvas3(XZero - WeirHeight - WeirLength)
                    CurrentY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)))
                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(XZero + WeirHeight + WeirLength)
                    EndY = CurrentY
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)) - 0.333 * SiFeetFactor)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = CurrentX
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    Pth1.Data = Windows.Media.Geometry.Parse(sData)
                    Canvas3.Children.Add(Pth1)
                End If

                ' Barrel centres step 1.075 spans apart around XZero. PipeCen starts at -(n-1)/2 -
                ' 1 and is incremented before use, so three barrels sit at -1, 0 and +1 steps. Box
                ' barrels use PipeCen2, half a step further left, because they are drawn from
                ' their left edge.
                Dim PipeLen As Single = 0
                Dim Cnt As Integer = 0
                Dim OpenCh(0) As Single
                Dim OpenCHPnt(0) As Single
                Dim PipeCen As Single = BaseNodeCount(LineNo) - 1
                PipeCen = PipeCen * -0.5 - 1
                Dim PipeCen2 As Single = BaseNodeCount(LineNo) - 1
                PipeCen2 = PipeCen2 * -0.5 - 1.5
                Dim PipeCen3 As Single = BaseNodeCount(LineNo) - 1
                PipeCen3 = PipeCen3 * -0.5 - 1
                ' One barrel is drawn per BaseNodeCount, and LType picks the same shape for every
                ' barrel. Type 3 draws no barrel.
                For ColumnIndex = BaseNodeCount(LineNo) To 1 Step -1
                    Select Case LType(LineNo)
                        Case 0
                            ' Circular barrel: 40 segments of radius PRise/2, centred one radius
                            ' above the invert. Einv places the invert at the base of the wall.
                            Cnt = 40
                            ReDim OpenCh(Cnt)
                            ReDim OpenCHPnt(Cnt)
                            PipeCen = PipeCen + 1
                            PipeLen = PSpan(LineNo) * 1.075 * PipeCen
                            Dim Einv As Single = -(EndElevations(LineNo) - InvU(LineNo))
                            Dim Ris As Single = PRise(LineNo) * 0.5
                            CursorX = -1
                            ' A Double step of 2π/40 may land exactly on 2π or fall just short
                            ' through rounding. The index check keeps writes inside OpenCh either
                            ' way.
                            For I As Double = 0 To 2 * Math.PI Step 2 * Math.PI / Cnt
                                CursorX = CursorX + 1
                                If CursorX <= Cnt Then
                                    OpenCh(CursorX) = Ris * Math.Cos(I) + PipeLen
                                    OpenCHPnt(CursorX) = Ris * Math.Sin(I) + Einv + Ris
                                End If
                            Next
                            Dim Pipe As New Windows.Shapes.Path
                            ' Is compares brush references, so only the MetalBrush instance itself
                            ' selects the slate stroke.
                            If LineBrush Is MetalBrush Then
                                Pipe.Stroke = Brushes.SlateGray
                            Else
                                Pipe.Stroke = Brushes.DarkGray
                            End If
                            Pipe.Fill = Brushes.White
                            Pipe.StrokeThickness = 5
                            sData = " M " & Convert.ToString(XCanvas3(OpenCh(0) + XZero), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas3(OpenCHPnt(0) + YZero), CultureInfo.InvariantCulture)
                            For CursorX = 1 To Cnt
                                sData = sData & " L " & Convert.ToString(XCanvas3(OpenCh(CursorX) + XZero), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas3(OpenCHPnt(CursorX) + YZero), CultureInfo.InvariantCulture)
                            Next
                            Pipe.Data = Windows.Media.Geometry.Parse(sData)
                            Canvas3.Children.Add(Pipe)
                        Case 1
                            ' Box barrel: a closed rectangle PSpan wide and PRise tall, sitting on
                            ' the invert. The start point is moved 2.5 pixels left, half the
                            ' 5-pixel stroke.
                            Cnt = 4
                            ReDim OpenCh(Cnt)
                            ReDim OpenCHPnt(Cnt)
                            PipeCen2 = PipeCen2 + 1
                            PipeLen = PSpan(LineNo) * 1.075 * PipeCen2
                            Dim Einv As Single = -(EndElevations(LineNo) - InvU(LineNo))
                            OpenCh(0) = PipeLen
                            OpenCHPnt(0) = Einv + PRise(LineNo)
                            OpenCh(1) = OpenCh(0) + PSpan(LineNo)
                            OpenCHPnt(1) = OpenCHPnt(0)
                            OpenCh(2) = OpenCh(1)
                            OpenCHPnt(2) = Einv
                            OpenCh(3) = OpenCh(0)
                            OpenCHPnt(3) = Einv
                            OpenCh(4) = OpenCh(0)
                            OpenCHPnt(4) = OpenCHPnt(0)
                            Dim Pipe As New Windows.Shapes.Path
                            If LineBrush Is MetalBrush Then
                                Pipe.Stroke = Brushes.SlateGray
                            Else
                                Pipe.Stroke = Brushes.DarkGray
                            End If
                            Pipe.Fill = Brushes.White
                            Pipe.StrokeThickness = 5
                            sData = " M " & Convert.ToString(XCanvas3(OpenCh(0) + XZero) - 2.5, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas3(OpenCHPnt(0) + YZero), CultureInfo.InvariantCulture)
                            For CursorX = 1 To Cnt
                                sData = sData & " L " & Convert.ToString(XCanvas3(OpenCh(CursorX) + XZero), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas3(OpenCHPnt(CursorX) + YZero), CultureInfo.InvariantCulture)
                            Next
                            Pipe.Data = Windows.Media.Geometry.Parse(sData)
                            Canvas3.Children.Add(Pipe)
                        Case 2
                            ' Elliptical barrel: built like the circle, but with horizontal radius
                            ' PSpan/2 and vertical radius PRise/2, placed with PipeCen3.
                            Cnt = 40
                            ReDim OpenCh(Cnt)
                            ReDim OpenCHPnt(Cnt)
                            PipeCen3 = PipeCen3 + 1
                            PipeLen = PSpan(LineNo) * 1.075 * PipeCen3
                            Dim Einv As Single = -(EndElevations(LineNo) - InvU(LineNo))
                            Dim Ris As Single = PRise(LineNo) * 0.5
                            Dim Rs As Single = PSpan(LineNo) * 0.5
                            CursorX = -1
                            For I As Double = 0 To 2 * Math.PI Step 2 * Math.PI / Cnt
                                CursorX = CursorX + 1
                                If CursorX <= Cnt Then
                                    OpenCh(CursorX) = Rs * Math.Cos(I) + PipeLen
                                    OpenCHPnt(CursorX) = Ris * Math.Sin(I) + Einv + Ris
                                End If
                            Next
                            Dim Pipe As New Windows.Shapes.Path
                            If LineBrush Is MetalBrush Then
                                Pipe.Stroke = Brushes.SlateGray
                            Else
                                Pipe.Stroke = Brushes.DarkGray
                            End If
                            Pipe.Fill = Brushes.White
                            Pipe.StrokeThickness = 5
                            sData = " M " & Convert.ToString(XCanvas3(OpenCh(0) + XZero), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas3(OpenCHPnt(0) + YZero), CultureInfo.InvariantCulture)
                            For CursorX = 1 To Cnt
                                sData = sData & " L " & Convert.ToString(XCanvas3(OpenCh(CursorX) + XZero), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas3(OpenCHPnt(CursorX) + YZero), CultureInfo.InvariantCulture)
                            Next
                            Pipe.Data = Windows.Media.Geometry.Parse(sData)
                            Canvas3.Children.Add(Pipe)
                        Case 3
                        ' Arch barrel: the upper half of an ellipse (0 to π in 20 segments) of
                        ' half-width PSpan/2 and full height PRise. It is shifted down PRise so it
                        ' sits on the invert, raised 2.5 pixels, and closed along its base.
                        Case 4
                            Cnt = 20
                            ReDim OpenCh(Cnt)
                            ReDim OpenCHPnt(Cnt)
                            PipeCen3 = PipeCen3 + 1
                            PipeLen = PSpan(LineNo) * 1.075 * PipeCen3
                            Dim Einv As Single = -(EndElevations(LineNo) - InvU(LineNo))
                            Dim Ris As Single = PRise(LineNo)
                            Dim Rs As Single = PSpan(LineNo) * 0.5
                            CursorX = -1
                            For I As Double = 0 To Math.PI Step Math.PI / Cnt
                                CursorX = CursorX + 1
                                If CursorX <= Cnt Then
                                    OpenCh(CursorX) = Rs * Math.Cos(I) + PipeLen
                                    OpenCHPnt(CursorX) = Ris * Math.Sin(I) + Einv + Ris
                                End If
                            Next
                            Dim Pipe As New Windows.Shapes.Path
                            If LineBrush Is MetalBrush Then
                                Pipe.Stroke = Brushes.SlateGray
                            Else
                                Pipe.Stroke = Brushes.DarkGray
                            End If
                            Pipe.Fill = Brushes.White
                            Pipe.StrokeThickness = 5
                            sData = " M " & Convert.ToString(XCanvas3(OpenCh(0) + XZero), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas3(OpenCHPnt(0) + YZero - PRise(LineNo)) - 2.5, CultureInfo.InvariantCulture)
                            For CursorX = 1 To Cnt
                                sData = sData & " L " & Convert.ToString(XCanvas3(OpenCh(CursorX) + XZero), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas3(OpenCHPnt(CursorX) + YZero - PRise(LineNo)) - 2.5, CultureInfo.InvariantCulture)
                            Next
                            sData = sData & " L " & Convert.ToString(XCanvas3(OpenCh(0) + XZero) + 2.5, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas3(OpenCHPnt(0) + YZero - PRise(LineNo)) - 2.5, CultureInfo.InvariantCulture)
                            Pipe.Data = Windows.Media.Geometry.Parse(sData)
                            Canvas3.Children.Add(Pipe)
                    End Select
                Next

                'Draw water in pipe
                If ResultsAreCurrent = True And SurfWaterOn = True And HgJa(LineNo) - InvU(LineNo) > 0.05 * SiFeetFactor Then
                    ' Heights here are measured from the invert. ExitSpd is the water depth, EGLE
                    ' the height where the wing tops begin (wall height minus WeirLength), and
                    ' WSLE the weir crest height. Extra is how far the water rises above the wing
                    ' tops; a 4-foot wall, WeirLength 2 and depth 3 give Extra 1.
                    Dim ExitSpd As Single = HgJa(LineNo) - InvU(LineNo)
                    Dim EGLE As Single = EndElevations(LineNo) - InvU(LineNo) - WeirLength
                    Dim WSLE As Single = WeirElev(LineNo) - InvU(LineNo)
                    Dim Extra As Single = ExitSpd - EGLE
                    If Extra < 0 Then Extra = 0

                    Dim LblPnt As New Windows.Point
                    Dim Pth As New Windows.Shapes.Path
                    sData = ""
                    Pth.Stroke = Brushes.DodgerBlue
                    Pth.StrokeThickness = 0
                    Pth.Fill = Brushes.DodgerBlue
                    Pth.Opacity = 0.6

                    ' JJ is found by the same search used for sizing. WSJumpWeir being True
                    ' guarantees a match, so JJ indexes the open-channel line.
                    If WSJumpWeir = True Then
                        Dim JJ As Integer
                        For JJ = LineNo + 1 To LastLineNo
                            If LType(JJ) = 3 And DnsLn(JJ) = LineNo Then
                                Exit For
                            End If
                        Next
                        ' The channel's walls are widened by its side slope over the invert
                        ' difference so they meet this invert. The water surface then widens by
                        ' InSx per unit of depth.
                        Dim InvDiff As Single = InvU(LineNo) - InvD(JJ)
                        Dim HeightX As Single = PSpan(JJ) + InSx(JJ) * ExitSpd * 2
                        CurrentX = XCanvas3(XZero - PSpan(JJ) * 0.5 - InSx(JJ) * InvDiff)
                        CurrentY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)))
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        ' Above the crest, the water steps out along the crest height and rises to
                        ' full depth only over WeirLen. Below it, the water is a plain trapezoid
                        ' up to the depth.
                        If ExitSpd > WSLE Then
                            EndX = XCanvas3(XZero - PSpan(JJ) * 0.5 - InSx(JJ) * InvDiff - InSx(JJ) * WSLE)
                            EndY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)) + WSLE)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero - WeirLen(LineNo) * 0.5)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)) + ExitSpd)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero + WeirLen(LineNo) * 0.5)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            LblPnt.X = EndX
                            LblPnt.Y = EndY
                            EndY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)) + WSLE)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero + PSpan(JJ) * 0.5 + InSx(JJ) * InvDiff + InSx(JJ) * WSLE)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero + PSpan(JJ) * 0.5 + InSx(JJ) * InvDiff)
                            EndY = CurrentY
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        Else
                            EndX = XCanvas3(XZero - PSpan(JJ) * 0.5 - InSx(JJ) * InvDiff - InSx(JJ) * ExitSpd)
                            EndY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)) + ExitSpd)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero + PSpan(JJ) * 0.5 + InSx(JJ) * InvDiff + InSx(JJ) * ExitSpd)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            LblPnt.X = EndX
                            LblPnt.Y = EndY
                            EndX = XCanvas3(XZero + PSpan(JJ) * 0.5 + InSx(JJ) * InvDiff)
                            EndY = CurrentY
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        End If

                        Pth.Data = Windows.Media.Geometry.Parse(sData)
                        Canvas3.Children.Add(Pth)
                    Else
                        ' Without wingwalls (InlEdge 2), the water fills the face width up to the
                        ' wall height over the extended base, and no slope clipping applies.
                        If InlEdge(LineNo) = 2 Then
                            WeirLength = 0
                            EGLE = EndElevations(LineNo) - InvU(LineNo)
                            Extra = 0
                        End If
                        CurrentX = XCanvas3(XZero - WeirHeight - WeirLength)
                        If InlEdge(LineNo) = 2 Then
                            CurrentY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)) - 0.33 * SiFeetFactor)
                        Else
                            CurrentY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)))
                        End If
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        EndX = CurrentX
                        ' Above the crest: the water covers the top of the wall and rises to full
                        ' depth over the crest width. Below it, the surface ends are pulled inward
                        ' by Extra so they meet the 45-degree wing edges.
                        If ExitSpd > WSLE Then
                            'Draw water on edge of overflow
                            EndX = XCanvas3(XZero - WeirHeight)
                            EndY = YCanvas3(YZero)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero - WeirLen(LineNo) * 0.5)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)) + ExitSpd)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero + WeirLen(LineNo) * 0.5)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndY = YCanvas3(YZero)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero + WeirHeight)
                            EndY = YCanvas3(YZero)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        Else
                            If ExitSpd > EGLE Then
                                EndX = XCanvas3(XZero - WeirHeight - WeirLength)
                                EndY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)) + EGLE)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            End If
                            EndX = XCanvas3(XZero - WeirHeight - WeirLength + Extra)
                            EndY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)) + ExitSpd)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero + WeirHeight + WeirLength - Extra)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            If ExitSpd > EGLE Then
                                EndX = XCanvas3(XZero + WeirHeight + WeirLength)
                                EndY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)) + EGLE)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            End If
                        End If

                        ' The label anchor is the last surface point on the right, at water depth.
                        ' The polygon then closes along the base.
                        LblPnt.X = EndX
                        LblPnt.Y = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)) + ExitSpd)
                        EndX = XCanvas3(XZero + WeirHeight + WeirLength)
                        EndY = CurrentY
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

                        Pth.Data = Windows.Media.Geometry.Parse(sData)
                        Canvas3.Children.Add(Pth)
                    End If

                    ' The leader is 25 pixels long (30 with InlEdge 2) and starts 10 pixels right
                    ' of the anchor. Its label shows the HgJa elevation.
                    Dim LX As Integer = 25
                    If InlEdge(LineNo) = 2 Then LX = 30

                    Dim Ll As Object
                    Ll = New Windows.Shapes.Path
                    Ll.Stroke = Brushes.DimGray
                    Ll.StrokeThickness = 1
                    CurrentX = LblPnt.X + 10
                    CurrentY = LblPnt.Y
                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndY = CurrentY
                    EndX = CurrentX + LX
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    Ll.Data = Windows.Media.Geometry.Parse(sData)
                    Canvas3.Children.Add(Ll)

                    TsL = New Label
                    TsL.Content = Format(HgJa(LineNo), UnitFormat) & " " & UnitFeet
                    TsL.Foreground = Brushes.DimGray
                    TsL.FontFamily = New FontFamily("Arial")
                    TsL.FontSize = DefaultFontSize
                    TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    TS1 = TsL.DesiredSize
                    Canvas.SetLeft(TsL, EndX)
                    Canvas.SetTop(TsL, EndY - TS1.Height * 0.5)
                    Canvas3.Children.Add(TsL)
                End If

                ' Leaders and labels for the top of wall (EndElevations) and the invert. With
                ' InlEdge 2, WeirLength is zeroed first so the invert leader starts at the face
                ' corner.
                Dim LL2 As Integer = 25
                If InlEdge(LineNo) = 2 Then
                    WeirLength = 0
                    LL2 = 30
                End If
                Dim Lp As New Windows.Shapes.Path
                Lp.Stroke = Brushes.DimGray
                Lp.StrokeThickness = 1
                CurrentX = XCanvas3(XZero + WeirHeight) + 10
                CurrentY = YCanvas3(YZero)
                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                EndY = CurrentY
                EndX = CurrentX + LL2
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

                TsL = New Label
                TsL.Content = Format(EndElevations(LineNo), UnitFormat) & " " & UnitFeet
                TsL.Foreground = Brushes.DimGray
                TsL.FontFamily = New FontFamily("Arial")
                TsL.FontSize = DefaultFontSize
                TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                TS1 = TsL.DesiredSize
                Canvas.SetLeft(TsL, EndX)
                Canvas.SetTop(TsL, CurrentY - TS1.Height * 0.5)
                Canvas3.Children.Add(TsL)

                CurrentX = XCanvas3(XZero + WeirHeight + WeirLength) + 10
                CurrentY = YCanvas3(YZero - (EndElevations(LineNo) - InvU(LineNo)))
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                EndY = CurrentY
                EndX = CurrentX + LL2
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

                TsL = New Label
                TsL.Content = Format(InvU(LineNo), UnitFormat) & " " & UnitFeet
                TsL.Foreground = Brushes.DimGray
                TsL.FontFamily = New FontFamily("Arial")
                TsL.FontSize = DefaultFontSize
                TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                TS1 = TsL.DesiredSize
                Canvas.SetLeft(TsL, EndX)
                Canvas.SetTop(TsL, CurrentY - TS1.Height * 0.5)
                Canvas3.Children.Add(TsL)

                Lp.Data = Windows.Media.Geometry.Parse(sData)
                Canvas3.Children.Add(Lp)

                TsL = New Label
                ' The title names the edge type through GetHeadwallEdge.
                TsL.Content = "Headwall - " & GetHeadwallEdge(InlEdge(LineNo))
                TsL.Foreground = Brushes.Gray
                TsL.FontFamily = New FontFamily("Arial Italic")
                TsL.FontSize = 18
                TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                TS1 = TsL.DesiredSize
                CurrentX = Canvas3.Width * 0.5
                CurrentY = Canvas3.Height * 0.1
                Canvas.SetLeft(TsL, CurrentX - TS1.Width * 0.5)
                Canvas.SetTop(TsL, CurrentY - TS1.Height * 0.5)
                Canvas3.Children.Add(TsL)

                TsL = New Label
                TsL.Content = "Looking Downstream"
                TsL.Foreground = Brushes.Gray
                TsL.FontFamily = New FontFamily("Arial Italic")
                TsL.FontSize = 12
                TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                TS1 = TsL.DesiredSize
                CurrentX = Canvas3.Width * 0.5
                CurrentY = Canvas3.Height * 0.9
                Canvas.SetLeft(TsL, CurrentX - TS1.Width * 0.5)
                Canvas.SetTop(TsL, CurrentY - TS1.Height * 0.5)
                Canvas3.Children.Add(TsL)

                ' With a weir, its length is dimensioned 40 pixels above the water depth
                ' GutterDepth, between extension lines at the crest ends.
                If WeirOvertop(LineNo) = 1 And WeirLen(LineNo) > 0 Then
                    Dim Pth As New Windows.Shapes.Path
                    Pth.Stroke = Brushes.DimGray
                    Pth.StrokeThickness = 1
                    Pth.Fill = Brushes.DimGray
                    Dim WD1 As Single = GutterDepth(LineNo)
                    CurrentX = XCanvas3(XZero - WeirLen(LineNo) * 0.5)
                    CurrentY = YCanvas3(YZero + WD1) - 8
                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = CurrentX
                    EndY = CurrentY - 40
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    CurrentX = XCanvas3(XZero + WeirLen(LineNo) * 0.5)
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    EndX = CurrentX
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    CurrentX = XCanvas3(XZero - WeirLen(LineNo) * 0.5) + 6
                    CurrentY = EndY + 6
                    EndX = XCanvas3(XZero + WeirLen(LineNo) * 0.5) - 6
                    EndY = CurrentY
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    DrawLineArrow(CurrentX, EndX, CurrentY, EndY)
                    DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
                    Pth.Data = Windows.Media.Geometry.Parse(sData)
                    Canvas3.Children.Add(Pth)

                    TsL = New Label
                    TsL.Content = "Weir Length = "
                    TsL.Content = TsL.Content & Format(WeirLen(LineNo), UnitFormat) & " " & UnitFeet
                    TsL.Foreground = Brushes.DimGray
                    TsL.FontFamily = New FontFamily("Arial")
                    TsL.FontSize = DefaultFontSize
                    TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    TS1 = TsL.DesiredSize
                    ' If the text does not fit between the arrows, a fresh label is measured in
                    ' its place.
                    If TS1.Width > EndX - CurrentX Then
                        TsL = New Label
                        TsL.Foreground = Brushes.DimGray
                        TsL.FontFamily = New FontFamily("Arial")
                        TsL.FontSize = DefaultFontSize
                        TsL.Content = TsL.Content & Format(WeirLen(LineNo), UnitFormat) & " " & UnitFeet
                        TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        TS1 = TsL.DesiredSize
                    End If
                    CurrentX = XCanvas3(XZero) - TS1.Width * 0.5
                    CurrentY = CurrentY - TS1.Height
                    Canvas.SetLeft(TsL, CurrentX)
                    Canvas.SetTop(TsL, CurrentY)
                    Canvas3.Children.Add(TsL)
                End If

            Case 8 'Junction Box
                ' Junction box: only open-channel lines (LType 3) are drawn, as a trapezoid
                ' channel seen from upstream or downstream. The grid stays hidden.
                SurfaceDataGrid.Visibility = Windows.Visibility.Hidden
                Select Case LType(LineNo)
                    Case 3
                        Dim PSpn As Single = PSpan(LineNo)
                        ' PRse is 5 percent of the canvas width, used in pixels as the reach of
                        ' the elevation leaders. RiserCt is the horizontal run of one side slope
                        ' over the full depth.
                        Dim PRse As Single = Canvas3.Width * 0.05
                        Dim RiserCt As Single = PRise(LineNo) * InSx(LineNo)
                        ' Water uses HgJa over InvU for the upstream view and HgDn over InvD for
                        ' the downstream view.
                        If ResultsAreCurrent = True And SurfWaterOn = True And HgJa(LineNo) - InvU(LineNo) > 0.05 * SiFeetFactor Then
                            Dim WLElev As Single
                            If UpstreamView = True Then
                                WLElev = HgJa(LineNo) - InvU(LineNo)
                            Else
                                WLElev = HgDn(LineNo) - InvD(LineNo)
                            End If
                            Dim LblPnt As New Windows.Point
                            Dim Pth As New Windows.Shapes.Path
                            Pth.Stroke = Brushes.DodgerBlue
                            Pth.StrokeThickness = 1
                            Pth.Fill = Brushes.DodgerBlue
                            Pth.Opacity = 0.6
                            ' The water trapezoid's bottom is the channel bottom PSpn at YZero -
                            ' PRise; its top widens by WLElev × InSx on each side.
                            CurrentX = XCanvas3(XZero - (PSpn * 0.5) - (WLElev * InSx(LineNo)))
                            CurrentY = YCanvas3(YZero - PRise(LineNo) + WLElev)
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero + (PSpn * 0.5) + (WLElev * InSx(LineNo)))
                            EndY = CurrentY
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero + (PSpn * 0.5))
                            EndY = YCanvas3(YZero - PRise(LineNo))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(XZero - (PSpn * 0.5))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            Pth.Data = Windows.Media.Geometry.Parse(sData)
                            Canvas3.Children.Add(Pth)

                            Dim Ll2 As New Windows.Shapes.Path
                            Ll2.Stroke = Brushes.DimGray
                            Ll2.StrokeThickness = 1
                            ' The water leader starts 20 pixels right of the surface edge and ends
                            ' PRse pixels from it, where the elevation label is placed.
                            CurrentX = XCanvas3(XZero + PSpn * 0.5 + WLElev * InSx(LineNo)) + 20
                            CurrentY = YCanvas3(YZero - PRise(LineNo) + WLElev)
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            EndY = CurrentY
                            EndX = XCanvas3(XZero + PSpn * 0.5 + WLElev * InSx(LineNo)) + PRse
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            Ll2.Data = Windows.Media.Geometry.Parse(sData)
                            Canvas3.Children.Add(Ll2)

                            TsL = New Label
                            If UpstreamView = True Then
                                TsL.Content = Format(HgJa(LineNo), UnitFormat) & " " & UnitFeet
                            Else
                                TsL.Content = Format(HgDn(LineNo), UnitFormat) & " " & UnitFeet
                            End If
                            TsL.Foreground = Brushes.DimGray
                            TsL.FontFamily = New FontFamily("Arial")
                            TsL.FontSize = DefaultFontSize
                            TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            TS1 = TsL.DesiredSize
                            Canvas.SetLeft(TsL, EndX)
                            Canvas.SetTop(TsL, CurrentY - TS1.Height * 0.5)
                            Canvas3.Children.Add(TsL)
                        End If

                        Dim PipeR As New Windows.Shapes.Path

                        ' The channel outline uses a green gradient with a 6-pixel stroke when
                        ' water is shown, otherwise plain gray. StreetSag pushes it down by that
                        ' many pixels.
                        Dim G1 As New LinearGradientBrush(Color.FromRgb(0, 135, 0), Colors.YellowGreen, 90)
                        PipeR = New Windows.Shapes.Path
                        Dim StreetSag As Integer
                        If ResultsAreCurrent = True And SurfWaterOn = True Then
                            StreetSag = 3
                            PipeR.Stroke = G1
                            PipeR.StrokeThickness = StreetSag * 2
                        Else
                            PipeR.Stroke = Brushes.Gray
                            PipeR.StrokeThickness = 4
                            StreetSag = 2
                        End If
                        ' Bank to bottom to bank: down the left slope by RiserCt, across PSpn,
                        ' then up the right slope.
                        CurrentX = XCanvas3(XZero - (PSpn * 0.5) - RiserCt)
                        CurrentY = YCanvas3(YZero) + StreetSag
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        EndX = XCanvas3(XZero - (PSpn * 0.5))
                        EndY = YCanvas3(YZero - PRise(LineNo)) + StreetSag
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        EndX = XCanvas3(XZero + (PSpn * 0.5))
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        EndX = XCanvas3(XZero + (PSpn * 0.5) + RiserCt)
                        EndY = CurrentY
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        PipeR.Data = Windows.Media.Geometry.Parse(sData)
                        Canvas3.Children.Add(PipeR)

                        Dim Ll As New Windows.Shapes.Path
                        Ll.Stroke = Brushes.DimGray
                        Ll.StrokeThickness = 1
                        CurrentX = XCanvas3(XZero + PSpn * 0.5 + RiserCt) + 20
                        CurrentY = YCanvas3(YZero)
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        EndY = CurrentY
                        EndX = XCanvas3(XZero + PSpn * 0.5 + RiserCt) + PRse
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

                        ' The top of bank is labelled as invert plus depth, using the upstream or
                        ' downstream invert by UpstreamView. The invert leader and label follow.
                        TsL = New Label
                        If UpstreamView = True Then
                            TsL.Content = Format(InvU(LineNo) + PRise(LineNo), UnitFormat) & " " & UnitFeet
                        Else
                            TsL.Content = Format(InvD(LineNo) + PRise(LineNo), UnitFormat) & " " & UnitFeet
                        End If
                        TsL.Foreground = Brushes.DimGray
                        TsL.FontFamily = New FontFamily("Arial")
                        TsL.FontSize = DefaultFontSize
                        TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        TS1 = TsL.DesiredSize
                        Canvas.SetLeft(TsL, EndX)
                        Canvas.SetTop(TsL, CurrentY - TS1.Height * 0.5)
                        Canvas3.Children.Add(TsL)

                        CurrentX = XCanvas3(XZero + PSpn * 0.5) + 20
                        CurrentY = YCanvas3(YZero - PRise(LineNo))
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        EndY = CurrentY
                        EndX = XCanvas3(XZero + PSpn * 0.5) + PRse
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

                        TsL = New Label
                        If UpstreamView = True Then
                            TsL.Content = Format(InvU(LineNo), UnitFormat) & " " & UnitFeet
                        Else
                            TsL.Content = Format(InvD(LineNo), UnitFormat) & " " & UnitFeet
                        End If
                        TsL.Foreground = Brushes.DimGray
                        TsL.FontFamily = New FontFamily("Arial")
                        TsL.FontSize = DefaultFontSize
                        TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        TS1 = TsL.DesiredSize
                        Canvas.SetLeft(TsL, EndX)
                        Canvas.SetTop(TsL, CurrentY - TS1.Height * 0.5)
                        Canvas3.Children.Add(TsL)
                        Ll.Data = Windows.Media.Geometry.Parse(sData)
                        Canvas3.Children.Add(Ll)

                        TsL = New Label
                        If UpstreamView = True Then
                            TsL.Content = "Open Channel Section, Upstream"
                        Else
                            TsL.Content = "Open Channel Section, Downstream"
                        End If
                        TsL.Foreground = Brushes.Gray
                        TsL.FontFamily = New FontFamily("Arial Italic")
                        TsL.FontSize = 18
                        TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        TS1 = TsL.DesiredSize
                        CurrentX = Canvas3.Width * 0.5
                        CurrentY = Canvas3.Height * 0.1
                        Canvas.SetLeft(TsL, CurrentX - TS1.Width * 0.5)
                        Canvas.SetTop(TsL, CurrentY - TS1.Height * 0.5)
                        Canvas3.Children.Add(TsL)

                        ' Toggle blocks for the two ends, styled and placed like the Inlet/Gutter
                        ' pair; the end currently shown is drawn LightGray.
                        Dim TsL1 As New TextBlock
                        TsL1.Text = "Downstream"
                        TsL1.Name = "Downstream"
                        TsL1.ToolTip = "View Downstream Section"
                        TsL1.Cursor = System.Windows.Input.Cursors.Hand
                        TsL1.IsHitTestVisible = True
                        If UpstreamView = False Then
                            TsL1.Foreground = Brushes.LightGray
                        Else
                            TsL1.Foreground = Brushes.DarkGray
                        End If
                        TsL1.FontFamily = New FontFamily("Arial Bold")
                        TsL1.FontSize = 20
                        TsL1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        TS1 = TsL1.DesiredSize
                        CurrentX = Canvas3.Width * 0.5
                        CurrentY = Canvas3.Height * 0.9
                        Canvas.SetLeft(TsL1, CurrentX - TS1.Width * 1.2)
                        Canvas.SetTop(TsL1, CurrentY)
                        Canvas3.Children.Add(TsL1)

                        TsL1 = New TextBlock
                        TsL1.Text = "Upstream"
                        TsL1.Name = "Upstream"
                        TsL1.ToolTip = "View Upstream Section"
                        TsL1.Cursor = System.Windows.Input.Cursors.Hand
                        TsL1.IsHitTestVisible = True
                        If UpstreamView = False Then
                            TsL1.Foreground = Brushes.DarkGray
                        Else
                            TsL1.Foreground = Brushes.LightGray
                        End If
                        TsL1.FontFamily = New FontFamily("Arial Bold")
                        TsL1.FontSize = 20
                        TsL1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        TS1 = TsL1.DesiredSize
                        Canvas.SetLeft(TsL1, CurrentX + TS1.Width * 0.2)
                        Canvas.SetTop(TsL1, CurrentY)
                        Canvas3.Children.Add(TsL1)
                    Case Else
                        ' Any other line type at a junction box shows only a notice.
                        TsL = New Label
                        TsL.Content = "No Junction"
                        TsL.Foreground = Brushes.Gray
                        TsL.FontFamily = New FontFamily("Arial Italic")
                        TsL.FontSize = 18
                        TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        TS1 = TsL.DesiredSize
                        CurrentX = Canvas3.Width * 0.5
                        CurrentY = Canvas3.Height * 0.1
                        Canvas.SetLeft(TsL, CurrentX - TS1.Width * 0.5)
                        Canvas.SetTop(TsL, CurrentY - TS1.Height * 0.5)
                        Canvas3.Children.Add(TsL)

                        TsL = New Label
                        TsL.Content = "Section View Not Available"
                        TsL.Foreground = Brushes.LightGray
                        TsL.FontFamily = New FontFamily("Arial Italic")
                        TsL.FontSize = 30
                        TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        TS1 = TsL.DesiredSize
                        CurrentX = Canvas3.Width * 0.5
                        CurrentY = Canvas3.Height * 0.5
                        Canvas.SetLeft(TsL, CurrentX - TS1.Width * 0.5)
                        Canvas.SetTop(TsL, CurrentY - TS1.Height * 0.5)
                        Canvas3.Children.Add(TsL)
                End Select

        End Select

        TsL = New Label
        Dim T As String
        If LId(LineNo) = "" Then T = "Line " & LineNo.ToString Else T = LId(LineNo)
        If InLid(LineNo) = "" Then
            If LType(LineNo) <> 3 Then T = T & " - " & GetInletName(Inltype(LineNo))
        Else
            T = T & " - " & InLid(LineNo)
        End If
        Select Case Inltype(LineNo)
            Case 1, 2, 3 'Grate, Drop, Curb Inlet
                If InletView = True Then
                    T = T & " - Inlet Section"
                Else
                    T = T & " - Gutter Section"
                End If
        End Select
        TsL.Content = T
        TsL.Foreground = Brushes.DimGray
        TsL.FontFamily = New FontFamily("Arial Bold")
        TsL.FontSize = 24
        TsL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TS1 = TsL.DesiredSize
        CurrentX = Canvas3.Width * 0.5
        ' The title's bottom sits at 7.5 percent height, just above the subtitles centred at 10
        ' percent.
        CurrentY = Canvas3.Height * 0.075
        Canvas.SetLeft(TsL, CurrentX - TS1.Width * 0.5)
        Canvas.SetTop(TsL, CurrentY - TS1.Height)
        Canvas3.Children.Add(TsL)

        ' The grid is refreshed after drawing, as on the early exit for a headwall not drawn.
        UpdateSurfaceData()
        LabelSurLineNo.Content = "Line " & LineNo.ToString

    End Sub

End Class
