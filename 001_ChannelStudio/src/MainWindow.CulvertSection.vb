' Draws an annotated sketch of a culvert cross-section and its channel on CanvasCh, and refreshes
' the rating plot before it is drawn. CuShape(SecNo) picks the outline: 0 gives a ring from two
' concentric circles, 1 a wall from two nested rectangles, and 2 or 3 an arch from two nested
' ellipses whose lower half a white rectangle hides. Shapes are added in painting order, so later
' children cover earlier ones. The shape branch must run first because it leaves the opening's
' canvas width and height in W and H, and the rise and span dimensions use them. Every line is
' written as a path mini-language string in sData from the coordinate fields X1, Y1, X2 and Y2,
' none of which this routine declares, and then turned into geometry with Geometry.Parse.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization


Partial Public Class MainWindow
    Inherits Window

#Region "Draw Rating Cruves"

    ''' <summary>
    ''' Calls CalcBaseCurve only while HydModified is set, so PlotCulvBaseRatingQ then plots from
    ''' current hydraulic data. The w and h arguments pass through to the plotter unchanged.
    ''' </summary>
    Sub CulvDrawCh(w As Single, h As Single)
        If HydModified Then CalcBaseCurve()
        PlotCulvBaseRatingQ(w, h)

    End Sub

    ''' <summary>
    ''' Rebuilds the whole sketch on every call. The figure is fixed: only the culvert outline, the
    ''' rise and span positions and the title text depend on CuShape(SecNo). The routine draws no
    ''' entered dimension values.
    ''' </summary>
    Private Sub PlotCulvSecDiagram()

        Dim Diameter As Double = 12
        Dim W As Double
        Dim H As Double
        Dim R As Single
        Dim path As New Path


        ' Clearing every child first keeps repeated calls from stacking a new sketch on top of the
        ' old one.
        CanvasCh.Children.Clear()

        ' These extents are set before the first XCanvasCh or YCanvasCh call below. Every literal
        ' coordinate in this routine lies inside them: 0 to 100 across and 0 to 65 down, with 50
        ' as the horizontal centre.
        xMaxS = 100
        xMinS = 0
        yMaxS = 65
        yMinS = 0

        ' Both are created up front because the arch branch styles this first Ellipse instance
        ' directly instead of making a new one.
        Dim myEllipse As New Ellipse
        Dim myRectangle As New Rectangle

        ' Each branch draws an outer gray shape and then a smaller WhiteSmoke shape centred on the
        ' same point, so only a gray rim shows as the wall. Each branch also leaves the opening's
        ' size in W and H for the dimension lines further down.
        Select Case CuShape(SecNo)

            Case 0 'Circle
                myEllipse = New Ellipse

                myEllipse.Stroke = Brushes.DarkSlateGray
                myEllipse.StrokeThickness = 1

                myEllipse.Fill = Brushes.Gray
                ' The circle takes both its height and its width from XCanvasCh, so the two sides
                ' match and it stays round. The box below also takes its height from XCanvasCh.
                myEllipse.Height = XCanvasCh(16)
                myEllipse.Width = myEllipse.Height

                X1 = XCanvasCh(50)
                Y1 = YCanvasCh(25)
                ' SetLeft and SetTop place the top-left corner, so half the width and half the
                ' height are subtracted to centre the shape on (X1, Y1).
                Canvas.SetLeft(myEllipse, (X1 - 0.5 * myEllipse.Width))
                Canvas.SetTop(myEllipse, (Y1 - 0.5 * myEllipse.Height))
                CanvasCh.Children.Add(myEllipse)


                myEllipse = New Ellipse

                myEllipse.Stroke = Brushes.DarkSlateGray
                myEllipse.StrokeThickness = 1

                myEllipse.Fill = Brushes.WhiteSmoke
                myEllipse.Height = XCanvasCh(14)
                myEllipse.Width = myEllipse.Height
                X1 = XCanvasCh(50)
                Y1 = YCanvasCh(25)
                Canvas.SetLeft(myEllipse, (X1 - 0.5 * myEllipse.Width))
                Canvas.SetTop(myEllipse, (Y1 - 0.5 * myEllipse.Height))
                CanvasCh.Children.Add(myEllipse)
                ' W and H come from the inner ellipse, so the dimension lines measure the opening
                ' rather than the outer wall.
                W = myEllipse.Width
                H = myEllipse.Height

            Case 1 'Box
                myRectangle = New Rectangle

                myRectangle.Stroke = Brushes.DarkSlateGray
                myRectangle.StrokeThickness = 1

                myRectangle.Fill = Brushes.Gray
                myRectangle.Height = XCanvasCh(16)
                myRectangle.Width = XCanvasCh(24)
                X1 = XCanvasCh(50)
                Y1 = YCanvasCh(25)
                Canvas.SetLeft(myRectangle, (X1 - 0.5 * myRectangle.Width))
                Canvas.SetTop(myRectangle, (Y1 - 0.5 * myRectangle.Height))
                CanvasCh.Children.Add(myRectangle)

                myRectangle = New Rectangle


                myRectangle.Stroke = Brushes.DarkSlateGray
                myRectangle.StrokeThickness = 1

                myRectangle.Fill = Brushes.WhiteSmoke
                myRectangle.Height = XCanvasCh(14)
                myRectangle.Width = XCanvasCh(22)
                X1 = XCanvasCh(50)
                Y1 = YCanvasCh(25)
                Canvas.SetLeft(myRectangle, (X1 - 0.5 * myRectangle.Width))
                Canvas.SetTop(myRectangle, (Y1 - 0.5 * myRectangle.Height))
                CanvasCh.Children.Add(myRectangle)
                ' Inner rectangle sizes of 22 by 14 against the outer 24 by 16 leave a thin rim. W
                ' and H take the inner size.
                W = myRectangle.Width
                H = myRectangle.Height

            ' Cases 2 and 3 share the arch drawing, and case 3 adds one olive overlay further
            ' down. Both ellipses are centred at 20 rather than the 25 used for the other shapes.
            Case 2, 3 'BoxArch
                myEllipse.Stroke = Brushes.DarkSlateGray
                myEllipse.StrokeThickness = 1
                myEllipse.Fill = Brushes.Gray
                myEllipse.Height = XCanvasCh(20)
                myEllipse.Width = XCanvasCh(30)
                X1 = XCanvasCh(50)
                Y1 = YCanvasCh(20)
                Canvas.SetLeft(myEllipse, (X1 - 0.5 * myEllipse.Width))
                Canvas.SetTop(myEllipse, (Y1 - 0.5 * myEllipse.Height))
                CanvasCh.Children.Add(myEllipse)
                ' Here W holds the outer ellipse width, and the band and end strokes below use
                ' this value. Both W and H are reassigned from the inner ellipse at the end of
                ' this case.
                W = myEllipse.Width
                H = myEllipse.Height * 0.5


                myEllipse = New Ellipse
                myEllipse.Stroke = Brushes.DarkSlateGray
                myEllipse.StrokeThickness = 1
                myEllipse.Fill = Brushes.WhiteSmoke
                myEllipse.Height = XCanvasCh(18)
                myEllipse.Width = XCanvasCh(28)
                X1 = XCanvasCh(50)
                Y1 = YCanvasCh(20)
                Canvas.SetLeft(myEllipse, (X1 - 0.5 * myEllipse.Width))
                Canvas.SetTop(myEllipse, (Y1 - 0.5 * myEllipse.Height))
                CanvasCh.Children.Add(myEllipse)

                'erase second part of ellipse leaving an arch
                myRectangle = New Rectangle    'white box to hide a portion of the shape  
                ' The mask's top edge sits on the ellipse centre Y1. Its height is 0.6 of the
                ' inner ellipse, more than the half below the centre, and its width is 1.1 times
                ' the inner ellipse, so it reaches past both sides. A zero stroke thickness means
                ' no outline shows. It has to be added after both ellipses so that it paints over
                ' them.
                myRectangle.Stroke = Brushes.White
                myRectangle.StrokeThickness = 0
                myRectangle.Fill = Brushes.White
                myRectangle.Height = myEllipse.Height * 0.6
                myRectangle.Width = myEllipse.Width * 1.1
                X1 = XCanvasCh(50)
                Y1 = YCanvasCh(20)
                Canvas.SetLeft(myRectangle, (X1 - 0.5 * myRectangle.Width))
                Canvas.SetTop(myRectangle, (Y1))
                CanvasCh.Children.Add(myRectangle)

                ' A closed gray band runs between 20 and 18.5, from x 50.1 minus half the outer
                ' width to 49.95 plus half of it. It is written as M followed by four L segments
                ' that return to the start, so the fill covers a rectangle.
                path = New Path
                sData = ""
                path.Stroke = Brushes.DarkSlateGray
                path.StrokeThickness = 1
                path.Fill = Brushes.Gray
                X1 = XCanvasCh(50.1) - 0.5 * W
                Y1 = YCanvasCh(20)
                X2 = X1
                Y2 = YCanvasCh(20 - 1.5)
                ' InvariantCulture keeps the decimal separator a period. Under a locale that
                ' writes decimal commas, the comma between x and y in the path string would be
                ' ambiguous, and Geometry.Parse would misread or reject it.
                sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                X2 = XCanvasCh(49.95) + 0.5 * W
                sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Y2 = YCanvasCh(20)
                sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                X2 = XCanvasCh(50.1) - 0.5 * W
                sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                path.Data = Geometry.Parse(sData)
                CanvasCh.Children.Add(path)

                ' Two short gray strokes, 1.5 thick, lie along y 20 at each end of the band. The
                ' left one runs from 50.1 to 51.05 and the right one from 49 to 49.9, each offset
                ' by half of W.
                path = New Path
                sData = ""
                path.Stroke = Brushes.Gray
                path.StrokeThickness = 1.5
                X1 = XCanvasCh(50.1) - 0.5 * W
                Y1 = YCanvasCh(20)
                X2 = XCanvasCh(51.05) - 0.5 * W
                Y2 = Y1
                sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                X1 = XCanvasCh(49) + 0.5 * W
                Y1 = YCanvasCh(20)
                X2 = XCanvasCh(49.9) + 0.5 * W
                Y2 = Y1
                sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                path.Data = Geometry.Parse(sData)
                CanvasCh.Children.Add(path)

                'erase bottom lines 
                If CuShape(SecNo) = 3 Then
                    ' Only for shape 3, an olive box with a green outline covers the band from 51
                    ' minus half of W to 49 plus half of W. Just the gray ends of the band stay
                    ' visible.
                    path = New Path
                    sData = ""
                    path.Stroke = Brushes.Green
                    path.Fill = Brushes.Olive
                    path.StrokeThickness = 1
                    X1 = XCanvasCh(51) - 0.5 * W
                    Y1 = YCanvasCh(20)
                    X2 = X1
                    Y2 = YCanvasCh(20 - 1.5)
                    sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    X2 = XCanvasCh(49) + 0.5 * W
                    sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    Y2 = YCanvasCh(20)
                    sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    X2 = XCanvasCh(51) - 0.5 * W
                    sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    path.Data = Geometry.Parse(sData)
                    CanvasCh.Children.Add(path)
                End If
                ' Final W and H for the arch are the inner ellipse's width and half its height,
                ' which is the part above the centre that the mask leaves.
                W = myEllipse.Width
                H = myEllipse.Height * 0.5

        End Select

        'orifice
        path = New Path
        ' The horizontal HGLBrush line is 3 thick at y 25. For the arch it spans 0.46 of W each
        ' side of the centre, which is narrower than the opening. For the circle and box its ends
        ' start at 50.2 and 49.8 instead of 50, just inside each side.
        sData = ""
        path.Stroke = HGLBrush
        path.StrokeThickness = 3
        Select Case CuShape(SecNo)
            Case 2, 3
                X1 = XCanvasCh(50) - 0.46 * W
                X2 = XCanvasCh(50) + 0.46 * W
            Case Else
                X1 = XCanvasCh(50.2) - 0.5 * W
                X2 = XCanvasCh(50 - 0.2) + 0.5 * W
        End Select
        Y1 = YCanvasCh(25 - 0)
        Y2 = Y1
        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path)
        'erase 
        path = New Path
        ' DrawLineArrow takes both x values first and then both y values. Here it gets a vertical
        ' run on the centre line at x 50, from 26.25 to 36.
        sData = ""
        path.Stroke = HGLBrush
        path.StrokeThickness = 4
        path.Fill = HGLBrush
        X1 = XCanvasCh(50)
        Y1 = YCanvasCh(26.25)
        X2 = X1
        Y2 = YCanvasCh(36)

        Call DrawLineArrow(X1, X2, Y1, Y2)

        path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path)


        ' Two shorter strokes sit under the line at 25: one at 24 running from 46 to 54, and a
        ' narrower one at 23 running from 48 to 52.
        path = New Path
        sData = ""
        path.Stroke = HGLBrush
        path.StrokeThickness = 1
        X1 = XCanvasCh(46)
        Y1 = YCanvasCh(24)
        X2 = XCanvasCh(54)
        Y2 = Y1
        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X1 = XCanvasCh(48)
        Y1 = YCanvasCh(23)
        X2 = XCanvasCh(52)
        Y2 = Y1
        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path)


        'Rise 
        Select Case CuShape(SecNo)
            Case 2, 3
                R = 26.5
            Case Else
                R = 25
        End Select
        path = New Path
        sData = ""
        path.Stroke = Brushes.DimGray
        path.StrokeThickness = 1
        path.Fill = Brushes.DimGray
        'top
        X1 = XCanvasCh(48) - 0.5 * W
        Y1 = YCanvasCh(R) + 0.5 * H
        X2 = XCanvasCh(44) - 0.5 * W
        Y2 = Y1

        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        'bottom
        Y1 = YCanvasCh(R) - 0.5 * H
        Y2 = Y1
        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        'dimension line
        Y1 = YCanvasCh(R - 1) - 0.5 * H
        Y2 = YCanvasCh(R + 1) + 0.5 * H
        X1 = XCanvasCh(45) - 0.5 * W
        X2 = X1
        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        Call DrawLineArrow(X1, X2, Y1, Y2)
        Call DrawLineArrow(X2, X1, Y2, Y1)

        path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path)
        'label
        Dim myLabel As New Label
        myLabel.Content = "Rise"
        myLabel.Foreground = Brushes.DimGray
        Dim fontFamily = New FontFamily("Arial")
        myLabel.FontFamily = fontFamily
        myLabel.FontSize = 12

        myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))   ' need to measure the label in order to get the corect size of the label= DesiredSize
        Dim size As Size = myLabel.DesiredSize
        ' The label's centre point is (43.5 minus half of W, R), just left of the dimension line.
        X1 = XCanvasCh(43.5) - 0.5 * W
        Y1 = YCanvasCh(R)
        ' Rotating by -90 about half the measured width and height turns the text about its own
        ' centre. The centring from SetLeft and SetTop therefore still holds, because
        ' RenderTransform does not change layout.
        Dim rTransform As New RotateTransform(-90, 0.5 * size.Width, 0.5 * size.Height)
        myLabel.RenderTransform = rTransform
        Canvas.SetLeft(myLabel, (X1 - 0.5 * size.Width))
        Canvas.SetTop(myLabel, (Y1 - 0.5 * size.Height))
        CanvasCh.Children.Add(myLabel)


        ' The span dimension uses vertical extension lines at 50 minus and 50 plus half of W,
        ' running from 22 to 18 with half of H added. A horizontal line at 19 starts from 51 and
        ' 49 instead of 50, so it stays just inside the edges, and it gets arrows both ways.
        path = New Path
        sData = ""
        path.Stroke = Brushes.DimGray
        path.StrokeThickness = 1
        path.Fill = Brushes.DimGray
        'top

        X1 = XCanvasCh(50) - 0.5 * W
        Y1 = YCanvasCh(22) + 0.5 * H
        X2 = X1
        Y2 = YCanvasCh(18) + 0.5 * H
        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)


        X1 = XCanvasCh(50) + 0.5 * W
        X2 = X1

        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)


        Y1 = YCanvasCh(19) + 0.5 * H
        Y2 = Y1

        X1 = XCanvasCh(51) - 0.5 * W
        X2 = XCanvasCh(49) + 0.5 * W
        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        Call DrawLineArrow(X1, X2, Y1, Y2)
        Call DrawLineArrow(X2, X1, Y2, Y1)

        path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path)
        'label
        myLabel = New Label
        myLabel.Content = "Span"
        myLabel.Foreground = Brushes.DimGray
        fontFamily = New FontFamily("Arial")
        myLabel.FontFamily = fontFamily
        myLabel.FontSize = 12

        myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))   ' need to measure the label in order to get the corect size of the label= DesiredSize
        size = myLabel.DesiredSize
        ' The label is centred horizontally at 50 with its top edge on the span line. Multiplying
        ' the height by 0 leaves Y1 as the top.
        X1 = XCanvasCh(50)
        Y1 = YCanvasCh(19) + 0.5 * H

        Canvas.SetLeft(myLabel, (X1 - 0.5 * size.Width))
        Canvas.SetTop(myLabel, (Y1 + 0 * size.Height))
        CanvasCh.Children.Add(myLabel)


        'profile
        path = New Path
        sData = ""
        path.Stroke = Brushes.Green
        path.StrokeThickness = 3

        X1 = XCanvasCh(10)
        Y1 = YCanvasCh(55)
        X2 = XCanvasCh(30)
        Y2 = Y1

        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        Y2 = YCanvasCh(49)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(70)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y2 = YCanvasCh(55)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(90)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path)

        'erase
        path = New Path
        sData = ""
        path.Stroke = HGLBrush
        path.StrokeThickness = 3

        ' An HGLBrush line at 55 runs from 31 to 69, across the gap between the profile's two
        ' steps and one position inside each.
        X1 = XCanvasCh(31)
        Y1 = YCanvasCh(55)
        X2 = XCanvasCh(69)
        Y2 = Y1

        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path)

        'erase 
        path = New Path
        sData = ""
        path.Stroke = HGLBrush
        path.StrokeThickness = 4
        path.Fill = HGLBrush
        ' The same arrow call pattern as above, on x 50 from 56.25 to 60.
        X1 = XCanvasCh(50)
        Y1 = YCanvasCh(56.25)
        X2 = X1
        Y2 = YCanvasCh(60)

        Call DrawLineArrow(X1, X2, Y1, Y2)

        path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path)

        ' Two stacked strokes sit below the line at 55: one at 54 from 45 to 55, and one at 53
        ' from 48 to 52.
        path = New Path
        sData = ""
        path.Stroke = HGLBrush
        path.StrokeThickness = 1
        X1 = XCanvasCh(45)
        Y1 = YCanvasCh(54)
        X2 = XCanvasCh(55)
        Y2 = Y1
        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X1 = XCanvasCh(48)
        Y1 = YCanvasCh(53)
        X2 = XCanvasCh(52)
        Y2 = Y1
        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path)


        'bottom
        path = New Path
        ' Extension lines at 30 and 70, the x positions of the profile's steps, run from 48 to 44.
        ' The width line at 45 runs from 31 to 69 with arrows at both ends.
        sData = ""
        path.Stroke = Brushes.DimGray
        path.StrokeThickness = 1
        path.Fill = Brushes.DimGray
        X1 = XCanvasCh(30)
        Y1 = YCanvasCh(48)
        X2 = X1
        Y2 = YCanvasCh(44)

        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X1 = XCanvasCh(70)
        X2 = X1
        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y1 = YCanvasCh(45)
        Y2 = Y1
        X1 = XCanvasCh(31)
        X2 = XCanvasCh(69)
        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Call DrawLineArrow(X1, X2, Y1, Y2)
        Call DrawLineArrow(X2, X1, Y2, Y1)

        path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path)


        myLabel = New Label
        myLabel.Content = "Varies - Top Width of Channel"
        myLabel.Foreground = Brushes.DimGray
        fontFamily = New FontFamily("Arial")
        myLabel.FontFamily = fontFamily
        myLabel.FontSize = 12


        myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))   ' need to measure the label in order to get the corect size of the label= DesiredSize
        size = myLabel.DesiredSize
        ' The label is centred at 50 with its top edge on the width line at 45.
        X1 = XCanvasCh(50)
        Y1 = YCanvasCh(45)

        Canvas.SetLeft(myLabel, (X1 - 0.5 * size.Width))
        Canvas.SetTop(myLabel, (Y1 + 0 * size.Height))
        CanvasCh.Children.Add(myLabel)


        'top elevation
        path = New Path
        sData = ""
        path.Stroke = Brushes.DimGray
        path.StrokeThickness = 1
        path.Fill = Brushes.DimGray

        ' A leader at 49, the level of the profile's middle segment, runs from 71 to 75 with one
        ' arrow call.
        X1 = XCanvasCh(71)
        Y1 = YCanvasCh(49)
        X2 = XCanvasCh(75)
        Y2 = Y1

        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Call DrawLineArrow(X1, X2, Y1, Y2)
        path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path)

        myLabel = New Label
        myLabel.Content = "Top Elevation"
        myLabel.Foreground = Brushes.DimGray
        fontFamily = New FontFamily("Arial")
        myLabel.FontFamily = fontFamily
        myLabel.FontSize = 12

        myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))   ' need to measure the label in order to get the corect size of the label= DesiredSize
        size = myLabel.DesiredSize
        ' The label's left edge starts at 76, and subtracting half the measured height centres it
        ' on 49.
        X1 = XCanvasCh(76)
        Y1 = YCanvasCh(49)

        Canvas.SetLeft(myLabel, (X1 + 0 * size.Width))
        Canvas.SetTop(myLabel, (Y1 - 0.5 * size.Height))
        CanvasCh.Children.Add(myLabel)

        'X and-Y
        path = New Path

        ' Here sData is assigned with = instead of being appended, so whatever text the previous
        ' path left in it is dropped.
        path.Stroke = Brushes.DimGray
        path.StrokeThickness = 1
        path.Fill = Brushes.DimGray

        ' A vertical tick at 50 runs from 40 to 36. An arrow then goes at 38 from 50.5 to 54.
        X1 = XCanvasCh(50)
        Y1 = YCanvasCh(40)
        X2 = X1
        Y2 = YCanvasCh(36)
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)


        X1 = XCanvasCh(50.5)
        Y1 = YCanvasCh(38)
        X2 = XCanvasCh(54)
        Y2 = Y1
        sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Call DrawLineArrow(X1, X2, Y1, Y2)

        path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path)

        myLabel = New Label
        myLabel.Content = "Centerline Sta"
        myLabel.Foreground = Brushes.DimGray
        fontFamily = New FontFamily("Arial")
        myLabel.FontFamily = fontFamily
        myLabel.FontSize = 12

        myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))   ' need to measure the label in order to get the corect size of the label= DesiredSize
        size = myLabel.DesiredSize
        ' The label is anchored to the arrow's end point by copying X2 and Y2, so moving the arrow
        ' moves the label with it.
        X1 = X2
        Y1 = Y2

        Canvas.SetLeft(myLabel, (X1 + 0 * size.Width))
        Canvas.SetTop(myLabel, (Y1 - 0.5 * size.Height))
        CanvasCh.Children.Add(myLabel)

        'channel labels
        myLabel = New Label
        ' The title joins the text from GetCulvShape for the current shape with " Section", in
        ' bold 24-point Arial.
        myLabel.Content = GetCulvShape(CuShape(SecNo)) & " Section"
        myLabel.Foreground = Brushes.DimGray
        fontFamily = New FontFamily("Arial Bold")
        myLabel.FontFamily = fontFamily
        myLabel.FontSize = 24

        myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))   ' need to measure the label in order to get the corect size of the label= DesiredSize
        size = myLabel.DesiredSize
        X1 = XCanvasCh(2)
        Y1 = YCanvasCh(2)

        Canvas.SetLeft(myLabel, (X1 - 0 * size.Width))
        ' Subtracting the full measured height puts the title's bottom edge on YCanvasCh(2), with
        ' its left edge at XCanvasCh(2).
        Canvas.SetTop(myLabel, (Y1 - 1 * size.Height))
        CanvasCh.Children.Add(myLabel)

    End Sub


#End Region


End Class


 
