' Draws two fixed explanatory sketches on CanvasCh, a user-defined channel cross section and a
' rating curve, and handles the license menu and some culvert input events. Both plot methods
' share the window fields sData, ChartX1 to ChartY2 and xMin to yMax with DrawLineArrow. Each path
' resets sData, adds M and L segments, and lets DrawLineArrow append closed arrowhead triangles to
' the same string before it is parsed into one Geometry. The culvert handlers write into
' per-culvert arrays indexed by CulvNo and set CuCurrentCalc false so results are recomputed. They
' then refresh the grids, plots and list.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "MAIN WINDOW STUFF"

#Region "MainWindow CONTROLS"

#End Region

#Region "MenuRibbon FILE  Stuff"

    ''' <summary>
    ''' Opens the Register dialog modally; the window title is refreshed afterwards.
    ''' </summary>
    Private Sub MenuLicenseMgr_Click(sender As Object, e As RoutedEventArgs) Handles MenuLicenseMgr.Click

        Dim RegForm As New Register
        RegForm.ShowDialog()
        ' ShowDialog blocks until the dialog closes, so the title is rebuilt from whatever state
        ' the dialog left behind.
        SetWindowTitle()

    End Sub

#End Region

#Region "  GRAPHICS - RABDIAGRAMS"

    Private Flow As Single

    ''' <summary>
    ''' Draws a static, non-data sketch: elevation and station axes with arrowheads, a ten-vertex
    ''' channel outline with a dot at each vertex, a horizontal line with a filled arrowhead and two
    ''' short strokes under it, and a title. Every position is given in the 0 to 100 by 0 to 60
    ''' sketch units and converted through XCanvasCh and YCanvasCh.
    ''' </summary>
    Private Sub PlotChUserDefDiagram()
        Dim AxisFontSize As Double
        AxisFontSize = 12

        Dim P As New Path
        ' Clearing first makes each call replace the previous diagram instead of stacking shapes
        ' on the canvas.
        CanvasCh.Children.Clear()

        ' These bounds are set before any XCanvasCh or YCanvasCh call below; all later sketch
        ' coordinates stay inside them (x 9 to 90, y 2 to 55).
        yMax = 60
        yMin = 0
        xMax = 100
        xMin = 0

        P = New System.Windows.Shapes.Path
        ' sData is a shared field that DrawLineArrow also appends to, so it must be emptied before
        ' each new path is built.
        sData = ""
        P.Stroke = System.Windows.Media.Brushes.DimGray
        P.StrokeThickness = 3

        'vertical elevation axis
        ChartX1 = XCanvasCh(10)
        ChartY1 = YCanvasCh(55)
        ChartX2 = ChartX1
        ChartY2 = YCanvasCh(14)
        ' The path mini-language separates x and y with a comma, so numbers are written with the
        ' invariant culture to keep the decimal point a dot under any locale.
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The first and third arguments are the tip. Passing the YCanvasCh(55) end first puts the
        ' arrowhead on the top end of the elevation axis.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)

        ' horizontal station axis
        ChartX1 = XCanvasCh(9)
        ChartY1 = YCanvasCh(15)
        ChartX2 = XCanvasCh(90)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The X2/Y2 pair is passed first so that the tip lands on the XCanvasCh(90) end of the
        ' station axis, not at the origin.
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)


        ' Parsed only after both DrawLineArrow calls have appended their triangles, so both axis
        ' lines and both arrowheads go into this single DimGray path.
        P.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(P)


        'vertical axis Elevation
        Dim FlowLabel As New Label
        FlowLabel.Content = "Elev"
        FlowLabel.Foreground = System.Windows.Media.Brushes.DimGray
        FlowLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
        FlowLabel.FontSize = 14
        ' Measuring with unlimited space fills DesiredSize before the label is in the layout,
        ' which the centring below depends on.
        FlowLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim FlowLabelSize As System.Windows.Size = FlowLabel.DesiredSize
        ChartX1 = XCanvasCh(9)
        ChartY1 = YCanvasCh(55)
        ' Subtracting the full width right-aligns the label against the point, and subtracting
        ' half the height centres it vertically. A factor of 0 elsewhere puts that edge on the
        ' point.
        Canvas.SetLeft(FlowLabel, ChartX1 - 1 * FlowLabelSize.Width)
        Canvas.SetTop(FlowLabel, ChartY1 - 0.5 * FlowLabelSize.Height)
        CanvasCh.Children.Add(FlowLabel)

        'Zero of vertical axis Elevation
        FlowLabel = New Label
        FlowLabel.Content = "0"
        FlowLabel.Foreground = System.Windows.Media.Brushes.DimGray
        FlowLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
        FlowLabel.FontSize = 14
        FlowLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        FlowLabelSize = FlowLabel.DesiredSize
        ChartX1 = XCanvasCh(9)
        ChartY1 = YCanvasCh(15)
        Canvas.SetLeft(FlowLabel, ChartX1 - 1 * FlowLabelSize.Width)
        Canvas.SetTop(FlowLabel, ChartY1 - 0.5 * FlowLabelSize.Height)
        CanvasCh.Children.Add(FlowLabel)

        'Zero of horizontal axis Station
        FlowLabel = New Label
        FlowLabel.Content = "0"
        FlowLabel.Foreground = System.Windows.Media.Brushes.DimGray
        FlowLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
        FlowLabel.FontSize = 14
        FlowLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        FlowLabelSize = FlowLabel.DesiredSize
        ChartX1 = XCanvasCh(10)
        ChartY1 = YCanvasCh(14)
        ' Centred horizontally under the axis origin, with its top edge at elevation 14 just below
        ' the station axis at 15.
        Canvas.SetLeft(FlowLabel, ChartX1 - 0.5 * FlowLabelSize.Width)
        Canvas.SetTop(FlowLabel, ChartY1 + 0 * FlowLabelSize.Height)
        CanvasCh.Children.Add(FlowLabel)

        'horizontal axis Label
        FlowLabel = New Label
        FlowLabel.Content = "Station"
        FlowLabel.Foreground = System.Windows.Media.Brushes.DimGray
        FlowLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
        FlowLabel.FontSize = 14
        FlowLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        FlowLabelSize = FlowLabel.DesiredSize
        ChartX1 = XCanvasCh(90)
        ChartY1 = YCanvasCh(14)
        Canvas.SetLeft(FlowLabel, ChartX1 - 0.5 * FlowLabelSize.Width)
        Canvas.SetTop(FlowLabel, ChartY1 - 0 * FlowLabelSize.Height)
        CanvasCh.Children.Add(FlowLabel)


        'draw the user defined line
        P = New System.Windows.Shapes.Path
        sData = ""
        P.Stroke = HGLBrush
        P.StrokeThickness = 3
        'Upper Line
        ChartX1 = XCanvasCh(30)
        ChartY1 = YCanvasCh(35)
        ChartX2 = XCanvasCh(70)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        P.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        'arrow
        P = New System.Windows.Shapes.Path
        ' This path holds only DrawLineArrow output, so it draws a lone arrowhead with no shaft;
        ' the fill colour makes the closed triangle solid.
        sData = ""
        P.Stroke = HGLBrush
        P.StrokeThickness = 4
        P.Fill = HGLBrush
        ChartX1 = XCanvasCh(50)
        ChartY1 = YCanvasCh(36.25)
        ChartX2 = ChartX1
        ChartY2 = YCanvasCh(46)
        ' The tip is at (50, 36.25) and the tail reference at (50, 46), so the head points from
        ' elevation 46 toward the line at 35 and stops just short of it.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        P.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        P = New System.Windows.Shapes.Path
        sData = ""
        P.Stroke = HGLBrush
        P.StrokeThickness = 1
        ' Two thin strokes beneath the line at elevations 34 and 33, the second narrower (45 to
        ' 55, then 47 to 53), written as two separate M/L pairs in one path.
        ChartX1 = XCanvasCh(45)
        ChartY1 = YCanvasCh(34)
        ChartX2 = XCanvasCh(55)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvasCh(47)
        ChartY1 = YCanvasCh(33)
        ChartX2 = XCanvasCh(53)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        P.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        'channel bed
        P = New System.Windows.Shapes.Path
        sData = ""
        P.Stroke = System.Windows.Media.Brushes.DarkSlateGray
        P.StrokeThickness = 3

        ' The bed vertices in order are (20,40) (30,40) (30,30) (40,30) (45,20) (60,20) (60,25)
        ' (70,25) (70,40) (80,40). They are the same pairs as XX and YY below.
        ChartX1 = XCanvasCh(20)
        ChartY1 = YCanvasCh(40)
        ChartX2 = XCanvasCh(30)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY2 = YCanvasCh(30)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(40)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(45)
        ChartY2 = YCanvasCh(20)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(60)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY2 = YCanvasCh(25)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(70)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        '  channel go up to bank bot
        ChartY2 = YCanvasCh(40)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' channel bank top
        ChartX2 = XCanvasCh(80)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        P.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        'the cross section points
        Dim XX() As Single = {20, 30, 30, 40, 45, 60, 60, 70, 70, 80}
        Dim YY() As Single = {40, 40, 30, 30, 20, 20, 25, 25, 40, 40}

        Dim E As New Ellipse

        For ItemIndex = 0 To UBound(XX)
            E = New Ellipse
            E.Stroke = System.Windows.Media.Brushes.DarkRed
            E.StrokeThickness = 1
            E.Fill = System.Windows.Media.Brushes.DarkRed
            ' The dot diameter is taken from XCanvasCh(1), and width equals height, so each dot is
            ' a circle.
            E.Height = XCanvasCh(1)
            E.Width = E.Height
            ChartX1 = XCanvasCh(XX(ItemIndex))
            ChartY1 = YCanvasCh(YY(ItemIndex))
            ' Offsetting by half the size centres each dot on its vertex instead of hanging it
            ' from its top-left corner.
            Canvas.SetLeft(E, ChartX1 - 0.5 * E.Width)
            Canvas.SetTop(E, ChartY1 - 0.5 * E.Height)
            CanvasCh.Children.Add(E)
        Next ItemIndex

        'the label for the cross section points
        FlowLabel = New Label
        FlowLabel.Content = "(Sta, Elev)"
        FlowLabel.Foreground = System.Windows.Media.Brushes.DimGray
        FlowLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
        FlowLabel.FontSize = 14
        FlowLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        FlowLabelSize = FlowLabel.DesiredSize
        ChartX1 = XCanvasCh(71)
        ChartY1 = YCanvasCh(25)
        ' The left edge sits at station 71, just right of the vertex at (70,25), and the label is
        ' centred vertically on elevation 25.
        Canvas.SetLeft(FlowLabel, ChartX1 - 0 * FlowLabelSize.Width)
        Canvas.SetTop(FlowLabel, ChartY1 - 0.5 * FlowLabelSize.Height)
        CanvasCh.Children.Add(FlowLabel)


        'Title
        FlowLabel = New Label
        FlowLabel.Content = "User-defined"
        FlowLabel.Foreground = System.Windows.Media.Brushes.DimGray
        FlowLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        FlowLabel.FontSize = 24
        FlowLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        FlowLabelSize = FlowLabel.DesiredSize
        ChartX1 = XCanvasCh(50)
        ChartY1 = YCanvasCh(3)
        Canvas.SetLeft(FlowLabel, ChartX1 - 0.5 * FlowLabelSize.Width)
        ' Subtracting the full height places the title's bottom edge at elevation 3. The subtitle
        ' below is centred on elevation 2, so the two overlap slightly in sketch units.
        Canvas.SetTop(FlowLabel, ChartY1 - 1 * FlowLabelSize.Height)
        CanvasCh.Children.Add(FlowLabel)

        'Looking Upstream
        FlowLabel = New Label
        FlowLabel.Content = "Looking upstream"
        FlowLabel.Foreground = System.Windows.Media.Brushes.DimGray
        FlowLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
        FlowLabel.FontSize = 10
        FlowLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        FlowLabelSize = FlowLabel.DesiredSize
        ChartX1 = XCanvasCh(50)
        ChartY1 = YCanvasCh(2)
        Canvas.SetLeft(FlowLabel, ChartX1 - 0.5 * FlowLabelSize.Width)
        Canvas.SetTop(FlowLabel, ChartY1 - 0.5 * FlowLabelSize.Height)
        CanvasCh.Children.Add(FlowLabel)


    End Sub
    ''' <summary>
    ''' Draws a static rating curve sketch on the same canvas: depth and flow axes with arrowheads,
    ''' one cubic Bezier curve and a title. It uses the same shared-field pattern as
    ''' PlotChUserDefDiagram.
    ''' </summary>
    Private Sub PlotChRatingDiagram()

        Dim AxisFontSize As Double
        AxisFontSize = 12

        Dim P As New Path
        CanvasCh.Children.Clear()

        ' yMax is 65 here instead of 60 because the depth axis runs up to 60 rather than 55.
        yMax = 65
        yMin = 0
        xMax = 100
        xMin = 0

        P = New System.Windows.Shapes.Path
        sData = ""
        P.Stroke = System.Windows.Media.Brushes.DimGray
        P.StrokeThickness = 3

        'vertical elevation axis
        ChartX1 = XCanvasCh(10)
        ChartY1 = YCanvasCh(60)
        ChartX2 = ChartX1
        ChartY2 = YCanvasCh(13)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)

        ' horizontal flow axis
        ChartX1 = XCanvasCh(9)
        ChartY1 = YCanvasCh(15)
        ChartX2 = XCanvasCh(90)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)


        P.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(P)


        'vertical axis Depth
        Dim FlowLabel As New Label
        FlowLabel.Content = "Depth"
        FlowLabel.Foreground = System.Windows.Media.Brushes.DimGray
        FlowLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
        FlowLabel.FontSize = 14
        FlowLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim FlowLabelSize As System.Windows.Size = FlowLabel.DesiredSize
        ChartX1 = XCanvasCh(9)
        ChartY1 = YCanvasCh(60)
        Canvas.SetLeft(FlowLabel, ChartX1 - 1 * FlowLabelSize.Width)
        Canvas.SetTop(FlowLabel, ChartY1 - 0.5 * FlowLabelSize.Height)
        CanvasCh.Children.Add(FlowLabel)

        'horizontal axis Flow
        FlowLabel = New Label
        FlowLabel.Content = "Flow"
        FlowLabel.Foreground = System.Windows.Media.Brushes.DimGray
        FlowLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
        FlowLabel.FontSize = 14
        FlowLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        FlowLabelSize = FlowLabel.DesiredSize
        ChartX1 = XCanvasCh(90)
        ChartY1 = YCanvasCh(14)
        Canvas.SetLeft(FlowLabel, ChartX1 - 0.5 * FlowLabelSize.Width)
        Canvas.SetTop(FlowLabel, ChartY1 - 0 * FlowLabelSize.Height)
        CanvasCh.Children.Add(FlowLabel)


        'draw the Rating Curve line
        P = New System.Windows.Shapes.Path
        sData = ""
        P.Stroke = HGLBrush
        P.StrokeThickness = 3

        ' The curve starts at (11,16), one unit inside the axis corner at (10,15), and ends at
        ' (80,53).
        ChartX1 = XCanvasCh(11)
        ChartY1 = YCanvasCh(16)
        ChartX2 = XCanvasCh(80)
        ChartY2 = YCanvasCh(53)

        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

        Dim X3, Y3 As Single
        X3 = XCanvasCh(50)
        Y3 = ChartY2
        Dim DnX3, DnY3 As Single
        DnX3 = XCanvasCh(45)
        DnY3 = YCanvasCh(50)

        ' The C command takes two control points and then the end point. With controls (50,53) and
        ' (45,50) the curve rises steeply from the start and flattens as it reaches (80,53).
        sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnX3, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnY3, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        P.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(P)


        'Title
        FlowLabel = New Label
        FlowLabel.Content = "Rating Curve"
        FlowLabel.Foreground = System.Windows.Media.Brushes.DimGray
        FlowLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        FlowLabel.FontSize = 24
        FlowLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        FlowLabelSize = FlowLabel.DesiredSize
        ChartX1 = XCanvasCh(50)
        ChartY1 = YCanvasCh(2)
        Canvas.SetLeft(FlowLabel, ChartX1 - 0.5 * FlowLabelSize.Width)
        Canvas.SetTop(FlowLabel, ChartY1 - 1 * FlowLabelSize.Height)
        CanvasCh.Children.Add(FlowLabel)

    End Sub
    ''' <summary>
    ''' Appends a closed arrowhead triangle to sData with its tip at (DnXcrd, DnYcrd), pointing away
    ''' from (UpXcrd, UpYcrd). The argument order interleaves x and y. AW is the length of each side
    ''' from the tip in canvas units, and nothing is drawn until the caller parses sData.
    ''' </summary>
    Private Sub DrawLineArrow(DnXcrd As Single, UpXcrd As Single, DnYcrd As Single, UpYcrd As Single)
        Dim AW As Single
        AW = 5

        'Draw the elevator arrow
        Dim AngXYn As Double
        Dim AngPara As Double
        Dim AngPerp As Double
        ' compute direction of flow
        Dim DX As Single
        ' The vector from the up point to the tip gives the direction the arrow points.
        DX = DnXcrd - UpXcrd
        Dim DY As Single
        DY = DnYcrd - UpYcrd
        Dim AngXY As Double
        ' Atan alone covers only -90 to 90 degrees. Adding PI when DX is negative recovers the
        ' left-pointing half. A vertical vector takes 270 or 90 degrees by the sign of DY, and
        ' coincident points fall to 90 degrees.
        If DX <> 0 Then
            AngXY = Math.Atan(DY / DX)
            If DX < 0 Then AngXY = AngXY + Math.PI
        Else
            If DY < 0 Then
                AngXY = Math.PI * 1.5
            Else
                AngXY = Math.PI / 2
            End If
        End If
        ' Normalises to the range 0 to 2 PI; only DX > 0 with DY < 0 arrives here negative.
        If AngXY < 0 Then AngXY = AngXY + (2 * Math.PI)
        ' The two wing directions lie 45 degrees either side of the shaft, giving a 90 degree
        ' head.
        AngXYn = AngXY + (Math.PI / 4)
        AngPara = AngXYn
        AngXYn = AngXY - (Math.PI / 4)
        AngPerp = AngXYn
        'draw an arrowhead at the end of the line
        Dim X3, X4, Y3, Y4 As Single
        ' Each wing is stepped back from the tip along its angle. For a tip at (100,50) with up
        ' point (0,50), AngXY is 0, giving wings at (96.46,46.46) and (96.46,53.54).
        Y3 = DnYcrd - AW * Math.Sin(AngPara)
        Y4 = DnYcrd - AW * Math.Sin(AngPerp)
        X3 = DnXcrd - AW * Math.Cos(AngPara)
        X4 = DnXcrd - AW * Math.Cos(AngPerp)
        sData = sData & " M " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(DnXcrd, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnYcrd, CultureInfo.InvariantCulture)
        ' Z closes the triangle back to the first wing point, so a Fill on the path renders it
        ' solid.
        sData = sData & " L " & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y4, CultureInfo.InvariantCulture) & " Z"
        ' z - Close / fill path connects with last point of path

    End Sub

#End Region

#Region "CULVERT ONE CONTROLS"


    ''' <summary>
    ''' Stores the newly chosen top type for the current culvert and invalidates everything that
    ''' depends on it.
    ''' </summary>
    Private Sub CulvTopType_DropDownClosed(sender As Object, e As EventArgs) Handles CulvTopType.DropDownClosed
        ' Acts only when the selection really changed, so opening and closing the list without a
        ' new choice keeps the culvert's points.
        If TopType(CulvNo) <> CulvTopType.SelectedIndex Then
            TopType(CulvNo) = CulvTopType.SelectedIndex
            CuCurrentCalc(CulvNo) = False
            INeedSaved = True
            ' Resets this culvert's point count to zero when the top type changes.
            NPoints(CulvNo) = 0

            UpdateCulvOutputGrid()
            PlotDirectorCulv()
            UpdateCulvInputGrid()
            ' Calls Select(15, 0, False) on the input grid after the refresh;
            ' CulvVariedTopBut_Click makes the same call.
            CulvInputGrid.Select(15, 0, False)

            UpdateCulvList()

            PlotCulvSecDiagram()
        End If

    End Sub

    ''' <summary>
    ''' Opens the DefineRoadway dialog modally, then marks the current culvert for recomputation
    ''' whether or not anything was edited.
    ''' </summary>
    Private Sub CulvVariedTopBut_Click(sender As Object, e As RoutedEventArgs) Handles CulvVariedTopBut.Click
        Dim TWR As New DefineRoadway

        TWR.ShowDialog()
        CuCurrentCalc(CulvNo) = False   ' need to recompute

        ' Or evaluates both sides. If the dialog left either the top elevation or the crest length
        ' at 0, the top type falls back to index 0 and the input grid is redrawn to show it.
        If TopElev(CulvNo) = 0 Or CrestLength(CulvNo) = 0 Then
            TopType(CulvNo) = 0
            UpdateCulvInputGrid()
            CulvInputGrid.Select(15, 0, False)
        End If

        UpdateCulvOutputGrid()
        PlotDirectorCulv()


    End Sub


    ''' <summary>
    ''' Unlike the top type handler, this runs its updates on every close, even when the selection
    ''' is unchanged.
    ''' </summary>
    Private Sub CulvScour_DropDownClosed(sender As Object, e As EventArgs) Handles CulvScour.DropDownClosed
        CuCurrentCalc(CulvNo) = False  ' this will force it to compute.
        INeedSaved = True


        ' The list index itself is stored as the soil type code for the current culvert, so the
        ' order of the list items must stay aligned with how ScourSoilType is read elsewhere.
        ScourSoilType(CulvNo) = CulvScour.SelectedIndex
        UpdateCulvInputGrid()
        CulvInputGrid.Select(29, 0, False)


    End Sub

#End Region

#End Region

#Region "Math"

#End Region

End Class
