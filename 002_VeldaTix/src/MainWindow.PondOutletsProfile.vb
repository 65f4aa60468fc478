Imports System.Globalization
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports Microsoft.Win32
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives


Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Draws pond PNo for hydrograph HydNo. Heights are drawn as stage above Ele(0, PNo).
    ''' Horizontal positions are offsets from the pond centerline at CenterX.
    ''' </summary>
    Private Sub PlotPondOutletsProfile(ByVal HydNo As Integer, ByVal PNo As Integer, ByVal MElev As Single)
        '-----------------------------------------------------------------------------------------------------
        'Draws the Structure Element of the Pond Profile
        '-----------------------------------------------------------------------------------------------------
        Dim wTailXL As Single
        ' wTailXL and wTailYL hold the canvas point of the right bank at a fill level. Each filled
        ' polygon below starts on the left bank and ends at this point.
        Dim wTailYL As Single
        Dim TextFix As Label
        Dim sizeoflabel As Size
        Dim LblFntSize As Double = 12.0
        Dim PondXMax As Single = 0
        Dim Yrun As Single = 0
        Dim WSStg As Single = 0
        ' Ndx first counts the kept shape rows. The stage-discharge block at the end reuses it as
        ' a hydrograph step index, so the pond-bottom outline, which reads Ndx, has to be drawn
        ' before that block runs.
        Dim Ndx As Integer
        Dim ShapeNdx As Integer
        Dim LblYBase As Single
        Dim yLow As Single
        Dim xLow As Single
        Dim yHigh As Integer
        Dim yMajorPts As Integer
        Dim yyNum As Integer
        Dim Xtick As Single
        Dim xMajorPts As Integer
        Dim TickNo As Integer
        Dim Points As Single
        Dim YFrac As Single
        Dim ThePath As System.Windows.Shapes.Path
        Dim CenterX As Single
        Dim YNdx As Integer
        ' ExistingOrifice becomes True only when a riser is drawn. The restrictor plate height and
        ' the way a perforated pipe is drawn both depend on it.
        Dim ExistingOrifice As Boolean
        Dim BxWidth As Single
        Dim OutNo As Integer
        Dim PondCrestEl As Single
        Dim PrMax As Integer
        Dim PrXmax As Single
        Dim PrXmin As Single
        ' SlottedPipes is the pond half-width at the culvert invert, measured from CenterX. It
        ' places the culvert entrance, riser, headwall, plates and perforated pipe.
        Dim SlottedPipes As Single
        ' StrokeWid is reused several times: as the side offset of Cipoletti and V-notch weirs,
        ' then as riser wall thickness, then as headwall width. Only its most recent value matters
        ' at each use.
        Dim StrokeWid As Single
        Dim TempPoints As Single
        Dim Xpix As Single
        Dim dhgx As Single
        Dim FPLwrWid As Single
        Dim FPUppWid As Single
        Dim Points0 As Single
        Dim TailSiftX As Single
        Dim CurrentDepth As Single
        Dim ThisPBrush As SolidColorBrush
        Dim LblCor As Single
        Dim Recession As Boolean
        Dim HGLStg As Single
        Dim TextBlk As TextBlock
        Dim NewX As Double
        Dim NewY As Double
        '---------------------------------------------------------------------------------------------------------------
        CanvasPlPr.Children.Clear()
        ' The canvas takes the chart grid's height and its width less the side stack panel. Layout
        ' must already have set ActualWidth and ActualHeight before this runs, or the canvas gets
        ' no usable size.
        CanvasPlPr.Height = ChartsGrid.ActualHeight
        CanvasPlPr.Width = ChartsGrid.ActualWidth - StackPanelCh.ActualWidth
        Dim ScF As Double = CanvasPlPr.Width / CanvasPlPr.Height

        ' These arrays hold the kept shape rows: contour value, elevation, plotted width and
        ' stage. Only indexes 0..Ndx are written and the rest stay 0. The fill loops further down
        ' rely on those zeros.
        Dim CntPts(Grows * 4) As Single
        Dim ElevPts(Grows * 4) As Single
        Dim YBase(Grows * 4) As Single
        Dim StgPts(Grows * 4) As Single
        Dim CurrentStor As Single = 0

        'Determine shape of Pond Bottom
        Dim Ndx0 As Integer = 0
        ' Shape index 0 is contours and 1 is trapezoidal. Any other storage type shows a message,
        ' unchecks ChartButPond and draws nothing.
        If StorageType(0, PNo) = True Then
            Ndx0 = 0
        ElseIf StorageType(1, PNo) = True Then
            Ndx0 = 1
        Else
            Msg = "Can only plot Ponds using Contours or Trapezoidal shapes"
            System.Windows.MessageBox.Show(Msg, "Cannot Plot This Type of Pond")
            Me.ChartButPond.IsChecked = False
            Exit Sub
        End If

        '--------------------------------------------------------------------------------------------------------
        ShapeNdx = 0
        Ndx = -1
        LblYBase = 0
        ' Depth per table row for the trapezoid. Example: depth 6 over 12 rows gives 0.5.
        Dim Stk As Single = BtmDepth(PNo) / Grows
        ShapeNdx = Ndx0
        ' The trapezoid width below grows with the table row X, not the packed index Ndx, so a
        ' dropped row does not shift the widths of the rows after it.
        For X = 0 To Grows
            ' Rows without a positive contour value are dropped. Kept rows are packed from index
            ' 0, and Ndx ends as the last index, or -1 if none were kept.
            If Cnt(ShapeNdx, X, PNo) > 0 Then
                Ndx = Ndx + 1
                CntPts(Ndx) = Cnt(ShapeNdx, X, PNo)
                ElevPts(Ndx) = Elev(ShapeNdx, X, PNo)
                Select Case ShapeNdx
                    Case 0
                        'Contours
                        LblYBase = CSng(Math.Sqrt(CntPts(Ndx)))
                        YBase(Ndx) = LblYBase
                        StgPts(Ndx) = Stg(ShapeNdx, X, PNo)
                        ' Yrun keeps the stage of the last kept contour row, and that stage
                        ' becomes the starting top of the vertical axis.
                        Yrun = StgPts(Ndx)
                        If LblYBase > PondXMax Then
                            PondXMax = LblYBase
                        End If
                    Case 1
                        'Trapezoidal
                        YBase(Ndx) = BtmLength(PNo) + 2 * X * Stk * BtmSS(PNo)
                        StgPts(Ndx) = Stg(ShapeNdx, X, PNo)
                        ' The top width is recomputed on each kept row, but it depends only on the
                        ' pond inputs. Example: bottom 20, depth 6 and slope 3 give 20 + 36 = 56.
                        PondXMax = BtmLength(PNo) + 2 * BtmDepth(PNo) * BtmSS(PNo)
                        Yrun = BtmDepth(PNo)
                End Select
            End If
        Next
        ' With fewer than two kept rows, available storage stays 0, which also suppresses the
        ' storage layers below.
        If Ndx > 0 Then CurrentStor = Ts(Ndx0, Ndx, PNo)
        ' The plot is kept at least 10 ft wide (scaled by SIFeetFactor).
        If PondXMax < 10 * SIFeetFactor Then
            PondXMax = 10 * SIFeetFactor
        End If

        ' CInt rounds to the nearest whole number, with halves going to the even neighbour, and
        ' Fix keeps the result whole. Example: a width of 37.6 gives 38.
        xMax = Fix(CInt(PondXMax))

        ' yLow is the lowest gridded stage. It stays 0, the pond bottom, unless the outlet culvert
        ' sits lower.
        yLow = 0
        ' When the culvert invert is below the pond bottom, the axis drops to one whole unit past
        ' it. Example: 2.4 below gives -3.
        If CSR(1, PNo) > 0 And ActiveCulv(1, PNo) = True And CSI(1, PNo) < Ele(0, PNo) And CSI(1, PNo) > 0 Then
            yLow = Fix(CSI(1, PNo) - Ele(0, PNo)) - 1
        End If

        xLow = 0
        ' yHigh starts as the whole-number top stage and is raised further down to a tick
        ' boundary. CInt rounds, so a top stage of 5.4 starts at 5.
        yHigh = CInt(Yrun)
        yMajorPts = 0
        yyNum = 1

        'Divisions with x axis
        If GoMetric = True Then
            ' Select Case takes the first matching case, so shared endpoints such as 4 go to the
            ' lower range. Values below 1 fall to Case Else.
            Select Case xMax
                Case 1 To 4
                    Xtick = 0.5
                Case 4 To 8
                    Xtick = 1.0
                Case 8 To 15
                    Xtick = 2.0
                Case 15 To 50
                    Xtick = 5.0
                Case 50 To 150
                    Xtick = 10.0
                Case 150 To 300
                    Xtick = 20.0
                Case 300 To 500
                    Xtick = 25.0
                Case 500 To 1000
                    Xtick = 50.0
                Case Else
                    Xtick = 1.0
            End Select
        Else
            Select Case xMax
                Case 1 To 10
                    Xtick = 1.0
                Case 10 To 24
                    Xtick = 2.0
                Case 24 To 75
                    Xtick = 5.0
                Case 75 To 160
                    Xtick = 10.0
                Case 160 To 250
                    Xtick = 20.0
                Case 250 To 450
                    Xtick = 25.0
                Case 450 To 800
                    Xtick = 50.0
                Case 800 To 2000
                    Xtick = 100.0
                Case Is > 2000
                    Xtick = 200.0
                Case Else
                    Xtick = 1.0
            End Select
        End If

        ' Rounds xMax up to the next multiple of Xtick that is strictly above it. Example: 37 with
        ' Xtick 5 gives 40, and an exact 40 gives 45.
        xMax = (Fix(xMax / Xtick) + 1) * Xtick
        ' Example: xMax 40 with Xtick 5 gives 8 major intervals.
        xMajorPts = CInt(Int(xMax / Xtick))
        If xMajorPts * Xtick > xMax Then xMax = xMax + Xtick
        ' An even interval count puts the grid midpoint, CenterX, on a major line, so the
        ' centerline label reads exactly 0. Example: 9 intervals become 10, and the grid then
        ' spans all 10.
        If xMajorPts Mod 2 <> 0 Then xMajorPts = xMajorPts + 1
        ' yMin and yMax hold the unpadded range only briefly. Both are replaced by padded values
        ' once the tick spacing is settled.
        yMin = yLow
        yMax = yHigh

        yyNum = 6
        ' Tick spacing comes from the stage range split into about six parts, rounded down to a
        ' multiple of 10, else 5, else 2, else a whole number, and never below 1. Example: range
        ' 40 gives 40/6 = 6, which is under 10, so Fix(6/5)*5 = 5.
        yMajorPts = CInt(Fix((yHigh - yLow) / yyNum))
        TickNo = yMajorPts
        TickNo = CInt(Fix(yMajorPts / 10) * 10)
        ' Each finer rounding runs only when the coarser one gives 0. Example: range 15 gives 15/6
        ' = 2, which is 0 by tens, 0 by fives and 2 by twos. A range under 6 gives 0 at every step
        ' and falls through to 1.
        If TickNo = 0 Then
            TickNo = CInt(Fix(yMajorPts / 5) * 5)
            If TickNo = 0 Then
                TickNo = CInt(Fix(yMajorPts / 2) * 2)
                If TickNo = 0 Then
                    TickNo = Fix(yMajorPts)
                    If TickNo = 0 Then TickNo = 1
                End If
            End If
        End If

        ' Counts intervals and adds one when the top still falls on or below yHigh, so the highest
        ' stage is never on the border. Example: range 40 with tick 5 gives 8, then 9, and yHigh
        ' becomes 45.
        yMajorPts = CInt((yHigh - yLow) / TickNo)
        If yLow + (TickNo * yMajorPts) <= yHigh Then
            yMajorPts = yMajorPts + 1
        ElseIf (yLow + (TickNo * (yMajorPts - 1)) > yHigh) Then
            yMajorPts = yMajorPts - 1
        End If
        yyNum = TickNo
        yHigh = CInt(yLow + (yyNum * yMajorPts))
        ' Padding outside the gridded range is 12.75% of the span above and 20% below, for the
        ' title and legends, plus 10% of the width on each side. Example: span 45 gives yMax 50.74
        ' and yMin -9.
        yMax = CSng(yHigh + 0.1275 * yyNum * yMajorPts)
        yMin = CSng(yLow - 0.2 * yyNum * yMajorPts)
        ' Example: 10 intervals of 5 make a grid 50 wide, so xMin is -5 and xMax is 55.
        xMin = CSng(xLow - 0.1 * (Xtick * xMajorPts))
        xMax = CSng(xLow + 1.1 * (Xtick * xMajorPts))
        '--------------------------------------------------------------------------------
        'Horizontal grid
        '--------------------------------------------------------------------------------
        ThePath = New System.Windows.Shapes.Path
        ' sData is not declared in this method. Each path clears it before appending its own
        ' segments.
        sData = ""
        ThePath.Stroke = Brushes.LightGray
        ThePath.StrokeThickness = 1
        ThePath.IsHitTestVisible = False
        'Add Horizontal Vector Lines (y-axis grid)
        If GoMetric = True Then
            Points = yyNum * 4
        Else
            Points = yyNum * 2
        End If
        ' Points ends as 2, so each interval gets two light lines: one at its half and one at its
        ' top. The top line sits under the major line drawn later.
        Points = 2
        X1 = XCanvasPlPr(xLow)
        X2 = XCanvasPlPr(xLow + (xMajorPts * Xtick))
        ' Light lines sit at each half interval, plus under each major line. They are added before
        ' the major grid, so the darker lines draw over them.
        For X = 0 To yMajorPts - 1
            YFrac = X
            ' Example: yyNum 5 and X = 1 give YFrac 1.5, then 2.0, so light lines at stages 7.5
            ' and 10.
            For Y = 1 To CInt(Points)
                YFrac = YFrac + 1 / Points
                Y1 = YCanvasPlPr(yLow + YFrac * yyNum)
                Y2 = Y1
                ' Coordinates are written with the invariant culture, so the decimal mark is
                ' always a period. Under a decimal-comma culture, the path markup would misread
                ' the x,y pairs.
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next Y
        Next X
        ' All light lines go into one Path element rather than one element per line. Hit testing
        ' is off, so the lines never catch tooltips or clicks meant for shapes drawn above them.
        ThePath.Data = Geometry.Parse(sData)
        CanvasPlPr.Children.Add(ThePath)
        '--------------------------------------------------------------------------------
        ThePath = New System.Windows.Shapes.Path
        ' CenterX is the middle of the gridded width. Example: 10 intervals of 5 from xLow 0 put
        ' it at 25, and the labels then run from -25 to 25.
        CenterX = CSng(xLow + xMajorPts * Xtick * 0.5)
        sData = ""
        ThePath.Stroke = Brushes.DarkSlateGray
        ThePath.StrokeThickness = 1
        ThePath.IsHitTestVisible = False
        'Draw vertical lines and horizontal axis labels
        For X = 0 To xMajorPts
            ' The line and its label share X1, so each label centers on its own grid line.
            X1 = XCanvasPlPr(xLow + X * Xtick)
            ' Vertical lines extend 1% of the canvas height below the base as tick marks, and the
            ' labels hang from that point.
            Y1 = CSng(YCanvasPlPr(yLow) + 0.01 * CanvasPlPr.Height)
            X2 = X1
            Y2 = YCanvasPlPr(yHigh)
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            TextFix = New Label
            ' Labels give the offset from the centerline, so the center reads 0 and the left side
            ' is negative.
            TextFix.Content = Format$(xLow + X * Xtick - CenterX, "0.##")
            TextFix.Foreground = Brushes.Black
            TextFix.FontFamily = New FontFamily("Arial")
            TextFix.FontSize = LblFntSize
            ' Measuring with unlimited space fills DesiredSize before placement. Its width then
            ' centers the label and its height offsets it. The same step comes before every label
            ' placement below.
            TextFix.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sizeoflabel = TextFix.DesiredSize
            Canvas.SetLeft(TextFix, X1 - 0.5 * sizeoflabel.Width)
            Canvas.SetTop(TextFix, Y1)
            CanvasPlPr.Children.Add(TextFix)
        Next
        ThePath.Data = Geometry.Parse(sData)
        CanvasPlPr.Children.Add(ThePath)
        '------------------------
        TextFix = New Label
        If GoMetric = True Then
            TextFix.Content = "Dimensions in meters"
        Else
            TextFix.Content = "Dimensions in feet"
        End If
        TextFix.Foreground = Brushes.Black
        TextFix.FontFamily = New FontFamily("Arial italic")
        TextFix.FontSize = 12.0
        TextFix.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizeoflabel = TextFix.DesiredSize
        ' The units caption sits at the bottom right. It is inset by 1.2 of its own widths, and
        ' its top is 1.5 of its own heights above the canvas bottom.
        X1 = CSng(CanvasPlPr.Width - sizeoflabel.Width * 1.2)
        Y1 = CSng(CanvasPlPr.Height - sizeoflabel.Height * 1)
        Canvas.SetLeft(TextFix, CDbl(X1))
        Canvas.SetTop(TextFix, Y1 - sizeoflabel.Height * 0.5)
        CanvasPlPr.Children.Add(TextFix)
        '------------------------
        ThePath = New System.Windows.Shapes.Path
        sData = ""
        ThePath.Stroke = Brushes.DarkSlateGray
        ThePath.StrokeThickness = 1
        ThePath.IsHitTestVisible = False
        'Draw horizontal lines and vertical axis labels
        For YNdx = 0 To yMajorPts
            ' Each major stage line runs 1% of the canvas width past both grid edges, which gives
            ' tick marks on both stage axes. The side labels hang off these ends.
            X1 = CSng(XCanvasPlPr(xLow) - 0.01 * CanvasPlPr.Width)
            X2 = CSng(XCanvasPlPr(xLow + (xMajorPts * Xtick)) + 0.01 * CanvasPlPr.Width)
            Y1 = YCanvasPlPr(yLow + YNdx * yyNum)
            Y2 = Y1
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            'Draw Vertical Labels
            TextFix = New Label
            ' The left axis shows elevation, the first shape row's elevation plus stage. The right
            ' axis shows stage alone.
            TextFix.Content = Format$(yLow + Elev(ShapeNdx, 0, PNo) + YNdx * yyNum, "0.##")
            TextFix.Foreground = Brushes.Black
            TextFix.FontFamily = New FontFamily("Arial")
            TextFix.FontSize = LblFntSize
            TextFix.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sizeoflabel = TextFix.DesiredSize
            ' The elevation label ends 0.2 of its width left of the tick end and is centered
            ' vertically on its line.
            Canvas.SetLeft(TextFix, X1 - 1.2 * sizeoflabel.Width)
            Canvas.SetTop(TextFix, Y1 - 0.5 * sizeoflabel.Height)
            CanvasPlPr.Children.Add(TextFix)

            TextFix = New Label
            ' Example: yLow -3, yyNum 5 and YNdx 2 give a right label of 7. If the first shape
            ' row's elevation is 100, the left label is 107.
            TextFix.Content = Format$(yLow + YNdx * yyNum, "0.##")
            TextFix.Foreground = Brushes.Black
            TextFix.FontFamily = New FontFamily("Arial")
            TextFix.FontSize = LblFntSize
            TextFix.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sizeoflabel = TextFix.DesiredSize
            Canvas.SetLeft(TextFix, X2 + 0.01 * CanvasPlPr.Width)
            Canvas.SetTop(TextFix, Y1 - 0.5 * sizeoflabel.Height)
            CanvasPlPr.Children.Add(TextFix)
        Next YNdx
        ThePath.Data = Geometry.Parse(sData)
        CanvasPlPr.Children.Add(ThePath)

        'Vertical Axis text
        TextFix = New Label
        ' UnitFeet supplies the length unit text for both axis captions.
        TextFix.Content = "Elev (" & UnitFeet & ")"
        TextFix.Foreground = Brushes.Black
        TextFix.FontFamily = New FontFamily("Arial")
        TextFix.FontSize = LblFntSize
        TextFix.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizeoflabel = TextFix.DesiredSize
        X1 = CSng(XCanvasPlPr(xLow) - 0.01 * CanvasPlPr.Width)
        ' Both axis captions and the title sit 1.5 label heights above the top grid line.
        Y1 = YCanvasPlPr(yHigh)
        Canvas.SetLeft(TextFix, X1 - 1.1 * sizeoflabel.Width)
        Canvas.SetTop(TextFix, Y1 - 1.5 * sizeoflabel.Height)
        CanvasPlPr.Children.Add(TextFix)
        '-------------------------------------
        'Right-side vertical axis
        TextFix = New Label
        TextFix.Content = "Stage (" & UnitFeet & ")"
        TextFix.Foreground = Brushes.Black
        TextFix.FontFamily = New FontFamily("Arial")
        TextFix.FontSize = LblFntSize
        TextFix.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizeoflabel = TextFix.DesiredSize
        X1 = CSng(XCanvasPlPr(xLow + xMajorPts * Xtick) + 0.01 * CanvasPlPr.Width)
        Y1 = YCanvasPlPr(yHigh)
        ' The stage caption starts exactly at the right tick end, because 0 times the width adds
        ' nothing.
        Canvas.SetLeft(TextFix, X1 - 0 * sizeoflabel.Width)
        Canvas.SetTop(TextFix, Y1 - 1.5 * sizeoflabel.Height)
        CanvasPlPr.Children.Add(TextFix)
        '-------------------------------------
        'Chart title
        '-------------------------------------
        TextFix = New Label
        ' The title compares storage at the top kept row with the storage Mstor used for this
        ' hydrograph and return period.
        TextFix.Content = Rv(PNo) & " - Pond Profile" &
            " | Stor Available = " & Format$(CurrentStor, FormatVol(CurrentStor)) & " " & UnitVol &
            " | Stor Used = " & Format$(Mstor(HydNo, IdfIndex), FormatVol(Mstor(HydNo, IdfIndex))) & " " & UnitVol
        TextFix.Foreground = Brushes.Gray
        TextFix.FontFamily = New FontFamily("Arial")
        TextFix.FontSize = 18.0
        TextFix.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizeoflabel = TextFix.DesiredSize
        ' The title centers on the middle of the grid, not of the canvas, so it lines up with
        ' CenterX.
        X1 = XCanvasPlPr(CSng(xLow + (xMajorPts * Xtick) * 0.5))
        Y1 = YCanvasPlPr(yHigh)
        Canvas.SetLeft(TextFix, X1 - 0.5 * sizeoflabel.Width)
        Canvas.SetTop(TextFix, Y1 - 1.5 * sizeoflabel.Height)
        CanvasPlPr.Children.Add(TextFix)
        '------------------------------------------------------------
        'Draw the weir structure on the pond profile
        ExistingOrifice = False
        BxWidth = 0
        ' Each outlet slot has room for eight outline points, indexes 0 to 7, which is the most
        ' any shape here uses (the compound weir). Slot 1 is later reused for the riser outline.
        Dim Prya(MaxOutlets, 7) As Single
        Dim Prxa(MaxOutlets, 7) As Single
        ' CurrentTopOfPond gives the crest elevation where every weir outline starts and ends.
        PondCrestEl = CurrentTopOfPond(PNo)
        PrMax = 0
        PrXmax = 0
        PrXmin = 0
        ' Slots are scanned from 1. PrMax stays 0 when no slot qualifies, which turns off the
        ' notch drawing and leaves the top of the pond-bottom line unbroken.
        For OutNo = 1 To MaxOutlets
            ' Only the first active weir with a length that is not mounted on the riser is drawn
            ' as a notch in the crest. Risers are skipped here and drawn with the culvert. Points
            ' are offsets from center, with absolute elevations.
            If ActiveWeir(OutNo, PNo) = True And WSL(OutNo, PNo) > 0 And WSM(OutNo, PNo) = False Then
                Select Case WType(OutNo, PNo)
                    Case "Riser"
                    Case "Rectangular"
                        ' Example: WSL 10 gives a notch from -5 to 5 about the centerline, from
                        ' the crest down to WSEL.
                        Prxa(OutNo, 0) = WSL(OutNo, PNo) * -0.5
                        Prya(OutNo, 0) = PondCrestEl
                        Prxa(OutNo, 1) = Prxa(OutNo, 0)
                        Prya(OutNo, 1) = WSEL(OutNo, PNo)
                        Prxa(OutNo, 2) = Prxa(OutNo, 1) + WSL(OutNo, PNo)
                        Prya(OutNo, 2) = WSEL(OutNo, PNo)
                        Prxa(OutNo, 3) = Prxa(OutNo, 2)
                        Prya(OutNo, 3) = Prya(OutNo, 0)

                        ' PrXmin and PrXmax are the notch's outer edges at the crest. The
                        ' pond-bottom line later leaves a gap between them.
                        PrXmin = Prxa(OutNo, 0)
                        PrXmax = Prxa(OutNo, 3)
                        PrMax = 3
                        ' Exit For stops at the first drawable weir and keeps OutNo pointing at it
                        ' for the drawing step.
                        Exit For

                    Case "Broad Crested"
                        ' Broad-crested sides slope out by WSEX horizontal per unit of head.
                        ' Example: top 104, crest 100 and WSEX 2 widen each side by 8.
                        TempPoints = PondCrestEl - WSEL(OutNo, PNo)
                        TempPoints = TempPoints * WSEX(OutNo, PNo)
                        Prxa(OutNo, 0) = WSL(OutNo, PNo) * -0.5 - TempPoints
                        Prya(OutNo, 0) = PondCrestEl
                        Prxa(OutNo, 1) = Prxa(OutNo, 0) + TempPoints
                        Prya(OutNo, 1) = WSEL(OutNo, PNo)
                        Prxa(OutNo, 2) = Prxa(OutNo, 1) + WSL(OutNo, PNo)
                        Prya(OutNo, 2) = WSEL(OutNo, PNo)
                        Prxa(OutNo, 3) = Prxa(OutNo, 2) + TempPoints
                        Prya(OutNo, 3) = Prya(OutNo, 0)

                        PrXmin = Prxa(OutNo, 0)
                        PrXmax = Prxa(OutNo, 3)
                        PrMax = 3
                        Exit For

                    Case "Compound"
                        Prxa(OutNo, 0) = WSL(OutNo, PNo) * -0.5
                        Prya(OutNo, 0) = PondCrestEl
                        Prxa(OutNo, 1) = Prxa(OutNo, 0)
                        Prya(OutNo, 1) = WSELUp(OutNo, PNo)
                        ' Compound: the upper section is WSL wide, down to WSELUp. The lower notch
                        ' is WSEX wide, centered, down to WSEL. Example: WSL 10 and WSEX 4 give
                        ' -5..5 above and -2..2 below.
                        Prxa(OutNo, 2) = Prxa(OutNo, 0) + WSL(OutNo, PNo) * 0.5 - WSEX(OutNo, PNo) * 0.5
                        Prya(OutNo, 2) = WSELUp(OutNo, PNo)
                        Prxa(OutNo, 3) = Prxa(OutNo, 2)
                        Prya(OutNo, 3) = WSEL(OutNo, PNo)
                        Prxa(OutNo, 4) = Prxa(OutNo, 3) + WSEX(OutNo, PNo)
                        Prya(OutNo, 4) = Prya(OutNo, 3)
                        Prxa(OutNo, 5) = Prxa(OutNo, 4)
                        Prya(OutNo, 5) = WSELUp(OutNo, PNo)
                        Prxa(OutNo, 6) = Prxa(OutNo, 0) + WSL(OutNo, PNo)
                        Prya(OutNo, 6) = Prya(OutNo, 5)
                        Prxa(OutNo, 7) = Prxa(OutNo, 6)
                        Prya(OutNo, 7) = Prya(OutNo, 0)

                        PrXmin = Prxa(OutNo, 0)
                        PrXmax = Prxa(OutNo, 7)
                        PrMax = 7
                        Exit For

                    Case "Cipoletti"
                        ' Cipoletti sides are fixed at 1 horizontal to 4 vertical of head.
                        ' StrokeWid holds that side offset here.
                        StrokeWid = PondCrestEl - WSEL(OutNo, PNo)
                        StrokeWid = StrokeWid * 0.25
                        ' Example: 4 of head gives a side offset of 1, so a WSL of 10 spans -6 to
                        ' 6 at the crest and -5 to 5 at WSEL.
                        Prxa(OutNo, 0) = WSL(OutNo, PNo) * -0.5 - StrokeWid
                        Prya(OutNo, 0) = PondCrestEl
                        Prxa(OutNo, 1) = Prxa(OutNo, 0) + StrokeWid
                        Prya(OutNo, 1) = WSEL(OutNo, PNo)
                        Prxa(OutNo, 2) = Prxa(OutNo, 1) + WSL(OutNo, PNo)
                        Prya(OutNo, 2) = WSEL(OutNo, PNo)
                        Prxa(OutNo, 3) = Prxa(OutNo, 2) + StrokeWid
                        Prya(OutNo, 3) = Prya(OutNo, 0)

                        PrXmin = Prxa(OutNo, 0)
                        PrXmax = Prxa(OutNo, 3)
                        PrMax = 3
                        Exit For

                    Case "V-notch"
                        ' WSL holds the notch angle in degrees. Half of it, in radians, gives a
                        ' half-width of head × tan(half-angle). Example: a 90° notch with 2 ft of
                        ' head is 4 ft wide at the top.
                        Dim HeadAngle As Double = WSL(OutNo, PNo) * 0.5 * 2 * PI / 360.0
                        StrokeWid = CSng(((PondCrestEl - WSEL(OutNo, PNo)) * Tan(HeadAngle)))
                        If StrokeWid * 2 > PondXMax And WSM(OutNo, PNo) = False Then
                            PondXMax = StrokeWid * 2
                        End If
                        ' The V outline has three points: the left crest, the apex at WSEL on the
                        ' centerline, and the right crest.
                        Prxa(OutNo, 0) = -StrokeWid
                        Prya(OutNo, 0) = PondCrestEl
                        Prxa(OutNo, 1) = Prxa(OutNo, 0) + StrokeWid
                        Prya(OutNo, 1) = WSEL(OutNo, PNo)
                        Prxa(OutNo, 2) = Prxa(OutNo, 0) + 2 * StrokeWid
                        Prya(OutNo, 2) = PondCrestEl

                        PrXmin = Prxa(OutNo, 0)
                        PrXmax = Prxa(OutNo, 2)
                        PrMax = 2
                        Exit For

                    Case Else
                End Select
            End If
        Next OutNo

        ' This only runs when the loop above found a weir. That loop leaves with Exit For, so
        ' OutNo still indexes the weir that was found. The tooltip shows OutNo - 1.
        If PrMax > 0 Then
            ' Xpix shifts the centerline offsets into plot x. Subtracting Ele(0, PNo) turns each
            ' absolute elevation into a stage above the pond bottom, which is the plot's vertical
            ' unit.
            Xpix = CenterX
            Dim Myp As New System.Windows.Shapes.Path
            sData = ""
            ' The white fill paints over the grid lines and anything else already on the canvas
            ' inside the notch, so the opening reads as empty.
            Myp.Stroke = Brushes.White
            Myp.StrokeThickness = 1
            Myp.Fill = Brushes.White
            Myp.Name = "Weir" & Format(OutNo, "0")
            Myp.ToolTip = WType(OutNo, PNo) & " Weir " & Format(OutNo - 1, "0")
            Myp.Cursor = System.Windows.Input.Cursors.Hand
            'Draw outline
            sData = " M " &
                    Convert.ToString(XCanvasPlPr(Prxa(OutNo, 0) + Xpix), CultureInfo.InvariantCulture) & "," &
                    Convert.ToString(YCanvasPlPr(Prya(OutNo, 0) - Ele(0, PNo)), CultureInfo.InvariantCulture)
            For X = 1 To PrMax
                sData = sData & " L " &
                    Convert.ToString(XCanvasPlPr(Prxa(OutNo, X) + Xpix), CultureInfo.InvariantCulture) & "," &
                    Convert.ToString(YCanvasPlPr(Prya(OutNo, X) - Ele(0, PNo)), CultureInfo.InvariantCulture)
            Next
            ' The outline returns to point 0 so the figure closes before the fill.
            sData = sData & " L " &
                Convert.ToString(XCanvasPlPr(Prxa(OutNo, 0) + Xpix), CultureInfo.InvariantCulture) & "," &
                Convert.ToString(YCanvasPlPr(Prya(OutNo, 0) - Ele(0, PNo)), CultureInfo.InvariantCulture)
            Myp.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(Myp)

            'Draw crest outline
            Myp = New System.Windows.Shapes.Path
            sData = ""
            Myp.Stroke = Brushes.Gray
            Myp.StrokeThickness = 3
            Myp.StrokeStartLineCap = PenLineCap.Round
            Myp.StrokeEndLineCap = PenLineCap.Round

            ' The crest line repeats the same points raised 1.5 px (canvas y grows downward) and
            ' is left open. A 3 px gray edge then traces the notch on top of the white fill.
            sData = " M " &
                        Convert.ToString(XCanvasPlPr(Prxa(OutNo, 0) + Xpix), CultureInfo.InvariantCulture) & "," &
                        Convert.ToString(YCanvasPlPr(Prya(OutNo, 0) - Ele(0, PNo)) - 1.5, CultureInfo.InvariantCulture)
            For X = 1 To PrMax
                sData = sData & " L " &
                        Convert.ToString(XCanvasPlPr(Prxa(OutNo, X) + Xpix), CultureInfo.InvariantCulture) & "," &
                        Convert.ToString(YCanvasPlPr(Prya(OutNo, X) - Ele(0, PNo)) - 1.5, CultureInfo.InvariantCulture)
            Next
            Myp.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(Myp)
        End If

        'OUTLET CULVERT
        '--------------
        SlottedPipes = CSng(YBase(0) * 0.5)
        StrokeWid = 0
        OutNo = 1
        ' The outlet culvert is slot 1. It must be of type Culvert, have a rise and be active.
        ' Everything from here through the restrictor plate depends on it.
        If CulvType(OutNo, PNo) = "Culvert" And CSR(OutNo, PNo) > 0 And ActiveCulv(OutNo, PNo) = True Then

            ' This is the invert height above the pond bottom. Example: invert 101.5 with bottom
            ' 100 gives 1.5.
            Dim PrFromBottomEl As Single = CSI(1, PNo) - Ele(0, PNo)
            If PrFromBottomEl > 0 Then
                Select Case ShapeNdx
                    Case 0
                        ' Stages must rise with X. If no row reaches the invert, LblYBase keeps
                        ' the value left by the shape loop: the last contour width (contour ponds)
                        ' or 0 (trapezoidal ponds).
                        For X = 1 To Grows
                            If Stg(ShapeNdx, X, PNo) >= PrFromBottomEl Then
                                WSStg = PrFromBottomEl - Stg(ShapeNdx, X - 1, PNo)
                                dhgx = Stg(ShapeNdx, X, PNo) - Stg(ShapeNdx, X - 1, PNo)
                                FPLwrWid = YBase(X - 1)
                                FPUppWid = YBase(X)
                                ' Bank width at the invert comes from linear interpolation between
                                ' the two rows that bracket it. Example: invert 1.5 above bottom,
                                ' rows at stage 1 and 2 with widths 40 and 50, gives width 45 and
                                ' a half-width of 22.5.
                                LblYBase = FPLwrWid + WSStg * (FPUppWid - FPLwrWid) / dhgx
                                Exit For
                            End If
                        Next X
                        SlottedPipes = CSng(LblYBase * 0.5)
                    Case 1
                        ' Example: bottom 20, invert 1.5 above it and slope 3 give 29, so the
                        ' entrance is 14.5 from center.
                        SlottedPipes = BtmLength(PNo) + 2 * PrFromBottomEl * BtmSS(PNo)
                        SlottedPipes = CSng(SlottedPipes * 0.5)
                End Select
            End If

            Dim Myp As New System.Windows.Shapes.Path
            Dim CsToolTip As String = ""
            Myp.Name = "Culvert"
            Myp.Cursor = System.Windows.Input.Cursors.Hand
            ' Shape 0 lists the rise alone with two decimals. Any other shape lists rise by span
            ' as whole numbers. Both add UnitIn.
            If CulvShape(OutNo, PNo) = 0 Then
                CsToolTip = Format(CSR(OutNo, PNo), "0.##") & "-" & UnitIn
            Else
                CsToolTip = Format(CSR(OutNo, PNo), "0") & " x " & Format(CSS(OutNo, PNo), "0") & "-" & UnitIn
            End If
            Select Case CulvShape(OutNo, PNo)
                Case 0
                    Myp.ToolTip = CsToolTip & " Culvert"
                Case 1
                    Myp.ToolTip = CsToolTip & " Rectangular Culvert"
                Case 2
                    Myp.ToolTip = CsToolTip & " Elliptical Culvert"
            End Select

            'Draw outline
            Points0 = 0
            Points = 0
            sData = ""
            ' Shapes 0 and 2 use PipeBrush with a thin border. Any other shape gets WhiteSmoke
            ' with a 2 px border.
            If CulvShape(OutNo, PNo) = 0 Or CulvShape(OutNo, PNo) = 2 Then
                Myp.Stroke = Brushes.Gray
                Myp.Fill = PipeBrush
                Myp.StrokeThickness = 1
            Else
                Myp.StrokeThickness = 2
                Myp.Stroke = Brushes.Gray
                Myp.Fill = Brushes.WhiteSmoke
            End If

            ' The culvert rectangle runs from the bank toe to the right end of the grid, from the
            ' invert up one rise. CSR is in inches, so it is divided by InchesPerFt.
            sData = sData & " M " &
                Convert.ToString(XCanvasPlPr(SlottedPipes + CenterX), CultureInfo.InvariantCulture) & "," &
                Convert.ToString(YCanvasPlPr((CSI(OutNo, PNo) - Ele(0, PNo)) + (CSR(OutNo, PNo) / InchesPerFt)), CultureInfo.InvariantCulture)
            ' H and V are absolute horizontal and vertical moves in path markup, so each needs
            ' only one coordinate.
            sData = sData & " H " & Convert.ToString(XCanvasPlPr(xLow + xMajorPts * Xtick), CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(YCanvasPlPr(CSI(OutNo, PNo) - Ele(0, PNo)), CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(XCanvasPlPr(SlottedPipes + CenterX), CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(YCanvasPlPr((CSI(OutNo, PNo) - Ele(0, PNo)) + (CSR(OutNo, PNo) / InchesPerFt)), CultureInfo.InvariantCulture)

            Myp.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(Myp)

            'Display riser structure
            If ActiveWeir(1, PNo) = True And WSL(1, PNo) > 0 And WType(1, PNo) = "Riser" Then

                ' This flag is set before any riser drawing. It stays set for the restrictor plate
                ' and perforated pipe steps below.
                ExistingOrifice = True

                Points = 0
                ' Riser perimeter is the riser's own crest length plus every active weir mounted
                ' on it. A V-notch adds its top width at the riser crest, 2 × head ×
                ' tan(half-angle).
                For Y = 2 To MaxOutlets
                    If WSM(Y, PNo) = True And (WSEL(Y, PNo) > 0 And WSL(Y, PNo) > 0) And ActiveWeir(Y, PNo) = True Then
                        If WType(Y, PNo) = "V-notch" Then
                            Dim HeadAngle As Double = WSL(Y, PNo) * 0.5 * 2 * PI / 360.0
                            Points = CSng(Points + (WSEL(1, PNo) - WSEL(Y, PNo)) * Tan(HeadAngle) * 2.0)
                        Else
                            Points = Points + WSL(Y, PNo)
                        End If
                    End If
                Next Y

                ' Wall thickness is 0.333 for circular risers and 0.5 for box risers, both scaled.
                ' The sloped case leaves StrokeWid at the 0 set earlier. Example: a total
                ' perimeter of 7 gives a circular width of 7/π ≈ 2.23 or a box width of 7/4 =
                ' 1.75.
                Select Case RiserShape(PNo)
                    Case "Circular"
                        StrokeWid = CSng(0.333 * SIFeetFactor)
                        BxWidth = CSng(((WSL(OutNo, PNo) + Points) / PI))
                    Case "Box"
                        StrokeWid = CSng(0.5 * SIFeetFactor)
                        BxWidth = CSng(((WSL(OutNo, PNo) + Points) * 0.25))
                    Case "Sloped"
                        ' A sloped riser takes its width directly from WSEX.
                        BxWidth = WSEX(OutNo, PNo)
                End Select

                Select Case RiserShape(PNo)
                    Case "Circular", "Box"
                        ' Circular and box risers use five points: top-left at the riser crest,
                        ' top-right, bottom-right, bottom-left, and back to top-left. The outer
                        ' width is BxWidth plus one wall on each side.
                        Prxa(OutNo, 0) = CSng(BxWidth * -0.5 - StrokeWid)
                        Prya(OutNo, 0) = WSEL(OutNo, PNo)
                        Prxa(OutNo, 1) = CSng(BxWidth * -0.5 + BxWidth + StrokeWid)
                        Prya(OutNo, 1) = Prya(OutNo, 0)
                        Prxa(OutNo, 2) = Prxa(OutNo, 1)
                        Prya(OutNo, 2) = Ele(0, PNo)

                        ' The riser is carried down to the culvert invert when the invert is
                        ' positive and below the pond bottom. Otherwise it stops at the pond
                        ' bottom.
                        If CSR(1, PNo) > 0 And ActiveCulv(1, PNo) = True And CSI(1, PNo) < Ele(0, PNo) And CSI(1, PNo) > 0 Then
                            Prya(OutNo, 2) = CSI(1, PNo)
                        End If

                        Prxa(OutNo, 3) = Prxa(OutNo, 0)
                        Prya(OutNo, 3) = Prya(OutNo, 2)
                        Prxa(OutNo, 4) = Prxa(OutNo, 0)
                        Prya(OutNo, 4) = Prya(OutNo, 0)

                    ' A sloped riser's top runs from WSEL on the left to WSELUp on the right.
                    Case "Sloped"
                        Prxa(OutNo, 0) = CSng(BxWidth * -0.5)
                        Prya(OutNo, 0) = WSEL(OutNo, PNo)
                        Prxa(OutNo, 1) = CSng(BxWidth * -0.5 + BxWidth)
                        Prya(OutNo, 1) = WSELUp(OutNo, PNo)
                        Prxa(OutNo, 2) = Prxa(OutNo, 1)
                        Prya(OutNo, 2) = Ele(0, PNo)

                        If CSR(1, PNo) > 0 And ActiveCulv(1, PNo) = True And CSI(1, PNo) < Ele(0, PNo) And CSI(1, PNo) > 0 Then
                            Prya(OutNo, 2) = CSI(1, PNo)
                        End If

                        Prxa(OutNo, 3) = Prxa(OutNo, 0)
                        Prya(OutNo, 3) = Prya(OutNo, 2)
                        Prxa(OutNo, 4) = Prxa(OutNo, 0)
                        Prya(OutNo, 4) = Prya(OutNo, 0)
                        Prxa(OutNo, 5) = 0
                        Prya(OutNo, 5) = 0
                        Prxa(OutNo, 6) = 0
                        Prya(OutNo, 6) = 0
                End Select

                ' Last index of the closed five-point outline. Slots 5 and 6 of the sloped case
                ' are never drawn.
                Dim myp1 As Object = 4

                Myp = New System.Windows.Shapes.Path
                Myp.Name = "Riser"
                Myp.Cursor = System.Windows.Input.Cursors.Hand
                Myp.ToolTip = WType(OutNo, PNo) & " Structure"
                sData = ""

                ' Circular risers use RiserBrush. Box and sloped risers use WhiteSmoke with a 2 px
                ' border. Any other RiserShape value leaves the path without a stroke or fill.
                Select Case RiserShape(PNo)
                    Case "Circular"
                        Myp.Stroke = Brushes.Gray
                        Myp.Fill = RiserBrush
                        Myp.StrokeThickness = 1
                    Case "Box"
                        Myp.Stroke = Brushes.Gray
                        Myp.Fill = Brushes.WhiteSmoke
                        Myp.StrokeThickness = 2
                    Case "Sloped"
                        Myp.Stroke = Brushes.Gray
                        Myp.Fill = Brushes.WhiteSmoke
                        Myp.StrokeThickness = 2
                End Select

                ' The x offset puts the riser's outer right wall on the culvert entrance. Prxa(1,
                ' 1) is BxWidth/2 + StrokeWid, and subtracting BxWidth/2 + StrokeWid leaves
                ' SlottedPipes exactly. The left wall lands at SlottedPipes - BxWidth -
                ' 2*StrokeWid.
                sData = " M " &
                    Convert.ToString(XCanvasPlPr(SlottedPipes + Prxa(OutNo, 0) + CenterX - BxWidth * 0.5 - StrokeWid), CultureInfo.InvariantCulture) & "," &
                    Convert.ToString(YCanvasPlPr(Prya(OutNo, 0) - Ele(0, PNo)), CultureInfo.InvariantCulture)
                For X = 1 To myp1
                    sData = sData & " L " &
                    Convert.ToString(XCanvasPlPr(SlottedPipes + Prxa(OutNo, X) + CenterX - BxWidth * 0.5 - StrokeWid), CultureInfo.InvariantCulture) & "," &
                    Convert.ToString(YCanvasPlPr(Prya(OutNo, X) - Ele(0, PNo)), CultureInfo.InvariantCulture)
                Next

                Myp.Data = Geometry.Parse(sData)
                CanvasPlPr.Children.Add(Myp)

                ' OutNo is reused as the loop counter from here on. Code after this block reaches
                ' the outlet culvert through the literal index 1.
                For OutNo = 2 To MaxOutlets
                    ' Every active weir mounted on the riser that has a length gets a bar. Several
                    ' bars can stack at the same x.
                    If WSM(OutNo, PNo) = True And ActiveWeir(OutNo, PNo) = True And WSL(OutNo, PNo) > 0 Then
                        Dim weirPath As New System.Windows.Shapes.Path

                        ' StrokeWid is in plan units, and CanvasPlPr.Width / (xMax - xMin) turns
                        ' it into pixels. Example: a 0.5 ft wall on a 1000 px canvas spanning 110
                        ' ft gives about 4.5 px.
                        weirPath.StrokeThickness = StrokeWid * CanvasPlPr.Width / (xMax - xMin)
                        weirPath.Stroke = Brushes.DimGray
                        weirPath.Opacity = 0.8
                        weirPath.ToolTip = WType(OutNo, PNo) & " Weir"

                        Y1 = YCanvasPlPr(WSEL(OutNo, PNo) - Ele(0, PNo))
                        ' Weirs mounted on the riser are skipped by the first weir loop, so their
                        ' Prxa(OutNo, 0) is still 0 here. X1 is therefore the riser's outer left
                        ' wall, moved 2 px inward. The line runs from the weir crest up to the
                        ' riser crest WSEL(1).
                        X1 = XCanvasPlPr(SlottedPipes + Prxa(OutNo, 0) + CenterX - BxWidth - StrokeWid * 2) + 2
                        X2 = X1
                        Y2 = YCanvasPlPr(WSEL(1, PNo) - Ele(0, PNo))

                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        weirPath.Data = Geometry.Parse(sData)
                        CanvasPlPr.Children.Add(weirPath)
                    End If
                Next OutNo

                ' Active orifices in slots 2 and up are drawn the same way, at the same x as the
                ' mounted weirs, from their invert up one rise.
                For OutNo = 2 To MaxOutlets
                    If CulvType(OutNo, PNo) = "Orifice" And CSR(OutNo, PNo) > 0 And ActiveCulv(OutNo, PNo) = True Then
                        Dim orificePath As New System.Windows.Shapes.Path

                        ' This uses the same wall-to-pixel scaling as the weir bars.
                        orificePath.StrokeThickness = StrokeWid * CanvasPlPr.Width / (xMax - xMin)
                        orificePath.Stroke = Brushes.DimGray
                        orificePath.Opacity = 0.8
                        orificePath.ToolTip = "Orifice"

                        Y1 = YCanvasPlPr(CSI(OutNo, PNo) - Ele(0, PNo))
                        X1 = XCanvasPlPr(SlottedPipes + CenterX - BxWidth - StrokeWid * 2) + 2
                        X2 = X1
                        Y2 = YCanvasPlPr(CSI(OutNo, PNo) + CSR(OutNo, PNo) / InchesPerFt - Ele(0, PNo))

                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        orificePath.Data = Geometry.Parse(sData)
                        CanvasPlPr.Children.Add(orificePath)
                    End If
                Next OutNo
            Else
                ' With no riser, an active perforated pipe in slot 5 stands in for the headwall.
                ' Otherwise a headwall 1 ft wide (scaled) and 1.5 rises tall is drawn left of the
                ' entrance.
                If CulvType(5, PNo) = "Perf" And CSR(5, PNo) > 0 And ActiveCulv(5, PNo) = True Then
                Else

                    'Draw Headwall
                    Myp = New System.Windows.Shapes.Path
                    ' The headwall is a closed five-point rectangle, StrokeWid wide, just left of
                    ' the culvert entrance, running from the invert up 1.5 rises.
                    Dim HdwlData As String = ""
                    Dim HdwlLngth As Single = 0
                    Myp.ToolTip = CulvType(1, PNo) & " Headwall"
                    Myp.Stroke = Brushes.Gray
                    Myp.Fill = Brushes.WhiteSmoke
                    Myp.StrokeThickness = 2
                    Y1 = YCanvasPlPr(CSI(1, PNo) - Ele(0, PNo))
                    Y2 = YCanvasPlPr(CSng(CSI(1, PNo) - Ele(0, PNo) + CSR(1, PNo) * 1.5 / InchesPerFt))
                    HdwlLngth = Y2
                    StrokeWid = 1 * SIFeetFactor
                    X1 = XCanvasPlPr(SlottedPipes + CenterX - StrokeWid)
                    X2 = XCanvasPlPr(SlottedPipes + CenterX)
                    HdwlData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    HdwlData = HdwlData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    HdwlData = HdwlData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    HdwlData = HdwlData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    HdwlData = HdwlData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    Myp.Data = Geometry.Parse(HdwlData)
                    CanvasPlPr.Children.Add(Myp)

                End If
            End If

            'Restrictor plate
            Select Case CSRPType(1, PNo)
                Case 1
                    ' Example: invert 101.5 and an 18 in rise, with InchesPerFt at 12, accept a
                    ' plate elevation between 101.5 and 103, exclusive.
                    If CSRP(1, PNo) > CSI(1, PNo) And CSRP(1, PNo) < CSI(1, PNo) + CSR(1, PNo) / InchesPerFt Then
                        Myp = New System.Windows.Shapes.Path
                        Myp.StrokeThickness = 6
                        Myp.Stroke = Brushes.SlateGray
                        Myp.Fill = Brushes.SlateGray
                        Myp.ToolTip = "Restrictor Plate"
                        Myp.Name = "Restrictor"

                        Y1 = YCanvasPlPr(CSRP(1, PNo) - Ele(0, PNo))
                        ' With a riser the plate spans one culvert rise. Otherwise it extends 1.25
                        ' rises above the invert so it shows past the pipe.
                        If ExistingOrifice = True Then
                            Y2 = YCanvasPlPr(CSRP(1, PNo) - Ele(0, PNo) + CSR(1, PNo) / InchesPerFt)
                        Else
                            Y2 = YCanvasPlPr(CSng(CSI(1, PNo) - Ele(0, PNo) + 1.25 * CSR(1, PNo) / InchesPerFt))
                        End If

                        ' The plate is centered half its 6 px stroke left of the culvert entrance,
                        ' so it sits on the entrance face.
                        X1 = CSng(XCanvasPlPr(SlottedPipes + CenterX) - Myp.StrokeThickness * 0.5)
                        X2 = X1
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        Myp.Data = Geometry.Parse(sData)
                        CanvasPlPr.Children.Add(Myp)
                    End If
                Case 2
                    Myp = New System.Windows.Shapes.Path
                    Myp.StrokeThickness = 6
                    Myp.Stroke = Brushes.SlateGray
                    Myp.Fill = Brushes.SlateGray
                    Myp.ToolTip = "Restrictor Plate"
                    Myp.Name = "Restrictor"

                    ' The type 2 dark bar starts at the invert. Its top follows the same riser
                    ' rule as type 1.
                    Y1 = YCanvasPlPr(CSI(1, PNo) - Ele(0, PNo))
                    If ExistingOrifice = True Then
                        Y2 = YCanvasPlPr(CSRP(1, PNo) - Ele(0, PNo) + CSR(1, PNo) / InchesPerFt)
                    Else
                        Y2 = YCanvasPlPr(CSng(CSI(1, PNo) - Ele(0, PNo) + 1.25 * CSR(1, PNo) / InchesPerFt))
                    End If

                    X1 = CSng(XCanvasPlPr(SlottedPipes + CenterX) - Myp.StrokeThickness * 0.5)
                    X2 = X1
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    Myp.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(Myp)

                    ' The light segment is added after the dark plate so it paints over it and
                    ' shows the plate opening of CSRPDia inches above CSRP.
                    Myp = New System.Windows.Shapes.Path
                    Myp.StrokeThickness = 6
                    Myp.Stroke = Brushes.WhiteSmoke
                    Myp.Fill = Brushes.WhiteSmoke
                    Myp.ToolTip = "Restrictor Plate"
                    Myp.Name = "Restrictor"

                    Y1 = YCanvasPlPr(CSRP(1, PNo) - Ele(0, PNo))
                    Y2 = YCanvasPlPr(CSRP(1, PNo) - Ele(0, PNo) + CSRPDia(1, PNo) / InchesPerFt)

                    X1 = CSng(XCanvasPlPr(SlottedPipes + CenterX) - Myp.StrokeThickness * 0.5)
                    X2 = X1
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    Myp.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(Myp)
            End Select
        End If

        ' Perforated pipes are searched from slot 2. With a riser, the pipe becomes a plate on the
        ' riser wall. Without one, it gets its own box and a row of orifice lines.
        For OutNo = 2 To MaxOutlets
            If CulvType(OutNo, PNo) = "Perf" And CSR(OutNo, PNo) > 0 And ActiveCulv(OutNo, PNo) = True Then

                ' Here ExistingOrifice means a riser was drawn above, so Prxa(1, 0), BxWidth and
                ' StrokeWid still hold the riser's values.
                If ExistingOrifice = True Then
                    Dim orificePath As New System.Windows.Shapes.Path
                    orificePath.Name = "PerfRiser"
                    orificePath.Cursor = System.Windows.Input.Cursors.Hand
                    orificePath.ToolTip = orificePath.Name & " as Orifice Plate"
                    sData = ""
                    orificePath.Fill = Brushes.SlateGray
                    orificePath.Stroke = Brushes.SlateGray
                    orificePath.StrokeThickness = 6
                    Y1 = YCanvasPlPr(CSI(OutNo, PNo) - Ele(0, PNo))
                    Y2 = YCanvasPlPr(CSI(OutNo, PNo) - Ele(0, PNo) + RL(OutNo, PNo))
                    ' With a riser present, the perforated pipe is drawn as a plate on the riser's
                    ' outer left wall, the same x the riser outline starts from. It runs from its
                    ' invert for length RL.
                    X1 = XCanvasPlPr(CSng(SlottedPipes + Prxa(1, 0) + CenterX - BxWidth * 0.5 - StrokeWid))
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    orificePath.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(orificePath)

                Else

                    'Display perforated riser
                    BxWidth = 2 * SIFeetFactor
                    ' The width has a 2 ft floor (scaled by SIFeetFactor). When CSM is set, it may
                    ' grow to CSS × (CSN + 1) inches. Example: CSS 6 and CSN 3 give 24 in, or 2
                    ' ft.
                    TempPoints = ((CSS(1, PNo) * CSN(1, PNo) + CSS(1, PNo)) / InchesPerFt)
                    If CSM(OutNo, PNo) = True And BxWidth < TempPoints Then
                        BxWidth = TempPoints
                    End If

                    ' The box is a closed five-point outline, so its arrays hold indexes 0 to 4.
                    Dim myp1 As Object = 4
                    Dim Prxarp(CInt(myp1)) As Single
                    Dim Prvarp(CInt(myp1)) As Single
                    Prxarp(0) = BxWidth * -0.5
                    ' The box top is the pipe invert plus its length RL plus half a rise. Its
                    ' bottom is the pond bottom elevation.
                    Prvarp(0) = CSI(OutNo, PNo) + RL(OutNo, PNo) + CSR(OutNo, PNo) / InchesPerFt * 0.5
                    Prxarp(1) = Prxarp(0) + BxWidth
                    Prvarp(1) = Prvarp(0)
                    Prxarp(2) = Prxarp(1)
                    Prvarp(2) = Ele(0, PNo)

                    Prxarp(3) = Prxarp(0)
                    Prvarp(3) = Prvarp(2)
                    Prxarp(4) = Prxarp(0)
                    Prvarp(4) = Prvarp(0)

                    Dim orificePath As New System.Windows.Shapes.Path
                    orificePath.Name = "PerfRiser"
                    orificePath.Cursor = System.Windows.Input.Cursors.Hand
                    orificePath.ToolTip = orificePath.Name
                    sData = ""
                    orificePath.Fill = RiserBrush
                    orificePath.Stroke = Brushes.Gray
                    orificePath.StrokeThickness = 2
                    ' The perf riser's left edge sits at SlottedPipes - BxWidth and its right edge
                    ' at SlottedPipes, which is the culvert entrance.
                    sData = " M " &
                             Convert.ToString(XCanvasPlPr(Prxarp(0) + CenterX + SlottedPipes - BxWidth * 0.5), CultureInfo.InvariantCulture) & "," &
                             Convert.ToString(YCanvasPlPr(Prvarp(0) - Ele(0, PNo)), CultureInfo.InvariantCulture)
                    For X = 1 To myp1
                        sData = sData & " L " &
                                 Convert.ToString(XCanvasPlPr(Prxarp(X) + CenterX + SlottedPipes - BxWidth * 0.5), CultureInfo.InvariantCulture) & "," &
                                 Convert.ToString(YCanvasPlPr(Prvarp(X) - Ele(0, PNo)), CultureInfo.InvariantCulture)
                    Next
                    orificePath.Data = Geometry.Parse(sData)

                    CanvasPlPr.Children.Add(orificePath)

                    'Display perf pipe orifices
                    myp1 = RL(OutNo, PNo) / (CSR(OutNo, PNo) / InchesPerFt) + 2
                    ReDim Prxarp((myp1 * 3) + 1)
                    ReDim Prvarp((myp1 * 3) + 1)
                    Dim MaxNO As Integer = (myp1 * 3) - 3
                    ' Lines are evenly spaced from the invert up to the invert plus RL. Example:
                    ' RL 2 and a rise of 0.5 give 6, so MaxNO is 15 and X runs 0, 3, ..., 15. The
                    ' six lines sit every 0.4, from 0 to 2 above the invert.
                    For X = 0 To MaxNO Step 3
                        Dim orificePath1 As New System.Windows.Shapes.Path
                        ' Each line spans the full box width and uses the same horizontal offset
                        ' as the box outline.
                        Prxarp(X) = CSng(BxWidth * -0.5)
                        Prvarp(X) = CSI(OutNo, PNo) + (RL(OutNo, PNo) / ((myp1 * 3) - 3)) * X
                        Prxarp(X + 1) = CSng(BxWidth * 0.5)
                        Prvarp(X + 1) = Prvarp(X)
                        sData = ""

                        orificePath1.Stroke = Brushes.Gray
                        orificePath1.StrokeThickness = 6
                        sData = sData & " M " &
                            Convert.ToString(XCanvasPlPr(Prxarp(X) + CenterX + SlottedPipes - BxWidth * 0.5), CultureInfo.InvariantCulture) & "," &
                            Convert.ToString(YCanvasPlPr(Prvarp(X) - Ele(0, PNo)), CultureInfo.InvariantCulture)
                        sData = sData & " L " &
                            Convert.ToString(XCanvasPlPr(Prxarp(X + 1) + CenterX + SlottedPipes - BxWidth * 0.5), CultureInfo.InvariantCulture) & "," &
                            Convert.ToString(YCanvasPlPr(Prvarp(X + 1) - Ele(0, PNo)), CultureInfo.InvariantCulture)
                        orificePath1.Data = Geometry.Parse(sData)
                        CanvasPlPr.Children.Add(orificePath1)
                    Next
                End If
                Exit For 'only one perforated pipe expected
            End If
        Next OutNo

        ' Legend cursor in pixels. Each entry advances by its label width plus the 20 px swatch, a
        ' 5 px gap and 12 px of spacing. Entries appear in order: tailwater, peak surface, storage
        ' layers.
        TailSiftX = 0

        '----------------------------------------------------------------------------
        'Tailwater plot
        '----------------------------------------------------------------------------
        If FPFixedTW(HydNo, IdfIndex) > Ele(0, PNo) Then
            CurrentDepth = FPFixedTW(HydNo, IdfIndex) - Ele(0, PNo)
            Dim ThePath1 As New System.Windows.Shapes.Path
            'Draw TW
            ThePath1.Name = "Tailwater"
            ThePath1.ToolTip = "Tailwater"
            ThePath1.Cursor = System.Windows.Input.Cursors.Hand
            sData = ""
            ThePath1.Stroke = IDFColors(5)
            ThePath1.StrokeThickness = 4
            ThePath1.Opacity = 0.7
            Select Case ShapeNdx
                Case 0
                    ' This is the same interpolation as for the culvert invert. If no row reaches
                    ' the tailwater depth, LblYBase keeps whatever value it last had.
                    For X = 1 To Grows
                        If Stg(ShapeNdx, X, PNo) >= CurrentDepth Then
                            WSStg = CurrentDepth - Stg(ShapeNdx, X - 1, PNo)
                            dhgx = Stg(ShapeNdx, X, PNo) - Stg(ShapeNdx, X - 1, PNo)
                            FPLwrWid = YBase(X - 1)
                            FPUppWid = YBase(X)
                            LblYBase = FPLwrWid + WSStg * (FPUppWid - FPLwrWid) / dhgx
                            Exit For
                        End If
                    Next X
                    X1 = XCanvasPlPr(CSng(CenterX + LblYBase * 0.5))
                    Y1 = YCanvasPlPr(CurrentDepth)
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    X2 = XCanvasPlPr(xLow + xMajorPts * Xtick)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                Case 1
                    ' Example: bottom 20, depth 2 and slope 3 give 32, so the line starts 16 right
                    ' of center.
                    X1 = BtmLength(PNo) + 2 * CurrentDepth * BtmSS(PNo)
                    X1 = XCanvasPlPr(CSng(CenterX + X1 * 0.5))
                    Y1 = YCanvasPlPr(CurrentDepth)
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    X2 = XCanvasPlPr(xLow + xMajorPts * Xtick)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            End Select
            ThePath1.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(ThePath1)

            Dim LegendPath As New System.Windows.Shapes.Path
            LegendPath.Opacity = 0.45
            LegendPath.Stroke = ThePath1.Stroke
            LegendPath.StrokeThickness = 10
            LegendPath.Fill = ThePath1.Stroke
            ' Legend entries start 1% of the canvas width left of the grid, at 92% of the canvas
            ' height, shifted right by TailSiftX.
            X1 = CSng(XCanvasPlPr(xLow) - 0.01 * CanvasPlPr.Width + TailSiftX)
            Y1 = CSng((CanvasPlPr.Height) * 0.92)
            X2 = X1 + 20
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            LegendPath.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(LegendPath)

            TextFix = New Label
            TextFix.Content = "Tailwater @ " & Format(FPFixedTW(HydNo, IdfIndex), UnitFormat)
            TextFix.Foreground = Brushes.Black
            TextFix.FontFamily = New FontFamily("Arial italic")
            TextFix.FontSize = 12.0
            TextFix.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sizeoflabel = TextFix.DesiredSize
            X1 = X2 + 5
            ' Example: a 120 px label moves the next entry 120 + 20 + 5 + 12 = 157 px right.
            TailSiftX = CSng(TailSiftX + sizeoflabel.Width + 20.0 + 5.0 + 12.0)
            Canvas.SetLeft(TextFix, CDbl(X1))
            Canvas.SetTop(TextFix, Y1 - sizeoflabel.Height * 0.5)
            CanvasPlPr.Children.Add(TextFix)

        End If
        '-----------------------------------------------------------------------------
        'Peak water surface
        '-----------------------------------------------------------------------------
        If MElev > 0 Then
            ShapeNdx = Ndx0
            ThisPBrush = New SolidColorBrush(Color.FromRgb(37, 141, 218))
            LblCor = MElev - Ele(0, PNo)
            Y = IdfIndex 'Only one return period
            If ActiveP(Y) = True Then

                Dim ThePath1 As New System.Windows.Shapes.Path

                ThePath1.Opacity = 0.45
                ThePath1.Stroke = ThisPBrush
                ThePath1.StrokeThickness = 1
                ThePath1.Fill = ThisPBrush
                sData = ""
                Select Case ShapeNdx
                    Case 0
                        For X = 1 To Grows
                            If Stg(ShapeNdx, X, PNo) >= LblCor Then
                                WSStg = LblCor - Stg(ShapeNdx, X - 1, PNo)
                                dhgx = Stg(ShapeNdx, X, PNo) - Stg(ShapeNdx, X - 1, PNo)
                                FPLwrWid = YBase(X - 1)
                                FPUppWid = YBase(X)
                                LblYBase = FPLwrWid + WSStg * (FPUppWid - FPLwrWid) / dhgx
                                Exit For
                            End If
                        Next X
                        ' The polygon starts on the left bank at the peak depth. wTailXL and
                        ' wTailYL store the matching right bank point, where the polygon ends.
                        X1 = XCanvasPlPr(CSng(CenterX - LblYBase * 0.5))
                        Y1 = YCanvasPlPr(LblCor)
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        wTailXL = XCanvasPlPr(CSng(CenterX + LblYBase * 0.5))
                        wTailYL = Y1
                    Case 1
                        ' wTailXL first holds the surface width, then is replaced by the right
                        ' bank's canvas x.
                        wTailXL = BtmLength(PNo) + 2 * LblCor * BtmSS(PNo)
                        X1 = XCanvasPlPr(CSng(CenterX - wTailXL * 0.5))
                        Y1 = YCanvasPlPr(LblCor)
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        wTailXL = XCanvasPlPr(CSng(CenterX + wTailXL * 0.5))
                        wTailYL = Y1
                End Select
                For X = Grows To 0 Step -1
                    ' Only entries 0..Ndx of StgPts were filled and the rest are still 0, so the >
                    ' 0 test skips both unfilled entries and the bottom row. The bottom row is
                    ' added explicitly below. Rows are walked top to bottom on the left bank, then
                    ' bottom to top on the right, so the fill closes into one polygon.
                    If StgPts(X) < LblCor And StgPts(X) > 0 Then
                        X2 = XCanvasPlPr(CSng(CenterX - YBase(X) * 0.5))
                        Y2 = YCanvasPlPr(StgPts(X))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    End If
                Next X
                ' The two bottom corners are always added, so the polygon reaches the floor even
                ' when no other row lies below the surface.
                X2 = XCanvasPlPr(CSng(CenterX - YBase(0) * 0.5))
                Y2 = YCanvasPlPr(StgPts(0))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                X2 = XCanvasPlPr(CSng(CenterX + YBase(0) * 0.5))
                Y2 = YCanvasPlPr(StgPts(0))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                For X = 1 To Grows
                    If StgPts(X) < LblCor And StgPts(X) > 0 Then
                        X2 = XCanvasPlPr(CSng(CenterX + YBase(X) * 0.5))
                        Y2 = YCanvasPlPr(StgPts(X))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    End If
                Next X
                ' The figure is not closed explicitly. A Path fills an open figure as if it were
                ' closed, so the fill runs back to the left bank.
                sData = sData & " L " & Convert.ToString(wTailXL, CultureInfo.InvariantCulture) & "," & Convert.ToString(wTailYL, CultureInfo.InvariantCulture)
                ThePath1.Data = Geometry.Parse(sData)
                CanvasPlPr.Children.Add(ThePath1)

                ThePath1 = New System.Windows.Shapes.Path
                ThePath1.Opacity = 0.45
                ThePath1.Stroke = ThisPBrush
                ThePath1.StrokeThickness = 10
                ThePath1.Fill = ThisPBrush
                X1 = CSng(XCanvasPlPr(xLow) - 0.01 * CanvasPlPr.Width + TailSiftX)
                Y1 = CSng((CanvasPlPr.Height) * 0.92)
                X2 = X1 + 20
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                ThePath1.Data = Geometry.Parse(sData)
                CanvasPlPr.Children.Add(ThePath1)

                TextFix = New Label
                ' GetReturnPeriod turns the index into the period shown in the legend label.
                TextFix.Content = GetReturnPeriod(Y) & "-yr W.S. @ " & Format(MElev, UnitFormat)
                TextFix.Foreground = Brushes.Black
                TextFix.FontFamily = New FontFamily("Arial italic")
                TextFix.FontSize = 12.0
                TextFix.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sizeoflabel = TextFix.DesiredSize
                X1 = X2 + 5
                TailSiftX = CSng(TailSiftX + sizeoflabel.Width + 20.0 + 5.0 + 12.0)
                Canvas.SetLeft(TextFix, CDbl(X1))
                Canvas.SetTop(TextFix, Y1 - sizeoflabel.Height * 0.5)
                CanvasPlPr.Children.Add(TextFix)

            End If
        End If

        'FILLED LAYERS WITH HGL
        '-----------------------
        Recession = False
        ' Layers run from 4 down to 1, so layer 1 is added last and sits on top. Layers with no
        ' volume or no stage are skipped, and every drawn layer advances the legend.
        If EDLinesCheck.IsChecked And CurrentStor > 0 Then
            ' Each layer is filled like the peak surface, up to the stage that GetFSPStage gives
            ' for its volume, and gets its own legend entry.
            For Y = 4 To 1 Step -1
                HGLStg = PondCalcs.GetFSPStage(FSpVol(Y, PNo), PNo) 'Returns the stage of the current FSpVol
                If FSpVol(Y, PNo) > 0 And HGLStg > 0 Then
                    ShapeNdx = Ndx0

                    Dim PlnColor_1 As New SolidColorBrush
                    ' Layers use the even entries of HGLColors: 2, 4, 6 and 8.
                    PlnColor_1 = HGLColors(Y * 2)

                    Dim ThePath1 As New System.Windows.Shapes.Path
                    ThePath1.Opacity = 0.3
                    ThePath1.Stroke = PlnColor_1
                    ThePath1.StrokeThickness = 1
                    ThePath1.Fill = PlnColor_1
                    ThePath1.ToolTip = FSpDescr(Y, PNo) & " @ " & Format(FSpVol(Y, PNo), "#,##0") & " (" & UnitVol & ")"
                    sData = ""

                    Select Case ShapeNdx
                        Case 0
                            For X = 1 To Grows
                                If Stg(ShapeNdx, X, PNo) >= HGLStg Then
                                    WSStg = HGLStg - Stg(ShapeNdx, X - 1, PNo)
                                    dhgx = Stg(ShapeNdx, X, PNo) - Stg(ShapeNdx, X - 1, PNo)
                                    FPLwrWid = YBase(X - 1)
                                    FPUppWid = YBase(X)
                                    LblYBase = FPLwrWid + WSStg * (FPUppWid - FPLwrWid) / dhgx
                                    Exit For
                                End If
                            Next X

                            X1 = XCanvasPlPr(CSng(CenterX - LblYBase * 0.5))
                            Y1 = YCanvasPlPr(HGLStg)
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            wTailXL = XCanvasPlPr(CSng(CenterX + LblYBase * 0.5))
                            wTailYL = Y1
                        Case 1
                            wTailXL = BtmLength(PNo) + 2 * HGLStg * BtmSS(PNo)
                            X1 = XCanvasPlPr(CSng(CenterX - wTailXL * 0.5))
                            Y1 = YCanvasPlPr(HGLStg)
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            wTailXL = XCanvasPlPr(CSng(CenterX + wTailXL * 0.5))
                            wTailYL = Y1
                    End Select
                    For X = Grows To 0 Step -1
                        If StgPts(X) < HGLStg And StgPts(X) > 0 Then
                            X2 = XCanvasPlPr(CSng(CenterX - YBase(X) * 0.5))
                            Y2 = YCanvasPlPr(StgPts(X))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        End If
                    Next X
                    X2 = XCanvasPlPr(CSng(CenterX - YBase(0) * 0.5))
                    Y2 = YCanvasPlPr(StgPts(0))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    X2 = XCanvasPlPr(CSng(CenterX + YBase(0) * 0.5))
                    Y2 = YCanvasPlPr(StgPts(0))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    For X = 1 To Grows
                        If StgPts(X) < HGLStg And StgPts(X) > 0 Then
                            X2 = XCanvasPlPr(CSng(CenterX + YBase(X) * 0.5))
                            Y2 = YCanvasPlPr(StgPts(X))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        End If
                    Next X
                    sData = sData & " L " & Convert.ToString(wTailXL, CultureInfo.InvariantCulture) & "," & Convert.ToString(wTailYL, CultureInfo.InvariantCulture)
                    ThePath1.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(ThePath1)

                    ThePath1 = New System.Windows.Shapes.Path

                    ThePath1.Opacity = 0.3
                    ThePath1.Stroke = PlnColor_1
                    ThePath1.StrokeThickness = 10
                    ThePath1.Fill = PlnColor_1
                    X1 = CSng(XCanvasPlPr(xLow) - 0.01 * CanvasPlPr.Width + TailSiftX)
                    Y1 = CSng((CanvasPlPr.Height) * 0.92)
                    X2 = X1 + 20
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    ThePath1.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(ThePath1)

                    TextFix = New Label
                    TextFix.Content = FSpDescr(Y, PNo) & " @ " & Format(FSpVol(Y, PNo), "#,##0") & " " & UnitVol
                    TextFix.Foreground = Brushes.Black
                    TextFix.FontFamily = New FontFamily("Arial italic")
                    TextFix.FontSize = 12.0
                    TextFix.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sizeoflabel = TextFix.DesiredSize
                    X1 = X2 + 5
                    TailSiftX = CSng(TailSiftX + sizeoflabel.Width + 20.0 + 5.0 + 12.0)
                    Canvas.SetLeft(TextFix, CDbl(X1))
                    Canvas.SetTop(TextFix, Y1 - sizeoflabel.Height * 0.5)
                    CanvasPlPr.Children.Add(TextFix)
                    Recession = True
                End If
            Next Y
        End If

        'ACTUAL POND BOTTOM
        '--------------------
        If Ndx > 0 Then
            Dim ThePath1 As New System.Windows.Shapes.Path

            ThePath1.Stroke = Brushes.Green
            ThePath1.StrokeThickness = 6
            ThePath1.Opacity = 0.6
            sData = ""
            ' X1 and Y1 are the top-left point. Y1 is reused for the return line across the top.
            X1 = XCanvasPlPr(CSng(CenterX - YBase(Ndx) * 0.5))
            Y1 = YCanvasPlPr(StgPts(Ndx))
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            For X = Ndx - 1 To 0 Step -1
                X2 = XCanvasPlPr(CSng(CenterX - YBase(X) * 0.5))
                ' Rows at stage 0 are lifted by half the 6 px stroke so the line sits on the
                ' bottom rather than straddling it.
                If StgPts(X) = 0 Then
                    Y2 = CSng(YCanvasPlPr(StgPts(X)) - ThePath1.StrokeThickness * 0.5)
                Else
                    Y2 = YCanvasPlPr(StgPts(X))
                End If
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next X
            X2 = XCanvasPlPr(CSng(CenterX + YBase(0) * 0.5))
            Y2 = CSng(YCanvasPlPr(StgPts(0)) - ThePath1.StrokeThickness * 0.5)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            For X = 1 To Ndx
                X2 = XCanvasPlPr(CSng(CenterX + YBase(X) * 0.5))
                Y2 = YCanvasPlPr(StgPts(X))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next X
            ' The top line runs back only to the weir's right edge, then moves without drawing to
            ' its left edge, so the notch stays open. When no weir was found, PrXmin and PrXmax
            ' are both 0 and the line is unbroken through the center.
            sData = sData & " L " & Convert.ToString(XCanvasPlPr(PrXmax + CenterX), CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " M " & Convert.ToString(XCanvasPlPr(PrXmin + CenterX), CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            ' The last segment stops a quarter stroke short of X1.
            sData = sData & " L " & Convert.ToString(X1 - ThePath1.StrokeThickness * 0.25, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            ThePath1.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(ThePath1)
        End If

        'Label Profile/Plan
        'Profile layer
        NewX = 0
        NewY = 0
        TextBlk = New TextBlock
        TextBlk.Text = "Profile"
        TextBlk.Name = "PondProfile"
        TextBlk.Cursor = System.Windows.Input.Cursors.Hand
        TextBlk.IsHitTestVisible = True
        ' These toggle labels are hit-testable and show a hand cursor, unlike the grid, axes and
        ' captions.
        TextBlk.Foreground = Brushes.LightGray
        TextBlk.FontFamily = New FontFamily("Arial Bold")
        TextBlk.FontSize = 20.0
        TextBlk.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizeoflabel = TextBlk.DesiredSize
        X1 = CSng(CanvasPlPr.Width * 0.5)
        Y1 = CSng(CanvasPlPr.Height * 0.96)
        Canvas.SetLeft(TextBlk, X1 - 1.0 * sizeoflabel.Width - 10.0)
        Canvas.SetTop(TextBlk, Y1 - 0.5 * sizeoflabel.Height)
        CanvasPlPr.Children.Add(TextBlk)
        NewX = X1 - 1.0 * sizeoflabel.Width - 10.0
        'Plan layer
        TextBlk = New TextBlock
        TextBlk.Text = "Plan"
        TextBlk.Name = "PondPlan"
        TextBlk.Cursor = System.Windows.Input.Cursors.Hand
        TextBlk.IsHitTestVisible = True
        TextBlk.Foreground = Brushes.Gray
        TextBlk.FontFamily = New FontFamily("Arial Bold")
        TextBlk.FontSize = 20.0
        TextBlk.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizeoflabel = TextBlk.DesiredSize
        Canvas.SetLeft(TextBlk, CDbl(X1 + 10))
        Canvas.SetTop(TextBlk, Y1 - 0.5 * sizeoflabel.Height)
        CanvasPlPr.Children.Add(TextBlk)
        NewY = X1 + 10 + 1.0 * sizeoflabel.Width
        'Upper/Lower if pond is connected to another pond
        If PondConnect(HydNo) = True Then
            'Upper layer
            TextBlk = New TextBlock
            TextBlk.Text = "Upper"
            TextBlk.Name = "UpperPond"
            TextBlk.Cursor = System.Windows.Input.Cursors.Hand
            TextBlk.IsHitTestVisible = True
            If UpperPondView = True Then
                TextBlk.Foreground = Brushes.LightGray
            Else
                TextBlk.Foreground = Brushes.Gray
            End If
            TextBlk.FontFamily = New FontFamily("Arial Bold")
            TextBlk.FontSize = 20.0
            TextBlk.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sizeoflabel = TextBlk.DesiredSize
            X1 = CSng(CanvasPlPr.Width * 0.5)
            Y1 = CSng(CanvasPlPr.Height * 0.96)
            ' Upper and Lower sit 30 px outside the Profile and Plan toggles. The selected pond
            ' view gets the lighter shade, as Profile does here.
            Canvas.SetLeft(TextBlk, NewX - 30.0 - 1.0 * sizeoflabel.Width)
            Canvas.SetTop(TextBlk, Y1 - 0.5 * sizeoflabel.Height)
            CanvasPlPr.Children.Add(TextBlk)
            'Lower layer
            TextBlk = New TextBlock
            TextBlk.Text = "Lower"
            TextBlk.Name = "LowerPond"
            TextBlk.Cursor = System.Windows.Input.Cursors.Hand
            TextBlk.IsHitTestVisible = True
            If UpperPondView = True Then
                TextBlk.Foreground = Brushes.Gray
            Else
                TextBlk.Foreground = Brushes.LightGray
            End If
            TextBlk.FontFamily = New FontFamily("Arial Bold")
            TextBlk.FontSize = 20.0
            TextBlk.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sizeoflabel = TextBlk.DesiredSize
            Canvas.SetLeft(TextBlk, NewY + 30.0)
            Canvas.SetTop(TextBlk, Y1 - 0.5 * sizeoflabel.Height)
            CanvasPlPr.Children.Add(TextBlk)
        End If

        'Populate the Stage-discharge table
        '----------------------------------
        If ChartGridOn = True And DoNotRefresh = False Then
            Dim ChartType As Integer
            Dim EndTime As Integer
            For Ndx = 1 To Pts
                ' The search stops at the first step past the time to peak whose flow falls under
                ' 0.5% of the peak, or under 0.01 scaled by SIQFactor. Ndx times Dur is the
                ' elapsed time. Example: a peak of 50 makes the first bound 0.25.
                If Ndx * Dur > Tpk(HydNo, IdfIndex) And (Hyd(Ndx, HydNo, IdfIndex) < 0.005 * Qpk(HydNo, IdfIndex) Or Hyd(Ndx, HydNo, IdfIndex) < 0.01 * SIQFactor) Then
                    Exit For
                End If
            Next

            ' If no step qualifies, the loop leaves Ndx at Pts + 1, so it is clamped to the last
            ' usable step.
            If Ndx >= Pts Then Ndx = Pts - 1

            EndTime = 180
            ' An end time over 180 units of Dur selects a table interval of 60. Anything shorter
            ' selects 1.
            If Ndx * Dur > EndTime Then
                ChartType = 60
            Else
                ChartType = 1
            End If

            ' SetupChartTable receives the end step and the chosen interval.
            SetupChartTable(Ndx, ChartType)
        End If
    End Sub

End Class
