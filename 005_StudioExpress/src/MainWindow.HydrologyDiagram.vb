' Draws a schematic hydrograph sketch on CanvasHy for whichever of three hydrograph types
' HydType(HyNo) selects, clearing the canvas and redrawing everything on each call. Each shape is
' built as a WPF path-markup string in the shared sData field, from points passed through
' XCanvasHy and YCanvasHy. The string is then parsed with Geometry.Parse and added to the canvas,
' and DrawLineArrow is called on the same end points to add arrowheads. Each text label is
' measured first, so its size can offset it from an anchor point. StartX, StartY, EndX, EndY,
' sData and the plot range fields are class-level state that this method overwrites, and several
' later steps reuse values that earlier steps left in them.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Types 1, 2 and 3 each get their own branch in every Select Case. For any other HydType value
    ''' no case matches, so the coordinates keep what earlier steps set, and only the title falls
    ''' through to its Else text.
    ''' </summary>
    Private Sub PlotHydDiagram()
        Dim lLabel As Label
        Dim lSize As Size
        Dim sFontSize As Double
        Dim p As Path
        Dim x6, y6 As Single

        ' Draws hydrograph section images
        CanvasHy.Children.Clear()
        ' Only assigned here and never read below, since every label sets its own FontSize.
        sFontSize = 12.0
        p = New Path()
        ' The plot range is fixed at 0–100 across and 0–65 up, and it is set before any coordinate
        ' conversion in this method. Every coordinate below is written in these units, except two
        ' curve control points (75 and 90) that go above yMax.
        yMax = 65.0
        yMin = 0.0
        xMax = 100
        xMin = 0

        ' Initialize plot data
        p = New Path()
        sData = ""
        ' Axes: a vertical line from 60 down to 13 at x 10, and a horizontal line from 9 to 90 at
        ' y 15. The two lines overhang each other slightly where they cross at (10, 15).
        p.Stroke = Brushes.DimGray
        p.StrokeThickness = 3

        StartX = XCanvasHy(10)
        StartY = YCanvasHy(60)
        EndX = StartX
        EndY = YCanvasHy(13)
        ' Coordinates are formatted with InvariantCulture so the decimal separator is always a
        ' period. A culture that uses commas would clash with the commas that separate x and y in
        ' the path markup.
        sData &= " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
        sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        DrawLineArrow(StartX, EndX, StartY, EndY)

        StartX = XCanvasHy(9)
        StartY = YCanvasHy(15)
        EndX = XCanvasHy(90)
        EndY = StartY
        sData &= " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
        sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        ' The horizontal axis passes its end points to DrawLineArrow in the opposite order to the
        ' vertical axis call above.
        DrawLineArrow(EndX, StartX, EndY, StartY)

        ' Both axes go into one string with two M subpaths, so a single Path element draws them.
        p.Data = Geometry.Parse(sData)
        CanvasHy.Children.Add(p)

        lLabel = New Label()
        lLabel.Content = "Q"
        lLabel.Foreground = Brushes.DimGray
        lLabel.FontFamily = New FontFamily("Arial")
        lLabel.FontSize = 16
        ' Measuring against an unbounded size gives the label's natural DesiredSize before any
        ' layout pass. The offsets below need that size.
        lLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lSize = lLabel.DesiredSize
        StartX = XCanvasHy(9)
        StartY = YCanvasHy(60)
        ' Subtracting the full width right-aligns the "Q" label to x 9, just left of the vertical
        ' axis. For example, a label 14 wide would get left = x − 14. Subtracting half the height
        ' centres it on the axis top at y 60.
        Canvas.SetLeft(lLabel, StartX - (1.0 * lSize.Width))
        Canvas.SetTop(lLabel, StartY - (0.5 * lSize.Height))
        CanvasHy.Children.Add(lLabel)

        lLabel = New Label()
        lLabel.Content = "Time"
        lLabel.Foreground = Brushes.DimGray
        lLabel.FontFamily = New FontFamily("Arial")
        lLabel.FontSize = 16
        lLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lSize = lLabel.DesiredSize
        StartX = XCanvasHy(90)
        StartY = YCanvasHy(14)
        ' Half the width centres "Time" under the axis end at x 90. A zero height factor puts its
        ' top edge at y 14, just below the axis line at 15.
        Canvas.SetLeft(lLabel, StartX - (0.5 * lSize.Width))
        Canvas.SetTop(lLabel, StartY - (0.0 * lSize.Height))
        CanvasHy.Children.Add(lLabel)

        ' Draw runoff hydrograph
        p = New Path()
        ' The runoff curve is drawn in crimson. Both hydrograph curves use opacity 0.8, so where
        ' they overlap each one still shows through the other.
        sData = ""
        p.Stroke = Brushes.Crimson
        p.StrokeThickness = 3
        p.Opacity = 0.8
        Select Case HydType(HyNo)

            ' The triangular types draw a single straight segment from the start point. Type 1
            ' ends at (60.5, 35) and type 2 ends at (65, 33.5). The Target Q arrows below start
            ' just right of these end points.
            Case 1 ' Standard triangular hydrograph
                StartX = XCanvasHy(11)
                StartY = YCanvasHy(16)
                EndX = XCanvasHy(60.5)
                EndY = YCanvasHy(35)
                sData = " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

            Case 2 ' Modified triangular hydrograph
                StartX = XCanvasHy(11)
                StartY = YCanvasHy(16)
                EndX = XCanvasHy(65)
                EndY = YCanvasHy(33.5)
                sData = " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

            Case 3 ' Curvilinear hydrograph NRCS hydrograph

                ' The curvilinear runoff is three chained quadratic Bézier (Q) segments, each
                ' given as control point then end point: 13→40, 40→55 and 55→78 along x.
                StartX = XCanvasHy(13)
                StartY = YCanvasHy(16)
                EndX = XCanvasHy(40)
                EndY = YCanvasHy(30)
                sData = " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
                x6 = XCanvasHy(38) : y6 = YCanvasHy(15.75)
                sData &= " Q " & Convert.ToString(x6, CultureInfo.InvariantCulture) & "," & Convert.ToString(y6, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

                EndX = XCanvasHy(55)
                EndY = YCanvasHy(32)
                ' The control point at y 75 lies outside the plot range, but a quadratic curve
                ' never reaches its control point. At its midpoint, the blend of the y inputs 30,
                ' 75 and 32 is 0.25·30 + 0.5·75 + 0.25·32 = 53, which is where this hump tops out.
                x6 = XCanvasHy(46.25) : y6 = YCanvasHy(75)
                sData &= " Q " & Convert.ToString(x6, CultureInfo.InvariantCulture) & "," & Convert.ToString(y6, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

                EndX = XCanvasHy(78) : EndY = YCanvasHy(17)
                x6 = XCanvasHy(58.1) : y6 = YCanvasHy(16)
                sData &= " Q " & Convert.ToString(x6, CultureInfo.InvariantCulture) & "," & Convert.ToString(y6, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)


        End Select
        p.Data = Geometry.Parse(sData)
        CanvasHy.Children.Add(p)

        ' Draw infiltration hydrograph
        p = New Path()
        sData = ""
        ' The second curve takes its colour from the HGLBrush field rather than a fixed brush. It
        ' is drawn 4 wide, one wider than the runoff curve.
        p.Stroke = HGLBrush
        p.StrokeThickness = 4
        p.Opacity = 0.8
        Select Case HydType(HyNo)

            Case 1 ' Standard triangular hydrograph
                StartX = XCanvasHy(11)
                StartY = YCanvasHy(16)
                EndX = XCanvasHy(45)
                EndY = YCanvasHy(50)
                sData = " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                ' Type 1 is a closed-looking triangle: it rises from (11, 16) to a peak at (45,
                ' 50), then falls back to the start height at x 80. It reuses StartY for the end
                ' height.
                EndX = XCanvasHy(80)
                EndY = StartY
                sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

            Case 2 ' Modified triangular hydrograph
                StartX = XCanvasHy(11)
                StartY = YCanvasHy(16)
                EndX = XCanvasHy(35)
                EndY = YCanvasHy(45)
                sData = " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                ' Type 2 adds a flat top. After rising to (35, 45), the line keeps the same EndY
                ' and runs across to x 55 before falling to x 80.
                EndX = XCanvasHy(55)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndX = XCanvasHy(80)
                EndY = StartY
                sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

            Case 3 ' Curvilinear hydrograph NRCS hydrograph

                ' This curve has the same three-segment Bézier shape as the runoff curve but a
                ' taller peak. Its middle control point is at y 90, so the midpoint is 0.25·35 +
                ' 0.5·90 + 0.25·32 = 61.75.
                StartX = XCanvasHy(11) : StartY = YCanvasHy(16)
                EndX = XCanvasHy(37) : EndY = YCanvasHy(35)
                sData = " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
                x6 = XCanvasHy(34.5) : y6 = YCanvasHy(15.75)
                sData &= " Q " & Convert.ToString(x6, CultureInfo.InvariantCulture) & "," & Convert.ToString(y6, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

                EndX = XCanvasHy(50) : EndY = YCanvasHy(32)
                x6 = XCanvasHy(43.5) : y6 = YCanvasHy(90)
                sData &= " Q " & Convert.ToString(x6, CultureInfo.InvariantCulture) & "," & Convert.ToString(y6, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

                EndX = XCanvasHy(80) : EndY = YCanvasHy(16)
                x6 = XCanvasHy(52.5) : y6 = YCanvasHy(15)
                sData &= " Q " & Convert.ToString(x6, CultureInfo.InvariantCulture) & "," & Convert.ToString(y6, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

        End Select
        p.Data = Geometry.Parse(sData)
        CanvasHy.Children.Add(p)

        ' Draw injection mixing hydrograph - part 1
        p = New Path()
        sData = ""
        p.Stroke = Brushes.DimGray
        p.StrokeThickness = 1
        p.Fill = Brushes.DimGray
        Select Case HydType(HyNo)
            Case 1 ' Standard triangular hydrograph
                ' Each case places a short horizontal arrow near its runoff curve: at the
                ' triangular end points for types 1 and 2, and at height 53 beside the curve peak
                ' for type 3. The StartY set here is also used later to position the Target Q
                ' label.
                StartX = XCanvasHy(62) : StartY = YCanvasHy(35)
                EndX = XCanvasHy(70.5) : EndY = StartY
            Case 2 ' Modified triangular hydrograph
                StartX = XCanvasHy(66) : StartY = YCanvasHy(33.5)
                EndX = XCanvasHy(70.5) : EndY = StartY
            Case 3 ' Curvilinear hydrograph NRCS hydrograph
                StartX = XCanvasHy(49) : StartY = YCanvasHy(53.0)
                EndX = XCanvasHy(57.0) : EndY = StartY
        End Select

        sData &= " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
        sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        ' A Fill is set on these thin annotation paths. Whatever closed shape the arrowheads form
        ' is filled solid grey, and plain line segments are unaffected.
        DrawLineArrow(StartX, EndX, StartY, EndY)

        p.Data = Geometry.Parse(sData)
        CanvasHy.Children.Add(p)

        lLabel = New Label()
        lLabel.Content = "Target Q (optional)"
        lLabel.Foreground = Brushes.DimGray
        lLabel.FontFamily = New FontFamily("Arial")
        lLabel.FontSize = 16
        lLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lSize = lLabel.DesiredSize
        ' The label's left edge is put at or just right of the arrow tip: 71 against 70.5 for the
        ' triangular types, and 57.5 against 57 for type 3. StartY is not set here, so the label
        ' centres on the y that the arrow above left.
        Select Case HydType(HyNo)
            Case 1, 2 ' Triangular hydrographs
                StartX = XCanvasHy(71)
            Case 3 ' Curvilinear hydrograph NRCS hydrograph
                StartX = XCanvasHy(57.5)
        End Select
        ' A zero width factor left-aligns the label, so the text starts at the anchor instead of
        ' centring on it.
        Canvas.SetLeft(lLabel, StartX - (0.0 * lSize.Width))
        Canvas.SetTop(lLabel, StartY - (0.5 * lSize.Height))
        CanvasHy.Children.Add(lLabel)

        ' Draw injection mixing hydrograph - part 2 - for triangular Hydrograph only
        If HydType(HyNo) = 1 Or HydType(HyNo) = 2 Then
            p = New Path()
            sData = ""
            p.Stroke = Brushes.DimGray
            p.StrokeThickness = 1
            p.Fill = Brushes.DimGray
            Select Case HydType(HyNo)
                Case 1 ' Standard triangular hydrograph
                    ' The Tc marker for type 1 is a vertical tick at the peak x of 45, running
                    ' from 51 to 56. It is paired with a span from the start x of 11 to x 44 at
                    ' height 54, so the span stops just short of the tick.
                    StartX = XCanvasHy(45) : StartY = YCanvasHy(51)
                    EndX = StartX : EndY = YCanvasHy(56)
                    sData &= " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
                    sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    StartX = XCanvasHy(11) : StartY = YCanvasHy(54)
                    EndX = XCanvasHy(44) : EndY = StartY
                    sData &= " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
                    sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    ' The two calls pass the same segment in opposite orders, so the Tc span is
                    ' treated the same way at both of its ends.
                    DrawLineArrow(StartX, EndX, StartY, EndY)
                    DrawLineArrow(EndX, StartX, EndY, StartY)
                Case 2 ' Modified triangular hydrograph
                    StartX = XCanvasHy(35) : StartY = YCanvasHy(46)
                    EndX = StartX : EndY = YCanvasHy(51)
                    sData &= " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
                    sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    StartX = XCanvasHy(11) : StartY = YCanvasHy(49)
                    EndX = XCanvasHy(34) : EndY = StartY
                    sData &= " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
                    sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    DrawLineArrow(StartX, EndX, StartY, EndY)
                    DrawLineArrow(EndX, StartX, EndY, StartY)
            End Select
            p.Data = Geometry.Parse(sData)
            CanvasHy.Children.Add(p)

            lLabel = New Label()
            lLabel.Content = "Tc"
            lLabel.Foreground = Brushes.DimGray
            lLabel.FontFamily = New FontFamily("Arial")
            lLabel.FontSize = 16
            lLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lSize = lLabel.DesiredSize
            Select Case HydType(HyNo)
                Case 1 ' Standard triangular hydrograph
                    ' The Tc label is centred on its span. For type 1 the span is 11 to 44, so (11
                    ' + 44) / 2 = 27.5. For type 2 the span is 11 to 34, which gives 22.5, and the
                    ' label sits at 23.
                    StartX = XCanvasHy(27.5) : StartY = YCanvasHy(56)
                Case 2 ' Modified triangular hydrograph
                    StartX = XCanvasHy(23) : StartY = YCanvasHy(51)
            End Select
            Canvas.SetLeft(lLabel, StartX - (0.5 * lSize.Width))
            Canvas.SetTop(lLabel, StartY - (0.5 * lSize.Height))
            CanvasHy.Children.Add(lLabel)

            ' Show storage volume in injection mixing hydrograph
            If HydType(HyNo) = 2 Then
                ' Only the flat-topped type 2 gets a second, longer span. It runs from x 11 to a
                ' tick at the plateau end (x 55) and is labelled Tc x SDF.
                p = New Path()
                sData = ""
                p.Stroke = Brushes.DimGray
                p.StrokeThickness = 1
                p.Fill = Brushes.DimGray
                StartX = XCanvasHy(55) : StartY = YCanvasHy(46)
                EndX = StartX : EndY = YCanvasHy(56)
                sData &= " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                ' This span runs at height 55 and the Tc span above runs at 49. The 6-unit gap
                ' keeps the two dimension lines and their labels apart.
                StartX = XCanvasHy(11) : StartY = YCanvasHy(55)
                EndX = XCanvasHy(54) : EndY = StartY
                sData &= " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                DrawLineArrow(StartX, EndX, StartY, EndY)
                DrawLineArrow(EndX, StartX, EndY, StartY)
                p.Data = Geometry.Parse(sData)
                CanvasHy.Children.Add(p)

                lLabel = New Label()
                lLabel.Content = "Tc x SDF"
                lLabel.Foreground = Brushes.DimGray
                lLabel.FontFamily = New FontFamily("Arial")
                lLabel.FontSize = 16
                lLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lSize = lLabel.DesiredSize
                ' The label is centred at (11 + 54) / 2 = 32.5 and at y 57, two units above its
                ' span.
                StartX = XCanvasHy(32.5) : StartY = YCanvasHy(57)
                Canvas.SetLeft(lLabel, StartX - (0.5 * lSize.Width))
                Canvas.SetTop(lLabel, StartY - (0.5 * lSize.Height))
                CanvasHy.Children.Add(lLabel)
            End If
        End If

        ' Draw area of hydrograph in question for NRCS curvilinear hydrograph section
        If HydType(HyNo) = 3 Then
            ' For type 3 there is no Tc marking. Instead a single arrow runs at height 45 between
            ' x 40 and x 30, and DrawLineArrow is called with the points reversed.
            p = New Path()
            sData = ""
            p.Stroke = Brushes.DimGray
            p.StrokeThickness = 1
            p.Fill = Brushes.DimGray
            StartX = XCanvasHy(30) : StartY = YCanvasHy(45)
            EndX = XCanvasHy(40) : EndY = StartY
            sData &= " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            DrawLineArrow(EndX, StartX, EndY, StartY)

            p.Data = Geometry.Parse(sData)
            CanvasHy.Children.Add(p)
        End If

        ' The Detention Storage label is shared by all types, and only its anchor changes. For
        ' types 1 and 2 it is centred at (45, 37), near the peak. For type 3 it is centred at
        ' (24.5, 45), left of the short arrow drawn above.
        lLabel = New Label()
        lLabel.Content = "Detention Storage"
        lLabel.Foreground = Brushes.DimGray
        lLabel.FontFamily = New FontFamily("Arial")
        lLabel.FontSize = 16
        lLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lSize = lLabel.DesiredSize
        Select Case HydType(HyNo)
            Case 1, 2 ' Triangular hydrographs
                StartX = XCanvasHy(45) : StartY = YCanvasHy(37)
            Case 3 'Curvilinear hydrograph NRCS hydrograph
                StartX = XCanvasHy(24.5) : StartY = YCanvasHy(45)
        End Select
        Canvas.SetLeft(lLabel, StartX - (0.5 * lSize.Width))
        Canvas.SetTop(lLabel, StartY - (0.5 * lSize.Height))
        CanvasHy.Children.Add(lLabel)


        lLabel = New Label()
        ' Any HydType value other than 1 or 2 falls into the Else branch and gets the NRCS title.
        ' This happens even though no curve or marker branch above handles values other than 1 to
        ' 3.
        If HydType(HyNo) = 1 Then
            lLabel.Content = "Standard Rational"
        ElseIf HydType(HyNo) = 2 Then
            lLabel.Content = "Modified Rational"
        Else
            lLabel.Content = "NRCS"
        End If
        lLabel.Foreground = Brushes.DimGray
        lLabel.FontFamily = New FontFamily("Arial Bold")
        lLabel.FontSize = 24
        lLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lSize = lLabel.DesiredSize
        ' The title is centred across the plot at x 50. Subtracting the full height puts the
        ' label's bottom edge on y 2, so it sits against the lower edge of the plot range. Because
        ' it is added last, it is drawn above every earlier child of the canvas.
        StartX = XCanvasHy(50) : StartY = YCanvasHy(2)
        Canvas.SetLeft(lLabel, StartX - (0.5 * lSize.Width))
        Canvas.SetTop(lLabel, StartY - (1.0 * lSize.Height))
        CanvasHy.Children.Add(lLabel)

    End Sub


End Class
