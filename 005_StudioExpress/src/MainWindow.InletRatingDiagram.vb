' Draws a fixed schematic of an inlet rating curve on CanvasIn. The canvas is cleared and the
' diagram bounds are set first; every later position is then given in diagram units and converted
' with XCanvasIn and YCanvasIn. The code builds two path strings, one for the axes and one for the
' curve, and places the text labels around them.
Imports C1.WPF

Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "DRAIN"

#Region "HYDRAULICS"
    Private Sub PlotInRatingDiagram()
        Dim NS As Integer
        Dim TXB As Label
        Dim vSize As Windows.Size
        Dim gap1 As Double = 12.0
        Dim PT As System.Windows.Point
        Dim P As System.Windows.Shapes.Path

        IsEditingSurface = False

        P = New Path
        CanvasIn.Children.Clear()

        ' These shared bounds are assigned before the first XCanvasIn or YCanvasIn call in this
        ' method, so every point drawn below is computed after they are set.
        yMax3 = 65.0
        yMin3 = 0.0
        xMax3 = 100.0
        xMin3 = 0.0

        'Spread
        P = New Path
        sData = ""
        P.Stroke = System.Windows.Media.Brushes.DimGray
        P.StrokeThickness = 3

        ' The vertical axis runs at x=10 from y=60 down to y=13.
        SpanStartX = XCanvasIn(10)
        SpanStartY = YCanvasIn(60)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasIn(13)
        ' Invariant culture makes each coordinate use a dot as the decimal separator. A comma from
        ' the current locale would be mistaken for the separator between coordinates by
        ' Geometry.Parse.
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)

        ' The horizontal axis runs at y=15 from x=9 to x=90. Its moves and lines are added to the
        ' same string, so both axes become one Path.
        SpanStartX = XCanvasIn(9)
        SpanStartY = YCanvasIn(15)
        SpanEndX = XCanvasIn(90)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' The end and start arguments are passed in the opposite order from the first
        ' DrawLineArrow call.
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

        P.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasIn.Children.Add(P)

        'TEXT
        TXB = New Label
        TXB.Content = "Spread"
        TXB.Foreground = System.Windows.Media.Brushes.DimGray
        TXB.FontFamily = New System.Windows.Media.FontFamily("Arial")
        TXB.FontSize = 14
        ' Measuring with unlimited space gives the label's natural DesiredSize before layout. That
        ' size is used to align the label against its anchor point.
        TXB.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        vSize = TXB.DesiredSize
        SpanStartX = XCanvasIn(9)
        SpanStartY = YCanvasIn(60)
        ' Subtracting the full width right-aligns "Spread" to x=9, and subtracting half the height
        ' centres it vertically on y=60.
        Canvas.SetLeft(TXB, SpanStartX - (1 * vSize.Width))
        Canvas.SetTop(TXB, SpanStartY - ((0.5) * vSize.Height))
        CanvasIn.Children.Add(TXB)

        'TEXT
        TXB = New Label
        TXB.Content = "Q Catchment"
        TXB.Foreground = System.Windows.Media.Brushes.DimGray
        TXB.FontFamily = New System.Windows.Media.FontFamily("Arial")
        TXB.FontSize = 14
        TXB.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        vSize = TXB.DesiredSize
        SpanStartX = XCanvasIn(90)
        SpanStartY = YCanvasIn(14)
        ' The label is centred horizontally on x=90, and its top edge sits at y=14.
        Canvas.SetLeft(TXB, SpanStartX - ((0.5) * vSize.Width))
        Canvas.SetTop(TXB, SpanStartY - ((0.0) * vSize.Height))
        CanvasIn.Children.Add(TXB)

        P = New Path
        sData = ""
        P.Stroke = HGLBrush
        P.StrokeThickness = 3
        SpanStartX = XCanvasIn(11)
        SpanStartY = YCanvasIn(16)
        SpanEndX = XCanvasIn(80)
        SpanEndY = YCanvasIn(53)

        ' The curve starts at (11,16) and is a single cubic Bezier ending at (80,53). Its first
        ' control point (50,53) shares the end's height, and its second control point is (45,50).
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        Dim a1, b1, c1 As Single
        a1 = XCanvasIn(50)
        b1 = SpanEndY
        c1 = XCanvasIn(45)
        Dim d1 As Single = YCanvasIn(50)

        sData = sData & " C " & Convert.ToString(a1, CultureInfo.InvariantCulture) & "," & Convert.ToString(b1, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1, CultureInfo.InvariantCulture) & "," & Convert.ToString(d1, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        P.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasIn.Children.Add(P)


        TXB = New Label
        TXB.Content = "Inlet Rating Curve"
        TXB.Foreground = System.Windows.Media.Brushes.DimGray
        TXB.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        TXB.FontSize = 24
        TXB.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        vSize = TXB.DesiredSize
        SpanStartX = XCanvasIn(50)
        SpanStartY = YCanvasIn(2)
        ' The title is centred on x=50, and subtracting the full height puts its bottom edge at
        ' y=2.
        Canvas.SetLeft(TXB, SpanStartX - ((0.5) * vSize.Width))
        Canvas.SetTop(TXB, SpanStartY - ((1) * vSize.Height))
        CanvasIn.Children.Add(TXB)

    End Sub


#End Region

#End Region

End Class
