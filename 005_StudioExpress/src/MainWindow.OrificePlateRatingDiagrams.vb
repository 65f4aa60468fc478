' Draws two fixed schematic diagrams on the canvas CanvasOr: an orifice plate profile with leader
' and dimension lines, and a sketch of an orifice rating curve. Both methods follow the same
' pattern. They clear the canvas and set the xMin/xMax/yMin/yMax fields. Each element is then
' built as a WPF path mini-language string in the shared field sData, with points mapped through
' XCanvasOr and YCanvasOr, parsed with Geometry.Parse and added as a Path. Labels are measured,
' then placed against an anchor point. Every coordinate is a literal, so neither drawing reads any
' entered or computed value.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Shapes
Imports C1.WPF.FlexGrid
Imports System.Globalization

Partial Public Class MainWindow

    Inherits Window


    ''' <summary>
    ''' Replaces the canvas contents with the profile drawing in a fixed order: invert line, orifice
    ''' symbol, plate, slot, then the leader and dimension lines with their labels, and the title
    ''' last. Canvas children with equal z-index paint in insertion order, so later elements cover
    ''' earlier ones where they overlap.
    ''' </summary>
    Private Sub PlotOrPlateDiagram()
        '---------------------------------------------------------------------------------------------
        ' Purpose:  Plots the orifice plate profile diagram.
        '---------------------------------------------------------------------------------------------
        Dim Label As Label
        Dim FontSize As Double
        Dim LabelSize As Size
        Dim Point As Path

        FontSize = 12.0
        Point = New Path
        ' Both diagram methods draw into this same canvas, so clearing first stops the profile
        ' from being stacked on top of a rating diagram (or an earlier profile) when the views are
        ' switched.
        CanvasOr.Children.Clear()

        ' Define upper right corner of plot.

        yMax = 60.0
        ' The ranges are assigned before any XCanvasOr or YCanvasOr call in this method, and every
        ' literal coordinate below lies inside 0–100 horizontally and 0–60 vertically.
        yMin = 0.0
        xMax = 100.0
        xMin = 0.0

        ' Plot invert elevation.

        Point = New Path
        ' sData and the Span fields are class members rather than locals, so each element resets
        ' sData and reassigns the Span values before reading them. Without the reset, the previous
        ' element's figures would be parsed again into this Path.
        sData = ""
        Point.Stroke = HGLBrush
        Point.StrokeThickness = 2.0
        ' The invert line runs from x=18, where the datum baseline starts, to x=49, the plate's
        ' left face.
        SpanStartX = XCanvasOr(18.0)
        SpanStartY = YCanvasOr(38.0)
        SpanEndX = XCanvasOr(49.0)
        SpanEndY = SpanStartY
        ' Invariant culture forces a '.' decimal separator. In a culture that writes "12,5", the
        ' comma would be read as the path's coordinate separator and Geometry.Parse would get the
        ' wrong numbers.
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' Each " M x,y" starts a new figure and each " L x,y" adds a straight segment, so "M a,b L
        ' c,d" parses to one open line.
        Point.Data = Geometry.Parse(sData)
        CanvasOr.Children.Add(Point)

        ' Plot orifice.

        Point = New Path
        sData = ""
        Point.Stroke = HGLBrush
        Point.StrokeThickness = 4.0
        Point.Fill = HGLBrush
        ' The orifice symbol is a vertical at x=25 running from y=39.25 to 49, starting just off
        ' the invert line at y=38.
        SpanStartX = XCanvasOr(25.0)
        SpanStartY = YCanvasOr(39.25)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasOr(49.0)
        ' Nothing is appended to sData between its reset and the parse. This Path therefore holds
        ' only what DrawLineArrow leaves in sData. The arguments go in the order (x1, x2, y1, y2).
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        Point.Data = Geometry.Parse(sData)
        CanvasOr.Children.Add(Point)

        Point = New Path
        sData = ""
        Point.Stroke = HGLBrush
        Point.StrokeThickness = 1.0
        ' Two short horizontals are centred on the orifice's x=25: 20–30 at y=37 and 22–28 at
        ' y=36, each narrower one a step farther from the invert line at 38. The second starts
        ' with its own M, so the two are not joined.
        SpanStartX = XCanvasOr(20.0)
        SpanStartY = YCanvasOr(37.0)
        SpanEndX = XCanvasOr(30.0)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanStartX = XCanvasOr(22.0)
        SpanStartY = YCanvasOr(36.0)
        SpanEndX = XCanvasOr(28.0)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        Point.Data = Geometry.Parse(sData)
        CanvasOr.Children.Add(Point)

        ' Plot plate.

        Point = New Path
        sData = ""
        Point.Stroke = Brushes.DimGray
        Point.StrokeThickness = 2.0
        Point.Fill = Brushes.LightGray
        ' The plate outline walks the rectangle x=49–51, y=15–50 and returns to its starting
        ' corner, so the LightGray fill covers the 2-unit-wide plate.
        SpanStartX = XCanvasOr(49.0)
        SpanStartY = YCanvasOr(15.0)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasOr(50.0)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' Only one Span coordinate changes before each L, which walks the corners (49,50) →
        ' (51,50) → (51,15) → back to (49,15).
        SpanEndX = XCanvasOr(51.0)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndY = SpanStartY
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        ' The baseline 18–82 at y=15 is a separate figure inside the plate's Path, so it shares
        ' the DimGray 2.0 stroke. It sits at y=15, the plate's lower edge.
        SpanStartX = XCanvasOr(18.0)
        SpanStartY = YCanvasOr(15.0)
        SpanEndX = XCanvasOr(82.0)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        Point.Data = Geometry.Parse(sData)
        CanvasOr.Children.Add(Point)

        Point = New Path
        sData = ""
        Point.Stroke = Brushes.DarkSlateGray
        Point.StrokeThickness = 1.0
        Point.Fill = Brushes.DarkSlateGray
        ' The slot spans x=49.6–50.4, which is 0.8 wide and centred on the plate midline at 50.
        ' Its edges at y=23 and y=42 are reused below by the plate-height ticks and by the ends of
        ' the head and headwater arrows.
        SpanStartX = XCanvasOr(49.6)
        SpanStartY = YCanvasOr(23.0)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasOr(42.0)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasOr(50.4)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndY = SpanStartY
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        Point.Data = Geometry.Parse(sData)
        CanvasOr.Children.Add(Point)

        ' Label invert elevation.

        Point = New Path
        sData = ""
        Point.Stroke = Brushes.DimGray
        Point.StrokeThickness = 1.0
        Point.Fill = Brushes.DimGray
        ' The invert leader runs from x=35 to 48.5 at y=23, stopping 0.5 short of the plate face
        ' at 49.
        SpanStartX = XCanvasOr(35.0)
        SpanStartY = YCanvasOr(23.0)
        SpanEndX = XCanvasOr(48.5)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' The endpoints are passed reversed (end first), so the segment reaches DrawLineArrow
        ' pointing from the plate back toward the label.
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        Point.Data = Geometry.Parse(sData)
        CanvasOr.Children.Add(Point)

        Label = New Label
        Label.Content = "Invert Elevation"
        Label.Foreground = Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 14.0
        ' Measuring with unbounded space yields the label's natural DesiredSize before layout
        ' runs, which the anchor arithmetic below needs.
        Label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        SpanStartX = XCanvasOr(34.5)
        SpanStartY = YCanvasOr(23.0)
        ' The factor on Width picks the anchor: 1.0 puts the right edge on the point, 0.5 centres
        ' and 0.0 puts the left edge there. For example, a 110-wide label at canvas x=300 gets
        ' left=190. The 0.5 factor on Height centres the label vertically on the point.
        Canvas.SetLeft(Label, SpanStartX - 1.0 * LabelSize.Width)
        Canvas.SetTop(Label, SpanStartY - 0.5 * LabelSize.Height)
        CanvasOr.Children.Add(Label)

        ' Plot datum.

        Point = New Path
        sData = ""
        Point.Stroke = Brushes.DimGray
        Point.StrokeThickness = 1.0
        Point.Fill = Brushes.DimGray
        ' The datum leader runs 12→17 at y=15, ending one unit before the baseline begins at 18.
        ' The label, right-aligned at 11.5, leaves a further 0.5 gap.
        SpanStartX = XCanvasOr(12.0)
        SpanStartY = YCanvasOr(15.0)
        SpanEndX = XCanvasOr(17.0)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        Point.Data = Geometry.Parse(sData)
        CanvasOr.Children.Add(Point)

        Label = New Label
        Label.Content = "Datum"
        Label.Foreground = Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 14.0
        Label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        SpanStartX = XCanvasOr(11.5)
        SpanStartY = YCanvasOr(15.0)
        Canvas.SetLeft(Label, SpanStartX - 1.0 * LabelSize.Width)
        Canvas.SetTop(Label, SpanStartY - 0.5 * LabelSize.Height)
        CanvasOr.Children.Add(Label)

        ' Plot plate height.

        Point = New Path
        sData = ""
        Point.Stroke = Brushes.DimGray
        Point.StrokeThickness = 1.0
        Point.Fill = Brushes.DimGray
        ' The ticks at y=23 and y=42 line up with the slot's edges. The arrow shaft at x=54 runs
        ' from 41.5 to 23.5, inset 0.5 from each tick.
        SpanStartX = XCanvasOr(52.0)
        SpanStartY = YCanvasOr(23.0)
        SpanEndX = XCanvasOr(55.0)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanStartX = XCanvasOr(52.0)
        SpanStartY = YCanvasOr(42.0)
        SpanEndX = XCanvasOr(55.0)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanStartX = XCanvasOr(54.0)
        SpanStartY = YCanvasOr(41.5)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasOr(23.5)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' DrawLineArrow is called once with each endpoint order, so both ends of the dimension
        ' line are passed to it as the leading end.
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        Point.Data = Geometry.Parse(sData)
        CanvasOr.Children.Add(Point)

        Label = New Label
        Label.Content = "Plate Height"
        Label.Foreground = Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 14.0
        Label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        SpanStartX = XCanvasOr(54.5)
        ' y=32.5 is the midpoint of 23 and 42. The 0.0 width factor starts the label at x=54.5,
        ' just right of the shaft at 54.
        SpanStartY = YCanvasOr(32.5)
        Canvas.SetLeft(Label, SpanStartX - 0.0 * LabelSize.Width)
        Canvas.SetTop(Label, SpanStartY - 0.5 * LabelSize.Height)
        CanvasOr.Children.Add(Label)

        ' Plot headwater.

        Point = New Path
        sData = ""
        Point.Stroke = Brushes.DimGray
        Point.StrokeThickness = 1.0
        Point.Fill = Brushes.DimGray
        SpanStartX = XCanvasOr(44.0)
        ' The headwater tick at y=50 is level with the plate's top edge. The shaft at x=45 runs
        ' from 49.5 down to 23.5, each end inset 0.5 from the tick and from the slot edge at 23.
        SpanStartY = YCanvasOr(50.0)
        SpanEndX = XCanvasOr(48.0)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanStartX = XCanvasOr(45.0)
        SpanStartY = YCanvasOr(49.5)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasOr(23.5)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        Point.Data = Geometry.Parse(sData)
        CanvasOr.Children.Add(Point)

        Label = New Label
        Label.Content = "Max. Headwater"
        Label.Foreground = Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 14.0
        Label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        ' This label is right-aligned at x=44.5, so it ends just left of the shaft at 45, and it
        ' is centred at y=43.
        SpanStartX = XCanvasOr(44.5)
        SpanStartY = YCanvasOr(43.0)
        Canvas.SetLeft(Label, SpanStartX - 1.0 * LabelSize.Width)
        Canvas.SetTop(Label, SpanStartY - 0.5 * LabelSize.Height)
        CanvasOr.Children.Add(Label)

        ' Plot head.

        Point = New Path
        sData = ""
        Point.Stroke = Brushes.DimGray
        Point.StrokeThickness = 1.0
        Point.Fill = Brushes.DimGray
        SpanStartX = XCanvasOr(40.0)
        ' The head shaft at x=40 spans from y=37, one unit off the invert line at 38, to 23.5. It
        ' has no ticks, unlike the plate-height and headwater dimensions.
        SpanStartY = YCanvasOr(37.0)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasOr(23.5)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        Point.Data = Geometry.Parse(sData)
        CanvasOr.Children.Add(Point)

        Label = New Label
        Label.Content = "Head"
        Label.Foreground = Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 14.0
        Label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        SpanStartX = XCanvasOr(39.5)
        ' y=30.25 is the midpoint of the shaft ends: (37 + 23.5) / 2.
        SpanStartY = YCanvasOr(30.25)
        Canvas.SetLeft(Label, SpanStartX - 1.0 * LabelSize.Width)
        Canvas.SetTop(Label, SpanStartY - 0.5 * LabelSize.Height)
        CanvasOr.Children.Add(Label)

        ' Label diagram.

        Label = New Label
        Label.Content = "Orifice Plate Profile"
        Label.Foreground = Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial Bold")
        Label.FontSize = 24.0
        Label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        SpanStartX = XCanvasOr(50.0)
        SpanStartY = YCanvasOr(3.0)
        ' The title is centred on x=50, and the 1.0 height factor puts its bottom edge on y=3.
        Canvas.SetLeft(Label, SpanStartX - 0.5 * LabelSize.Width)
        Canvas.SetTop(Label, SpanStartY - 1.0 * LabelSize.Height)
        CanvasOr.Children.Add(Label)

    End Sub

    ''' <summary>
    ''' Uses the same clear, set-range and build sequence as the profile method. It draws two axes,
    ''' their labels and a Bezier curve whose shape is fixed by literals, so no rating values are
    ''' read.
    ''' </summary>
    Private Sub PlotOrRatingDiagram()
        '---------------------------------------------------------------------------------------------
        ' Purpose:  Plots the orifice rating diagram.
        '---------------------------------------------------------------------------------------------
        Dim Label As Label
        Dim FontSize As Double
        Dim LabelSize As Size
        Dim Point As Path

        FontSize = 12.0
        Point = New Path
        CanvasOr.Children.Clear()

        ' Define upper right corner of plot.

        yMax = 65.0
        ' yMax is 65 here, against 60 for the profile. Each method resets all four range fields
        ' itself, so calling one after the other still maps with the right range.
        yMin = 0.0
        xMax = 100.0
        xMin = 0.0

        ' Plot axes.

        Point = New Path
        sData = ""
        Point.Stroke = Brushes.DimGray
        Point.StrokeThickness = 3.0
        ' The vertical axis at x=10 runs from y=60 down to 13, passing 2 units beyond the
        ' horizontal axis at y=15.
        SpanStartX = XCanvasOr(10.0)
        SpanStartY = YCanvasOr(60.0)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasOr(13.0)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' The vertical axis is passed start-to-end and the horizontal one end-to-start. Each axis
        ' gets one DrawLineArrow call, and both share this Path's sData.
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        ' The horizontal axis starts at x=9, one unit left of the vertical axis, and runs to x=90.
        SpanStartX = XCanvasOr(9.0)
        SpanStartY = YCanvasOr(15.0)
        SpanEndX = XCanvasOr(90.0)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        Point.Data = Geometry.Parse(sData)
        CanvasOr.Children.Add(Point)

        ' Label axes.

        Label = New Label
        Label.Content = "Head"
        Label.Foreground = Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 14.0
        Label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        ' "Head" is right-aligned at x=9 and vertically centred on y=60, level with the top of the
        ' vertical axis.
        SpanStartX = XCanvasOr(9.0)
        SpanStartY = YCanvasOr(60.0)
        Canvas.SetLeft(Label, SpanStartX - 1.0 * LabelSize.Width)
        Canvas.SetTop(Label, SpanStartY - 0.5 * LabelSize.Height)
        CanvasOr.Children.Add(Label)

        Label = New Label
        Label.Content = "Flow"
        Label.Foreground = Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 14.0
        Label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        SpanStartX = XCanvasOr(90.0)
        SpanStartY = YCanvasOr(14.0)
        ' "Flow" is centred on x=90, the end of the horizontal axis. The 0.0 height factor puts
        ' its top edge at y=14, one unit from the axis.
        Canvas.SetLeft(Label, SpanStartX - 0.5 * LabelSize.Width)
        Canvas.SetTop(Label, SpanStartY - 0.0 * LabelSize.Height)
        CanvasOr.Children.Add(Label)

        ' Plot orifice curve.

        Point = New Path
        sData = ""
        Point.Stroke = HGLBrush
        Point.StrokeThickness = 3.0
        ' The curve starts at (11,16), one unit inside the axis crossing at (10,15), and ends at
        ' (80,53).
        SpanStartX = XCanvasOr(11.0)
        SpanStartY = YCanvasOr(16.0)
        SpanEndX = XCanvasOr(80.0)
        SpanEndY = YCanvasOr(53.0)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        ' " C" adds a cubic Bezier with control points (50,53) and (45,50) and end point (80,53);
        ' the first control point's y reuses SpanEndY. The remaining control-point coordinates go
        ' through CSng first, so their text comes from Single values, still in invariant format.
        sData = sData & " C " & Convert.ToString(CSng(XCanvasOr(50.0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture) & "," & Convert.ToString(CSng(XCanvasOr(45.0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(CSng(YCanvasOr(50.0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        Point.Data = Geometry.Parse(sData)
        CanvasOr.Children.Add(Point)

        ' Label orifice curve.

        Label = New Label
        Label.Content = "Orifice Rating Curve"
        Label.Foreground = Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial Bold")
        Label.FontSize = 24.0
        Label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        ' The title is centred on x=50 with its bottom edge on y=2, one unit lower than the
        ' profile title's y=3.
        SpanStartX = XCanvasOr(50.0)
        SpanStartY = YCanvasOr(2.0)
        Canvas.SetLeft(Label, SpanStartX - 0.5 * LabelSize.Width)
        Canvas.SetTop(Label, SpanStartY - 1.0 * LabelSize.Height)
        CanvasOr.Children.Add(Label)

    End Sub

End Class
