Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports System.Windows.Input
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' This draws the plan view of pond PNo on CanvasPlPr, with hydrograph HydNo's peak water
    ''' surface at MElev. It handles only contour and trapezoidal ponds, and refreshes the table at
    ''' the end.
    ''' </summary>
    Private Sub PlotPondOutletsPlan(ByVal HydNo As Integer, ByVal PNo As Integer, ByVal MElev As Single)
        'Displays Pond Outlets, Emergency Weirs, Riser and HGL in Plan View
        Dim RiserDiam As Single = 0
        ' Lbl, LabelSize and TextSize serve every text item. Each label is measured with an
        ' unbounded size before it is placed, so DesiredSize can be used to centre it or offset it
        ' from its anchor point.
        Dim Lbl As Label
        Dim LabelSize As Size
        ' TextSize sets only the axis labels. The title uses 18, the Profile, Plan, Upper and
        ' Lower buttons use 20, and every other label uses a literal 12.
        Dim TextSize As Double = 12
        ' XExtent and YExtent start at 0, so the first positive contour area always passes the
        ' "largest side" test in the contour branch.
        Dim XExtent As Single = 0
        Dim YExtent As Single = 0
        ' Xb, Ma, Mb, Slope and Ab are scratch values for the stage interpolations below. Xb is
        ' the depth past the lower stage and Ma is the stage step. Mb and Slope hold the lower and
        ' upper values being blended, so Slope is a value, not a gradient. Ab is the blended
        ' contour area.
        Dim Xb As Single = 0
        ' YC0 and BaseX are the world-space centre that every outline, pipe, weir and riser is
        ' placed around. Grid is the major grid step chosen from the plan width, and BlkW is the
        ' corner rounding distance.
        Dim YC0, Grid, BaseX, BlkW As Single
        Dim XBase, YBase As Single
        ' YTop is an Integer, so CInt rounds the padded height to the nearest whole number before
        ' the y grid is fitted to it. For example, 80.4 becomes 80.
        Dim YTop, MajorGridNoX, MajorGridNoY, MajorGridIncrement As Integer
        Dim i, ContourStep, OutNo As Integer
        Dim XC11, YC11, XC22, YC22 As Single
        Dim Ma, Mb, Slope, Ab As Single
        Dim WeirLength, ClearanceReq, PipeTop As Single
        ' These three flags are set once from the outlet data. Together they decide whether a
        ' culvert, a headwall, a circular-weir riser or a perforated riser is drawn, and where the
        ' culvert starts.
        Dim PipeYN, PervPipeYN, CircularWeirYN As Boolean
        Dim br As SolidColorBrush, WaterBrush As SolidColorBrush
        Dim Bar1, BarBottom As System.Windows.Shapes.Path
        Dim TB As TextBlock
        ' QU and XLower record the left edge of the Profile label and the right edge of the Plan
        ' label. The Upper and Lower labels are then placed 30 px beyond them.
        Dim QU, XLower As Double
        Dim ProfileCentroid, FlowDepth As Single
        ' BarLeft0 accumulates the width of each legend entry along the bottom of the canvas. Each
        ' new swatch and label therefore starts to the right of the previous one instead of
        ' overlapping it.
        Dim BarLeft0 As Single
        ' WeirSetsDefined becomes the index of the last outline point of the chosen weir. It is 3
        ' for the four-point shapes and 2 for the V-notch triangle. It stays 0 when no weir
        ' qualifies, which disables both the weir drawing and the weir flow shading.
        Dim WeirSetsDefined As Integer
        Dim WeirTop, WsArea2, WeirDepth As Single
        Dim Z As Single
        ' DY is each culvert barrel's offset in stroke widths. YPatch converts that offset to
        ' pixels for the barrel's y position.
        Dim YPatch, DY As Single
        Dim ToolTipText As String
        Dim CalX As Double
        ' j first holds the storage column, copied from k, for the Cnt, Elev and Stg lookups. It
        ' is also reused as the barrel counter and as the time-step counter, so it is reset to k
        ' before each storage-dependent block.
        Dim j As Integer = 0
        ' k keeps the storage column for the whole method, and j is restored from it after its
        ' other uses.
        Dim k As Integer = 0

        ' The canvas fills ChartsGrid minus the side panel, so the scale follows the window size.
        CanvasPlPr.Children.Clear()
        ' The canvas is resized on every call before anything is measured. CalX and the world
        ' window below therefore always match the current layout.
        CanvasPlPr.Height = ChartsGrid.ActualHeight
        CanvasPlPr.Width = ChartsGrid.ActualWidth - StackPanelCh.ActualWidth

        ' CalX is the canvas width-to-height ratio, for example 800 by 400 gives 2. The world
        ' window below is padded to this ratio so the plan keeps its proportions.
        CalX = CanvasPlPr.Width / CanvasPlPr.Height

        ' k selects the storage column: 0 for contours and 1 for trapezoidal. Any other storage
        ' type is refused before anything is drawn.
        If StorageType(0, PNo) Then
            k = 0
        ElseIf StorageType(1, PNo) Then
            k = 1
        Else
            ' Msg and the canvas are not local. The canvas was already cleared above, so a refused
            ' pond leaves an empty canvas.
            Msg = "Can only plot Ponds using Contours or Trapezoidal shapes"
            MessageBox.Show(Msg, "Cannot Plot This Type of Pond")
            ' The chart toggle is turned off so that its state matches the empty canvas left by
            ' the refusal.
            ChartButPond.IsChecked = False
            Exit Sub
        End If
        ' The arrays are sized Grows * 4, but only indexes up to Grows are written by the loop
        ' below.
        Dim PondAreas(Grows * 4) As Single
        ' EmergencyWeirTop stores the elevation of each packed row, indexed the same way as
        ' PondAreas.
        Dim EmergencyWeirTop(Grows * 4) As Single
        ' EmergencyWeirLength and EmergencyWeirWidth hold each packed row's plan size along x and
        ' along y. Every outline, the default culvert start and the weir crest interpolation read
        ' them by packed index.
        Dim EmergencyWeirLength(Grows * 4) As Single, EmergencyWeirWidth(Grows * 4) As Single
        ' TopStor is the available storage shown in the title. It also gates the flood-volume
        ' levels near the end of the method.
        Dim TopStor As Single = 0
        ' TopRow starts at -1 so the first row with positive area lands at index 0. Rows with zero
        ' area are skipped, so the arrays are packed and their index need not match the row index
        ' X.
        Dim TopRow As Integer = -1
        ' D is shared by every interpolation in the method and is never reset between uses. Its
        ' starting 0 only matters if a contour pond has no positive area, in which case the
        ' minimum extent below takes over.
        Dim D As Single = 0
        ' Dh is the depth per row for the trapezoid, for example 6 / 12 = 0.5.
        Dim Dh As Single = BtmDepth(PNo) / Grows
        ' j is copied from k because the Cnt, Elev and Stg arrays take the storage column as their
        ' first index, while j is later reused as a loop counter.
        j = k
        ' X is not declared in this method. It serves as the row counter here and as the loop
        ' variable in many later loops, so its value does not survive between sections.
        For X = 0 To Grows
            ' Rows whose area is zero or negative add nothing to the packed arrays.
            If Cnt(j, X, PNo) > 0 Then
                TopRow = TopRow + 1
                PondAreas(TopRow) = Cnt(j, X, PNo)
                EmergencyWeirTop(TopRow) = Elev(j, X, PNo)
                Select Case j
                    Case 0
                        ' A contour is drawn as a square of equal area, for example 2500 gives 50
                        ' by 50. XExtent follows the largest side.
                        D = Math.Sqrt(PondAreas(TopRow))
                        EmergencyWeirLength(TopRow) = D
                        EmergencyWeirWidth(TopRow) = D
                        ' Only a larger side replaces the extent, and YExtent is tied to XExtent
                        ' because each contour is drawn as a square.
                        If D > XExtent Then
                            XExtent = D
                            YExtent = XExtent
                        End If
                    Case 1
                        ' Each side grows by 2 * depth * side slope. For example, a length of 100,
                        ' row 4, Dh 0.5 and BtmSS 3 give 100 + 2 * 4 * 0.5 * 3 = 112.
                        EmergencyWeirLength(TopRow) = BtmLength(PNo) + 2 * X * Dh * BtmSS(PNo)
                        EmergencyWeirWidth(TopRow) = BtmWidth(PNo) + 2 * X * Dh * BtmSS(PNo)
                        ' The overall extent uses the full bottom depth rather than the current
                        ' row, so every row writes the same values. For example, length 100, depth
                        ' 6 and side slope 3 give 100 + 2 * 6 * 3 = 136.
                        XExtent = BtmLength(PNo) + 2 * BtmDepth(PNo) * BtmSS(PNo)
                        YExtent = BtmWidth(PNo) + 2 * BtmDepth(PNo) * BtmSS(PNo)
                End Select
            End If
        Next X
        ' TopStor stays 0 unless there are at least two packed rows. The title then shows 0
        ' available, and the flood-volume levels are skipped.
        If TopRow > 0 Then TopStor = Ts(k, TopRow, PNo)
        ' A minimum extent of 10 ft, scaled by SIFeetFactor, keeps a tiny pond from collapsing the
        ' grid.
        If XExtent < 10 * SIFeetFactor Then XExtent = 10 * SIFeetFactor
        If YExtent < 10 * SIFeetFactor Then YExtent = 10 * SIFeetFactor

        ' This widens whichever extent is short so that XExtent / YExtent equals CalX. For
        ' example, with X 100, Y 80 and CalX 2, 100 / 2 = 50 < 80, so XExtent becomes 160.
        If XExtent / CalX < YExtent Then
            XExtent = YExtent * CalX
        Else
            YExtent = XExtent / CalX
        End If

        ' xMin, xMax, yMin and yMax are assigned in this block, ahead of every XCanvasPlPr and
        ' YCanvasPlPr call in this method.
        xMax = Fix(CInt(XExtent))
        YBase = 0
        XBase = 0
        ' YTop starts as the padded height rounded to a whole number and is snapped to the y grid
        ' further down.
        YTop = CInt(YBase + YExtent)
        MajorGridNoY = 0
        ' This starting value is overwritten once Grid is known.
        MajorGridIncrement = 1

        ' Select Case takes the first matching range, so a boundary value belongs to the earlier
        ' bucket. For example, xMax 4 gets 0.5 and xMax 8 gets 1. In metric, a width of 0 or above
        ' 1000 falls to Case Else and uses 1.
        If GoMetric Then
            ' In metric, a width of exactly 1000 still falls in the last listed range and uses 50.
            ' Only widths above 1000, or below 1, reach Case Else.
            Select Case xMax
                Case 1 To 4
                    Grid = 0.5
                Case 4 To 8
                    Grid = 1
                Case 8 To 15
                    Grid = 2
                Case 15 To 50
                    Grid = 5
                Case 50 To 150
                    Grid = 10
                Case 150 To 300
                    Grid = 20
                Case 300 To 500
                    Grid = 25
                Case 500 To 1000
                    Grid = 50
                Case Else
                    Grid = 1
            End Select
        Else
            Select Case xMax
                Case 1 To 10
                    Grid = 1
                Case 10 To 24
                    Grid = 2
                Case 24 To 75
                    Grid = 5
                Case 75 To 160
                    Grid = 10
                Case 160 To 250
                    Grid = 20
                Case 250 To 450
                    Grid = 25
                Case 450 To 800
                    Grid = 50
                Case 800 To 2000
                    Grid = 100
                ' xMax 2000 itself falls in the earlier 800 To 2000 range and gets 100. Only
                ' widths strictly above 2000 get 200.
                Case Is > 2000
                    Grid = 200
                ' Case Else here is reached only for widths below 1.
                Case Else
                    Grid = 1
            End Select
        End If

        ' This rounds up past the next whole grid step, always adding one step. For example, 112
        ' with Grid 10 gives (11 + 1) * 10 = 120, and 120 gives 130.
        xMax = (Fix(xMax / Grid) + 1) * Grid
        ' xMax is already a whole number of steps at this point, so the count is exact. For
        ' example, 120 / 10 gives 12.
        MajorGridNoX = CInt(Int(xMax / Grid))
        If MajorGridNoX * Grid > xMax Then xMax = xMax + Grid
        ' An even count puts BaseX, the centre, exactly on a grid line, so the middle label reads
        ' 0.
        If MajorGridNoX Mod 2 <> 0 Then MajorGridNoX = MajorGridNoX + 1

        ' yMin and yMax are set provisionally here and replaced by the margin calculation below.
        yMin = YBase
        yMax = YTop
        ' The y step is the grid step rounded to a whole number, but never below 1. For example,
        ' Grid 0.5 rounds to 0 under CInt's round-half-to-even rule, so the y step becomes 1 while
        ' the x step stays 0.5.
        MajorGridIncrement = Math.Max(1, CInt(Grid))
        ' This is the first guess at the number of y steps. For example, a height of 84 with a
        ' step of 10 rounds 8.4 to 8.
        MajorGridNoY = CInt((YTop - YBase) / MajorGridIncrement)
        ' If rounding left the rows short of YTop, one step is added. If they overshoot by a whole
        ' step, one is removed. Continuing the example, 80 < 84 gives 9 steps, and the even rule
        ' below makes 10.
        If YBase + MajorGridIncrement * MajorGridNoY < YTop Then
            MajorGridNoY = MajorGridNoY + 1
        ElseIf YBase + MajorGridIncrement * (MajorGridNoY - 1) > YTop Then
            MajorGridNoY = MajorGridNoY - 1
        End If
        ' An even count puts YC0 on a grid line, so the y labels are symmetric about 0.
        If MajorGridNoY Mod 2 <> 0 Then MajorGridNoY = MajorGridNoY + 1
        ' YTop is snapped onto the last y grid line. For example, 10 steps of 10 give YTop 100.
        YTop = CInt(YBase + MajorGridIncrement * MajorGridNoY)
        ' Margins are 20% of the grid height above and below and 10% of the grid width left and
        ' right. For example, 12 columns of 10 give xMin -12 and xMax 132.
        yMax = YTop + 0.2 * MajorGridIncrement * MajorGridNoY
        yMin = YBase - 0.2 * MajorGridIncrement * MajorGridNoY
        xMin = XBase - 0.1 * (Grid * MajorGridNoX)
        xMax = XBase + 1.1 * (Grid * MajorGridNoX)

        '---------- Determine if picture needs to be adjusted to get proper Aspect Ratio -------------------
        If (xMax - xMin) / CalX >= (yMax - yMin) Then
            ' Y01 is the current y span and Y02 is the span the canvas ratio calls for.
            Dim Y01 As Single = yMax - yMin
            Dim Y02 As Single = (xMax - xMin) / CalX
            yMax = yMax + (Y02 - Y01) * 0.5
            yMin = yMin - (Y02 - Y01) * 0.5
        Else
            ' X01 is the current x span and X02 is the span that matches the y span times CalX.
            Dim X01 As Single = xMax - xMin
            Dim X02 As Single = (yMax - yMin) * CalX
            xMax = xMax + (X02 - X01) * 0.5
            xMin = xMin - (X02 - X01) * 0.5
            ' If widening leaves room for more than two extra steps, two columns are added,
            ' keeping the count even, and the x margins are recomputed.
            If MajorGridNoX * Grid < (xMax - (2 * Grid)) Then
                MajorGridNoX = MajorGridNoX + 2
                xMin = XBase - 0.1 * (Grid * MajorGridNoX)
                xMax = XBase + 1.1 * (Grid * MajorGridNoX)
            End If
        End If

        '-------------------------------------------------------------------------------------------------------
        Dim Plan1 As New System.Windows.Shapes.Path
        ' Everything is drawn symmetric about (BaseX, YC0). The axis labels are offsets from that
        ' centre, for example -60 to 60.
        BaseX = XBase + MajorGridNoX * Grid * 0.5
        ' sData, X1, Y1, X2 and Y2 are not declared in this method. They are rebuilt for every
        ' shape, so each shape must reset sData or start it with a fresh M command.
        sData = ""
        Plan1.Stroke = Brushes.DarkSlateGray
        Plan1.StrokeThickness = 1
        ' Turning off hit testing keeps the grid lines from receiving mouse input.
        Plan1.IsHitTestVisible = False
        ' Vertical lines run at every grid step from XBase to XBase + MajorGridNoX * Grid. Each
        ' spans from just past YBase to YTop.
        For X = 0 To MajorGridNoX
            X1 = XCanvasPlPr(XBase + X * Grid)
            ' A 1% overhang lets each label sit clear of its line end.
            Y1 = YCanvasPlPr(YBase) + 0.01 * CanvasPlPr.Height
            X2 = X1
            Y2 = YCanvasPlPr(YTop)
            ' All grid lines are gathered into one path string and parsed once.
            sData = sData & " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
            sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
            Lbl = New Label
            ' "0.##" drops trailing zeros, so labels read like -60, 0 or 2.5.
            Lbl.Content = Format(XBase + X * Grid - BaseX, "0.##")
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = TextSize
            ' Measuring with an infinite size gives the label's natural size, which is then used
            ' to centre it under its line.
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = Lbl.DesiredSize
            ' Each x label is centred on its grid line, starting at the overhung end point.
            Canvas.SetLeft(Lbl, X1 - 0.5 * LabelSize.Width)
            Canvas.SetTop(Lbl, Y1)
            CanvasPlPr.Children.Add(Lbl)
        Next X
        ' Every coordinate was written with the invariant culture, so the path text always uses a
        ' dot as the decimal mark. A comma decimal mark would collide with the commas that
        ' separate x and y in each point.
        Plan1.Data = Geometry.Parse(sData)
        CanvasPlPr.Children.Add(Plan1)

        ' YC0 is the middle of the y grid. For example, 10 steps of 10 from 0 put it at 50, on the
        ' fifth line, because the step count was made even.
        YC0 = YBase + MajorGridNoY * MajorGridIncrement * 0.5
        Dim Plan2 As New System.Windows.Shapes.Path
        sData = ""
        Plan2.Stroke = Brushes.DarkSlateGray
        Plan2.StrokeThickness = 1
        Plan2.IsHitTestVisible = False
        ' Horizontal lines run at every y step and reach 1% of the canvas width past both grid
        ' ends. Each line has the same offset label on both sides.
        For i = 0 To MajorGridNoY
            ' The overhang is in pixels, added after XCanvasPlPr, so it stays 1% of the canvas
            ' whatever the world scale.
            X1 = XCanvasPlPr(XBase) - 0.01 * CanvasPlPr.Width
            X2 = XCanvasPlPr(XBase + MajorGridNoX * Grid) + 0.01 * CanvasPlPr.Width
            Y1 = YCanvasPlPr(YBase + i * MajorGridIncrement)
            Y2 = Y1
            sData = sData & " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
            sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
            Lbl = New Label
            ' y labels are offsets from YC0, so they run symmetrically, for example from -50 to
            ' 50.
            Lbl.Content = Format(YBase + i * MajorGridIncrement - YC0, "0.##")
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = TextSize
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = Lbl.DesiredSize
            ' The left label ends 0.2 label widths before the line's overhanging start and is
            ' centred vertically on the line.
            Canvas.SetLeft(Lbl, X1 - 1.2 * LabelSize.Width)
            Canvas.SetTop(Lbl, Y1 - 0.5 * LabelSize.Height)
            CanvasPlPr.Children.Add(Lbl)

            ' The same value is repeated on the right so the offsets can be read from either side
            ' of the plan.
            Lbl = New Label
            Lbl.Content = Format(YBase + i * MajorGridIncrement - YC0, "0.##")
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = TextSize
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = Lbl.DesiredSize
            ' The right label starts a further 1% of the canvas width past the line's right end.
            Canvas.SetLeft(Lbl, X2 + 0.01 * CanvasPlPr.Width)
            Canvas.SetTop(Lbl, Y1 - 0.5 * LabelSize.Height)
            CanvasPlPr.Children.Add(Lbl)
        Next i
        Plan2.Data = Geometry.Parse(sData)
        CanvasPlPr.Children.Add(Plan2)

        Lbl = New Label
        ' The units label follows GoMetric only. The numbers themselves come from the pond data in
        ' whatever unit system it uses.
        If GoMetric Then
            Lbl.Content = "Dimensions in meters"
        Else
            Lbl.Content = "Dimensions in feet"
        End If
        Lbl.Foreground = Brushes.Black
        Lbl.FontFamily = New FontFamily("Arial italic")
        Lbl.FontSize = 12
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Lbl.DesiredSize
        ' The label sits against the bottom-right corner of the canvas, with 0.2 label widths of
        ' margin on the right.
        X1 = CanvasPlPr.Width - LabelSize.Width * 1.2
        Y1 = CanvasPlPr.Height - LabelSize.Height * 1
        Canvas.SetLeft(Lbl, X1)
        Canvas.SetTop(Lbl, Y1 - LabelSize.Height * 0.5)
        CanvasPlPr.Children.Add(Lbl)

        '------------- Title Line -------------------------------------------
        Lbl = New Label
        ' The title uses Rv(PNo) as the pond name. It shows the available storage and the peak
        ' storage used by this hydrograph at the selected period IdfIndex. FormatVol chooses the
        ' format string for each value.
        Lbl.Content = Rv(PNo) & " - Pond Plan" &
            " | Stor Available = " & Format(TopStor, FormatVol(TopStor)) & " " & UnitVol &
            " | Stor Used = " & Format(Mstor(HydNo, IdfIndex), FormatVol(Mstor(HydNo, IdfIndex))) & " " & UnitVol
        Lbl.Foreground = Brushes.Gray
        Lbl.FontFamily = New FontFamily("Arial")
        Lbl.FontSize = 18
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Lbl.DesiredSize
        ' The title is centred horizontally over the grid, at BaseX.
        X1 = XCanvasPlPr(XBase + MajorGridNoX * Grid * 0.5)
        ' The anchor is 5% of the grid height beyond YTop. The label is then shifted a further 1.5
        ' label heights so it clears the grid.
        Y1 = YCanvasPlPr(YTop + 0.05 * MajorGridIncrement * MajorGridNoY)
        Canvas.SetLeft(Lbl, X1 - 0.5 * LabelSize.Width)
        Canvas.SetTop(Lbl, Y1 - 1.5 * LabelSize.Height)
        CanvasPlPr.Children.Add(Lbl)

        ' Fewer than two packed rows leave nothing to outline, so only the grid and title are
        ' drawn.
        If TopRow <= 0 Then Exit Sub

        ' BlkW is the corner inset for the rounded outlines, a quarter of a grid step.
        BlkW = Grid * 0.25
        '---------- Pond Outline Line ----------------------------------
        Dim BarTop As New System.Windows.Shapes.Path
        ' The white-filled outline of the largest packed row forms the background of the plan.
        ' Contours, weirs and water shading are drawn over it.
        BarTop.Stroke = Brushes.White
        BarTop.StrokeThickness = 1
        BarTop.Fill = Brushes.White
        sData = ""
        'Top Half
        X = TopRow
        ' Each outline is a rectangle of EmergencyWeirLength by EmergencyWeirWidth centred on
        ' (BaseX, YC0). Every corner is a quadratic curve whose control point is the true corner
        ' and whose end points lie BlkW along each side. The same path pattern is repeated for
        ' every contour and water outline below.
        X1 = XCanvasPlPr(BaseX - EmergencyWeirLength(X) * 0.5 + BlkW)
        Y1 = YCanvasPlPr(YC0 - EmergencyWeirWidth(X) * 0.5)
        sData = " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
        XC11 = XCanvasPlPr(BaseX - EmergencyWeirLength(X) * 0.5)
        YC11 = Y1
        X2 = XC11
        Y2 = YCanvasPlPr(YC0 - EmergencyWeirWidth(X) * 0.5 + BlkW)
        sData = sData & " Q " & XC11.ToString(CultureInfo.InvariantCulture) & "," & YC11.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
        Y2 = YCanvasPlPr(YC0 + EmergencyWeirWidth(X) * 0.5 - BlkW)
        sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
        YC11 = YCanvasPlPr(YC0 + EmergencyWeirWidth(X) * 0.5)
        XC11 = XCanvasPlPr(BaseX - EmergencyWeirLength(X) * 0.5)
        Y2 = YCanvasPlPr(YC0 + EmergencyWeirWidth(X) * 0.5)
        X2 = XCanvasPlPr(BaseX - EmergencyWeirLength(X) * 0.5 + BlkW)
        sData = sData & " Q " & XC11.ToString(CultureInfo.InvariantCulture) & "," & YC11.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
        'Bottom Half
        X2 = XCanvasPlPr(BaseX + EmergencyWeirLength(X) * 0.5 - BlkW)
        Y2 = YCanvasPlPr(YC0 + EmergencyWeirWidth(X) * 0.5)
        sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
        XC22 = XCanvasPlPr(BaseX + EmergencyWeirLength(X) * 0.5)
        YC22 = YCanvasPlPr(YC0 + EmergencyWeirWidth(X) * 0.5)
        X2 = XCanvasPlPr(BaseX + EmergencyWeirLength(X) * 0.5)
        Y2 = YCanvasPlPr(YC0 + EmergencyWeirWidth(X) * 0.5 - BlkW)
        sData = sData & " Q " & XC22.ToString(CultureInfo.InvariantCulture) & "," & YC22.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
        Y2 = YCanvasPlPr(YC0 - EmergencyWeirWidth(X) * 0.5 + BlkW)
        sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
        XC22 = XCanvasPlPr(BaseX + EmergencyWeirLength(X) * 0.5)
        YC22 = YCanvasPlPr(YC0 - EmergencyWeirWidth(X) * 0.5)
        X2 = XCanvasPlPr(BaseX + EmergencyWeirLength(X) * 0.5 - BlkW)
        Y2 = YCanvasPlPr(YC0 - EmergencyWeirWidth(X) * 0.5)
        sData = sData & " Q " & XC22.ToString(CultureInfo.InvariantCulture) & "," & YC22.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
        ' The final L returns to the starting point on the first side, closing the rounded
        ' rectangle so the fill covers it.
        sData = sData & " L " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
        BarTop.Data = Geometry.Parse(sData)
        CanvasPlPr.Children.Add(BarTop)

        '------------- Emergency Weir(s) ----------------------------------------------
        CircularWeirYN = False
        ' PervPipeYN becomes true only for an active outlet 5 of type "Perf" with a positive CSR.
        PervPipeYN = False
        ' PipeYN becomes true only for an active outlet 1 of type "Culvert" with a positive CSR.
        PipeYN = False
        ' By default the outlet starts at the half length of the lowest packed row. Every pipe,
        ' headwall and riser is placed relative to BaseX + WeirLength.
        WeirLength = EmergencyWeirLength(0) * 0.5
        ' ClearanceReq and PipeTop stay 0 unless a riser shape or a perforated riser sets them
        ' further down.
        ClearanceReq = 0
        PipeTop = 0
        ' The single brush br is later used to fill the riser at peak water. Its opacity is
        ' changed on the brush itself when that fill is created.
        br = New SolidColorBrush(System.Windows.Media.Color.FromRgb(37, 141, 218))
        ' When outlet 1 is an active "Riser" weir with WSM set, the culvert runs from the riser
        ' drawn at the end instead of from the pond edge with a headwall.
        If ActiveWeir(1, PNo) And WSL(1, PNo) > 0 And WSM(1, PNo) And WType(1, PNo) = "Riser" Then CircularWeirYN = True

        ' Only outlet 1 is considered for the culvert drawn in plan.
        If CulvType(1, PNo) = "Culvert" And CSR(1, PNo) > 0 And ActiveCulv(1, PNo) Then
            PipeYN = True
        End If
        ' Only outlet 5 is considered for the perforated riser.
        If CulvType(5, PNo) = "Perf" And CSR(5, PNo) > 0 And ActiveCulv(5, PNo) Then
            PervPipeYN = True
        End If

        '-------------- Pipe ------------------------------------------------
        If PipeYN And Not CircularWeirYN Then
            ' CulvertDepth is the culvert invert measured from the pond bottom. At zero or below,
            ' the culvert keeps the default start at the lowest row's half length.
            Dim CulvertDepth As Single = CSI(1, PNo) - Ele(0, PNo)
            ' The culvert start is moved to the pond side at the invert depth only when a
            ' circular-weir riser is not drawn. With a riser, the pipe starts at the riser face at
            ' the default WeirLength.
            If CulvertDepth > 0 Then
                Select Case j
                    Case 0
                        For X = 1 To Grows
                            ' The culvert invert depth is interpolated between the two stage rows
                            ' that bracket it. For example, stages 2 and 3 with lengths 40 and 50
                            ' and a depth of 2.4 give 44, so WeirLength is 22. If no stage reaches
                            ' the depth, D keeps its earlier value.
                            If Stg(j, X, PNo) >= CulvertDepth Then
                                Xb = CulvertDepth - Stg(j, X - 1, PNo)
                                Ma = Stg(j, X, PNo) - Stg(j, X - 1, PNo)
                                Mb = EmergencyWeirLength(X - 1)
                                Slope = EmergencyWeirLength(X)
                                D = Mb + Xb * (Slope - Mb) / Ma
                                Exit For
                            End If
                        Next X
                        ' WeirLength is half the interpolated side, so the pipe starts on the pond
                        ' outline at the invert depth.
                        WeirLength = D * 0.5
                    Case 1
                        ' For a trapezoid, the length at the invert depth comes straight from the
                        ' side slope. For example, length 100, depth 2 and side slope 3 give 112,
                        ' so the pipe starts 56 from BaseX.
                        WeirLength = BtmLength(PNo) + 2 * CulvertDepth * BtmSS(PNo)
                        WeirLength = WeirLength * 0.5
                End Select
            End If
        End If

        ' Outlet 1 supplies the size, count, shape and length of the barrels drawn below.
        OutNo = 1
        '------- Pipe Drawing -------------------------------------------
        If PipeYN Then
            ' Barrels are drawn whenever PipeYN is set, even with a riser. Only the start position
            ' and the headwall depend on the riser flags.
            YPatch = 0
            ' This centres the barrels on YC0 in whole stroke widths. For example, 3 barrels start
            ' at -2, and the +1 step inside the loop gives -1, 0, 1.
            DY = CSN(OutNo, PNo) - 1
            DY = DY * -0.5 - 1
            ' j counts barrels down from CSN to 1. The count only sets how many times the offset
            ' is stepped, so the order does not change where the barrels land.
            For j = CSN(OutNo, PNo) To 1 Step -1
                DY = DY + 1
                ToolTipText = ""
                Dim PipeLine As New Line
                PipeLine.Name = "Culvert"
                PipeLine.Cursor = Cursors.Hand
                ' Shape 0 is described by one dimension, CSR. Other shapes show CSR by CSS,
                ' rounded to whole units.
                If CulvShape(OutNo, PNo) = 0 Then
                    ToolTipText = Format(CSR(OutNo, PNo), "0.##") & "-" & UnitIn
                Else
                    ToolTipText = Format(CSR(OutNo, PNo), "0") & " x " & Format(CSS(OutNo, PNo), "0") & "-" & UnitIn
                End If

                ' Shapes other than 0, 1 and 2 get no tooltip text.
                Select Case CulvShape(OutNo, PNo)
                    Case 0
                        PipeLine.ToolTip = ToolTipText & " Culvert"
                    Case 1
                        PipeLine.ToolTip = ToolTipText & " Rectangular Culvert"
                    Case 2
                        PipeLine.ToolTip = ToolTipText & " Elliptical Culvert"
                End Select

                ' The span in inches is converted with InchesPerFt and then scaled by pixels per
                ' world unit. For example, 24 in is 2 units, and 800 px over 160 units gives 10
                ' px.
                PipeLine.StrokeThickness = CSS(OutNo, PNo) / InchesPerFt * CanvasPlPr.Width / (xMax - xMin)
                ' Round and elliptical barrels use PipeBrush. Every other shape uses light grey.
                If CulvShape(OutNo, PNo) = 0 Or CulvShape(OutNo, PNo) = 2 Then
                    PipeLine.Stroke = PipeBrush
                Else
                    PipeLine.Stroke = Brushes.LightGray
                End If
                ' Offsetting by whole stroke widths lays the barrels edge to edge. For example, a
                ' 10 px stroke with DY -1, 0 and 1 puts the barrels at -10, 0 and 10 px from YC0.
                YPatch = PipeLine.StrokeThickness * DY
                ' Every barrel starts at BaseX + WeirLength, the same x that the headwall and
                ' risers use as their reference face.
                PipeLine.X1 = XCanvasPlPr(BaseX + WeirLength)
                PipeLine.Y1 = YCanvasPlPr(YC0) + YPatch
                ' The pipe length RL is clipped so the pipe never extends past the right edge of
                ' the grid.
                If RL(OutNo, PNo) < MajorGridNoX * Grid * 0.5 - WeirLength Then
                    ' For example, a half grid width of 60, WeirLength 22 and RL 30 is below the
                    ' limit of 38, so the pipe ends at BaseX + 52.
                    PipeLine.X2 = XCanvasPlPr(BaseX + WeirLength + RL(OutNo, PNo))
                Else
                    ' An RL of 38 or more is cut off at the grid's right edge, BaseX plus half the
                    ' grid width.
                    PipeLine.X2 = XCanvasPlPr(BaseX + MajorGridNoX * Grid * 0.5)
                End If
                PipeLine.Y2 = PipeLine.Y1
                CanvasPlPr.Children.Add(PipeLine)
            Next j
        End If

        '-------------- Headwall -------------------------------------------
        If PipeYN And Not CircularWeirYN And Not PervPipeYN Then
            ' The headwall is drawn only for a plain culvert, when neither a circular-weir riser
            ' nor a perforated riser occupies the pipe start.
            Dim Headwall As New System.Windows.Shapes.Path
            Dim HeadwallData As String = ""
            ' The tooltip text comes from the culvert type of outlet 1, such as "Culvert
            ' Headwall".
            Headwall.ToolTip = CulvType(1, PNo) & " Headwall"
            Headwall.Stroke = Brushes.Gray
            Headwall.Fill = Brushes.WhiteSmoke
            Headwall.StrokeThickness = 2

            ' The headwall is one foot thick, scaled by SIFeetFactor, and sits on the pond side of
            ' the pipe start.
            Dim Step1 As Single = 1 * SIFeetFactor
            ' H3 covers every barrel plus one extra span, trimmed to 95%. For example, 2 barrels
            ' of 24 in give (48 + 24) / 12 = 6, and 6 * 0.95 = 5.7.
            Dim H3 As Single = (CSS(1, PNo) * CSN(1, PNo) + CSS(1, PNo)) / InchesPerFt
            ' Trimming to 95% keeps the headwall slightly shorter than the full stack of barrels
            ' plus one span.
            H3 = H3 * 0.95
            Y1 = YCanvasPlPr(YC0 + H3 * 0.5)
            Y2 = YCanvasPlPr(YC0 - H3 * 0.5)
            ' The rectangle runs from Step1 before the pipe start to the pipe start itself, so it
            ' sits against the pipe's first end.
            X1 = XCanvasPlPr(BaseX + WeirLength - Step1)
            X2 = XCanvasPlPr(BaseX + WeirLength)
            HeadwallData = " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
            HeadwallData = HeadwallData & " L " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
            HeadwallData = HeadwallData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
            HeadwallData = HeadwallData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
            HeadwallData = HeadwallData & " L " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)

            ' The closed rectangle path is filled WhiteSmoke and outlined in grey.
            Headwall.Data = Geometry.Parse(HeadwallData)
            CanvasPlPr.Children.Add(Headwall)
        End If
        '------------- Draw Emergency Weir Profiles and get max heights ------------
        ContourStep = -1
        ' Trapezoid ponds outline every second row, starting at the top. Row 0 is drawn only when
        ' TopRow is even.
        If k = 1 Then ContourStep = -2
        ' Outlines are drawn from the largest packed row down to row 0, so smaller rings are added
        ' after the larger ones. These paths have no fill, so every ring stays visible.
        For X = TopRow To 0 Step ContourStep
            Dim EmergencyWeirOutlet As New System.Windows.Shapes.Path
            ' Trapezoid rings use a thin black line and contour rings a thicker dim grey one. The
            ' weir outline below uses the same pair so it matches the rings.
            If k = 1 Then
                EmergencyWeirOutlet.StrokeThickness = 1
                EmergencyWeirOutlet.Stroke = Brushes.Black
            Else
                EmergencyWeirOutlet.StrokeThickness = 2
                EmergencyWeirOutlet.Stroke = Brushes.DimGray
            End If
            sData = ""
            X1 = XCanvasPlPr(BaseX - EmergencyWeirLength(X) * 0.5 + BlkW)
            Y1 = YCanvasPlPr(YC0 - EmergencyWeirWidth(X) * 0.5)
            sData = " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
            XC11 = XCanvasPlPr(BaseX - EmergencyWeirLength(X) * 0.5)
            YC11 = Y1
            X2 = XC11
            Y2 = YCanvasPlPr(YC0 - EmergencyWeirWidth(X) * 0.5 + BlkW)
            sData = sData & " Q " & XC11.ToString(CultureInfo.InvariantCulture) & "," & YC11.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
            Y2 = YCanvasPlPr(YC0 + EmergencyWeirWidth(X) * 0.5 - BlkW)
            sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
            YC11 = YCanvasPlPr(YC0 + EmergencyWeirWidth(X) * 0.5)
            XC11 = XCanvasPlPr(BaseX - EmergencyWeirLength(X) * 0.5)
            Y2 = YCanvasPlPr(YC0 + EmergencyWeirWidth(X) * 0.5)
            X2 = XCanvasPlPr(BaseX - EmergencyWeirLength(X) * 0.5 + BlkW)
            sData = sData & " Q " & XC11.ToString(CultureInfo.InvariantCulture) & "," & YC11.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
            'Bottom Half
            X2 = XCanvasPlPr(BaseX + EmergencyWeirLength(X) * 0.5 - BlkW)
            Y2 = YCanvasPlPr(YC0 + EmergencyWeirWidth(X) * 0.5)
            sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
            XC22 = XCanvasPlPr(BaseX + EmergencyWeirLength(X) * 0.5)
            YC22 = YCanvasPlPr(YC0 + EmergencyWeirWidth(X) * 0.5)
            X2 = XCanvasPlPr(BaseX + EmergencyWeirLength(X) * 0.5)
            Y2 = YCanvasPlPr(YC0 + EmergencyWeirWidth(X) * 0.5 - BlkW)
            sData = sData & " Q " & XC22.ToString(CultureInfo.InvariantCulture) & "," & YC22.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
            Y2 = YCanvasPlPr(YC0 - EmergencyWeirWidth(X) * 0.5 + BlkW)
            sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
            XC22 = XCanvasPlPr(BaseX + EmergencyWeirLength(X) * 0.5)
            YC22 = YCanvasPlPr(YC0 - EmergencyWeirWidth(X) * 0.5)
            X2 = XCanvasPlPr(BaseX + EmergencyWeirLength(X) * 0.5 - BlkW)
            Y2 = YCanvasPlPr(YC0 - EmergencyWeirWidth(X) * 0.5)
            sData = sData & " Q " & XC22.ToString(CultureInfo.InvariantCulture) & "," & YC22.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
            sData = sData & " L " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)

            ' Each ring is a separate Path, so the number of shapes added grows with the number of
            ' packed rows.
            EmergencyWeirOutlet.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(EmergencyWeirOutlet)
        Next X
        Lbl = New Label
        ' The centre label shows the bottom elevation.
        Lbl.Content = "+ " & Format(Elev(k, 0, PNo), UnitFormat)
        Lbl.Foreground = Brushes.DimGray
        Lbl.FontFamily = New FontFamily("Arial")
        Lbl.FontSize = 12
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Lbl.DesiredSize
        ' The bottom-elevation label is centred on (BaseX, YC0), the centre of every ring.
        X1 = XCanvasPlPr(BaseX)
        Y1 = YCanvasPlPr(YC0)
        Canvas.SetLeft(Lbl, X1 - 0.5 * LabelSize.Width)
        Canvas.SetTop(Lbl, Y1 - 0.5 * LabelSize.Height)
        CanvasPlPr.Children.Add(Lbl)
        ' Each outlet has eight slots. Slots 0 to 3 form the weir outline, and slots 4 to 7 hold
        ' the slot lines or the compound centre section. The arrays are new on every call, so
        ' unused slots read 0.
        Dim Area2(MaxOutlets, 7), WeirCoords(MaxOutlets, 7) As Single
        ' WsArea2 is the half-width of the top row, the pond edge in y. Area2 entries are y
        ' offsets from YC0.
        WsArea2 = EmergencyWeirWidth(TopRow) * 0.5
        ' WeirSetsDefined stays 0 unless one of the drawable weir types below is found.
        WeirSetsDefined = 0
        ' WeirTop defaults to half the lowest row's width. That value is kept when the crest sits
        ' at or below the pond bottom.
        WeirTop = EmergencyWeirWidth(0) * 0.5
        ' The barrel loop above reuses j as its counter. j must be set back to k before the Select
        ' Case j blocks below, or the contour and trapezoid branches would be picked wrongly.
        j = k

        '--------------- Emergency Weir -----------------------------
        For OutNo = 2 To MaxOutlets
            ' Only active weirs with a positive WSL and WSM not set are considered. The first
            ' drawable type found ends the search through Exit For, so at most one weir is
            ' outlined.
            If ActiveWeir(OutNo, PNo) And WSL(OutNo, PNo) > 0 And Not WSM(OutNo, PNo) Then
                ' The weir crest depth above the bottom picks the contour where the notch begins.
                WeirDepth = WSEL(OutNo, PNo) - Ele(0, PNo)
                ' A crest at or below the bottom keeps WeirTop from the previous assignment.
                If WeirDepth > 0 Then
                    Select Case j
                        Case 0
                            For X = 1 To Grows
                                If Stg(j, X, PNo) >= WeirDepth Then
                                    Xb = WeirDepth - Stg(j, X - 1, PNo)
                                    Ma = Stg(j, X, PNo) - Stg(j, X - 1, PNo)
                                    Mb = EmergencyWeirWidth(X - 1)
                                    Slope = EmergencyWeirWidth(X)
                                    D = Mb + Xb * (Slope - Mb) / Ma
                                    Exit For
                                End If
                            Next X
                            ' WeirTop is half the pond width at the crest depth, the y offset
                            ' where the notch meets the pond side.
                            WeirTop = D * 0.5
                        Case 1
                            ' For example, width 50, crest depth 1.5 and side slope 3 give 59, so
                            ' WeirTop is 29.5.
                            WeirTop = BtmWidth(PNo) + 2 * WeirDepth * BtmSS(PNo)
                            WeirTop = WeirTop * 0.5
                    End Select
                End If
                ' WType is compared as an exact string, so a type spelled any other way matches no
                ' case and the search moves on.
                Select Case WType(OutNo, PNo)
                    ' "Riser" is handled by the riser drawing. With no Exit For here, the loop
                    ' goes on to check later outlets.
                    Case "Riser"
                    ' Any type not listed here also falls through without Exit For and leaves
                    ' WeirSetsDefined unchanged.
                    Case "Rectangular"
                        ' The rectangular notch spans WSL, centred on BaseX, from the crest
                        ' contour out to the pond edge.
                        WeirCoords(OutNo, 0) = WSL(OutNo, PNo) * -0.5
                        ' Points 0 and 3 sit at the crest offset WeirTop and points 1 and 2 at the
                        ' pond edge WsArea2. The notch is therefore a band across the bank on the
                        ' side of YC0 where y offsets are positive.
                        Area2(OutNo, 0) = WeirTop
                        WeirCoords(OutNo, 1) = WeirCoords(OutNo, 0)
                        Area2(OutNo, 1) = WsArea2
                        WeirCoords(OutNo, 2) = WeirCoords(OutNo, 1) + WSL(OutNo, PNo)
                        Area2(OutNo, 2) = WsArea2
                        WeirCoords(OutNo, 3) = WeirCoords(OutNo, 2)
                        Area2(OutNo, 3) = Area2(OutNo, 0)
                        ' A value of 3 means points 0 to 3, four corners, are joined when the
                        ' outline is drawn.
                        WeirSetsDefined = 3
                        Exit For
                    ' Both types share one geometry. Only the factor that turns the head to the
                    ' top of the pond into a side widening differs.
                    Case "Broad Crested", "Cipoletti"
                        ' Z widens each side by the head to the top of the pond times the side
                        ' slope: WSEX for broad crested and 0.25 for Cipoletti. For example, a
                        ' head of 2 gives 0.5 for Cipoletti. Points 4 to 7 are the slot lines
                        ' drawn later, and the outline uses points 0 to 3.
                        Z = CurrentTopOfPond(PNo) - WSEL(OutNo, PNo)
                        If WType(OutNo, PNo) = "Broad Crested" Then
                            Z = Z * WSEX(OutNo, PNo)
                        ElseIf WType(OutNo, PNo) = "Cipoletti" Then
                            Z = Z * 0.25
                        End If
                        ' The crest itself spans WSL centred on BaseX. For example, WSL 10 runs
                        ' from -5 to 5.
                        WeirCoords(OutNo, 0) = WSL(OutNo, PNo) * -0.5
                        Area2(OutNo, 0) = WeirTop
                        ' At the pond edge, the opening is wider by Z on each side. For example,
                        ' WSL 10 and Z 0.5 give -5.5 to 5.5 at the edge.
                        WeirCoords(OutNo, 1) = WeirCoords(OutNo, 0) - Z
                        Area2(OutNo, 1) = WsArea2
                        WeirCoords(OutNo, 2) = WSL(OutNo, PNo) * 0.5 + Z
                        Area2(OutNo, 2) = WsArea2
                        WeirCoords(OutNo, 3) = WSL(OutNo, PNo) * 0.5
                        Area2(OutNo, 3) = Area2(OutNo, 0)
                        ' Points 4 and 5 share x = -WSL/2 and run from the crest offset to the
                        ' pond edge. They mark where the left flared side begins.
                        WeirCoords(OutNo, 4) = WSL(OutNo, PNo) * -0.5
                        Area2(OutNo, 4) = Area2(OutNo, 0)

                        ' Points 6 and 7 do the same at x = +WSL/2, so the two slot lines bracket
                        ' the crest length.
                        WeirCoords(OutNo, 5) = WSL(OutNo, PNo) * -0.5
                        Area2(OutNo, 5) = Area2(OutNo, 1)
                        WeirCoords(OutNo, 6) = WSL(OutNo, PNo) * 0.5
                        Area2(OutNo, 6) = Area2(OutNo, 0)
                        WeirCoords(OutNo, 7) = WSL(OutNo, PNo) * 0.5
                        Area2(OutNo, 7) = Area2(OutNo, 1)
                        WeirSetsDefined = 3
                        Exit For
                    ' A compound weir has an outer section of width WSL with its crest at WSELUp,
                    ' and a lower centre section of width WSEX with its crest at WSEL.
                    Case "Compound"
                        'End sections
                        WeirDepth = WSELUp(OutNo, PNo) - Ele(0, PNo)
                        ' WeirTopUp and WeirTopEX start at 0. When a crest depth is not positive,
                        ' the matching section's crest points therefore sit on YC0.
                        Dim WeirTopUp As Single = 0
                        Dim WeirTopEX As Single = 0
                        If WeirDepth > 0 Then
                            Select Case j
                                Case 0
                                    For X = 1 To Grows
                                        If Stg(j, X, PNo) >= WeirDepth Then
                                            Xb = WeirDepth - Stg(j, X - 1, PNo)
                                            Ma = Stg(j, X, PNo) - Stg(j, X - 1, PNo)
                                            Mb = EmergencyWeirWidth(X - 1)
                                            Slope = EmergencyWeirWidth(X)
                                            D = Mb + Xb * (Slope - Mb) / Ma
                                            Exit For
                                        End If
                                    Next X
                                    WeirTopUp = D * 0.5
                                Case 1
                                    WeirTopUp = BtmWidth(PNo) + 2 * WeirDepth * BtmSS(PNo)
                                    WeirTopUp = WeirTopUp * 0.5
                            End Select
                        End If
                        ' The outer section is a WSL-wide rectangle from the upper crest contour
                        ' to the pond edge, built in the same way as the rectangular weir.
                        WeirCoords(OutNo, 0) = WSL(OutNo, PNo) * -0.5
                        Area2(OutNo, 0) = WeirTopUp
                        WeirCoords(OutNo, 1) = WeirCoords(OutNo, 0)
                        Area2(OutNo, 1) = WsArea2
                        WeirCoords(OutNo, 2) = WeirCoords(OutNo, 1) + WSL(OutNo, PNo)
                        Area2(OutNo, 2) = WsArea2
                        WeirCoords(OutNo, 3) = WeirCoords(OutNo, 2)
                        Area2(OutNo, 3) = Area2(OutNo, 0)
                        'Center Weir Section
                        WeirDepth = WSEL(OutNo, PNo) - Ele(0, PNo)
                        ' When the centre crest depth is not positive, points 4 to 7 keep their
                        ' zero defaults. The centre section then collapses to the single point
                        ' (BaseX, YC0).
                        If WeirDepth > 0 Then
                            Select Case j
                                Case 0
                                    For X = 1 To Grows
                                        If Stg(j, X, PNo) >= WeirDepth Then
                                            Xb = WeirDepth - Stg(j, X - 1, PNo)
                                            Ma = Stg(j, X, PNo) - Stg(j, X - 1, PNo)
                                            Mb = EmergencyWeirWidth(X - 1)
                                            Slope = EmergencyWeirWidth(X)
                                            D = Mb + Xb * (Slope - Mb) / Ma
                                            Exit For
                                        End If
                                    Next X
                                    WeirTopEX = D * 0.5
                                Case 1
                                    WeirTopEX = BtmWidth(PNo) + 2 * WeirDepth * BtmSS(PNo)
                                    WeirTopEX = WeirTopEX * 0.5
                            End Select
                            ' The centre section is WSEX wide, centred on BaseX. Its crest contour
                            ' comes from the lower crest WSEL, so it reaches closer to YC0 than
                            ' the outer section.
                            WeirCoords(OutNo, 4) = WSEX(OutNo, PNo) * -0.5
                            Area2(OutNo, 4) = WeirTopEX
                            WeirCoords(OutNo, 5) = WeirCoords(OutNo, 4)
                            Area2(OutNo, 5) = WsArea2
                            WeirCoords(OutNo, 6) = WeirCoords(OutNo, 5) + WSEX(OutNo, PNo)
                            Area2(OutNo, 6) = WsArea2
                            WeirCoords(OutNo, 7) = WeirCoords(OutNo, 6)
                            Area2(OutNo, 7) = Area2(OutNo, 4)
                        End If
                        ' Only points 0 to 3 form the main outline. Points 4 to 7 are drawn as a
                        ' separate filled rectangle afterwards.
                        WeirSetsDefined = 3
                        Exit For
                    ' For a V-notch, WSL is an angle rather than a length, unlike the other types.
                    Case "V-notch"
                        ' Here WSL holds the notch angle in degrees, halved and converted to
                        ' radians. For example, 90 gives tan 45° = 1, so a head of 2 spreads ±2.
                        Dim Angle As Double = WSL(OutNo, PNo) * 0.5 * 2 * Math.PI / 360.0
                        ' The spread is taken at the head to the top of the pond, so the triangle
                        ' shows the notch's full opening at the pond edge.
                        Dim Length As Single = (CurrentTopOfPond(PNo) - WSEL(OutNo, PNo)) * Math.Tan(Angle)
                        ' The apex sits on BaseX at the crest contour, and the two other corners
                        ' sit at ±Length on the pond edge.
                        WeirCoords(OutNo, 0) = 0
                        Area2(OutNo, 0) = WeirTop
                        WeirCoords(OutNo, 1) = 0 - Length
                        Area2(OutNo, 1) = WsArea2
                        WeirCoords(OutNo, 2) = 0 + Length
                        Area2(OutNo, 2) = WsArea2
                        ' A value of 2 means only points 0, 1 and 2 are joined, which draws a
                        ' triangle.
                        WeirSetsDefined = 2
                        Exit For
                End Select
            End If
        Next OutNo

        'Compute and draw Weir Length Line
        If WeirSetsDefined > 0 Then
            ' The weir is drawn in two passes. A white, strokeless fill first hides the contour
            ' rings inside the notch, then a second path strokes the same points as the outline.
            Dim EmergencyWeirPath As New System.Windows.Shapes.Path
            sData = ""
            EmergencyWeirPath.Stroke = Brushes.White
            ' Stroke thickness 0 makes this first pass a pure fill, so it hides the rings without
            ' adding an edge.
            EmergencyWeirPath.StrokeThickness = 0
            EmergencyWeirPath.Fill = Brushes.White
            ' The name and tooltip use the OutNo left by the search loop. The tooltip shows OutNo
            ' minus one.
            EmergencyWeirPath.Name = "Weir" & Format(OutNo, "0")
            EmergencyWeirPath.ToolTip = WType(OutNo, PNo) & " Weir " & Format(OutNo - 1, "0")
            EmergencyWeirPath.Cursor = Cursors.Hand
            ' The path starts at point 0, visits points 1 to WeirSetsDefined in order and returns
            ' to point 0.
            sData = " M " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 0)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 0)).ToString(CultureInfo.InvariantCulture)
            For X = 1 To WeirSetsDefined
                sData = sData & " L " & XCanvasPlPr(BaseX + WeirCoords(OutNo, X)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, X)).ToString(CultureInfo.InvariantCulture)
            Next X
            'Return to Start
            sData = sData & " L " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 0)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 0)).ToString(CultureInfo.InvariantCulture)
            EmergencyWeirPath.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(EmergencyWeirPath)

            ' The second pass reuses the same points with the ring styling, so the notch edges
            ' match the contour lines.
            EmergencyWeirPath = New System.Windows.Shapes.Path
            If k = 1 Then
                EmergencyWeirPath.StrokeThickness = 1
                EmergencyWeirPath.Stroke = Brushes.Black
            Else
                EmergencyWeirPath.StrokeThickness = 2
                EmergencyWeirPath.Stroke = Brushes.DimGray
            End If
            ' The point list is identical to the fill pass, so the outline lies exactly on the
            ' fill's border.
            sData = " M " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 0)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 0)).ToString(CultureInfo.InvariantCulture)
            For X = 1 To WeirSetsDefined
                sData = sData & " L " & XCanvasPlPr(BaseX + WeirCoords(OutNo, X)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, X)).ToString(CultureInfo.InvariantCulture)
            Next X
            'Return to Start
            sData = sData & " L " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 0)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 0)).ToString(CultureInfo.InvariantCulture)
            EmergencyWeirPath.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(EmergencyWeirPath)

            'Weir Profiles
            '-------------------------------------------------------------------------
            Select Case WType(OutNo, PNo)
                ' Slot lines are drawn only for these two types, from points 4 to 7 stored during
                ' the search.
                Case "Broad Crested", "Cipoletti"
                    'Slots
                    EmergencyWeirPath = New System.Windows.Shapes.Path
                    ' Thin dim grey lines keep the slots visually lighter than the weir outline.
                    EmergencyWeirPath.StrokeThickness = 1
                    EmergencyWeirPath.Stroke = Brushes.DimGray
                    sData = ""
                    ' The two slots are separate segments joined by a second M command, so no line
                    ' runs between them.
                    sData = " M " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 4)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 4)).ToString(CultureInfo.InvariantCulture)
                    sData = sData & " L " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 5)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 5)).ToString(CultureInfo.InvariantCulture)
                    ' The second M starts the right-hand slot at point 6 without drawing from the
                    ' end of the left one.
                    sData = sData & " M " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 6)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 6)).ToString(CultureInfo.InvariantCulture)
                    sData = sData & " L " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 7)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 7)).ToString(CultureInfo.InvariantCulture)
                    EmergencyWeirPath.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(EmergencyWeirPath)
                ' The compound centre section is drawn over the outer one as its own filled,
                ' outlined rectangle from points 4 to 7.
                Case "Compound"
                    EmergencyWeirPath = New System.Windows.Shapes.Path
                    If k = 1 Then
                        EmergencyWeirPath.StrokeThickness = 1
                        EmergencyWeirPath.Stroke = Brushes.Black
                    Else
                        EmergencyWeirPath.StrokeThickness = 2
                        EmergencyWeirPath.Stroke = Brushes.DimGray
                    End If
                    ' The white fill hides the outer outline where the centre section overlaps it.
                    EmergencyWeirPath.Fill = Brushes.White
                    sData = " M " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 4)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 4)).ToString(CultureInfo.InvariantCulture)
                    For X = 5 To 7
                        sData = sData & " L " & XCanvasPlPr(BaseX + WeirCoords(OutNo, X)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, X)).ToString(CultureInfo.InvariantCulture)
                    Next X
                    'Return to Start
                    sData = sData & " L " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 4)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 4)).ToString(CultureInfo.InvariantCulture)
                    EmergencyWeirPath.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(EmergencyWeirPath)
                ' The V-notch gets a centre line at BaseX from the crest contour to the pond edge,
                ' marking the apex.
                Case "V-notch"
                    EmergencyWeirPath = New System.Windows.Shapes.Path
                    EmergencyWeirPath.StrokeThickness = 1
                    EmergencyWeirPath.Stroke = Brushes.DimGray
                    sData = ""
                    ' Only the y values of points 0 and 1 are used here, with x fixed at BaseX.
                    sData = " M " & XCanvasPlPr(BaseX).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 0)).ToString(CultureInfo.InvariantCulture)
                    sData = sData & " L " & XCanvasPlPr(BaseX).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 1)).ToString(CultureInfo.InvariantCulture)
                    EmergencyWeirPath.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(EmergencyWeirPath)
            End Select
        End If
        '-----------------------------------------------------------------------------------
        BarLeft0 = 0

        ' The water surface is drawn only when MElev is above the pond bottom.
        If MElev - Ele(0, PNo) > 0 Then
            ' j is reset to k because the barrel loop above may have left it at another value.
            j = k
            ' A new brush is created for each water surface drawing, so its opacity and colour are
            ' independent of br.
            WaterBrush = New SolidColorBrush(System.Windows.Media.Color.FromRgb(37, 141, 218))
            FlowDepth = MElev - Ele(0, PNo)
            ' Y is not declared in this method. Here it takes the selected period IdfIndex, which
            ' the legend label below reads again.
            Y = IdfIndex
            ' The water outline and the weir flow shading are drawn only for an active period. The
            ' legend swatch and label below are added whenever the water is above the bottom.
            If ActiveP(Y) Then
                ProfileCentroid = 0
                Bar1 = New System.Windows.Shapes.Path
                ' At 45% opacity, the contour rings and weir outline underneath stay visible
                ' through the water.
                Bar1.Opacity = 0.45
                Bar1.Stroke = WaterBrush
                Bar1.StrokeThickness = 0
                Bar1.Fill = WaterBrush
                sData = ""

                ' The water outline follows the same square or trapezoid model as the rings. The
                ' contour branch converts area back to a side length.
                Select Case j
                    Case 0
                        ' The area is interpolated and then squared back to a side length. For
                        ' example, areas 1600 and 2500 halfway give 2050, a side of about 45.3. A
                        ' depth above every stage keeps the earlier D.
                        For X = 1 To Grows
                            If Stg(j, X, PNo) >= FlowDepth Then
                                Xb = FlowDepth - Stg(j, X - 1, PNo)
                                Ma = Stg(j, X, PNo) - Stg(j, X - 1, PNo)
                                Mb = Cnt(j, X - 1, PNo)
                                Slope = Cnt(j, X, PNo)
                                Ab = Mb + Xb * (Slope - Mb) / Ma
                                ' The square root turns the interpolated area into the side of an
                                ' equal-area square, as was done for the rings.
                                D = Math.Sqrt(Ab)
                                Exit For
                            End If
                        Next X
                        ' ProfileCentroid, the half-width of the water surface, becomes the inner
                        ' y edge of the weir flow shading.
                        ProfileCentroid = D * 0.5

                        ' The water outline uses the same rounded-rectangle path as the rings,
                        ' with side D in both directions.
                        X1 = XCanvasPlPr(BaseX - D * 0.5 + BlkW)
                        Y1 = YCanvasPlPr(YC0 - D * 0.5)
                        sData = " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                        XC11 = XCanvasPlPr(BaseX - D * 0.5)
                        YC11 = Y1
                        X2 = XC11
                        Y2 = YCanvasPlPr(YC0 - D * 0.5 + BlkW)
                        sData = sData & " Q " & XC11.ToString(CultureInfo.InvariantCulture) & "," & YC11.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                        Y2 = YCanvasPlPr(YC0 + D * 0.5 - BlkW)
                        sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                        YC11 = YCanvasPlPr(YC0 + D * 0.5)
                        XC11 = XCanvasPlPr(BaseX - D * 0.5)
                        Y2 = YCanvasPlPr(YC0 + D * 0.5)
                        X2 = XCanvasPlPr(BaseX - D * 0.5 + BlkW)
                        sData = sData & " Q " & XC11.ToString(CultureInfo.InvariantCulture) & "," & YC11.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                        'Bottom Half
                        X2 = XCanvasPlPr(BaseX + D * 0.5 - BlkW)
                        Y2 = YCanvasPlPr(YC0 + D * 0.5)
                        sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                        XC22 = XCanvasPlPr(BaseX + D * 0.5)
                        YC22 = YCanvasPlPr(YC0 + D * 0.5)
                        X2 = XCanvasPlPr(BaseX + D * 0.5)
                        Y2 = YCanvasPlPr(YC0 + D * 0.5 - BlkW)
                        sData = sData & " Q " & XC22.ToString(CultureInfo.InvariantCulture) & "," & YC22.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                        Y2 = YCanvasPlPr(YC0 - D * 0.5 + BlkW)
                        sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                        XC22 = XCanvasPlPr(BaseX + D * 0.5)
                        YC22 = YCanvasPlPr(YC0 - D * 0.5)
                        X2 = XCanvasPlPr(BaseX + D * 0.5 - BlkW)
                        Y2 = YCanvasPlPr(YC0 - D * 0.5)
                        sData = sData & " Q " & XC22.ToString(CultureInfo.InvariantCulture) & "," & YC22.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                        sData = sData & " L " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                    ' For a trapezoid, the water size comes directly from the flow depth instead
                    ' of from an interpolation.
                    Case 1
                        ' W2 is the length along x and L2 the width along y. For example, length
                        ' 100, flow depth 2 and side slope 3 give W2 = 112.
                        Dim W2 As Single = BtmLength(PNo) + 2 * FlowDepth * BtmSS(PNo)
                        Dim L2 As Single = BtmWidth(PNo) + 2 * FlowDepth * BtmSS(PNo)
                        ProfileCentroid = L2 * 0.5

                        X1 = XCanvasPlPr(BaseX - W2 * 0.5 + BlkW)
                        Y1 = YCanvasPlPr(YC0 - L2 * 0.5)
                        sData = " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                        XC11 = XCanvasPlPr(BaseX - W2 * 0.5)
                        YC11 = Y1
                        X2 = XC11
                        Y2 = YCanvasPlPr(YC0 - L2 * 0.5 + BlkW)
                        sData = sData & " Q " & XC11.ToString(CultureInfo.InvariantCulture) & "," & YC11.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                        Y2 = YCanvasPlPr(YC0 + L2 * 0.5 - BlkW)
                        sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                        YC11 = YCanvasPlPr(YC0 + L2 * 0.5)
                        XC11 = XCanvasPlPr(BaseX - W2 * 0.5)
                        Y2 = YCanvasPlPr(YC0 + L2 * 0.5)
                        X2 = XCanvasPlPr(BaseX - W2 * 0.5 + BlkW)
                        sData = sData & " Q " & XC11.ToString(CultureInfo.InvariantCulture) & "," & YC11.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                        'Bottom Half
                        X2 = XCanvasPlPr(BaseX + W2 * 0.5 - BlkW)
                        Y2 = YCanvasPlPr(YC0 + L2 * 0.5)
                        sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                        XC22 = XCanvasPlPr(BaseX + W2 * 0.5)
                        YC22 = YCanvasPlPr(YC0 + L2 * 0.5)
                        X2 = XCanvasPlPr(BaseX + W2 * 0.5)
                        Y2 = YCanvasPlPr(YC0 + L2 * 0.5 - BlkW)
                        sData = sData & " Q " & XC22.ToString(CultureInfo.InvariantCulture) & "," & YC22.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                        Y2 = YCanvasPlPr(YC0 - L2 * 0.5 + BlkW)
                        sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                        XC22 = XCanvasPlPr(BaseX + W2 * 0.5)
                        YC22 = YCanvasPlPr(YC0 - L2 * 0.5)
                        X2 = XCanvasPlPr(BaseX + W2 * 0.5 - BlkW)
                        Y2 = YCanvasPlPr(YC0 - L2 * 0.5)
                        sData = sData & " Q " & XC22.ToString(CultureInfo.InvariantCulture) & "," & YC22.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                        sData = sData & " L " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                End Select
                ' The water fill is added after the rings and the weir, so it lies on top of them.
                Bar1.Data = Geometry.Parse(sData)
                CanvasPlPr.Children.Add(Bar1)
                '------------- Culverts and Weir Profiles and get max heights ------------
                For OutNo = 2 To MaxOutlets
                    '---------- Weir Profiles ------------------------------
                    'Top
                    If ActiveWeir(OutNo, PNo) And WSL(OutNo, PNo) > 0 And Not WSM(OutNo, PNo) And MElev > WSEL(OutNo, PNo) And WeirSetsDefined > 0 Then
                        ' The flow shading uses the same colour and opacity as the water surface.
                        ' Only the first qualifying outlet is shaded, because the loop exits after
                        ' drawing.
                        Dim ActiveWeirLine As New System.Windows.Shapes.Path
                        ActiveWeirLine.Opacity = 0.45
                        ActiveWeirLine.Stroke = WaterBrush
                        ActiveWeirLine.StrokeThickness = 0
                        ActiveWeirLine.Fill = WaterBrush
                        sData = ""
                        ' Each type rebuilds points 0 to 3 in place. The band runs from the water
                        ' surface half-width ProfileCentroid to the pond edge WsArea2, which
                        ' replaces the crest-based outline values.
                        Select Case WType(OutNo, PNo)
                            Case "Rectangular"
                                ' The rectangular band is the full crest length WSL, from the
                                ' water edge out to the pond edge.
                                WeirCoords(OutNo, 0) = WSL(OutNo, PNo) * -0.5
                                ' ProfileCentroid was set by the water outline above. The shading
                                ' therefore starts exactly at the water's edge.
                                Area2(OutNo, 0) = ProfileCentroid
                                WeirCoords(OutNo, 1) = WeirCoords(OutNo, 0)
                                Area2(OutNo, 1) = WsArea2
                                WeirCoords(OutNo, 2) = WeirCoords(OutNo, 1) + WSL(OutNo, PNo)
                                Area2(OutNo, 2) = WsArea2
                                WeirCoords(OutNo, 3) = WeirCoords(OutNo, 2)
                                Area2(OutNo, 3) = Area2(OutNo, 0)
                                sData = " M " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 0)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 0)).ToString(CultureInfo.InvariantCulture)
                                For X = 1 To WeirSetsDefined
                                    sData = sData & " L " & XCanvasPlPr(BaseX + WeirCoords(OutNo, X)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, X)).ToString(CultureInfo.InvariantCulture)
                                Next X
                                sData = sData & " L " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 0)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 0)).ToString(CultureInfo.InvariantCulture)
                            Case "Broad Crested", "Cipoletti"
                                ' The side widening here uses the actual head MElev − WSEL instead
                                ' of the head to the top of the pond.
                                Z = MElev - WSEL(OutNo, PNo)
                                If WType(OutNo, PNo) = "Broad Crested" Then
                                    Z = Z * WSEX(OutNo, PNo)
                                ElseIf WType(OutNo, PNo) = "Cipoletti" Then
                                    Z = Z * 0.25
                                End If
                                ' For example, WSL 10, a head of 1 and a Cipoletti weir give Z
                                ' 0.25, so the band spans -5.25 to 5.25 at both the water and pond
                                ' edges.
                                WeirCoords(OutNo, 0) = WSL(OutNo, PNo) * -0.5 - Z
                                Area2(OutNo, 0) = ProfileCentroid
                                WeirCoords(OutNo, 1) = WeirCoords(OutNo, 0)
                                Area2(OutNo, 1) = WsArea2
                                ' Points 2 and 3 mirror points 0 and 1, so the band is a rectangle
                                ' rather than the flared outline drawn earlier.
                                WeirCoords(OutNo, 2) = WSL(OutNo, PNo) * 0.5 + Z
                                Area2(OutNo, 2) = WsArea2
                                WeirCoords(OutNo, 3) = WeirCoords(OutNo, 2)
                                Area2(OutNo, 3) = Area2(OutNo, 0)
                                sData = " M " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 0)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 0)).ToString(CultureInfo.InvariantCulture)
                                For X = 1 To WeirSetsDefined
                                    sData = sData & " L " & XCanvasPlPr(BaseX + WeirCoords(OutNo, X)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, X)).ToString(CultureInfo.InvariantCulture)
                                Next X
                                sData = sData & " L " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 0)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 0)).ToString(CultureInfo.InvariantCulture)
                            Case "Compound"
                                ' Above WSELUp the full compound width flows. Below it, only the
                                ' centre section of width WSEX flows.
                                If MElev > WSELUp(OutNo, PNo) Then
                                    ' The full-width band matches the outer outline, from -WSL/2
                                    ' to +WSL/2.
                                    WeirCoords(OutNo, 0) = WSL(OutNo, PNo) * -0.5
                                    Area2(OutNo, 0) = ProfileCentroid
                                    WeirCoords(OutNo, 1) = WeirCoords(OutNo, 0)
                                    Area2(OutNo, 1) = WsArea2
                                    WeirCoords(OutNo, 2) = WeirCoords(OutNo, 1) + WSL(OutNo, PNo)
                                    Area2(OutNo, 2) = WsArea2
                                    WeirCoords(OutNo, 3) = WeirCoords(OutNo, 2)
                                    Area2(OutNo, 3) = Area2(OutNo, 0)
                                Else
                                    ' The narrow band is centred on BaseX and is WSEX wide,
                                    ' matching the centre section only.
                                    WeirCoords(OutNo, 0) = WSEX(OutNo, PNo) * -0.5
                                    Area2(OutNo, 0) = ProfileCentroid
                                    WeirCoords(OutNo, 1) = WeirCoords(OutNo, 0)
                                    Area2(OutNo, 1) = WsArea2
                                    WeirCoords(OutNo, 2) = WeirCoords(OutNo, 1) + WSEX(OutNo, PNo)
                                    Area2(OutNo, 2) = WsArea2
                                    WeirCoords(OutNo, 3) = WeirCoords(OutNo, 2)
                                    Area2(OutNo, 3) = Area2(OutNo, 0)
                                End If
                                sData = " M " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 0)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 0)).ToString(CultureInfo.InvariantCulture)
                                ' A fixed four points are joined here, independent of
                                ' WeirSetsDefined.
                                For X = 1 To 3
                                    sData = sData & " L " & XCanvasPlPr(BaseX + WeirCoords(OutNo, X)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, X)).ToString(CultureInfo.InvariantCulture)
                                Next X
                                sData = sData & " L " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 0)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 0)).ToString(CultureInfo.InvariantCulture)
                            Case "V-notch"
                                ' The angle conversion repeats the outline's. WSL is halved and
                                ' turned into radians before the tangent is taken.
                                Dim Angle As Double = WSL(OutNo, PNo) * 0.5 * 2 * Math.PI / 360.0
                                ' The notch width at the actual head is shaded as a rectangle from
                                ' the water edge to the pond edge.
                                Dim Length As Single = (MElev - WSEL(OutNo, PNo)) * Math.Tan(Angle)
                                ' For example, a 90° notch and a head of 1.5 give tan 45° = 1, so
                                ' the band spans ±1.5 from BaseX.
                                WeirCoords(OutNo, 0) = 0 - Length
                                Area2(OutNo, 0) = ProfileCentroid
                                WeirCoords(OutNo, 1) = 0 - Length
                                Area2(OutNo, 1) = WsArea2
                                WeirCoords(OutNo, 2) = 0 + Length
                                Area2(OutNo, 2) = WsArea2
                                WeirCoords(OutNo, 3) = 0 + Length
                                Area2(OutNo, 3) = ProfileCentroid
                                sData = " M " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 0)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 0)).ToString(CultureInfo.InvariantCulture)
                                For X = 1 To 3
                                    sData = sData & " L " & XCanvasPlPr(BaseX + WeirCoords(OutNo, X)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, X)).ToString(CultureInfo.InvariantCulture)
                                Next X
                                sData = sData & " L " & XCanvasPlPr(BaseX + WeirCoords(OutNo, 0)).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(YC0 + Area2(OutNo, 0)).ToString(CultureInfo.InvariantCulture)
                        End Select
                        ' The band is added after the water fill, so the two overlapping
                        ' translucent shapes look darker where they meet.
                        ActiveWeirLine.Data = Geometry.Parse(sData)
                        CanvasPlPr.Children.Add(ActiveWeirLine)
                        ' Leaving after the first shaded outlet matches the outline search, which
                        ' also outlines only one weir.
                        Exit For
                    End If
                Next OutNo
                '------------------------------------------------------
            End If
            'Hydraulic Grade Line
            BarBottom = New System.Windows.Shapes.Path
            ' This swatch is the legend key for the water surface, placed on the bottom strip of
            ' the canvas.
            BarBottom.Opacity = 0.45
            BarBottom.Stroke = WaterBrush
            ' A 10 px stroke gives the short horizontal line a bar-like thickness.
            BarBottom.StrokeThickness = 10
            BarBottom.Fill = WaterBrush
            ' The swatch starts 1% of the canvas width left of the grid's left edge, plus whatever
            ' width earlier legend entries used.
            X1 = XCanvasPlPr(XBase) - 0.01 * CanvasPlPr.Width + BarLeft0
            ' All legend entries share one row at 92% of the canvas height.
            Y1 = CanvasPlPr.Height * 0.92
            ' Each swatch is 20 px long, and its label starts 5 px after it.
            X2 = X1 + 20
            sData = " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
            sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
            BarBottom.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(BarBottom)

            'Profile Label
            Lbl = New Label
            ' The label reads as the return period of the selected event followed by the peak
            ' water surface elevation.
            Lbl.Content = GetReturnPeriod(Y) & "-yr W.S. @ " & Format(MElev, UnitFormat)
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial italic")
            Lbl.FontSize = 12
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = Lbl.DesiredSize
            ' X2 is the swatch's right end, so the label starts 5 px past it.
            X1 = X2 + 5
            ' The next entry moves right by the label width plus 20 for the swatch, 5 for the gap
            ' and 12 of spacing. For example, a 150 px label advances BaseLeft0 by 187.
            BarLeft0 = BarLeft0 + LabelSize.Width + 20 + 5 + 12
            Canvas.SetLeft(Lbl, X1)
            Canvas.SetTop(Lbl, Y1 - LabelSize.Height * 0.5)
            CanvasPlPr.Children.Add(Lbl)
        End If

        '------  Flood Freq Labels
        If EDLinesCheck.IsChecked And TopStor > 0 Then
            ' Levels are checked from 4 down to 1, so their legend entries run left to right in
            ' that descending order after the water surface entry.
            For Y = 4 To 1 Step -1
                ' GLElev is used as a depth above the bottom, in the same way as FlowDepth.
                Dim GLElev As Single = PondCalcs.GetFSPStage(FSpVol(Y, PNo), PNo)
                ' A level is drawn only with a positive volume and a stage above the bottom.
                ' Skipped levels leave no legend gap because BarLeft0 only grows when a level is
                ' drawn.
                If FSpVol(Y, PNo) > 0 And GLElev > 0 Then
                    ' j is reset here because each branch below selects on it and uses it as the
                    ' Stg and Cnt column.
                    j = k
                    Dim Item4 As New SolidColorBrush
                    ' Only even entries of HGLColors are used, at indexes 8, 6, 4 and 2 for levels
                    ' 4 to 1.
                    Item4 = HGLColors(Y * 2)
                    Bar1 = New System.Windows.Shapes.Path
                    ' At 30% opacity, these outlines are fainter than the 45% water surface, so
                    ' overlapping levels stay distinguishable.
                    Bar1.Opacity = 0.3
                    Bar1.Stroke = Item4
                    Bar1.StrokeThickness = 1
                    Bar1.Fill = Item4
                    ' The tooltip repeats the legend text, with the volume unit in brackets.
                    Bar1.ToolTip = FSpDescr(Y, PNo) & " @ " & Format(FSpVol(Y, PNo), "#,##0") & " (" & UnitVol & ")"
                    sData = ""

                    ' The level outline is built in the same way as the water surface, with GLElev
                    ' in place of FlowDepth.
                    Select Case j
                        Case 0
                            ' The interpolation is the same as the water surface's. A stage above
                            ' every row leaves D at its last value.
                            For X = 1 To Grows
                                If Stg(j, X, PNo) >= GLElev Then
                                    Xb = GLElev - Stg(j, X - 1, PNo)
                                    Ma = Stg(j, X, PNo) - Stg(j, X - 1, PNo)
                                    Mb = Cnt(j, X - 1, PNo)
                                    Slope = Cnt(j, X, PNo)
                                    Ab = Mb + Xb * (Slope - Mb) / Ma
                                    ' D becomes the side of an equal-area square at the level's
                                    ' stage.
                                    D = Math.Sqrt(Ab)
                                    Exit For
                                End If
                            Next X
                            ' The same rounded-rectangle path is used again, now with side D in
                            ' both directions.
                            X1 = XCanvasPlPr(BaseX - D * 0.5 + BlkW)
                            Y1 = YCanvasPlPr(YC0 - D * 0.5)
                            sData = " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                            XC11 = XCanvasPlPr(BaseX - D * 0.5)
                            YC11 = Y1
                            X2 = XC11
                            Y2 = YCanvasPlPr(YC0 - D * 0.5 + BlkW)
                            sData = sData & " Q " & XC11.ToString(CultureInfo.InvariantCulture) & "," & YC11.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                            Y2 = YCanvasPlPr(YC0 + D * 0.5 - BlkW)
                            sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                            YC11 = YCanvasPlPr(YC0 + D * 0.5)
                            XC11 = XCanvasPlPr(BaseX - D * 0.5)
                            Y2 = YCanvasPlPr(YC0 + D * 0.5)
                            X2 = XCanvasPlPr(BaseX - D * 0.5 + BlkW)
                            sData = sData & " Q " & XC11.ToString(CultureInfo.InvariantCulture) & "," & YC11.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                            'Bottom Half
                            X2 = XCanvasPlPr(BaseX + D * 0.5 - BlkW)
                            Y2 = YCanvasPlPr(YC0 + D * 0.5)
                            sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                            XC22 = XCanvasPlPr(BaseX + D * 0.5)
                            YC22 = YCanvasPlPr(YC0 + D * 0.5)
                            X2 = XCanvasPlPr(BaseX + D * 0.5)
                            Y2 = YCanvasPlPr(YC0 + D * 0.5 - BlkW)
                            sData = sData & " Q " & XC22.ToString(CultureInfo.InvariantCulture) & "," & YC22.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                            Y2 = YCanvasPlPr(YC0 - D * 0.5 + BlkW)
                            sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                            XC22 = XCanvasPlPr(BaseX + D * 0.5)
                            YC22 = YCanvasPlPr(YC0 - D * 0.5)
                            X2 = XCanvasPlPr(BaseX + D * 0.5 - BlkW)
                            Y2 = YCanvasPlPr(YC0 - D * 0.5)
                            sData = sData & " Q " & XC22.ToString(CultureInfo.InvariantCulture) & "," & YC22.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                            sData = sData & " L " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                        ' The trapezoid branch uses the side-slope formula at depth GLElev, with
                        ' no interpolation.
                        Case 1
                            ' The trapezoid sizes here use GLElev as the depth.
                            Dim W2 As Single = BtmLength(PNo) + 2 * GLElev * BtmSS(PNo)
                            Dim L2 As Single = BtmWidth(PNo) + 2 * GLElev * BtmSS(PNo)
                            X1 = XCanvasPlPr(BaseX - W2 * 0.5 + BlkW)
                            Y1 = YCanvasPlPr(YC0 - L2 * 0.5)
                            sData = " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                            XC11 = XCanvasPlPr(BaseX - W2 * 0.5)
                            YC11 = Y1
                            X2 = XC11
                            Y2 = YCanvasPlPr(YC0 - L2 * 0.5 + BlkW)
                            sData = sData & " Q " & XC11.ToString(CultureInfo.InvariantCulture) & "," & YC11.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                            Y2 = YCanvasPlPr(YC0 + L2 * 0.5 - BlkW)
                            sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                            YC11 = YCanvasPlPr(YC0 + L2 * 0.5)
                            XC11 = XCanvasPlPr(BaseX - W2 * 0.5)
                            Y2 = YCanvasPlPr(YC0 + L2 * 0.5)
                            X2 = XCanvasPlPr(BaseX - W2 * 0.5 + BlkW)
                            sData = sData & " Q " & XC11.ToString(CultureInfo.InvariantCulture) & "," & YC11.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                            'Bottom Half
                            X2 = XCanvasPlPr(BaseX + W2 * 0.5 - BlkW)
                            Y2 = YCanvasPlPr(YC0 + L2 * 0.5)
                            sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                            XC22 = XCanvasPlPr(BaseX + W2 * 0.5)
                            YC22 = YCanvasPlPr(YC0 + L2 * 0.5)
                            X2 = XCanvasPlPr(BaseX + W2 * 0.5)
                            Y2 = YCanvasPlPr(YC0 + L2 * 0.5 - BlkW)
                            sData = sData & " Q " & XC22.ToString(CultureInfo.InvariantCulture) & "," & YC22.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                            Y2 = YCanvasPlPr(YC0 - L2 * 0.5 + BlkW)
                            sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                            XC22 = XCanvasPlPr(BaseX + W2 * 0.5)
                            YC22 = YCanvasPlPr(YC0 - L2 * 0.5)
                            X2 = XCanvasPlPr(BaseX + W2 * 0.5 - BlkW)
                            Y2 = YCanvasPlPr(YC0 - L2 * 0.5)
                            sData = sData & " Q " & XC22.ToString(CultureInfo.InvariantCulture) & "," & YC22.ToString(CultureInfo.InvariantCulture) & "," & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
                            sData = sData & " L " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                    End Select
                    ' Each level is a filled, outlined shape added after the water surface, so it
                    ' sits above it.
                    Bar1.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(Bar1)
                    '-----------------------------------------------------------------

                    'Hydraulic Grade Line
                    BarBottom = New System.Windows.Shapes.Path
                    ' The level's swatch uses the same colour and 30% opacity as its outline.
                    BarBottom.Opacity = 0.3
                    BarBottom.Stroke = Item4
                    BarBottom.StrokeThickness = 10
                    BarBottom.Fill = Item4
                    ' BarLeft0 already includes every entry drawn so far, so this swatch continues
                    ' the same row.
                    X1 = XCanvasPlPr(XBase) - 0.01 * CanvasPlPr.Width + BarLeft0
                    Y1 = CanvasPlPr.Height * 0.92
                    X2 = X1 + 20
                    sData = " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                    sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                    BarBottom.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(BarBottom)

                    'Profile Label
                    Lbl = New Label
                    ' The legend text shows the level's description and its volume in whole units
                    ' with thousands separators.
                    Lbl.Content = FSpDescr(Y, PNo) & " @ " & Format(FSpVol(Y, PNo), "#,##0") & " " & UnitVol
                    Lbl.Foreground = Brushes.Black
                    Lbl.FontFamily = New FontFamily("Arial italic")
                    Lbl.FontSize = 12
                    Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    LabelSize = Lbl.DesiredSize
                    X1 = X2 + 5
                    ' The same 20 + 5 + 12 spacing as the water entry keeps the legend gaps even.
                    BarLeft0 = BarLeft0 + LabelSize.Width + 20 + 5 + 12
                    Canvas.SetLeft(Lbl, X1)
                    Canvas.SetTop(Lbl, Y1 - LabelSize.Height * 0.5)
                    CanvasPlPr.Children.Add(Lbl)
                End If
            Next Y
        End If

        '-------------------- Riser  ------------------------------------------------------------
        'Mod 12/18/11
        If CircularWeirYN Then
            ' The riser's size and crest come from outlet 1, the same outlet that set
            ' CircularWeirYN.
            OutNo = 1

            ' A circular riser's WSL is its perimeter, so 12.57 gives a diameter of 4. A box's WSL
            ' is the perimeter of a square, so the side is WSL / 4. A sloped riser uses WSEX for
            ' its length and WSL for its width. ClearanceReq is the wall thickness.
            Select Case RiserShape(PNo)
                ' Only the shapes "Circular", "Box" and "Sloped" are sized. Any other RiserShape
                ' leaves RiserDiam, PipeTop and ClearanceReq at 0, and the drawing cases below
                ' also skip it.
                Case "Circular"
                    ' A circular riser wall is 0.333 ft and a box wall 0.5 ft, both scaled by
                    ' SIFeetFactor. A sloped riser has no wall, so its inner and outer rectangles
                    ' coincide.
                    ClearanceReq = 0.333 * SIFeetFactor
                    RiserDiam = WSL(OutNo, PNo) / Math.PI
                    PipeTop = RiserDiam
                ' For example, a box WSL of 16 gives a 4-unit side, which is used for both PipeTop
                ' and RiserDiam.
                Case "Box"
                    ClearanceReq = 0.5 * SIFeetFactor
                    RiserDiam = WSL(OutNo, PNo) * 0.25
                    PipeTop = RiserDiam
                Case "Sloped"
                    ' For a sloped riser, PipeTop is its length along x and RiserDiam its width
                    ' along y, so it can be drawn as a non-square rectangle.
                    PipeTop = WSEX(OutNo, PNo)
                    RiserDiam = WSL(OutNo, PNo)
                    ClearanceReq = 0
            End Select

            ' Box and sloped risers are rectangles drawn as paths. Circular risers are ellipses
            ' sized from their x span.
            Select Case RiserShape(PNo)
                Case "Box", "Sloped"
                    ' RiserTypeCoords keeps the outer rectangle's path text for the peak-water
                    ' fill of a box riser.
                    Dim RiserTypeCoords As String = ""
                    Dim Riser2 As New System.Windows.Shapes.Path
                    Riser2.StrokeThickness = 2
                    Riser2.Fill = Brushes.WhiteSmoke
                    Riser2.Stroke = Brushes.Gray
                    ' The outer box includes the wall and extends left from the culvert start, so
                    ' the riser's right face meets the pipe.
                    Y1 = YC0 + RiserDiam * 0.5 + ClearanceReq
                    ' The outer rectangle extends ClearanceReq beyond the inner one on each side
                    ' in y.
                    Y2 = YC0 - RiserDiam * 0.5 - ClearanceReq
                    ' In x, the outer rectangle starts PipeTop plus two wall thicknesses before
                    ' the pipe start. For example, WeirLength 22, PipeTop 4 and wall 0.5 give
                    ' BaseX + 17 to BaseX + 22.
                    X1 = BaseX + WeirLength - PipeTop - ClearanceReq * 2
                    X2 = BaseX + WeirLength
                    sData = " M " & XCanvasPlPr(X1).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(Y1).ToString(CultureInfo.InvariantCulture)
                    sData = sData & " L " & XCanvasPlPr(X2).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(Y1).ToString(CultureInfo.InvariantCulture)
                    sData = sData & " L " & XCanvasPlPr(X2).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(Y2).ToString(CultureInfo.InvariantCulture)
                    sData = sData & " L " & XCanvasPlPr(X1).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(Y2).ToString(CultureInfo.InvariantCulture)
                    sData = sData & " L " & XCanvasPlPr(X1).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(Y1).ToString(CultureInfo.InvariantCulture)
                    ' The outer outline is kept so the water fill below can reuse it.
                    RiserTypeCoords = sData
                    ' The outer rectangle is filled WhiteSmoke, so the wall band shows between it
                    ' and the white inner rectangle.
                    Riser2.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(Riser2)
                    'Inside - HOLLOW RISER
                    Riser2 = New System.Windows.Shapes.Path
                    ' Only the inner rectangle carries the name, tooltip and hand cursor.
                    Riser2.Name = "Riser"
                    Riser2.Cursor = Cursors.Hand
                    Riser2.ToolTip = WType(OutNo, PNo) & " Structure"
                    Riser2.StrokeThickness = 2
                    Riser2.Fill = Brushes.White
                    Riser2.Stroke = Brushes.Gray
                    ' The inner rectangle is exactly RiserDiam tall, the opening without the
                    ' walls.
                    Y1 = YC0 + RiserDiam * 0.5
                    Y2 = YC0 - RiserDiam * 0.5
                    ' In x, it is inset by one wall thickness from each end of the outer
                    ' rectangle, so its width is exactly PipeTop.
                    X1 = BaseX + WeirLength - PipeTop - ClearanceReq
                    X2 = BaseX + WeirLength - ClearanceReq
                    sData = " M " & XCanvasPlPr(X1).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(Y1).ToString(CultureInfo.InvariantCulture)
                    sData = sData & " L " & XCanvasPlPr(X2).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(Y1).ToString(CultureInfo.InvariantCulture)
                    sData = sData & " L " & XCanvasPlPr(X2).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(Y2).ToString(CultureInfo.InvariantCulture)
                    sData = sData & " L " & XCanvasPlPr(X1).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(Y2).ToString(CultureInfo.InvariantCulture)
                    sData = sData & " L " & XCanvasPlPr(X1).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(Y1).ToString(CultureInfo.InvariantCulture)
                    Riser2.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(Riser2)
                    'Max Riser(s)
                    X = IdfIndex
                    ' The peak fill needs a positive maximum riser value for this hydrograph and
                    ' period, and the period must be active.
                    If MaxRiser(HydNo, X) > 0 And ActiveP(X) Then
                        ' The fill is a new Path, which is added only if the elevation test below
                        ' passes.
                        Dim RiserPath2 As New System.Windows.Shapes.Path
                        RiserPath2.ToolTip = GetReturnPeriod(X) & "-yr ws"
                        RiserPath2.IsHitTestVisible = True
                        RiserPath2.Fill = br
                        ' The opacity is set on br rather than on the path, so it applies to every
                        ' shape painted with br.
                        br.Opacity = 0.45
                        ' This is an equality test, so the riser is filled only when MElev is the
                        ' stored peak for this period and lies above the crest.
                        If MElev = Mel(HydNo, X) And MElev > WSEL(1, PNo) Then
                            ' A sloped riser fills only part of its length, in proportion to the
                            ' head. Box risers fill their whole outer rectangle.
                            If RiserShape(PNo) = "Sloped" Then
                                ' TotalDepth is the height between the riser's lower and upper
                                ' crests, WSEL and WSELUp of outlet 1.
                                Dim TotalDepth As Single = WSELUp(1, PNo) - WSEL(1, PNo)
                                Dim NewWidth As Single
                                ' A zero or negative height would make the ratio meaningless, so
                                ' it falls through to the full width.
                                If TotalDepth > 0 Then
                                    ' The fill width scales PipeTop by head over the sloped
                                    ' height. For example, a head of 0.5 over 2 with PipeTop 8
                                    ' gives 2. A height of zero or less fills the full width.
                                    NewWidth = (Mel(HydNo, X) - WSEL(1, PNo)) * PipeTop / TotalDepth
                                Else
                                    ' Without a usable height, the fill covers the whole riser
                                    ' length PipeTop.
                                    NewWidth = PipeTop
                                End If
                                ' The fill uses the outer rectangle's y extent. For a sloped riser
                                ' ClearanceReq is 0, so this equals the riser width.
                                Y1 = YC0 + RiserDiam * 0.5 + ClearanceReq
                                Y2 = YC0 - RiserDiam * 0.5 - ClearanceReq
                                X1 = BaseX + WeirLength - PipeTop - ClearanceReq * 2
                                ' The fill grows from the riser's far end toward the pipe start as
                                ' the head rises.
                                X2 = X1 + NewWidth

                                ' The stored outline is overwritten with the partial rectangle
                                ' just before it is used.
                                RiserTypeCoords = " M " & XCanvasPlPr(X1).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(Y1).ToString(CultureInfo.InvariantCulture)
                                RiserTypeCoords = RiserTypeCoords & " L " & XCanvasPlPr(X2).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(Y1).ToString(CultureInfo.InvariantCulture)
                                RiserTypeCoords = RiserTypeCoords & " L " & XCanvasPlPr(X2).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(Y2).ToString(CultureInfo.InvariantCulture)
                                RiserTypeCoords = RiserTypeCoords & " L " & XCanvasPlPr(X1).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(Y2).ToString(CultureInfo.InvariantCulture)
                                RiserTypeCoords = RiserTypeCoords & " L " & XCanvasPlPr(X1).ToString(CultureInfo.InvariantCulture) & "," & YCanvasPlPr(Y1).ToString(CultureInfo.InvariantCulture)
                                RiserPath2.Data = Geometry.Parse(RiserTypeCoords)
                                CanvasPlPr.Children.Add(RiserPath2)
                            Else
                                ' A box riser reuses the outer rectangle's path text, so the water
                                ' covers both the walls and the opening.
                                RiserPath2.Data = Geometry.Parse(RiserTypeCoords)
                                CanvasPlPr.Children.Add(RiserPath2)
                            End If
                        End If
                    End If

                ' Circular risers use two ellipses, an outer WhiteSmoke disc for the wall and an
                ' inner white disc for the opening.
                Case "Circular"
                    'Outer circle line
                    Dim Riser2 As New Ellipse
                    ' Both discs carry the name "Riser", a tooltip and a hand cursor.
                    Riser2.Name = "Riser"
                    Riser2.Cursor = Cursors.Hand
                    Riser2.ToolTip = WType(OutNo, PNo) & " Structure"
                    Riser2.IsHitTestVisible = True
                    Riser2.StrokeThickness = 2
                    Riser2.Fill = Brushes.WhiteSmoke
                    Riser2.Stroke = Brushes.Gray

                    ' Y1 gives the top position. Y2 is computed but not used for the size, because
                    ' the height copies the width.
                    Y1 = YCanvasPlPr(YC0 + RiserDiam * 0.5 + ClearanceReq)
                    Y2 = YCanvasPlPr(YC0 - RiserDiam * 0.5 - ClearanceReq)
                    ' The outer disc starts PipeTop plus two wall thicknesses before the pipe
                    ' start and ends at the pipe start, as the box does.
                    X1 = XCanvasPlPr(BaseX + WeirLength - PipeTop - ClearanceReq * 2)
                    X2 = XCanvasPlPr(BaseX + WeirLength)
                    ' The diameter in pixels comes from the x span alone, so the disc stays round
                    ' even if the x and y scales differ.
                    Riser2.Width = X2 - X1
                    ' Height copies Width so the riser always draws as a circle.
                    Riser2.Height = Riser2.Width
                    ' Canvas.SetLeft and SetTop place the ellipse's bounding box, whose corner is
                    ' the computed X1 and Y1.
                    Canvas.SetLeft(Riser2, X1)
                    Canvas.SetTop(Riser2, Y1)
                    CanvasPlPr.Children.Add(Riser2)

                    'Inner circle line - HOLLOW CIRCULAR RISER
                    Riser2 = New Ellipse
                    ' The inner disc is inset by ClearanceReq on each side, leaving a ring of wall
                    ' width between the two outlines.
                    Riser2.Name = "Riser"
                    Riser2.Cursor = Cursors.Hand
                    Riser2.ToolTip = WType(OutNo, PNo) & " Structure"
                    Riser2.StrokeThickness = 2
                    Riser2.Fill = Brushes.White
                    Riser2.Stroke = Brushes.Gray
                    ' As for the outer disc, only Y1 places the inner disc. Its size comes from
                    ' the x span.
                    Y1 = YCanvasPlPr(YC0 + RiserDiam * 0.5)
                    Y2 = YCanvasPlPr(YC0 - RiserDiam * 0.5)
                    ' The inner disc spans exactly PipeTop in x, the riser diameter.
                    X1 = XCanvasPlPr(BaseX + WeirLength - PipeTop - ClearanceReq)
                    X2 = XCanvasPlPr(BaseX + WeirLength - ClearanceReq)
                    Riser2.Width = X2 - X1
                    Riser2.Height = Riser2.Width
                    Canvas.SetLeft(Riser2, X1)
                    Canvas.SetTop(Riser2, Y1)
                    CanvasPlPr.Children.Add(Riser2)

                    ' X again takes the selected period, which the tests and tooltip below use.
                    X = IdfIndex
                    ' The test matches the box case: a positive maximum riser value and an active
                    ' period.
                    If MaxRiser(HydNo, X) > 0 And ActiveP(X) Then
                        Dim RiserPath2 As New Ellipse
                        RiserPath2.ToolTip = GetReturnPeriod(X) & "-yr ws"
                        RiserPath2.IsHitTestVisible = True
                        RiserPath2.Fill = br
                        br.Opacity = 0.45
                        ' The same exact-peak and above-crest test as the box case decides whether
                        ' the water disc is shown.
                        If MElev = Mel(HydNo, X) And MElev > WSEL(1, PNo) Then
                            ' The water disc has the outer disc's size and position, so it covers
                            ' the wall as well as the opening.
                            Y1 = YCanvasPlPr(YC0 + RiserDiam * 0.5 + ClearanceReq)
                            Y2 = YCanvasPlPr(YC0 - RiserDiam * 0.5 - ClearanceReq)
                            X1 = XCanvasPlPr(BaseX + WeirLength - PipeTop - ClearanceReq * 2)
                            X2 = XCanvasPlPr(BaseX + WeirLength)
                            RiserPath2.Width = X2 - X1
                            RiserPath2.Height = RiserPath2.Width
                            Canvas.SetLeft(RiserPath2, X1)
                            Canvas.SetTop(RiserPath2, Y1)
                            CanvasPlPr.Children.Add(RiserPath2)
                        End If
                    End If
            End Select
        ElseIf PervPipeYN Then
            'Mod 12/19/12 - Perforated Riser
            OutNo = 5
            ' A perforated riser defaults to 2 ft, scaled by SIFeetFactor. When CSM is set, it
            ' grows to the culvert stack height H3 if that is larger.
            RiserDiam = 2 * SIFeetFactor
            ' H3 uses the same stack-height formula as the headwall, from outlet 1's span and
            ' barrel count, without the 95% trim.
            Dim H3 As Single = (CSS(1, PNo) * CSN(1, PNo) + CSS(1, PNo)) / InchesPerFt

            ' The riser grows to H3 only when CSM is set for outlet 5 and H3 exceeds the default
            ' size.
            If CSM(OutNo, PNo) And RiserDiam < H3 Then
                RiserDiam = H3
                PipeTop = H3
            End If

            ' The perforated riser is a single white disc with a grey outline, and it has no
            ' separate wall ring.
            Dim Riser2 As New Ellipse
            Riser2.Name = "PerfRiser"
            Riser2.Cursor = Cursors.Hand
            Riser2.ToolTip = Riser2.Name
            Riser2.IsHitTestVisible = True
            Riser2.StrokeThickness = 2
            Riser2.Fill = Brushes.White
            Riser2.Stroke = Brushes.Gray

            ' As with the other discs, only Y1 positions the riser. The diameter comes from the x
            ' span.
            Y1 = YCanvasPlPr(YC0 + RiserDiam * 0.5)
            Y2 = YCanvasPlPr(YC0 - RiserDiam * 0.5)
            ' The disc's right edge lies on the pipe start, so the culvert leaves from the riser's
            ' face.
            X1 = XCanvasPlPr(BaseX + WeirLength - RiserDiam)
            X2 = XCanvasPlPr(BaseX + WeirLength)
            ' Width and height are both the x span in pixels, keeping the riser circular.
            Riser2.Width = X2 - X1
            Riser2.Height = Riser2.Width

            'Adjust Position of Outlet
            Canvas.SetLeft(Riser2, X1)
            Canvas.SetTop(Riser2, Y1)
            CanvasPlPr.Children.Add(Riser2)
        End If

        ' QU and XLower are set below from the measured label widths.
        QU = 0
        ' XLower will hold the right edge of the Plan label.
        XLower = 0

        '------------------ Up View -------------------------
        TB = New TextBlock
        ' The Profile and Plan labels are TextBlocks with names and hit testing, so they act as
        ' the view buttons. Profile is drawn in the stronger grey and Plan in light grey.
        TB.Text = "Profile"
        TB.Name = "PondProfile"
        TB.Cursor = Cursors.Hand
        TB.IsHitTestVisible = True
        TB.Foreground = Brushes.Gray
        TB.FontFamily = New FontFamily("Arial Bold")
        TB.FontSize = 20
        TB.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = TB.DesiredSize
        ' The pair is centred on the canvas at 96% of its height. Profile ends 10 px left of
        ' centre and Plan starts 10 px right of it.
        X1 = CanvasPlPr.Width * 0.5
        Y1 = CanvasPlPr.Height * 0.96
        ' Profile is right-aligned against the centre gap by subtracting its own measured width.
        Canvas.SetLeft(TB, X1 - 1 * LabelSize.Width - 10)
        Canvas.SetTop(TB, Y1 - 0.5 * LabelSize.Height)
        CanvasPlPr.Children.Add(TB)
        ' QU keeps Profile's left edge so that Upper can be placed relative to it.
        QU = X1 - 1 * LabelSize.Width - 10

        ' Plan is measured and placed like Profile, so it mirrors it across the canvas centre.
        TB = New TextBlock
        TB.Text = "Plan"
        TB.Name = "PondPlan"
        TB.Cursor = Cursors.Hand
        TB.IsHitTestVisible = True
        ' Light grey marks Plan as the view currently shown.
        TB.Foreground = Brushes.LightGray
        TB.FontFamily = New FontFamily("Arial Bold")
        TB.FontSize = 20
        TB.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = TB.DesiredSize
        ' Plan starts 10 px right of the canvas centre.
        Canvas.SetLeft(TB, X1 + 10)
        Canvas.SetTop(TB, Y1 - 0.5 * LabelSize.Height)
        CanvasPlPr.Children.Add(TB)
        ' XLower is Plan's right edge, the anchor for the Lower label.
        XLower = X1 + 10 + 1 * LabelSize.Width

        '------------------Upper Pond Mod 5/13/13---------------
        If PondConnect(HydNo) Then
            ' Upper and Lower appear only for a hydrograph with PondConnect set. They sit outside
            ' the Profile and Plan pair on the same row.
            TB = New TextBlock
            TB.Text = "Upper"
            TB.Name = "UpperPond"
            TB.Cursor = Cursors.Hand
            TB.IsHitTestVisible = True
            ' The pond currently shown is in light grey, matching "Plan".
            If UpperPondView Then
                TB.Foreground = Brushes.LightGray
            Else
                TB.Foreground = Brushes.Gray
            End If
            TB.FontFamily = New FontFamily("Arial Bold")
            TB.FontSize = 20
            TB.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = TB.DesiredSize
            ' X1 and Y1 are recomputed to the same centre and row used for Profile and Plan.
            X1 = CanvasPlPr.Width * 0.5
            Y1 = CanvasPlPr.Height * 0.96
            ' Upper ends 30 px left of Profile's left edge.
            Canvas.SetLeft(TB, QU - 30 - 1 * LabelSize.Width)
            Canvas.SetTop(TB, Y1 - 0.5 * LabelSize.Height)
            CanvasPlPr.Children.Add(TB)

            ' Lower's colour is the opposite of Upper's, so exactly one of the pair is light grey.
            TB = New TextBlock
            TB.Text = "Lower"
            TB.Name = "LowerPond"
            TB.Cursor = Cursors.Hand
            TB.IsHitTestVisible = True
            ' When UpperPondView is not set, Lower is light grey and therefore marked as the view
            ' shown.
            If UpperPondView Then
                TB.Foreground = Brushes.Gray
            Else
                TB.Foreground = Brushes.LightGray
            End If
            TB.FontFamily = New FontFamily("Arial Bold")
            TB.FontSize = 20
            TB.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = TB.DesiredSize
            ' Lower starts 30 px right of Plan's right edge.
            Canvas.SetLeft(TB, XLower + 30)
            Canvas.SetTop(TB, Y1 - 0.5 * LabelSize.Height)
            CanvasPlPr.Children.Add(TB)
        End If
        '-----------------------------------------------------------------------------

        If ChartGridOn And Not DoNotRefresh Then
            ' bInterval and PlotTIme are used only to pick the table's time step.
            Dim bInterval, PlotTIme As Integer
            ' j is reused as the time-step index into Hyd, and its final value becomes the row
            ' count passed to the table.
            For j = 1 To Pts
                ' The table ends at the first step after the peak where the flow drops below 0.5%
                ' of the peak or below 0.01 * SIQFactor. The count is clamped to Pts − 1.
                If j * Dur > Tpk(HydNo, IdfIndex) And (Hyd(j, HydNo, IdfIndex) < 0.005 * Qpk(HydNo, IdfIndex) Or Hyd(j, HydNo, IdfIndex) < 0.01 * SIQFactor) Then Exit For
            Next j
            If j >= Pts Then j = Pts - 1

            ' PlotTIme is the run-length threshold, in units of j * Dur, that switches between the
            ' two intervals.
            PlotTIme = 180
            ' Runs lasting up to 180 use an interval of 1, otherwise 60. For example, Dur 2 with j
            ' 80 gives 160, so the interval is 1.
            If j * Dur <= PlotTIme Then
                ' Short runs are tabulated at every step.
                bInterval = 1
            Else
                ' Longer runs use an interval of 60. For example, Dur 2 with j 120 gives 240,
                ' which is above 180.
                bInterval = 60
            End If

            ' The table receives the number of steps to show and the interval between rows.
            SetupChartTable(j, bInterval)
        End If
    End Sub
End Class
