' Draws a fixed sketch of the dimensionless lateral saturated-flow curve on CanvasGw. It builds
' two gray axes with arrows, Fx and Fy axis titles, one cubic Bezier curve in HGLBrush and a bold
' title; the curve uses no input data. PlotGwFxFyDiagram clears the canvas and rebuilds everything
' on each call. It builds path strings in the shared sData field and turns chosen grid positions
' into canvas points through XCanvasGw and YCanvasGw.
Imports System.Windows
Imports System.Windows.Threading
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports Microsoft.Win32
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

#Region " flow diagram - Group C - variable slope - saturated flow - lateral "

    Private Sub PlotGwFxFyDiagram()

        ' The canvas takes its size from CanvasCh's rendered size. Until CanvasCh has been laid
        ' out, ActualWidth and ActualHeight are zero.
        CanvasGw.Width = CanvasCh.ActualWidth
        CanvasGw.Height = CanvasCh.ActualHeight

        Dim myFontSize As Double = 12

        Dim linePath As Path = New Path

        Dim lab As Label
        Dim labelSize As Size

        '  delete all stuff from canvas
        CanvasGw.Children.Clear()

        '  set coordinates to be used
        yMax = 65
        ' Every position below lies inside this 0–100 horizontal by 0–65 vertical range, which is
        ' set before the first XCanvasGw or YCanvasGw call.
        yMin = 0
        xMax = 100
        xMin = 0

        '  draw lines

        linePath = New Path

        '  initialize string for drawing data
        sData = ""

        '  configure line style
        linePath.Stroke = Brushes.DimGray
        ' Both axes go into this one Path. Each segment opens with its own M move, so the two
        ' lines are not joined.
        linePath.StrokeThickness = 3
        '  x- and y-axes
        SpanStartX = XCanvasGw(10) : SpanStartY = YCanvasGw(60)
        ' The vertical axis runs from y 60 down to 13, past the horizontal axis at y 15. The
        ' horizontal one starts at x 9, left of x 10, so the axes cross.
        SpanEndX = SpanStartX : SpanEndY = YCanvasGw(13)
        ' InvariantCulture keeps a dot as the decimal separator. A locale comma would clash with
        ' the comma between x and y, and Geometry.Parse would misread the string.
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) '  start point of path
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture) '  end point of path
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        SpanStartX = XCanvasGw(9) : SpanStartY = YCanvasGw(15)
        SpanEndX = XCanvasGw(90) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) '  start point of path
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture) '  end point of path
        ' In both DrawLineArrow calls the first point passed is the end that carries the axis
        ' title: (10,60) for Fy and (90,15) for Fx. That is why this call swaps start and end.
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
            '  convert data string to line geometry
            linePath.Data = Geometry.Parse(sData)
            '  add path to Canvas
            CanvasGw.Children.Add(linePath)
            '  add axis titles
            '  set attributes
            lab = New Label
            lab.Content = "Fy"
            lab.Foreground = Brushes.DimGray
            lab.FontFamily = New FontFamily("Arial")
            lab.FontSize = 14
            ' Measuring with unlimited space fills DesiredSize before layout, so the size can
            ' offset the label. The Fy title's right edge sits at x 9, and it is centred
            ' vertically on y 60.
            lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            labelSize = lab.DesiredSize
            SpanStartX = XCanvasGw(9) : SpanStartY = YCanvasGw(60)
            Canvas.SetLeft(lab, SpanStartX - 1 * labelSize.Width)
            Canvas.SetTop(lab, SpanStartY - 0.5 * labelSize.Height)
            CanvasGw.Children.Add(lab)
            '  add axis titles
            '  set attributes
            lab = New Label
            lab.Content = "Fx"
            lab.Foreground = Brushes.DimGray
            lab.FontFamily = New FontFamily("Arial")
            lab.FontSize = 14
            lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            labelSize = lab.DesiredSize
            SpanStartX = XCanvasGw(90) : SpanStartY = YCanvasGw(14)
            ' The Fx title is centred on x 90, with its top at y 14, just under the axis end.
            Canvas.SetLeft(lab, SpanStartX - 0.5 * labelSize.Width)
            Canvas.SetTop(lab, SpanStartY - 0 * labelSize.Height)
            CanvasGw.Children.Add(lab)

            '  draw GW Fx - Fy diagram
            '  ====================================================================

            '  draw lines

            '  draw data
            '  ****************************

            linePath = New Path

            '  initialize string for drawing data
            sData = ""
            '  configure line style
            linePath.Stroke = HGLBrush
            linePath.StrokeThickness = 3

            '  curve with thick line
            SpanStartX = XCanvasGw(11) : SpanStartY = YCanvasGw(16)
            SpanEndX = XCanvasGw(80) : SpanEndY = YCanvasGw(53)
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) '  start point of path
            Dim x3 As Single = XCanvasGw(35) : Dim y3 As Single = SpanEndY
            Dim x4 As Single = XCanvasGw(30) : Dim y4 As Single = YCanvasGw(50)
            ' This is a cubic Bezier from (11,16) to (80,53). Its first control point (35,53) is
            ' at the end height and the second (30,50) is just below it, so the curve rises
            ' steeply and then flattens.
            sData = sData & " C " & Convert.ToString(x3, CultureInfo.InvariantCulture) & "," & Convert.ToString(y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(x4, CultureInfo.InvariantCulture) & "," & Convert.ToString(y4, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture) '  curve

            '  convert data string to line geometry
            linePath.Data = Geometry.Parse(sData)
            '  add path to Canvas
            CanvasGw.Children.Add(linePath)
            '  add title
            '  set attributes
            lab = New Label
            lab.Content = "Dimensionless Curve for Lateral Saturated Flow"
            lab.Foreground = Brushes.DimGray
            lab.FontFamily = New FontFamily("Arial Bold")
            lab.FontSize = 24
            lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            labelSize = lab.DesiredSize
            SpanStartX = XCanvasGw(50) : SpanStartY = YCanvasGw(2)
            ' The title is centred on x 50. Its bottom edge sits at y 2 because the full label
            ' height is subtracted for the top.
            Canvas.SetLeft(lab, SpanStartX - 0.5 * labelSize.Width)
            Canvas.SetTop(lab, SpanStartY - 1 * labelSize.Height)
            CanvasGw.Children.Add(lab)

    End Sub

#End Region

End Class
