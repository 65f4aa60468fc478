' Draws the plan view of an underground chamber system for the current record Rno onto CanvasUGL,
' rebuilding the canvas's children on each run. DrawUGLayout works out the footprint in feet from
' the chamber count, row count and per-record dimensions. Unless IsEditingUGLay is set, it fits
' the class-level drawing bounds to the canvas aspect ratio. It then adds, in order, the stone
' encasement, end caps, chambers, dimension labels, title, summary, notice and Plan/Section links.
' Later children paint over earlier ones, and the end cap drawing relies on that.
Option Explicit On
Imports System.Globalization
Imports System.Windows.Controls.Primitives
Imports System.Windows.Shapes
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid

Partial Public Class PondDesignWindow
    Inherits Window


    Private Sub DrawUGLayout()
        'draw underground chamber layout

        Dim lb As New Label
        Dim tb As TextBlock
        Dim lbSize As New System.Windows.Size
        Dim lbFSize As Double = 12.0
        Dim Xu, Yu As Single
        Dim Xv, Yv As Single
        Dim Xs, Ys As Single
        Dim Xe, Ye As Single
        Dim Xo, Yo As Single
        Dim i As Integer
        Dim ULeft, UTop As Single
        Dim sd As String
        Dim F1 As Single
        Dim UWidth, ULength As Single           'Underground overall width & length, ft
        Dim RectWidth, RectHeight As Single
        Dim ar As Single

        ' The canvas is cleared before the guard below, so a record with no rows or no chambers
        ' leaves the canvas empty.
        Call CanvasUGL.Children.Clear()

        ar = CanvasUGL.Width / CanvasUGL.Height

        If UGRows(Rno) = 0 Or Nb(Rno) = 0 Then Exit Sub
        'adjust origin to Left, Bottom of UG layout

        Xe = 0.0

        Xo = 0.0
        ' Row-direction extent is side clearance on both sides, every row's span and the gaps
        ' between rows, converted from inches to feet. E.g. sides 12, 4 rows of span 50 and
        ' spacing 6 give 24+200+18 = 242 in.
        Yo = UGSides(Rno) * 2 + UGRows(Rno) * UGSpan(Rno) + (UGRows(Rno) - 1) * UGSpacing(Rno)
        Yo = Yo / InchesPerFt               'ft

        UTop = Yo
        ULeft = 0.0

        ' Chambers per row line as a fraction. The integer part counts full columns, and a
        ' remainder means one more, partial column. E.g. Nb 10 with 4 rows gives F1 2.5, i 2, Yu
        ' 3, and 0.5*4 = 2 leftover chambers.
        F1 = Nb(Rno) / UGRows(Rno)      'floating point
        Xu = F1
        i = CInt(Fix(F1))               'integer part
        F1 = F1 - i                     'fractional part
        Xu = i                          'line

        Yu = i
        If F1 > 0 Then
            Yu = i + 1              'adds one more chamber
            ' Extent of the partial column only, using the leftover count F1*UGRows in place of
            ' the row count; 2 leftovers give 2 sides, 2 spans and 1 spacing.
            UTop = (UGSides(Rno) * 2 + F1 * UGRows(Rno) * UGSpan(Rno) + (F1 * UGRows(Rno) - 1) * UGSpacing(Rno)) / InchesPerFt
        End If

        ' UGLength is added as feet, while ends and end caps are converted from inches. UWidth
        ' covers the full columns only and ULength the partial one too, so they are equal when
        ' chambers divide evenly.
        UWidth = Xu * UGLength(Rno) + (2 * UGEnds(Rno) + 2 * EndCapLen) / InchesPerFt
        ULength = Yu * UGLength(Rno) + (2 * UGEnds(Rno) + 2 * EndCapLen) / InchesPerFt


        'outline underground layout
        If Not IsEditingUGLay Then
            ' Margins are 10% of ULength on each side horizontally, 20% of Yo below and 25% above.
            ' While editing, the previous bounds are kept as they stand.
            xMaxC = 0.0 + 1.1 * ULength
            xMinC = 0.0 - 0.1 * ULength
            yMinC = 0.0 - 0.2 * Yo
            yMaxC = 0.0 + 1.25 * Yo

            ' Grows the short axis so the bounds share the canvas aspect ratio, splitting the
            ' extra evenly on both sides. E.g. ar 2, x span 12, y span 14.5: 12/2 = 6 < 14.5, so
            ' the x span becomes 29, adding 8.5 per side. Equal x and y scales keep the ellipse
            ' sizing below consistent.
            If (xMaxC - xMinC) / ar >= (yMaxC - yMinC) Then

                RectHeight = yMaxC - yMinC
                RectWidth = (xMaxC - xMinC) / ar

                yMaxC = yMaxC + (RectWidth - RectHeight) * 0.5
                yMinC = yMinC - (RectWidth - RectHeight) * 0.5
            Else

                RectHeight = xMaxC - xMinC
                RectWidth = (yMaxC - yMinC) * ar

                xMaxC = xMaxC + (RectWidth - RectHeight) * 0.5
                xMinC = xMinC - (RectWidth - RectHeight) * 0.5

            End If

        End If


        '///////////////////////////////////////////////////////////////////////////////////////////////////////////
        'draw rect to bound chambers on layout
        Dim p As New Path()
        p.ToolTip = "Stone Encasement"
        sData = ""
        p.Fill = Brushes.DarkGray
        ' More voids make the stone lighter: UGVoids 40 gives opacity 0.6.
        p.Opacity = (1.0 - UGVoids(Rno) * 0.01)

        ' Outline runs up the left edge to Yo, along to ULength, down to Yo - UTop, across to
        ' UWidth, down to 0 and back. A partial column cuts a notch; otherwise UTop = Yo and
        ' ULength = UWidth, giving a plain rectangle.
        X1 = XCanvasUGL(0.0)
        Y1 = YCanvasUGL(0.0)
        X2 = X1
        Y2 = YCanvasUGL(Yo)
        ' Invariant culture keeps '.' as the decimal separator that Geometry.Parse expects in path
        ' markup.
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ' Midpoint of the left edge, kept for the height label; ttx and tty below keep the top
        ' edge midpoint for the length label.
        Xv = X1
        Yv = Y2 + (Y1 - Y2) * 0.5

        X2 = XCanvasUGL(ULength)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Dim ttx As Single = X1 + (X2 - X1) * 0.5

        Dim tty As Single = Y2
        Y2 = YCanvasUGL(Yo - UTop)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        X2 = XCanvasUGL(UWidth)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        Y2 = Y1
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)

        CanvasUGL.Children.Add(p)


        ' The same geometry is added again as a separate stroke-only path, so the outline is not
        ' faded by the fill's opacity.
        p = New Path()
        p.Stroke = Brushes.Gray
        p.StrokeThickness = 2.0
        p.Data = Geometry.Parse(sData)
        CanvasUGL.Children.Add(p)


        '///////////////////////////////////////////////////////////////////////////////////////////////////////////
        'draw chambers
        Call GetChamberBrush(UGModel(Rno))
        p = New Path()


        '////////////////////////////////////////////////////////////////////////////////////
        'new system to account for end cap
        'draw endcaps row by row, end cap overlaps chamber
        Dim cnt As Integer = 0
        ' End cap length in feet. Every chamber is also shifted right by it, so with no end caps
        ' the chambers start right at the end clearance.
        Ys = EndCapLen / InchesPerFt    'ft
        Dim ep As Ellipse
        If Ys > 0 Then
            Xs = UGSpan(Rno) / InchesPerFt
            Ye = Ys * 2
            ep = New Ellipse()
            'draw row by row, end cap (ie ell) after chamber
            For X = 0 To Yu
                If cnt >= Nb(Rno) + UGRows(Rno) Then Exit For
                For Y = 0 To UGRows(Rno) - 1
                    'draw end caps
                    ep = New Ellipse()
                    ep.ToolTip = "End Cap"
                    ep.Fill = EndCapBrush
                    ep.Stroke = CapBdrColor
                    ep.StrokeThickness = 2.0

                    Y1 = YCanvasUGL(Yo - UGSides(Rno) / InchesPerFt - Y * (UGSpan(Rno) + UGSpacing(Rno)) / InchesPerFt)
                    ' A cap starts at the column boundary, while chambers start one cap length
                    ' later and are added afterwards. Chambers therefore cover both halves of
                    ' interior caps, leaving only the outer half visible at each row's ends.
                    X1 = XCanvasUGL(Xe + UGEnds(Rno) / InchesPerFt + X * UGLength(Rno))

                    ' Width is two cap lengths scaled with the horizontal bounds. Height is one
                    ' span plus the stroke, and the top moves up half a stroke, so the border
                    ' aligns with the chamber edges.
                    ep.Width = Ye * CanvasUGL.Width / (xMaxC - xMinC)
                    ep.Height = Xs * CanvasUGL.Height / (yMaxC - yMinC) + ep.StrokeThickness

                    Canvas.SetLeft(ep, X1)
                    Canvas.SetTop(ep, Y1 - ep.StrokeThickness * 0.5)
                    CanvasUGL.Children.Add(ep)
                    cnt += 1
                    If cnt >= Nb(Rno) + UGRows(Rno) Then Exit For
                Next
            Next
        End If


        '///////////////////////////////////////////////////////////////////////////////////////////////////////////
        cnt = 0
        ' Chambers fill column by column, each from the row nearest Yo, so the partial last column
        ' keeps its leftovers in those rows, matching the notch cut by UTop.
        For X = 0 To Yu - 1
            If cnt >= Nb(Rno) Then Exit For
            For Y = 0 To UGRows(Rno) - 1
                'chamber
                p = New Path()
                p.ToolTip = "Chamber"
                sData = ""
                p.Fill = ChamberBrush
                p.Stroke = BdrColor
                p.StrokeThickness = 2.0

                ' A row's edge is Yo minus side clearance minus Y center-to-center steps; its
                ' opposite edge lies one span further.
                Y1 = YCanvasUGL(Yo - UGSides(Rno) / InchesPerFt - Y * (UGSpan(Rno) + UGSpacing(Rno)) / InchesPerFt)
                X1 = XCanvasUGL(Xe + UGEnds(Rno) / InchesPerFt + X * UGLength(Rno) + Ys)

                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                Y2 = YCanvasUGL(Yo - UGSides(Rno) / InchesPerFt - Y * (UGSpan(Rno) + UGSpacing(Rno)) / InchesPerFt - UGSpan(Rno) / InchesPerFt)
                X2 = X1
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                ' The far end is one chamber length on, offset by Ys as well, so adjoining
                ' chambers in a row touch.
                X2 = XCanvasUGL(Xe + UGEnds(Rno) / InchesPerFt + (X + 1) * UGLength(Rno) + 1.0F * Ys)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Y2 = Y1
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                p.Data = Geometry.Parse(sData)
                CanvasUGL.Children.Add(p)

                cnt += 1
                If cnt >= Nb(Rno) Then Exit For
            Next
        Next


        '///////////////////////////////////////////////////////////////////////////////////////////////////////////

        'place dimensions

        'label, add on underground bounding rect width
        lb = New Label()
        lb.Content = Format(Yo, UnitFormat) & " " & UnitFeet
        lb.Foreground = Brushes.Black
        lb.FontFamily = New FontFamily("Arial")
        lb.FontSize = lbFSize

        lb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lbSize = lb.DesiredSize
        Canvas.SetLeft(lb, Xv - 0.5 * lbSize.Width)
        Canvas.SetTop(lb, Yv + 1.0 * lbSize.Height)

        ' Rotation is about the label's top-left corner, so the text reads upward from its
        ' placement point beside the left edge.
        lb.RenderTransformOrigin = New System.Windows.Point(0.0, 0.0)
        'rotate 90 degrees
        lb.RenderTransform = New RotateTransform(-90.0)

        CanvasUGL.Children.Add(lb)


        'label, add on underground bounding rect length
        lb = New Label()
        lb.Content = Format(ULength, UnitFormat) & " " & UnitFeet
        lb.Foreground = Brushes.Black
        lb.FontFamily = New FontFamily("Arial")
        lb.FontSize = lbFSize

        lb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lbSize = lb.DesiredSize
        Canvas.SetLeft(lb, ttx - 0.5 * lbSize.Width)
        Canvas.SetTop(lb, tty - 1.0 * lbSize.Height)
        CanvasUGL.Children.Add(lb)


        'label, Rv as title
        lb = New Label()
        lb.Content = Rv(Rno) & " - " & ChChartTitle
        lb.Foreground = Brushes.Gray
        lb.FontFamily = New FontFamily("Arial Bold")
        lb.FontSize = 24.0
        lb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lbSize = lb.DesiredSize
        ' The title is centered horizontally near the top edge.
        X1 = 0.5 * CanvasUGL.Width - lbSize.Width * 0.5
        Y1 = 0.025 * CanvasUGL.Height
        Canvas.SetLeft(lb, X1)
        Canvas.SetTop(lb, Y1)
        CanvasUGL.Children.Add(lb)


        'label, specify # chambers and overall dimensions
        lb = New Label()
        ' The o.c. figure is span plus spacing, the center-to-center row pitch.
        lb.Content = Nb(Rno).ToString & " Chambers, " & UGRows(Rno).ToString _
            & " Rows @ " & Format(UGSpan(Rno) + UGSpacing(Rno), "0.#") & "-" & UnitIn & " o.c."
        If EndCapLen > 0.0 Then
            Select Case UGModel(Rno)
                ' Models 20 to 22 omit the endcap count; for the others, two per row are reported.
                Case 20 To 22
                Case Else
                    lb.Content = lb.Content & ", " & (UGRows(Rno) * 2).ToString & " Endcaps"
            End Select

        End If
        lb.Content = lb.Content & ", Total Storage = " & Format(TotChStorage(Rno), FormatVol(TotChStorage(Rno))) & " " & UnitVol

        lb.Foreground = Brushes.Gray
        lb.FontFamily = New FontFamily("Arial")
        lb.FontSize = 18.0
        lb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        ' Y1 and lbSize still hold the title's top and size here, so the summary sits 1.15 title
        ' heights lower. lbSize is replaced only afterwards, for centering.
        Y1 = Y1 + lbSize.Height * 1.15
        lbSize = lb.DesiredSize
        X1 = 0.5 * CanvasUGL.Width - lbSize.Width * 0.5
        Canvas.SetLeft(lb, X1)
        Canvas.SetTop(lb, Y1)
        CanvasUGL.Children.Add(lb)


        'label, add on notice
        lb = New Label()

        lb.Content = "*Total Storage includes stone encasement, chambers & applicable endcaps." _
             & " Plan layout for hydraulic design only. Not for construction."

        lb.Foreground = Brushes.Gray
        lb.FontFamily = New FontFamily("Arial Italic")
        lb.FontSize = 11.0
        lb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lbSize = lb.DesiredSize
        ' The notice is pinned to the bottom-left corner, 1% above the bottom.
        Y1 = 0.99 * CanvasUGL.Height - lbSize.Height
        X1 = 0.005 * CanvasUGL.Width
        Canvas.SetLeft(lb, X1)
        Canvas.SetTop(lb, Y1)
        CanvasUGL.Children.Add(lb)

        'plan v section link, Plan 
        sd = "Plan"
        tb = New TextBlock()
        tb.Text = sd
        tb.Name = sd
        tb.Cursor = Input.Cursors.Hand
        tb.IsHitTestVisible = True
        ' Plan is gray when SectionView is set and light gray otherwise, and Section is the
        ' reverse, so the two links always differ.
        If SectionView Then
            tb.Foreground = Brushes.Gray
        Else
            tb.Foreground = Brushes.LightGray
        End If
        tb.FontFamily = New FontFamily("Arial Bold")
        tb.FontSize = 18.0
        tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lbSize = tb.DesiredSize
        X1 = 0.5 * CanvasUGL.Width
        Y1 = 0.9 * CanvasUGL.Height
        ' Plan ends 0.2 of its width left of center. Section reuses this X1 and Y1 and starts 0.2
        ' of its own width right of center.
        Canvas.SetLeft(tb, X1 - 1.2 * lbSize.Width)
        Canvas.SetTop(tb, Y1)
        CanvasUGL.Children.Add(tb)


        'plan v section link, Section
        sd = "Section"
        tb = New TextBlock()
        tb.Text = sd
        tb.Name = sd
        tb.Cursor = Input.Cursors.Hand
        tb.IsHitTestVisible = True
        If SectionView Then
            tb.Foreground = Brushes.LightGray
        Else
            tb.Foreground = Brushes.Gray
        End If
        tb.FontFamily = New FontFamily("Arial Bold")
        tb.FontSize = 18.0
        tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lbSize = tb.DesiredSize
        Canvas.SetLeft(tb, X1 + 0.2 * lbSize.Width)
        Canvas.SetTop(tb, Y1)
        CanvasUGL.Children.Add(tb)

    End Sub
End Class
