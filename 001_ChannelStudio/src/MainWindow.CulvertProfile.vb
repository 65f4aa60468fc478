' Draws a fixed, labelled culvert-profile schematic on the CanvasCh canvas. PlotCulvProfDiagram
' clears the canvas and sets the logical plot limits to 0–100 across and 0–65 up. It then adds one
' shape or label at a time, passing each logical point through XCanvasCh and YCanvasCh. Each line
' shape is built by appending path mini-language commands to the shared sData string and handing
' it to Geometry.Parse. X1, Y1, X2 and Y2 are shared scratch coordinates that later steps
' sometimes reuse without resetting. Every position is a literal constant, so the drawing is the
' same on each call.
Imports System.Deployment.Application
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports ChannelStudio.MainMod
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic.Logging
Imports System.Windows.Markup
Imports C1.WPF.FlexGrid
Imports System.Windows.Media.Animation
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Canvas children with no ZIndex set render in the order they are added, so each element drawn
    ''' later in this method sits on top of earlier ones. For example, the termination circles and
    ''' their labels cover the ends of the gray lines they belong to.
    ''' </summary>
    Private Sub PlotCulvProfDiagram()

        Dim aLabel As Label
        Dim aSize As Size
        Dim Margin As Double

        '---------------------------------------------------------------------------
        ' Notes:
        ' Canvas.GetLeft and Canvas.GetTop return double
        ' Canvas.SetLeft and Canvas.SetTop require double X & Y
        '---------------------------------------------------------------------------

        ' Define size parameters
        Margin = 12

        ' Define a path object
        Dim aPath As New System.Windows.Shapes.Path

        ' Clear out any existing graphics
        CanvasCh.Children.Clear()

        ' Define limits of plot area
        yMaxS = 65
        ' The limits are assigned before the first XCanvasCh or YCanvasCh call. The Length label
        ' near the end also reads xMinS and xMaxS directly to find the horizontal midpoint, so
        ' changing these values moves that label.
        yMinS = 0
        xMaxS = 100
        xMinS = 0

        ' normal ground line
        aPath = New System.Windows.Shapes.Path
        ' sData is a shared string, so it must be emptied before each new path. Otherwise
        ' Geometry.Parse would redraw every earlier segment inside the new Path as well.
        sData = ""
        aPath.Stroke = HGLBrush
        aPath.StrokeThickness = 3
        X1 = XCanvasCh(13)
        Y1 = YCanvasCh(33)
        X2 = XCanvasCh(22.25)
        Y2 = YCanvasCh(33)
        ' The coordinates are formatted with InvariantCulture because the path mini-language uses
        ' commas between X and Y. In a culture with a decimal comma, 12.5 would become "12,5", and
        ' the pair "12,5,33" would parse as the wrong points or fail.
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ' Parsing happens only after all commands for this shape are appended. The resulting
        ' geometry belongs to this Path alone, so the next shape can safely reuse sData.
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        ' culvert entrance arrow
        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = HGLBrush
        aPath.StrokeThickness = 4
        aPath.Fill = HGLBrush
        X1 = XCanvasCh(17.5)
        Y1 = YCanvasCh(34.25)
        X2 = X1
        Y2 = YCanvasCh(44)
        ' DrawLineArrow takes its arguments in the order X1, X2, Y1, Y2, not as point pairs. It is
        ' called after sData is emptied and before the parse, so whatever sData holds when it
        ' returns is what this filled, HGLBrush-coloured path renders.
        DrawLineArrow(CSng(X1), CSng(X2), CSng(Y1), CSng(Y2))
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        ' inlet barrels
        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = HGLBrush
        aPath.StrokeThickness = 1
        X1 = XCanvasCh(15)
        Y1 = YCanvasCh(32)
        X2 = XCanvasCh(20)
        Y2 = Y1
        ' Two separate " M … L …" subpaths in one string give two unconnected horizontal strokes
        ' in a single Path. Here they run 15–20 at height 32 and 16–19 at height 31, so the lower
        ' stroke is shorter on both sides.
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X1 = XCanvasCh(16)
        Y1 = YCanvasCh(31)
        X2 = XCanvasCh(19)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        ' culvert exit arrow
        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = HGLBrush
        aPath.StrokeThickness = 3
        X1 = XCanvasCh(73.25)
        Y1 = YCanvasCh(40)
        X2 = XCanvasCh(86)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = HGLBrush
        aPath.StrokeThickness = 4
        aPath.Fill = HGLBrush
        X1 = XCanvasCh(81.5)
        Y1 = YCanvasCh(41.25)
        X2 = X1
        Y2 = YCanvasCh(44)
        ' This call follows the same pattern as the entrance arrow: a vertical run at X 81.5 from
        ' 41.25 to 44, drawn in HGLBrush with fill.
        DrawLineArrow(CSng(X1), CSng(X2), CSng(Y1), CSng(Y2))
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        ' culvert barrel exit
        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = HGLBrush
        aPath.StrokeThickness = 1
        X1 = XCanvasCh(78)
        Y1 = YCanvasCh(39)
        X2 = XCanvasCh(85)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X1 = XCanvasCh(79)
        Y1 = YCanvasCh(38)
        X2 = XCanvasCh(84)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        ' embankment (aka hypotenuse line)
        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = Brushes.Green
        aPath.StrokeThickness = 3
        ' The embankment is one open polyline through (12.25,20), (35,50), (65,50), (80,32) and
        ' (88,22). Its flat top at height 50 is the level the Top Elevation arrow points at
        ' further down.
        X1 = XCanvasCh(12.25)
        Y1 = YCanvasCh(20)
        X2 = XCanvasCh(35)
        Y2 = YCanvasCh(50)
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(65)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(80)
        Y2 = YCanvasCh(32)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y2 = YCanvasCh(22)
        X2 = XCanvasCh(88)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        ' culvert profile
        aPath = New System.Windows.Shapes.Path
        aPath.Stroke = Brushes.Green
        aPath.StrokeThickness = 2
        ' The dashed stroke marks the two sloped end segments. One runs from (12,20) to (20,30);
        ' the other runs from (88,22) to (80,32), which is drawn right to left.
        aPath.StrokeDashArray = LineDashArray
        X1 = XCanvasCh(12)
        Y1 = YCanvasCh(20)
        X2 = XCanvasCh(20)
        Y2 = YCanvasCh(30)
        ' Assigning sData with " M " directly, instead of appending to an empty string, is another
        ' way of discarding the previous path's commands.
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X1 = XCanvasCh(88)
        Y1 = YCanvasCh(22)
        X2 = XCanvasCh(80)
        Y2 = YCanvasCh(32)
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        ' left termination of culvert
        aPath = New System.Windows.Shapes.Path
        aPath.Stroke = Brushes.Gray
        aPath.StrokeThickness = 2
        ' The left termination is a gray vertical line at X 12 from height 22 down to 56. The
        ' middle termination at X 50 and the right one at X 88 end at the same 56, so all three
        ' circles line up.
        X1 = XCanvasCh(12)
        Y1 = YCanvasCh(22)
        X2 = X1
        Y2 = YCanvasCh(56)
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        ' Create a new ellipse
        Dim aEllipse As New System.Windows.Shapes.Ellipse()
        ' The ellipse copies stroke and thickness from the termination line just drawn. This must
        ' happen before aPath is replaced by the next New Path.
        aEllipse.Stroke = aPath.Stroke
        aEllipse.StrokeThickness = aPath.StrokeThickness
        ' Height is set equal to Width, so the ellipse is always a circle. Its size comes from
        ' XCanvasCh(3.5), the same expression used for every termination circle.
        aEllipse.Width = XCanvasCh(3.5)
        aEllipse.Height = aEllipse.Width
        ' put ellipse at end of path
        Canvas.SetLeft(aEllipse, X1 - 0.5 * aEllipse.Width)
        ' Left is X1 minus half the width, which centres the circle on the vertical line. Top is
        ' Y2 minus the full height, so the circle's bottom edge sits on the line's end at
        ' YCanvasCh(56).
        Canvas.SetTop(aEllipse, Y2 - 1 * aEllipse.Height)
        CanvasCh.Children.Add(aEllipse)

        ' label
        aLabel = New Label
        aLabel.Content = "X-1"
        aLabel.Foreground = Brushes.DarkSlateGray
        aLabel.FontFamily = New FontFamily("Arial")
        aLabel.FontSize = 14
        ' Measuring with infinite space makes DesiredSize report the label's natural text size
        ' before layout has run. The Width and Height offsets below depend on that size.
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        ' Y1 takes the line's bottom end, Y2, so the label is placed relative to the circle just
        ' drawn. The same assignment is repeated for the X and X+1 labels.
        Y1 = Y2
        Canvas.SetLeft(aLabel, X1 - 0.5 * aSize.Width)
        ' The label's vertical centre becomes Y2 minus half the circle width, which is the
        ' circle's centre. For example, with a circle 30 units wide and a label 20 units tall, Top
        ' = Y2 − 10 − 15 = Y2 − 25, so the label's middle is at Y2 − 15.
        Canvas.SetTop(aLabel, Y1 - 0.5 * aSize.Height - 0.5 * aEllipse.Width)
        CanvasCh.Children.Add(aLabel)

        ' culvert profile middle termination
        aPath = New System.Windows.Shapes.Path
        aPath.Stroke = Brushes.Gray
        aPath.StrokeThickness = 2
        X1 = XCanvasCh(50)
        Y1 = YCanvasCh(45)
        X2 = X1
        Y2 = YCanvasCh(56)
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        ' Create a new ellipse
        aEllipse = New System.Windows.Shapes.Ellipse()
        aEllipse.Stroke = aPath.Stroke
        aEllipse.StrokeThickness = aPath.StrokeThickness
        aEllipse.Width = XCanvasCh(3.5)
        aEllipse.Height = aEllipse.Width
        ' put ellipse at end of path
        Canvas.SetLeft(aEllipse, X1 - 0.5 * aEllipse.Width)
        Canvas.SetTop(aEllipse, Y2 - 1 * aEllipse.Height)
        CanvasCh.Children.Add(aEllipse)


        ' label
        aLabel = New Label
        ' The middle termination uses the same circle-and-centred-label pattern as the left one,
        ' only at X 50. Its line starts at height 45 instead of 22.
        aLabel.Content = "X"
        aLabel.Foreground = Brushes.DarkSlateGray
        aLabel.FontFamily = New FontFamily("Arial")
        aLabel.FontSize = 14
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        Y1 = Y2
        Canvas.SetLeft(aLabel, X1 - 0.5 * aSize.Width)
        Canvas.SetTop(aLabel, Y1 - 0.5 * aSize.Height - 0.5 * aEllipse.Width)
        CanvasCh.Children.Add(aLabel)

        ' culvert profile right termination
        aPath = New System.Windows.Shapes.Path
        aPath.Stroke = Brushes.Gray
        aPath.StrokeThickness = 2
        X1 = XCanvasCh(88)
        Y1 = YCanvasCh(24)
        X2 = X1
        Y2 = YCanvasCh(56)
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        ' Create a new ellipse
        aEllipse = New System.Windows.Shapes.Ellipse()
        aEllipse.Stroke = aPath.Stroke
        aEllipse.StrokeThickness = aPath.StrokeThickness
        aEllipse.Width = XCanvasCh(3.5)
        aEllipse.Height = aEllipse.Width
        ' put ellipse at end of path
        Canvas.SetLeft(aEllipse, X1 - 0.5 * aEllipse.Width)
        Canvas.SetTop(aEllipse, Y2 - 1 * aEllipse.Height)
        CanvasCh.Children.Add(aEllipse)

        ' label
        aLabel = New Label
        ' The right termination repeats the pattern at X 88, starting at height 24.
        aLabel.Content = "X+1"
        aLabel.Foreground = Brushes.DarkSlateGray
        aLabel.FontFamily = New FontFamily("Arial")
        aLabel.FontSize = 14
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        Y1 = Y2
        Canvas.SetLeft(aLabel, X1 - 0.5 * aSize.Width)
        Canvas.SetTop(aLabel, Y1 - 0.5 * aSize.Height - 0.5 * aEllipse.Width)
        CanvasCh.Children.Add(aLabel)

        ' head dimension polygon
        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = Brushes.DarkSlateGray
        aPath.StrokeThickness = 3
        ' Triangle caps extend each end of the stroke with a point. This only affects the start
        ' and end of the outline, not its corners.
        aPath.StrokeEndLineCap = PenLineCap.Triangle
        aPath.StrokeStartLineCap = PenLineCap.Triangle
        ' The closed outline follows (20,20) → (20,30) → (80,32) → (80,22) and back to (20,20). It
        ' returns to its start with an explicit L rather than Z, so line caps are still drawn at
        ' both open ends.
        X1 = XCanvasCh(20)
        X2 = XCanvasCh(20)
        Y1 = YCanvasCh(20)
        Y2 = YCanvasCh(30)
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(80)
        Y2 = YCanvasCh(32)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y2 = YCanvasCh(22)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        ' distance dimension line
        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = Brushes.DimGray
        aPath.StrokeThickness = 1
        aPath.Fill = Brushes.DimGray

        ' The two extension ticks sit one unit below the ends of the polygon's lower edge: 19→15
        ' at X 20 and 21→17 at X 80. The dimension line from (21,16) to (79,18) rises 2 units,
        ' keeping it parallel to the sloped edge between heights 20 and 22.
        X1 = XCanvasCh(20)
        Y1 = YCanvasCh(19)
        X2 = X1
        Y2 = YCanvasCh(15)
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        X1 = XCanvasCh(80)
        Y1 = YCanvasCh(21)
        X2 = X1
        Y2 = YCanvasCh(17)
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        X1 = XCanvasCh(21)
        Y1 = YCanvasCh(16)
        X2 = XCanvasCh(79)
        Y2 = YCanvasCh(18)
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ' The two DrawLineArrow calls use the same segment in both directions, with endpoints
        ' swapped. This gives both ends of the Length dimension the same treatment.
        DrawLineArrow(CSng(X1), CSng(X2), CSng(Y1), CSng(Y2))
        DrawLineArrow(CSng(X2), CSng(X1), CSng(Y2), CSng(Y1))

        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        ' label
        aLabel = New Label
        aLabel.Content = "Length"
        aLabel.Foreground = Brushes.DimGray
        aLabel.FontFamily = New FontFamily("Arial")
        aLabel.FontSize = 12
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        ' xMinS + (xMaxS − xMinS) × 0.5 = 0 + 100 × 0.5 = 50. The Length label is therefore
        ' centred horizontally on the plot.
        X1 = XCanvasCh(xMinS + (xMaxS - xMinS) * 0.5)
        Y1 = YCanvasCh(17)
        Canvas.SetLeft(aLabel, X1 - 0.5 * aSize.Width)
        ' Adding 0 × height leaves Top at Y1, so the label hangs just below height 17. It is
        ' centred horizontally on X1.
        Canvas.SetTop(aLabel, Y1 + 0 * aSize.Height)
        CanvasCh.Children.Add(aLabel)

        ' label
        aLabel = New Label
        aLabel.Content = "Down"
        aLabel.Foreground = Brushes.DimGray
        aLabel.FontFamily = New FontFamily("Arial")
        aLabel.FontSize = 12
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        ' The Down and Up labels are centred over the two extension ticks, at X 20 and X 80. They
        ' sit one unit lower than each tick's bottom end.
        X1 = XCanvasCh(20)
        Y1 = YCanvasCh(14)
        Canvas.SetLeft(aLabel, X1 - 0.5 * aSize.Width)
        Canvas.SetTop(aLabel, Y1 + 0 * aSize.Height)
        CanvasCh.Children.Add(aLabel)


        ' label
        aLabel = New Label
        aLabel.Content = "Up"
        aLabel.Foreground = Brushes.DimGray
        aLabel.FontFamily = New FontFamily("Arial")
        aLabel.FontSize = 12
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        X1 = XCanvasCh(80)
        Y1 = YCanvasCh(16)
        Canvas.SetLeft(aLabel, X1 - 0.5 * aSize.Width)
        Canvas.SetTop(aLabel, Y1 + 0 * aSize.Height)
        CanvasCh.Children.Add(aLabel)

        ' invert dimension line
        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = Brushes.DimGray
        aPath.StrokeThickness = 1
        aPath.Fill = Brushes.DimGray
        X1 = XCanvasCh(19)
        Y1 = YCanvasCh(20)
        X2 = XCanvasCh(17)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ' The arrow runs right to left, from 19 to 17 at height 20. It ends where the Invert label
        ' begins.
        DrawLineArrow(CSng(X1), CSng(X2), CSng(Y1), CSng(Y2))
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        ' label
        aLabel = New Label
        aLabel.Content = "Invert"
        aLabel.Foreground = Brushes.DimGray
        aLabel.FontFamily = New FontFamily("Arial")
        aLabel.FontSize = 12
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        X1 = XCanvasCh(17)
        Y1 = YCanvasCh(20)
        ' Subtracting the full width right-aligns the label at X 17, so the text ends at the arrow
        ' tip. The vertical offset of half the height centres it on height 20.
        Canvas.SetLeft(aLabel, X1 - 1 * aSize.Width)
        Canvas.SetTop(aLabel, Y1 - 0.5 * aSize.Height)
        CanvasCh.Children.Add(aLabel)

        ' flow arrow
        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = Brushes.DimGray
        aPath.StrokeThickness = 1
        aPath.Fill = Brushes.DimGray
        X1 = XCanvasCh(25)
        Y1 = YCanvasCh(25)
        X2 = XCanvasCh(30)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ' The Flow arrow points left to right, from 25 to 30 at height 25. Its label starts one
        ' unit after the arrow's end.
        DrawLineArrow(CSng(X1), CSng(X2), CSng(Y1), CSng(Y2))
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        ' label
        aLabel = New Label
        aLabel.Content = "Flow"
        aLabel.Foreground = Brushes.DimGray
        aLabel.FontFamily = New FontFamily("Arial")
        aLabel.FontSize = 12
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        X1 = XCanvasCh(31)
        Y1 = YCanvasCh(25)
        ' Subtracting 0 × width left-aligns the label at X 31. It is centred vertically on the
        ' arrow's height.
        Canvas.SetLeft(aLabel, X1 - 0 * aSize.Width)
        Canvas.SetTop(aLabel, Y1 - 0.5 * aSize.Height)
        CanvasCh.Children.Add(aLabel)

        ' culvert barrel label
        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = Brushes.DimGray
        aPath.StrokeThickness = 1
        aPath.Fill = Brushes.DimGray

        ' The text is centred at (50,26), inside the polygon between the lower edge (heights
        ' 20–22) and the upper edge (heights 30–32).
        aLabel = New Label
        aLabel.Content = "Culvert Barrel"
        aLabel.Foreground = Brushes.DimGray
        aLabel.FontFamily = New FontFamily("Arial")
        aLabel.FontSize = 14
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        X1 = XCanvasCh(50)
        Y1 = YCanvasCh(26)
        Canvas.SetLeft(aLabel, X1 - 0.5 * aSize.Width)
        Canvas.SetTop(aLabel, Y1 - 0.5 * aSize.Height)
        CanvasCh.Children.Add(aLabel)

        ' embankment label
        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = Brushes.DimGray
        aPath.StrokeThickness = 1
        aPath.Fill = Brushes.DimGray

        ' The text is centred at (50,40), between the polygon and the embankment top at height 50.
        aLabel = New Label
        aLabel.Content = "Embankment"
        aLabel.Foreground = Brushes.DimGray
        aLabel.FontFamily = New FontFamily("Arial")
        aLabel.FontSize = 14
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        X1 = XCanvasCh(50)
        Y1 = YCanvasCh(40)
        Canvas.SetLeft(aLabel, X1 - 0.5 * aSize.Width)
        Canvas.SetTop(aLabel, Y1 - 0.5 * aSize.Height)
        CanvasCh.Children.Add(aLabel)

        ' top elev line
        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = Brushes.DimGray
        aPath.StrokeThickness = 1
        aPath.Fill = Brushes.DimGray
        X1 = XCanvasCh(34)
        Y1 = YCanvasCh(50)
        X2 = XCanvasCh(30)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ' The arrow runs leftward from X 34 to 30 at height 50, next to where the embankment
        ' reaches its top at X 35. The label that follows is right-aligned one unit further left.
        DrawLineArrow(CSng(X1), CSng(X2), CSng(Y1), CSng(Y2))
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        ' label
        aLabel = New Label
        aLabel.Content = "Top Elevation"
        aLabel.Foreground = Brushes.DimGray
        aLabel.FontFamily = New FontFamily("Arial")
        aLabel.FontSize = 12
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        X1 = XCanvasCh(29)
        Y1 = YCanvasCh(50)
        Canvas.SetLeft(aLabel, X1 - 1 * aSize.Width)
        Canvas.SetTop(aLabel, Y1 - 0.5 * aSize.Height)
        CanvasCh.Children.Add(aLabel)

        ' toe line
        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = Brushes.DimGray
        aPath.StrokeThickness = 1
        aPath.Fill = Brushes.DimGray
        X1 = XCanvasCh(89)
        Y1 = YCanvasCh(22)
        X2 = XCanvasCh(91)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ' This short arrow points right, from X 89 to 91 at height 22, from the embankment's last
        ' point at (88,22) towards its label.
        DrawLineArrow(CSng(X1), CSng(X2), CSng(Y1), CSng(Y2))
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        aLabel = New Label
        aLabel.Content = "Toe of Slope"
        aLabel.Foreground = Brushes.DimGray
        aLabel.FontFamily = New FontFamily("Arial")
        aLabel.FontSize = 12
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        X1 = XCanvasCh(91)
        Canvas.SetLeft(aLabel, X1 + 0 * aSize.Width)
        ' Y1 is not reassigned here and still holds YCanvasCh(22) from the toe arrow. The label is
        ' therefore centred vertically on that arrow and left-aligned at its tip.
        Canvas.SetTop(aLabel, Y1 - 0.5 * aSize.Height)
        CanvasCh.Children.Add(aLabel)

        ' termination line
        aPath = New System.Windows.Shapes.Path
        aPath.Stroke = Brushes.DimGray
        aPath.StrokeThickness = 1
        ' A thin vertical line at X 20 from height 40 to 46. It crosses the height-43 double arrow
        ' that spans X 12.75 to 19.25.
        X1 = XCanvasCh(20)
        Y1 = YCanvasCh(40)
        X2 = X1
        Y2 = YCanvasCh(46)
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        ' DnStream label
        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = Brushes.DimGray
        aPath.StrokeThickness = 1
        aPath.Fill = Brushes.DimGray
        X1 = XCanvasCh(19.25)
        Y1 = YCanvasCh(43)
        X2 = XCanvasCh(12.75)
        Y2 = Y1
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ' Both calls use the segment with endpoints swapped, giving the horizontal span arrow
        ' treatment at each end, as with the Length dimension.
        DrawLineArrow(CSng(X1), CSng(X2), CSng(Y1), CSng(Y2))
        DrawLineArrow(CSng(X2), CSng(X1), CSng(Y2), CSng(Y1))
        aPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(aPath)

        aLabel = New Label
        aLabel.Content = "Dn Stream"
        aLabel.Foreground = Brushes.DimGray
        aLabel.FontFamily = New FontFamily("Arial")
        aLabel.FontSize = 12
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        X1 = XCanvasCh(16)
        Canvas.SetLeft(aLabel, X1 - 0.5 * aSize.Width)
        ' Y1 still holds YCanvasCh(43) from the double arrow. Subtracting the full height puts the
        ' bottom of the "Dn Stream" text on the arrow.
        Canvas.SetTop(aLabel, Y1 - 1 * aSize.Height)
        CanvasCh.Children.Add(aLabel)

        ' length label
        aLabel = New Label
        aLabel.Content = "Distance"
        aLabel.Foreground = Brushes.DimGray
        aLabel.FontFamily = New FontFamily("Arial")
        aLabel.FontSize = 12
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        X1 = XCanvasCh(16)
        Canvas.SetLeft(aLabel, X1 - 0.5 * aSize.Width)
        ' Y1 is again the arrow's height, and adding 0 × height puts the top of the "Distance"
        ' text on it. Together with the previous label, the two words stack above and below the
        ' arrow, both centred at X 16.
        Canvas.SetTop(aLabel, Y1 + 0 * aSize.Height)
        CanvasCh.Children.Add(aLabel)

        ' title
        aLabel = New Label
        aLabel.Content = "Culvert Profile"
        aLabel.Foreground = Brushes.DimGray
        aLabel.FontFamily = New FontFamily("Arial Bold")
        aLabel.FontSize = 24
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        X1 = XCanvasCh(50)
        ' The title is centred at X 50. Subtracting the full height sets its bottom edge at
        ' logical height 3.
        Y1 = YCanvasCh(3)
        Canvas.SetLeft(aLabel, X1 - 0.5 * aSize.Width)
        Canvas.SetTop(aLabel, Y1 - 1 * aSize.Height)
        CanvasCh.Children.Add(aLabel)

    End Sub

End Class
