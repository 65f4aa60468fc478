' Draws a scaled cross-section of a retention pond and the ground water beneath it onto CanvasGw,
' using the geometry and elevations stored in the Gw arrays at index GwNo. PlotGroundwater first
' picks an elevation range based on either GwImpElev or GwSHGWElev, snaps it to tick steps, and
' then widens xMin, xMax, yMin and yMax around the grid so labels fit. Every point is then placed
' through XCanvasGw and YCanvasGw. Shapes are added in a fixed order without ZIndex, so later ones
' paint over earlier ones: grid and labels, impervious fill, water-table band, pond fill,
' treatment and saturation lines, ground profile, then a legend row. Shared fields such as the
' axis limits, _scaleX, _scaleY, sData and the Span* coordinates are overwritten, and
' GwPondVoids(GwNo) may be reset to 100.
Option Strict Off
Imports System.Xaml
Imports System.Windows.Markup
Imports System.IO
Imports System.Math
Imports System.Windows.Threading
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window
    ''' <summary>
    ''' Rebuilds the whole section on each call. When the pond has no top width or the chosen base
    ''' elevation is zero, it hands off to NothingToPlot and returns with the canvas already
    ''' cleared.
    ''' </summary>
    Public Sub PlotGroundwater()
        Dim valbl As Label, MySize As Size, LabelFontSize As Double = 12,
              PondTopY As Single, ImpGW As Boolean, XmidPoint As Single
        Dim fx As Single, p As Single, rad As Single, offsetX As Single,
              PitWidth As Single, ROznL As Single, ROznR As Single

        ' CanvasRatio is refreshed only once the canvas has been laid out, because ActualHeight
        ' and ActualWidth are zero before the first layout pass. The canvas is then sized to
        ' CanvasCh's width and the grid's height.
        CanvasGw.Children.Clear() : If CanvasGw.ActualHeight > 0 And CanvasGw.ActualWidth > 0 Then CanvasRatio = CanvasGw.ActualHeight / CanvasGw.ActualWidth
        CanvasGw.Width = CanvasCh.ActualWidth : CanvasGw.Height = PlotGrid.ActualHeight
        ' Picks the bottom of the plotted range. When the impervious layer lies closer below the
        ' water table than the pond top lies above it, the plot reaches down to the impervious
        ' layer and ImpGW marks it for shading; otherwise the plot starts at the water table.
        ' Either way yMax works out to GwBtmElev + GwPondDepth, the pond top. Example: imp 5,
        ' water table 8, bottom 10, depth 4 gives 3 < 6, so yMin = 5 and ImpGW = True.
        If GwSHGWElev(GwNo) - GwImpElev(GwNo) < GwBtmElev(GwNo) + GwPondDepth(GwNo) - GwSHGWElev(GwNo) Then
            yMin = GwImpElev(GwNo) : yMax = yMin + (GwBtmElev(GwNo) - GwImpElev(GwNo)) + GwPondDepth(GwNo) : ImpGW = True
        Else
            yMin = GwSHGWElev(GwNo) : yMax = yMin + (GwBtmElev(GwNo) - GwSHGWElev(GwNo)) + GwPondDepth(GwNo) : ImpGW = False
        End If
        ' xMax is the pond's top width: the bottom width plus slope times depth on each side, e.g.
        ' 20 + 2*3*4 = 44.
        xMin = 0 : xMax = GwBtmWid(GwNo) + 2 * GwSideSlope(GwNo) * GwPondDepth(GwNo) : PondTopY = yMax
        ' A zero yMin means the selected elevation has not been set, so no vertical scale can be
        ' built.
        If xMax <= 0 Or yMin = 0 Then NothingToPlot("Groundwater") : Exit Sub ' no pond width or we don't have the groundwater table yet
        ' Rounds the top up to a whole number. The test is true only when yMax has no fractional
        ' part, and then yMax is kept; otherwise SIFeetFactor is added before truncating.
        If (Fix(yMax + 1) - yMax) >= 1 Then
            yMax = Fix(yMax)
        Else
            yMax = Fix(yMax + 1 * SIFeetFactor)
        End If
        yMin = Fix(yMin)
        ' Extends the x range to a whole number of _scaleX steps plus two: 44 with a step of 10
        ' gives (4+2)*10 = 60 and XTicks = 6. XTicks stays fixed from here, and BeginX +
        ' XTicks*_scaleX is the grid's right edge for everything below.
        GetScx() : xMax = (Fix(xMax / _scaleX) + 2) * _scaleX : XTicks = Int((xMax - xMin) / _scaleX)
        If XTicks * _scaleX >= xMax Then xMax = xMax + _scaleX
        YTicks = 6
        If GoMetric Then
            ' BottomY starts one unit below the truncated base elevation in both unit systems.
            BottomY = Fix(yMin) - 1
        Else
            BottomY = Fix(yMin) - 1
        End If
        ' Adds 25% headroom above the pond top before a step is chosen.
        TopY = yMax + (yMax - yMin) * 0.25
        Dim sScy As Single : _scaleY = Fix((TopY - BottomY) / YTicks) : sScy = _scaleY
        ' Snaps the rough step (span/6, truncated) down to a multiple of 25, then 20, 10, 5, 2 or
        ' 1, taking the first that is not zero. Example: span 40 gives 6, which is zero for 25, 20
        ' and 10 and becomes 5. Only a span under 6 reaches the last branch: the untruncated step
        ' floored to 0.5 gives 0.5 when nonzero and 0.25 otherwise, so span 4 gives 0.5 and span
        ' 2.5 gives 0.25.
        sScy = Fix(_scaleY / 25) * 25 : If sScy = 0 Then sScy = Fix(_scaleY / 20) * 20 : If sScy = 0 Then sScy = Fix(_scaleY / 10) * 10 : If sScy = 0 Then sScy = Fix(_scaleY / 5) * 5 : If sScy = 0 Then sScy = Fix(_scaleY / 2) * 2 : If sScy = 0 Then sScy = Fix(_scaleY) : If sScy = 0 Then _scaleY = (TopY - BottomY) / YTicks : sScy = Fix(_scaleY / 0.5) * 0.5 : If sScy = 0 Then sScy = 0.25 Else sScy = 0.5
        ' Adjusts the count by one either way. The loop further down recomputes YTicks, so only
        ' the step size and the BottomY shift from this block carry forward.
        YTicks = Round((TopY - BottomY) / sScy)
        If BottomY + sScy * YTicks < TopY Then
            YTicks = YTicks + 1
        ElseIf BottomY + sScy * YTicks >= TopY Then
            YTicks = YTicks - 1
        End If
        _scaleY = sScy
        ' Keeps the base elevation close above the grid floor. For steps under 1, the expression 1
        ' / _scaleY * _scaleY equals 1, so BottomY moves one whole unit instead of one step.
        ' Example: yMin 12, BottomY 11, step 0.5 gives 11 + 1 <= 12, so BottomY becomes 12.
        If BottomY + 2 * _scaleY <= yMin Then
            If _scaleY < 1 Then BottomY = BottomY + (1 / _scaleY * _scaleY) Else BottomY = BottomY + _scaleY
            YTicks = YTicks - 1
        ElseIf BottomY >= yMin Then
            If _scaleY < 1 Then BottomY = BottomY - (1 / _scaleY * _scaleY) Else BottomY = BottomY - _scaleY
            YTicks = YTicks + 1
        End If
        ' Final count is the fewest steps, up to 20, whose top passes the pond top. Example:
        ' BottomY 10, step 5 and pond top 32.4 give YTicks 5 and TopY 35. If twenty steps never
        ' pass it, the loop exits with YTicks at 21 while TopY holds the twenty-step value.
        For YTicks = 1 To 20
            TopY = BottomY + _scaleY * YTicks
            If TopY > PondTopY Then Exit For
        Next
        ' BeginX is the grid's left edge. It equals 0, since xMin was set to 0 above and is only
        ' widened after this line.
        BeginX = xMin
        ' Widens the drawing window around the grid: 15% of the grid height above, 22% below (0.11
        ' of twice the span), and 12.5% of the grid width on each side, to leave room for the
        ' title, axis labels and legend. Example: BottomY 10, step 5, YTicks 5 give yMax 38.75 and
        ' yMin 4.5.
        yMax = BottomY + 1.15 * (_scaleY * YTicks) : yMin = BottomY - 0.11 * ((BottomY + (2 * (_scaleY * YTicks))) - BottomY) : xMax = xMin + 1.125 * (_scaleX * XTicks)
        xMin = xMin - 0.125 * (_scaleX * XTicks)
        Dim Marks As System.Windows.Shapes.Path = New System.Windows.Shapes.Path, Xm As Single, SubTicks As Single
        sData = ""
        ' Sets the number of minor lines per major step: twice the step, halved when over 10, then
        ' set to 5 when 10 or more. Steps 5, 10, 20 and 25 all give 5, step 2 gives 4 and step 1
        ' gives 2. Step 0.25 gives CInt(0.5) = 0 under banker's rounding, so no minor lines are
        ' appended.
        Marks.Stroke = Brushes.LightGray : Marks.StrokeThickness = 1 : Marks.IsHitTestVisible = False : SubTicks = CInt(_scaleY * 2)
        If SubTicks > 10 Then SubTicks /= 2
        If SubTicks >= 10 Then SubTicks = 5 ' if use numbers between 5 and 10 then change
        SpanStartX = XCanvasGw(BeginX) : SpanEndX = XCanvasGw(BeginX + XTicks * _scaleX)
        ' Builds one path-markup string of light horizontal lines at each fraction of every major
        ' interval. The last fraction of each interval lands on the next major line.
        For SharedIndex = 0 To YTicks - 1
            Xm = SharedIndex
            For SecondaryIndex = 1 To SubTicks
                ' InvariantCulture keeps '.' as the decimal separator, so Geometry.Parse reads the
                ' markup the same way under any locale.
                Xm += 1 / SubTicks : SpanStartY = YCanvasGw(BottomY + Xm * _scaleY) : SpanEndY = SpanStartY : sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Next
        Next
        ' All minor lines share one Path added before the major grid, so the darker lines paint
        ' over them.
        Marks.Data = Geometry.Parse(sData) : CanvasGw.Children.Add(Marks)
        Dim GridLines As System.Windows.Shapes.Path = New System.Windows.Shapes.Path
        ' Ofs stays 0 and Cellwidth equals _scaleX, so each x label reads the tick position minus
        ' one step: with step 10, ticks at 0, 10 … 60 are labelled -10, 0 … 50. Cellwidth is zero
        ' only when _scaleX is zero, and that switches labels and titles to inches.
        Dim Ofs As Single = 0, Cellwidth As Single : Ofs = 0 : Cellwidth = _scaleX : sData = ""
        GridLines.Stroke = Brushes.DarkSlateGray : GridLines.StrokeThickness = 1
        GridLines.IsHitTestVisible = False
        For SharedIndex = 0 To XTicks
            ' Draws one vertical line per x tick, from 1% of the canvas height below the grid
            ' floor (WPF canvas y grows downward) up to TopY. The tick's label hangs from that
            ' lower end.
            SpanStartX = XCanvasGw((BeginX + (SharedIndex * _scaleX))) : SpanStartY = YCanvasGw(BottomY) + 0.01 * CanvasGw.Height : SpanEndX = SpanStartX : SpanEndY = YCanvasGw(TopY)
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture) : valbl = New Label : valbl.IsHitTestVisible = False
            Dim CellValue As Single = BeginX + (SharedIndex * _scaleX) - Ofs - Cellwidth
            If Cellwidth = 0 Then CellValue *= InchesPerFt
            If _scaleX >= 1 Then
                valbl.Content = Format((CellValue), "0")
            Else
                valbl.Content = Format((CellValue), "0.0")
            End If
            valbl.Foreground = Brushes.Black : valbl.FontFamily = New FontFamily("Arial") : valbl.FontSize = LabelFontSize
            ' Measuring with unbounded space yields the label's natural size, which is used to
            ' centre it on its tick.
            valbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : MySize = valbl.DesiredSize
            Canvas.SetLeft(valbl, SpanStartX - 0.5 * MySize.Width) : Canvas.SetTop(valbl, SpanStartY) : CanvasGw.Children.Add(valbl)
        Next
        GridLines.Data = Geometry.Parse(sData) : CanvasGw.Children.Add(GridLines) : valbl = New Label : valbl.IsHitTestVisible = False
        ' The x-axis title depends on ChType(ChNo), not on the pond data. It is centred under the
        ' grid, 1.1 label heights below the floor.
        If ChType(ChNo) = 4 Then
            valbl.Content = "Sta (" & UnitFeet & ")"
        Else
            If Cellwidth = 0 Then
                valbl.Content = "Span (" & UnitIn & ")"
            Else
                valbl.Content = "X (" & UnitFeet & ")"
            End If
        End If
        valbl.Foreground = Brushes.Black : valbl.FontFamily = New FontFamily("Arial") : valbl.FontSize = LabelFontSize
        valbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : MySize = valbl.DesiredSize
        SpanStartX = XCanvasGw(BeginX + XTicks * _scaleX * 0.5) : SpanStartY = YCanvasGw(BottomY)
        Canvas.SetLeft(valbl, SpanStartX - 0.5 * MySize.Width) : Canvas.SetTop(valbl, SpanStartY + 1.1 * MySize.Height) : CanvasGw.Children.Add(valbl)
        'Vertical gridlines
        Dim VerticalGridLines As System.Windows.Shapes.Path = New System.Windows.Shapes.Path
        sData = ""
        VerticalGridLines.Stroke = Brushes.DarkSlateGray : VerticalGridLines.StrokeThickness = 1 : VerticalGridLines.IsHitTestVisible = False
        Dim Str As String, YGrid As Integer, XDataItem As Single
        ' Lines in this loop run horizontally at each major elevation and overhang the grid by 1%
        ' of the canvas width on both sides, with a label at each end.
        For YGrid = 0 To YTicks
            SpanStartX = XCanvasGw(BeginX) - (0.01 * CanvasGw.Width) : SpanEndX = XCanvasGw(BeginX + XTicks * _scaleX) + (0.01 * CanvasGw.Width) : SpanStartY = YCanvasGw(BottomY + YGrid * _scaleY) : SpanEndY = SpanStartY
            ' The left label shows the elevation truncated, not rounded, to two decimals: 15.237
            ' becomes Fix(1523.7)/100 = 15.23.
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture) : XDataItem = Fix(((BottomY + YGrid * _scaleY) * 100)) / 100 : valbl = New Label
            Str = Format(XDataItem, UnitFormat)
            valbl.Content = Str
            valbl.Foreground = Brushes.Black : valbl.FontFamily = New FontFamily("Arial") : valbl.FontSize = LabelFontSize
            valbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : MySize = valbl.DesiredSize
            ' Placing the left edge at 1.2 label widths before the line leaves a gap of 0.2 widths
            ' between the text and the line.
            Canvas.SetLeft(valbl, SpanStartX - 1.2 * MySize.Width) : Canvas.SetTop(valbl, SpanStartY - 0.5 * MySize.Height) : CanvasGw.Children.Add(valbl)
            ' The right label shows the same truncated elevation measured from the pond bottom, so
            ' it is negative below the bottom and zero at it: 15.23 with a bottom of 12 gives
            ' 3.23. The inch conversion applies only when Cellwidth is zero.
            valbl = New Label : valbl.IsHitTestVisible = False : XDataItem = Fix(((BottomY + YGrid * _scaleY) * 100)) / 100 - GwBtmElev(GwNo)
            valbl.Content = Format(XDataItem, UnitFormat)
            If Cellwidth = 0 Then XDataItem *= InchesPerFt : valbl.Content = Format(XDataItem, InchmmFormat)
            valbl.Foreground = Brushes.Black : valbl.FontFamily = New FontFamily("Arial") : valbl.FontSize = LabelFontSize
            valbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : MySize = valbl.DesiredSize
            Canvas.SetLeft(valbl, SpanEndX + (0.01 * CanvasGw.Width)) : Canvas.SetTop(valbl, SpanStartY - 0.5 * MySize.Height) : CanvasGw.Children.Add(valbl)
        Next
        VerticalGridLines.Data = Geometry.Parse(sData) : CanvasGw.Children.Add(VerticalGridLines) : valbl = New Label : valbl.IsHitTestVisible = False
        valbl.Content = "Elev (" & UnitFeet & ")"
        valbl.Foreground = Brushes.Black : valbl.FontFamily = New FontFamily("Arial") : valbl.FontSize = LabelFontSize
        valbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : MySize = valbl.DesiredSize
        ' Column headings sit 1.5 label heights above TopY. "Elev" goes over the left labels and
        ' "Depth" starts at the grid's right edge.
        SpanStartX = XCanvasGw(BeginX) - (0.01 * CanvasGw.Width) : SpanStartY = YCanvasGw(TopY)
        Canvas.SetLeft(valbl, SpanStartX - 1.1 * MySize.Width) : Canvas.SetTop(valbl, SpanStartY - 1.5 * MySize.Height) : CanvasGw.Children.Add(valbl)
        valbl = New Label : valbl.IsHitTestVisible = False
        If Cellwidth = 0 Then
            valbl.Content = "Depth (" & UnitIn & ")"
        Else
            valbl.Content = "Depth (" & UnitFeet & ")"
        End If
        valbl.Foreground = Brushes.Black : valbl.FontFamily = New FontFamily("Arial") : valbl.FontSize = LabelFontSize
        valbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : MySize = valbl.DesiredSize
        SpanStartX = XCanvasGw(BeginX + XTicks * _scaleX) : SpanStartY = YCanvasGw(TopY)
        Canvas.SetLeft(valbl, SpanStartX - 0 * MySize.Width) : Canvas.SetTop(valbl, SpanStartY - 1.5 * MySize.Height) : CanvasGw.Children.Add(valbl)
        valbl = New Label : valbl.IsHitTestVisible = False
        ' An empty GwId falls back to a generic title. The title is bold, grey and larger than the
        ' axis text.
        If GwId(GwNo) = "" Then
            valbl.Content = "Retention Pond Section"
        Else
            valbl.Content = GwId(GwNo) & " - Section"
        End If
        valbl.Foreground = Brushes.Gray : valbl.FontFamily = New FontFamily("Arial Bold") : valbl.FontSize = 18
        valbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : MySize = valbl.DesiredSize
        SpanStartX = XCanvasGw(BeginX + XTicks * _scaleX * 0.5) : SpanStartY = YCanvasGw(TopY)
        Canvas.SetLeft(valbl, SpanStartX - 0.5 * MySize.Width) : Canvas.SetTop(valbl, SpanStartY - 1.25 * MySize.Height) : CanvasGw.Children.Add(valbl)
        ' The pond is drawn centred on the middle of the grid, not at coordinates of its own.
        XmidPoint = BeginX + XTicks * _scaleX * 0.5

        ' The impervious layer is shaded only when it set the base of the plot; otherwise only its
        ' legend entry reports it.
        If ImpGW Then
            Dim ImpLayer As System.Windows.Shapes.Path = New System.Windows.Shapes.Path
            sData = "" : ImpLayer.Stroke = Brushes.DarkSlateGray : ImpLayer.StrokeThickness = 1 : ImpLayer.Fill = Brushes.DarkSlateGray : ImpLayer.Opacity = 0.4
            ' Draws a closed outline from the impervious elevation down to the grid floor across
            ' the full grid width. It closes by returning to the first point rather than using Z.
            SpanStartX = XCanvasGw(BeginX) : SpanEndX = XCanvasGw(BeginX + XTicks * _scaleX) : SpanStartY = YCanvasGw(GwImpElev(GwNo)) : SpanEndY = SpanStartY : sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            SpanEndY = YCanvasGw(BottomY) : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture) : SpanEndX = XCanvasGw(BeginX) : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture) : sData &= " L " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            ImpLayer.Data = Geometry.Parse(sData) : CanvasGw.Children.Add(ImpLayer)
        End If
        Dim SHGWTable As System.Windows.Shapes.Path = New System.Windows.Shapes.Path
        sData = "" : SHGWTable.Stroke = HGLBrush : SHGWTable.StrokeThickness = 12 : SHGWTable.Opacity = 0.5
        ' The 12-pixel band is moved down by half its thickness, so its top edge, not its centre,
        ' lies on the water-table elevation.
        SpanStartX = XCanvasGw(BeginX) : SpanEndX = XCanvasGw(BeginX + XTicks * _scaleX) : SpanStartY = YCanvasGw(GwSHGWElev(GwNo)) + SHGWTable.StrokeThickness * 0.5 : SpanEndY = SpanStartY : sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SHGWTable.Data = Geometry.Parse(sData) : CanvasGw.Children.Add(SHGWTable)

        ' PitWidth is the top width again, by the same formula as the first xMax. ROznL and ROznR
        ' are its top corners centred on XmidPoint: a width of 44 around 30 gives 8 and 52.
        PitWidth = GwPondDepth(GwNo) * GwSideSlope(GwNo) * 2 + GwBtmWid(GwNo)
        ROznL = XmidPoint - 0.5 * PitWidth : ROznR = XmidPoint + 0.5 * PitWidth
        'unfilled/unsaturated part of pond
        If GwPondVoids(GwNo) <= 0 Or GwPondVoids(GwNo) > 100 Then GwPondVoids(GwNo) = 100

        ' Fills the pond trapezoid (top-left, bottom-left, bottom-right, top-right, back) with an
        ' opacity that rises as voids fall: 40% voids gives opacity 0.6.
        If (GwPondVoids(GwNo) < 100) Then
            Dim Saturation As System.Windows.Shapes.Path = New System.Windows.Shapes.Path
            sData = "" : Saturation.Stroke = Brushes.LightGray : Saturation.StrokeThickness = 0
            Saturation.Opacity = 1 - (GwPondVoids(GwNo) * 0.01) : Saturation.Fill = Brushes.LightGray

            SpanStartX = XCanvasGw(ROznL) : SpanStartY = YCanvasGw(GwBtmElev(GwNo) + GwPondDepth(GwNo))
            SpanEndX = XCanvasGw(XmidPoint - GwBtmWid(GwNo) * 0.5) : SpanEndY = YCanvasGw(GwBtmElev(GwNo))
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            SpanEndX = XCanvasGw(XmidPoint + GwBtmWid(GwNo) * 0.5) : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            SpanEndX = XCanvasGw(ROznR) : SpanEndY = SpanStartY : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture) : SpanEndX = SpanStartX : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            Saturation.Data = Geometry.Parse(sData) : CanvasGw.Children.Add(Saturation)
        End If

        'treatment volume
        If Not GwElevTreat(GwNo) = 0 And GwTreatVol(GwNo) > 0 And GwCurrentCalc(GwNo) Then
            'visual cue for treatment elevation
            rad = (GwElevTreat(GwNo) - GwBtmElev(GwNo)) * GwSideSlope(GwNo) * 2 + GwBtmWid(GwNo)
            ' Draws a dashed line across the pond at the treatment elevation. Here rad is the pond
            ' width at that elevation: bottom width plus 2 × slope × height above the bottom. Not
            ' binds looser than =, so the guarding test reads "elevation is not zero". The line is
            ' fully opaque when a pond fill lies beneath it.
            Dim TreatmentVol As System.Windows.Shapes.Path = New System.Windows.Shapes.Path
            sData = "" : TreatmentVol.Stroke = HGLBrush : TreatmentVol.StrokeThickness = 3
            If GwPondVoids(GwNo) < 100 Then
                TreatmentVol.Opacity = 1
            Else
                TreatmentVol.Opacity = 0.7
            End If
            TreatmentVol.StrokeDashArray = LineDashArray
            SpanStartX = XCanvasGw(XmidPoint - rad * 0.5) : SpanEndX = XCanvasGw(XmidPoint + rad * 0.5) : SpanStartY = YCanvasGw(GwElevTreat(GwNo)) : SpanEndY = SpanStartY
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            TreatmentVol.Data = Geometry.Parse(sData) : CanvasGw.Children.Add(TreatmentVol)
        End If

        ' Draws the saturation line. Here rad is the pond width at GwElevUnsat, and fx and p are
        ' the wall crossings. Outside the pond, the line drops at the grid edges by offsetX, which
        ' grows with the distance from the grid edge to the wall and with the height above the
        ' bottom, scaled by GwMaxRad. Example: bottom 12, GwElevUnsat 14, slope 3, bottom width
        ' 20, centre 30 give rad 32, fx 14, p 46; with GwMaxRad 50, offsetX = 14 * 2 / 50 = 0.56.
        If GwElevUnsat(GwNo) > GwBtmElev(GwNo) And GwVolSat(GwNo) > 0 And GwCurrentCalc(GwNo) Then
            rad = (GwElevUnsat(GwNo) - GwBtmElev(GwNo)) * GwSideSlope(GwNo) * 2 + GwBtmWid(GwNo)
            fx = XmidPoint - rad * 0.5
            p = XmidPoint + rad * 0.5
            offsetX = (fx - BeginX) * (GwElevUnsat(GwNo) - GwBtmElev(GwNo)) / GwMaxRad(GwNo)
            Dim Unsaturated As System.Windows.Shapes.Path = New System.Windows.Shapes.Path
            sData = "" : Unsaturated.Stroke = HGLBrush : Unsaturated.StrokeThickness = 4 : Unsaturated.Opacity = 1
            ' The path runs from grid-left at the lowered elevation up to the left wall, across to
            ' the right wall, then down to grid-right at the same lowered elevation, giving a
            ' symmetric shape.
            SpanStartX = XCanvasGw(BeginX) : SpanStartY = YCanvasGw(GwElevUnsat(GwNo) - offsetX) : SpanEndX = XCanvasGw(fx) : SpanEndY = YCanvasGw(GwElevUnsat(GwNo))
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture) : SpanEndX = XCanvasGw(p) : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            SpanEndX = XCanvasGw(BeginX + XTicks * _scaleX) : SpanEndY = SpanStartY : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Unsaturated.Data = Geometry.Parse(sData) : CanvasGw.Children.Add(Unsaturated)
        End If

        ' Draws the ground profile, the last section shape and so on top: flat at the pond-top
        ' elevation from the left grid edge, down the left slope, across the bottom, up the right
        ' slope and out to the right edge. The 5-pixel shift is half the 10-pixel stroke, which
        ' puts its top edge on the ground line.
        Dim Elevation As System.Windows.Shapes.Path = New System.Windows.Shapes.Path
        sData = "" : Elevation.Stroke = Brushes.YellowGreen : Elevation.StrokeThickness = 10
        SpanStartX = XCanvasGw(BeginX) : SpanStartY = YCanvasGw(GwBtmElev(GwNo) + GwPondDepth(GwNo)) + 5 : SpanEndX = XCanvasGw(ROznL) : SpanEndY = SpanStartY : sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasGw(XmidPoint - GwBtmWid(GwNo) * 0.5) : SpanEndY = YCanvasGw(GwBtmElev(GwNo)) + 5 : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasGw(XmidPoint + GwBtmWid(GwNo) * 0.5) : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasGw(ROznR) : SpanEndY = SpanStartY : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasGw(BeginX + XTicks * _scaleX) : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        Elevation.Data = Geometry.Parse(sData) : CanvasGw.Children.Add(Elevation)

        SpanStartX = 0.01 * 1000 : SpanStartY = CanvasGw.Height - 25
        If Not GwImpElev(GwNo) = 0 Then
            valbl = New Label
            ' When ImpGW is set the layer is shaded on the plot, so its elevation is left out
            ' here; otherwise this text is the only place the elevation appears.
            If ImpGW Then
                valbl.Content = "Impervious Layer "
            Else
                valbl.Content = "Impervious Layer @ " & Format(GwImpElev(GwNo), UnitFormat) & " " & UnitFeet
            End If
            valbl.Foreground = Brushes.Black : valbl.FontFamily = New FontFamily("Arial") : valbl.FontSize = LabelFontSize
            valbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : MySize = valbl.DesiredSize
            Canvas.SetLeft(valbl, SpanStartX) : Canvas.SetTop(valbl, SpanStartY - MySize.Height * 0.5) : CanvasGw.Children.Add(valbl)
            'horizontal line
            Dim HorzRetention As System.Windows.Shapes.Path = New System.Windows.Shapes.Path
            ' Sample line styles copy the colour and opacity of the plotted shapes, so each entry
            ' matches what was drawn.
            HorzRetention.Stroke = Brushes.DarkSlateGray : HorzRetention.StrokeThickness = 6 : HorzRetention.StrokeEndLineCap = PenLineCap.Round
            HorzRetention.StrokeStartLineCap = PenLineCap.Round : HorzRetention.Opacity = 0.4
            SpanStartX += MySize.Width : SpanEndX = SpanStartX + 0.045 * CanvasGw.Width : sData = " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : SpanEndY = SpanStartY : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            HorzRetention.Data = Geometry.Parse(sData) : CanvasGw.Children.Add(HorzRetention) : SpanStartX = SpanEndX
        End If
        ' Shown whenever the water-table elevation is nonzero.
        If Not GwSHGWElev(GwNo) = 0 Then
            'horizontal line
            valbl = New Label : valbl.Content = "  SHGWT "
            valbl.Foreground = Brushes.Black : valbl.FontFamily = New FontFamily("Arial") : valbl.FontSize = LabelFontSize
            valbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : MySize = valbl.DesiredSize
            Canvas.SetLeft(valbl, SpanStartX) : Canvas.SetTop(valbl, SpanStartY - MySize.Height * 0.5) : CanvasGw.Children.Add(valbl)
            Dim HorzRetention As System.Windows.Shapes.Path = New System.Windows.Shapes.Path
            HorzRetention.Stroke = HGLBrush : HorzRetention.StrokeThickness = 6 : HorzRetention.StrokeEndLineCap = PenLineCap.Round
            HorzRetention.StrokeStartLineCap = PenLineCap.Round : HorzRetention.Opacity = 0.5
            SpanStartX += MySize.Width : SpanEndX = SpanStartX + 0.045 * CanvasGw.Width : sData = " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : SpanEndY = SpanStartY : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            HorzRetention.Data = Geometry.Parse(sData) : CanvasGw.Children.Add(HorzRetention) : SpanStartX = SpanEndX
        End If
        valbl = New Label
        ' The pond entry is always shown. The void percentage appears only when a fill was drawn,
        ' and ToString formats it in the current culture.
        If (GwPondVoids(GwNo) < 100) Then
            valbl.Content = "  Pond @ " & GwPondVoids(GwNo).ToString() & "% Void "
        Else
            valbl.Content = "  Pond "
        End If
        valbl.Foreground = Brushes.Black : valbl.FontFamily = New FontFamily("Arial") : valbl.FontSize = LabelFontSize
        valbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : MySize = valbl.DesiredSize
        Canvas.SetLeft(valbl, SpanStartX) : Canvas.SetTop(valbl, SpanStartY - MySize.Height * 0.5) : CanvasGw.Children.Add(valbl)

        Dim HorzPondVoid As System.Windows.Shapes.Path = New System.Windows.Shapes.Path
        HorzPondVoid.Stroke = Brushes.YellowGreen : HorzPondVoid.StrokeThickness = 6
        HorzPondVoid.StrokeEndLineCap = PenLineCap.Round : HorzPondVoid.StrokeStartLineCap = PenLineCap.Round
        SpanStartX += MySize.Width : SpanEndX = SpanStartX + 0.045 * CanvasGw.Width : sData = " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : SpanEndY = SpanStartY : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        HorzPondVoid.Data = Geometry.Parse(sData) : CanvasGw.Children.Add(HorzPondVoid) : SpanStartX = SpanEndX
        'treat
        If Not GwElevTreat(GwNo) = 0 Then
            'horizontal line
            valbl = New Label : valbl.Content = "  Treatment Vol "
            valbl.Foreground = Brushes.Black : valbl.FontFamily = New FontFamily("Arial") : valbl.FontSize = LabelFontSize
            valbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : MySize = valbl.DesiredSize
            Canvas.SetLeft(valbl, SpanStartX) : Canvas.SetTop(valbl, SpanStartY - MySize.Height * 0.5) : CanvasGw.Children.Add(valbl)
            ' Listed whenever GwElevTreat is nonzero. The dashed line itself also needs a positive
            ' GwTreatVol and GwCurrentCalc, so this entry can appear without a line on the plot.
            Dim HorzRetention As System.Windows.Shapes.Path = New System.Windows.Shapes.Path
            HorzRetention.Stroke = HGLBrush : HorzRetention.StrokeThickness = 3
            HorzRetention.StrokeEndLineCap = PenLineCap.Round : HorzRetention.StrokeStartLineCap = PenLineCap.Round
            HorzRetention.StrokeDashArray = LineDashArray : HorzRetention.Opacity = 0.7
            SpanStartX += MySize.Width : SpanEndX = SpanStartX + 0.045 * CanvasGw.Width : sData = " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : SpanEndY = SpanStartY : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            HorzRetention.Data = Geometry.Parse(sData) : CanvasGw.Children.Add(HorzRetention) : SpanStartX = SpanEndX
        End If
        'unsaturated
        If Not GwElevUnsat(GwNo) = 0 Then
            ' Keyed only on GwElevUnsat being nonzero, while the plotted line also needs that
            ' elevation above the bottom, a positive GwVolSat and GwCurrentCalc.
            valbl = New Label : valbl.Content = "  Saturation Begins "
            valbl.Foreground = Brushes.Black : valbl.FontFamily = New FontFamily("Arial") : valbl.FontSize = LabelFontSize
            valbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : MySize = valbl.DesiredSize
            Canvas.SetLeft(valbl, SpanStartX) : Canvas.SetTop(valbl, SpanStartY - MySize.Height * 0.5) : CanvasGw.Children.Add(valbl)
            Dim HorzRetention As System.Windows.Shapes.Path = New System.Windows.Shapes.Path
            HorzRetention.Stroke = HGLBrush : HorzRetention.StrokeThickness = 4 : HorzRetention.StrokeEndLineCap = PenLineCap.Round
            HorzRetention.StrokeStartLineCap = PenLineCap.Round : HorzRetention.Opacity = 1
            SpanStartX += MySize.Width : SpanEndX = SpanStartX + 0.045 * CanvasGw.Width : sData = " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : SpanEndY = SpanStartY : sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            HorzRetention.Data = Geometry.Parse(sData) : CanvasGw.Children.Add(HorzRetention) : SpanStartX = SpanEndX
        End If
    End Sub
End Class
