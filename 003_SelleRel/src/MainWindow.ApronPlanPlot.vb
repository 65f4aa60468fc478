' Draws a plan view of a culvert outlet and its downstream riprap apron onto CanvasCu for the
' culvert selected by CulvNo. The single routine first fixes the data limits, tick spacing and
' tick counts in shared fields such as ScaleX, ScaleY, XTicks, YTicks, BottomY and TopY. It then
' passes data values through XCanvas and YCanvas to get canvas positions. Each shape is built as a
' path-markup string in the shared sData, parsed with Geometry.Parse and added to the canvas.
' Later layers are painted over earlier ones, so the order is grid, axes and labels, then apron,
' then water surface, then barrels, then the view buttons and the footer.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window


#Region " Plot Culvert Scour Apron Plan "

    ''' <summary>
    ''' Leaves early through NothingToPlot when there is no flow, no current calculation, no apron
    ''' width or no apron length. Otherwise it rebuilds the whole canvas from scratch on every call,
    ''' so it can be re-run freely, for example after a resize.
    ''' </summary>
    Private Sub PlotScourApronPlan()

        Dim Txt1 As Label
        Dim Txt1Wid As Size
        Dim FontFace As String = "Arial"
        Dim FontSiz As Double
        Dim Ys As Single
        Dim I As Integer
        Dim Lines As Single
        Dim Rise As Single
        Dim Fact As Double

        ' The status bar is shown even when nothing is plotted.
        Me.StatusBar.Visibility = Visibility.Visible

        ' CanvasRatio is updated only when both dimensions are positive, so a collapsed canvas
        ' keeps the previous ratio instead of dividing by zero.
        If CanvasCu.ActualHeight > 0 And CanvasCu.ActualWidth > 0 Then CanvasRatio = CanvasCu.ActualHeight / CanvasCu.ActualWidth
        CanvasCu.Children.Clear()
        ' Pinning Width and Height to the actual size matters because later placements, such as
        ' the tick stubs, the button row and the footer, read CanvasCu.Width and CanvasCu.Height.
        CanvasCu.Width = CanvasCu.ActualWidth
        CanvasCu.Height = CanvasCu.ActualHeight

        ' This check runs before any scaling, so a culvert with zero flow or stale results never
        ' reaches the tick arithmetic.
        If ChannelFlow(CulvNo) = 0 Or CuCurrentCalc(CulvNo) = False Then
            NothingToPlot("Culvert")
            Exit Sub
        End If

        '------------------------------------------------------------------------------
        ' Culvert plan view
        '------------------------------------------------------------------------------

        FontSiz = CDbl(12)

        ' Rise is later added to the apron length as extra x room for the barrel drawn upstream of
        ' the outlet.
        Rise = PRise(CulvNo)

        '------------------------------------------------------------------------------

        ' Set data limits

        yMin = CDbl(0)
        yMax = ScourApronW(CulvNo)
        ' The y range must hold both the apron width and the combined span of all barrels. For
        ' example, ScourApronW 23.4 with two 6-wide barrels (12) keeps 23.4.
        If yMax < PSpan(CulvNo) * BarrelCount(CulvNo) Then yMax = PSpan(CulvNo) * BarrelCount(CulvNo)
        ' The limit is rounded up to a whole number plus one. In metric, Fix truncates, so 23.4
        ' and 23.6 both become 24. Otherwise CInt rounds, so 23.4 gives 24 but 23.6 gives 25.
        If GoMetric Then
            yMax = Fix(yMax) + 1
        Else
            yMax = CInt(yMax) + 1
        End If
        yMax = yMax * 1#

        ' yMax can only be 0 here when the widths are negative, for example -1.5 truncates to -1
        ' and then +1 gives 0.
        If yMax = 0 Then
            NothingToPlot("Culvert")
            Exit Sub
        End If

        xMin = 0
        xMax = ScourApronL(CulvNo)

        If xMax <= 0 Then
            NothingToPlot("Culvert")
            Exit Sub
        End If

        ' GetScx is called after this, so the tick spacing it produces already allows for the
        ' added Rise.
        xMax = xMax + Rise

        ' Calculate scale of increments, number of x and y ticks
        ' Scale increments to nearest 5.0 (or 2.5) if greater than 5.0

        GetScx()

        ' This rounds xMax up to whole ticks plus two spare ticks. With ScourApronL 30, Rise 4 and
        ' ScaleX 5: Fix(34/5)=6, (6+2)*5=40, XTicks=Int(40/5)+2=10.
        xMax = (Fix(xMax / ScaleX) + 2) * ScaleX

        XTicks = CInt(Int(xMax / ScaleX) + 2)
        If XTicks * ScaleX >= xMax Then xMax = xMax + ScaleX

        YTicks = 4

        ' Center at zero channel section

        BottomY = 0
        TopY = yMax
        ' This is a first guess at four intervals. With yMax 24 it gives ScaleY 6, which the
        ' ladder below snaps to a rounder step.
        ScaleY = Fix((TopY - BottomY) / YTicks)
        Ys = ScaleY

        ' Calc more precise incremental scale values for 10 and less than 10

        Ys = Fix(ScaleY / CSng(25)) * CSng(25)

        ' The ladder tries multiples of 25, 20, 10, 5 and 2 in turn and keeps the first non-zero
        ' one, then falls back to the truncated value, and finally to 0.5. For ScaleY 6, the steps
        ' 25, 20 and 10 give 0 and 5 gives 5, so Ys is 5.
        If Ys = 0 Then

            Ys = Fix(ScaleY / CSng(20)) * CSng(20)

            If Ys = 0 Then

                Ys = Fix(ScaleY / CSng(10)) * CSng(10)

                If Ys = 0 Then

                    Ys = Fix(ScaleY / CSng(5)) * CSng(5)

                    If Ys = 0 Then

                        Ys = Fix(ScaleY / CSng(2)) * CSng(2)

                        If Ys = 0 Then

                            Ys = Fix(ScaleY)

                            If Ys = 0 Then Ys = CDbl(0.5)

                        End If

                    End If

                End If

            End If

        End If

        ' Center the data vertically

        YTicks = CInt((TopY - BottomY) / Ys)

        ' YTicks*Ys must reach TopY but should not overshoot it by more than one step. With TopY
        ' 24 and Ys 5, CInt(4.8)=5 and 25 lies in the range 24 to 29, so it stays 5.
        If BottomY + Ys * YTicks < TopY Then
            YTicks = YTicks + 1
        ElseIf BottomY + Ys * YTicks > TopY + Ys Then
            YTicks = YTicks - 1
        End If

        ScaleY = Ys

        ' Calc an even number of y-ticks

        If YTicks Mod 2 <> 0 Then
            ' An even count puts a tick exactly at the middle, where OriginY places the culvert
            ' centreline. Dropping a tick is allowed only if TopY is still reached. In the
            ' example, 5*4=20<24, so YTicks becomes 6 and TopY becomes 30.
            If BottomY + ScaleY * (YTicks - 1) >= TopY Then
                YTicks = YTicks - 1
            Else
                YTicks = YTicks + 1
            End If
        End If

        ' Make sure top is always higher than top data limit so that y plane
        ' can be rotated without data getting cut off

        TopY = BottomY + ScaleY * YTicks
        ' These padded limits are assigned before the first XCanvas or YCanvas call below. In the
        ' example, TopY 30 gives yMax 34.5 and yMin -6.6 (0.11 of twice the span below BottomY).
        yMax = BottomY + 1.15 * (ScaleY * YTicks)
        yMin = BottomY - 0.11 * (BottomY + CSng(2) * (ScaleY * YTicks) - BottomY)

        ' Adjust x-axis range top and bottom to center X=0 in canvas
        ' and add margin for axis labels

        xMin = 0 - 0.125 * (ScaleX * XTicks)
        ' The x range adds 12.5% of margin on each side of the tick span. With 10 ticks of 5 (span
        ' 50), the range is -6.25 to 56.25, and the earlier xMax values no longer matter.
        xMax = 0 + 1.125 * (ScaleX * XTicks)

        BeginX = 0

        '------------------------------------------------------------------------------

        ' Plot pattern of horz and vert lines on a grid

        Dim HPath As Path

        HPath = New Path
        sData = ""

        HPath.Stroke = Brushes.LightGray
        HPath.StrokeThickness = CDbl(1)
        HPath.IsHitTestVisible = False

        ' This sets the number of minor grid lines per y tick: ScaleY 0.5 gives 1, 2 gives 4, 5
        ' gives 10 and then 5, and 25 gives 50, then 25, then 5. The result is at most 5 whenever
        ' 2*ScaleY exceeds 4.
        Lines = CInt(2 * ScaleY)
        If Lines > 10 Then Lines = Lines / 2
        If Lines >= 10 Then Lines = 5

        ChartX1 = XCanvas(BeginX)
        ChartX2 = XCanvas(BeginX + XTicks * ScaleX)

        ' The inner loop steps Ys by 1/Lines starting from ItemIndex, so each pass draws the minor
        ' lines up to and including the next major tick. The main y lines drawn later overlay
        ' them.
        For ItemIndex = 0 To YTicks - 1

            Ys = ItemIndex
            For QIndex = 1 To Lines
                Ys += CSng(1) / Lines
                ChartY1 = YCanvas(BottomY + Ys * ScaleY)
                ChartY2 = ChartY1
                sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Next

        Next

        ' Concatenating all the segments into one markup string yields a single Path for the whole
        ' grid instead of one shape per line.
        HPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(HPath)

        ' Plot origin

        Dim Vpath As Path
        Dim OriginY, OriginX As Integer

        Vpath = New Path

        ' OriginY is the middle tick and OriginX is two x ticks in. In the example these are
        ' CInt(5*6*0.5)=15 and 10. Every later shape is placed relative to this point.
        OriginY = CInt(BottomY + ScaleY * YTicks * 0.5)
        OriginX = CInt(BeginX + ScaleX * CSng(2))
        ' The origin is also copied into the shared CenterXx and CenterYy.
        CenterXx = OriginX
        CenterYy = OriginY

        sData = ""
        Vpath.Stroke = Brushes.DarkSlateGray
        Vpath.StrokeThickness = CDbl(1)
        Vpath.IsHitTestVisible = False

        ' The loop is inclusive, so it draws XTicks+1 vertical lines, one at each tick from BeginX
        ' to the right edge, each with a numeric label.
        For ItemIndex = 0 To XTicks

            ChartX1 = XCanvas(BeginX + ItemIndex * ScaleX)
            ' Each line starts 1% of the canvas height below the bottom edge, which leaves a short
            ' stub under the grid where the label hangs.
            ChartY1 = YCanvas(BottomY) + 0.01 * CanvasCu.Height
            ChartX2 = ChartX1
            ChartY2 = YCanvas(TopY)

            sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            Txt1 = New Label()
            Txt1.IsHitTestVisible = False
            ' Labels are shifted by OriginX so that 0 falls at the culvert outlet. With ScaleX 5
            ' and OriginX 10, they read -10, -5, 0, 5 and so on.
            Txt1.Content = Format(BeginX + ItemIndex * ScaleX - OriginX, "0")
            Txt1.Foreground = Brushes.Black
            Txt1.FontFamily = New FontFamily(FontFace)
            Txt1.FontSize = FontSiz
            Txt1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Txt1Wid = Txt1.DesiredSize
            Canvas.SetLeft(Txt1, ChartX1 - 0.5 * Txt1Wid.Width)
            Canvas.SetTop(Txt1, ChartY1)
            CanvasCu.Children.Add(Txt1)

        Next

        Vpath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(Vpath)

        '------------------------------------------------------------------------------

        ' Plot axis name
        ' Bottom x-axis

        Txt1 = New Label()
        Txt1.IsHitTestVisible = False
        Txt1.Content = "Distance" + " (" + UnitFeet + ")"
        Txt1.Foreground = Brushes.Black
        Txt1.FontFamily = New FontFamily(FontFace)
        Txt1.FontSize = FontSiz
        Txt1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Txt1Wid = Txt1.DesiredSize
        ' The axis title is centred under the rightmost tick and one label height below the bottom
        ' edge.
        ChartX1 = XCanvas(BeginX + XTicks * ScaleX)
        ChartY1 = YCanvas(BottomY)
        Canvas.SetLeft(Txt1, ChartX1 - 0.5 * Txt1Wid.Width)
        Canvas.SetTop(Txt1, ChartY1 + 1.1 * Txt1Wid.Height)
        CanvasCu.Children.Add(Txt1)

        '------------------------------------------------------------------------------

        ' Y-axis labels
        ' Left y-axis

        Dim YPath As Path

        YPath = New Path

        sData = ""
        YPath.Stroke = Brushes.DarkSlateGray
        YPath.StrokeThickness = CDbl(1)
        YPath.IsHitTestVisible = False

        For I = 0 To YTicks

            ' Each horizontal tick line runs 1% of the canvas width past both sides, and its value
            ' is labelled at both ends.
            ChartX1 = XCanvas(BeginX) - 0.01 * CanvasCu.Width
            ChartX2 = XCanvas(BeginX + XTicks * ScaleX) + 0.01 * CanvasCu.Width
            ChartY1 = YCanvas(BottomY + I * ScaleY)
            ChartY2 = ChartY1

            sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            Txt1 = New Label()
            ' The value is measured from OriginY and truncated, not rounded, to two decimals
            ' before UnitFormat is applied. In the example the labels run from -15 to 15.
            Txt1.Content = Format(Fix((BottomY + I * ScaleY - OriginY) * 100) / 100, UnitFormat)
            Txt1.Foreground = Brushes.Black
            Txt1.FontFamily = New FontFamily(FontFace)
            Txt1.FontSize = FontSiz
            Txt1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Txt1Wid = Txt1.DesiredSize
            Canvas.SetLeft(Txt1, ChartX1 - 1.2 * Txt1Wid.Width)
            Canvas.SetTop(Txt1, ChartY1 - 0.5 * Txt1Wid.Height)
            CanvasCu.Children.Add(Txt1)

            ' Right y-axis

            Txt1 = New Label()
            Txt1.IsHitTestVisible = False
            Txt1.Content = Format(Fix((BottomY + I * ScaleY - OriginY) * 100) / 100, UnitFormat)
            Txt1.Foreground = Brushes.Black
            Txt1.FontFamily = New FontFamily(FontFace)
            Txt1.FontSize = FontSiz
            Txt1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Txt1Wid = Txt1.DesiredSize
            Canvas.SetLeft(Txt1, ChartX2 + 0.01 * CanvasCu.Width)
            Canvas.SetTop(Txt1, ChartY1 - 0.5 * Txt1Wid.Height)
            CanvasCu.Children.Add(Txt1)

        Next

        YPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(YPath)

        ' Plot y axis

        Txt1 = New Label()
        Txt1.IsHitTestVisible = False

        ' Two identical y captions are placed: the first above the left label column, the second
        ' above the right one.
        Txt1.Content = "Y" + " (" + UnitFeet + ")"
        Txt1.Foreground = Brushes.Black
        Txt1.FontFamily = New FontFamily(FontFace)
        Txt1.FontSize = FontSiz
        Txt1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Txt1Wid = Txt1.DesiredSize

        ChartX1 = XCanvas(BeginX) - 0.01 * CanvasCu.Width
        ChartY1 = YCanvas(TopY)

        Canvas.SetLeft(Txt1, ChartX1 - 1.1 * Txt1Wid.Width)
        Canvas.SetTop(Txt1, ChartY1 - 1.5 * Txt1Wid.Height)
        CanvasCu.Children.Add(Txt1)

        Txt1 = New Label()
        Txt1.IsHitTestVisible = False

        Txt1.Content = "Y" + " (" + UnitFeet + ")"
        Txt1.Foreground = Brushes.Black
        Txt1.FontFamily = New FontFamily(FontFace)
        Txt1.FontSize = FontSiz
        Txt1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Txt1Wid = Txt1.DesiredSize

        ChartX1 = XCanvas(BeginX + XTicks * ScaleX) + 0.01 * CanvasCu.Width
        ChartY1 = YCanvas(TopY)

        Canvas.SetLeft(Txt1, ChartX1 - 0.5 * Txt1Wid.Width)
        Canvas.SetTop(Txt1, ChartY1 - 1.5 * Txt1Wid.Height)
        CanvasCu.Children.Add(Txt1)

        Txt1 = New Label()
        Txt1.IsHitTestVisible = False

        ' The title is centred over the middle of the tick span, above TopY.
        Txt1.Content = CulvId(CulvNo) + " - Riprap Apron Plan"
        Txt1.Foreground = Brushes.Gray
        Txt1.FontFamily = New FontFamily("Arial Bold")
        Txt1.FontSize = CDbl(18)

        Txt1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Txt1Wid = Txt1.DesiredSize

        ChartX1 = XCanvas(BeginX + XTicks * ScaleX * 0.5)
        ChartY1 = YCanvas(TopY)

        Canvas.SetLeft(Txt1, ChartX1 - 0.5 * Txt1Wid.Width)
        Canvas.SetTop(Txt1, ChartY1 - 1.25 * Txt1Wid.Height)
        CanvasCu.Children.Add(Txt1)

        '------------------------------------------------------------------------------

        ' Scour drop trajectory length

        Dim DropY As Single
        Dim DropH1, DropH2, DropT, DropX1 As Single

        DropY = 0

        ' The drop is used only when there is a positive drop height and the starting condition is
        ' neither "Channel…" nor "Known…". Otherwise DropY stays 0 and the apron has no straight
        ' entry section.
        If ScourDropHt(CulvNo) > 0 And Not StartHG(CulvNo).StartsWith("Channel") And Not StartHG(CulvNo).StartsWith("Known") Then

            ' Negative heights are clamped to zero before the square root, so a negative DepthDown
            ' cannot produce NaN.
            DropH1 = ScourDropHt(CulvNo) + DepthDown(CulvNo)
            DropH2 = ScourDropHt(CulvNo)
            If DropH1 < 0 Then DropH1 = 0
            If DropH2 < 0 Then DropH2 = 0
            ' Fall time is t = sqrt(2h/Gravity), and horizontal travel is outlet velocity times t.
            ' For example, h 2, Gravity 32.2 and velocity 10 give t ≈ 0.352 and a DropY of about
            ' 3.5.
            DropT = Math.Pow(2 / Gravity * DropH1, 0.5)
            DropX1 = VelocityDown(CulvNo) * DropT
            DropT = Math.Pow(2 / Gravity * DropH2, 0.5)
            ' DropY is a distance along x from the outlet, used below as the point where the apron
            ' starts to widen.
            DropY = VelocityDown(CulvNo) * DropT

        End If

        ' Plot scour apron outline

        Dim ApronPath As Path

        ApronPath = New Path()
        ApronPath.Stroke = Brushes.Gray
        ApronPath.StrokeThickness = CDbl(4)
        ApronPath.Fill = Brushes.LightGray
        ApronPath.Opacity = 0.8

        ' The outline starts 2 pixels upstream of the outlet so that it meets the barrel ends
        ' without a gap. ScourApronWUp is the width at the outlet and ScourApronW is the width at
        ' the downstream end.
        ChartX1 = XCanvas(OriginX) - 2
        ChartY1 = YCanvas(CSng(OriginY + ScourApronWUp * 0.5))
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

        ' When there is a drop, the apron keeps its outlet width straight out to DropY before
        ' flaring.
        If DropY > 0 Then
            ChartX2 = XCanvas(OriginX + DropY)
            ChartY2 = ChartY1
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        End If

        ' The taper runs to the full ScourApronW at ScourApronL past the outlet, then straight
        ' across to the other side. The outline is symmetric about OriginY.
        ChartX2 = XCanvas(OriginX + ScourApronL(CulvNo))
        ChartY2 = YCanvas(CSng(OriginY + ScourApronW(CulvNo) * 0.5))
        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ChartY2 = YCanvas(CSng(OriginY - ScourApronW(CulvNo) * 0.5))
        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        If DropY > 0 Then
            ChartX2 = XCanvas(OriginX + DropY)
            ChartY2 = YCanvas(CSng(OriginY - ScourApronWUp * 0.5))
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        End If

        ChartX2 = ChartX1
        ChartY2 = YCanvas(CSng(OriginY - ScourApronWUp * 0.5))
        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The outline is closed with an explicit line back to the start point, so the thick stroke
        ' also covers the closing edge.
        sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

        ApronPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(ApronPath)

        '------------------------------------------------------------------------------

        Dim CulvC As Single
        Dim CulvXL As Single

        ' CulvC is the wall allowance per side, and CulvXL is the outer width of one barrel. For
        ' example, rise 4, no embedment and PipeWallThickness 1.1 give CulvC 0.2 and CulvXL 4.4.
        ' DepthOfEmbed is read here before the barrel section below reassigns it, so the value
        ' already held in the shared field is used.
        CulvC = (PRise(CulvNo) + DepthOfEmbed) * (PipeWallThickness - 1) * 0.5
        CulvXL = PSpan(CulvNo) + 2 * CulvC

        ' Plot HGL

        Dim HydL As System.Windows.Shapes.Path

        HydL = New Path()
        Fact = 0.7

        ' The water surface is drawn only when the checkbox is on, there is no HGL error and the
        ' results are current. It is added after the apron, so it paints over it.
        If CheckHGLCulv.IsChecked And ErrorHGL = False And CuCurrentCalc(CulvNo) Then

            ' Offset of the outer barrel

            Dim SlopeW As Single
            Dim XZw As Single

            SlopeW = (BarrelCount(CulvNo) - 1) * -0.5 - 1
            SlopeW += 1
            SlopeW = (BarrelCount(CulvNo) - 1) * -0.5 - 1
            ' The net result is (BarrelCount-1)*0.5, the offset in barrel widths to the centre of
            ' the outermost barrel. One barrel gives 0 and three give 1, so XZw equals CulvXL.
            SlopeW += BarrelCount(CulvNo)
            XZw = CulvXL * SlopeW

            HydL = New Path()

            HydL.StrokeThickness = CDbl(0)
            HydL.Fill = HGLBrush
            HydL.Opacity = Fact

            ' Starting at X=0 and following the water surface

            ChartX1 = XCanvas(0)
            ' The water starts at data x 0 on the inner face of the outermost barrel wall. With
            ' three barrels, CulvXL 4.4 and CulvC 0.2, this is OriginY+2.2+4.4-0.2 = OriginY+6.4.
            ChartY1 = YCanvas(CSng(OriginY + CulvXL * 0.5 + XZw - CulvC))
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

            ChartX2 = XCanvas(OriginX)
            ChartY2 = ChartY1
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            ' The water keeps the barrel-group width out to the drop point, then spreads to 90% of
            ' the apron width (0.45 per side) at the apron end.
            If DropY > 0 Then
                ChartX2 = XCanvas(OriginX + DropY)
                ChartY2 = ChartY1
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            End If

            ChartX2 = XCanvas(OriginX + ScourApronL(CulvNo))
            ChartY2 = YCanvas(CSng(OriginY + ScourApronW(CulvNo) * 0.45))
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            ' The water extends one x tick past the apron end, so it visibly continues beyond the
            ' riprap.
            ChartX2 = XCanvas(OriginX + ScourApronL(CulvNo) + ScaleX)
            ChartY2 = YCanvas(CSng(OriginY + ScourApronW(CulvNo) * 0.45))
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            ChartX2 = XCanvas(OriginX + ScourApronL(CulvNo) + ScaleX)
            ChartY2 = YCanvas(CSng(OriginY - ScourApronW(CulvNo) * 0.45))
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            ChartX2 = XCanvas(OriginX + ScourApronL(CulvNo))
            ChartY2 = YCanvas(CSng(OriginY - ScourApronW(CulvNo) * 0.45))
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            If DropY > 0 Then
                ChartX2 = XCanvas(OriginX + DropY)
                ChartY2 = YCanvas(CSng(OriginY - CulvXL * 0.5 - XZw + CulvC))
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            End If

            ChartX2 = XCanvas(OriginX)
            ChartY2 = YCanvas(CSng(OriginY - CulvXL * 0.5 - XZw + CulvC))
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            ' The polygon returns to data x 0 on the mirrored side and then back to the start, so
            ' the water inside the barrels is filled too. The barrels drawn later cover it
            ' upstream of the outlet.
            ChartX2 = ChartX1
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

            HydL.Data = Geometry.Parse(sData)
            CanvasCu.Children.Add(HydL)

        End If

        '------------------------------------------------------------------------------
        ' Culvert barrels
        '------------------------------------------------------------------------------

        If CuShape(CulvNo) = 6 Then
            ' For shape 6, DepthOfEmbed is set to span minus rise. For other shapes it is set to
            ' 0. This value stays in the shared field after the call.
            DepthOfEmbed = PSpan(CulvNo) - PRise(CulvNo)
        Else
            DepthOfEmbed = 0
        End If

        '------------------------------------------------------------------------------
        ' Culvert barrel wall color
        '------------------------------------------------------------------------------

        GetCulvWallColor()

        ' Plot culvert barrels

        Dim CuPath As Object
        Dim HStart As Single
        Dim BarrelPos As Single

        ' BarrelPos starts one step below the first centre and is incremented before each use, so
        ' the centres fall at -(n-1)/2 … +(n-1)/2 barrel widths. Two barrels sit at ±CulvXL/2.
        BarrelPos = (BarrelCount(CulvNo) - 1) * -0.5 - 1

        ' The loop only counts barrels. QIndex is not used inside, so the drawing order does not
        ' change the layout.
        For QIndex = BarrelCount(CulvNo) To 1 Step -1

            CuPath = New Path()

            ' CuPath is declared As Object, so Fill, Stroke and Data are set through late binding.
            ' Shapes 1 and 7 always get a fixed light gray. Other shapes take a brush by material,
            ' and a material outside 0–5 leaves Fill unset, so only the outline shows.
            Select Case CuShape(CulvNo)

                Case 1, 7

                    CuPath.Fill = New SolidColorBrush(Color.FromRgb(232, 232, 232))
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

            BarrelPos += 1
            HStart = CulvXL * BarrelPos
            '----------------------------------------------------------------------------

            ' Starting at X=0 and following the culvert profile.
            ' Start at bottom outlet edge

            ChartX1 = XCanvas(0)
            ' The barrel path begins at data x 0 on the lower outer edge of this barrel (HStart
            ' shifts it sideways) and runs to the outlet at OriginX.
            ChartY1 = YCanvas(CSng(OriginY - CulvXL * 0.5 + HStart))
            ChartX2 = XCanvas(OriginX)
            ChartY2 = ChartY1
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            ' Follow culvert profile

            If InlEdge(CulvNo) = 2 Then

                ' Square inlet edge

                Select Case CuShape(CulvNo)

                    ' This traces a rectangular recess: in by the wall allowance CulvC, back
                    ' upstream half a barrel width, across to the opposite inner face, out to the
                    ' outlet, then to the outer edge. The filled shape therefore shows the two
                    ' walls protruding past the opening.
                    Case 1, 7   ' Square entrance

                        ChartY2 = YCanvas(CSng(OriginY - CulvXL * 0.5 + CulvC + HStart))
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                        ChartX2 = XCanvas(CSng(OriginX - CulvXL * 0.5))
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                        ChartY2 = YCanvas(CSng(OriginY + CulvXL * 0.5 - CulvC + HStart))
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                        ChartX2 = XCanvas(OriginX)
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                        ChartY2 = YCanvas(CSng(OriginY + CulvXL * 0.5 + HStart))
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    Case Else

                        ' Slightly rounded inlet edge

                        ChartY2 = YCanvas(CSng(OriginY - CulvXL * 0.5 + CulvC + HStart))
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                        ' The quadratic curve replaces the rectangular recess with a rounded one.
                        ' Its control point is 0.75 CulvXL upstream on the barrel centreline, so
                        ' the deepest point of the curve lies 0.375 CulvXL upstream of the outlet.
                        Dim QX, QY As Single
                        QX = XCanvas(CSng(OriginX - CulvXL * 0.75))
                        QY = YCanvas(OriginY + HStart)

                        ChartX2 = XCanvas(OriginX)
                        ChartY2 = YCanvas(CSng(OriginY + CulvXL * 0.5 - CulvC + HStart))

                        sData &= " Q " & Convert.ToString(QX, CultureInfo.InvariantCulture) & "," & Convert.ToString(QY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                        ChartY2 = YCanvas(CSng(OriginY + CulvXL * 0.5 + HStart))
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                End Select

            Else

                ' Beveled inlet edge

                ChartY2 = YCanvas(CSng(OriginY + CulvXL * 0.5 + HStart))
                ' In this case the outlet end is a single straight edge across the full outer
                ' width, with no recess.
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            End If

            ' The path goes back along the upper outer edge to data x 0 and is closed explicitly
            ' to the start point.
            ChartX2 = ChartX1
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

            CuPath.Data = Geometry.Parse(sData)

            CanvasCu.Children.Add(CuPath)

        Next

        ' Select View section or plan button

        Dim TextClick As TextBlock

        ' Two clickable captions, Section and Plan, are named ApronSection and ApronPlan. The
        ' active view is dimmed to LightGray and the other one is shown in darker Gray. When
        ' ApronSectionView is False, Plan is dimmed, since this routine draws the plan.
        TextClick = New TextBlock()
        TextClick.Text = "Section"
        TextClick.Name = "ApronSection"
        TextClick.Cursor = Cursors.Hand
        TextClick.IsHitTestVisible = True
        If ApronSectionView = False Then TextClick.Foreground = Brushes.Gray Else TextClick.Foreground = Brushes.LightGray
        TextClick.FontFamily = New FontFamily("Arial Bold")
        TextClick.FontSize = CDbl(18)
        TextClick.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Txt1Wid = TextClick.DesiredSize

        ' Both captions sit in one row about two text heights above the canvas bottom. Section's
        ' right side lands left of the centre, and Plan is centred on it.
        ChartX1 = CanvasCu.Width * 0.5
        ChartY1 = CanvasCu.Height - Txt1Wid.Height * 1.9

        Canvas.SetLeft(TextClick, ChartX1 - 1.9 * Txt1Wid.Width)
        Canvas.SetTop(TextClick, ChartY1)
        CanvasCu.Children.Add(TextClick)

        TextClick = New TextBlock()
        TextClick.Text = "Plan"
        TextClick.Name = "ApronPlan"
        TextClick.Cursor = Cursors.Hand
        TextClick.IsHitTestVisible = True
        If ApronSectionView = False Then TextClick.Foreground = Brushes.LightGray Else TextClick.Foreground = Brushes.Gray
        TextClick.FontFamily = New FontFamily("Arial Bold")
        TextClick.FontSize = CDbl(18)
        TextClick.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Txt1Wid = TextClick.DesiredSize

        Canvas.SetLeft(TextClick, ChartX1 - 0.5 * Txt1Wid.Width)
        Canvas.SetTop(TextClick, ChartY1)
        CanvasCu.Children.Add(TextClick)

        ' The footer sits 10 pixels from the left, vertically centred 15 pixels above the canvas
        ' bottom. sData is reused here only as a text buffer for the apron class and D50 size.
        ChartX1 = CSng(10)
        ChartY1 = CanvasCu.Height - 15

        Txt1 = New Label()
        sData = "FHWA Class " + ScourApronClass(CulvNo).ToString
        sData &= ", D50 = " + ScourApronD50(CulvNo).ToString + " " + UnitIn
        Txt1.Content = sData
        Txt1.Foreground = Brushes.Black
        Txt1.FontFamily = New FontFamily("Arial Italic")
        Txt1.FontSize = FontSiz
        Txt1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Txt1Wid = Txt1.DesiredSize
        Canvas.SetLeft(Txt1, ChartX1)
        Canvas.SetTop(Txt1, ChartY1 - 0.5 * Txt1Wid.Height)
        CanvasCu.Children.Add(Txt1)

    End Sub

#End Region

End Class
