' Draws a cross-section of an underground chamber storage facility for the current reach Rno on
' CanvasUGL. It first clears the canvas and sizes a world window around the section. It then draws
' an optional stone encasement rectangle with dimension labels, one chamber outline per row, and
' finally a title, a summary note, a disclaimer and Plan/Section text. Manufacturer-based sections
' (UGByManuf) give their dimensions in inches and divide by InchesPerFt, while user-defined
' sections are already in feet. XCanvasUGL and YCanvasUGL depend on xMinC..yMaxC being set before
' any drawing, and the shared X1, Y1, X2, Y2 and sData fields serve as scratch across every step.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes

Partial Public Class PondDesignWindow
    Inherits Window

    'Required routine variables
    'Drawing variables
    'Local world coord system variables

    Private Sub DrawUGSection()
        ''**************************************************************************************************
        '' Draw a Chamber-based underground storage facility for the selected reach
        'USe:
        '       The Reach must have a valid chamber selected for this process to work
        ''**************************************************************************************************
        Dim lbl As New Label()
        ' Holds the measured size of whichever label was last measured; the notes label relies on
        ' it still holding the title's size.
        Dim dWid As New Size()                                                  'Temporary control size holder
        Dim chartSize As Double = 12                                            'Fixed chart label text size
        Dim LPipe As Single
        Dim len, H As Single                                                    'Chamber parameters
        Dim Spacing As Single

        Dim tPath As Path

        Dim Br, Bt As Single
        Dim Bl, Bb, LenWidRatio As Single

        ' Starts at 1 but is always overwritten once Nb(Rno) is nonzero.
        Dim Nrows As Integer = 1
        'Clear canvas
        CanvasUGL.Children.Clear()

        ' The canvas aspect ratio is used below to pad the world window so that one world foot
        ' spans the same number of pixels in x and in y.
        LenWidRatio = CanvasUGL.Width / CanvasUGL.Height     'Whiteboard width/height ratio

        'Exit sub under these conditions
        If Nb(Rno) = 0 Then Exit Sub
        ' Because the canvas was cleared just above, a reach with Nb = 0 is left blank.
        ' Manufacturer layouts take their row count from UGRows, while user-defined layouts treat
        ' Nb itself as the row count.
        If UGByManuf(Rno) Then
            Nrows = UGRows(Rno)
        Else
            Nrows = Nb(Rno)
        End If

        'Separated or connected rows
        Spacing = 0

        'Section height
        If UGByManuf(Rno) Then
            ' The manufacturer height is the bedding below, plus the chamber rise, plus the cover
            ' above, summed in inches and then converted to feet; for example 6 + 30 + 12 = 48
            ' inches before dividing by InchesPerFt.
            H = (UGBelow(Rno) + UGRise(Rno) + UGAbove(Rno)) / InchesPerFt
        Else
            ' User-defined values are already in feet, so no conversion is applied; the encasement
            ' height wins over the bare rise when an encasement exists.
            If UGEncasement(Rno) Then
                H = UGEncHt(Rno)
            Else
                H = UGRise(Rno)
            End If
        End If
        LPipe = 0
        'Chamber length
        If UGByManuf(Rno) Then
            ' The overall width is two side allowances plus the gaps between rows plus all the
            ' spans; for example sides 12, spacing 6, span 51 and 3 rows give 24 + 12 + 153 = 189
            ' inches.
            len = ((UGSides(Rno) * 2) + (UGSpacing(Rno) * (Nrows - 1)) + (UGSpan(Rno) * Nrows)) / InchesPerFt
        Else
            If UGEncasement(Rno) Then
                ' Each user-defined row occupies one full encasement width, or one span without
                ' encasement, so adjacent rows touch.
                len = UGEncWidth(Rno) * Nrows
            Else
                len = UGSpan(Rno) * Nrows
            End If
        End If

        'Get strictly for the background brush coloration
        If UGByManuf(Rno) Then
            ' User-defined sections pass -1 in place of a model number.
            GetChamberBrush(UGModel(Rno))
        Else
            GetChamberBrush(-1)
        End If

        ' While the layout is being edited, the previous window is kept, so the view does not
        ' jump. Otherwise there is a 10% margin left and right, 20% below and 25% above; for
        ' example len 20 and H 4 give x from -2 to 22 and y from -0.8 to 5.
        If Not IsEditingUGLay Then
            xMaxC = 0 + 1.1 * len       'X Max world coordinate
            xMinC = 0 - 0.1 * len       'X Min World coordinate
            yMinC = 0 - 0.2 * H         'Y Min world coordinate
            yMaxC = 0 + 1.25 * H        'Y Max World coordinate

            ' The shorter world span is widened about its centre to match the canvas ratio,
            ' keeping the scale equal. With a ratio of 2 in the example above, 24 / 2 = 12 ≥ 5.8,
            ' so y grows by 3.1 on each side to run from -3.9 to 8.1.
            If (xMaxC - xMinC) / LenWidRatio >= (yMaxC - yMinC) Then
                Dim dy0 As Single = yMaxC - yMinC
                Dim dy1 As Single = (xMaxC - xMinC) / LenWidRatio
                yMaxC = yMaxC + (dy1 - dy0) * 0.5
                yMinC = yMinC - (dy1 - dy0) * 0.5
            Else
                Dim dx0 As Single = xMaxC - xMinC
                Dim dx1 As Single = (yMaxC - yMinC) * LenWidRatio
                xMaxC = xMaxC + (dx1 - dx0) * 0.5
                xMinC = xMinC - (dx1 - dx0) * 0.5
            End If
        End If



        'Draw Encasement first
        If UGEncasement(Rno) Then

            ' The encasement fill becomes more transparent as the void percentage rises; UGVoids =
            ' 40 gives an opacity of 0.6.
            tPath = New Path()
            tPath.ToolTip = "Stone Encasement"
            sData = ""

            tPath.Fill = Brushes.DarkGray
            'Opacity
            tPath.Opacity = 1 - UGVoids(Rno) * 0.01

            'Box shape assumed
            X1 = XCanvasUGL(0)
            Y1 = YCanvasUGL(0)
            X2 = X1
            Y2 = YCanvasUGL(H)
            ' Invariant culture keeps a dot as the decimal separator, so Geometry.Parse reads the
            ' path string correctly under any locale.
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' The left edge and the vertical midpoint are saved to place the rotated height label.
            Br = X1     'Save
            Bt = Y2 + (Y1 - Y2) * 0.5 'Save

            ' The outline runs up the left side, then across the top at world x = len.
            X2 = XCanvasUGL(len)
            sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)


            ' The midpoint of the top edge is saved for the width label.
            Bl = X1 + (X2 - X1) * 0.5 'Save
            Bb = Y2 'Save

            ' The outline comes back down the right side, along the bottom and back to the start,
            ' closing the rectangle.
            Y2 = Y1
            sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            X2 = X1
            sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData + " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            tPath.Data = Geometry.Parse(sData)
            CanvasUGL.Children.Add(tPath)

            'Line shape
            tPath = New Path()
            ' A second path reuses the same outline data for a gray border, so the border is not
            ' faded by the fill's opacity.
            tPath.Stroke = Brushes.Gray
            tPath.StrokeThickness = 2
            tPath.Data = Geometry.Parse(sData)
            CanvasUGL.Children.Add(tPath)


            'Height Label
            lbl = New Label()
            lbl.Content = Format(H, UnitFormat) + " " + UnitFeet
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New FontFamily("Arial")
            lbl.FontSize = chartSize
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            dWid = lbl.DesiredSize
            ' The label is rotated -90 degrees about its top-left corner so it reads upward along
            ' the left edge; the offsets use the unrotated measured size.
            Canvas.SetLeft(lbl, Br - 0.5 * dWid.Width)
            Canvas.SetTop(lbl, Bt + 1 * dWid.Height)
            lbl.RenderTransformOrigin = New System.Windows.Point(0.0, 0.0)
            lbl.RenderTransform = New System.Windows.Media.RotateTransform(-90.0)
            CanvasUGL.Children.Add(lbl)

            'Width Label
            lbl = New Label()
            lbl.Content = Format(len, UnitFormat) + " " + UnitFeet
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New FontFamily("Arial")
            lbl.FontSize = chartSize
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            dWid = lbl.DesiredSize
            Canvas.SetLeft(lbl, Bl - 0.5 * dWid.Width)
            ' The width label sits one label height above the top edge, centred on it.
            Canvas.SetTop(lbl, Bb - 1 * dWid.Height)
            CanvasUGL.Children.Add(lbl)
        End If

        ' Chambers start after the side allowance, and their base sits UGBelow inches above the
        ' section bottom.
        If UGByManuf(Rno) Then
            'start at the lower left corner at the springline
            'Draw A chamber
            X1 = XCanvasUGL(0 + UGSides(Rno) / InchesPerFt)
            X2 = XCanvasUGL(0 + (UGSides(Rno) + UGSpan(Rno)) / InchesPerFt)

            For X = 1 To Nrows
                tPath = New Path()
                tPath.ToolTip = ChChartTitle + " (typ)"
                sData = ""

                'Border
                tPath.Stroke = BdrColor
                tPath.StrokeThickness = 6
                'Fill
                tPath.Fill = SectionFill

                ' Only "Arch" and "Box" are drawn here; any other UGShape value adds no shape for
                ' that row.
                Select Case UGShape(Rno)
                    Case "Arch"
                        Y1 = YCanvasUGL(UGBelow(Rno) / InchesPerFt)
                        Y2 = Y1
                        ' The path starts half a stroke width left of X1, then runs along the
                        ' springline to the right end.
                        sData = " M " & Convert.ToString(X1 - tPath.StrokeThickness * 0.5, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        ' Arc radii are in canvas pixels: half the span across and the full rise
                        ' upward, both converted from inches to feet and scaled by the
                        ' world-to-canvas ratio.
                        Dim rx As Single = UGSpan(Rno) * 0.5 / InchesPerFt * CanvasUGL.Width / (xMaxC - xMinC)
                        Dim ry As Single = UGRise(Rno) / InchesPerFt * CanvasUGL.Height / (yMaxC - yMinC)
                        Dim AngArch As Double = 180
                        ' With radius rx equal to half the chord, the arc from the right end back
                        ' to X1 is a half ellipse. Sweep flag 0 (counterclockwise on a y-down
                        ' canvas) makes it bulge upward.
                        sData = sData + " A " & Convert.ToString(rx, CultureInfo.InvariantCulture) & "," & Convert.ToString(ry, CultureInfo.InvariantCulture) & "," & Convert.ToString(AngArch, CultureInfo.InvariantCulture) & ",0,0," & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        tPath.Data = Geometry.Parse(sData)
                        CanvasUGL.Children.Add(tPath)
                        ' The next row's left edge is moved right by the row spacing, converted
                        ' from inches to pixels, and its right edge sits one span further on.
                        X1 = X2 + UGSpacing(Rno) / InchesPerFt * CanvasUGL.Width / (xMaxC - xMinC)
                        X2 = X1 + UGSpan(Rno) / InchesPerFt * CanvasUGL.Width / (xMaxC - xMinC)

                    Case "Box"
                        'Box shape assumed
                        Y1 = YCanvasUGL(UGBelow(Rno) / InchesPerFt)
                        ' Canvas y grows downward, so subtracting the rise in pixels gives the top
                        ' of the box.
                        Y2 = Y1 - UGRise(Rno) / InchesPerFt * CanvasUGL.Height / (yMaxC - yMinC)
                        sData = " M " & Convert.ToString(X1 - tPath.StrokeThickness * 0.5, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        sData = sData + " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        sData = sData + " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        tPath.Data = Geometry.Parse(sData)
                        CanvasUGL.Children.Add(tPath)
                        X1 = X2 + UGSpacing(Rno) / InchesPerFt * CanvasUGL.Width / (xMaxC - xMinC)
                        X2 = X1 + UGSpan(Rno) / InchesPerFt * CanvasUGL.Width / (xMaxC - xMinC)
                End Select

                'Next chamber row
            Next
        Else
            'User-defined chamber
            'Set X1,X2
            If UGEncasement(Rno) Then
                ' With an encasement, the first chamber is centred in the first encasement-width
                ' slot; for example a width of 6 and a span of 4 place it from 1 to 5 ft.
                X1 = XCanvasUGL(0 + UGEncWidth(Rno) * 0.5 - UGSpan(Rno) * 0.5)
                X2 = XCanvasUGL(0 + UGEncWidth(Rno) * 0.5 + UGSpan(Rno) * 0.5)
            Else
                X1 = XCanvasUGL(0)
                X2 = XCanvasUGL(0 + UGSpan(Rno))
            End If


            'Start at the left the springiine and move right
            For X = 1 To Nrows

                tPath = New Path()
                tPath.ToolTip = "Chamber Section"
                sData = ""
                'Border
                tPath.Stroke = BdrColor
                tPath.StrokeThickness = 6
                'Fill
                tPath.Fill = SectionFill

                Select Case UGShape(Rno)
                    Case "Arch"
                        'Segmented arch
                        If UGEncasement(Rno) Then
                            ' The chamber base is the invert measured from the encasement bottom
                            ' elevation; without an encasement it sits at world y = 0.
                            Y1 = YCanvasUGL(UGInv(Rno) - UGEncElev(Rno))
                        Else
                            Y1 = YCanvasUGL(0)
                        End If
                        Y2 = Y1
                        sData = " M " & Convert.ToString(X1 - tPath.StrokeThickness * 0.5, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        ' Unlike the manufacturer branch, there is no InchesPerFt division here
                        ' because user-defined spans and rises are in feet.
                        Dim rx As Single = UGSpan(Rno) * 0.5 * CanvasUGL.Width / (xMaxC - xMinC)
                        Dim ry As Single = UGRise(Rno) * CanvasUGL.Height / (yMaxC - yMinC)
                        Dim AngArch As Double = 180
                        sData = sData + " A " & Convert.ToString(rx, CultureInfo.InvariantCulture) & "," & Convert.ToString(ry, CultureInfo.InvariantCulture) & "," & Convert.ToString(AngArch, CultureInfo.InvariantCulture) & ",0,0," & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        If UGEncasement(Rno) Then
                            ' The next chamber is centred in slot X + 1, starting at EncWidth × (X
                            ' + 0.5) − span / 2; for X = 1 with the values above, that is 9 − 2 =
                            ' 7 ft, and it runs to 11 ft.
                            X1 = XCanvasUGL(UGEncWidth(Rno) * (X + 0.5) - UGSpan(Rno) * 0.5)
                            X2 = X1 + UGSpan(Rno) * CanvasUGL.Width / (xMaxC - xMinC)
                        Else
                            ' Without an encasement, the next chamber starts where this one ended,
                            ' so the rows abut.
                            X1 = X2
                            X2 = X1 + UGSpan(Rno) * CanvasUGL.Width / (xMaxC - xMinC)
                        End If
                    ' Circular chambers exist only in the user-defined branch and are drawn as an
                    ' Ellipse whose bounding box is span by rise. The Path for this row is still
                    ' added after the Select with sData left empty.
                    Case "Circular"
                        Dim el2 As New System.Windows.Shapes.Ellipse
                        el2.ToolTip = "Chamber Section"
                        sData = ""
                        'Border
                        el2.Stroke = BdrColor
                        el2.StrokeThickness = 6
                        'Fill
                        el2.Fill = SectionFill
                        'Circle geometry
                        If UGEncasement(Rno) Then
                            Y1 = YCanvasUGL(UGInv(Rno) - UGEncElev(Rno))
                        Else
                            Y1 = YCanvasUGL(0)
                        End If
                        Y2 = Y1 - UGRise(Rno) * CanvasUGL.Height / (yMaxC - yMinC)
                        ' The ellipse's size comes from the pixel extents, and it is positioned by
                        ' its top-left corner, which is why the top is set from Y2 rather than Y1.
                        el2.Width = X2 - X1
                        el2.Height = Y1 - Y2
                        Canvas.SetLeft(el2, X1)
                        Canvas.SetTop(el2, Y2)
                        'Add to canvas
                        CanvasUGL.Children.Add(el2)

                        If UGEncasement(Rno) Then
                            X1 = XCanvasUGL(UGEncWidth(Rno) * (X + 0.5) - UGSpan(Rno) * 0.5)
                            X2 = X1 + UGSpan(Rno) * CanvasUGL.Width / (xMaxC - xMinC)
                        Else
                            X1 = X2
                            X2 = X1 + UGSpan(Rno) * CanvasUGL.Width / (xMaxC - xMinC)
                        End If
                    Case "Box"
                        'Box shape assumed
                        If UGEncasement(Rno) Then
                            Y1 = YCanvasUGL(UGInv(Rno) - UGEncElev(Rno))
                        Else
                            Y1 = YCanvasUGL(0)
                        End If
                        Y2 = Y1 - UGRise(Rno) * CanvasUGL.Height / (yMaxC - yMinC)
                        ' The box outline is built here, but its geometry is parsed and added
                        ' after the Select, together with the arch case.
                        sData = " M " & Convert.ToString(X1 - tPath.StrokeThickness * 0.5, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        sData = sData + " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        sData = sData + " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        'Set X1, X2 for next pass
                        If UGEncasement(Rno) Then
                            X1 = XCanvasUGL(UGEncWidth(Rno) * (X + 0.5) - UGSpan(Rno) * 0.5)
                            X2 = X1 + UGSpan(Rno) * CanvasUGL.Width / (xMaxC - xMinC)
                        Else
                            X1 = X2
                            X2 = X1 + UGSpan(Rno) * CanvasUGL.Width / (xMaxC - xMinC)
                        End If
                End Select
                'Next chamber
                tPath.Data = Geometry.Parse(sData)
                CanvasUGL.Children.Add(tPath)
            Next
        End If

        'Chart Title
        lbl = New Label()
        ' The title shows the reach name Rv(Rno), followed by either a generic suffix or the
        ' manufacturer chart title.
        If Not UGByManuf(Rno) Then
            lbl.Content = Rv(Rno) + " Underground Storage"
        Else
            lbl.Content = Rv(Rno) + " - " + ChChartTitle
        End If
        lbl.Foreground = Brushes.Gray
        lbl.FontFamily = New FontFamily("Arial Bold")
        lbl.FontSize = chartSize * 2
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        dWid = lbl.DesiredSize
        ' The title is centred horizontally, 2.5% of the canvas height from the top.
        X1 = CanvasUGL.Width * 0.5 - dWid.Width * 0.5
        Y1 = 0.025 * CanvasUGL.Height
        Canvas.SetLeft(lbl, X1)
        Canvas.SetTop(lbl, Y1)
        CanvasUGL.Children.Add(lbl)

        'Notes
        lbl = New Label()
        If Not UGByManuf(Rno) Then
            ' For user-defined chambers, row spacing is given as the encasement width in feet, or
            ' the span when there is no encasement.
            lbl.Content = UGShape(Rno) + " Chambers, " & Nb(Rno).ToString & " Rows @ " & Format(If(UGEncasement(Rno), UGEncWidth(Rno), UGSpan(Rno)), "0.#") & "-" + UnitFeet + " o.c."
            lbl.Content += ", " & UGRise(Rno).ToString & " " & UnitFeet & " x "
            lbl.Content += UGSpan(Rno).ToString & " " & UnitFeet & " x "
            lbl.Content += UGLength(Rno).ToString & " " & UnitFeet & " (h x w x l)"
        Else
            ' For manufacturer chambers, the centre-to-centre distance is span plus spacing in
            ' inches; for example 51 + 6 gives "57-in o.c.".
            lbl.Content = Nb(Rno).ToString & " Chambers, " & UGRows(Rno).ToString & " Rows @ " & Format(UGSpan(Rno) + UGSpacing(Rno), "0.#") & "-" + UnitIn + " o.c."

            'ADS units
            If EndCapLen > 0 Then
                Select Case UGModel(Rno)
                    Case 20 To 21
                    Case Else
                        lbl.Content += ", " & (UGRows(Rno) * 2).ToString & " Endcaps"
                End Select
            End If
        End If
        ' Both branches end with the total storage, formatted through FormatVol for that amount.
        lbl.Content += ", Total Storage = " & Format(TotChStorage(Rno), FormatVol(TotChStorage(Rno))) & " " & UnitVol
        lbl.Foreground = Brushes.Gray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = chartSize * 1.5
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        ' At this point Y1 is still the title's top and dWid is still the title's size, so the
        ' note sits 1.15 title heights below the title; dWid is refreshed only afterwards.
        Y1 += dWid.Height * 1.15
        dWid = lbl.DesiredSize
        X1 = CanvasUGL.Width * 0.5 - dWid.Width * 0.5
        Canvas.SetLeft(lbl, X1)
        Canvas.SetTop(lbl, Y1)
        CanvasUGL.Children.Add(lbl)
        'Notes
        lbl = New Label()
        lbl.Content = "*Total Storage includes stone encasement, chambers & applicable endcaps. Section layout for hydraulic design only. Not for construction."
        lbl.Foreground = Brushes.Gray
        lbl.FontFamily = New FontFamily("Arial Italic")
        lbl.FontSize = 11
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        dWid = lbl.DesiredSize
        ' The disclaimer is pinned near the bottom-left, with its bottom edge at 99% of the canvas
        ' height.
        Y1 = 0.99 * CanvasUGL.Height - dWid.Height
        X1 = CanvasUGL.Width * 0.005
        Canvas.SetLeft(lbl, X1)
        Canvas.SetTop(lbl, Y1)
        CanvasUGL.Children.Add(lbl)

        'Plan
        Dim tb As TextBlock = New TextBlock With {.Text = "Plan", .Name = "Plan", .Cursor = Cursors.Hand, .IsHitTestVisible = True}
        ' The colours swap on SectionView: when it is True, Plan is dark gray and Section light
        ' gray; when it is False, the reverse.
        If SectionView Then tb.Foreground = Brushes.DarkGray Else tb.Foreground = Brushes.LightGray
        tb.FontFamily = New FontFamily("Arial Bold")
        tb.FontSize = chartSize * 1.5
        tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        dWid = tb.DesiredSize
        X1 = CanvasUGL.Width * 0.5
        Y1 = CanvasUGL.Height * 0.9
        ' Plan ends 0.2 of its own width left of the centre line, and Section starts 0.2 of its
        ' width right of it, so the pair flanks the middle at 90% of the canvas height.
        Canvas.SetLeft(tb, X1 - 1.2 * dWid.Width)
        Canvas.SetTop(tb, Y1)
        CanvasUGL.Children.Add(tb)

        'Section
        tb = New TextBlock With {.Text = "Section", .Name = "Section", .Cursor = Cursors.Hand, .IsHitTestVisible = True}
        If SectionView Then tb.Foreground = Brushes.LightGray Else tb.Foreground = Brushes.DarkGray
        tb.FontFamily = New FontFamily("Arial Bold")
        tb.FontSize = chartSize * 1.5
        tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        dWid = tb.DesiredSize
        Canvas.SetLeft(tb, X1 + 0.2 * dWid.Width)
        Canvas.SetTop(tb, Y1)
        CanvasUGL.Children.Add(tb)
    End Sub
End Class
