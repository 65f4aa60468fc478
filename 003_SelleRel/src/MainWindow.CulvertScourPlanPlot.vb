' Draws a top-down plan of one culvert's barrels and the scour hole below its outlet onto
' CanvasCu, with the culvert chosen by the shared index CulvNo. PlotCulvScourPlan first derives
' plot extents from the scour arrays and the barrel span and rounds them into tick scales. It then
' sets the shared xMin, xMax, yMin and yMax bounds before any XCanvas or YCanvas conversion is
' called, so every drawing step has to come after that setup. Gridlines, axes and labels come
' next, then the scour outline, the barrel rectangles, and last the Profile and Plan text items.
' Children added later paint over earlier ones. Plot coordinates put the outlet at x = EndY and
' the barrel centerline at y = BeginY, and the axis labels are shown relative to those two points.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

    'Culvert Geometry Plan
    '
    '

    Private Sub PlotCulvScourPlan()
        StatusBar.Visibility = Visibility.Visible
        'Plot Top View of Structure
        Dim Y As Integer
        Dim S As Single
        Dim SideFall As Double          'Culvert side fall ratio (H:V)
        '
        Dim FontHeight As Double = 12
        Dim labelsize As Size
        Dim labelL As Label
        Dim CtlX1, CtlY1, CtlX2, CtlY2 As Single
        '
        'Clear Canvas
        CanvasCu.Children.Clear()
        '
        'Set canvas ratio
        If CanvasCu.ActualHeight > 0 And CanvasCu.ActualWidth > 0 Then
            ' CanvasRatio is refreshed only once the canvas has been laid out; before the first
            ' layout ActualHeight and ActualWidth are 0, and the previous ratio is kept.
            CanvasRatio = CanvasCu.ActualHeight / CanvasCu.ActualWidth
        End If
        'Save the canvas according e and width
        CanvasCu.Width = CanvasCu.ActualWidth
        ' Pinning Width and Height to the current actual size lets the placement code below read
        ' CanvasCu.Width and CanvasCu.Height as pixel sizes for margins and label offsets.
        CanvasCu.Height = CanvasCu.ActualHeight
        '
        yMax = 0
        yMin = 0
        ' The vertical extent starts as the largest ScourWs over points 1 to NPoints(CulvNo);
        ' because yMax was reset to 0 above, negative values leave it at 0.
        For ItemIndex = 1 To NPoints(CulvNo) : If ScourWs(CulvNo, ItemIndex) > yMax Then yMax = ScourWs(CulvNo, ItemIndex)
        Next ItemIndex
        ' The extent is widened to the total width of all barrels side by side, so the barrel
        ' group always fits; e.g. 3 barrels of span 6 need at least 18.
        If yMax < PSpan(CulvNo) * BarrelCount(CulvNo) Then yMax = PSpan(CulvNo) * BarrelCount(CulvNo)
        ' Rounding up differs by unit system: metric truncates and adds 1 (12.7 becomes 13),
        ' otherwise CInt rounds to nearest before adding 1 (12.7 becomes 14).
        If GoMetric Then yMax = Fix(yMax) + 1 Else yMax = CInt(yMax) + 1
        yMax = yMax * 1
        yMin = 0
        If yMax = 0 Then
            NothingToPlot("Culvert") : Exit Sub
        End If
        '
        xMin = 0
        xMax = 0
        'Find max X-Coordinate
        For ItemIndex = 1 To NPoints(CulvNo)
            If ScourLs(CulvNo, ItemIndex) > xMax Then xMax = ScourLs(CulvNo, ItemIndex)
        Next ItemIndex
        ' Without a positive scour length, or with zero ChannelFlow, there is nothing to lay out,
        ' so the routine reports it through NothingToPlot and returns before drawing anything.
        If xMax <= 0 Or ChannelFlow(CulvNo) = 0 Then
            NothingToPlot("Culvert") : Exit Sub
        End If
        '
        xMax = xMax + PRise(CulvNo)
        '
        'Set increment of X scale
        GetScx()
        ' xMax is rounded to whole ScaleX steps with two steps of headroom, and XTicks adds two
        ' more; e.g. xMax 37 with ScaleX 10 gives xMax 50 and XTicks 7, and since 70 >= 50 xMax
        ' becomes 60. xMax is replaced by margin bounds further down.
        xMax = (Fix(xMax / ScaleX) + 2) * ScaleX
        XTicks = Int(xMax / ScaleX) + 2
        If XTicks * ScaleX >= xMax Then xMax = xMax + ScaleX  'Small gap between last distance and end of axis
        '
        'Set increment of Y scale
        YTicks = 4
        BottomY = 0
        TopY = yMax
        ScaleY = Fix((TopY - BottomY) / YTicks)
        S = ScaleY
        ' ScaleY starts as a truncated quarter of the height, and this ladder snaps it down to a
        ' multiple of the largest step among 25, 20, 10, 5, 2 and 1 that fits, or to 0.5 when it
        ' is under 1; e.g. yMax 37 gives 9, which becomes 5, and yMax 60 gives 15, which becomes
        ' 10.
        If Fix(S / 25) * 25 = 0 Then
            If Fix(S / 20) * 20 = 0 Then
                If Fix(S / 10) * 10 = 0 Then
                    If Fix(S / 5) * 5 = 0 Then
                        If Fix(S / 2) * 2 = 0 Then
                            If Fix(S) = 0 Then
                                S = 0.5
                            Else
                                S = Fix(S)
                            End If
                        Else
                            S = Fix(S / 2) * 2
                        End If
                    Else
                        S = Fix(S / 5) * 5
                    End If
                Else
                    S = Fix(S / 10) * 10
                End If
            Else
                S = Fix(S / 20) * 20
            End If
        Else
            S = Fix(S / 25) * 25
        End If
        ' The tick count is recomputed for the snapped step, then nudged by one so the ticks reach
        ' TopY without overshooting it by more than a step.
        YTicks = (TopY - BottomY) / S
        If BottomY + S * YTicks < TopY Then
            YTicks = YTicks + 1
        ElseIf BottomY + S * YTicks > TopY + S Then
            YTicks = YTicks - 1
        End If
        ScaleY = S
        ' YTicks is forced even because BeginY below is the vertical midpoint of the ticked range
        ' and serves as the barrel centerline; with an even count the middle tick sits on BeginY
        ' and its labels read 0. An odd count drops a tick if the rest still reach TopY, otherwise
        ' it gains one.
        If YTicks Mod 2 <> 0 Then
            If BottomY + (YTicks - 1) * ScaleY >= TopY Then
                YTicks = YTicks - 1
            Else
                YTicks = YTicks + 1
            End If
        End If
        ' TopY snaps to the last tick, and the bounds add margins: 15% of the ticked span above,
        ' 22% of it below BottomY (the BottomY terms cancel), and 12.5% of the X span on each
        ' side, leaving room for labels and titles.
        TopY = BottomY + ScaleY * YTicks
        yMax = BottomY + 1.15 * (ScaleY * YTicks)
        yMin = BottomY - 0.11 * (BottomY + 2 * (ScaleY * YTicks) - BottomY)
        xMin = 0 - 0.125 * (ScaleX * XTicks)
        xMax = 0 + 1.125 * (ScaleX * XTicks)
        BeginX = 0
        '
        'Plot gridlines, and axis lables first
        'Gridlines start
        Dim Fls As New System.Windows.Shapes.Path
        Dim Div As Single
        '
        sData = ""
        With Fls
            .Stroke = Brushes.LightGray
            .StrokeThickness = 1
            .IsHitTestVisible = False
        End With
        '
        'Color
        Div = CInt(ScaleY * 2)
        If Div > 10 Then Div = Div / 2
        If Div >= 10 Then Div = 5               'M,1/5th
        ChartX1 = XCanvas(BeginX)
        ChartX2 = XCanvas(BeginX + XTicks * ScaleX)
        '
        For ItemIndex = 0 To YTicks - 1
            ' S advances from each major tick in steps of 1/Div, so the last subdivision lands on
            ' the next major tick; all the lines go into one path string and one Path element.
            S = ItemIndex
            For QIndex = 1 To Div
                S = S + 1 / Div
                ChartY1 = YCanvas(BottomY + (S) * ScaleY)
                ChartY2 = ChartY1
                ' Coordinates are written with InvariantCulture so the decimal separator is always
                ' a period, and the commas in the path markup stay unambiguous for Geometry.Parse.
                sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Next QIndex
        Next ItemIndex
        'Gridlines end
        Fls.Data = Geometry.Parse(sData)
        ' Gridlines are added before everything else so that later shapes and labels paint over
        ' them.
        CanvasCu.Children.Add(Fls)
        '
        'Vertical Axis start
        Dim BeginY As Double
        Dim EndY As Integer
        Dim AxX As New Path()
        '
        BeginY = BottomY + ScaleY * YTicks * 0.5
        EndY = BeginX + ScaleX * 2
        CenterXx = EndY
        CenterYy = BeginY
        sData = ""
        AxX.Stroke = Brushes.DarkSlateGray
        AxX.StrokeThickness = 1
        AxX.IsHitTestVisible = False
        ' Each X tick line runs from 1% of the canvas height beyond the bottom axis up to TopY,
        ' with its label centered under it. The labels subtract EndY, so the outlet reads 0 and
        ' the two ticks before it read negative, e.g. -20 and -10 with ScaleX 10.
        For ItemIndex = 0 To XTicks
            ChartX1 = XCanvas(BeginX + ItemIndex * ScaleX)
            ChartY1 = YCanvas(BottomY) + 0.01 * CanvasCu.Height
            ChartX2 = ChartX1
            ChartY2 = YCanvas(TopY)
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            '
            labelL = New Label
            labelL.IsHitTestVisible = False
            labelL.Content = Format(BeginX + ItemIndex * ScaleX - EndY, "0")
            labelL.Foreground = Brushes.Black
            labelL.FontFamily = New Windows.Media.FontFamily("Arial")
            labelL.FontSize = FontHeight
            labelL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            labelsize = labelL.DesiredSize
            Canvas.SetLeft(labelL, ChartX1 - 0.5 * labelsize.Width)
            Canvas.SetTop(labelL, ChartY1)
            CanvasCu.Children.Add(labelL)
        Next ItemIndex
        AxX.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(AxX)
        'Axis label start
        labelL = New Label
        labelL.IsHitTestVisible = False
        labelL.Content = "Distance (" & UnitFeet & ")"
        labelL.Foreground = Brushes.Black
        labelL.FontFamily = New Windows.Media.FontFamily("Arial")
        labelL.FontSize = FontHeight
        labelL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelsize = labelL.DesiredSize
        ' The distance title is centered on the last X tick, a little more than one label height
        ' below the bottom axis.
        ChartX1 = XCanvas(BeginX + XTicks * ScaleX)
        ChartY1 = YCanvas(BottomY)
        Canvas.SetLeft(labelL, ChartX1 - 0.5 * labelsize.Width)
        Canvas.SetTop(labelL, ChartY1 + 1.1 * labelsize.Height)
        CanvasCu.Children.Add(labelL)
        'Axis label end
        'Vertical Axis end
        '
        'Horiz Axis start
        Dim AxY As New Path()
        sData = ""
        AxY.Stroke = Brushes.DarkSlateGray
        AxY.StrokeThickness = 1
        AxY.IsHitTestVisible = False
        ' Each horizontal line overshoots the plot by 1% of the canvas width at both ends, and the
        ' same value is labelled at both ends.
        For Y = 0 To YTicks
            ChartX1 = XCanvas(BeginX) - 0.01 * CanvasCu.Width
            ChartX2 = XCanvas(BeginX + XTicks * ScaleX) + 0.01 * CanvasCu.Width
            '
            ChartY1 = YCanvas(BottomY + (Y) * ScaleY)
            ChartY2 = ChartY1
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            'Labels
            labelL = New Label
            ' Y labels are offsets from the centerline BeginY, truncated toward zero to two
            ' decimals before UnitFormat is applied, so one side of the barrels reads positive and
            ' the other reads negative.
            labelL.Content = Format(Fix((BottomY + (Y) * ScaleY - BeginY) * 100) / 100, UnitFormat)
            labelL.Foreground = Brushes.Black
            labelL.FontFamily = New Windows.Media.FontFamily("Arial")
            labelL.FontSize = FontHeight
            labelL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            labelsize = labelL.DesiredSize
            Canvas.SetLeft(labelL, ChartX1 - 1.2 * labelsize.Width)
            Canvas.SetTop(labelL, ChartY1 - 0.5 * labelsize.Height)
            CanvasCu.Children.Add(labelL)
            '
            labelL = New Label
            labelL.IsHitTestVisible = False
            labelL.Content = Format(Fix((BottomY + (Y) * ScaleY - BeginY) * 100) / 100, UnitFormat)
            labelL.Foreground = Brushes.Black
            labelL.FontFamily = New Windows.Media.FontFamily("Arial")
            labelL.FontSize = FontHeight
            labelL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            labelsize = labelL.DesiredSize
            Canvas.SetLeft(labelL, ChartX2 + 0.01 * CanvasCu.Width)
            Canvas.SetTop(labelL, ChartY1 - 0.5 * labelsize.Height)
            CanvasCu.Children.Add(labelL)
        Next Y
        AxY.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(AxY)
        'Axis label start
        labelL = New Label
        labelL.IsHitTestVisible = False
        labelL.Content = "Y (" & UnitFeet & ")"
        labelL.Foreground = Brushes.Black
        labelL.FontFamily = New Windows.Media.FontFamily("Arial")
        labelL.FontSize = FontHeight
        labelL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelsize = labelL.DesiredSize
        ' Both Y titles sit above TopY: one to the left of the left-hand labels, the other
        ' centered over the right-hand line ends.
        ChartX1 = XCanvas(BeginX) - 0.01 * CanvasCu.Width
        ChartY1 = YCanvas(TopY)
        Canvas.SetLeft(labelL, ChartX1 - 1.1 * labelsize.Width)
        Canvas.SetTop(labelL, ChartY1 - 1.5 * labelsize.Height)
        CanvasCu.Children.Add(labelL)
        '
        labelL = New Label
        labelL.IsHitTestVisible = False
        labelL.Content = "Y (" & UnitFeet & ")"
        labelL.Foreground = Brushes.Black
        labelL.FontFamily = New Windows.Media.FontFamily("Arial")
        labelL.FontSize = FontHeight
        labelL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelsize = labelL.DesiredSize
        ChartX1 = XCanvas(BeginX + XTicks * ScaleX) + 0.01 * CanvasCu.Width
        ChartY1 = YCanvas(TopY)
        Canvas.SetLeft(labelL, ChartX1 - 0.5 * labelsize.Width)
        Canvas.SetTop(labelL, ChartY1 - 1.5 * labelsize.Height)
        CanvasCu.Children.Add(labelL)
        'Axis label end
        'Horiz Axis end
        '
        'Show name to the upper left
        labelL = New Label
        labelL.IsHitTestVisible = False
        labelL.Content = CulvId(CulvNo) & " - Scour Geometry Plan"
        labelL.Foreground = Brushes.Gray
        labelL.FontFamily = New Windows.Media.FontFamily("Arial Bold")
        labelL.FontSize = 18
        labelL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelsize = labelL.DesiredSize
        ' The culvert title is centered over the middle of the X range, above the top gridline.
        ChartX1 = XCanvas(BeginX + XTicks * ScaleX * 0.5)
        ChartY1 = YCanvas(TopY)
        Canvas.SetLeft(labelL, ChartX1 - 0.5 * labelsize.Width)
        Canvas.SetTop(labelL, ChartY1 - 1.25 * labelsize.Height)
        CanvasCu.Children.Add(labelL)
        '
        'Culvert shapes start
        Dim magen As New Path
        Dim culvdist As Single
        Dim culvwsbottom As Single
        Dim culvwstop As Single
        Dim CulvSpan As Single
        Dim spanbuffer As Single
        '
        '
        culvdist = 0 + 2 * ScaleX                 'Begin culvert 2 units downstream of XS
        SideFall = 0.7                          'Ratio for side fall (H:V)
        culvwstop = 0
        culvwsbottom = 0
        spanbuffer = 0
        '
        'Compute CulvSpan buffer and cross-sectional area
        'Compute the top and bottom water surface point
        culvwsbottom = BarrelCount(CulvNo) - 1
        culvwsbottom = culvwsbottom * -0.5 - 1
        culvwsbottom = culvwsbottom + 1
        culvwstop = BarrelCount(CulvNo) - 1
        culvwstop = culvwstop * -0.5 - 1
        culvwstop = culvwstop + BarrelCount(CulvNo)
        CulvSpan = PSpan(CulvNo) * culvwstop
        '
        If Not ErrorHGL And CuCurrentCalc(CulvNo) Then
            magen = New Path
            If CheckHGLCulv.IsChecked Then
                magen.StrokeThickness = 6
                magen.Stroke = Brushes.DarkGreen
                magen.Fill = HGLBrush
                magen.Opacity = SideFall
            Else
                magen.StrokeThickness = 6
                magen.Stroke = Brushes.DarkGreen
                magen.Fill = EmbankBrush
                magen.Opacity = SideFall
            End If
            'Start at outside corner
            ChartX1 = XCanvas(EndY) - 3
            ChartY1 = YCanvas(BeginY + PSpan(CulvNo) * 0.5 + CulvSpan) + 3
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            '
            'Draw headwall start right-opening-curve top
            ChartX2 = XCanvas(EndY + ScourLoc(CulvNo))
            ChartY2 = YCanvas(BeginY + ScourWidth(CulvNo) * 0.5)
            ' Both control points of the flare share an X at a quarter of ScourLoc, one level with
            ' the start and one level with the widest point, which gives an eased S-shaped
            ' widening.
            CtlX1 = XCanvas(EndY + ScourLoc(CulvNo) * 0.25)
            CtlY1 = ChartY1
            CtlX2 = CtlX1
            CtlY2 = YCanvas(BeginY + ScourWidth(CulvNo) * 0.5)
            sData = sData & " C " & Convert.ToString(CtlX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CtlY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CtlX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CtlY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            'Draw water level start right-opening-curve bottom
            ChartX2 = XCanvas(EndY + ScourLength(CulvNo))
            ChartY2 = YCanvas(BeginY + PSpan(CulvNo) * 0.5 + CulvSpan)
            ' Both control points of the narrowing curve sit at 85% of ScourLength, one at the
            ' widest level and one at the group edge, so the hole stays wide until near its end.
            CtlX1 = XCanvas(EndY + ScourLength(CulvNo) * 0.85)
            CtlY1 = YCanvas(BeginY + ScourWidth(CulvNo) * 0.5)
            CtlX2 = CtlX1
            CtlY2 = ChartY2
            sData = sData & " C " & Convert.ToString(CtlX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CtlY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CtlX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CtlY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ' Past ScourLength the outline is a straight band as wide as the barrel group up to
            ' the last X tick; the path then crosses to the -Y edge and retraces the curves in
            ' mirror order.
            ChartX2 = XCanvas(BeginX + ScaleX * XTicks)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ChartY2 = YCanvas(BeginY - PSpan(CulvNo) * 0.5 - CulvSpan)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            '
            'Draw water level start right-opening-curve bottom
            ChartY2 = YCanvas(BeginY - PSpan(CulvNo) * 0.5 - CulvSpan)
            ChartX2 = XCanvas(EndY + ScourLength(CulvNo))
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            '
            'Draw water level start right-opening-curve top
            ChartX2 = XCanvas(EndY + ScourLoc(CulvNo))
            ChartY2 = YCanvas(BeginY - ScourWidth(CulvNo) * 0.5)
            CtlX1 = XCanvas(EndY + ScourLength(CulvNo) * 0.85)
            CtlY1 = YCanvas(BeginY - PSpan(CulvNo) * 0.5 - CulvSpan)
            CtlX2 = CtlX1
            CtlY2 = ChartY2
            sData = sData & " C " & Convert.ToString(CtlX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CtlY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CtlX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CtlY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            '
            'Draw final start coner headwall
            ChartX2 = ChartX1
            ChartY2 = YCanvas(BeginY - PSpan(CulvNo) * 0.5 - CulvSpan) - 3
            CtlX1 = XCanvas(EndY + ScourLoc(CulvNo) * 0.25)
            CtlY1 = YCanvas(BeginY - ScourWidth(CulvNo) * 0.5)
            CtlX2 = CtlX1
            CtlY2 = ChartY2
            sData = sData & " C " & Convert.ToString(CtlX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CtlY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CtlX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CtlY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            'Draw to startcorner
            sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            ' The final line back to the start closes the filled shape, and adding it before the
            ' barrels keeps the barrels painted on top of the scour fill.
            magen.Data = Geometry.Parse(sData)
            CanvasCu.Children.Add(magen)

        End If
        '
        'Draw culvert
        'Build the wall up from the bottom
        'Get width of wall in units
        Dim wallwidth As Single
        '
        wallwidth = (PRise(CulvNo) + DepthOfEmbed) * (PipeWallThickness - 1) * 0.5
        GetCulvWallColor()
        culvwstop = 0
        culvwsbottom = 0
        spanbuffer = 0
        'Compute the top and bottom water surface point
        culvwstop = BarrelCount(CulvNo) - 1
        culvwstop = culvwstop * -0.5 - 1
        culvwsbottom = BarrelCount(CulvNo) - 1
        culvwsbottom = culvwsbottom * -0.5 - 1.5
        '
        'Find scaling factors
        DeltaX = xMax - xMin
        DeltaY = yMax - yMin
        For QIndex = BarrelCount(CulvNo) To 1 Step -1
            Dim CuPath As New Path
            sData = ""
            ' Fill depends on the shape code: 1 and 7 use a fixed light gray, while 2 to 4 and all
            ' other shapes choose by material code, 0 or 3 against 1, 2, 4 or 5. Any other
            ' material code leaves Fill unset, so only the gray outline shows.
            Select Case CuShape(CulvNo)
                Case 1, 7
                    CuPath.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                    CuPath.StrokeThickness = 1
                Case 2, 3, 4
                    Select Case CulvMat(CulvNo)
                        Case 0, 3
                            CuPath.Fill = ArchCulvBrush
                        Case 1, 2, 4, 5
                            CuPath.Fill = CulvMetalBrush
                    End Select
                    CuPath.StrokeThickness = 1
                Case Else
                    Select Case CulvMat(CulvNo)
                        Case 0, 3
                            CuPath.Fill = CulvBrush
                        Case 1, 2, 4, 5
                            CuPath.Fill = CulvMetalBrush
                    End Select
                    CuPath.StrokeThickness = 1
            End Select
            CuPath.Stroke = Brushes.Gray
            culvwstop = culvwstop + 1
            ' culvwsbottom becomes this barrel's center offset; e.g. 2 barrels of span 4 give
            ' offsets -2 and +2, so the rectangles cover BeginY-4 to BeginY and BeginY to BeginY+4
            ' and share an edge.
            culvwsbottom = PSpan(CulvNo) * culvwstop
            'Draw the culvert
            'Barrel start, begin left point, draw to center, and back
            'START LEFT EDGE
            ChartX1 = XCanvas(0)
            ChartX2 = XCanvas(EndY)
            ChartY1 = YCanvas(BeginY - PSpan(CulvNo) * 0.5 + culvwsbottom)
            ChartY2 = ChartY1
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ChartY2 = YCanvas(BeginY + PSpan(CulvNo) * 0.5 + culvwsbottom)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ChartX2 = ChartX1
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            'Return back start point
            sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            CuPath.Data = Geometry.Parse(sData)
            CanvasCu.Children.Add(CuPath)
        Next QIndex
        ' The Profile and Plan TextBlocks are named, hit-testable and show a hand cursor;
        ' ScourPlanView swaps which of the two is gray and which is light gray.
        Dim LabelPathID As New TextBlock
        LabelPathID.Text = "Profile"
        LabelPathID.Name = "Profile"
        LabelPathID.Cursor = Cursors.Hand
        LabelPathID.IsHitTestVisible = True
        If ScourPlanView Then LabelPathID.Foreground = Brushes.Gray Else LabelPathID.Foreground = Brushes.LightGray
        LabelPathID.FontFamily = New Windows.Media.FontFamily("Arial Bold")
        LabelPathID.FontSize = 18
        LabelPathID.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelsize = LabelPathID.DesiredSize
        ' Both items share one row placed 1.9 label heights above the canvas bottom. Profile is
        ' shifted left of center by 1.9 of its own widths, and Plan is centered on the middle.
        ChartX1 = CanvasCu.Width * 0.5
        ChartY1 = CanvasCu.Height - labelsize.Height * 1.9
        Canvas.SetLeft(LabelPathID, ChartX1 - 1.9 * labelsize.Width)
        Canvas.SetTop(LabelPathID, ChartY1)
        CanvasCu.Children.Add(LabelPathID)
        '
        LabelPathID = New TextBlock
        LabelPathID.Text = "Plan"
        LabelPathID.Name = "Plan"
        LabelPathID.Cursor = Cursors.Hand
        LabelPathID.IsHitTestVisible = True
        If ScourPlanView Then LabelPathID.Foreground = Brushes.LightGray Else LabelPathID.Foreground = Brushes.Gray
        LabelPathID.FontFamily = New Windows.Media.FontFamily("Arial Bold")
        LabelPathID.FontSize = 18
        LabelPathID.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelsize = LabelPathID.DesiredSize
        Canvas.SetLeft(LabelPathID, ChartX1 - 0.5 * labelsize.Width)
        Canvas.SetTop(LabelPathID, ChartY1)
        CanvasCu.Children.Add(LabelPathID)
    End Sub

End Class
