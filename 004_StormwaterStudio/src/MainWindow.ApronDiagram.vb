' Draws a fixed, labelled riprap apron sketch on Canvas3, with a "Profile" view (pipe, apron
' block, a curved HGLBrush line and depth marks) and a "Plan" view (pipe feeding a flared apron,
' with length and width dimensions). PlotApronDiagram does all the work in one pass. It clears the
' canvas and sets the extents, then repeats one pattern for each shape: it sets the shared fields
' CurrentX, CurrentY, EndX and EndY through XCanvas3 and YCanvas3, appends path-markup commands to
' the shared string sData, parses that with Geometry.Parse and adds the Path. Labels are measured
' and then placed around an anchor point. Every coordinate is a literal, so only the brushes
' LineBrush and HGLBrush can make one call's drawing differ from another's.
Imports System.IO
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Documents
Imports System.Windows.Ink
Imports System.Windows.Shapes
Imports Microsoft.Win32
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Rebuilds the whole diagram on each call. The shared fields CurrentX, CurrentY, EndX, EndY
    ''' and sData are overwritten shape by shape, so each block below must set all the values it
    ''' uses before building its markup.
    ''' </summary>
    Private Sub PlotApronDiagram()

        Dim c, e As Single
        Dim sl As Label
        Dim s As Size
        Dim FontSize As Double = 14
        Dim p1 As Shapes.Path
        p1 = New Shapes.Path


        ' Clearing first means a repeat call redraws the diagram instead of stacking a second copy
        ' of every path and label added below.
        Canvas3.Children.Clear()
        ' These extents are set before any XCanvas3 or YCanvas3 call. Every diagram coordinate
        ' used below lies inside them: x runs from 10 to 80 and y from 5 to 60.
        xMax3 = 100
        xMin3 = 0
        yMax3 = 65
        yMin3 = 0

        Dim p3 As Shapes.Path
        p3 = New Shapes.Path
        p3.StrokeThickness = 3
        p3.Stroke = HGLBrush

        ' HGLBrush line: it starts at diagram point (30,19), curves down to (38,16), then runs
        ' straight at y 16 to x 80.
        CurrentX = XCanvas3(30)
        CurrentY = YCanvas3(19)
        ' Every number goes through Convert.ToString with InvariantCulture so the decimal
        ' separator is always a point. A culture that writes decimals with commas would collide
        ' with the commas that separate coordinates in path markup and break Geometry.Parse.
        sData = " M " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        EndX = XCanvas3(38)
        EndY = YCanvas3(16)
        c = XCanvas3(34)
        ' The quadratic control point (34,19) shares the start point's y, so the curve leaves
        ' (30,19) horizontally before bending down to meet the straight segment at (38,16).
        e = CSng(CurrentY)
        sData += " Q " + Convert.ToString(c, CultureInfo.InvariantCulture) + "," + Convert.ToString(e, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)

        EndX = XCanvas3(80)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)

        p3.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(p3)

        Dim p4 As Shapes.Path
        p4 = New Shapes.Path
        p4.Stroke = Brushes.DarkGoldenrod
        p4.StrokeThickness = 3
        ' DarkGoldenrod line from x 70 to 80 at the level of the apron block's top edge (y 14).
        ' Its x range covers x 74, where the Depth dimension below has no extension line of its
        ' own at y 14.
        CurrentX = XCanvas3(70)
        ' The +1 is added after conversion, so it shifts the line by one canvas unit rather than
        ' one diagram unit. Children added later paint on top, so the block added next covers any
        ' part of this line that overlaps it.
        CurrentY = YCanvas3(14) + 1
        sData = " M " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        EndY = CurrentY
        EndX = XCanvas3(80)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)

        p4.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(p4)

        Dim p2 As Shapes.Path
        p2 = New Shapes.Path

        p2.Stroke = Brushes.DimGray
        p2.Fill = Brushes.LightGray
        p2.StrokeThickness = 2

        ' Profile apron block: a grey rectangle with corners (30,14), (70,14), (70,9) and (30,9).
        ' The point list ends with an explicit line back to the start point.
        CurrentX = XCanvas3(30)
        CurrentY = YCanvas3(14)
        sData = " M " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        EndX = XCanvas3(70)
        EndY = CurrentY
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)

        EndY = YCanvas3(9)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)

        EndX = CurrentX
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)

        sData += " L " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

        p2.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(p2)

        Dim p5 As Shapes.Path
        p5 = New Shapes.Path
        ' Stroke thickness 0 leaves only the LineBrush fill, so the pipe's profile has no outline.
        p5.StrokeThickness = 0
        p5.Stroke = LineBrush
        p5.Fill = LineBrush
        ' Pipe in profile: a rectangle from x 10 to 30 and y 14 to 20.5. Its right edge meets the
        ' apron block's left edge at x 30, and the "Pipe" label at (20,17) sits inside it.
        CurrentX = XCanvas3(10)
        CurrentY = YCanvas3(20.5)
        sData = " M " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        EndY = CurrentY
        EndX = XCanvas3(30)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)
        EndY = YCanvas3(14)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)

        EndX = CurrentX
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)
        sData += " L " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

        p5.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(p5)

        p2 = New Shapes.Path
        p2.Stroke = Brushes.DimGray
        p2.Fill = Brushes.LightGray
        p2.StrokeThickness = 2

        ' Plan apron: a trapezoid spanning 14 units at x 30 (y 38 to 52) and 30 units at x 70 (y
        ' 30 to 60). Both are centred on y 45, so each side flares 8 units over the 40-unit
        ' length.
        CurrentX = XCanvas3(30)
        CurrentY = YCanvas3(52)
        sData = " M " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        EndX = XCanvas3(70)
        EndY = YCanvas3(60)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)
        EndY = YCanvas3(30)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)

        EndX = CurrentX
        EndY = YCanvas3(38)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)
        sData += " L " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

        p2.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(p2)

        ' Unlike the profile pipe, this one is outlined at thickness 2 in the same LineBrush as
        ' its fill.
        p5 = New Shapes.Path
        p5.StrokeThickness = 2
        p5.Stroke = LineBrush
        p5.Fill = LineBrush
        ' Pipe in plan: a rectangle from x 10 to 30 and y 42 to 48, centred on y 45 like the
        ' apron. It is added after the apron, so it paints over the apron wherever the two meet at
        ' x 30.
        CurrentX = XCanvas3(10)
        CurrentY = YCanvas3(48)
        sData = " M " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        EndY = CurrentY
        EndX = XCanvas3(30)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)
        EndY = YCanvas3(42)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)

        EndX = CurrentX
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)
        sData += " L " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

        p5.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(p5)


        ' Slope marker: an open polyline from (50,57) up to (50,60) and then across to (58,60).
        ' This gives a vertical leg 3 units long and a horizontal leg 8 units long, with no fill.
        p5 = New Shapes.Path
        sData = ""
        p5.Stroke = Brushes.DimGray
        p5.StrokeThickness = 1
        CurrentX = XCanvas3(50)
        CurrentY = YCanvas3(57)
        EndX = CurrentX
        EndY = YCanvas3(60)
        sData += " M " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)

        EndX = XCanvas3(58)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)
        p5.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(p5)

        ' Each label is placed with one pattern: Left = x − fx·Width and Top = y − fy·Height. A
        ' factor of 0 puts that edge on the anchor, 0.5 centres the label on it and 1.0 puts the
        ' far edge there. For example, a label 40 wide anchored at canvas x 200 with fx 0.5 gets
        ' Left 180.
        sl = New Label
        sl.Content = "1"
        sl.Foreground = Brushes.DimGray
        sl.FontFamily = New FontFamily("Arial")
        sl.FontSize = 12
        ' Measure must run before DesiredSize is read. A label not yet measured reports a zero
        ' size, and every label would then be placed with its top-left corner on the anchor.
        sl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        s = sl.DesiredSize
        CurrentX = XCanvas3(50)
        CurrentY = YCanvas3(58.5)
        ' With fx 1.0 the right edge of "1" sits on x 50, just left of the vertical leg, and the
        ' label is centred on that leg's midpoint y 58.5.
        Canvas.SetLeft(sl, CurrentX - 1.0 * s.Width)
        Canvas.SetTop(sl, CurrentY - 0.5 * s.Height)
        Canvas3.Children.Add(sl)

        sl = New Label
        sl.Content = "3"
        sl.Foreground = Brushes.DimGray
        sl.FontFamily = New FontFamily("Arial")
        sl.FontSize = 12
        sl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        s = sl.DesiredSize
        CurrentX = XCanvas3(54)
        CurrentY = YCanvas3(60)
        ' "3" is centred on x 54, the midpoint of the horizontal leg, and its bottom edge sits on
        ' y 60 because fy is 1.0.
        Canvas.SetLeft(sl, CurrentX - 0.5 * s.Width)
        Canvas.SetTop(sl, CurrentY - 1.0 * s.Height)
        Canvas3.Children.Add(sl)

        ' length
        p5 = New Shapes.Path
        ' Resetting sData is needed here because every command below is appended with +=. Without
        ' it, this path would also redraw the previous one's markup.
        sData = ""
        p5.Stroke = Brushes.DimGray
        p5.StrokeThickness = 1
        p5.Fill = Brushes.DimGray
        ' Extension lines run from y 29 to 23 at each end of the apron, x 30 and x 70. They are
        ' separate subpaths, each started with its own M.
        CurrentX = XCanvas3(30)
        CurrentY = YCanvas3(29)
        EndX = CurrentX
        EndY = YCanvas3(23)
        sData += " M " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)

        CurrentX = XCanvas3(70)
        EndX = CurrentX
        sData += " M " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)

        CurrentY = YCanvas3(26)
        EndY = CurrentY
        ' The dimension line at y 26 runs from 30.5 to 69.5, half a unit inside each extension
        ' line.
        CurrentX = XCanvas3(30.5)
        EndX = XCanvas3(69.5)
        sData += " M " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)
        ' DrawLineArrow is called with the endpoints in both orders, once for each end of the
        ' line. Whatever it draws is separate from p5, which is added only afterwards.
        DrawLineArrow(CurrentX, EndX, CurrentY, EndY)
        DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
        p5.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(p5)

        sl = New Label
        sl.Content = "Length"
        sl.Foreground = Brushes.DimGray
        sl.FontFamily = New FontFamily("Arial")
        sl.FontSize = 12
        sl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        s = sl.DesiredSize
        CurrentX = XCanvas3(50)
        CurrentY = YCanvas3(27)
        Canvas.SetLeft(sl, CurrentX - 0.5 * s.Width)
        Canvas.SetTop(sl, CurrentY - 1.0 * s.Height)
        Canvas3.Children.Add(sl)

        ' width
        p5 = New Shapes.Path
        ' Width dimension: extension lines run from x 71 to 75 at y 60 and y 30, the apron's
        ' outlet edge. The dimension line runs at x 74 from 59 to 31, one unit inside each.
        sData = ""
        p5.Stroke = Brushes.DimGray
        p5.StrokeThickness = 1
        p5.Fill = Brushes.DimGray
        CurrentX = XCanvas3(71)
        CurrentY = YCanvas3(60)
        EndX = XCanvas3(75)
        EndY = CurrentY
        sData += " M " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)

        CurrentX = XCanvas3(71)
        CurrentY = YCanvas3(30)
        EndX = XCanvas3(75)
        EndY = CurrentY
        sData += " M " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)

        CurrentY = YCanvas3(59)
        EndY = YCanvas3(31)
        CurrentX = XCanvas3(74)
        EndX = CurrentX
        sData += " M " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)
        DrawLineArrow(CurrentX, EndX, CurrentY, EndY)
        DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
        p5.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(p5)

        sl = New Label
        sl.Content = "Width"
        sl.Foreground = Brushes.DimGray
        sl.FontFamily = New FontFamily("Arial")
        sl.FontSize = 12
        sl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        s = sl.DesiredSize
        CurrentX = XCanvas3(74)
        CurrentY = YCanvas3(46)
        ' With fx 0 the "Width" text starts at x 74, on the dimension line, and is vertically
        ' centred at y 46, one unit off the plan's centre line at 45.
        Canvas.SetLeft(sl, CurrentX - 0.0 * s.Width)
        Canvas.SetTop(sl, CurrentY - 0.5 * s.Height)
        Canvas3.Children.Add(sl)

        ' Depth
        p5 = New Shapes.Path
        sData = ""
        p5.Stroke = Brushes.DimGray
        p5.StrokeThickness = 1
        p5.Fill = Brushes.DimGray
        ' Depth dimension: a single extension line at y 9, the bottom of the apron block. The
        ' arrow line runs at x 74 from y 13 down to 9.5.
        CurrentX = XCanvas3(71)
        CurrentY = YCanvas3(9)
        EndX = XCanvas3(75)
        EndY = CurrentY
        sData += " M " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)

        CurrentY = YCanvas3(13)
        EndY = YCanvas3(9.5)
        CurrentX = XCanvas3(74)
        EndX = CurrentX
        sData += " M " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)
        DrawLineArrow(CurrentX, EndX, CurrentY, EndY)
        DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
        p5.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(p5)

        sl = New Label
        ' The leading space pushes the text one space right of x 74, off the dimension line it is
        ' anchored to.
        sl.Content = " Depth"
        sl.Foreground = Brushes.DimGray
        sl.FontFamily = New FontFamily("Arial")
        sl.FontSize = 12
        sl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        s = sl.DesiredSize
        CurrentX = XCanvas3(74)
        CurrentY = YCanvas3(11.5)
        Canvas.SetLeft(sl, CurrentX - 0.0 * s.Width)
        Canvas.SetTop(sl, CurrentY - 0.5 * s.Height)
        Canvas3.Children.Add(sl)

        ' riprap
        p5 = New Shapes.Path
        sData = ""
        p5.Stroke = Brushes.DimGray
        p5.StrokeThickness = 1
        p5.Fill = Brushes.DimGray
        ' Leader for the apron label: a vertical segment from y 8 to 5 at x 50, one unit below the
        ' block's bottom at y 9, then a separate subpath across to x 53.
        CurrentY = YCanvas3(8)
        EndY = YCanvas3(5)
        CurrentX = XCanvas3(50)
        EndX = CurrentX
        sData += " M " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)
        ' Only one DrawLineArrow call is made here, with the endpoints in start-to-end order. The
        ' paired calls used for the dimension lines do not apply to this leader.
        DrawLineArrow(CurrentX, EndX, CurrentY, EndY)

        EndX = XCanvas3(50)
        sData += " M " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)
        EndX = XCanvas3(53)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)
        p5.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(p5)

        sl = New Label
        sl.Content = "Riprap Apron (typ)"
        sl.Foreground = Brushes.DimGray
        sl.FontFamily = New FontFamily("Arial")
        sl.FontSize = 12
        sl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        s = sl.DesiredSize
        ' The text starts at x 53.5, half a unit past the leader's end at x 53, and is centred on
        ' the leader's height, y 5.
        CurrentX = XCanvas3(53.5)
        CurrentY = YCanvas3(5)
        Canvas.SetLeft(sl, CurrentX - 0.0 * s.Width)
        Canvas.SetTop(sl, CurrentY - 0.5 * s.Height)
        Canvas3.Children.Add(sl)

        ' Critical depth
        p5 = New Shapes.Path
        sData = ""
        p5.Stroke = Brushes.DimGray
        p5.StrokeThickness = 1
        p5.Fill = Brushes.DimGray
        ' Critical depth marker: a short vertical at x 74 from y 19 to 17. It gets a single
        ' DrawLineArrow call with the endpoints reversed, end to start, unlike the riprap leader
        ' above.
        CurrentY = YCanvas3(19)
        EndY = YCanvas3(17)
        CurrentX = XCanvas3(74)
        EndX = CurrentX
        sData += " M " + Convert.ToString(CurrentX, CultureInfo.InvariantCulture) + "," + Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        sData += " L " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture)
        DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
        p5.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(p5)

        ' Centred at (74, 20.5), 1.5 units beyond the marker's y 19 end.
        sl = New Label
        sl.Content = "Critical Depth (Yc)"
        sl.Foreground = Brushes.DimGray
        sl.FontFamily = New FontFamily("Arial")
        sl.FontSize = 12
        sl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        s = sl.DesiredSize
        CurrentX = XCanvas3(74)
        CurrentY = YCanvas3(20.5)
        Canvas.SetLeft(sl, CurrentX - 0.5 * s.Width)
        Canvas.SetTop(sl, CurrentY - 0.5 * s.Height)
        Canvas3.Children.Add(sl)

        ' Font size 14 is set directly on each "Pipe" label. This one is centred on (20,17), the
        ' profile pipe's middle, and the next on (20,45), the plan pipe's middle.
        sl = New Label
        sl.Content = "Pipe"
        sl.Foreground = Brushes.DimGray
        sl.FontFamily = New FontFamily("Arial")
        sl.FontSize = 14
        sl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        s = sl.DesiredSize
        CurrentX = XCanvas3(20)
        CurrentY = YCanvas3(17)
        Canvas.SetLeft(sl, CurrentX - 0.5 * s.Width)
        Canvas.SetTop(sl, CurrentY - 0.5 * s.Height)
        Canvas3.Children.Add(sl)

        sl = New Label
        sl.Content = "Pipe"
        sl.Foreground = Brushes.DimGray
        sl.FontFamily = New FontFamily("Arial")
        sl.FontSize = 14
        sl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        s = sl.DesiredSize
        CurrentX = XCanvas3(20)
        CurrentY = YCanvas3(45)
        Canvas.SetLeft(sl, CurrentX - 0.5 * s.Width)
        Canvas.SetTop(sl, CurrentY - 0.5 * s.Height)
        Canvas3.Children.Add(sl)

        ' The view titles and the main heading use factors of 0, so each anchor is the label's
        ' top-left corner. "Profile" is at (10,10), "Plan" at (10,36) and the heading at (10,60).
        sl = New Label
        sl.Content = "Profile"
        sl.Foreground = Brushes.DimGray
        sl.FontFamily = New FontFamily("Arial")
        sl.FontSize = 20
        sl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        s = sl.DesiredSize
        CurrentX = XCanvas3(10)
        CurrentY = YCanvas3(10)
        Canvas.SetLeft(sl, CurrentX - 0.0 * s.Width)
        Canvas.SetTop(sl, CurrentY - 0.0 * s.Height)
        Canvas3.Children.Add(sl)

        sl = New Label
        sl.Content = "Plan"
        sl.Foreground = Brushes.DimGray
        sl.FontFamily = New FontFamily("Arial")
        sl.FontSize = 20
        sl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        s = sl.DesiredSize
        CurrentX = XCanvas3(10)
        CurrentY = YCanvas3(36)
        Canvas.SetLeft(sl, CurrentX - 0.0 * s.Width)
        Canvas.SetTop(sl, CurrentY - 0.0 * s.Height)
        Canvas3.Children.Add(sl)

        sl = New Label
        sl.Content = "Riprap Apron Design"
        sl.Foreground = Brushes.DimGray
        ' Bold comes from the family name "Arial Bold" rather than a FontWeight setting, unlike
        ' every other label, which uses plain "Arial".
        sl.FontFamily = New FontFamily("Arial Bold")
        sl.FontSize = 24
        sl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        s = sl.DesiredSize
        CurrentX = XCanvas3(10)
        CurrentY = YCanvas3(60)
        Canvas.SetLeft(sl, CurrentX - 0.0 * s.Width)
        Canvas.SetTop(sl, CurrentY - 0.0 * s.Height)
        Canvas3.Children.Add(sl)

    End Sub
End Class
