Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Math
Imports System.IO
Imports System.Globalization
Imports C1.WPF.FlexGrid
Imports System.Windows.Threading
Imports Microsoft.Win32

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Finds the bed elevation at the left and right abutment stations of section SNo by linear
    ''' interpolation between the two section points that straddle each station, and stores the
    ''' results in ABL3DElev and ABR3DElev. X1, Y1, Y2, Dx and Dy are not declared here, so their
    ''' values stay set after the call and are overwritten again by the legend routines below.
    ''' </summary>
    Private Sub GetBrAbutElev3D(ByVal SNo As Integer)

        Dim X As Single = 0.0F
        Dim Y As Single = 0.0F
        Dim Elev As Single = 0.0F
        ' A result above this elevation is treated as off the section, and 0 is recorded instead.
        Dim o As Single = LCrdEl(SNo)  'Max Elevation
        ' Y2 is reset so that a section with no point past the left abutment records 0.
        Y2 = 0.0R

        ' Points are scanned in index order, so the section points are expected to be stored in
        ' increasing station order for the first crossing found to be the right one.
        For i = 1 To MaxSecPts
            ' A point whose station and elevation are both zero or negative is skipped as an empty
            ' slot.
            If StaEl(i, 0, SNo) > 0 Or StaEl(i, 1, SNo) > 0 Then
                'search for first section point with station > ab
                If StaEl(i, 0, SNo) > StaAbL(SNo) And i > 1 Then
                    'found
                    If StaEl(i - 1, 0, SNo) <= StaAbL(SNo) Then
                        ' Since the current station is greater than the abutment station and the
                        ' previous one is not, Dx is always above zero here, so the division below
                        ' cannot be by zero.
                        Dy = StaEl(i - 1, 1, SNo) - StaEl(i, 1, SNo)
                        Dx = Abs(StaEl(i, 0, SNo) - StaEl(i - 1, 0, SNo))
                        ' This is the distance from the abutment back to the current point, scaled
                        ' by the slope. For example, previous point (10, 100), current point (20,
                        ' 90) and abutment at 15 give Dy = 10, Dx = 10 and 5 * 10 / 10 = 5, so Y =
                        ' 90 + 5 = 95.
                        Elev = StaEl(i, 0, SNo) - StaAbL(SNo)
                        Elev = CType(Elev * Dy / Dx, Single)
                        Y = StaEl(i, 1, SNo) + Elev
                        If Y > o Then Y2 = 0.0R Else Y2 = Y
                        Exit For
                    Else
                        ' The previous point also lies beyond the abutment station, for example
                        ' when the abutment falls before point 2 or the previous slot is empty, so
                        ' the current point's elevation is used without interpolation.
                        Y = StaEl(i, 1, SNo)
                        Y2 = CDbl(Y)
                        Exit For
                    End If
                End If
            End If
        Next i
        ' This stays 0 when no point lies past the left abutment station or when the interpolated
        ' elevation exceeds the maximum.
        ABL3DElev(SNo) = CType(Y2, Single)

        X = 0.0F
        Y = 0.0F
        X1 = 0.0
        Y1 = 0.0R
        ' The right abutment uses the same scan as the left one, but against StaAbR.
        For i = 1 To MaxSecPts
            If StaEl(i, 0, SNo) > 0 Or StaEl(i, 1, SNo) > 0 Then
                'search for first section point with station > abR
                If StaEl(i, 0, SNo) > StaAbR(SNo) And i > 1 Then
                    'found
                    If StaEl(i - 1, 0, SNo) <= StaAbR(SNo) Then
                        Dy = StaEl(i - 1, 1, SNo) - StaEl(i, 1, SNo)
                        Dx = Abs(StaEl(i, 0, SNo) - StaEl(i - 1, 0, SNo))
                        Elev = StaEl(i, 0, SNo) - StaAbR(SNo)
                        Elev = CType(Elev * Dy / Dx, Single)
                        Y = StaEl(i, 1, SNo) + Elev
                        ' When Y is above the maximum, the empty branch leaves Y1 at the 0 set
                        ' above, which matches the left side's behaviour.
                        If Y > o Then
                        Else : Y1 = CDbl(Y)
                        End If
                        Exit For
                    Else
                        Y = StaEl(i, 1, SNo)
                        Y1 = CDbl(Y)
                        Exit For
                    End If
                End If
            End If
        Next i
        ' This stays 0 when no point lies past the right abutment station or when the interpolated
        ' elevation exceeds the maximum.
        ABR3DElev(SNo) = CType(Y1, Single)

    End Sub
    ''' <summary>
    ''' Builds the plan-view legend as a single row along the bottom of CanvasPl. Each entry is a
    ''' label followed by a short sample line. X1 is the running cursor, and each entry advances it
    ''' by the label width plus the line length, so the entries never overlap and their order here
    ''' is their order on screen.
    ''' </summary>
    Private Sub PlotLegendPlan()
        Dim aPath As System.Windows.Shapes.Path
        Dim cLabel As New Label


        X1 = 10
        ' The row sits 15 units above the canvas bottom. Labels are centred vertically on this y,
        ' and the sample lines are drawn along it.
        Y1 = CanvasPl.Height - 15

        If ShowChannelPl = True Then
            cLabel = New Label With {
                .Content = "Overbank Sta ",
                .Foreground = Brushes.Black,
                .FontFamily = New FontFamily("Arial"),
                .FontSize = DefaultFontSize}
            ' Measuring with infinite space returns the label's natural unclipped size before it
            ' is placed, which is needed to centre it and to know where its sample line starts.
            cLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim cSize As Size = cLabel.DesiredSize
            Canvas.SetLeft(cLabel, X1)
            Canvas.SetTop(cLabel, Y1 - cSize.Height * 0.5)
            CanvasPl.Children.Add(cLabel)

            aPath = New System.Windows.Shapes.Path
            aPath.Stroke = Brushes.DarkGreen
            aPath.Opacity = 0.5
            aPath.StrokeThickness = 2
            X1 = X1 + cSize.Width
            ' Each sample line is 4.5% of the canvas width, so on an 800-wide canvas it is 36
            ' units long.
            X2 = X1 + (CanvasPl.Width * 0.045)
            ' The path is built in WPF path markup ("M x,y L x,y"). InvariantCulture keeps the
            ' decimal point as a period so that Geometry.Parse reads it correctly under any
            ' locale.
            sData = String.Format(CultureInfo.InvariantCulture, " M {0},{1}", X1, Y1)
            Y2 = Y1
            sData = sData & String.Format(CultureInfo.InvariantCulture, " L {0},{1}", X2, Y2)
            aPath.Data = Geometry.Parse(sData)
            CanvasPl.Children.Add(aPath)
            ' Moving the cursor to the line's end makes the next label start directly after this
            ' sample.
            X1 = X2

            cLabel = New Label With {
                .Content = "Centerline ",
                .Foreground = Brushes.Black,
                .FontFamily = New FontFamily("Arial"),
                .FontSize = DefaultFontSize}
            cLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            cSize = cLabel.DesiredSize
            Canvas.SetLeft(cLabel, X1)
            Canvas.SetTop(cLabel, Y1 - cSize.Height * 0.5)
            CanvasPl.Children.Add(cLabel)

            aPath = New System.Windows.Shapes.Path
            aPath.Stroke = ReachColor
            aPath.Opacity = 0.8
            aPath.StrokeThickness = 4
            X1 = X1 + cSize.Width
            X2 = X1 + CanvasPl.Width * 0.045
            sData = String.Format(CultureInfo.InvariantCulture, " M {0},{1}", X1, Y1)
            Y2 = Y1
            sData = sData & String.Format(CultureInfo.InvariantCulture, " L {0},{1}", X2, Y2)
            aPath.Data = Geometry.Parse(sData)
            CanvasPl.Children.Add(aPath)
            X1 = X2

        End If

        ' The Blocked Obstruction entry is added at most once. It appears when any channel section
        ' in the displayed range has a flagged ineffective area on either bank with both of its
        ' stations above zero. Exit For stops the loop after the first match.
        For i = StartSec3D To EndSec3D
            If SectionType(i) = "Channel" And ((StaInEffL(0, i) > 0 And StaInEffL(1, i) > 0 And InEffLB(i) = True) Or
       (StaInEffR(0, i) > 0 And StaInEffR(1, i) > 0 And InEffRB(i) = True)) Then
                cLabel = New Label With {
                    .Content = "  Blocked Obstruction ",
                    .Foreground = Brushes.Black,
                    .FontFamily = New FontFamily("Arial"),
                    .FontSize = DefaultFontSize}
                cLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim cSize As Size = cLabel.DesiredSize
                Canvas.SetLeft(cLabel, X1)
                Canvas.SetTop(cLabel, Y1 - cSize.Height * 0.5)
                CanvasPl.Children.Add(cLabel)

                aPath = New System.Windows.Shapes.Path
                aPath.Stroke = AbutBrush
                aPath.Opacity = 1.0
                aPath.StrokeThickness = 5
                X1 = X1 + cSize.Width
                X2 = X1 + CanvasPl.Width * 0.045
                sData = String.Format(CultureInfo.InvariantCulture, " M {0},{1}", X1, Y1)
                Y2 = Y1
                sData = sData & String.Format(CultureInfo.InvariantCulture, " L {0},{1}", X2, Y2)
                aPath.Data = Geometry.Parse(sData)
                CanvasPl.Children.Add(aPath)
                X1 = X2

                Exit For

            End If
        Next i

        ' The water surface entry names the current profile and is shown only when
        ' ResultsAreCurrent is set.
        If ResultsAreCurrent = True Then
            cLabel = New Label With {
                .Content = "  Water Surface, " & ProfileName & " ",
                .Foreground = Brushes.Black,
                .FontFamily = New FontFamily("Arial"),
                .FontSize = DefaultFontSize}
            cLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim cSize As Size = cLabel.DesiredSize
            Canvas.SetLeft(cLabel, X1)
            Canvas.SetTop(cLabel, Y1 - cSize.Height * 0.5)
            CanvasPl.Children.Add(cLabel)

            aPath = New System.Windows.Shapes.Path
            aPath.Stroke = HGLBrush
            aPath.StrokeThickness = 5
            aPath.Opacity = 0.7
            X1 = X1 + cSize.Width
            X2 = X1 + CanvasPl.Width * 0.045
            sData = String.Format(CultureInfo.InvariantCulture, " M {0},{1}", X1, Y1)
            Y2 = Y1
            sData = sData & String.Format(CultureInfo.InvariantCulture, " L {0},{1}", X2, Y2)
            aPath.Data = Geometry.Parse(sData)
            CanvasPl.Children.Add(aPath)
            X1 = X2
        End If
    End Sub
    ''' <summary>
    ''' Builds the legend for the 3D view on Canvas3D, following the same left-to-right cursor
    ''' layout as the plan legend. It adds a fixed "Looking upstream" note on the right side, and it
    ''' chooses entries and styles from the 3D view's check boxes.
    ''' </summary>
    Private Sub PlotLegend3D()
        Dim aPath As System.Windows.Shapes.Path
        Dim cLabel As New Label


        X1 = 10
        Y1 = Canvas3D.Height - 15


        cLabel = New Label With {
            .Content = "Looking upstream",
            .Foreground = Brushes.Black,
            .FontFamily = New FontFamily("Arial Italic"),
            .FontSize = DefaultFontSize}
        cLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim cSize As Size = cLabel.DesiredSize
        ' This note is right-aligned 10 units from the canvas edge and does not use or move the X1
        ' cursor.
        Canvas.SetLeft(cLabel, Canvas3D.Width - cSize.Width - 10)
        Canvas.SetTop(cLabel, Y1 - cSize.Height * 0.5)
        Canvas3D.Children.Add(cLabel)

        ' IsChecked is a nullable Boolean, so an indeterminate (Nothing) state compares as not
        ' True and is treated as unchecked.
        If Check3DOB.IsChecked = True Then
            cLabel = New Label With {
                .Content = "Overbank Sta ",
                .Foreground = Brushes.Black,
                .FontFamily = New FontFamily("Arial"),
                .FontSize = DefaultFontSize}
            cLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            cSize = cLabel.DesiredSize
            Canvas.SetLeft(cLabel, X1)
            Canvas.SetTop(cLabel, Y1 - cSize.Height * 0.5)
            Canvas3D.Children.Add(cLabel)

            aPath = New System.Windows.Shapes.Path

            ' The overbank sample is dark green in colour mode and black otherwise, so that it
            ' matches the colour scheme chosen for the 3D view.
            If Check3DColor.IsChecked = True Then
                aPath.Stroke = Brushes.DarkGreen
            Else
                aPath.Stroke = Brushes.Black
            End If

            aPath.Opacity = 0.5
            aPath.StrokeThickness = 2
            ' The dash pattern comes from LineDashArray, so that the sample looks like the
            ' overbank lines drawn with the same array.
            aPath.StrokeDashArray = LineDashArray
            X1 = X1 + cSize.Width
            X2 = X1 + (Canvas3D.Width * 0.045)
            sData = String.Format(CultureInfo.InvariantCulture, " M {0},{1}", X1, Y1)
            Y2 = Y1
            sData = sData & String.Format(CultureInfo.InvariantCulture, " L {0},{1}", X2, Y2)
            aPath.Data = Geometry.Parse(sData)
            Canvas3D.Children.Add(aPath)
            X1 = X2

        End If

        ' This uses the same one-time test as the plan legend for any channel section in the
        ' displayed range that has a flagged ineffective area.
        For i = StartSec3D To EndSec3D
            If SectionType(i) = "Channel" And ((StaInEffL(0, i) > 0 And StaInEffL(1, i) > 0 And InEffLB(i) = True) Or
        (StaInEffR(0, i) > 0 And StaInEffR(1, i) > 0 And InEffRB(i) = True)) Then
                cLabel = New Label With {
                    .Content = "  Blocked Obstruction ",
                    .Foreground = Brushes.Black,
                    .FontFamily = New FontFamily("Arial"),
                    .FontSize = DefaultFontSize}
                cLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                cSize = cLabel.DesiredSize
                Canvas.SetLeft(cLabel, X1)
                Canvas.SetTop(cLabel, Y1 - cSize.Height * 0.5)
                Canvas3D.Children.Add(cLabel)

                aPath = New System.Windows.Shapes.Path
                aPath.Stroke = AbutBrush
                aPath.Opacity = 1.0
                aPath.StrokeThickness = 5
                X1 = X1 + cSize.Width
                X2 = X1 + Canvas3D.Width * 0.045
                sData = String.Format(CultureInfo.InvariantCulture, " M {0},{1}", X1, Y1)
                Y2 = Y1
                sData = sData & String.Format(CultureInfo.InvariantCulture, " L {0},{1}", X2, Y2)
                aPath.Data = Geometry.Parse(sData)
                Canvas3D.Children.Add(aPath)
                X1 = X2

                Exit For

            End If  ' abutment present
        Next i

        ' Both conditions must hold, so the water surface entry is hidden when the option is
        ' unchecked or when the results are not current.
        If Check3DWS.IsChecked = True And ResultsAreCurrent = True Then
            cLabel = New Label With {
                .Content = "  Water Surface, " & ProfileName & " ",
                .Foreground = Brushes.Black,
                .FontFamily = New FontFamily("Arial"),
                .FontSize = DefaultFontSize}
            cLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            cSize = cLabel.DesiredSize
            Canvas.SetLeft(cLabel, X1)
            Canvas.SetTop(cLabel, Y1 - cSize.Height * 0.5)
            Canvas3D.Children.Add(cLabel)

            aPath = New System.Windows.Shapes.Path
            aPath.Stroke = HGLBrush
            aPath.StrokeThickness = 5
            aPath.Opacity = 0.7
            X1 = X1 + cSize.Width
            X2 = X1 + Canvas3D.Width * 0.045
            sData = String.Format(CultureInfo.InvariantCulture, " M {0},{1}", X1, Y1)
            Y2 = Y1
            sData = sData & String.Format(CultureInfo.InvariantCulture, " L {0},{1}", X2, Y2)
            aPath.Data = Geometry.Parse(sData)
            Canvas3D.Children.Add(aPath)
            X1 = X2
        End If
    End Sub
End Class
