' Draws the plan view of a riprap scour apron below a group of barrels on Canvas3 for the current
' line, LineNo. It falls back to PlotApronDiagram when there is no flow, the results are stale or
' the plot extents come out as zero. The method first derives the plot ranges and tick layout into
' class-level fields (yMin3, yMax3, xMin3, xMax3, Scy3, XTicks, YTicks), and only then converts
' world values through XCanvas3 and YCanvas3, so that order must hold. Shapes are added in layers:
' grid, axes and labels, apron outline, optional surface water, barrels, velocity arrows and the
' Section/Plan captions, and later children paint over earlier ones. Path geometry is built as
' path-markup strings in sData, using invariant-culture numbers so that Geometry.Parse always sees
' a dot as the decimal separator.
Option Explicit On

Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window


    ''' <summary>
    ''' Rebuilds the whole figure on each call. In world units, x runs along the flow, with the
    ''' barrels occupying 0 to BasePoint and the apron starting at BasePoint, and y is centred on
    ''' the barrel group.
    ''' </summary>
    Sub DrawSurfaceApronPlan()
        Dim ScourApronRect, TBR, WaterRect As Shapes.Path
        Dim ApronSect, ApronPlan As TextBlock
        Dim LineArrow As Shapes.Path
        Dim i As Integer, YAxis As Single
        Dim ApronY, WaterY As Single
        Dim WidthOfBarrels, ScourApronRectLeft, ScourApronRectWidth As Single
        Dim TxtSize As Size
        Dim FontSize As Double
        Dim MyLabel As Label
        Dim llY As Integer
        Dim ulY, yAxisTickSpacing As Single

        ' FontSize applies to most labels, while the title, velocity values and Section/Plan
        ' captions set their own sizes. CurrentX, CurrentY, EndX, EndY, sData, CursorX and
        ' ColumnIndex are not declared in this method, so under Option Explicit they are
        ' class-level state that this method overwrites.
        FontSize = 14

        'Clear the drawing Canvas to prepare for redraw
        Canvas3.Children.Clear()

        'Check to see if we have flow or if result values are current. If not, draw default diagram and exit sub
        If QCh(LineNo) = 0 Or Not ResultsAreCurrent Then
            ' Exit right after the placeholder diagram so that none of the scaled drawing below
            ' runs on zero or stale values.
            PlotApronDiagram()
            Exit Sub
        End If

        'Set Y Axis min
        yMin3 = 0
        'Set Y axis max. Draw at least one full barrel
        yMax3 = ScourApronW(LineNo)

        ' The plot height must cover every barrel side by side, so span times barrel count wins
        ' when it is larger. For example, three barrels of span 4 give 12 even when the apron
        ' width is 10.
        If yMax3 < PSpan(LineNo) * BaseNodeCount(LineNo) Then
            yMax3 = PSpan(LineNo) * BaseNodeCount(LineNo)
        End If

        ' Round up to a whole unit plus headroom. Fix drops the fraction, so metric 6.3 gives 7,
        ' while CInt rounds to nearest, so US 6.3 gives 7 but 6.7 gives 8.
        If GoMetric Then
            'If the app is in metric mode, go to next whole unit
            yMax3 = Fix(yMax3) + 1
        Else
            'If in US Customary, go to next full foot.
            yMax3 = CInt(yMax3) + 1
        End If

        yMax3 = yMax3 * 1
        ' A zero height leaves no usable vertical range for the tick arithmetic, so the default
        ' diagram is drawn instead.
        If yMax3 = 0 Then
            PlotApronDiagram()
            Exit Sub
        End If

        'Set X Axis min 
        xMin3 = 0
        'Set X Axis Max to the apron length
        xMax3 = ScourApronL(LineNo)

        ' A non-positive apron length leaves nothing to draw along x, so the default diagram is
        ' shown.
        If xMax3 <= 0 Then
            PlotApronDiagram()
            Exit Sub
        End If

        'Add one barrel rise to the max length
        xMax3 = xMax3 + PRise(LineNo)

        'Get the scale factors
        GetScx()

        ' Snap the length to a whole number of ticks and add two more. With xMax3 = 23 and
        ' TickInterval = 5 this gives (4 + 2) * 5 = 30. TickInterval is read only after the GetScx
        ' call above.
        xMax3 = (Fix(xMax3 / TickInterval) + 2) * TickInterval

        'add some room for drawing arrow point at right of graph
        XTicks = Int(xMax3 / TickInterval) + 2
        ' XTicks counts the tick intervals across the grid. Continuing the example, Int(30 / 5) +
        ' 2 = 8 intervals spanning 40 units, which fixes the grid length used by every later x
        ' position.
        If XTicks * TickInterval >= xMax3 Then xMax3 = xMax3 + TickInterval

        'Get the tick spacing for the Y axis.
        YTicks = 4

        'Set initial value
        llY = 0
        ' The working y range runs from 0 to the rounded height. Scy3 starts as a quarter of it,
        ' truncated, so a height of 8 gives 2.
        ulY = yMax3
        Scy3 = Fix((ulY - llY) / YTicks)
        yAxisTickSpacing = Scy3

        'We want ticks to values divisible by 25,20,10,5,2
        yAxisTickSpacing = Fix(Scy3 / 25) * 25
        ' Fall through the candidate steps 25, 20, 10, 5, 2 and then 1, taking the largest one
        ' that fits at least once into the rough spacing and rounding down to a multiple of it; a
        ' rough spacing of 7 gives Fix(7 / 5) * 5 = 5. Heights under 4 truncate Scy3 to 0 and end
        ' at the 0.5 floor, so a height of 3 gives a spacing of 0.5.
        If yAxisTickSpacing = 0 Then
            yAxisTickSpacing = Fix(Scy3 / 20) * 20
            If yAxisTickSpacing = 0 Then
                yAxisTickSpacing = Fix(Scy3 / 10) * 10
                If yAxisTickSpacing = 0 Then
                    yAxisTickSpacing = Fix(Scy3 / 5) * 5
                    If yAxisTickSpacing = 0 Then
                        yAxisTickSpacing = Fix(Scy3 / 2) * 2
                        If yAxisTickSpacing = 0 Then
                            yAxisTickSpacing = Fix(Scy3)
                            If yAxisTickSpacing = 0 Then yAxisTickSpacing = 0.5
                        End If
                    End If
                End If
            End If
        End If

        'Calculate the number of Y Ticks
        YTicks = ((ulY - llY) / yAxisTickSpacing)
        'Correct the number of Y ticks so that we always will have at least one MOB value that is
        'greater than or equal to the maximum Y value
        If (llY + yAxisTickSpacing * YTicks) < ulY Then
            'Add one to the number of Y ticks since the last number calculated above will always be 
            'less than the maximum Y value
            YTicks = YTicks + 1
        ElseIf (llY + yAxisTickSpacing * YTicks) > (ulY + yAxisTickSpacing) Then
            ' Drop a tick when the grid would overshoot the top by more than one spacing, so at
            ' most one extra interval sits above ulY.
            YTicks = YTicks - 1
        End If

        '*** The number of Y ticks should be even, so test for that
        'And then change the number of Y ticks accordingly
        Scy3 = yAxisTickSpacing
        ' A non-zero YTicks Mod 2 means the count is odd, so it is made even; this puts the
        ' centreline YAxis computed later exactly on a tick. The count is reduced only if one
        ' fewer tick still reaches ulY. For example, with ulY = 10, spacing 2 and YTicks = 5, 4 *
        ' 2 = 8 falls short of 10, so YTicks becomes 6.
        If YTicks Mod 2 Then
            'If remainder then YTicks is not divible by 2, changed YTicks to an even number
            If (llY + (YTicks - 1) * Scy3) >= ulY Then
                YTicks = YTicks - 1
            Else
                YTicks = YTicks + 1
            End If
        End If

        'Set max and min values now that yAxisTickSpacing and YTicks have been determined
        ulY = llY + (Scy3 * YTicks)
        ' yMax3 leaves 15% headroom above the grid for the titles. Because llY is 0, yMin3 sits
        ' 22% of the grid height below zero for the x labels. With spacing 2 and 4 ticks, ulY = 8,
        ' yMax3 = 9.2 and yMin3 = -1.76.
        yMax3 = llY + (1.15 * (Scy3 * YTicks))
        yMin3 = llY - 0.11 * (llY + 2 * (Scy3 * YTicks) - llY)

        'Set X Axis min
        xMin3 = 0 - 0.125 * (TickInterval * XTicks)

        'Set the X Axis Max
        xMax3 = 0 + 1.125 * (TickInterval * XTicks)
        ' xMin3 and xMax3 now sit 12.5% of the grid length beyond each end, so 8 ticks of 5 give
        ' -5 to 45 and leave margin for the y labels on both sides. BeginX anchors the left edge
        ' of the grid at world x = 0.
        BeginX = 0

        'Draw Gridlines
        Dim GridLines As Shapes.Path
        GridLines = New Shapes.Path()
        sData = ""
        GridLines.Stroke = System.Windows.Media.Brushes.LightGray
        GridLines.StrokeThickness = 1
        ' Gridlines and axis paths ignore the mouse, so they never intercept clicks meant for
        ' shapes beneath or above them.
        GridLines.IsHitTestVisible = False

        'Draw Gridlines. First get how many Gridlines we need in the Y direction of the graph
        Dim NumOfYGridLines As Single
        ' The number of sub-gridlines per tick interval scales with the spacing: CInt(Scy3 * 2),
        ' halved when above 10, then capped at 5 when 10 or more. Spacing 2 gives 4 lines, spacing
        ' 0.5 gives 1, and spacing 10 gives 20, then 10, then 5.
        NumOfYGridLines = CInt(Scy3 * 2)
        If NumOfYGridLines > 10 Then
            NumOfYGridLines = NumOfYGridLines / 2
        End If

        If NumOfYGridLines >= 10 Then
            NumOfYGridLines = 5
        End If

        ' Every horizontal gridline spans the full grid length, from BeginX to the last x tick.
        CurrentX = XCanvas3(BeginX)
        EndX = XCanvas3(BeginX + XTicks * TickInterval)

        '*** Draw x gridlines ***
        Dim SpaceBetween As Single
        ' For each tick interval, SpaceBetween steps up from the interval's lower tick by 1 /
        ' NumOfYGridLines. With 4 lines per interval they fall at 0.25, 0.5, 0.75 and 1.0 of the
        ' spacing, and the last one lands on the next tick.
        For CursorX = 0 To YTicks - 1
            SpaceBetween = CursorX
            For ColumnIndex = 1 To NumOfYGridLines
                'Increment the Y Gridline spacing 
                SpaceBetween = SpaceBetween + 1 / NumOfYGridLines
                CurrentY = YCanvas3(llY + SpaceBetween * Scy3)
                EndY = CurrentY

                ' Each line is a separate move/line pair appended to one string, so all the
                ' gridlines become a single Path shape.
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            Next
        Next

        GridLines.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(GridLines)

        '*** Draw the x axis ***
        Dim XAxis As Shapes.Path
        XAxis = New Shapes.Path()
        ' YAxis is the middle of the grid and serves as the world y of the barrel group's
        ' centreline. With 6 ticks of 2 it is 6, and the y labels subtract it so that the
        ' centreline reads 0.
        YAxis = llY + Scy3 * YTicks * 0.5 'Center XAxis on the barrel
        Dim BasePoint As Integer
        ' BasePoint lies two tick intervals right of the grid's left edge. It is where the barrels
        ' end and where the apron and both velocity arrows start. Because it is an Integer, a
        ' fractional product is rounded.
        BasePoint = BeginX + TickInterval * 2
        sData = ""

        'set line characteristics
        XAxis.Stroke = System.Windows.Media.Brushes.DarkSlateGray
        XAxis.StrokeThickness = 1
        XAxis.IsHitTestVisible = False

        'Draw X Ticks
        For CursorX = 0 To XTicks
            CurrentX = XCanvas3(BeginX + CursorX * TickInterval)
            ' Each x tick is a full-height vertical line running from just below the zero level
            ' (1% of the canvas height) up to ulY, so the ticks double as vertical gridlines.
            CurrentY = YCanvas3(llY) + 0.01 * Canvas3.Height
            EndX = CurrentX
            EndY = YCanvas3(ulY)
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

            'Draw the X gridline values
            MyLabel = New Label()
            MyLabel.IsHitTestVisible = False
            ' Labels are shifted by BasePoint, so the barrel end reads 0, the barrel length reads
            ' negative and apron distances read positive. With TickInterval 5 they read -10, -5,
            ' 0, 5 and so on.
            MyLabel.Content = Format(BeginX + CursorX * TickInterval - BasePoint, "0")
            MyLabel.Foreground = System.Windows.Media.Brushes.Black
            MyLabel.FontFamily = New FontFamily("Arial")
            MyLabel.FontSize = FontSize
            ' Measuring with unlimited space gives the label's natural size, which is then used to
            ' centre it on its anchor point. The same pattern recurs for every label below.
            MyLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TxtSize = MyLabel.DesiredSize
            Canvas.SetLeft(MyLabel, CurrentX - 0.5 * TxtSize.Width)
            Canvas.SetTop(MyLabel, CurrentY)
            Canvas3.Children.Add(MyLabel)
        Next

        XAxis.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(XAxis)

        'Draw X Axis Title
        MyLabel = New Label()
        MyLabel.IsHitTestVisible = False
        MyLabel.Content = "Distance (" & UnitFeet & ")"
        MyLabel.Foreground = System.Windows.Media.Brushes.Black
        MyLabel.FontFamily = New FontFamily("Arial")
        MyLabel.FontSize = FontSize
        MyLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TxtSize = MyLabel.DesiredSize

        'Set point
        CurrentX = XCanvas3(BeginX + XTicks * TickInterval)
        CurrentY = YCanvas3(llY)
        Canvas.SetLeft(MyLabel, CurrentX - 0.5 * TxtSize.Width)
        ' The axis title is centred on the last x tick, one label height plus 10% lower, so it
        ' sits beneath the tick values.
        Canvas.SetTop(MyLabel, CurrentY + TxtSize.Height * 1.1)
        Canvas3.Children.Add(MyLabel)

        '*** Draw y axis ***
        Dim YAxis2 As Shapes.Path
        YAxis2 = New Shapes.Path()

        sData = ""

        'set line characteristics
        YAxis2.Stroke = System.Windows.Media.Brushes.DarkSlateGray
        YAxis2.StrokeThickness = 1
        YAxis2.IsHitTestVisible = False

        '** Draw the y axis tick marks and values
        For i = 0 To YTicks
            ' Each y tick is a horizontal line across the whole grid, with a 1% canvas-width
            ' overhang on both sides that forms the tick marks at each end.
            CurrentX = XCanvas3(BeginX) - 0.01 * Canvas3.Width
            EndX = XCanvas3(BeginX + XTicks * TickInterval) + 0.01 * Canvas3.Width
            CurrentY = YCanvas3(llY + i * Scy3)
            EndY = CurrentY
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

            MyLabel = New Label()
            ' Values are relative to the centreline YAxis and are truncated, not rounded, to two
            ' decimals by applying Fix to the value times 100 before UnitFormat is used.
            MyLabel.Content = Format(Fix((llY + i * Scy3 - YAxis) * 100) / 100, UnitFormat)
            MyLabel.Foreground = Brushes.Black
            MyLabel.FontFamily = New FontFamily("Arial")
            MyLabel.FontSize = FontSize
            MyLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TxtSize = MyLabel.DesiredSize

            ' The left labels end 20% of their own width before the overhang, while the right-hand
            ' copy below starts 1% of the canvas width past it.
            Canvas.SetLeft(MyLabel, CurrentX - 1.2 * TxtSize.Width)
            Canvas.SetTop(MyLabel, CurrentY - 0.5 * TxtSize.Height)
            Canvas3.Children.Add(MyLabel)

            'Draw the right hand Y values
            MyLabel = New Label()
            MyLabel.IsHitTestVisible = False
            MyLabel.Content = Format(Fix((llY + i * Scy3 - YAxis) * 100) / 100, UnitFormat)
            MyLabel.Foreground = Brushes.Black
            MyLabel.FontFamily = New FontFamily("Arial")
            MyLabel.FontSize = FontSize
            MyLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TxtSize = MyLabel.DesiredSize

            Canvas.SetLeft(MyLabel, EndX + 0.01 * Canvas3.Width)
            Canvas.SetTop(MyLabel, CurrentY - 0.5 * TxtSize.Height)
            Canvas3.Children.Add(MyLabel)

        Next

        YAxis2.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(YAxis2)

        'Draw Y Axis Title
        MyLabel = New Label()
        MyLabel.IsHitTestVisible = False
        MyLabel.Content = "Y (" & UnitFeet & ")"
        MyLabel.Foreground = System.Windows.Media.Brushes.Black
        MyLabel.FontFamily = New FontFamily("Arial")
        MyLabel.FontSize = FontSize
        MyLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TxtSize = MyLabel.DesiredSize

        'Set point
        CurrentX = XCanvas3(BeginX) - 0.01 * Canvas3.Width
        CurrentY = YCanvas3(ulY)
        Canvas.SetLeft(MyLabel, CurrentX - 1.1 * TxtSize.Width)
        ' Both y titles sit 1.5 label heights above the top grid line. The left one lies beside
        ' the left tick labels, and the right one is centred on the right overhang.
        Canvas.SetTop(MyLabel, CurrentY - 1.5 * TxtSize.Height)
        Canvas3.Children.Add(MyLabel)

        'Draw right hand Y axis title
        MyLabel = New Label()
        MyLabel.IsHitTestVisible = False
        MyLabel.Content = "Y (" & UnitFeet & ")"
        MyLabel.Foreground = System.Windows.Media.Brushes.Black
        MyLabel.FontFamily = New FontFamily("Arial")
        MyLabel.FontSize = FontSize
        MyLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TxtSize = MyLabel.DesiredSize

        'Set point
        CurrentX = XCanvas3(BeginX + XTicks * TickInterval) + 0.01 * Canvas3.Width
        CurrentY = YCanvas3(ulY)
        Canvas.SetLeft(MyLabel, CurrentX - 0.5 * TxtSize.Width)
        Canvas.SetTop(MyLabel, CurrentY - 1.5 * TxtSize.Height)
        Canvas3.Children.Add(MyLabel)

        'Draw Graph Title
        MyLabel = New Label()
        MyLabel.IsHitTestVisible = False
        ' When LId is empty, the title falls back to the line number, for example "Line No. 3 -
        ' Riprap Apron Plan"; otherwise the stored text is used.
        If LId(LineNo) = "" Then
            MyLabel.Content = LId(LineNo) + "Line No. " & LineNo.ToString & " - Riprap Apron Plan"
        Else
            MyLabel.Content = LId(LineNo) + " - Riprap Apron Plan"
        End If

        MyLabel.Foreground = Brushes.Gray
        MyLabel.FontFamily = New FontFamily("Arial Bold")
        MyLabel.FontSize = 18
        MyLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TxtSize = MyLabel.DesiredSize

        ' The title is centred over the grid midpoint, 2.25 label heights above ulY. CurrentX and
        ' CurrentY are kept for positioning the class label below.
        CurrentX = XCanvas3(BeginX + (XTicks * TickInterval) * 0.5)
        CurrentY = YCanvas3(ulY)
        Canvas.SetLeft(MyLabel, CurrentX - 0.5 * TxtSize.Width)
        Canvas.SetTop(MyLabel, CurrentY - 2.25 * TxtSize.Height)
        Canvas3.Children.Add(MyLabel)

        'Draw FHWA Riprap Class
        MyLabel = New Label()
        ' sData is borrowed here to build label text rather than path data.
        sData = "Riprap Apron FHWA Class " & ScourApronClass(LineNo).ToString
        sData = sData & ", D50 = " & ScourApronD50(LineNo).ToString & " " & UnitIn
        ' With one barrel the full discharge is shown. With several, QCh is split evenly, so Q =
        ' 300 over 3 barrels is reported as 100 per barrel.
        If BaseNodeCount(LineNo) = 1 Then
            sData = sData & ", Q = " & Format(QCh(LineNo), UnitFormat) & " " & UnitQ
        Else
            sData = sData & ", Q / " & BaseNodeCount(LineNo).ToString & " barrels = " & Format(QCh(LineNo) / BaseNodeCount(LineNo), UnitFormat) & " " & UnitQ
        End If
        MyLabel.Content = sData
        MyLabel.Foreground = Brushes.DimGray
        MyLabel.FontFamily = New FontFamily("Arial Italic")
        MyLabel.FontSize = FontSize
        MyLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TxtSize = MyLabel.DesiredSize

        'Position the Label
        Canvas.SetLeft(MyLabel, CurrentX - 0.5 * TxtSize.Width)
        ' The class line sits between the title and the top of the grid, 1.25 of its own height
        ' above ulY.
        Canvas.SetTop(MyLabel, CurrentY - TxtSize.Height * 1.25)
        Canvas3.Children.Add(MyLabel)

        '*** Draw the riprap apron ***
        ScourApronRectWidth = 0
        ScourApronRect = New Shapes.Path()
        ScourApronRect.Stroke = System.Windows.Media.Brushes.Gray
        ScourApronRect.StrokeThickness = 4
        ScourApronRect.Fill = Brushes.LightGray
        ScourApronRect.Opacity = 0.8

        'Rip rap apron is drawn right of where the barrels end (BasePoint)
        CurrentX = XCanvas3(BasePoint) - 2
        ' The apron outline is a trapezoid centred on YAxis, flaring from width ScourApronWUp at
        ' BasePoint to ScourApronW at BasePoint plus ScourApronL. Starting 2 pixels left of
        ' BasePoint makes it overlap the barrel ends, so no gap shows.
        CurrentY = YCanvas3(YAxis + ScourApronWUp(LineNo) * 0.5)
        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        If ScourApronRectWidth > 0 Then
            EndX = XCanvas3(BasePoint + ScourApronRectWidth)
            EndY = CurrentY
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        End If

        ' The downstream edge places both corners at the end of the apron, half of ScourApronW
        ' above and below the centreline.
        EndX = XCanvas3(BasePoint + ScourApronL(LineNo))
        EndY = YCanvas3(YAxis + ScourApronW(LineNo) * 0.5)
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        EndY = YCanvas3(YAxis - ScourApronW(LineNo) * 0.5)
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        If ScourApronRectWidth > 0 Then
            EndX = XCanvas3(BasePoint + ScourApronRectWidth)
            EndY = YCanvas3(YAxis - ScourApronWUp(LineNo) * 0.5)
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        End If
        EndX = CurrentX
        EndY = YCanvas3(YAxis - ScourApronWUp(LineNo) * 0.5)
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        ' Returning to the first point closes the outline, so the fill covers the whole trapezoid.
        sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

        ScourApronRect.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(ScourApronRect)

        '*** Draw surface flow platform ***
        TBR = New Shapes.Path()

        Dim ApronOpacity As Double
        ApronOpacity = 0.7
        ' Surface water is drawn only while the toggle is checked. It is drawn before the barrels,
        ' so the barrels paint over its upstream end.
        If BtnSurfWater.IsChecked Then

            'Set centerline y value
            ApronY = BaseNodeCount(LineNo) - 1
            ApronY = ApronY * -0.5 - 1
            ApronY = ApronY + 1
            ApronY = BaseNodeCount(LineNo) - 1
            ApronY = ApronY * -0.5 - 1
            ' ApronY resolves to (BaseNodeCount - 1) / 2, the offset in spans from the centreline
            ' to the outermost barrel's centre. Three barrels give 1, and one barrel gives 0.
            ApronY = ApronY + BaseNodeCount(LineNo)

            'Draw Surface Water
            WaterY = PSpan(LineNo) * ApronY

            WaterRect = New Shapes.Path()
            WaterRect.StrokeThickness = 0
            WaterRect.Fill = HGLBrush
            WaterRect.Opacity = ApronOpacity
            'Calculate uptream side
            CurrentX = XCanvas3(BasePoint)
            ' At BasePoint the water spans half a span plus WaterY on each side, which is the full
            ' width of the barrel group. With 3 barrels of span 4 it runs from YAxis + 6 to YAxis
            ' - 6.
            CurrentY = YCanvas3(YAxis + PSpan(LineNo) * 0.5 + WaterY)
            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            If ScourApronRectWidth > 0 Then
                EndX = XCanvas3(BasePoint + ScourApronRectWidth)
                EndY = CurrentY
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            End If

            'Calculate downstream side
            EndX = XCanvas3(BasePoint + ScourApronL(LineNo))
            ' Downstream, the water narrows to 90% of the apron width (0.45 on each side) at the
            ' end of the apron, then runs straight for one more tick interval past it.
            EndY = YCanvas3(YAxis + ScourApronW(LineNo) * 0.45)
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            EndX = XCanvas3(BasePoint + ScourApronL(LineNo) + TickInterval)
            EndY = YCanvas3(YAxis + ScourApronW(LineNo) * 0.45)
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            EndX = XCanvas3(BasePoint + ScourApronL(LineNo) + TickInterval)
            EndY = YCanvas3(YAxis - ScourApronW(LineNo) * 0.45)
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            EndX = XCanvas3(BasePoint + ScourApronL(LineNo))
            EndY = YCanvas3(YAxis - ScourApronW(LineNo) * 0.45)
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            If ScourApronRectWidth > 0 Then
                EndX = XCanvas3(BasePoint + ScourApronRectWidth)
                EndY = YCanvas3(YAxis - PSpan(LineNo) * 0.5 - WaterY)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            End If
            EndX = CurrentX
            EndY = YCanvas3(YAxis - PSpan(LineNo) * 0.5 - WaterY)
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

            WaterRect.Data = Geometry.Parse(sData)
            Canvas3.Children.Add(WaterRect)

        End If

        '*** Draw Empty Barrels ***
        'First reset the top center value of the barrels
        ApronY = BaseNodeCount(LineNo) - 1
        ' Start one step below the first barrel, because the loop adds 1 before each use. Offsets
        ' therefore run from -(N - 1) / 2 up to (N - 1) / 2, for example -1, 0 and 1 for three
        ' barrels.
        ApronY = ApronY * -0.5 - 1

        ' The loop counter only sets how many barrels are drawn; each pass takes its position from
        ' ApronY, so the barrels are laid out from the lowest offset upwards.
        For ColumnIndex = BaseNodeCount(LineNo) To 1 Step -1
            ' Declared As Object, so Fill, StrokeThickness, Stroke and Data are set through late
            ' binding. LType 1 gets a light grey fill and types 0, 2 and 4 use LineBrush; any
            ' other value leaves the fill unset.
            Dim BarrelRect As Object = New Shapes.Path()
            Select Case LType(LineNo)
                Case 1
                    BarrelRect.Fill = System.Windows.Media.Brushes.WhiteSmoke
                    BarrelRect.Fill = (New SolidColorBrush(Color.FromRgb(232, 232, 232)))
                    BarrelRect.StrokeThickness = 1
                Case 0, 2, 4
                    BarrelRect.Fill = LineBrush
                    BarrelRect.StrokeThickness = 1
            End Select
            BarrelRect.Stroke = System.Windows.Media.Brushes.Gray
            ApronY = ApronY + 1
            WidthOfBarrels = PSpan(LineNo) * ApronY
            'Calculate uptream side
            ScourApronRectLeft = 0
            CurrentX = XCanvas3(ScourApronRectLeft)
            'Get canvas x coordinate of the downstream side of the barrel
            EndX = XCanvas3(BasePoint)
            ' Each barrel is a rectangle from world x = 0 to BasePoint, one span tall, with its
            ' centre WidthOfBarrels (offset times span) from the centreline.
            CurrentY = YCanvas3(YAxis - PSpan(LineNo) * 0.5 + WidthOfBarrels)
            EndY = CurrentY
            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            EndY = YCanvas3(YAxis + PSpan(LineNo) * 0.5 + WidthOfBarrels)
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            EndX = CurrentX
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

            BarrelRect.Data = Geometry.Parse(sData)
            Canvas3.Children.Add(BarrelRect)

            'Draw the size of the barrels
            If LType(LineNo) = 0 Then
                ' The size label shows the rise multiplied by InchesPerFt and rounded to whole
                ' units. Type 0 adds only "Circ", while other types show rise x span plus a suffix
                ' for types 1, 2 and 4, and no suffix for any other type.
                sData = Format(PRise(LineNo) * InchesPerFt, "0") & " " & UnitIn & " Circ"
            Else
                sData = Format(PRise(LineNo) * InchesPerFt, "0") & " x " & Format(PSpan(LineNo) * InchesPerFt, "0")
                Select Case LType(LineNo)
                    Case 1
                        sData = sData + " Rect"
                    Case 2
                        sData = sData + " Ell"
                    Case 4
                        sData = sData + " Arch"
                End Select
            End If

            MyLabel = New Label()
            MyLabel.Content = sData
            MyLabel.Foreground = Brushes.Black
            MyLabel.FontFamily = New FontFamily("Arial")
            MyLabel.FontSize = FontSize
            MyLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TxtSize = MyLabel.DesiredSize

            CurrentY = YCanvas3(YAxis + WidthOfBarrels)
            EndX = XCanvas3(BasePoint)
            ' Centre the size label midway between x = 0 and BasePoint, on the barrel's own
            ' centreline.
            CurrentX = CurrentX + (EndX - CurrentX) * 0.5

            Canvas.SetLeft(MyLabel, CurrentX - 0.5 * TxtSize.Width)
            Canvas.SetTop(MyLabel, CurrentY - 0.5 * TxtSize.Height)
            Canvas3.Children.Add(MyLabel)

        Next

        '*** Draw Line arrows
        If BtnSurfWater.IsChecked And ResultsAreCurrent Then
            ' The arrows and their values share one dark grey brush for stroke, fill and text.
            Dim SolidBrush As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(48, 48, 48))

            'Draw Velocity
            LineArrow = New Shapes.Path()
            LineArrow.Stroke = SolidBrush
            LineArrow.Fill = SolidBrush
            LineArrow.StrokeThickness = 1
            sData = ""
            CurrentY = YCanvas3(YAxis)
            EndY = CurrentY
            ' The outlet arrow runs from half a tick to one and a half ticks past BasePoint, inset
            ' 4 pixels at each end. DrawLineArrow receives the end point before the start point.
            CurrentX = XCanvas3(BasePoint + TickInterval * 0.5) + 4
            EndX = XCanvas3(BasePoint + TickInterval * 1.5) - 4

            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
            LineArrow.Data = Geometry.Parse(sData)
            Canvas3.Children.Add(LineArrow)

            'Draw the associated Velocity value
            MyLabel = New Label()
            ' VDn is shown above the arrow's midpoint, one label height above the centreline.
            MyLabel.Content = Format(VDn(LineNo), UnitFormat) & " " & UnitVel
            MyLabel.Foreground = SolidBrush
            MyLabel.FontFamily = New FontFamily("Arial")
            MyLabel.FontSize = 12
            MyLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TxtSize = MyLabel.DesiredSize

            'Set point
            Canvas.SetLeft(MyLabel, CurrentX + (EndX - CurrentX) * 0.5 - 0.5 * TxtSize.Width)
            Canvas.SetTop(MyLabel, CurrentY - 1 * TxtSize.Height)
            Canvas3.Children.Add(MyLabel)

            'Draw Apron Velocity value
            LineArrow = New Shapes.Path()
            LineArrow.Stroke = SolidBrush
            LineArrow.Fill = SolidBrush
            LineArrow.StrokeThickness = 1
            sData = ""
            CurrentY = YCanvas3(YAxis)
            EndY = CurrentY
            ' The apron arrow covers the last tick interval before the downstream end of the
            ' apron, uses the same 4-pixel insets and is labelled with ScourApronVel.
            CurrentX = XCanvas3(BasePoint + ScourApronL(LineNo) - TickInterval) + 4
            EndX = XCanvas3(BasePoint + ScourApronL(LineNo)) - 4

            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
            LineArrow.Data = Geometry.Parse(sData)
            Canvas3.Children.Add(LineArrow)

            'Draw the Apron Velocty associated with the line 
            MyLabel = New Label()
            MyLabel.Content = Format(ScourApronVel(LineNo), UnitFormat) & " " & UnitVel
            MyLabel.Foreground = SolidBrush
            MyLabel.FontFamily = New FontFamily("Arial")
            MyLabel.FontSize = 12
            MyLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TxtSize = MyLabel.DesiredSize

            'Set point
            Canvas.SetLeft(MyLabel, CurrentX + (EndX - CurrentX) * 0.5 - 0.5 * TxtSize.Width)
            Canvas.SetTop(MyLabel, CurrentY - 1 * TxtSize.Height)
            Canvas3.Children.Add(MyLabel)
        End If

        'Draw Section label
        ApronSect = New TextBlock()
        ApronSect.Text = "Section"
        ApronSect.Name = "ApronSection"
        ApronSect.Cursor = Cursors.Hand
        ApronSect.IsHitTestVisible = True
        ' The two captions work as a pair: when ApronSectionView is False, "Section" is the darker
        ' one and "Plan" the lighter, and the shades swap when it is True. Unlike the plot shapes,
        ' they are hit-testable, show a hand cursor and carry Names.
        If Not ApronSectionView Then
            ApronSect.Foreground = Brushes.Gray
        Else
            ApronSect.Foreground = Brushes.LightGray
        End If
        ApronSect.FontFamily = New FontFamily("Arial Bold")
        ApronSect.FontSize = 20
        ApronSect.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TxtSize = ApronSect.DesiredSize

        'Set point
        CurrentX = Canvas3.Width * 0.5
        CurrentY = Canvas3.Height * 0.925
        ' Both captions share a top edge at 92.5% of the canvas height. "Section" sits left of
        ' centre by 1.9 of its own width, and "Plan" is centred.
        Canvas.SetLeft(ApronSect, CurrentX - 1.9 * TxtSize.Width)
        Canvas.SetTop(ApronSect, CurrentY)
        Canvas3.Children.Add(ApronSect)

        'Draw Plan label
        ApronPlan = New TextBlock()
        ApronPlan.Text = "Plan"
        ApronPlan.Name = "ApronPlan"
        ApronPlan.Cursor = Cursors.Hand
        ApronPlan.IsHitTestVisible = True
        If Not ApronSectionView Then
            ApronPlan.Foreground = Brushes.LightGray
        Else
            ApronPlan.Foreground = Brushes.Gray
        End If
        ApronPlan.FontFamily = New FontFamily("Arial Bold")
        ApronPlan.FontSize = 20
        ApronPlan.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TxtSize = ApronPlan.DesiredSize

        'Set point
        Canvas.SetLeft(ApronPlan, CurrentX - 0.5 * TxtSize.Width)
        Canvas.SetTop(ApronPlan, CurrentY)
        Canvas3.Children.Add(ApronPlan)

    End Sub

End Class
