' Draws a fixed schematic of an inline weir profile on CanvasCh, and handles two other window
' events: a menu command that fills in the current section by interpolation, and a mouse-down on
' the profile canvas that starts either panning or a label drag. The drawing builds each shape as
' path markup in the shared sData field from the shared X1, Y1, X2 and Y2 fields, parses it with
' Geometry.Parse and adds it to the canvas. The event handlers mostly set class-level state, such
' as ChFlow, SecNo, the saved plot ranges, StartX, StartY, LabelNo and OffsetX, that other
' MainWindow methods read later.
Imports System.Data
Imports System.Threading.Thread
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives
Imports C1.WPF.FlexGrid
Imports System.IO
Imports System.Windows.Markup
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Every position is a hard-coded value on a 0 to 100 by 0 to 65 grid, so the picture never
    ''' depends on section data and comes out the same on each call.
    ''' </summary>
    Public Sub PlotWeirProfDiagram()

        Dim C As Double = 14
        Dim P As New System.Windows.Shapes.Path
        Dim RL As Label
        Dim gsize As Size

        ' Clearing first means repeated calls replace the previous plot instead of stacking shapes
        ' on top of it.
        CanvasCh.Children.Clear() 'Removes previous plot of Channel Section
        ' These bounds are set before the first XCanvasCh or YCanvasCh call. All coordinates used
        ' below stay inside them: x from 10 to 90 and y from 3 to 56.
        yMaxS = 65 : yMinS = 0
        xMaxS = 100 : xMinS = 0

        'Weir Element ***********************************
        P = New System.Windows.Shapes.Path
        sData = ""
        P.Stroke = HGLBrush : P.StrokeThickness = 3
        X1 = XCanvasCh(13) : Y1 = YCanvasCh(33)
        X2 = XCanvasCh(44) : Y2 = YCanvasCh(33)
        ' InvariantCulture keeps the decimal separator a period. Path markup already uses a comma
        ' between X and Y, so a culture that writes decimal commas would produce markup that
        ' Geometry.Parse misreads.
        sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
        P.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        P = New System.Windows.Shapes.Path
        sData = ""
        P.Stroke = HGLBrush : P.StrokeThickness = 4 : P.Fill = HGLBrush
        ' The arrow sits at x 28.5, the midpoint of the 13 to 44 line above it.
        X1 = XCanvasCh(28.5) : Y1 = YCanvasCh(34.25)
        X2 = X1 : Y2 = YCanvasCh(44)
        ' The argument order is (X1, X2, Y1, Y2), not point by point. sData is reset and nothing
        ' else is appended before the parse, so this path's geometry is whatever DrawLineArrow
        ' leaves in sData.
        DrawLineArrow(X1, X2, Y1, Y2)
        P.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        P = New System.Windows.Shapes.Path
        sData = ""
        P.Stroke = HGLBrush : P.StrokeThickness = 1
        ' Two short strokes, 5 units wide at y 32 and 3 units wide at y 31, drawn in one path with
        ' two M moves.
        X1 = XCanvasCh(26) : Y1 = YCanvasCh(32) : X2 = XCanvasCh(31) : Y2 = Y1
        sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X1 = XCanvasCh(27) : Y1 = YCanvasCh(31) : X2 = XCanvasCh(30) : Y2 = Y1
        sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
        P.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        P = New System.Windows.Shapes.Path
        sData = ""
        P.Stroke = HGLBrush : P.StrokeThickness = 3
        X1 = XCanvasCh(45) : Y1 = YCanvasCh(50) : X2 = XCanvasCh(86) : Y2 = Y1
        sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
        P.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        P = New System.Windows.Shapes.Path
        sData = ""
        P.Stroke = HGLBrush : P.StrokeThickness = 4 : P.Fill = HGLBrush
        ' This arrow is at x 68.5, which is not the midpoint of the 45 to 86 line. Moving it means
        ' keeping the tick strokes below (66 to 71, 67 to 70) centred on the same x.
        X1 = XCanvasCh(68.5) : Y1 = YCanvasCh(51.25)
        X2 = X1 : Y2 = YCanvasCh(54)
        DrawLineArrow(X1, X2, Y1, Y2)
        P.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        P = New System.Windows.Shapes.Path
        sData = ""
        P.Stroke = HGLBrush : P.StrokeThickness = 1
        X1 = XCanvasCh(66) : Y1 = YCanvasCh(49) : X2 = XCanvasCh(71) : Y2 = Y1
        sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X1 = XCanvasCh(67) : Y1 = YCanvasCh(48) : X2 = XCanvasCh(70) : Y2 = Y1
        sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
        P.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        'Water Surface
        P = New System.Windows.Shapes.Path
        sData = ""
        P.Stroke = Brushes.Green : P.StrokeThickness = 4
        X1 = XCanvasCh(10) : Y1 = YCanvasCh(20) : X2 = XCanvasCh(90) : Y2 = YCanvasCh(20)
        sData = " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
        P.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        'X-1
        P = New System.Windows.Shapes.Path
        P.Stroke = Brushes.Gray : P.StrokeThickness = 2
        ' Each station marker is a vertical line ending at y 56 with a circle and a centred label
        ' at that end. The three markers differ only in x, in starting y and in text.
        X1 = XCanvasCh(12) : Y1 = YCanvasCh(22) : X2 = X1 : Y2 = YCanvasCh(56)
        sData = " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
        P.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(P)
        Dim el As New Ellipse
        el.Stroke = P.Stroke : el.StrokeThickness = P.StrokeThickness
        ' The circle size comes from XCanvasCh(3.5), so it follows the canvas scaling instead of
        ' being a fixed pixel size.
        el.Width = XCanvasCh(3.5)
        el.Height = el.Width
        Canvas.SetLeft(el, X1 - 0.5 * el.Width)
        ' Setting the top to Y2 minus the height puts the circle's bottom edge exactly at the
        ' line's end, so its centre is at Y2 minus half the height.
        Canvas.SetTop(el, Y2 - 1 * el.Height)
        CanvasCh.Children.Add(el)
        RL = New Label()
        RL.Content = "X-1"
        RL.Foreground = Brushes.DarkSlateGray
        RL.FontFamily = New System.Windows.Media.FontFamily("Arial")
        RL.FontSize = 14
        ' Measuring with unlimited space yields DesiredSize before the label is placed, which is
        ' needed to centre it.
        RL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        gsize = RL.DesiredSize
        Y1 = Y2
        Canvas.SetLeft(RL, X1 - 0.5 * gsize.Width)
        ' Height equals width for the circle, so subtracting half the label height and half the
        ' circle width centres the text on the circle's centre.
        Canvas.SetTop(RL, Y1 - 0.5 * gsize.Height - el.Width * 0.5)
        CanvasCh.Children.Add(RL)

        'X
        P = New System.Windows.Shapes.Path
        P.Stroke = Brushes.Gray : P.StrokeThickness = 2
        X1 = XCanvasCh(50) : Y1 = YCanvasCh(49) : X2 = X1 : Y2 = YCanvasCh(56)
        sData = " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
        P.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(P)
        el = New Ellipse
        el.Stroke = P.Stroke : el.StrokeThickness = P.StrokeThickness
        el.Width = XCanvasCh(3.5)
        el.Height = el.Width
        Canvas.SetLeft(el, X1 - 0.5 * el.Width)
        Canvas.SetTop(el, Y2 - 1 * el.Height)
        CanvasCh.Children.Add(el)
        RL = New Label()
        RL.Content = "X"
        RL.Foreground = Brushes.DarkSlateGray
        RL.FontFamily = New System.Windows.Media.FontFamily("Arial")
        RL.FontSize = 14
        RL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        gsize = RL.DesiredSize
        Y1 = Y2
        Canvas.SetLeft(RL, X1 - 0.5 * gsize.Width)
        Canvas.SetTop(RL, Y1 - 0.5 * gsize.Height - el.Width * 0.5)
        CanvasCh.Children.Add(RL)

        'X+1
        P = New System.Windows.Shapes.Path
        P.Stroke = Brushes.Gray : P.StrokeThickness = 2
        X1 = XCanvasCh(88) : Y1 = YCanvasCh(24) : X2 = X1 : Y2 = YCanvasCh(56)
        sData = " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
        P.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(P)
        el = New Ellipse
        el.Stroke = P.Stroke : el.StrokeThickness = P.StrokeThickness
        el.Width = XCanvasCh(3.5)
        el.Height = el.Width
        Canvas.SetLeft(el, X1 - 0.5 * el.Width)
        Canvas.SetTop(el, Y2 - 1 * el.Height)
        CanvasCh.Children.Add(el)
        RL = New Label()
        RL.Content = "X+1"
        RL.Foreground = Brushes.DarkSlateGray
        RL.FontFamily = New System.Windows.Media.FontFamily("Arial")
        RL.FontSize = 14
        RL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        gsize = RL.DesiredSize
        Y1 = Y2
        Canvas.SetLeft(RL, X1 - 0.5 * gsize.Width)
        Canvas.SetTop(RL, Y1 - 0.5 * gsize.Height - el.Width * 0.5)
        CanvasCh.Children.Add(RL)

        'Weir Width features *******************************************************
        P = New System.Windows.Shapes.Path
        P.Stroke = Brushes.Gray : P.StrokeThickness = 2 : P.Fill = Brushes.LightGray
        ' A closed outline through (45,20), (55,20), (55,48), (45,48) and back to (45,20) gives a
        ' 10-unit-wide filled block for the weir body.
        X1 = XCanvasCh(45) : Y1 = YCanvasCh(20) : X2 = XCanvasCh(55) : Y2 = Y1
        sData = " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y2 = YCanvasCh(48)
        sData = sData + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = X1
        sData = sData + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
        P.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        'Weir Width DimGray features
        P = New System.Windows.Shapes.Path
        P.Stroke = Brushes.DimGray : P.StrokeThickness = 1 : P.Fill = Brushes.DimGray
        ' The dimension line runs from 45.5 to 54.5, inset 0.5 from each wall of the block.
        X1 = XCanvasCh(45.5) : Y1 = YCanvasCh(38) : X2 = XCanvasCh(54.5) : Y2 = Y1
        sData = " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DrawLineArrow(X1, X2, Y1, Y2)
        ' Calling again with the ends swapped gives the dimension line an arrow at both ends.
        DrawLineArrow(X2, X1, Y2, Y1)
        P.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(P)
        RL = New Label()
        RL.Content = "Weir Width"
        RL.Foreground = Brushes.DimGray
        RL.FontFamily = New System.Windows.Media.FontFamily("Arial")
        RL.FontSize = 12
        RL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        gsize = RL.DesiredSize
        ' This evaluates to x 50 (0 + 100 × 0.5), the centre of the 45 to 55 block. Top is set at
        ' the line's own y, so the text hangs just past the dimension line.
        X1 = XCanvasCh(xMinS + (xMaxS - xMinS) * 0.5) : Y1 = YCanvasCh(38)
        Canvas.SetLeft(RL, X1 - 0.5 * gsize.Width)
        Canvas.SetTop(RL, Y1 + 0 * gsize.Height)
        CanvasCh.Children.Add(RL)

        P = New System.Windows.Shapes.Path
        sData = ""
        P.Stroke = Brushes.DimGray : P.StrokeThickness = 1 : P.Fill = Brushes.DimGray
        RL = New Label()
        RL.Content = "Inline Weir"
        RL.Foreground = Brushes.DimGray
        RL.FontFamily = New System.Windows.Media.FontFamily("Arial")
        RL.FontSize = 16
        RL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        gsize = RL.DesiredSize
        ' Centred both ways at (50, 27), which is inside the block's y span of 20 to 48.
        X1 = XCanvasCh(50) : Y1 = YCanvasCh(27)
        Canvas.SetLeft(RL, X1 - 0.5 * gsize.Width)
        Canvas.SetTop(RL, Y1 - 0.5 * gsize.Height)
        CanvasCh.Children.Add(RL)

        'Weir Crest Elev *******************************************************
        P = New System.Windows.Shapes.Path
        sData = ""
        P.Stroke = Brushes.DimGray : P.StrokeThickness = 1 : P.Fill = Brushes.DimGray
        ' The leader starts at 44.5, just outside the block's left wall at 45, on the block's y 48
        ' edge. It runs out to x 37.
        X1 = XCanvasCh(44.5) : Y1 = YCanvasCh(48) : X2 = XCanvasCh(37) : Y2 = Y1
        sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DrawLineArrow(X1, X2, Y1, Y2)
        P.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        RL = New Label()
        RL.Content = "Weir Crest Elev"
        RL.Foreground = Brushes.DimGray
        RL.FontFamily = New System.Windows.Media.FontFamily("Arial")
        RL.FontSize = 12
        RL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        gsize = RL.DesiredSize
        X1 = XCanvasCh(37) : Y1 = YCanvasCh(48)
        ' Subtracting the full width right-aligns the text so that it ends where the leader ends,
        ' at x 37.
        Canvas.SetLeft(RL, X1 - 1 * gsize.Width)
        Canvas.SetTop(RL, Y1 - 0.5 * gsize.Height)
        CanvasCh.Children.Add(RL)

        'Downstream Distance features
        P = New System.Windows.Shapes.Path
        sData = ""
        P.Stroke = Brushes.DimGray : P.StrokeThickness = 1 : P.Fill = Brushes.DimGray
        ' Spans from the block's left side at 44.5 to 12.75, just beside the X-1 station line at x
        ' 12, and is double-headed like the width dimension.
        X1 = XCanvasCh(44.5) : Y1 = YCanvasCh(38) : X2 = XCanvasCh(12.75) : Y2 = Y1
        sData = " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DrawLineArrow(X1, X2, Y1, Y2)
        DrawLineArrow(X2, X1, Y2, Y1)
        P.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        RL = New Label()
        RL.Content = "Downstream Distance"
        RL.Foreground = Brushes.DimGray
        RL.FontFamily = New System.Windows.Media.FontFamily("Arial")
        RL.FontSize = 12
        RL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        gsize = RL.DesiredSize
        ' Only X1 is reset here. Y1 still holds YCanvasCh(38) from the dimension line, so the
        ' label's bottom edge sits on that line.
        X1 = XCanvasCh(28.5)
        Canvas.SetLeft(RL, X1 - 0.5 * gsize.Width)
        Canvas.SetTop(RL, Y1 - 1 * gsize.Height)
        CanvasCh.Children.Add(RL)

        RL = New Label()
        RL.Content = "Inline Weir Profile"
        RL.Foreground = Brushes.DimGray
        RL.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        RL.FontSize = 24
        RL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        gsize = RL.DesiredSize
        ' Centred at x 50, with its bottom edge at y 3.
        X1 = XCanvasCh(50) : Y1 = YCanvasCh(3)
        Canvas.SetLeft(RL, X1 - 0.5 * gsize.Width)
        Canvas.SetTop(RL, Y1 - 1 * gsize.Height)
        CanvasCh.Children.Add(RL)
    End Sub

    ''' <summary>
    ''' Turns the current section into an interpolated one. The order matters: the section geometry
    ''' is built and its grid refreshed first, then flows are averaged and shown, and the plot is
    ''' redrawn last so it reflects both.
    ''' </summary>
    Private Sub MenuInterpolateSec_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuInterpolateSec.Click
        Interpolate()
        ' The current section is marked with type 1 after Interpolate has run.
        ChType(SecNo) = 1
        CheckSetOBSta()
        UpdateSecInputGrid()

        Dim Q1, Q2 As Single
        ' ChFlow must have valid entries at SecNo - 1 and SecNo + 1, so this needs a section on
        ' each side of the current one.
        For Y = 1 To 3 ' For each of Qlb, Qch, and Qrb
            Q1 = ChFlow(Y, SecNo - 1) : Q2 = ChFlow(Y, SecNo + 1)
            ' Each of the three flows becomes the average of its neighbours. For example, 100
            ' upstream and 140 downstream give 120.
            ChFlow(Y, SecNo) = (Q1 + Q2) * 0.5 'Linear interpolation for flow
        Next
        ' Runs after the loop so that the grid shows the averaged flows.
        UpdateFlowInputGrid()
        CheckPersScale.IsChecked = False
        PlotChSec() 'plot Channel Section
        ' Section stepping is switched off after interpolating.
        ButNextSec.IsEnabled = False
        ButPrevSec.IsEnabled = False
    End Sub

    ''' <summary>
    ''' A mouse press on blank canvas starts a pan. A press on a TextBlock named with the "User"
    ''' prefix records which label was grabbed and where.
    ''' </summary>
    Private Sub CanvasPl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles CanvasPl.MouseDown
        'Panning the chart or dragging labels on profile chart
        If TotRch > 0 Or BackMapOn Then
            ' The hit test uses the MousePoint value already stored in the field. This handler
            ' only refreshes it from Mouse.GetPosition inside the label branch further down.
            result = VisualTreeHelper.HitTest(CanvasPl, MousePoint)
            ' A hit on the Canvas itself means no shape or label is under the pointer, and only
            ' then does panning begin.
            If result.VisualHit.GetType() Is GetType(System.Windows.Controls.Canvas) Then
                Me.CanvasPl.Cursor = System.Windows.Input.Cursors.ScrollAll
                IsPanning = True
                'Store our starting point in a module level variable
                StartX = MousePoint.X
                StartY = MousePoint.Y
                'Save the canvas' current range in module level
                'variables. Note that this is an alternative approach
                'to TranslateTransforms
                OrigxMax = xMaxP : OrigxMin = xMinP
                OrigyMax = yMaxP : OrigyMin = yMinP
                Dx = 0 : Dy = 0
                ' Leaving here keeps a pan press from also being treated as a label grab.
                Exit Sub
            End If
        End If

        ' Reached when nothing is loaded and the back map is off, or when the press did not land
        ' on blank canvas.
        result = VisualTreeHelper.HitTest(CanvasPl, MousePoint)
        If result.VisualHit.GetType() Is GetType(System.Windows.Controls.TextBlock) Then
            ' Reset first, so that a press on any other text leaves LabelNo at 0, meaning no label
            ' is selected.
            LabelNo = 0
            MousePoint = Mouse.GetPosition(CanvasPl) 'Check screen location of mouse cursor
            Dim LabelName As String = result.VisualHit.GetValue(FrameworkElement.NameProperty)
            If Strings.Left(LabelName, 4) = "User" Then
                ' The last two characters are read as the label number, so "User07" gives 7. Names
                ' need two trailing digits, or CInt will fail on non-numeric text.
                LabelNo = CInt(Right(LabelName, 2)) 'Get label number
                If LabelNo > 0 Then 'Label is editable text
                    'current coordinate of the panel (relative or absolute)
                    OffsetX = MousePoint.X - result.VisualHit.GetValue(Canvas.LeftProperty)
                    OffsetY = MousePoint.Y - result.VisualHit.GetValue(Canvas.TopProperty)
                End If
            End If
        End If

    End Sub

End Class
