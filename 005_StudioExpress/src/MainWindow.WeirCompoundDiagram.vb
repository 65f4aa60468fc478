' Draws a fixed, labelled schematic of a compound weir onto CanvasWr. Every shape sits at a
' hard-coded position in a diagram space running 0–100 across and 0–60 down. The single routine
' clears the canvas and sets the shared range fields yMax, yMin, xMax and xMin. It then repeats
' one pattern per feature: convert diagram points with XCanvasWr and YCanvasWr, append M and L
' commands to the shared string sData, parse it with Geometry.Parse into a new Path and add that
' Path to the canvas. Arrow calls go through DrawLineArrow, which takes both x values before both
' y values, and each text label is measured first so its size can set its offset from an anchor
' point.
Imports System.Math
Imports System.IO
Imports System.Xml.Serialization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Markup
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports Microsoft.Win32
Imports System.Globalization


Partial Public Class MainWindow
    Inherits Window

#Region "  CHART FORMATTING SUBROUTINES   -----------------------------------------------------"

    ''' <summary>
    ''' Rebuilds the whole diagram on each call: because the canvas is cleared first, calling it
    ''' again replaces the drawing instead of stacking a second copy. sData, SpanStartX/Y and
    ''' SpanEndX/Y are shared fields reused by every block below, so each block resets sData before
    ''' appending and overwrites the span values it needs.
    ''' </summary>
    Private Sub PlotWrCompoundDiagram()

        ' Reused for every text item; each block creates a fresh Label before setting it, so
        ' labels already added to the canvas are not altered by later blocks.
        Dim ValueLoopLabel As Label
        Dim LabelSize As Size

        Dim y As Double

        Dim LoopPath As System.Windows.Shapes.Path

        y = 12

        LoopPath = New System.Windows.Shapes.Path()

        ' Removing all children first leaves the canvas holding only the paths and labels added
        ' below.
        CanvasWr.Children.Clear()
        ' The range fields are assigned before the first XCanvasWr or YCanvasWr call; every
        ' coordinate used below stays inside them, from x = 19 to 80 and y = 2 to 46.
        yMax = 60
        yMin = 0
        xMax = 100
        xMin = 0

        ' chart image 3
        LoopPath = New System.Windows.Shapes.Path()
        sData = ""

        LoopPath.Stroke = HGLBrush
        LoopPath.StrokeThickness = 3
        ' A 3-pixel horizontal line in HGLBrush from x = 30 to 70 at level 35.
        SpanStartX = XCanvasWr(30)
        SpanStartY = YCanvasWr(35)
        SpanEndX = XCanvasWr(70)
        SpanEndY = SpanStartY
        ' Points are written with the invariant culture so the decimal separator is always a
        ' period; a comma decimal from the user's culture would clash with the comma that
        ' separates x from y in the path mini-language and break Geometry.Parse.
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        LoopPath.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(LoopPath)

        LoopPath = New System.Windows.Shapes.Path()
        sData = ""
        LoopPath.Stroke = HGLBrush
        LoopPath.StrokeThickness = 4
        LoopPath.Fill = HGLBrush
        ' A vertical span at x = 50 from 36.25 to 46, drawn filled and 4 pixels thick; nothing is
        ' appended to sData in this block, so the path parsed afterwards holds only what sData
        ' contains when DrawLineArrow returns.
        SpanStartX = XCanvasWr(50)
        SpanStartY = YCanvasWr(36.25)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasWr(46)

        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)

        LoopPath.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(LoopPath)

        LoopPath = New System.Windows.Shapes.Path()
        sData = ""
        LoopPath.Stroke = HGLBrush
        LoopPath.StrokeThickness = 1
        ' Two stacked horizontal strokes centred on x = 50: the first 10 units wide at level 34,
        ' the second 6 units wide at level 33; both share one path because each pair starts with
        ' its own M command.
        SpanStartX = XCanvasWr(45)
        SpanStartY = YCanvasWr(34)
        SpanEndX = XCanvasWr(55)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasWr(47)
        SpanStartY = YCanvasWr(33)
        SpanEndX = XCanvasWr(53)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        LoopPath.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(LoopPath)


        LoopPath = New System.Windows.Shapes.Path()
        sData = ""
        LoopPath.Stroke = Brushes.DarkSlateGray
        LoopPath.StrokeThickness = 3
        ' The weir outline as one open polyline of nine points: level 40 from x = 20 to 30, a step
        ' to 25, a second step to 17 between x = 40 and 60, then back out symmetrically through 25
        ' to level 40, ending at x = 80.
        SpanStartX = XCanvasWr(20)
        SpanStartY = YCanvasWr(40)
        SpanEndX = XCanvasWr(30)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasWr(30)
        SpanEndY = YCanvasWr(25)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasWr(40)
        SpanEndY = YCanvasWr(25)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasWr(40)
        SpanEndY = YCanvasWr(17)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasWr(60)
        SpanEndY = YCanvasWr(17)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasWr(60)
        SpanEndY = YCanvasWr(25)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' Only x changes here; SpanEndY still holds level 25 from the previous point, so the
        ' segment runs along that level to x = 70.
        SpanEndX = XCanvasWr(70)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasWr(70)
        SpanEndY = YCanvasWr(40)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasWr(80)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        LoopPath.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(LoopPath)


        'left crest elev up ---------------------------------------------
        LoopPath = New System.Windows.Shapes.Path()
        sData = ""
        LoopPath.Stroke = Brushes.DimGray
        LoopPath.StrokeThickness = 1
        LoopPath.Fill = Brushes.DimGray
        ' Horizontal leader along level 25 from x = 20 to 29, stopping one unit short of the
        ' outline's step at x = 30.
        SpanStartX = XCanvasWr(20)
        SpanStartY = YCanvasWr(25)
        SpanEndX = XCanvasWr(29)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        ' Start and end are passed swapped, so DrawLineArrow receives the point at x = 29 first;
        ' the argument order is x-start, x-end, y-start, y-end.
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        LoopPath.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(LoopPath)

        ValueLoopLabel = New Label
        ValueLoopLabel.Content = "Crest Elevation Up"
        ValueLoopLabel.Foreground = Brushes.DimGray
        ValueLoopLabel.FontFamily = New FontFamily("Arial")
        ValueLoopLabel.FontSize = 14

        ' Set value text size.
        ValueLoopLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = ValueLoopLabel.DesiredSize

        'Place the text at the start of the legend loop
        SpanStartX = XCanvasWr(19)
        SpanStartY = YCanvasWr(25)

        ' Subtracting the full width puts the label's right edge at the anchor x = 19, one unit
        ' left of the leader line; subtracting half the height centres it vertically on level 25.
        Canvas.SetLeft(ValueLoopLabel, SpanStartX - 1 * LabelSize.Width)
        Canvas.SetTop(ValueLoopLabel, SpanStartY - 1 / 2 * LabelSize.Height)
        CanvasWr.Children.Add(ValueLoopLabel)

        'right crest elev down ---------------------------------------------
        LoopPath = New System.Windows.Shapes.Path()
        sData = ""
        LoopPath.Stroke = Brushes.DimGray
        LoopPath.StrokeThickness = 1
        LoopPath.Fill = Brushes.DimGray
        ' Same leader pattern one step further in: level 17 from x = 30 to 39, ending one unit
        ' short of the inner step at x = 40.
        SpanStartX = XCanvasWr(30)
        SpanStartY = YCanvasWr(17)
        SpanEndX = XCanvasWr(39)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        ' As with the left leader, the end point at x = 39 is handed to DrawLineArrow first.
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        LoopPath.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(LoopPath)

        ValueLoopLabel = New Label
        ValueLoopLabel.Content = "Crest Elevation Down"
        ValueLoopLabel.Foreground = Brushes.DimGray
        ValueLoopLabel.FontFamily = New FontFamily("Arial")
        ValueLoopLabel.FontSize = 14

        ' Set value text size.
        ValueLoopLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = ValueLoopLabel.DesiredSize

        'Place the text at the start of the legend loop
        SpanStartX = XCanvasWr(29)
        SpanStartY = YCanvasWr(17)

        ' The full-width offset right-aligns this label at x = 29, one unit left of where its
        ' leader starts.
        Canvas.SetLeft(ValueLoopLabel, SpanStartX - 1 * LabelSize.Width)
        Canvas.SetTop(ValueLoopLabel, SpanStartY - 1 / 2 * LabelSize.Height)
        CanvasWr.Children.Add(ValueLoopLabel)


        ' weir depth  ----------------------------------------------

        LoopPath = New System.Windows.Shapes.Path()
        sData = ""
        LoopPath.Stroke = Brushes.DimGray
        LoopPath.StrokeThickness = 1
        LoopPath.Fill = Brushes.DimGray
        ' Depth dimension on the right: a tick along level 25 from x = 72 to 80, then a vertical
        ' line at x = 79 from 26 to 39, one unit inside the levels 25 and 40 that the outline uses
        ' on that side.
        SpanStartX = XCanvasWr(72)
        SpanStartY = YCanvasWr(25)
        SpanEndX = XCanvasWr(80)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanStartX = XCanvasWr(79)
        SpanStartY = YCanvasWr(26)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasWr(39)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        ' Called twice with the point pair swapped, once for each end of the vertical span between
        ' 26 and 39.
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        LoopPath.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(LoopPath)

        ValueLoopLabel = New Label
        ValueLoopLabel.Content = "Upper Weir Depth"
        ValueLoopLabel.Foreground = Brushes.DimGray
        ValueLoopLabel.FontFamily = New FontFamily("Arial")
        ValueLoopLabel.FontSize = 14

        ' Set value text size.
        ValueLoopLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = ValueLoopLabel.DesiredSize

        'Place the text at the start of the legend loop
        SpanStartX = XCanvasWr(79)
        SpanStartY = YCanvasWr(32.5)

        ' A zero width factor left-aligns the label at x = 79 so the text starts on the vertical
        ' line, centred at level 32.5, halfway between 25 and 40.
        Canvas.SetLeft(ValueLoopLabel, SpanStartX - 0 * LabelSize.Width)
        Canvas.SetTop(ValueLoopLabel, SpanStartY - 1 / 2 * LabelSize.Height)
        CanvasWr.Children.Add(ValueLoopLabel)

        'lower crest length ---------------------------------------------
        LoopPath = New System.Windows.Shapes.Path()
        sData = ""
        LoopPath.Stroke = Brushes.DimGray
        LoopPath.StrokeThickness = 1
        LoopPath.Fill = Brushes.DimGray


        ' Extension lines at x = 30 and 70 run from 41 to 45, at the outer edges of the level-25
        ' section; the dimension line at level 44 spans 31 to 69, so its ends sit one unit inside
        ' them.
        SpanStartX = XCanvasWr(30)
        SpanStartY = YCanvasWr(41)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasWr(45)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanStartX = XCanvasWr(70)
        SpanStartY = YCanvasWr(41)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasWr(45)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasWr(31)
        SpanStartY = YCanvasWr(44)
        SpanEndX = XCanvasWr(69)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)


        ' Both directions are passed, as for the depth line, so each end of the span from 31 to 69
        ' gets its own DrawLineArrow call.
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        LoopPath.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(LoopPath)

        ValueLoopLabel = New Label
        ValueLoopLabel.Content = "Total Crest Length"
        ValueLoopLabel.Foreground = Brushes.DimGray
        ValueLoopLabel.FontFamily = New FontFamily("Arial")
        ValueLoopLabel.FontSize = 14

        ' Set value text size.
        ValueLoopLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = ValueLoopLabel.DesiredSize

        'Place the text at the start of the legend loop
        SpanStartX = XCanvasWr(50)
        SpanStartY = YCanvasWr(46)

        ' Half the width centres the label on x = 50, and its vertical centre at 46 sits two units
        ' past the dimension line at 44.
        Canvas.SetLeft(ValueLoopLabel, SpanStartX - 0.5 * LabelSize.Width)
        Canvas.SetTop(ValueLoopLabel, SpanStartY - 1 / 2 * LabelSize.Height)
        CanvasWr.Children.Add(ValueLoopLabel)
        'upper crest length ---------------------------------------------
        LoopPath = New System.Windows.Shapes.Path()
        sData = ""
        LoopPath.Stroke = Brushes.DimGray
        LoopPath.StrokeThickness = 1
        LoopPath.Fill = Brushes.DimGray

        ' Same layout for the inner section between x = 40 and 60, the edges of the level-17
        ' section: extension lines from 26 to 30 and a dimension line at level 29 from 41 to 59.
        SpanStartX = XCanvasWr(40)
        SpanStartY = YCanvasWr(26)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasWr(30)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanStartX = XCanvasWr(60)
        SpanStartY = YCanvasWr(26)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasWr(30)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasWr(41)
        SpanStartY = YCanvasWr(29)
        SpanEndX = XCanvasWr(59)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        LoopPath.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(LoopPath)

        ValueLoopLabel = New Label
        ValueLoopLabel.Content = "Lower Crest Length"
        ValueLoopLabel.Foreground = Brushes.DimGray
        ValueLoopLabel.FontFamily = New FontFamily("Arial")
        ValueLoopLabel.FontSize = 14

        ' Set value text size.
        ValueLoopLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = ValueLoopLabel.DesiredSize

        'Place the text at the start of the legend loop
        SpanStartX = XCanvasWr(50)
        ' Centred at (50, 27), two units from the dimension line at 29 toward level 25.
        SpanStartY = YCanvasWr(27)

        Canvas.SetLeft(ValueLoopLabel, SpanStartX - 1 / 2 * LabelSize.Width)
        Canvas.SetTop(ValueLoopLabel, SpanStartY - 1 / 2 * LabelSize.Height)
        CanvasWr.Children.Add(ValueLoopLabel)

        ' name label --------------------------------------------------------------
        ValueLoopLabel = New Label
        ' The title and subtitle reuse the measure-then-offset steps with no path; only the font
        ' settings and anchors differ.
        ValueLoopLabel.Content = "Compound Weir"
        ValueLoopLabel.Foreground = Brushes.DimGray
        ValueLoopLabel.FontFamily = New FontFamily("Arial Bold")
        ValueLoopLabel.FontSize = 24

        ' Set right text so we can measure it.
        ValueLoopLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = ValueLoopLabel.DesiredSize

        'Place the text at the start of the legend loop
        SpanStartX = XCanvasWr(50)
        SpanStartY = YCanvasWr(3)

        ' Centred on x = 50 with the full height subtracted, so the title's bottom edge sits at
        ' level 3, one unit from the subtitle's centre at level 2.
        Canvas.SetLeft(ValueLoopLabel, SpanStartX - 1 / 2 * LabelSize.Width)
        Canvas.SetTop(ValueLoopLabel, SpanStartY - 1 * LabelSize.Height)
        CanvasWr.Children.Add(ValueLoopLabel)

        ValueLoopLabel = New Label
        ValueLoopLabel.Content = "Looking upstream"
        ValueLoopLabel.Foreground = Brushes.DimGray
        ValueLoopLabel.FontFamily = New FontFamily("Arial Italic")
        ValueLoopLabel.FontSize = 10

        ' Set right text so we can measure it.
        ValueLoopLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = ValueLoopLabel.DesiredSize

        'Place the text at the start of the legend loop
        SpanStartX = XCanvasWr(50)
        SpanStartY = YCanvasWr(2)

        ' A factor of 0.5 centres the subtitle horizontally on x = 50, the same centre line the
        ' title uses.
        Canvas.SetLeft(ValueLoopLabel, SpanStartX - 0.5 * LabelSize.Width)
        Canvas.SetTop(ValueLoopLabel, SpanStartY - 1 / 2 * LabelSize.Height)
        CanvasWr.Children.Add(ValueLoopLabel)


    End Sub
#End Region


End Class
