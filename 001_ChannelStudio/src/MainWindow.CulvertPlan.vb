' Draws fixed schematic diagrams on the shared CanvasCh canvas: a plan view of a culvert, plus
' three dispatch methods that pick which culvert, bridge or weir diagram routine to run. Every
' shape is built the same way: a new Path is styled, the shared sData string is filled with
' path-markup commands (M, L, A) whose numbers are formatted with the invariant culture, then
' Geometry.Parse turns it into the Path's Data and the Path is added to the canvas. Positions are
' written in the diagram's own units and converted with XCanvasCh and YCanvasCh, and the class
' fields X1, Y1, X2 and Y2 are reused as scratch points throughout. The dispatchers call a diagram
' routine only when at least one of the listed values for section SecNo is zero.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports System.Deployment.Application
Imports Microsoft.Win32
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup

Imports C1.WPF
Imports System.Windows.Media.Animation
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Builds the whole plan view from hard-coded positions: no section data is read here, so the
    ''' picture is the same for every culvert. Drawing order matters because later children of
    ''' CanvasCh paint over earlier ones. The order is the band and its centre lines, the skew
    ''' annotation, the translucent shoulder strip that fades the band between x 35 and 65, then the
    ''' edge lines, arrows and labels.
    ''' </summary>
    Private Sub PlotCulvPlanDiagram()

        Dy = 0

        Dim fctr As Double = 12

        Dim ZF6 As New Path

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''Set Geometry Values and Draw Background
        CanvasCh.Children.Clear() 'Clean the chart from previous sections

        ' The diagram range is set before any coordinate is converted, so every
        ' XCanvasCh/YCanvasCh call below sees a 0..100 by 0..65 frame.
        yMaxS = 65.0
        yMinS = 0
        xMaxS = 100
        xMinS = 0

        ''''''External skew angle''''''
        'set up name stack and ground shape path data and add it to the canvas
        ZF6 = New Path
        ' Each Path restarts sData at an empty string, so no command from the previous shape leaks
        ' into this one.
        sData = ""
        ZF6.Stroke = Brushes.DarkSlateGray
        ZF6.StrokeThickness = 0
        ZF6.Fill = CulvBrush
        ZF6.StrokeEndLineCap = PenLineCap.Triangle
        ZF6.StrokeStartLineCap = PenLineCap.Triangle

        ' Closed band from (10,34) to (90,34), down to (90,26), back to (10,26) and up to the
        ' start, filled with CulvBrush; its centre line is y = 30.
        X1 = XCanvasCh(10) : Y1 = YCanvasCh(34)
        X2 = XCanvasCh(90) : Y2 = Y1
        ' InvariantCulture keeps the decimal point as "." so Geometry.Parse does not misread a
        ' comma decimal as a coordinate separator on locales that use one.
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y2 = YCanvasCh(26)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(10)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        ZF6.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ZF6)

        ''''''CREST LENGTH            'set up shape path data and add it to the canvas
        ZF6 = New Path
        sData = ""
        ZF6.Stroke = Brushes.DimGray
        ZF6.StrokeThickness = 1
        ZF6.StrokeDashArray = LineDashArray

        ' Dashed line along the band's centre, y = 30, from x 10 to 90.
        X1 = XCanvasCh(10) : Y1 = YCanvasCh(30)
        X2 = XCanvasCh(90) : Y2 = YCanvasCh(30)
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ZF6.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ZF6)
        ' A second copy of the same centre line, which is turned by the RotateTransform below.
        ZF6 = New Path
        sData = ""
        ZF6.Stroke = Brushes.DimGray
        ZF6.StrokeThickness = 1
        ZF6.StrokeDashArray = LineDashArray

        X1 = XCanvasCh(10) : Y1 = YCanvasCh(30)
        X2 = XCanvasCh(90) : Y2 = YCanvasCh(30)
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ' Rotates the copy 20 degrees about the canvas point of (50,30), the midpoint of the first
        ' line, so the two dashed lines cross there. The angle is in canvas degrees and does not
        ' depend on the x and y scales.
        ZF6.RenderTransform = New RotateTransform(20, XCanvasCh(50), YCanvasCh(30))
        ZF6.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ZF6)

        ''''''BARREL SKEW ANGLE ANNOTATION
        ZF6 = New Path
        sData = ""
        ZF6.Stroke = Brushes.DimGray
        ZF6.StrokeThickness = 1

        X1 = XCanvasCh(50) : Y1 = YCanvasCh(30)
        X2 = XCanvasCh(31.2) : Y2 = YCanvasCh(39)
        ' sData is assigned here rather than appended, so the arc path starts fresh at (30,31),
        ' just inside the band's upper edge.
        sData = " M " & Convert.ToString(XCanvasCh(30), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(31), CultureInfo.InvariantCulture)
        ' Arc radius is the canvas-pixel distance from the start point (30,31) to the rotation
        ' centre (50,30), so the arc is drawn at roughly the distance of the rotated line's pivot.
        Dim rArc As Double = Math.Sqrt((XCanvasCh(30) - X1) ^ 2 + (YCanvasCh(31) - Y1) ^ 2)
        ' Path-markup arc: equal x and y radii, 20 degrees of ellipse rotation, large-arc flag 0
        ' and sweep flag 1, so WPF takes the shorter arc drawn clockwise. It ends at (31.2,39).
        sData = sData & " A " & Convert.ToString(rArc, CultureInfo.InvariantCulture) & "," & Convert.ToString(rArc, CultureInfo.InvariantCulture) & ",20,0,1," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ZF6.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ZF6)


        ' sData is emptied and only DrawLineArrow runs before Geometry.Parse. The filled
        ' arrowheads at (30,34) therefore come entirely from whatever sData holds after those two
        ' calls.
        ZF6 = New Path
        sData = ""
        ZF6.Stroke = Brushes.DimGray
        ZF6.StrokeThickness = 1
        ZF6.Fill = Brushes.DimGray
        X1 = XCanvasCh(30) : Y1 = YCanvasCh(31)
        X2 = X1 : Y2 = YCanvasCh(34)
        DrawLineArrow(X1, X2, Y1, Y2)
        X1 = XCanvasCh(31.2) : Y1 = YCanvasCh(39)
        X2 = XCanvasCh(30) : Y2 = YCanvasCh(34)
        DrawLineArrow(X1, X2, Y1, Y2)
        ZF6.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ZF6)

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim lbl As New Label
        lbl.Content = "Skew Angle"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = 12
        ' Measuring with unlimited space gives the label's natural DesiredSize, which is needed
        ' before it is placed relative to its own height or width.
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim _s As Size = lbl.DesiredSize
        X1 = XCanvasCh(21) : Y1 = YCanvasCh(38)
        ' The multiplier 0 puts the left edge at x = 21, and the 0.5 on the height centres the
        ' label vertically on y = 38.
        Canvas.SetLeft(lbl, X1 - 0 * _s.Width)
        Canvas.SetTop(lbl, Y1 - 0.5 * _s.Height)
        ' The label is tilted 10 degrees about its own top-left corner, because no centre point is
        ' given.
        lbl.RenderTransform = New RotateTransform(10)
        CanvasCh.Children.Add(lbl)
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''

        'SHOULDER GEOMETRY
        ''Copy SHOULDER from Ground todraw it over it
        ZF6 = New Path
        ' Translucent white strip (opacity 0.4) over x 35..65, reaching 5 units beyond yMax and
        ' yMin. It is added after the band and centre lines, so they show faded through it.
        sData = ""
        ZF6.Stroke = Brushes.Green
        ZF6.StrokeThickness = 0
        ZF6.Fill = Brushes.White
        ZF6.Opacity = 0.4
        ZF6.StrokeEndLineCap = PenLineCap.Triangle
        ZF6.StrokeStartLineCap = PenLineCap.Triangle

        X1 = XCanvasCh(35) : Y1 = YCanvasCh(yMax + 5)
        X2 = X1 : Y2 = YCanvasCh(yMin - 5)
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(65)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y2 = YCanvasCh(yMax + 5)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ZF6.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ZF6)

        ''Copy SHOULDER from Ground todraw it over it - LINE
        ZF6 = New Path
        ' The same outline as the strip, stroked in green at thickness 3 and unfilled. The path
        ' has only the two vertical sides and one horizontal side joining them, since it is never
        ' closed back to the start.
        sData = ""
        ZF6.Stroke = Brushes.Green
        ZF6.StrokeThickness = 3

        X1 = XCanvasCh(35) : Y1 = YCanvasCh(yMax + 5)
        X2 = X1 : Y2 = YCanvasCh(yMin - 5)
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(65)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y2 = YCanvasCh(yMax + 5)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ZF6.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ZF6)

        'Draw 2 limiting horizontal lines for the culvert
        ZF6 = New Path
        sData = ""
        ZF6.Stroke = HGLBrush
        ZF6.StrokeThickness = 3

        ' Both horizontals go into one Path; the second M starts a new figure, so the two lines
        ' are not joined.
        X1 = XCanvasCh(35) : Y1 = YCanvasCh(45)
        X2 = XCanvasCh(65) : Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X1 = XCanvasCh(35) : Y1 = YCanvasCh(15)
        X2 = XCanvasCh(65) : Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ZF6.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ZF6)

        ZF6 = New Path
        sData = ""
        ZF6.Stroke = Brushes.Green
        ZF6.StrokeThickness = 3

        ' Green lines one unit outside the HGLBrush lines (46 and 14 against 45 and 15), so each
        ' edge shows as a green and coloured pair.
        X1 = XCanvasCh(35) : Y1 = YCanvasCh(46)
        X2 = XCanvasCh(65) : Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X1 = XCanvasCh(35) : Y1 = YCanvasCh(14)
        X2 = XCanvasCh(65) : Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ZF6.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ZF6)

        'Draw flow direction arrows
        ZF6 = New Path
        sData = ""
        ZF6.Stroke = HGLBrush
        ZF6.StrokeThickness = 4
        ZF6.Opacity = 0.7

        ' Four flow arrows share one semi-transparent path: one before the band (3 to 9), one
        ' after it (91 to 97), and two inside the strip at y 41 and 19. All point toward larger x.
        X1 = XCanvasCh(3) : Y1 = YCanvasCh(30)
        X2 = XCanvasCh(9) : Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DrawLineArrow(X1, X2, Y1, Y2)
        X1 = XCanvasCh(91) : Y1 = YCanvasCh(30)
        X2 = XCanvasCh(97) : Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DrawLineArrow(X1, X2, Y1, Y2)

        X1 = XCanvasCh(47) : Y1 = YCanvasCh(41)
        X2 = XCanvasCh(53) : Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DrawLineArrow(X1, X2, Y1, Y2)
        X1 = XCanvasCh(47) : Y1 = YCanvasCh(19)
        X2 = XCanvasCh(53) : Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DrawLineArrow(X1, X2, Y1, Y2)
        ZF6.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ZF6)

        'Draw 2 arrows measuring Width (length) of the culvert
        ZF6 = New Path
        sData = ""
        ZF6.Stroke = Brushes.DimGray
        ZF6.StrokeThickness = 1
        ZF6.Fill = Brushes.DimGray
        ' Dimension extension lines from x 66 to 71 at y 46 and 14, level with the green edge
        ' lines.
        X1 = XCanvasCh(66) : Y1 = YCanvasCh(46)
        X2 = XCanvasCh(71) : Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y1 = YCanvasCh(14) : Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ' The dimension line at x = 70 runs from 45 to 15. DrawLineArrow is called once with each
        ' end as the tip, giving arrowheads at both ends.
        X1 = XCanvasCh(70) : Y1 = YCanvasCh(45)
        X2 = X1 : Y2 = YCanvasCh(15)
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DrawLineArrow(X1, X2, Y1, Y2)
        DrawLineArrow(X2, X1, Y2, Y1)
        ZF6.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ZF6)


        'Draw Label for culvert Width (length)
        lbl = New Label
        lbl.Content = "Crest Length"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = 12
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        _s = lbl.DesiredSize
        ' The label's top-left corner is placed at (70,41), just beside the dimension line.
        X1 = XCanvasCh(70) : Y1 = YCanvasCh(41)
        Canvas.SetLeft(lbl, X1 - 0 * _s.Width)
        Canvas.SetTop(lbl, Y1 + 0 * _s.Height)
        CanvasCh.Children.Add(lbl)


        'Draw Label "Plan"
        lbl = New Label
        lbl.Content = "Plan"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial Bold")
        lbl.FontSize = 24
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        _s = lbl.DesiredSize
        ' Centred on x = 50 by subtracting half the measured width, and raised a full height so
        ' the label's bottom edge sits at y = 2.
        X1 = XCanvasCh(50) : Y1 = YCanvasCh(2)
        Canvas.SetLeft(lbl, X1 - 0.5 * _s.Width)
        Canvas.SetTop(lbl, Y1 - 1 * _s.Height)
        CanvasCh.Children.Add(lbl)

    End Sub

    ''' <summary>
    ''' Routes a culvert diagram request by name; WhichOne must exactly match "Profile", "Section"
    ''' or "Plan", and any other string draws nothing.
    ''' </summary>
    Public Sub PlotDirectorCulv(ByVal WhichOne As String)

        ' VB's Or evaluates every operand, so each array is indexed at SecNo even after one test
        ' is already true. A diagram is drawn only when at least one of these six values is zero;
        ' when all are non-zero the method does nothing.
        If HCrdEl(SecNo) = 0 Or InvD(SecNo) = 0 Or InvU(SecNo) = 0 _
            Or PRise(SecNo) = 0 Or PSpan(SecNo) = 0 Or BrWid(SecNo) = 0 Then

            Select Case WhichOne
                Case "Profile"

                    PlotCulvProfDiagram()

                Case "Section"

                    PlotCulvSecDiagram()

                Case "Plan"

                    PlotCulvPlanDiagram()

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Bridge version of the dispatcher; it accepts only "Profile" and "Section", so "Plan" draws
    ''' nothing.
    ''' </summary>
    Public Sub PlotDirectorBridge(ByVal WhichOne As String)

        ' At least one of these three values for SecNo must be zero for any bridge diagram to be
        ' drawn.
        If HCrdEl(SecNo) = 0 Or BrWid(SecNo) = 0 Or LCrdEl(SecNo) = 0 Then

            Select Case WhichOne
                Case "Profile"

                    PlotBridgeProfDiagram()

                Case "Section"

                    PlotBridgeSecDiagram()


            End Select
        End If

    End Sub

    ''' <summary>
    ''' Weir version of the dispatcher; only "Profile" is handled, and it runs only when HCrdEl or
    ''' BrWid for SecNo is zero.
    ''' </summary>
    Public Sub PlotDirectorWeir(ByVal WhichOne As String)

        If HCrdEl(SecNo) = 0 Or BrWid(SecNo) = 0 Then

            Select Case WhichOne
                Case "Profile"

                    PlotWeirProfDiagram()
            End Select

        End If

    End Sub

End Class
