' Draws a labelled cross-section of a trapezoidal weir onto CanvasWr, clearing it first so
' repeated calls do not stack shapes. Each element is built by appending path-markup text to the
' shared sData string from points in a 0–100 by 0–60 drawing space, converting them to canvas
' positions with XCanvasWr and YCanvasWr, then parsing the text with Geometry.Parse into a Path.
' The drawing bounds are set before any of those conversions, and every point used afterwards
' falls inside them. DrawLineArrow is always called between resetting sData and parsing it. Text
' labels are measured before placement so they can be centred or aligned on their anchor points.
Imports System.Windows.Ink
Imports Microsoft.Win32
Imports System.Windows.Media
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports System.Collections.ObjectModel 'Uses an observableCollection object as the data source for the FlexGrid
Imports System.Windows.Markup
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Shapes
Imports C1.WPF.C1Chart
Imports System.Windows.Threading
Imports System.Globalization

Partial Public Class MainWindow
	Inherits System.Windows.Window


	' *** Creates a canvas with a trapezoidal weir in it ***
	Private Sub PlotWrTrapDiagram()

		Dim iFontSize As Double = 12 'Default font size

		' *** A path variable ***
		Dim MyPath As New Path

		' *** Reset the canvas ***
		CanvasWr.Children.Clear()

		' *** Set the minimum and maximum x and y values ***
		yMax = 60 : yMin = 0 : xMax = 100 : xMin = 0


		' ** Horizontal design line **
		MyPath = New Path : sData = ""
		' The horizontal design line spans x 26 to 74 at y 41, one unit off the crest stroke at y
		' 40 drawn below, and is wider than both crest strokes.
		MyPath.Stroke = HGLBrush
		MyPath.StrokeThickness = 3.0
		SpanStartX = XCanvasWr(26) : SpanStartY = YCanvasWr(41)
		SpanEndX = XCanvasWr(74) : SpanEndY = SpanStartY
		' Coordinates are written with the invariant culture so the decimal separator is always
		' '.', because the path mini-language uses ',' between x and y. Under a culture with
		' decimal commas, 12.5 would become 12,5 and Geometry.Parse would misread the pair.
		sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		MyPath.Data = Geometry.Parse(sData)
		CanvasWr.Children.Add(MyPath)

		' ** Vertical design line **
		MyPath = New Path : sData = ""
		' No M or L segment is appended here before parsing, so this path's geometry is only what
		' DrawLineArrow leaves in sData for the span at x 50 from y 42.25 to 52. Fill paints any
		' closed shape that call adds.
		MyPath.Stroke = HGLBrush
		MyPath.StrokeThickness = 4.0
		MyPath.Fill = HGLBrush
		SpanStartX = XCanvasWr(50) : SpanStartY = YCanvasWr(42.25)
		SpanEndX = SpanStartX : SpanEndY = YCanvasWr(52)
		DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
		MyPath.Data = Geometry.Parse(sData)
		CanvasWr.Children.Add(MyPath)

		' ** Weir Crest horizontal line **
		MyPath = New Path : sData = ""
		MyPath.Stroke = HGLBrush
		MyPath.StrokeThickness = 1.0
		' The second M starts a new figure in the same path, so the 10-unit crest line (x 45–55, y
		' 40) and the 6-unit line (x 47–53, y 39) are drawn unjoined.
		SpanStartX = XCanvasWr(45) : SpanStartY = YCanvasWr(40)
		SpanEndX = XCanvasWr(55) : SpanEndY = SpanStartY
		sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		SpanStartX = XCanvasWr(47) : SpanStartY = YCanvasWr(39)
		SpanEndX = XCanvasWr(53) : SpanEndY = SpanStartY
		sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		MyPath.Data = Geometry.Parse(sData)
		CanvasWr.Children.Add(MyPath)

		' ** North shore **
		MyPath = New Path : sData = ""
		MyPath.Stroke = Brushes.DarkSlateGray
		MyPath.StrokeThickness = 3.0
		' One polyline traces the channel profile: bank at y 50 from x 10 to 20, the left side to
		' the bed at (40, 20), along the bed to (60, 20), up to (80, 50) and out to x 90. Each
		' side spans 20 units across and 30 units in height, and the bed corners at x 40 and 60
		' are where the crest length ticks below line up.
		SpanStartX = XCanvasWr(10) : SpanStartY = YCanvasWr(50)
		SpanEndX = XCanvasWr(20) : SpanEndY = SpanStartY
		sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		SpanEndX = XCanvasWr(40) : SpanEndY = YCanvasWr(20)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		SpanEndX = XCanvasWr(60)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		SpanEndX = XCanvasWr(80) : SpanEndY = YCanvasWr(50)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		SpanEndX = XCanvasWr(90)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		MyPath.Data = Geometry.Parse(sData)
		CanvasWr.Children.Add(MyPath)

		' ** Crest elevation with arrow heads at both ends **
		MyPath = New Path : sData = ""
		MyPath.Stroke = Brushes.DimGray
		MyPath.StrokeThickness = 1.0
		MyPath.Fill = Brushes.DimGray
		' The dimension line stops at x 38, two units short of the bed corner at x 40.
		' DrawLineArrow is given the end point first, the reverse of the segment just drawn.
		SpanStartX = XCanvasWr(20) : SpanStartY = YCanvasWr(20)
		SpanEndX = XCanvasWr(38) : SpanEndY = SpanStartY
		sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
		MyPath.Data = Geometry.Parse(sData)
		CanvasWr.Children.Add(MyPath)
		' Crest elevation label
		Dim txtLabel As New Label
		txtLabel.Content = "Crest Elevation"
		txtLabel.Foreground = System.Windows.Media.Brushes.DimGray
		txtLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
		txtLabel.FontSize = 14
		' Measuring with unlimited space fills DesiredSize with the label's natural size before
		' the canvas lays it out. Without it, DesiredSize would still be zero and the offsets
		' below would leave the label's corner on the anchor.
		txtLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
		Dim labelSize As Size = txtLabel.DesiredSize
		SpanStartX = XCanvasWr(19) : SpanStartY = YCanvasWr(20)
		' Subtracting the full width right-aligns the text so it ends at x 19, one unit before the
		' dimension line starts, and subtracting half the height centres it on y 20. A label 100
		' wide and 20 high anchored at canvas (190, 300) gets left 90 and top 290.
		Canvas.SetLeft(txtLabel, SpanStartX - (1) * labelSize.Width)
		Canvas.SetTop(txtLabel, SpanStartY - (1 / 2) * labelSize.Height)
		CanvasWr.Children.Add(txtLabel)

		' ** Total depth with arrow heads at both ends **
		MyPath = New Path : sData = ""
		MyPath.Stroke = Brushes.DimGray
		MyPath.StrokeThickness = 1.0
		MyPath.Fill = Brushes.DimGray
		SpanStartX = XCanvasWr(63) : SpanStartY = YCanvasWr(20)
		SpanEndX = XCanvasWr(90) : SpanEndY = SpanStartY
		sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		' The vertical dimension at x 89 runs from y 21 to 49, one unit inside the bed level 20
		' and bank level 50. DrawLineArrow is called with the points in each order so both ends
		' are handled. The earlier horizontal segment from x 63 to 90 at y 20 extends the bed
		' level out to this dimension.
		SpanStartX = XCanvasWr(89) : SpanStartY = YCanvasWr(21)
		SpanEndX = SpanStartX : SpanEndY = YCanvasWr(49)
		sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
		DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
		MyPath.Data = Geometry.Parse(sData)
		CanvasWr.Children.Add(MyPath)
		' Total depth
		txtLabel = New Label
		txtLabel.Content = "Total Depth"
		txtLabel.Foreground = System.Windows.Media.Brushes.DimGray
		txtLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
		txtLabel.FontSize = 14
		txtLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
		labelSize = txtLabel.DesiredSize
		SpanStartX = XCanvasWr(89) : SpanStartY = YCanvasWr(35)
		Canvas.SetLeft(txtLabel, SpanStartX - (0) * labelSize.Width)
		Canvas.SetTop(txtLabel, SpanStartY + (1) * labelSize.Height)
		' With the default render-transform origin at the top-left corner, -90 degrees turns the
		' text to read bottom to top. It then extends from the anchor by its unrotated width along
		' the line and by its height to the right of x 89, which is why one height is added to the
		' top. Layout ignores RenderTransform, so the canvas still uses the unrotated size.
		txtLabel.RenderTransform = New RotateTransform(-90)
		CanvasWr.Children.Add(txtLabel)

		' ** Crest length with arrow heads at both ends **
		MyPath = New Path : sData = ""
		MyPath.Stroke = Brushes.DimGray
		MyPath.StrokeThickness = 1.0
		MyPath.Fill = Brushes.DimGray
		' Two short ticks at x 40 and 60 mark the bed corners. The dimension line between them is
		' inset one unit at each end (41 to 59), and DrawLineArrow is called for both ends.
		SpanStartX = XCanvasWr(40) : SpanStartY = YCanvasWr(15)
		SpanEndX = SpanStartX : SpanEndY = YCanvasWr(19)
		sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		SpanStartX = XCanvasWr(60) : SpanStartY = YCanvasWr(15)
		SpanEndX = SpanStartX : SpanEndY = YCanvasWr(19)
		sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		SpanStartX = XCanvasWr(41) : SpanStartY = YCanvasWr(16)
		SpanEndX = XCanvasWr(59) : SpanEndY = SpanStartY
		sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
		DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
		MyPath.Data = Geometry.Parse(sData)
		CanvasWr.Children.Add(MyPath)
		' Crest length label
		txtLabel = New Label
		txtLabel.Content = "Crest Length"
		txtLabel.Foreground = System.Windows.Media.Brushes.DimGray
		txtLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
		txtLabel.FontSize = 14
		txtLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
		labelSize = txtLabel.DesiredSize
		SpanStartX = XCanvasWr(50) : SpanStartY = YCanvasWr(15.5)
		' Centred on x 50 by subtracting half the width, with the top edge placed at y 15.5.
		Canvas.SetLeft(txtLabel, SpanStartX - (1 / 2) * labelSize.Width)
		Canvas.SetTop(txtLabel, SpanStartY - (0) * labelSize.Height)
		CanvasWr.Children.Add(txtLabel)

		' ** Sloping trapezoidal sides - horizontal line **
		MyPath = New Path : sData = ""
		MyPath.Stroke = Brushes.DimGray
		MyPath.StrokeThickness = 1.0
		' Draws two right-angle slope markers as separate figures. The left goes from (28, 36)
		' along a 6-unit vertical leg to (28, 30), then 4 units across to (32, 30). The right
		' mirrors it from (68, 30) to (72, 30) and along the vertical leg to (72, 36).
		SpanStartX = XCanvasWr(28) : SpanStartY = YCanvasWr(36)
		SpanEndX = SpanStartX : SpanEndY = YCanvasWr(30)
		sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		SpanEndX = XCanvasWr(32)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		SpanStartX = XCanvasWr(68) : SpanStartY = YCanvasWr(30)
		SpanEndX = XCanvasWr(72) : SpanEndY = SpanStartY
		sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		SpanEndX = XCanvasWr(72) : SpanEndY = YCanvasWr(36)
		sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
		MyPath.Data = Geometry.Parse(sData)
		CanvasWr.Children.Add(MyPath)
		' Sloping trapezoidal sides - label
		Dim X1Array() As Single = {20, 27, 30, 73, 70, 79}
		Dim Y1Array() As Single = {35, 33, 28.25, 33, 28.25, 35}
		Dim lblArray() As String = {"Side Slope", "1", "Z", "1", "Z", "Side Slope"}
		For SharedIndex = 0 To UBound(X1Array)
			txtLabel = New Label
			txtLabel.Foreground = System.Windows.Media.Brushes.DimGray
			txtLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
			txtLabel.FontSize = 14
			txtLabel.Content = lblArray(SharedIndex)
			txtLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
			labelSize = txtLabel.DesiredSize
			' Each label is centred on its point by subtracting half its measured height and
			' width. For example, a "Z" 10 wide and 20 high at canvas (300, 400) gets top 390 and
			' left 295.
			Canvas.SetTop(txtLabel, YCanvasWr(Y1Array(SharedIndex)) - (1 / 2) * labelSize.Height)
			Canvas.SetLeft(txtLabel, XCanvasWr(X1Array(SharedIndex)) - (1 / 2) * labelSize.Width)
			CanvasWr.Children.Add(txtLabel)
		Next

		' *** Label the weir ***
		txtLabel = New Label
		txtLabel.Content = "Trapezoidal Weir"
		txtLabel.Foreground = System.Windows.Media.Brushes.DimGray
		txtLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
		txtLabel.FontSize = 24
		txtLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
		labelSize = txtLabel.DesiredSize
		SpanStartX = XCanvasWr(50) : SpanStartY = YCanvasWr(3)
		' The title is centred on x 50, and subtracting the full height puts its bottom edge on y
		' 3.
		Canvas.SetLeft(txtLabel, SpanStartX - (1 / 2) * labelSize.Width)
		Canvas.SetTop(txtLabel, SpanStartY - (1) * labelSize.Height)
		CanvasWr.Children.Add(txtLabel)

		' *** Annotations ***
		' ** Annotate the view **
		txtLabel = New Label
		txtLabel.Content = "Looking upstream"
		txtLabel.Foreground = System.Windows.Media.Brushes.DimGray
		txtLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
		txtLabel.FontSize = 10
		txtLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
		labelSize = txtLabel.DesiredSize
		' The caption is centred both ways on (50, 2), so its middle lies one drawing unit from
		' the title's bottom edge.
		SpanStartX = XCanvasWr(50) : SpanStartY = YCanvasWr(2)
		Canvas.SetLeft(txtLabel, SpanStartX - (1 / 2) * labelSize.Width)
		Canvas.SetTop(txtLabel, SpanStartY - (1 / 2) * labelSize.Height)
		CanvasWr.Children.Add(txtLabel)

	End Sub

End Class
