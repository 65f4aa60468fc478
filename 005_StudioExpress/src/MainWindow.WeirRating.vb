' Draws a weir's depth-versus-discharge rating curve on CanvasWr and handles the button that
' clears the weir's data. PlotWrRating first turns the first and last rating points into rounded
' axis limits and tick steps, kept in the fields below. It then builds grid dashes, tick lines,
' labels, the curve and the current operating point as WPF path markup strings. Rating points come
' from indexes 1 to NPointsWr of WrQ and WrDepth, while index 0 holds the current point marked in
' red. Option Strict Off lets the Double results of Fix be assigned to Integer and Single
' variables without casts.
Option Strict Off

Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports StudioExpress.MainMod
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Chart limits in data units; once PlotWrRating has set the axes, they hold padded bounds
    ''' wider than the gridded area.
    ''' </summary>
    Private xMax As Double
    Private xMin As Double
    Private yMax As Double
    Private yMin As Double

    ''' <summary>
    ''' BottomY is the depth at the lowest grid line, TopY the depth at the highest, and _scaleY the
    ''' depth step between Y grid lines.
    ''' </summary>
    Private BottomY As Integer
    Private TopY As Single
    Private _scaleY As Single

    ''' <summary>
    ''' _scaleX is the discharge step between X grid lines, and XTicks is the number of those steps
    ''' from the left origin.
    ''' </summary>
    Private _scaleX As Single
    Private XTicks As Integer


    Public Sub PlotWrRating()

        Dim Lb As Label
        Dim LbSize As Size
        Dim Sngx As Single
        Dim Sngy As Single
        Dim u As Single
        Dim PathFigure As System.Windows.Shapes.Path
        Dim FontHei As Double
        Dim ny As Single

        FontHei = 12

        WrDockPanel.Visibility = Visibility.Visible
        CanvasWr.Children.Clear()

        ' *****************************************************
        ' set axes
        yMax = WrDepth(WrNo, NPointsWr(WrNo))
        ' The first and last rating depths are taken as the lower and upper ends of the depth
        ' range.
        yMin = WrDepth(WrNo, 1)
        ' An integral yMax stays as it is: for 4.0, Fix(5.0) - 4.0 = 1 keeps 4. A fractional value
        ' such as 4.3 gives 0.7 and goes to the else branch, which adds SIFeetFactor before
        ' truncating.
        If (Fix(yMax + 1) - yMax >= 1) Then
            yMax = Fix(yMax)
        Else
            yMax = Fix(yMax + 1 * SIFeetFactor)
        End If
        If (GoMetric) Then
            ' BottomY truncates the first depth toward zero, so 0.8 gives 0 and 3.6 gives 3.
            BottomY = CInt(Fix(yMin))
        Else
            BottomY = CInt(Fix(yMin))
        End If

        ' X in multiples of 25-20-10-5-2 >0
        xMax = Fix(WrQ(WrNo, NPointsWr(WrNo))) + 1
        ' xMax is one unit past the truncated last discharge, and xMin starts from the truncated
        ' first discharge.
        xMin = Fix(WrQ(WrNo, 1))
        Dim xMod As Integer
        ' xMin is rounded down to a multiple of the largest of 25, 20, 10, 5 or 2 that fits: 37
        ' becomes 25, 13 becomes 10, 7 becomes 5 and 1 becomes 0.
        xMod = Fix(xMin / 25) * 25
        If xMod = 0 Then
            xMod = Fix(xMin / 20) * 20
            If xMod = 0 Then
                xMod = Fix(xMin / 10) * 10
                If xMod = 0 Then
                    xMod = Fix(xMin / 5) * 5
                    If xMod = 0 Then
                        xMod = Fix(xMin / 2) * 2
                    End If
                End If
            End If
        End If
        xMin = xMod
        ' Sngx keeps the unpadded left origin; xMin is widened for margins later, while ticks,
        ' grid and dashed lines are all drawn from Sngx.
        Sngx = xMin

        ' find Y range
        Sngy = yMax

        ' This runs only after xMin and xMax are final, and before _scaleX is read for the X tick
        ' count below.
        GetScx()

        ' make height = 6 ticks
        YTicks = 6
        ' This is the raw step for about six intervals, truncated; a depth range of 40 gives 6,
        ' which the cascade below rounds down to 5.
        _scaleY = Fix((Sngy - BottomY) / YTicks)
        Dim mod0 As Single
        mod0 = _scaleY
        ' S in multiples of 25-20-10-5-2-1 > 0 or 0.5
        mod0 = Fix(_scaleY / 25) * 25
        If mod0 = 0 Then
            mod0 = Fix(_scaleY / 20) * 20
            If mod0 = 0 Then
                mod0 = Fix(_scaleY / 10) * 10
                If mod0 = 0 Then
                    mod0 = Fix(_scaleY / 5) * 5
                    If mod0 = 0 Then
                        mod0 = Fix(_scaleY / 2) * 2
                        If mod0 = 0 Then
                            mod0 = Fix(_scaleY)
                            If mod0 = 0 Then
                                ' Ranges under six units fall through to the unrounded step, which
                                ' is snapped to 0.5 when it is at least 0.5 and to 0.25 otherwise;
                                ' a range of 2 gives 0.333 and so 0.25.
                                _scaleY = (Sngy - BottomY) / YTicks
                                mod0 = Fix(_scaleY / 0.5) * 0.5
                                If mod0 = 0 Then
                                    mod0 = 0.25
                                Else
                                    mod0 = 0.5
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' The tick count is recomputed from the chosen step and nudged so the top tick reaches
        ' Sngy while the tick below it stays under Sngy; with BottomY 0, Sngy 40 and step 5 this
        ' gives 8.
        YTicks = (Sngy - BottomY) / mod0
        If BottomY + mod0 * YTicks < Sngy Then
            YTicks = YTicks + 1
        ElseIf BottomY + mod0 * (YTicks - 1) >= Sngy Then
            YTicks = YTicks - 1
        End If
        _scaleY = mod0

        ' XTicks is the number of whole _scaleX steps needed to reach xMax from xMin, and xMax is
        ' then moved onto that last tick.
        XTicks = Int((xMax - xMin) / _scaleX)
        If (xMin + XTicks * _scaleX) < xMax Then XTicks = XTicks + 1
        xMax = xMin + XTicks * _scaleX

        ' all X,Y in multiples of units primary/media
        For YTicks = 1 To 20
            ' YTicks is recomputed as the first tick whose depth exceeds the last rating depth:
            ' BottomY 0, step 5 and last depth 38 stop at 8 with TopY 40. If no tick up to 20
            ' exceeds it, YTicks leaves the loop at 21 while TopY keeps the value for 20.
            TopY = BottomY + _scaleY * YTicks
            If TopY > WrDepth(WrNo, NPointsWr(WrNo)) Then Exit For
        Next YTicks

        ' set chart max min
        yMax = BottomY + 1.15 * (_scaleY * YTicks)
        ' The BottomY terms in the bracket cancel, so the bottom sits 22% of the gridded span
        ' below BottomY and the top 15% above it; a span of 40 gives BottomY - 8.8 and BottomY +
        ' 46.
        yMin = BottomY - 0.11 * (BottomY + 2 * (_scaleY * YTicks) - BottomY)

        ' X is padded by an eighth of the gridded width on each side; the right bound uses xMin
        ' before the next line changes it, so these two lines must stay in this order.
        xMax = xMin + 1.125 * (_scaleX * XTicks)
        xMin = xMin - 0.125 * (_scaleX * XTicks)

        ' ************************************************************
        ' END OF SET AXES

        ' ************************************************************
        ' DRAW CHART
        ' if current flows and rating flows then draw curve

        If (Not WrCurrentCalc(WrNo) Or XTicks = 0 Or NPointsWr(WrNo) < 2) Then
            ' The axis work above runs first, so the rating arrays are indexed even when this exit
            ' is taken; with no current calculation, no X steps or fewer than two points, nothing
            ' is drawn.
            NothingToPlot("Weir")
            Exit Sub
        End If

        ' draw dashes
        Dim dsh As Path
        dsh = New Path()
        ' sData is shared by every drawing block, so each block clears it before appending its own
        ' M and L segments.
        sData = ""
        dsh.Stroke = Brushes.LightGray
        dsh.StrokeThickness = 1

        ' dsh makes dashes between grid lines
        ' make YTicks dashes
        ' every Scy yrange
        dsh.IsHitTestVisible = False
        ' Dash lines per Y step are u = CInt(2 × _scaleY), halved above 10 and then capped at 5.
        ' Steps 25, 10 and 5 all give 5, step 2 gives 4, step 1 gives 2 and step 0.5 gives 1,
        ' while step 0.25 rounds to 0, so no dashes are drawn.
        u = CInt(2 * _scaleY)
        If u > 10 Then u = u / 2
        If u >= 10 Then u = 5
        ' dsh range
        SpanStartX = XCanvasWr(Sngx)
        SpanEndX = XCanvasWr(Sngx + (XTicks * _scaleX))
        For SharedIndex = 0 To YTicks - 1
            ny = SharedIndex
            For SecondaryIndex = 1 To u
                ' ny advances by 1/u within step SharedIndex, so the last dash of each step lies
                ' on the next major grid line.
                ny = ny + (1 / u)
                SpanStartY = YCanvasWr(BottomY + (ny * _scaleY))
                SpanEndY = SpanStartY
                ' Invariant culture keeps a dot as the decimal separator, which the path markup
                ' read by Geometry.Parse needs whatever the user's locale.
                sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Next SecondaryIndex
        Next SharedIndex
        ' All dashes share one Path, so the minor grid adds a single element to the canvas.
        dsh.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(dsh)

        'X tick marks and labels
        Dim tic As Path
        tic = New Path()
        sData = ""
        tic.Stroke = Brushes.DarkSlateGray
        tic.StrokeThickness = 1
        tic.IsHitTestVisible = False
        For SharedIndex = 0 To XTicks
            SpanStartX = XCanvasWr(Sngx + SharedIndex * _scaleX)
            ' Each X tick runs from 1% of the canvas height below the bottom axis up to TopY, so
            ' it doubles as a vertical grid line.
            SpanStartY = YCanvasWr(BottomY) + 0.01 * CanvasWr.Height
            SpanEndX = SpanStartX
            SpanEndY = YCanvasWr(TopY)
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Lb = New Label()
            Lb.IsHitTestVisible = False
            ' Steps below 1 get two decimals, so labels such as 0.25 and 0.50 do not collapse to
            ' the same whole number.
            If (_scaleX >= 1) Then
                Lb.Content = Format(Sngx + SharedIndex * _scaleX, "0")
            Else
                Lb.Content = Format(Sngx + SharedIndex * _scaleX, "0.00")
            End If
            Lb.Foreground = Brushes.Black
            Lb.FontFamily = New FontFamily("Arial")
            Lb.FontSize = FontHei
            ' Measuring with unlimited space gives the label's natural size, which is used to
            ' center it under its tick.
            Lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LbSize = Lb.DesiredSize
            Canvas.SetLeft(Lb, SpanStartX - 0.5 * LbSize.Width)
            Canvas.SetTop(Lb, SpanStartY)
            CanvasWr.Children.Add(Lb)
        Next SharedIndex
        tic.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(tic)

        'X label
        Lb = New Label()
        Lb.IsHitTestVisible = False
        Lb.Content = "Q (" + UnitQ + ")"
        Lb.Foreground = Brushes.Black
        Lb.FontFamily = New FontFamily("Arial")
        Lb.FontSize = FontHei
        Lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LbSize = Lb.DesiredSize
        ' The axis title is centered under the last X tick, just below the tick labels.
        SpanStartX = XCanvasWr(Sngx + XTicks * _scaleX)
        SpanStartY = YCanvasWr(BottomY)
        Canvas.SetLeft(Lb, SpanStartX - 0.5 * LbSize.Width)
        Canvas.SetTop(Lb, SpanStartY + 1.1 * LbSize.Height)
        CanvasWr.Children.Add(Lb)

        'Y tic marks and labels
        Dim tick2 As Path
        tick2 = New Path()
        sData = ""
        tick2.Stroke = Brushes.DarkSlateGray
        tick2.StrokeThickness = 1
        tick2.IsHitTestVisible = False
        Dim nX As Integer
        For nX = 0 To YTicks
            ' Horizontal grid lines overhang the plot by 1% of the canvas width on each side, and
            ' the depth and elevation labels hang off those ends.
            SpanStartX = XCanvasWr(Sngx) - 0.01 * CanvasWr.Width
            SpanEndX = XCanvasWr(Sngx + XTicks * _scaleX) + 0.01 * CanvasWr.Width
            SpanStartY = YCanvasWr(BottomY + nX * _scaleY)
            SpanEndY = SpanStartY
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            Lb = New Label()
            ' Depth labels are truncated, not rounded, to two decimals before UnitFormat is
            ' applied.
            Lb.Content = Format(Fix((BottomY + nX * _scaleY) * 100) / 100, UnitFormat)
            Lb.Foreground = Brushes.Black
            Lb.FontFamily = New FontFamily("Arial")
            Lb.FontSize = FontHei
            Lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LbSize = Lb.DesiredSize
            Canvas.SetLeft(Lb, SpanStartX - 1.2 * LbSize.Width)
            Canvas.SetTop(Lb, SpanStartY - 0.5 * LbSize.Height)
            CanvasWr.Children.Add(Lb)

            'Elevations on right Y axis
            Lb = New Label()
            Lb.IsHitTestVisible = False
            ' The right-hand label adds the weir crest elevation to the same depth, turning it
            ' into a water surface elevation.
            Lb.Content = Format(Fix((BottomY + nX * _scaleY) * 100) / 100 + WrCrestEl(WrNo), UnitFormat)
            Lb.Foreground = Brushes.Black
            Lb.FontFamily = New FontFamily("Arial")
            Lb.FontSize = FontHei
            Lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LbSize = Lb.DesiredSize
            Canvas.SetLeft(Lb, SpanEndX + 0.01 * CanvasWr.Width)
            Canvas.SetTop(Lb, SpanStartY - 0.5 * LbSize.Height)
            CanvasWr.Children.Add(Lb)

        Next nX
        tick2.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(tick2)

        Lb = New Label()
        Lb.IsHitTestVisible = False
        Lb.Content = "Depth (" + UnitFeet + ")"
        Lb.Foreground = Brushes.Black
        Lb.FontFamily = New FontFamily("Arial")
        Lb.FontSize = FontHei
        Lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LbSize = Lb.DesiredSize
        SpanStartX = XCanvasWr(Sngx) - 0.01 * CanvasWr.Width
        ' The axis titles and the chart title are all placed above the top grid line at TopY.
        SpanStartY = YCanvasWr(TopY)
        Canvas.SetLeft(Lb, SpanStartX - 1.1 * LbSize.Width)
        Canvas.SetTop(Lb, SpanStartY - 1.5 * LbSize.Height)
        CanvasWr.Children.Add(Lb)

        Lb = New Label()
        Lb.IsHitTestVisible = False
        Lb.Content = "WS Elev (" + UnitFeet + ")"
        Lb.Foreground = Brushes.Black
        Lb.FontFamily = New FontFamily("Arial")
        Lb.FontSize = FontHei
        Lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LbSize = Lb.DesiredSize
        SpanStartX = XCanvasWr(Sngx + XTicks * _scaleX) + 0.01 * CanvasWr.Width
        SpanStartY = YCanvasWr(TopY)
        Canvas.SetLeft(Lb, SpanStartX - 0.0 * LbSize.Width)
        Canvas.SetTop(Lb, SpanStartY - 1.5 * LbSize.Height)
        CanvasWr.Children.Add(Lb)

        Lb = New Label()
        Lb.IsHitTestVisible = False
        Lb.Content = WrId(WrNo) + " - Rating Curve"
        Lb.Foreground = Brushes.Gray
        Lb.FontFamily = New FontFamily("Arial Bold")
        Lb.FontSize = 18
        Lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LbSize = Lb.DesiredSize
        ' The chart title is centered at half the gridded discharge width.
        SpanStartX = XCanvasWr(Sngx + XTicks * _scaleX * 0.5)
        SpanStartY = YCanvasWr(TopY)
        Canvas.SetLeft(Lb, SpanStartX - 0.5 * LbSize.Width)
        Canvas.SetTop(Lb, SpanStartY - 1.25 * LbSize.Height)
        CanvasWr.Children.Add(Lb)

        'draw curve (q or wsel)
        If WrCurrentCalc(WrNo) Then
            ' The curve joins the rating points in index order from 1 to NPointsWr, drawn three
            ' pixels thick.
            PathFigure = New Path()
            PathFigure.Stroke = LineColor
            PathFigure.StrokeThickness = 3
            PathFigure.IsHitTestVisible = False
            SpanStartX = WrQ(WrNo, 1)
            SpanStartY = WrDepth(WrNo, 1)
            sData = " M " + Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) + "," + Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
            For SharedIndex = 2 To NPointsWr(WrNo)
                SpanEndX = WrQ(WrNo, SharedIndex)
                SpanEndY = WrDepth(WrNo, SharedIndex)
                sData = sData + " L " + Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) + "," + Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
            Next SharedIndex
            PathFigure.Data = Geometry.Parse(sData)
            CanvasWr.Children.Add(PathFigure)
        End If

        'Dotted lines and red point
        If WrCurrentCalc(WrNo) Then
            PathFigure = New Path()
            PathFigure.Stroke = LineColor
            PathFigure.StrokeThickness = 1
            PathFigure.StrokeDashArray = LineDashArray
            PathFigure.IsHitTestVisible = False
            ' Index 0 is the current operating point: the dashed line runs from the left edge at
            ' its depth across to the point, then straight down to the bottom axis.
            SpanStartX = Sngx
            SpanStartY = WrDepth(WrNo, 0)
            sData = " M " + Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) + "," + Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
            SpanEndX = WrQ(WrNo, 0)
            SpanEndY = WrDepth(WrNo, 0)
            sData = sData + " L " + Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) + "," + Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
            SpanEndX = WrQ(WrNo, 0)
            SpanEndY = BottomY
            sData = sData + " L " + Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) + "," + Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
            PathFigure.Data = Geometry.Parse(sData)
            CanvasWr.Children.Add(PathFigure)
            'single red point
            SpanEndX = XCanvasWr(WrQ(WrNo, 0))
            SpanEndY = YCanvasWr(WrDepth(WrNo, 0))
            ' The circle is centered on the point; it can be added again on each redraw because
            ' Children.Clear at the start removed it from this canvas.
            Canvas.SetLeft(WrRedCircle, SpanEndX - 0.5 * WrRedCircle.Width)
            Canvas.SetTop(WrRedCircle, SpanEndY - 0.5 * WrRedCircle.Height)
            CanvasWr.Children.Add(WrRedCircle)
        End If


    End Sub

    ''' <summary>
    ''' Asks for confirmation and clears the current weir only when the user answers Yes; No leaves
    ''' the data as it is.
    ''' </summary>
    Private Sub ButWrClr_Click(sender As Object, e As RoutedEventArgs) Handles ButWrClr.Click
        Dim ButtonResult
        Msg = "Clear data for Weir " + Format(WrNo, "#0") + "?"
        ButtonResult = MessageBox.Show(Msg, "Delete Weir", MessageBoxButton.YesNo, MessageBoxImage.Question)
        ' ButtonResult is an untyped Object, so the MessageBoxResult is compared with the VB
        ' constants by numeric value, which is the same for Yes and for No.
        Select Case ButtonResult
            Case vbNo
            Case vbYes
                Call ClearWeir()
        End Select
    End Sub

End Class
