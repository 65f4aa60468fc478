' Draws a fixed, labelled schematic of a V-notch weir on CanvasWr and rebuilds it from scratch on
' every call. Every point is given on a layout grid 0–100 wide and 0–60 tall, and each one passes
' through XCanvasWr and YCanvasWr before use, so the bounds fields are set first. Each shape is
' built by appending path commands to the shared sData field, with DrawLineArrow called in
' between, and then parsing sData into a Path. StartX, StartY, EndX and EndY are shared fields
' that are reused as scratch from block to block. Labels are measured off-screen and positioned
' from their natural size.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window
#Region "Global Variables"

#End Region

#Region "Diagram Options Drawing"

#Region "Plot Options"

    ''' <summary>
    ''' Takes no input because all geometry and text are constants, so each call produces the same
    ''' drawing; the canvas is cleared first so repeated calls don't stack duplicate children.
    ''' </summary>
    Private Sub PlotWrVnotchDiagram()
        Dim label As System.Windows.Controls.Label
        Dim labelSizeWr As System.Windows.Size
        Dim FS As Double = 12
        Dim canvasPath As New Path
        CanvasWr.Children.Clear()
        ' These layout bounds are assigned before the first XCanvasWr or YCanvasWr call, and every
        ' coordinate below is given on this 0–100 by 0–60 grid.
        yMax = 60
        yMin = 0
        xMax = 100
        xMin = 0
        canvasPath = New Path
        ' sData accumulates commands across the M/L appends and the DrawLineArrow calls, so it
        ' must be emptied before each new shape or that shape would inherit the previous one's
        ' figures.
        sData = ""
        canvasPath.Stroke = HGLBrush
        canvasPath.StrokeThickness = 3
        StartX = CSng(XCanvasWr(36))
        StartY = CSng(YCanvasWr(41))
        EndX = CSng(XCanvasWr(64))
        EndY = StartY
        ' InvariantCulture keeps '.' as the decimal mark. Under a culture that uses ',' for
        ' decimals, the number would collide with the comma that separates x from y, and
        ' Geometry.Parse would misread or reject the string.
        sData = sData & " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        canvasPath.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(canvasPath)

        ' This thick, filled path runs along x=50 from y=42.25 to y=52. No M or L commands are
        ' appended here, so its geometry is whatever DrawLineArrow leaves in the emptied sData.
        canvasPath = New Path
        sData = ""
        canvasPath.Stroke = HGLBrush
        canvasPath.StrokeThickness = 4
        canvasPath.Fill = HGLBrush
        StartX = CSng(XCanvasWr(50))
        StartY = CSng(YCanvasWr(42.25F))
        EndX = StartX
        EndY = CSng(YCanvasWr(52))
        DrawLineArrow(StartX, EndX, StartY, EndY)
        canvasPath.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(canvasPath)


        ' Both strokes sit in one path, and the second M starts a new figure, so the segment at
        ' y=40 (x 45–55) and the one at y=39 (x 47–53) stay unjoined.
        canvasPath = New Path
        sData = ""
        canvasPath.Stroke = HGLBrush
        canvasPath.StrokeThickness = 1
        StartX = CSng(XCanvasWr(45))
        StartY = CSng(YCanvasWr(40))
        EndX = CSng(XCanvasWr(55))
        EndY = StartY
        sData = sData & " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

        StartX = CSng(XCanvasWr(47))
        StartY = CSng(YCanvasWr(39))
        EndX = CSng(XCanvasWr(53))
        EndY = StartY
        sData = sData & " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        canvasPath.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(canvasPath)

        ' The weir outline is one open polyline: flat from x=20 to 30 at y=50, along the V to its
        ' apex at (50,20), back to (70,50), then flat to x=80. The labels and dimension lines
        ' below are placed against these points, so moving the apex or rim means moving them too.
        canvasPath = New Path
        sData = ""
        canvasPath.Stroke = Brushes.DarkSlateGray
        canvasPath.StrokeThickness = 3
        StartX = CSng(XCanvasWr(20))
        StartY = CSng(YCanvasWr(50))
        EndX = CSng(XCanvasWr(30))
        EndY = StartY
        sData = sData & " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

        EndX = CSng(XCanvasWr(50))
        EndY = CSng(YCanvasWr(20))
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

        EndX = CSng(XCanvasWr(70))
        EndY = CSng(YCanvasWr(50))
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

        EndX = CSng(XCanvasWr(80))
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        canvasPath.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(canvasPath)

        ' The angle marker is a quadratic Bezier (Q) from (44,30) to (56,30) that bends toward the
        ' control point (50,35).
        canvasPath = New Path
        sData = ""
        canvasPath.Stroke = Brushes.DimGray
        canvasPath.StrokeThickness = 1
        StartX = CSng(XCanvasWr(44))
        StartY = CSng(YCanvasWr(30))
        sData = " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
        Dim xC1 As Single = CSng(XCanvasWr(50))
        Dim yC1 As Single = CSng(YCanvasWr(35))
        EndX = CSng(XCanvasWr(56))
        EndY = StartY
        sData = sData & " Q " & Convert.ToString(xC1, CultureInfo.InvariantCulture) & "," & Convert.ToString(yC1, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        ' Each call receives an arc endpoint and the control point, which is the curve's tangent
        ' direction at that end.
        DrawLineArrow(StartX, xC1, StartY, yC1)
        DrawLineArrow(EndX, xC1, EndY, yC1)
        canvasPath.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(canvasPath)

        ' This filled path repeats the same two DrawLineArrow calls and relies on StartX, StartY,
        ' EndX, EndY, xC1 and yC1 still holding the arc values, so nothing may reassign them
        ' between the two blocks.
        canvasPath = New Path
        sData = ""
        canvasPath.Stroke = Brushes.DimGray
        canvasPath.StrokeThickness = 1
        canvasPath.Fill = canvasPath.Stroke
        DrawLineArrow(StartX, xC1, StartY, yC1)
        DrawLineArrow(EndX, xC1, EndY, yC1)
        canvasPath.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(canvasPath)

        label = New System.Windows.Controls.Label
        label.Content = "Angle"
        label.Foreground = Brushes.DimGray
        label.FontFamily = New FontFamily("Arial")
        label.FontSize = 14
        ' Measure with an unbounded size has to run before DesiredSize is read, because the label
        ' has not yet been laid out on the canvas; DesiredSize then holds the natural text size.
        label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelSizeWr = label.DesiredSize
        StartX = CSng(XCanvasWr(50))
        StartY = CSng(YCanvasWr(34))
        ' Subtracting half the width and half the height centres the label on (50,34), just inside
        ' the arc's bend toward y=35.
        Canvas.SetLeft(label, StartX - 0.5 * labelSizeWr.Width)
        Canvas.SetTop(label, StartY - 0.5 * labelSizeWr.Height)
        CanvasWr.Children.Add(label)

        canvasPath = New Path
        sData = ""
        canvasPath.Stroke = Brushes.DimGray
        canvasPath.StrokeThickness = 1
        canvasPath.Fill = Brushes.DimGray
        StartX = CSng(XCanvasWr(30))
        StartY = CSng(YCanvasWr(20))
        EndX = CSng(XCanvasWr(48))
        EndY = StartY
        sData = sData & " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        ' The arguments are passed end-first, which reverses the direction relative to the line's
        ' own M→L order from x=30 to x=48.
        DrawLineArrow(EndX, StartX, EndY, StartY)
        canvasPath.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(canvasPath)

        label = New System.Windows.Controls.Label
        label.Content = "Crest Elevation"
        label.Foreground = Brushes.DimGray
        label.FontFamily = New FontFamily("Arial")
        label.FontSize = 14
        label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelSizeWr = label.DesiredSize
        StartX = CSng(XCanvasWr(29))
        StartY = CSng(YCanvasWr(20))
        ' Subtracting the full width right-aligns the label, so its right edge sits at x=29, one
        ' unit left of where the leader line starts at x=30.
        Canvas.SetLeft(label, StartX - 1 * labelSizeWr.Width)
        Canvas.SetTop(label, StartY - 0.5 * labelSizeWr.Height)
        CanvasWr.Children.Add(label)

        ' This is the total-depth dimension: a horizontal extension line at the apex level y=20
        ' from x=53 to 80, plus a separate vertical figure at x=79 from y=21 to 49 that stops one
        ' unit short of both the extension line and the rim level y=50.
        canvasPath = New Path
        sData = ""
        canvasPath.Stroke = Brushes.DimGray
        canvasPath.StrokeThickness = 1
        canvasPath.Fill = Brushes.DimGray
        StartX = CSng(XCanvasWr(53))
        StartY = CSng(YCanvasWr(20))
        EndX = CSng(XCanvasWr(80))
        EndY = StartY
        sData = sData & " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)


        StartX = CSng(XCanvasWr(79))
        StartY = CSng(YCanvasWr(21))
        EndX = StartX
        EndY = CSng(YCanvasWr(49))
        sData = sData & " M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        ' DrawLineArrow is called once in each direction along the vertical segment, from (79,21)
        ' toward (79,49) and back.
        DrawLineArrow(StartX, EndX, StartY, EndY)
        DrawLineArrow(EndX, StartX, EndY, StartY)
        canvasPath.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(canvasPath)

        label = New System.Windows.Controls.Label
        label.Content = "Total Depth"
        label.Foreground = Brushes.DimGray
        label.FontFamily = New FontFamily("Arial")
        label.FontSize = 14
        label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelSizeWr = label.DesiredSize
        StartX = CSng(XCanvasWr(79))
        StartY = CSng(YCanvasWr(35))
        ' RenderTransform does not affect layout, so Left and Top are worked out from the
        ' unrotated size. The -90 turn about the label's top-left corner (the default origin)
        ' swings the text upward, so it spans vertically from Top minus the width up to Top and
        ' lies to the right of x=79. Adding one height to Top shifts that whole span downward.
        Canvas.SetLeft(label, StartX - 0 * labelSizeWr.Width)
        Canvas.SetTop(label, StartY + 1 * labelSizeWr.Height)
        label.RenderTransform = New RotateTransform(-90)
        CanvasWr.Children.Add(label)

        label = New System.Windows.Controls.Label
        label.Content = "V-notch Weir"
        label.Foreground = Brushes.DimGray
        label.FontFamily = New FontFamily("Arial Bold")
        label.FontSize = 24
        label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelSizeWr = label.DesiredSize
        ' Setting Top to the point minus the full height places the title's bottom edge at the
        ' canvas position of y=3, while the subtitle that follows is centred on y=2.
        StartX = CSng(XCanvasWr(50))
        StartY = CSng(YCanvasWr(3))
        Canvas.SetLeft(label, StartX - 0.5 * labelSizeWr.Width)
        Canvas.SetTop(label, StartY - 1 * labelSizeWr.Height)
        CanvasWr.Children.Add(label)

        label = New System.Windows.Controls.Label
        label.Content = "Looking upstream"
        label.Foreground = Brushes.DimGray
        label.FontFamily = New FontFamily("Arial Italic")
        label.FontSize = 10
        label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelSizeWr = label.DesiredSize
        StartX = CSng(XCanvasWr(50))
        StartY = CSng(YCanvasWr(2))
        Canvas.SetLeft(label, StartX - 0.5 * labelSizeWr.Width)
        Canvas.SetTop(label, StartY - 0.5 * labelSizeWr.Height)
        CanvasWr.Children.Add(label)

    End Sub

#End Region  ' Options"

#End Region

End Class
