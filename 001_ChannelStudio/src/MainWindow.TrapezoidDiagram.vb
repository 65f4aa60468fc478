' Draws fixed, unitless schematic sketches onto CanvasCh to show what the selected input means.
' NothingToPlot picks one plotter from the section type and channel type stored at index SecNo, or
' from the grid row currently selected. PlotChTrapDiagram clears the canvas and draws a
' trapezoidal channel from hard-coded diagram coordinates: lines, arrows, vertex dots and labels.
' The lines share class-level scratch state: sData collects path commands, and X1, Y1, X2 and Y2
' hold the current endpoints. Each sketch must reset sData before building a path and parse it
' before moving on.
Imports System.IO
Imports System.Windows.Threading 'for DispatcherTimer
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports System.Windows.Markup
Imports System.Windows.Controls.Primitives
Imports C1.WPF.FlexGrid
Imports System.Windows.Media
Imports System.Windows.Media.Media3D


Imports Microsoft.Win32
Imports System.Windows.Automation
Imports System.Globalization




Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Only a Task of "Section" does anything. For any other Task value, or for a combination that
    ''' matches no case below, the method returns and leaves the canvas as it was.
    ''' </summary>
    Public Sub NothingToPlot(Task As String)

        Select Case Task
            Case "Section"
                ' SectionType and ChType are both read at index SecNo, so SecNo must already point
                ' at the current section before this method is called.
                Select Case SectionType(SecNo)
                    Case "Channel"
                        Select Case ChType(SecNo)
                            ' A ChType of 0 draws the trapezoid sketch and 1 draws the
                            ' user-defined sketch. Any other value draws nothing.
                            Case 0
                                PlotChTrapDiagram()
                            Case 1
                                PlotChUserDefDiagram()
                        End Select
                    Case "Bridge"
                        ' For a bridge, selected rows 3 and 5 show the profile sketch. Every other
                        ' row, including row 0, shows the section sketch.
                        Select Case ChInputGrid.Selection.TopRow
                            Case 3, 5
                                PlotDirectorBridge("Profile")
                            Case Else
                                PlotDirectorBridge("Section")
                        End Select
                    Case "Culvert"
                        ' Culvert rows are split into three groups: 1, 3, 5, 9, 13 and 14 show the
                        ' profile; 6, 8, 10, 11, 12, 15 and 16 show the section. Rows such as 0,
                        ' 2, 4 and 7 match neither list, so the previous drawing stays.
                        Select Case ChInputGrid.Selection.TopRow
                            Case 1, 3, 5
                                PlotDirectorCulv("Profile")
                            Case 9, 13, 14
                                PlotDirectorCulv("Profile")
                            Case 6, 8, 10, 11, 12,
                                    15, 16
                                PlotDirectorCulv("Section")

                        End Select
                    Case "Weir"
                        ' For a weir, only rows 1, 3 and 5 redraw, always as a profile. Every
                        ' other row leaves the canvas unchanged.
                        Select Case ChInputGrid.Selection.TopRow
                            Case 1, 3, 5
                                PlotDirectorWeir("Profile")

                        End Select
                End Select
        End Select

    End Sub

    'channel cross section line plot
    Sub PlotChTrapDiagram()

        Dim plotDimension As Double = 12

        Dim myPath As New System.Windows.Shapes.Path

        ' The canvas is emptied first so that repeated calls replace the sketch instead of
        ' stacking a new copy on top of the old one.
        CanvasCh.Children.Clear()


        ' These bounds are assigned before any XCanvasCh or YCanvasCh call. Every literal
        ' coordinate below lies inside them: x runs from 10 to 90 and y from 2 to 52.
        yMaxS = 60
        yMinS = 0
        xMaxS = 100
        xMinS = 0

        myPath = New System.Windows.Shapes.Path
        sData = ""
        myPath.Stroke = HGLBrush
        myPath.StrokeThickness = 3
        ' A thick line spans x 26 to 74 at y 41, drawn with the same brush as the highwater arrow
        ' and the water line.
        X1 = XCanvasCh(26)
        Y1 = YCanvasCh(41)
        X2 = XCanvasCh(74)
        Y2 = Y1
        ' Coordinates are formatted with the invariant culture so that the decimal separator is
        ' always a point. Under a culture that writes a comma, Geometry.Parse would read the comma
        ' as a separator between coordinates and misread the path.
        sData = sData & " M " & X1.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & Y1.ToString(System.Globalization.CultureInfo.InvariantCulture)
        sData = sData & " L " & X2.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & Y2.ToString(System.Globalization.CultureInfo.InvariantCulture)
        myPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(myPath)


        'highwater line
        myPath = New System.Windows.Shapes.Path
        sData = ""
        myPath.Stroke = HGLBrush
        myPath.StrokeThickness = 4
        myPath.Fill = HGLBrush
        ' sData is reset just before this call, so this path's geometry is whatever DrawLineArrow
        ' leaves in sData for the vertical run from y 42.25 to 52.
        X1 = XCanvasCh(50)
        Y1 = YCanvasCh(42.25)
        X2 = X1
        Y2 = YCanvasCh(52.0)
        DrawLineArrow(X1, X2, Y1, Y2)
        myPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(myPath)

        'water line
        myPath = New System.Windows.Shapes.Path
        sData = ""
        myPath.Stroke = HGLBrush
        myPath.StrokeThickness = 1
        ' Two short strokes go into one path: x 45 to 55 at y 40, then the narrower x 47 to 53 at
        ' y 39. Each new segment starts with M, so the strokes stay separate.
        X1 = XCanvasCh(45)
        Y1 = YCanvasCh(40)
        X2 = XCanvasCh(55)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X1 = XCanvasCh(47)
        Y1 = YCanvasCh(39)
        X2 = XCanvasCh(53)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        myPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(myPath)


        'draw channel shape
        myPath = New System.Windows.Shapes.Path
        sData = ""
        myPath.Stroke = Brushes.DarkSlateGray
        myPath.StrokeThickness = 3
        ' The outline runs through six vertices: (10,50), (20,50), (40,20), (60,20), (80,50) and
        ' (90,50). That gives a bed 20 units wide and banks 30 units high. Each side rises 30
        ' while moving 20 sideways, for example from (20,50) down to (40,20).
        X1 = XCanvasCh(10)
        Y1 = YCanvasCh(50)
        X2 = XCanvasCh(20)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(40)
        Y2 = YCanvasCh(20)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(60)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(80)
        Y2 = YCanvasCh(50)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(90)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        myPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(myPath)

        'draw reference line 
        myPath = New System.Windows.Shapes.Path
        sData = ""
        myPath.Stroke = Brushes.DimGray
        myPath.StrokeThickness = 1
        myPath.Fill = Brushes.DimGray

        ' The invert line runs at bed level, y 20, from x 20 to 38. It stops two units short of
        ' the bed corner at x 40.
        X1 = XCanvasCh(20)
        Y1 = YCanvasCh(20)
        X2 = XCanvasCh(38)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ' The endpoints are passed in reverse order compared with the segment just added. The
        ' two-ended dimensions below use the same pattern, with one call in each order, to mark
        ' both ends.
        DrawLineArrow(X2, X1, Y2, Y1)
        myPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(myPath)

        Dim txtLabel As New Label
        txtLabel.Content = "Invert Elevation"
        txtLabel.Foreground = Brushes.DimGray
        txtLabel.FontFamily = New FontFamily("Arial")
        txtLabel.FontSize = 12

        ' Measuring with unlimited space gives DesiredSize before layout. That lets the label be
        ' offset by its own width and height.
        txtLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim sizeCh As Size = txtLabel.DesiredSize
        X1 = XCanvasCh(19)
        Y1 = YCanvasCh(20)
        ' Shifting the label left by its full width right-aligns it, so it ends at x 19, just
        ' short of where the invert line starts at x 20.
        Canvas.SetLeft(txtLabel, X1 - 1 * sizeCh.Width)
        Canvas.SetTop(txtLabel, Y1 - 0.5 * sizeCh.Height)
        CanvasCh.Children.Add(txtLabel)

        'draw reference line 
        myPath = New System.Windows.Shapes.Path
        sData = ""
        myPath.Stroke = Brushes.DimGray
        myPath.StrokeThickness = 1
        myPath.Fill = Brushes.DimGray

        ' The bed-level line from x 63 to 90 extends the bed out to the depth dimension. The
        ' dimension itself is the vertical line at x 89 from y 21 to 49, one unit inside the bed
        ' at 20 and the bank at 50.
        X1 = XCanvasCh(63)
        Y1 = YCanvasCh(20)
        X2 = XCanvasCh(90)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        X1 = XCanvasCh(89)
        Y1 = YCanvasCh(21)
        X2 = X1
        Y2 = YCanvasCh(49)
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ' Calling DrawLineArrow once in each direction puts arrows at both ends of the depth line.
        DrawLineArrow(X1, X2, Y1, Y2)
        DrawLineArrow(X2, X1, Y2, Y1)

        myPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(myPath)


        txtLabel = New Label
        txtLabel.Content = "Total Depth"
        txtLabel.Foreground = Brushes.DimGray
        txtLabel.FontFamily = New FontFamily("Arial")
        txtLabel.FontSize = 12

        txtLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizeCh = txtLabel.DesiredSize
        X1 = XCanvasCh(89)
        Y1 = YCanvasCh(35)
        ' With the default RenderTransformOrigin of 0,0, the -90 degree rotation turns the label
        ' about its top-left corner. The text then reads upward from the anchor, and the label's
        ' height extends to the right. This is why no width offset is applied and the top is
        ' shifted by one height instead.
        Canvas.SetLeft(txtLabel, X1 - 0 * sizeCh.Width)
        Canvas.SetTop(txtLabel, Y1 + 1 * sizeCh.Height)
        txtLabel.RenderTransform = New System.Windows.Media.RotateTransform(-90)
        CanvasCh.Children.Add(txtLabel)

        'draw reference line 
        myPath = New System.Windows.Shapes.Path
        sData = ""
        myPath.Stroke = Brushes.DimGray
        myPath.StrokeThickness = 1
        myPath.Fill = Brushes.DimGray

        ' Two ticks, from y 15 to 19, stand at the bed corners x 40 and 60. The arrowed line
        ' between them, at y 16, runs from 41 to 59 so it stays just inside the ticks.
        X1 = XCanvasCh(40)
        Y1 = YCanvasCh(15)
        X2 = X1
        Y2 = YCanvasCh(19)
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        X1 = XCanvasCh(60)
        Y1 = YCanvasCh(15)
        X2 = X1
        Y2 = YCanvasCh(19)
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        X1 = XCanvasCh(41)
        Y1 = YCanvasCh(16)
        X2 = XCanvasCh(59)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DrawLineArrow(X1, X2, Y1, Y2)
        DrawLineArrow(X2, X1, Y2, Y1)

        myPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(myPath)


        txtLabel = New Label
        txtLabel.Content = "Bottom Width"
        txtLabel.Foreground = Brushes.DimGray
        txtLabel.FontFamily = New FontFamily("Arial")
        txtLabel.FontSize = 12

        txtLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizeCh = txtLabel.DesiredSize
        X1 = XCanvasCh(50)
        Y1 = YCanvasCh(15.5)
        ' Subtracting half the measured width centres the label on x 50, midway between the ticks.
        Canvas.SetLeft(txtLabel, X1 - 0.5 * sizeCh.Width)
        Canvas.SetTop(txtLabel, Y1 - 0 * sizeCh.Height)
        CanvasCh.Children.Add(txtLabel)

        'draw left diagonal dimension
        myPath = New System.Windows.Shapes.Path
        sData = ""
        myPath.Stroke = Brushes.DimGray
        myPath.StrokeThickness = 1
        ' The left slope triangle has a vertical leg from y 36 to 30 at x 28 and a horizontal leg
        ' from x 28 to 32. The right triangle mirrors it: x 68 to 72 at y 30, then up to y 36.
        ' Both are added to one path.
        X1 = XCanvasCh(28)
        Y1 = YCanvasCh(36)
        X2 = X1
        Y2 = YCanvasCh(30)
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(32)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        'draw right diagonal dimension
        X1 = XCanvasCh(68)
        Y1 = YCanvasCh(30)
        X2 = XCanvasCh(72)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(72)
        Y2 = YCanvasCh(36)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        myPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(myPath)

        ' These three arrays are parallel, and the loop runs to UBound(xcoord), so all three must
        ' keep the same length. The "1" labels sit beside the vertical legs and the "Z" labels sit
        ' below the horizontal legs of the slope triangles.
        Dim xcoord() As Single = {20, 27, 30, 73, 70, 79}
        Dim ycoord() As Single = {35, 33, 28.25, 33, 28.25, 35}
        Dim amt() As String = {"Left", "1", "Z", "1", "Z", "Right"}

        For X = 0 To UBound(xcoord)
            txtLabel = New Label
            txtLabel.Content = amt(X)
            txtLabel.Foreground = Brushes.DimGray
            txtLabel.FontFamily = New FontFamily("Arial")
            txtLabel.FontSize = 12

            txtLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sizeCh = txtLabel.DesiredSize
            Canvas.SetTop(txtLabel, YCanvasCh(ycoord(X)) - 0.5 * sizeCh.Height)
            Canvas.SetLeft(txtLabel, XCanvasCh(xcoord(X)) - 0.5 * sizeCh.Width)
            CanvasCh.Children.Add(txtLabel)
        Next X

        ' hs and vs repeat the six outline vertices, so a dot is drawn on each corner of the
        ' channel shape.
        Dim hs() As Single = {10, 20, 40, 60, 80, 90}
        Dim vs() As Single = {50, 50, 20, 20, 50, 50}
        ' A new Ellipse is created after each Add because one WPF element cannot be added to a
        ' panel's children twice.
        Dim el As New Ellipse

        For X = 0 To UBound(hs)
            el.Stroke = Brushes.DarkRed
            el.StrokeThickness = 1
            el.Fill = Brushes.DarkRed
            ' The dot's diameter is the value XCanvasCh returns for 1, and its width is set equal
            ' to its height so the dot is a circle.
            el.Height = XCanvasCh(1)
            el.Width = el.Height
            X1 = XCanvasCh(hs(X))
            Y1 = YCanvasCh(vs(X))
            Canvas.SetLeft(el, X1 - 0.5 * el.Width)
            Canvas.SetTop(el, Y1 - 0.5 * el.Height)
            CanvasCh.Children.Add(el)
            el = New Ellipse
        Next X

        txtLabel = New Label
        txtLabel.Content = "Trapezoidal"
        txtLabel.Foreground = Brushes.DimGray
        txtLabel.FontFamily = New FontFamily("Arial Bold")
        txtLabel.FontSize = 24

        txtLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizeCh = txtLabel.DesiredSize
        ' The title's bottom edge is placed at y 3, above the italic caption centred on y 2.
        X1 = XCanvasCh(50)
        Y1 = YCanvasCh(3)
        Canvas.SetLeft(txtLabel, X1 - 0.5 * sizeCh.Width)
        Canvas.SetTop(txtLabel, Y1 - 1 * sizeCh.Height)
        CanvasCh.Children.Add(txtLabel)

        txtLabel = New Label
        txtLabel.Content = "Looking upstream"
        txtLabel.Foreground = Brushes.DimGray
        txtLabel.FontFamily = New FontFamily("Arial Italic")
        txtLabel.FontSize = 10

        txtLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizeCh = txtLabel.DesiredSize
        X1 = XCanvasCh(50)
        Y1 = YCanvasCh(2)
        Canvas.SetLeft(txtLabel, X1 - 0.5 * sizeCh.Width)
        Canvas.SetTop(txtLabel, Y1 - 0.5 * sizeCh.Height)
        CanvasCh.Children.Add(txtLabel)

    End Sub

End Class
