' Draws one culvert's rating curve on CanvasCu, plotting headwater elevation against discharge
' with a grid, axis labels, reference lines for the embankment top and culvert top, and a
' critical-flow marker. PlotCulvRating reads per-culvert arrays indexed by CulvNo and picks round
' tick steps. It then sets the shared limits and scales (xMin, xMax, yMin, yMax, ScaleX, ScaleY).
' Every point passes through XCanvas and YCanvas into path markup strings that Geometry.Parse
' turns into shapes. When the results are not current or carry an error flag, it hands off to
' NothingToPlot instead. Two radio-button handlers switch the channel view between a section plot
' and a rating plot once the window has loaded.
Imports System
Imports System.Data.Odbc
Imports System.Math
Imports System.Net.Mail
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports Microsoft.VisualBasic
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports Microsoft.Win32
Imports System.Globalization

Partial Class MainWindow
    Inherits Window

#Region " Plot Culvert Rating Curve "

    Private Sub PlotCulvRating()

        StatusBar.Visibility = Windows.Visibility.Hidden

        Const FontSize As Double = 12

        Dim lable As Label
        Dim lableSize As Size
        Dim Path1 As Path
        Dim Path2 As Path
        Dim Path3 As Path

        ' Clearing first also detaches CuRedCircle from the previous drawing. A WPF element can
        ' belong to only one panel at a time, so re-adding it at the end would otherwise fail.
        CanvasCu.Children.Clear()
        ' Before the first layout pass both actual sizes are 0, so the earlier CanvasRatio is kept
        ' rather than dividing by zero.
        If CulvPlotgd.ActualHeight > 0 And CulvPlotgd.ActualWidth > 0 Then _
            CanvasRatio = CulvPlotgd.ActualHeight / CulvPlotgd.ActualWidth
        ' The first and last HGL entries are taken as the lowest and highest, so the table must
        ' rise with flow. The embankment top widens the range when it sits higher.
        yMax = HglEnergyTable(CulvNo, NPoints(CulvNo))
        If TopElev(CulvNo) > yMax Then yMax = TopElev(CulvNo)
        yMin = HglEnergyTable(CulvNo, 1)
        ' Adding 1 before truncating lifts the top to the next whole unit, so 104.3 and 104.0 both
        ' become 105.
        yMax = Fix(yMax + 1)
        yMin = Fix(yMin)
        If GoMetric Then
            BottomY = Fix(yMin)
        Else
            BottomY = Fix(yMin)
        End If
        Dim TopQ As Single = yMax

        xMax = QMax(CulvNo)
        xMin = QMin(CulvNo)
        Dim LeftQ As Single = QMin(CulvNo)

        ' This call comes after xMax and xMin are set and before ScaleX is first read below.
        GetScx()

        YTicks = 6

        ' The rough step is a sixth of the range, rounded down to the largest nonzero multiple of
        ' 25, 20, 10, 5, 2 or 1. For a range of 100, Fix(16.67) = 16 fails 25 and 20 and gives 10.
        ScaleY = Fix((TopQ - BottomY) / YTicks)
        Dim Scyq As Single = ScaleY
        Scyq = Fix(ScaleY / 25) * 25
        If Scyq = 0 Then
            Scyq = Fix(ScaleY / 20) * 20
            If Scyq = 0 Then
                Scyq = Fix(ScaleY / 10) * 10
                If Scyq = 0 Then
                    Scyq = Fix(ScaleY / 5) * 5
                    If Scyq = 0 Then
                        Scyq = Fix(ScaleY / 2) * 2
                        If Scyq = 0 Then
                            Scyq = Fix(ScaleY)
                            If Scyq = 0 Then
                                ' A range under 6 truncates every step to 0, so the unrounded
                                ' sixth is used. The step becomes 0.5 when that sixth is at least
                                ' 0.5 (a range of 3 or more), otherwise 0.25.
                                ScaleY = (TopQ - BottomY) / YTicks
                                Scyq = Fix(ScaleY / 0.5) * 0.5
                                If Scyq = 0 Then
                                    Scyq = 0.25
                                Else
                                    Scyq = 0.5
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' The first branch adds a tick when the steps stop short of TopQ. The second drops one
        ' when one fewer step already reaches it. With a range of 100 and step 10 the count stays
        ' at 10.
        YTicks = (TopQ - BottomY) / Scyq

        If BottomY + Scyq * YTicks < TopQ Then
            YTicks = YTicks + 1
        ElseIf BottomY + Scyq * (YTicks - 1) >= TopQ Then
            YTicks = YTicks - 1
        End If

        ScaleY = Scyq

        ' With QMin 0, QMax 130 and ScaleX 25: Int(5.2) = 5 reaches only 125, so a sixth tick is
        ' added and xMax becomes 150.
        XTicks = Int((xMax - xMin) / ScaleX)
        If xMin + XTicks * ScaleX < xMax Then
            XTicks = XTicks + 1
        End If
        xMax = xMin + XTicks * ScaleX

        ' Plot only if calculated and HGL profile is correct
        If ErrorHGL Or (CuCurrentCalc(CulvNo) = False) Or (XTicks = 0) _
        Or ErrorCalcStop Then
            ' The canvas is already cleared by this point, so a stale or failed result never
            ' leaves the previous curve showing.
            NothingToPlot("Culvert")
            Exit Sub
        End If

        ' Re-define plot limits
        TopY = BottomY + ScaleY * YTicks

        ' The grid spans BottomY to TopY, and these limits pad 15% of the span above it and 22%
        ' below it. For BottomY 50 and span 100, yMax is 165 and yMin is 28.
        yMax = BottomY + 1.15 * (ScaleY * YTicks)
        yMin = BottomY - 0.11 * (BottomY + 2 * (ScaleY * YTicks) - BottomY)

        ' xMax must be computed before xMin is moved, because both expressions start from the
        ' unpadded xMin.
        xMax = xMin + 1.125 * (ScaleX * XTicks)
        xMin = xMin - 0.125 * (ScaleX * XTicks)

        ' Plot graph
        Dim yTick, yTickM, xTick As Single
        Dim xTickM As Single
        Dim NMinDiv As Single, J As Integer

        ' minor grid
        Path1 = New Path()
        sData = ""
        Path1.Stroke = Brushes.LightGray

        Path1.StrokeThickness = 1
        Path1.IsHitTestVisible = False

        ' Minor divisions per major tick: twice the step, halved above 10, then capped at 5. Step
        ' 25 gives 50, then 25, then 5. Step 2 gives 4 and step 0.5 gives 1. Step 0.25 gives
        ' CInt(0.5) = 0 under banker's rounding, which is raised to 1.
        NMinDiv = CInt(ScaleY * 2)
        If NMinDiv < 1 Then NMinDiv = 1
        If NMinDiv > 10 Then
            NMinDiv = NMinDiv / 2
        End If
        If NMinDiv >= 10 Then NMinDiv = 5

        ' Every minor line runs the full grid width, so the two end x positions are fixed for the
        ' whole loop.
        ChartX1 = XCanvas(LeftQ)
        ChartX2 = XCanvas(LeftQ + XTicks * ScaleX)

        ' Each major interval gets NMinDiv lines at fractions k/NMinDiv of the step. The last one
        ' of each interval lands on the next major line.
        For ItemIndex = 0 To YTicks - 1
            yTick = ItemIndex
            For QIndex = 1 To CInt(NMinDiv)
                yTick = yTick + (1 / NMinDiv)
                yTickM = yTick
                ChartY1 = YCanvas(BottomY + yTickM * ScaleY)
                ChartY2 = ChartY1
                ' Invariant culture keeps a dot as the decimal mark. In a comma-decimal locale the
                ' coordinates would otherwise collide with the comma that Geometry.Parse uses to
                ' separate x from y.
                sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Next QIndex
        Next ItemIndex

        Path1.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(Path1)

        ' main grid
        Path2 = New Path()
        sData = ""
        Path2.Stroke = Brushes.DarkSlateGray


        Path2.StrokeThickness = 1
        Path2.IsHitTestVisible = False

        ' XTicks + 1 vertical lines, including both ends.
        For ItemIndex = 0 To XTicks
            xTick = LeftQ + ItemIndex * ScaleX

            ChartX1 = XCanvas(xTick)
            ' Canvas y grows downward, so adding 1% of the canvas height extends each line
            ' slightly below the bottom grid line. The Q label hangs from that point.
            ChartY1 = CSng(YCanvas(BottomY) + 0.01 * CanvasCu.Height)
            ChartX2 = ChartX1
            ChartY2 = YCanvas(TopY)
            sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            lable = New Label
            lable.IsHitTestVisible = False
            ' Whole numbers suffice once the Q step is at least 1. Finer steps need two decimals
            ' so that adjacent labels differ.
            If ScaleX >= 1 Then
                lable.Content = Format(LeftQ + ItemIndex * ScaleX, "0")
            Else
                lable.Content = Format(LeftQ + ItemIndex * ScaleX, "0.00")
            End If
            lable.Foreground = Brushes.Black
            lable.FontFamily = New FontFamily("Arial")
            lable.FontSize = FontSize
            ' Measuring with unlimited space gives a DesiredSize before layout, which is used to
            ' centre the label on its tick.
            lable.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lableSize = lable.DesiredSize
            Canvas.SetLeft(lable, ChartX1 - 0.5 * lableSize.Width)
            Canvas.SetTop(lable, ChartY1)
            CanvasCu.Children.Add(lable)
        Next ItemIndex

        Path2.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(Path2)

        ' Q label
        lable = New Label
        lable.IsHitTestVisible = False
        lable.Content = "Q" & " (" & UnitQ & ")"
        lable.Foreground = Brushes.Black
        lable.FontFamily = New FontFamily("Arial")
        lable.FontSize = FontSize
        lable.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lableSize = lable.DesiredSize
        ' The axis title sits under the last tick label, 1.1 label heights below the bottom of the
        ' grid.
        ChartX1 = XCanvas(LeftQ + XTicks * ScaleX)
        ChartY1 = YCanvas(BottomY)
        Canvas.SetLeft(lable, ChartX1 - 0.5 * lableSize.Width)
        Canvas.SetTop(lable, ChartY1 + 1.1 * lableSize.Height)
        CanvasCu.Children.Add(lable)

        Path3 = New Path()
        sData = ""
        Path3.Stroke = Brushes.DarkSlateGray

        Path3.StrokeThickness = 1
        Path3.IsHitTestVisible = False
        ' YTicks + 1 horizontal lines, each overhanging the grid by 1% of the canvas width on both
        ' sides to make room for labels.
        For J = 0 To YTicks

            ChartX1 = XCanvas(LeftQ) - 0.01 * CanvasCu.Width
            ChartX2 = XCanvas(LeftQ + XTicks * ScaleX) + 0.01 * CanvasCu.Width
            ChartY1 = YCanvas(BottomY + J * ScaleY)
            ChartY2 = ChartY1
            sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            lable = New Label
            ' Fix truncates rather than rounds to hundredths, so 104.567 shows as 104.56 before
            ' UnitFormat applies.
            lable.Content = Format(Fix((BottomY + J * ScaleY) * 100) / 100, UnitFormat)
            lable.Foreground = Brushes.Black
            lable.FontFamily = New FontFamily("Arial")
            lable.FontSize = FontSize
            lable.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lableSize = lable.DesiredSize
            Canvas.SetLeft(lable, ChartX1 - 1.2 * lableSize.Width)
            Canvas.SetTop(lable, ChartY1 - 0.5 * lableSize.Height)
            CanvasCu.Children.Add(lable)

            lable = New Label
            lable.IsHitTestVisible = False
            ' The right-hand axis gives depth above the upstream invert. An elevation of 105.00
            ' with InvU 98.50 reads 6.50.
            lable.Content = Format(Fix((BottomY + J * ScaleY) * 100) / 100 - InvU(CulvNo), UnitFormat)
            lable.Foreground = Brushes.Black
            lable.FontFamily = New FontFamily("Arial")
            lable.FontSize = FontSize
            lable.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lableSize = lable.DesiredSize
            ' The depth labels start 1% of the canvas width past the right overhang, mirroring the
            ' elevation labels, which are right-aligned 1.2 widths left of the left overhang.
            Canvas.SetLeft(lable, ChartX2 + 0.01 * CanvasCu.Width)
            Canvas.SetTop(lable, ChartY1 - 0.5 * lableSize.Height)
            CanvasCu.Children.Add(lable)
        Next J

        Path3.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(Path3)

        ' Hw
        lable = New Label
        lable.IsHitTestVisible = False
        lable.Content = "Hw" & " (" & UnitFeet & ")"
        lable.Foreground = Brushes.Black
        lable.FontFamily = New FontFamily("Arial")
        lable.FontSize = FontSize
        lable.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lableSize = lable.DesiredSize
        ChartX1 = XCanvas(LeftQ) - 0.01 * CanvasCu.Width
        ChartY1 = YCanvas(TopY)
        ' The elevation and depth axis titles sit 1.5 label heights above the top grid line, over
        ' their respective sides.
        Canvas.SetLeft(lable, ChartX1 - 1.1 * lableSize.Width)
        Canvas.SetTop(lable, ChartY1 - 1.5 * lableSize.Height)
        CanvasCu.Children.Add(lable)

        ' Hw depth
        lable = New Label
        lable.IsHitTestVisible = False
        lable.Content = "Hw Depth" & " (" & UnitFeet & ")"
        lable.Foreground = Brushes.Black
        lable.FontFamily = New FontFamily("Arial")
        lable.FontSize = FontSize
        lable.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lableSize = lable.DesiredSize
        ChartX1 = XCanvas(LeftQ + XTicks * ScaleX) + 0.01 * CanvasCu.Width
        ChartY1 = YCanvas(TopY)
        Canvas.SetLeft(lable, ChartX1 - 0.5 * lableSize.Width)
        Canvas.SetTop(lable, ChartY1 - 1.5 * lableSize.Height)
        CanvasCu.Children.Add(lable)

        ' Culvert number
        lable = New Label
        lable.IsHitTestVisible = False
        ' The culvert id and title are centred over the middle of the Q span.
        lable.Content = CulvId(CulvNo) + " - " + "Rating Curve"
        lable.Foreground = Brushes.Gray
        lable.FontFamily = New FontFamily("Arial Bold")
        lable.FontSize = 18
        lable.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lableSize = lable.DesiredSize
        ChartX1 = XCanvas(LeftQ + 0.5 * (XTicks * ScaleX))
        ChartY1 = YCanvas(TopY)
        Canvas.SetLeft(lable, ChartX1 - 0.5 * lableSize.Width)
        Canvas.SetTop(lable, ChartY1 - 1.25 * lableSize.Height)
        CanvasCu.Children.Add(lable)

        ' Embankment
        If TopElev(CulvNo) <= yMax And TopElev(CulvNo) > 0 Then

            Dim Path3rd As Path

            ' Plot embankment
            Path3rd = New Path()
            Path3rd.Stroke = EmbankBrushSec
            Path3rd.StrokeThickness = 4
            Path3rd.Fill = EmbankBrushSec
            Path3rd.IsHitTestVisible = False
            sData = ""

            ChartX1 = LeftQ
            ChartY1 = TopElev(CulvNo)
            ChartX2 = ChartX1 + XTicks * ScaleX
            ChartY2 = ChartY1
            ' Unlike the grid, these points are kept in data units and converted only while
            ' building the markup.
            sData = sData + " M " & Convert.ToString(XCanvas(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
            sData = sData + " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)

            Path3rd.Data = Geometry.Parse(sData)
            CanvasCu.Children.Add(Path3rd)

            ' Print embankment label
            lable = New Label()
            lable.IsHitTestVisible = False
            lable.Content = "Top of Embankment"
            lable.Foreground = Brushes.Black
            lable.FontFamily = New FontFamily("Arial")
            lable.FontSize = FontSize
            lable.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lableSize = lable.DesiredSize
            ' The label starts half an x step in from the left edge and rests on the line.
            ChartX1 = XCanvas(LeftQ + 0.5 * ScaleX)
            ChartY1 = YCanvas(TopElev(CulvNo))
            Canvas.SetLeft(lable, ChartX1)
            Canvas.SetTop(lable, ChartY1 - 1 * lableSize.Height)
            CanvasCu.Children.Add(lable)

        End If

        ' Plot culvert 
        If InvU(CulvNo) + PRise(CulvNo) > BottomY Then
            Dim Path3rd As Path

            Path3rd = New Path()
            Path3rd.Fill = CulvWallColor
            Path3rd.Stroke = CulvWallColor
            Path3rd.StrokeThickness = 3
            Path3rd.IsHitTestVisible = False
            ' A zero rise puts the line at the invert itself, and dashing sets that case apart.
            If PRise(CulvNo) = 0 Then Path3rd.StrokeDashArray = LineDashArray

            sData = ""
            ChartX1 = LeftQ
            ChartY1 = InvU(CulvNo) + PRise(CulvNo)
            ChartX2 = ChartX1 + XTicks * ScaleX
            ChartY2 = ChartY1
            sData = sData + " M " & Convert.ToString(XCanvas(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
            sData = sData + " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)

            Path3rd.Data = Geometry.Parse(sData)
            CanvasCu.Children.Add(Path3rd)

            ' Print culvert top label
            lable = New Label()
            lable.IsHitTestVisible = False
            lable.Content = "Top of Culvert"
            lable.Foreground = Brushes.Black
            lable.FontFamily = New FontFamily("Arial")
            lable.FontSize = FontSize
            lable.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lableSize = lable.DesiredSize
            ChartX1 = XCanvas(LeftQ + XTicks * ScaleX)
            ChartY1 = YCanvas(InvU(CulvNo) + PRise(CulvNo))
            ' The culvert label is right-aligned to the last Q tick, away from the embankment
            ' label on the left.
            Canvas.SetLeft(lable, ChartX1 - 1 * lableSize.Width)
            Canvas.SetTop(lable, ChartY1 - 1 * lableSize.Height)
            CanvasCu.Children.Add(lable)

        End If

        If ErrorHGL = False And CuCurrentCalc(CulvNo) Then

            Dim PathX As Path

            PathX = New Path()
            PathX.Stroke = LineColor

            PathX.StrokeThickness = 3
            PathX.IsHitTestVisible = False
            sData = ""
            ChartX1 = FlowTable(CulvNo, 1)
            ChartY1 = HglEnergyTable(CulvNo, 1)
            sData = sData + " M " & Convert.ToString(XCanvas(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
            ' With NPoints of 1 the markup holds only a move, so no curve appears.
            For ItemIndex = 2 To NPoints(CulvNo)
                ChartX2 = FlowTable(CulvNo, ItemIndex)
                ChartY2 = HglEnergyTable(CulvNo, ItemIndex)
                sData = sData + " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
            Next ItemIndex
            PathX.Data = Geometry.Parse(sData)
            CanvasCu.Children.Add(PathX)
        End If


        ' Draw Critical Depth line
        If ErrorHGL = False And CuCurrentCalc(CulvNo) Then

            Dim PathX As Path

            PathX = New Path()
            PathX.Stroke = LineColor

            PathX.StrokeThickness = 1
            PathX.StrokeDashArray = LineDashArray
            PathX.IsHitTestVisible = False
            sData = ""

            ' The dashed line forms an L: across from the left edge at HglJunction to ChannelFlow,
            ' then straight down to the bottom of the grid.
            ChartX1 = LeftQ
            ChartY1 = HglJunction(CulvNo)
            sData = sData + " M " & Convert.ToString(XCanvas(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)

            ChartX2 = ChannelFlow(CulvNo)
            ChartY2 = HglJunction(CulvNo)
            sData = sData + " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)

            ChartX2 = ChannelFlow(CulvNo)
            ChartY2 = BottomY
            sData = sData + " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)

            PathX.Data = Geometry.Parse(sData)
            CanvasCu.Children.Add(PathX)

            ' Place critical flow marker
            ChartX2 = XCanvas(ChannelFlow(CulvNo))
            ChartY2 = YCanvas(HglJunction(CulvNo))
            ' Offsetting by half the circle's size centres the marker on the corner of the L.
            Canvas.SetLeft(CuRedCircle, ChartX2 - 0.5 * CuRedCircle.Width)
            Canvas.SetTop(CuRedCircle, ChartY2 - 0.5 * CuRedCircle.Height)
            CanvasCu.Children.Add(CuRedCircle)

        End If

    End Sub

#End Region


    ''' <summary>
    ''' Selecting the channel section view shows the EGL checkbox, which applies to that plot.
    ''' </summary>
    Private Sub RadButChSect_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles RadButChSect.Checked

        ' Checked can fire while the XAML is still being built. The IsLoaded guard skips plotting
        ' until the window and its canvases exist.
        If IsLoaded Then
            CheckEGLCh.Visibility = Windows.Visibility.Visible
            PlotChSec()
        End If

    End Sub

    ''' <summary>
    ''' Selecting the channel rating view hides the EGL checkbox before drawing the channel rating
    ''' plot.
    ''' </summary>
    Private Sub RadButChRating_Checked(sender As Object, e As RoutedEventArgs) Handles RadButChRating.Checked

        If IsLoaded Then
            CheckEGLCh.Visibility = Windows.Visibility.Hidden
            PlotChRating()
        End If

    End Sub
End Class
