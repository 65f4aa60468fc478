' Draws a scaled cross-section of the underground storage for record Rno onto CanvasUGL, as part
' of the pond design window. DrawUGSection first works out the section's overall width and height
' in feet. Unless IsEditingUGLay is set, it then fits the world extents xMinC..yMaxC to the canvas
' aspect, so feet map to the same pixel count on both axes. Children are added back to front: an
' optional header bar, then the stone encasement with its dimension labels, then one chamber
' outline per row, then the title, summary, disclaimer and Plan/Section text. Manufacturer
' dimensions are read in inches and divided by InchesPerFt, while the other sections treat their
' values as feet. Coordinates and path text pass through the class fields X1, X2, Y1, Y2 and
' sData, which each step overwrites.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes

Partial Public Class PondDesignWindow
    Inherits Window

    ''' <summary>
    ''' Rebuilds the whole drawing on every call from the per-record arrays indexed by Rno. It
    ''' relies on the extents being set before any XCanvasUGL or YCanvasUGL conversion and pixel
    ''' scale factor is used.
    ''' </summary>
    Private Sub DrawUGSection()
        Dim MyLabel As New Label
        Dim MySize As Size

        MySize = New Size(0, 0)
        Dim MyFontSize As Double = 12
        Dim W As Single = 0
        Dim _H As Single = 0
        Dim X0 As Single = 0
        Dim Y0 As Single = 0
        Dim XmSide As Single
        Dim YmSide As Single
        Dim Xm As Single
        Dim Ym As Single
        Dim Rows As Integer = 1

        'clear canvas before new draw
        CanvasUGL.Children.Clear()

        ' Canvas width over height in pixels, used below to pad the extents so shapes keep their
        ' proportions.
        Dim ChartAspect As Single = CanvasUGL.Width / CanvasUGL.Height

        ' Runs after the clear, so a record with no chambers leaves the canvas empty.
        If Nb(Rno) = 0 Then Exit Sub
        If UGByManuf(Rno) Then Rows = UGRows(Rno) Else Rows = Nb(Rno)

        Y0 = 0
        If UGByManuf(Rno) Then
            ' Manufacturer height stacks the stone below, the chamber rise and the stone above,
            ' all in inches, then converts to feet. Taking InchesPerFt as 12, 6 + 30 + 12 inches
            ' gives 4 ft.
            _H = (UGBelow(Rno) + UGRise(Rno) + UGAbove(Rno)) / InchesPerFt
        Else
            If UGEncasement(Rno) Then
                _H = UGEncHt(Rno)
            Else
                _H = UGRise(Rno)
            End If
        End If

        X0 = 0
        If UGByManuf(Rno) Then
            ' Manufacturer width is two side clearances, plus one spacing gap between each pair of
            ' rows, plus every span. With 3 rows, 12-inch sides, 6-inch spacing and 51-inch spans
            ' that is 24 + 12 + 153 = 189 inches, or 15.75 ft at 12 inches per foot.
            W = ((UGSides(Rno) * 2) + (UGSpacing(Rno) * (Rows - 1)) + (UGSpan(Rno) * Rows)) / InchesPerFt
        Else
            If UGEncasement(Rno) Then
                ' Otherwise each row takes one encasement width, or one bare span, so the total is
                ' that width times Rows.
                W = UGEncWidth(Rno) * Rows
            Else
                W = UGSpan(Rno) * Rows
            End If

        End If

        ' Gets the model number for manufacturer sections and -1 otherwise. It runs ahead of the
        ' header bar, which fills with ChamberBrush.
        If UGByManuf(Rno) Then GetChamberBrush(UGModel(Rno)) Else GetChamberBrush(-1)

        ' While the layout is being edited, the previous extents are kept so the view does not
        ' rescale. Otherwise they are rebuilt with 10% margins at each side, 20% below and 25%
        ' above the section.
        If IsEditingUGLay = False Then
            xMaxC = 0 + 1.1 * W
            xMinC = 0 - 0.1 * W
            yMinC = 0 - 0.2 * _H
            yMaxC = 0 + 1.25 * _H

            ' The axis that is too short for the canvas aspect is widened equally at both ends.
            ' Example: W = 10 and _H = 4 on an 800 x 400 canvas give an x span of 12 and a y span
            ' of 5.8. 12 / 2 = 6 exceeds 5.8, so 0.1 is added above and below, and y runs from
            ' -0.9 to 5.1.
            If ((xMaxC - xMinC) / ChartAspect) >= (yMaxC - yMinC) Then
                Dim CurSpan As Single = (yMaxC - yMinC)
                Dim NeedSpan As Single = ((xMaxC - xMinC) / ChartAspect)
                yMaxC = yMaxC + (NeedSpan - CurSpan) * 0.5
                yMinC = yMinC - (NeedSpan - CurSpan) * 0.5
            Else
                Dim CurSpan As Single = (xMaxC - xMinC)
                Dim NeedSpan As Single = ((yMaxC - yMinC) * ChartAspect)
                xMaxC = xMaxC + (NeedSpan - CurSpan) * 0.5
                xMinC = xMinC - (NeedSpan - CurSpan) * 0.5
            End If
        End If

        ' The header bar is drawn only for non-manufacturer sections with the Header flag. It is
        ' added before the chambers, so they paint over it.
        If UGByManuf(Rno) = False And Header(Rno) = True Then
            Dim PathW As Single
            Dim PathInv As Single
            ' PathW is the on-center pitch of the rows, and PathInv is the elevation subtracted
            ' from UGInv for the base. Without encasement both elevations are UGInv, so the bar
            ' sits at world y 0.
            If UGEncasement(Rno) Then
                PathW = UGEncWidth(Rno)
                PathInv = UGEncElev(Rno)
            Else
                PathW = UGSpan(Rno)
                PathInv = UGInv(Rno)
            End If
            Dim MyPath1 As New Path
            sData = ""
            MyPath1.ToolTip = "Header"
            ' Stroke and fill follow the chamber shape; any shape other than Arch or Box gets a
            ' zero-width stroke.
            Select Case UGShape(Rno)
                Case "Arch"
                    MyPath1.Fill = ChamberBrush
                    MyPath1.StrokeThickness = 6
                    MyPath1.Stroke = Brushes.DarkSlateGray
                Case "Box"
                    MyPath1.Stroke = SectionFill
                    MyPath1.StrokeThickness = 6
                    MyPath1.Fill = SectionFill
                Case Else
                    MyPath1.Fill = ChamberBrush
                    MyPath1.StrokeThickness = 0
            End Select

            ' The bar runs from the left edge of the first chamber, centred in its pitch, to the
            ' right edge of the last. With pitch 4, span 3 and 3 rows, x goes from 0.5 to 0.5 + 8
            ' + 3 = 11.5 ft.
            X1 = XCanvasUGL(0 + PathW * 0.5 - UGSpan(Rno) * 0.5)
            X2 = XCanvasUGL(0 + PathW * 0.5 - UGSpan(Rno) * 0.5 + (PathW * (Rows - 1) + UGSpan(Rno)))
            Y1 = YCanvasUGL(UGInv(Rno) - PathInv)
            ' Canvas y grows downward, so the top is the base minus the rise, converted to pixels
            ' with the vertical scale of the current extents.
            Y2 = Y1 - (UGRise(Rno) * CanvasUGL.Height / (yMaxC - yMinC))

            ' Numbers go into the path markup in invariant culture, so the decimal separator is
            ' always a dot, whatever the user's locale.
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            MyPath1.Data = Geometry.Parse(sData)
            CanvasUGL.Children.Add(MyPath1)

        End If

        If UGEncasement(Rno) Then

            Dim MyPath1 As New Path
            MyPath1.ToolTip = "Stone Encasement"
            sData = ""
            MyPath1.Fill = Brushes.DarkGray
            ' Opacity falls as the void percentage rises: 40% voids gives 0.6.
            MyPath1.Opacity = 1 - UGVoids(Rno) * 0.01
            X1 = XCanvasUGL(0)
            Y1 = YCanvasUGL(0)
            X2 = X1
            Y2 = YCanvasUGL(_H)

            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            ' XmSide and YmSide keep the midpoint of the left edge, and Xm and Ym below keep the
            ' midpoint of the top edge, as anchors for the two dimension labels.
            XmSide = X1
            YmSide = Y2 + (Y1 - Y2) * 0.5
            X2 = XCanvasUGL(W)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Xm = X1 + (X2 - X1) * 0.5
            Ym = Y2
            ' The remaining segments go to the bottom-right corner, then the bottom-left corner,
            ' then back to the start, closing the rectangle from world (0,0) to (W,_H).
            Y2 = Y1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            X2 = X1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            MyPath1.Data = Geometry.Parse(sData)
            CanvasUGL.Children.Add(MyPath1)

            'add outline
            MyPath1 = New Path
            ' The outline is a second path on the same markup without the opacity setting, so its
            ' stroke is not faded along with the translucent fill.
            MyPath1.Stroke = Brushes.Gray
            MyPath1.StrokeThickness = 2
            MyPath1.Data = Geometry.Parse(sData)
            CanvasUGL.Children.Add(MyPath1)

            MyLabel = New Label()
            MyLabel.Content = Format(_H, UnitFormat) & " " & UnitFeet
            MyLabel.Foreground = Brushes.Black
            MyLabel.FontFamily = New FontFamily("Arial")
            MyLabel.FontSize = MyFontSize
            ' Measuring against unlimited space yields the label's natural size before layout,
            ' which the centring below needs.
            MyLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            MySize = MyLabel.DesiredSize

            Canvas.SetLeft(MyLabel, XmSide - 0.5 * MySize.Width)
            Canvas.SetTop(MyLabel, YmSide + 1 * MySize.Height)
            MyLabel.RenderTransformOrigin = New Point(0, 0)
            ' The rotation is about the label's top-left corner, so the height text reads upward
            ' beside the left edge of the stone.
            MyLabel.RenderTransform = New RotateTransform(-90.0)
            CanvasUGL.Children.Add(MyLabel)

            MyLabel = New Label()
            MyLabel.Content = Format(W, UnitFormat) & " " & UnitFeet
            MyLabel.Foreground = Brushes.Black
            MyLabel.FontFamily = New FontFamily("Arial")
            MyLabel.FontSize = MyFontSize
            MyLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            MySize = MyLabel.DesiredSize

            ' The width label is centred on the top edge and raised by its own height, so it sits
            ' above the stone.
            Canvas.SetLeft(MyLabel, Xm - 0.5 * MySize.Width)
            Canvas.SetTop(MyLabel, Ym - 1 * MySize.Height)
            CanvasUGL.Children.Add(MyLabel)

        End If

        If UGByManuf(Rno) Then
            ' The first chamber starts just inside the side clearance. Later rows are advanced in
            ' pixels at the end of each pass rather than through XCanvasUGL.
            X1 = XCanvasUGL(0 + UGSides(Rno) / InchesPerFt)
            X2 = XCanvasUGL(0 + (UGSides(Rno) + UGSpan(Rno)) / InchesPerFt)

            For X = 1 To Rows
                Dim MyPath1 As New Path
                MyPath1.ToolTip = ChChartTitle & " (typ)"
                sData = ""
                MyPath1.Stroke = BdrColor
                MyPath1.StrokeThickness = 6
                MyPath1.Fill = SectionFill

                Select Case UGShape(Rno)
                    Case "Arch"
                        ' The arch base is at the stone-below depth. The path starts half a stroke
                        ' left of X1 so the thick base stroke covers the corner where the arc
                        ' closes.
                        Y1 = YCanvasUGL(UGBelow(Rno) / InchesPerFt)
                        Y2 = Y1

                        sData = " M " & Convert.ToString(X1 - MyPath1.StrokeThickness * 0.5, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        ' Arc radii are half the span and the full rise, converted from inches to
                        ' pixels with each axis's own scale. The arc returns from X2 to X1 with
                        ' sweep flag 0, which on the y-down canvas carries it over the top to form
                        ' the dome.
                        Dim uX As Single = UGSpan(Rno) * 0.5 / InchesPerFt * CanvasUGL.Width / (xMaxC - xMinC)
                        Dim uY As Single = UGRise(Rno) / InchesPerFt * CanvasUGL.Height / (yMaxC - yMinC)
                        Dim uA As Double = 180
                        sData = sData & " A " & Convert.ToString(uX, CultureInfo.InvariantCulture) & "," _
                            & Convert.ToString(uY, CultureInfo.InvariantCulture) & "," _
                            & Convert.ToString(uA, CultureInfo.InvariantCulture) & ",0,0," _
                            & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    Case "Box"
                        Y1 = YCanvasUGL(UGBelow(Rno) / InchesPerFt)
                        ' The box top is the base raised by the rise, converted from inches to
                        ' pixels.
                        Y2 = Y1 - (UGRise(Rno) / InchesPerFt * CanvasUGL.Height / (yMaxC - yMinC))

                        sData = " M " & Convert.ToString(X1 - MyPath1.StrokeThickness * 0.5, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    Case Else
                        ' Other shapes draw nothing in this branch and also skip the advance at
                        ' the end of the loop.
                        Continue For
                End Select

                MyPath1.Data = Geometry.Parse(sData)
                CanvasUGL.Children.Add(MyPath1)

                ' The next chamber starts one spacing gap after the previous right edge. With
                ' 12-inch sides, a 51-inch span and 6-inch spacing, row 1 spans 1 to 5.25 ft and
                ' row 2 spans 5.75 to 10 ft, taking 12 inches per foot.
                X1 = X2 + UGSpacing(Rno) / InchesPerFt * CanvasUGL.Width / (xMaxC - xMinC)
                X2 = X1 + UGSpan(Rno) / InchesPerFt * CanvasUGL.Width / (xMaxC - xMinC)
            Next
        Else
            ' Values in this branch are already in feet. With encasement, the first chamber is
            ' centred in the first encasement cell; without it, chambers start at x 0.
            If UGEncasement(Rno) Then
                X1 = XCanvasUGL(0 + UGEncWidth(Rno) * 0.5 - UGSpan(Rno) * 0.5)
                X2 = XCanvasUGL(0 + UGEncWidth(Rno) * 0.5 + UGSpan(Rno) * 0.5)
            Else
                X1 = XCanvasUGL(0)
                X2 = XCanvasUGL(0 + UGSpan(Rno))
            End If

            For X = 1 To Rows
                Dim MyPath1 As New Path
                MyPath1.ToolTip = "Chamber Section"
                sData = ""
                MyPath1.Stroke = BdrColor
                MyPath1.StrokeThickness = 6
                MyPath1.Fill = SectionFill

                Select Case UGShape(Rno)
                    Case "Arch"
                        If UGEncasement(Rno) Then
                            ' An encased base is offset by UGInv minus the encasement elevation,
                            ' the same offset the header bar uses.
                            Y1 = YCanvasUGL(UGInv(Rno) - UGEncElev(Rno))
                        Else
                            Y1 = YCanvasUGL(0)
                        End If
                        Y2 = Y1

                        sData = " M " & Convert.ToString(X1 - MyPath1.StrokeThickness * 0.5, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        ' Arc radii here are in feet, so they go straight to pixels without
                        ' dividing by InchesPerFt.
                        Dim uX As Single = UGSpan(Rno) * 0.5 * CanvasUGL.Width / (xMaxC - xMinC)
                        Dim uY As Single = UGRise(Rno) * CanvasUGL.Height / (yMaxC - yMinC)
                        Dim uA As Double = 180
                        sData = sData & " A " & Convert.ToString(uX, CultureInfo.InvariantCulture) & "," _
                            & Convert.ToString(uY, CultureInfo.InvariantCulture) & "," _
                            & Convert.ToString(uA, CultureInfo.InvariantCulture) & ",0,0," _
                            & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                        If UGEncasement(Rno) Then
                            ' An encased row moves to the centre of the next cell, EncWidth * (X +
                            ' 0.5) minus half a span. With width 4 and span 3, row 1 spans 0.5 to
                            ' 3.5 ft and row 2 spans 4.5 to 7.5 ft. Bare rows abut, with the new
                            ' X1 taking the old X2.
                            X1 = XCanvasUGL(UGEncWidth(Rno) * (X + 0.5) - UGSpan(Rno) * 0.5)
                            X2 = X1 + UGSpan(Rno) * CanvasUGL.Width / (xMaxC - xMinC)
                        Else
                            X1 = X2
                            X2 = X1 + UGSpan(Rno) * CanvasUGL.Width / (xMaxC - xMinC)
                        End If
                    Case "Circular"
                        ' Circular chambers use an Ellipse sized to span by rise and positioned by
                        ' its top-left corner, instead of path markup.
                        Dim MyEllipse1 As New Ellipse
                        MyEllipse1.ToolTip = "Chamber Section"
                        sData = ""
                        MyEllipse1.Stroke = BdrColor
                        MyEllipse1.StrokeThickness = 6
                        MyEllipse1.Fill = SectionFill

                        If UGEncasement(Rno) Then
                            Y1 = YCanvasUGL(UGInv(Rno) - UGEncElev(Rno))
                        Else
                            Y1 = YCanvasUGL(0)
                        End If
                        Y2 = Y1 - (UGRise(Rno) * CanvasUGL.Height / (yMaxC - yMinC))

                        MyEllipse1.Width = X2 - X1
                        MyEllipse1.Height = Y1 - Y2
                        Canvas.SetLeft(MyEllipse1, X1)
                        Canvas.SetTop(MyEllipse1, Y2)
                        CanvasUGL.Children.Add(MyEllipse1)

                        If UGEncasement(Rno) Then
                            ' Advances to the next row exactly as the Arch case does.
                            X1 = XCanvasUGL(UGEncWidth(Rno) * (X + 0.5) - UGSpan(Rno) * 0.5)
                            X2 = X1 + UGSpan(Rno) * CanvasUGL.Width / (xMaxC - xMinC)
                        Else
                            X1 = X2
                            X2 = X1 + UGSpan(Rno) * CanvasUGL.Width / (xMaxC - xMinC)
                        End If
                    Case "Box"
                        If UGEncasement(Rno) Then
                            Y1 = YCanvasUGL(UGInv(Rno) - UGEncElev(Rno))
                        Else
                            Y1 = YCanvasUGL(0)
                        End If
                        Y2 = Y1 - (UGRise(Rno) * CanvasUGL.Height / (yMaxC - yMinC))

                        sData = " M " & Convert.ToString(X1 - MyPath1.StrokeThickness * 0.5, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                        If UGEncasement(Rno) Then
                            X1 = XCanvasUGL(UGEncWidth(Rno) * (X + 0.5) - UGSpan(Rno) * 0.5)
                            X2 = X1 + UGSpan(Rno) * CanvasUGL.Width / (xMaxC - xMinC)
                        Else
                            X1 = X2
                            X2 = X1 + UGSpan(Rno) * CanvasUGL.Width / (xMaxC - xMinC)
                        End If
                End Select
                MyPath1.Data = Geometry.Parse(sData)
                CanvasUGL.Children.Add(MyPath1)

            Next

        End If

        MyLabel = New Label()
        ' The title names the record and, for manufacturer sections, appends ChChartTitle.
        If UGByManuf(Rno) = False Then
            MyLabel.Content = Rv(Rno) & " Underground Storage"
        Else
            MyLabel.Content = Rv(Rno) & " - " & ChChartTitle
        End If

        MyLabel.Foreground = Brushes.Gray
        MyLabel.FontFamily = New FontFamily("Arial Bold")
        MyLabel.FontSize = 24

        ' call Measure(...) to use the DesiredSize property
        MyLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        MySize = MyLabel.DesiredSize

        ' The title is centred horizontally, 2.5% of the canvas height below the top.
        X1 = CanvasUGL.Width * 0.5 - MySize.Width * 0.5
        Y1 = 0.025 * CanvasUGL.Height
        Canvas.SetLeft(MyLabel, X1)
        Canvas.SetTop(MyLabel, Y1)

        CanvasUGL.Children.Add(MyLabel)

        MyLabel = New Label()
        If UGByManuf(Rno) = False Then
            ' For these sections the on-center distance is the encasement width in feet, or the
            ' span when there is no encasement.
            MyLabel.Content = UGShape(Rno) & " Chambers, " & Nb(Rno).ToString & " Rows @ " & Format(If(UGEncasement(Rno), UGEncWidth(Rno), UGSpan(Rno)), "0.#") & "-" & UnitFeet & " o.c."
            ' Appends rise, span and length, each in feet.
            MyLabel.Content = MyLabel.Content & ", " & UGRise(Rno).ToString & " " & UnitFeet & " x " & UGSpan(Rno).ToString & " " & UnitFeet & " x " & UGLength(Rno).ToString & " " & UnitFeet & " (h x w x l)"
        Else
            ' Manufacturer pitch is span plus spacing in inches, so 51 + 6 reads as 57 in o.c.
            MyLabel.Content = Nb(Rno).ToString & " Chambers, " & UGRows(Rno).ToString & " Rows @ " & Format(UGSpan(Rno) + UGSpacing(Rno), "0.#") & "-" & UnitIn & " o.c."
            ' Endcaps are counted two per row, and only when EndCapLen is positive and the model
            ' is neither 20 nor 21.
            If EndCapLen > 0 Then
                Select Case UGModel(Rno)
                    Case 20, 21
                    Case Else
                        MyLabel.Content = MyLabel.Content & ", " & (UGRows(Rno) * 2).ToString & " Endcaps"
                End Select
            End If
        End If
        ' The storage total uses the format string FormatVol returns for that value.
        MyLabel.Content = MyLabel.Content & ", Total Storage = " & Format(TotChStorage(Rno), FormatVol(TotChStorage(Rno))) & " " & UnitVol
        MyLabel.Foreground = Brushes.Gray
        MyLabel.FontFamily = New FontFamily("Arial")
        MyLabel.FontSize = 18

        ' call Measure(...) to use the DesiredSize property
        MyLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        ' This must run before MySize is overwritten: Y1 is still the title's top and MySize the
        ' title's size, so the summary starts 15% of the title height below the title.
        Y1 = Y1 + MySize.Height * 1.15
        MySize = MyLabel.DesiredSize

        X1 = CanvasUGL.Width * 0.5 - MySize.Width * 0.5
        Canvas.SetLeft(MyLabel, X1)
        Canvas.SetTop(MyLabel, Y1)

        CanvasUGL.Children.Add(MyLabel)

        MyLabel = New Label()
        MyLabel.Content = "*Total Storage includes stone encasement, chambers & applicable endcaps. Section layout for hydraulic design only. Not for construction."
        MyLabel.Foreground = Brushes.Gray
        MyLabel.FontFamily = New FontFamily("Arial Italic")
        MyLabel.FontSize = 11

        ' call Measure(...) to use the DesiredSize property
        MyLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        MySize = MyLabel.DesiredSize
        ' The disclaimer is anchored bottom-left, with its bottom at 99% of the canvas height and
        ' its left edge 0.5% of the width in.
        Y1 = 0.99 * CanvasUGL.Height - MySize.Height
        X1 = CanvasUGL.Width * 0.005
        Canvas.SetLeft(MyLabel, X1)
        Canvas.SetTop(MyLabel, Y1)

        CanvasUGL.Children.Add(MyLabel)

        ' Plan and Section are named, hit-testable text items with a hand cursor. Their two grey
        ' shades swap according to SectionView.
        Dim MyText1 As New TextBlock
        MyText1.Text = "Plan"
        MyText1.Name = "Plan"
        MyText1.Cursor = System.Windows.Input.Cursors.Hand
        MyText1.IsHitTestVisible = True
        If SectionView Then
            MyText1.Foreground = Brushes.Gray
        Else
            MyText1.Foreground = Brushes.LightGray
        End If
        MyText1.FontFamily = New FontFamily("Arial Bold")
        MyText1.FontSize = 18

        ' call Measure(...) to use the DesiredSize property
        MyText1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        MySize = MyText1.DesiredSize
        X1 = CanvasUGL.Width * 0.5
        Y1 = CanvasUGL.Height * 0.9
        ' Plan ends 0.2 of its own width left of the centre line, and Section begins 0.2 of its
        ' own width right of it, leaving a gap at the middle.
        Canvas.SetLeft(MyText1, X1 - 1.2 * MySize.Width)
        Canvas.SetTop(MyText1, Y1)

        CanvasUGL.Children.Add(MyText1)

        MyText1 = New TextBlock
        MyText1.Text = "Section"
        MyText1.Name = "Section"
        MyText1.Cursor = System.Windows.Input.Cursors.Hand
        MyText1.IsHitTestVisible = True
        If SectionView Then
            MyText1.Foreground = Brushes.LightGray
        Else
            MyText1.Foreground = Brushes.Gray
        End If
        MyText1.FontFamily = New FontFamily("Arial Bold")
        MyText1.FontSize = 18

        ' call Measure(...) to use the DesiredSize property
        MyText1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        MySize = MyText1.DesiredSize
        ' X1 and Y1 still hold the centre line and the 90% height set for Plan.
        Canvas.SetLeft(MyText1, X1 + 0.2 * MySize.Width)
        Canvas.SetTop(MyText1, Y1)

        CanvasUGL.Children.Add(MyText1)

    End Sub

End Class
