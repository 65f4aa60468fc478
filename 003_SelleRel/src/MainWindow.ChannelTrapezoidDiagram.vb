' Draws a fixed, labelled cross-section of a trapezoidal channel onto CanvasCh, and every
' coordinate and text comes from literals in the code. PlotChTrapDiagram clears the canvas and
' sets the diagram bounds to 0–100 across and 0–60 high. It then builds each shape as a WPF Path
' by adding M/L commands to the shared sData field, passing each diagram point through XCanvasCh
' and YCanvasCh, and parsing the string with Geometry.Parse. sData is reset before each path and
' parsed only after that path is complete. Text is placed as Labels that are measured first so
' they can be offset from their anchor points.
Imports System.IO
Imports System.IO.Ports
Imports System.Data.OleDb
Imports C1.WPF.Excel
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Init and Finalize"

    ''' <summary>
    ''' Each call rebuilds the whole picture; the only inputs are the diagram-unit coordinates
    ''' below, each passed through XCanvasCh or YCanvasCh before use as a canvas position.
    ''' </summary>
    Private Sub PlotChTrapDiagram()
        Dim cp As Label
        Dim NewLabelSize As Size
        Dim CurMargin As Double = 12
        Dim CurPath As New System.Windows.Shapes.Path

        ' Removing the previous children keeps repeated calls from stacking a second copy of every
        ' shape and label.
        CanvasCh.Children.Clear()
        ' The bounds are set before any point is converted, and every coordinate used below stays
        ' inside them: x from 10 to 90 and y from 2 to 52.
        yMax = 60 : yMin = 0 : xMax = 100 : xMin = 0

        'Top of Water
        CurPath = New System.Windows.Shapes.Path
        ' sData is a shared field, so it must be emptied before each new path or the previous
        ' shape's commands would be parsed again into this one.
        sData = ""
        CurPath.Stroke = HGLBrush
        CurPath.StrokeThickness = 3
        ' The water line runs from x 26 to 74 at y 41, exactly where the side slopes cross that
        ' height: the left bank goes from (20,50) to (40,20), so at y 41 x = 20 + 20·(50−41)/30 =
        ' 26, and the mirrored right bank gives 74.
        ChartX1 = XCanvasCh(26.0F)
        ChartY1 = YCanvasCh(41.0F)
        ChartX2 = XCanvasCh(74.0F)
        ChartY2 = ChartY1
        ' Invariant culture keeps a period as the decimal separator; under a decimal-comma culture
        ' a value such as 12,5 would be read by Geometry.Parse as two separate coordinates.
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        CurPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(CurPath)

        'Flow Arrow
        CurPath = New System.Windows.Shapes.Path
        sData = ""
        CurPath.Stroke = HGLBrush
        CurPath.StrokeThickness = 4
        CurPath.Fill = HGLBrush
        ChartX1 = XCanvasCh(50.0F)
        ChartY1 = YCanvasCh(42.25F)
        ChartX2 = ChartX1
        ChartY2 = YCanvasCh(52.0F)
        ' sData is still empty here, so this path's geometry is whatever sData holds once
        ' DrawLineArrow returns; the arguments are both x values first, then both y values, for a
        ' vertical segment at x 50 from y 42.25 to 52.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        CurPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(CurPath)

        'Water Surface
        CurPath = New System.Windows.Shapes.Path
        sData = ""
        CurPath.Stroke = HGLBrush
        CurPath.StrokeThickness = 1
        ' Two short strokes centred on x 50, 10 units wide at y 40 and 6 units wide at y 39, each
        ' started with its own M so they stay unconnected.
        ChartX1 = XCanvasCh(45.0F)
        ChartY1 = YCanvasCh(40.0F)
        ChartX2 = XCanvasCh(55.0F)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvasCh(47.0F)
        ChartY1 = YCanvasCh(39.0F)
        ChartX2 = XCanvasCh(53.0F)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        CurPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(CurPath)

        'Channel Bottom Path
        CurPath = New System.Windows.Shapes.Path
        sData = ""
        CurPath.Stroke = System.Windows.Media.Brushes.DarkSlateGray
        CurPath.StrokeThickness = 3
        ' One polyline traces bank, slope, bed, slope, bank: (10,50), (20,50), (40,20), (60,20),
        ' (80,50), (90,50); each slope changes 30 in height over 20 across, and ChartY2 is only
        ' reassigned where the height changes.
        ChartX1 = XCanvasCh(10.0F)
        ChartY1 = YCanvasCh(50.0F)
        ChartX2 = XCanvasCh(20.0F)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(40.0F)
        ChartY2 = YCanvasCh(20.0F)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(60.0F)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(80.0F)
        ChartY2 = YCanvasCh(50.0F)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(90.0F)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        CurPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(CurPath)

        'Invert Differential
        CurPath = New System.Windows.Shapes.Path
        sData = ""
        CurPath.Stroke = System.Windows.Media.Brushes.DimGray
        CurPath.StrokeThickness = 1
        CurPath.Fill = System.Windows.Media.Brushes.DimGray
        ' The leader runs along the bed height y 20 from the left bank's x 20 to x 38, stopping
        ' short of the bed corner at 40.
        ChartX1 = XCanvasCh(20.0F)
        ChartY1 = YCanvasCh(20.0F)
        ChartX2 = XCanvasCh(38.0F)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The endpoints are passed in reverse, (38,20) then (20,20), the opposite of the M/L order
        ' above.
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        CurPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(CurPath)

        'Invert Differential text
        cp = New Label
        cp.Content = "Invert Elevation"
        cp.Foreground = System.Windows.Media.Brushes.DimGray
        cp.FontFamily = New System.Windows.Media.FontFamily("Arial")
        cp.FontSize = 12
        ' Measuring with unlimited space fills DesiredSize before layout runs; without it the size
        ' would still be zero and every offset below would collapse onto the anchor point.
        cp.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        NewLabelSize = cp.DesiredSize
        ChartX1 = XCanvasCh(19.0F)
        ChartY1 = YCanvasCh(20.0F)
        ' Subtracting the full measured width right-aligns the text so it ends at x 19, just left
        ' of the leader's start at 20.
        Canvas.SetLeft(cp, ChartX1 - 1 * NewLabelSize.Width)
        Canvas.SetTop(cp, ChartY1 - 0.5 * NewLabelSize.Height)
        CanvasCh.Children.Add(cp)

        ' Total Depth
        CurPath = New System.Windows.Shapes.Path
        sData = ""
        CurPath.Stroke = System.Windows.Media.Brushes.DimGray
        CurPath.StrokeThickness = 1
        CurPath.Fill = System.Windows.Media.Brushes.DimGray
        ' The horizontal line extends the bed level y 20 from x 63 out to 90; the vertical at x 89
        ' spans y 21 to 49, one unit inside the bed height 20 and the bank height 50.
        ChartX1 = XCanvasCh(63.0F)
        ChartY1 = YCanvasCh(20.0F)
        ChartX2 = XCanvasCh(90.0F)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvasCh(89.0F)
        ChartY1 = YCanvasCh(21.0F)
        ChartX2 = ChartX1
        ChartY2 = YCanvasCh(49.0F)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' DrawLineArrow is called for the vertical segment in both directions, once starting from
        ' (89,21) and once from (89,49).
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        CurPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(CurPath)

        'Total Depth text
        cp = New Label
        cp.Content = "Total Depth"
        cp.Foreground = System.Windows.Media.Brushes.DimGray
        cp.FontFamily = New System.Windows.Media.FontFamily("Arial")
        cp.FontSize = 12
        cp.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        NewLabelSize = cp.DesiredSize
        ChartX1 = XCanvasCh(89.0F)
        ChartY1 = YCanvasCh(35.0F)
        ' A RenderTransform does not change layout and turns the label around its top-left corner
        ' by default, so Left and Top position the unrotated box; after the −90 degree turn the
        ' text runs upward from one label height below the y 35 anchor, sitting to the right of
        ' the line at x 89.
        Canvas.SetLeft(cp, ChartX1 - 0 * NewLabelSize.Width)
        Canvas.SetTop(cp, ChartY1 + 1 * NewLabelSize.Height)
        cp.RenderTransform = New System.Windows.Media.RotateTransform(-90)
        CanvasCh.Children.Add(cp)


        'Bottom Width
        CurPath = New System.Windows.Shapes.Path
        sData = ""
        CurPath.Stroke = System.Windows.Media.Brushes.DimGray
        CurPath.StrokeThickness = 1
        CurPath.Fill = System.Windows.Media.Brushes.DimGray
        ' Ticks at x 40 and x 60 mark the bed corners and reach from y 15 to 19, one unit short of
        ' the bed at 20; the dimension line between them at y 16 runs from 41 to 59, one unit
        ' inside each tick.
        ChartX1 = XCanvasCh(40.0F)
        ChartY1 = YCanvasCh(15.0F)
        ChartX2 = ChartX1
        ChartY2 = YCanvasCh(19.0F)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvasCh(60.0F)
        ChartY1 = YCanvasCh(15.0F)
        ChartX2 = ChartX1
        ChartY2 = YCanvasCh(19.0F)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvasCh(41.0F)
        ChartY1 = YCanvasCh(16.0F)
        ChartX2 = XCanvasCh(59.0F)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' As with the depth line, DrawLineArrow gets the same segment in both directions.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        CurPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(CurPath)

        'Bottom Width text
        cp = New Label
        cp.Content = "Bottom Width"
        cp.Foreground = System.Windows.Media.Brushes.DimGray
        cp.FontFamily = New System.Windows.Media.FontFamily("Arial")
        cp.FontSize = 12
        cp.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        NewLabelSize = cp.DesiredSize
        ChartX1 = XCanvasCh(50.0F)
        ChartY1 = YCanvasCh(15.5F)
        ' The label is centred horizontally on x 50, with its top edge on the y 15.5 anchor.
        Canvas.SetLeft(cp, ChartX1 - 0.5 * NewLabelSize.Width)
        Canvas.SetTop(cp, ChartY1 - 0 * NewLabelSize.Height)
        CanvasCh.Children.Add(cp)

        'Left Z Setup
        CurPath = New System.Windows.Shapes.Path
        sData = ""
        CurPath.Stroke = System.Windows.Media.Brushes.DimGray
        CurPath.StrokeThickness = 1
        ' Left slope marker: a leg from (28,36) to (28,30), then a leg to (32,30), built into the
        ' same path as the right marker.
        ChartX1 = XCanvasCh(28.0F)
        ChartY1 = YCanvasCh(36.0F)
        ChartX2 = ChartX1
        ChartY2 = YCanvasCh(30.0F)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(32.0F)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        'Right Inclination Setup
        ChartX1 = XCanvasCh(68.0F)
        ChartY1 = YCanvasCh(30.0F)
        ChartX2 = XCanvasCh(72.0F)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ChartX2 = XCanvasCh(72.0F)
        ChartY2 = YCanvasCh(36.0F)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        CurPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(CurPath)

        ' These are parallel arrays, where entry i gives the x, y and text of one label. For
        ' example, index 1 puts "1" at (27,33) beside the left marker's vertical leg, and index 2
        ' puts "Z" at (30,28.25) beside its horizontal leg. All three arrays must keep the same
        ' length.
        Dim CurStringX() As Single = {20, 27, 30, 73, 70, 79}
        Dim CurStringY() As Single = {35, 33, 28.25, 33, 28.25, 35}
        Dim CurString() As String = {"Left", "1", "Z", "1", "Z", "Right"}
        ' UBound of the six-entry array is 5, so the loop covers indices 0 through 5.
        Dim j As Integer = UBound(CurStringX)

        For ItemIndex = 0 To j
            cp = New Label
            cp.Foreground = System.Windows.Media.Brushes.DimGray
            cp.FontFamily = New System.Windows.Media.FontFamily("Arial")
            cp.FontSize = 12
            cp.Content = CurString(ItemIndex)
            cp.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            NewLabelSize = cp.DesiredSize
            ' Half the measured height and width are subtracted so each label is centred on its
            ' point.
            Canvas.SetTop(cp, YCanvasCh(CurStringY(ItemIndex)) - 0.5 * NewLabelSize.Height)
            Canvas.SetLeft(cp, XCanvasCh(CurStringX(ItemIndex)) - 0.5 * NewLabelSize.Width)
            CanvasCh.Children.Add(cp)
        Next

        'Show title
        cp = New Label
        cp.Content = "Trapezoidal"
        cp.Foreground = System.Windows.Media.Brushes.DimGray
        cp.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        cp.FontSize = 24
        cp.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        NewLabelSize = cp.DesiredSize
        ' Top set to the anchor minus the full height puts the title's bottom edge on the y 3
        ' line, centred on x 50.
        ChartX1 = XCanvasCh(50.0F)
        ChartY1 = YCanvasCh(3.0F)
        Canvas.SetLeft(cp, ChartX1 - 0.5 * NewLabelSize.Width)
        Canvas.SetTop(cp, ChartY1 - 1 * NewLabelSize.Height)
        CanvasCh.Children.Add(cp)

        cp = New Label
        cp.Content = "Looking upstream"
        cp.Foreground = System.Windows.Media.Brushes.DimGray
        cp.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
        cp.FontSize = 10
        cp.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        NewLabelSize = cp.DesiredSize
        ' The subtitle is centred on (50,2), one unit from the title's anchor, in a smaller font.
        ChartX1 = XCanvasCh(50.0F)
        ChartY1 = YCanvasCh(2.0F)
        Canvas.SetLeft(cp, ChartX1 - 0.5 * NewLabelSize.Width)
        Canvas.SetTop(cp, ChartY1 - 0.5 * NewLabelSize.Height)
        CanvasCh.Children.Add(cp)

    End Sub
#End Region

End Class
