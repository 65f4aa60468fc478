' Draws a longitudinal profile of one pond (index Rno) on CanvasSch and rebuilds the canvas from
' scratch on each call. PlotPondSchematicProfile first turns the stage table into paired widths
' and stages. It then picks round axis steps from the largest width and the total depth. In order,
' it adds the grid, axis labels, title, optional shaded storage bands with a one-row legend, the
' pond outline and two clickable captions. Every line is a path mini-language string parsed by
' Geometry.Parse, and many working names (TotalX, xMax, X1, sData, Dy, X, Y) are not declared here
' and are shared with the rest of the class.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports C1.WPF.FlexGrid

Partial Public Class PondDesignWindow
    Inherits Window

    ''' <summary>
    ''' Needs the stage table for Rno and StorageIndex to be filled first. Clearing CanvasSch at the
    ''' start means repeated calls replace the drawing rather than stack on it. The profile is
    ''' mirrored about DistOff, the middle of the x axis, so each width is split half to the left
    ''' and half to the right.
    ''' </summary>
    Public Sub PlotPondSchematicProfile()

        'plot longitudinal profile of pond

        Dim lbl As System.Windows.Controls.Label
        Dim sz As System.Windows.Size

        Dim FontHt As Double = 12
        TotalX = 0
        TotalY = 0

        CanvasSch.Children.Clear()
        Dim CanvasRatio As Double = CanvasSch.Width / CanvasSch.Height

        ' Each array has Grows*4+1 slots, but the loop below fills only indices 0 to nCnt. Area
        ' and A1 keep the raw area and elevation, while Xs and Ys hold the plotted width and stage
        ' of each kept row.
        Dim Area(Grows * 4) As Single
        Dim A1(Grows * 4) As Single
        Dim Xs(Grows * 4) As Single
        Dim Ys(Grows * 4) As Single
        Dim Bvol As Single = 0
        Dim SIndex As Integer = 0
        Dim nCnt As Integer = -1

        Dim XEq As Single = 0
        ' HtStg is the depth of one table row for the regular shape; for example, a depth of 5
        ' over 10 rows gives 0.5.
        Dim HtStg As Single = BtmDepth(Rno) / Grows

        SIndex = StorageIndex

        Dim yMn As Single, xMn As Single
        Dim yMx As Integer, nDiv As Integer, TicSize As Integer
        Dim sv As Single
        Dim xPix As Integer, xT As Integer
        Dim xMaj As Single, yT As Single
        Dim X3 As Single, Y3 As Single
        Dim yLine As Integer

        ' Rows with a zero count are skipped, so nCnt ends as the index of the last kept row and
        ' stays -1 if none are kept. For the irregular case (0), the width is the side of a square
        ' of equal area, so area 400 gives 20. For the regular case (1), it is the trapezoid width
        ' BtmLength + 2·depth·slope; length 20, row 4, HtStg 0.5 and slope 3 give 32.
        For X = 0 To Grows
            If Cnt(SIndex, X, Rno) > 0 Then
                nCnt = nCnt + 1
                Area(nCnt) = Cnt(SIndex, X, Rno)
                A1(nCnt) = Elev(SIndex, X, Rno)
                Select Case SIndex
                    Case 0
                        XEq = CSng(Math.Sqrt(Area(nCnt)))
                        Xs(nCnt) = XEq
                        Ys(nCnt) = Stg(SIndex, X, Rno)
                        ' TotalY ends as the stage of the last kept row, which sets the vertical
                        ' extent of the plot.
                        TotalY = Ys(nCnt)
                        If XEq > TotalX Then TotalX = XEq
                    Case 1
                        Xs(nCnt) = BtmLength(Rno) + 2 * X * HtStg * BtmSS(Rno)
                        Ys(nCnt) = Stg(SIndex, X, Rno)
                        ' TotalX is the full top width at the bottom depth, so it does not depend
                        ' on which rows were kept.
                        TotalX = BtmLength(Rno) + 2 * BtmDepth(Rno) * BtmSS(Rno)
                        TotalY = BtmDepth(Rno)
                End Select
            End If
        Next X
        ' Total storage is read at index nCnt. With one or no kept rows, Bvol stays 0, which also
        ' turns off both kinds of shaded band below.
        If nCnt > 0 Then Bvol = Ts(StorageIndex, nCnt, Rno)

        ' A floor on the width keeps a tiny pond from collapsing the x axis; SIFeetFactor scales
        ' that floor for the unit system in use.
        If TotalX < 10 * SIFeetFactor Then TotalX = 10 * SIFeetFactor
        xMax = Fix(CInt(TotalX))
        yMn = 0
        xMn = 0
        yMx = CInt(yMn + TotalY)
        nDiv = 0
        TicSize = 1

        ' Select Case takes the first matching range, so a shared bound such as 4 falls in the
        ' lower band (metric 4 gives a step of 0.5). Case Else catches any width outside all the
        ' listed ranges and falls back to a step of 1.
        If GoMetric = True Then
            Select Case xMax
                Case 1 To 4
                    sv = 0.5
                Case 4 To 8
                    sv = 1
                Case 8 To 15
                    sv = 2
                Case 15 To 50
                    sv = 5
                Case 50 To 150
                    sv = 10
                Case 150 To 300
                    sv = 20
                Case 300 To 500
                    sv = 25
                Case 500 To 1000
                    sv = 50
                Case Else
                    sv = 1
            End Select
        Else
            Select Case xMax
                Case 1 To 10
                    sv = 1
                Case 10 To 24
                    sv = 2
                Case 24 To 75
                    sv = 5
                Case 75 To 160
                    sv = 10
                Case 160 To 250
                    sv = 20
                Case 250 To 450
                    sv = 25
                Case 450 To 800
                    sv = 50
                Case 800 To 2000
                    sv = 100
                Case Is > 2000
                    sv = 200
                Case Else
                    sv = 1
            End Select
        End If

        ' xMax is rounded up past the next whole step. A 60-foot width picks sv 5, so Fix(60/5)+1
        ' = 13 steps give 65 and xPix 13. An odd count is raised to 14, so the axis spans 70 and
        ' its middle (35) falls on a grid line, which is where DistOff puts the zero label.
        xMax = (Fix(xMax / sv) + 1) * sv
        xPix = Int(xMax / sv)

        If xPix * sv > xMax Then xMax = xMax + sv
        If xPix Mod 2 = 0 Then
            'even
        Else
            xPix = xPix + 1
        End If

        ' These stored bounds are replaced by padded ones further down, before any canvas position
        ' is computed.
        yMin = yMn
        yMax = yMx

        ' The vertical step starts as a six-way split of the depth and is then snapped down to a
        ' multiple of 10, 5, 2 or 1, never below 1. For a depth of 40: Int(40/6) = 6, Fix(0.6)*10
        ' = 0, Fix(1.2)*5 = 5, so the step is 5.
        nDiv = 6 '# divisions
        yMn = 0
        TicSize = Int((yMx - yMn) / nDiv)
        xT = TicSize

        xT = CInt(Fix(TicSize / 10) * 10)

        If xT = 0 Then
            xT = CInt(Fix(TicSize / 5) * 5)
            If xT = 0 Then
                xT = CInt(Fix(TicSize / 2) * 2)
                If xT = 0 Then
                    xT = Fix(TicSize)
                    If xT = 0 Then xT = 1
                End If
            End If
        End If
        ' The division count is recomputed from the snapped step and grows by one when the last
        ' line would not pass the top. With depth 40 and step 5, 8 becomes 9, so yMx becomes 45
        ' and the highest stage sits below the top line. The ElseIf trims a count that overshoots
        ' by a whole step.
        nDiv = CInt((yMx - yMn) / xT)

        If yMn + xT * nDiv <= yMx Then
            nDiv = nDiv + 1
        ElseIf yMn + xT * (nDiv - 1) > yMx Then
            nDiv = nDiv - 1
        End If

        TicSize = xT
        yMx = CInt(yMn + TicSize * nDiv)

        ' The padding leaves room above the top line for the title and headings (12.75% of the
        ' span) and below the base for distance labels and the legend (20%). The x range gets 10%
        ' on each side. These fields are all set before the first call to XCanvasSch or
        ' YCanvasSch.
        yMax = yMx + 0.1275 * TicSize * nDiv
        yMin = yMn - 0.2 * TicSize * nDiv

        xMin = xMn - 0.1 * (sv * xPix)
        xMax = xMn + 1.1 * (sv * xPix)

        'x grid lines

        Dim shp As New System.Windows.Shapes.Path
        ' Numbers are written with the invariant culture so the decimal separator is always a
        ' point, as Geometry.Parse expects. A comma from a local culture would be read as a
        ' separator between two numbers.
        sData = ""
        shp.Stroke = Brushes.LightGray
        shp.StrokeThickness = 1
        shp.IsHitTestVisible = False

        If GoMetric = True Then
            xMaj = TicSize * 4 '# minor divisions within major divisions
        Else
            xMaj = TicSize * 2 '# minor divisions within major divisions
        End If
        xMaj = 2 '# minor divisions within major divisions

        ' X1 and X2 span from xMn to the last vertical line, so each light horizontal line runs
        ' across the whole plot.
        X1 = XCanvasSch(xMn) : X2 = XCanvasSch(xMn + xPix * sv)

        ' With xMaj at 2, each vertical division gets light lines at the half step and the full
        ' step; division 0, for example, draws at 0.5 and 1.0 of TicSize.
        For X = 0 To nDiv - 1
            yT = X
            For Y = 1 To CInt(xMaj)
                yT = yT + 1 / xMaj
                Y1 = YCanvasSch(yMn + yT * TicSize)
                Y2 = Y1
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next Y
        Next X

        shp.Data = Geometry.Parse(sData)
        CanvasSch.Children.Add(shp)

        'y grid lines (Dist)

        Dim shp2 As New System.Windows.Shapes.Path
        ' DistOff is the middle of the x axis. The profile is centred on it, and the distance
        ' labels subtract it, so in the 70-unit example they read from -35 to 35.
        Dim DistOff As Single = xMn + (xPix * sv) * 0.5

        sData = ""
        shp2.Stroke = Brushes.DarkSlateGray
        shp2.StrokeThickness = 1
        shp2.IsHitTestVisible = False

        ' Draws xPix+1 vertical lines. Each starts 1% of the canvas height below the base so it
        ' reaches the distance label placed just under it, and each label is centred on its line
        ' using its measured width.
        For X = 0 To xPix
            X1 = XCanvasSch(xMn + (X * sv))
            X2 = X1
            Y1 = YCanvasSch(yMn) + 1 / 100 * CanvasSch.Height
            Y2 = YCanvasSch(yMx)
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            lbl = New System.Windows.Controls.Label
            lbl.Content = Format(xMn + (X * sv) - DistOff, "0.##")
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New FontFamily("Arial")
            lbl.FontSize = FontHt
            ' Measuring with unlimited space fills DesiredSize without a layout pass, so the
            ' label's width is known for centring before it is added to the canvas.
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = lbl.DesiredSize

            Canvas.SetLeft(lbl, X1 - 1 / 2 * sz.Width)
            Canvas.SetTop(lbl, Y1)
            CanvasSch.Children.Add(lbl)
        Next X

        shp2.Data = Geometry.Parse(sData)
        CanvasSch.Children.Add(shp2)

        'x axis label text

        lbl = New System.Windows.Controls.Label
        If GoMetric = True Then
            lbl.Content = "Dimensions in meters"
        Else
            lbl.Content = "Dimensions in feet"
        End If
        lbl.Foreground = Brushes.Black
        lbl.FontFamily = New FontFamily("Arial italic")
        lbl.FontSize = 12
        lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lbl.DesiredSize
        ' Places the unit caption at the bottom right, inset 1.2 label widths from the right edge.
        X1 = CanvasSch.Width - sz.Width * 1.2
        Y1 = CanvasSch.Height - sz.Height * 1
        Canvas.SetLeft(lbl, X1)
        Canvas.SetTop(lbl, Y1 - sz.Height * 1 / 2)
        CanvasSch.Children.Add(lbl)

        'y axis Elev grid lines

        Dim shp3 As New System.Windows.Shapes.Path
        sData = ""
        shp3.Stroke = Brushes.DarkSlateGray
        shp3.StrokeThickness = 1
        shp3.IsHitTestVisible = False

        For yLine = 0 To nDiv
            ' Each horizontal line reaches 1% of the canvas width past the plot on both sides, and
            ' the labels sit beyond those ends.
            X1 = XCanvasSch(xMn) - 1 / 100 * Me.CanvasSch.Width
            X2 = XCanvasSch(xMn + xPix * sv) + 1 / 100 * Me.CanvasSch.Width
            Y1 = YCanvasSch(yMn + yLine * TicSize)
            Y2 = Y1
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            lbl = New System.Windows.Controls.Label
            lbl.Content = Format(yMn + Elev(SIndex, 0, Rno) + yLine * TicSize, "0.##")
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New FontFamily("Arial")
            lbl.FontSize = FontHt
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = lbl.DesiredSize
            Canvas.SetLeft(lbl, X1 - 1.2 * sz.Width)
            Canvas.SetTop(lbl, Y1 - 1 / 2 * sz.Height)
            CanvasSch.Children.Add(lbl)

            lbl = New System.Windows.Controls.Label
            lbl.Content = Format(yMn + yLine * TicSize, "0.##")
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New FontFamily("Arial")
            lbl.FontSize = FontHt
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = lbl.DesiredSize
            Canvas.SetLeft(lbl, X2 + 1 / 100 * Me.CanvasSch.Width)
            Canvas.SetTop(lbl, Y1 - 1 / 2 * sz.Height)
            CanvasSch.Children.Add(lbl)

        Next yLine

        shp3.Data = Geometry.Parse(sData)
        CanvasSch.Children.Add(shp3)

        lbl = New System.Windows.Controls.Label
        ' UnitFeet supplies the length unit for both vertical axis headings, which sit 1.5 label
        ' heights above the top line.
        lbl.Content = "Elev (" & UnitFeet & ")"
        lbl.Foreground = Brushes.Black
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = FontHt
        lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lbl.DesiredSize
        X1 = XCanvasSch(xMn) - 1 / 100 * Me.CanvasSch.Width
        Y1 = YCanvasSch(yMx)
        Canvas.SetLeft(lbl, X1 - 1.1 * sz.Width)
        Canvas.SetTop(lbl, Y1 - 1.5 * sz.Height)
        CanvasSch.Children.Add(lbl)

        lbl = New System.Windows.Controls.Label
        lbl.Content = "Stage (" & UnitFeet & ")"
        lbl.Foreground = Brushes.Black
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = FontHt
        lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lbl.DesiredSize
        X1 = XCanvasSch(xMn + xPix * sv) + 1 / 100 * Me.CanvasSch.Width
        Y1 = YCanvasSch(yMx)
        Canvas.SetLeft(lbl, X1 - 0 * sz.Width)
        Canvas.SetTop(lbl, Y1 - 1.5 * sz.Height)
        CanvasSch.Children.Add(lbl)

        'Pond name
        lbl = New System.Windows.Controls.Label
        ' The title is centred over the plot above the top line, and FormatVol picks the number
        ' format from the volume's size.
        lbl.Content = Rv(Rno) & " - Pond Profile | Total Stor = " & Format(Bvol, FormatVol(Bvol)) & " " & UnitVol
        lbl.Foreground = System.Windows.Media.Brushes.Gray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = 18
        lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lbl.DesiredSize
        X1 = XCanvasSch(xMn + (xPix * sv) * 0.5)
        Y1 = YCanvasSch(yMx)
        Canvas.SetLeft(lbl, X1 - 0.5 * sz.Width)
        Canvas.SetTop(lbl, Y1 - 1.5 * sz.Height)
        CanvasSch.Children.Add(lbl)

        ' XLgd is the running horizontal offset along the legend row at 92.5% of the canvas
        ' height. Each entry adds a 20-pixel swatch, a 5-pixel gap, its label width and 12 pixels
        ' of spacing. The target and detention legends continue the same row, so the targets come
        ' first.
        Dim XLgd As Single = 0

        ' Bands need the checkbox, ShowStageTargets and a positive total storage. Bvol > 0 also
        ' means nCnt > 0, so Xs and Ys have been filled.
        If ShowTargetsCheck.IsChecked And ShowStageTargets And Bvol > 0 Then
            Dim Rval As Single = 0, nLines As Integer = 0
            SIndex = StorageIndex
            Dim senBrush2 As New SolidColorBrush(Color.FromRgb(37, 141, 218))
            'plot required storage stage target storage levels
            For Y = Idf To 1 Step -1
                ' Events run from Idf down to 1. An event with both storage and a stage target is
                ' shaded. One with storage but no target only stores its volume in Rval, so the
                ' last one stored (the lowest index) drives the note after the loop.
                If ReqStor(Y, Rno) > 0 And StageTarget(Y, Rno) > 0 Then
                    'filled stage storage area
                    Dim shp9 As New Path
                    shp9.Opacity = 0.3
                    shp9.Stroke = senBrush2
                    shp9.StrokeThickness = 1
                    shp9.Fill = senBrush2
                    shp9.ToolTip = "Req Stor " & GetReturnPeriod(Y) & "-yr @ " & Format(ReqStor(Y, Rno), "#,##0") & " (" & UnitVol & ")"

                    sData = ""
                    Select Case SIndex
                        Case 0 'irregular shape
                            'form stage outlines
                            For X = 1 To Grows
                                ' For the irregular shape, the width at the target stage is
                                ' interpolated linearly between the two rows around it. Stages 1.0
                                ' and 2.0 with widths 20 and 30 and a target of 1.4 give 20 +
                                ' 0.4×10/1.0 = 24. The first row at or above the target ends the
                                ' search; if no row reaches it, XEq keeps its previous value.
                                If Stg(SIndex, X, Rno) >= StageTarget(Y, Rno) Then
                                    Dy = StageTarget(Y, Rno) - Stg(SIndex, X - 1, Rno)
                                    Dim DxT As Single = Stg(SIndex, X, Rno) - Stg(SIndex, X - 1, Rno)
                                    Dim X7 As Single = Xs(X - 1), X8 As Single = Xs(X)
                                    XEq = CSng(X7 + Dy * (X8 - X7) / DxT)
                                    Exit For
                                End If
                            Next X

                            ' The band starts at its top-left corner, and its top-right corner is
                            ' held in X3 and Y3 and added last.
                            X1 = XCanvasSch(DistOff - XEq * 1 / 2)
                            Y1 = YCanvasSch(StageTarget(Y, Rno))
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            X3 = XCanvasSch(DistOff + XEq * 1 / 2)
                            Y3 = Y1

                        Case 1 'regular shape
                            ' For the regular shape, the width follows directly from the side
                            ' slope at the target stage. X3 first holds that width and is then
                            ' reused as the canvas x of the top-right corner.
                            X3 = BtmLength(Rno) + 2 * StageTarget(Y, Rno) * BtmSS(Rno)
                            X1 = XCanvasSch(DistOff - X3 * 1 / 2)
                            Y1 = YCanvasSch(StageTarget(Y, Rno))
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            X3 = XCanvasSch(DistOff + X3 * 1 / 2)
                            Y3 = Y1
                    End Select

                    ' The outline runs down the left side through rows strictly between stage 0
                    ' and the target, then across the bottom at row 0. Row 0 is added explicitly
                    ' because the > 0 test leaves it out. The outline then climbs the right side
                    ' and ends at the top-right corner, and the fill closes it back to the start.
                    For X = Grows To 0 Step -1
                        If Ys(X) < StageTarget(Y, Rno) And Ys(X) > 0 Then
                            X2 = XCanvasSch(DistOff - Xs(X) * 1 / 2)
                            Y2 = YCanvasSch(Ys(X))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        End If
                    Next X

                    X2 = XCanvasSch(DistOff - Xs(0) * 1 / 2)
                    Y2 = YCanvasSch(Ys(0))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    X2 = XCanvasSch(DistOff + Xs(0) * 1 / 2)
                    Y2 = YCanvasSch(Ys(0))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    For X = 1 To Grows
                        If Ys(X) < StageTarget(Y, Rno) And Ys(X) > 0 Then
                            X2 = XCanvasSch(DistOff + Xs(X) * 1 / 2)
                            Y2 = YCanvasSch(Ys(X))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        End If
                    Next X

                    sData = sData & " L " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture)

                    shp9.Data = Geometry.Parse(sData)
                    CanvasSch.Children.Add(shp9)

                    'Xlegend label and symbol
                    nLines = nLines + 1
                    Dim shp10 As Path
                    ' This loop runs exactly once, for the entry just counted.
                    For X = nLines To nLines
                        shp10 = New System.Windows.Shapes.Path()
                        shp10.Opacity = 0.3
                        shp10.Stroke = senBrush2
                        shp10.StrokeThickness = 10
                        shp10.Fill = senBrush2

                        X1 = XCanvasSch(xMn) - 1 / 100 * Me.CanvasSch.Width + XLgd
                        ' The swatch is a 20-pixel stroke 10 pixels thick, so it shows as a small
                        ' bar in the band colour.
                        Y1 = Me.CanvasSch.Height * 0.925
                        X2 = X1 + 20
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        shp10.Data = Geometry.Parse(sData)
                        Me.CanvasSch.Children.Add(shp10)
                    Next X

                    lbl = New Controls.Label
                    lbl.Content = "Req Stor " & GetReturnPeriod(Y) & "-yr"
                    lbl.Foreground = Brushes.Black
                    lbl.FontFamily = New FontFamily("Arial italic")
                    lbl.FontSize = 12
                    lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = lbl.DesiredSize
                    X1 = X2 + 5
                    XLgd = XLgd + sz.Width + 20 + 5 + 12
                    Canvas.SetLeft(lbl, X1)
                    Canvas.SetTop(lbl, Y1 - sz.Height * 1 / 2)
                    CanvasSch.Children.Add(lbl)
                ElseIf ReqStor(Y, Rno) > 0 Then
                    Rval = ReqStor(Y, Rno)
                End If
            Next Y

            ' If some event had storage but no stage target, a note at the bottom left reports
            ' that required volume.
            If Rval > 0 Then
                lbl = New Controls.Label
                lbl.Content = "Below estimated required storage of " & Format(Rval, "#,##0") & " (" & UnitVol & ")"
                lbl.Foreground = Brushes.Black
                lbl.FontFamily = New FontFamily("Arial italic")
                lbl.FontSize = 12
                lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = lbl.DesiredSize
                X1 = 5 : Y1 = CanvasSch.Height - sz.Height * 1
                Canvas.SetLeft(lbl, X1)
                Canvas.SetTop(lbl, Y1 - sz.Height * 1 / 2)
                CanvasSch.Children.Add(lbl)
            End If

        End If

        Dim ExtOut As Boolean = False
        ' Up to four extended-detention volumes, from 4 down to 1, are shaded the same way.
        ' GetFSPStage turns each volume into the stage it fills, and a band is drawn only when the
        ' volume and that stage are both positive. Colours come from HGLColors at indices 8, 6, 4
        ' and 2.
        If ShowExtDetCheck.IsChecked And Bvol > 0 Then
            For Y = 4 To 1 Step -1
                Dim Rval As Single = PondCalcs.GetFSPStage(FSpVol(Y, Rno), Rno)
                'plot extended detention storage
                If FSpVol(Y, Rno) > 0 And Rval > 0 Then

                    SIndex = StorageIndex
                    Dim clr As New SolidColorBrush
                    clr = HGLColors(Y * 2)
                    'filled stage storage area
                    Dim shp5 As New Path
                    shp5.Opacity = 0.3
                    shp5.Stroke = clr
                    shp5.StrokeThickness = 1
                    shp5.Fill = clr
                    shp5.ToolTip = FSpDescr(Y, Rno) & " @ " & Format(FSpVol(Y, Rno), "#,##0") & " (" & UnitVol & ")"

                    sData = ""
                    Select Case SIndex
                        Case 0
                            'form stage outlines
                            Dim DxT As Single
                            For X = 1 To Grows
                                ' Uses the same linear interpolation as the stage targets, with
                                ' Rval as the stage to reach; the first row at or above it stops
                                ' the search.
                                If Stg(SIndex, X, Rno) >= Rval Then
                                    Dy = Rval - Stg(SIndex, X - 1, Rno)
                                    DxT = Stg(SIndex, X, Rno) - Stg(SIndex, X - 1, Rno)
                                    Dim X7 As Single = Xs(X - 1), X8 As Single = Xs(X)
                                    XEq = CSng(X7 + Dy * (X8 - X7) / DxT)
                                    Exit For
                                End If
                            Next X

                            X1 = XCanvasSch(DistOff - XEq * 1 / 2)
                            Y1 = YCanvasSch(Rval)
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            X3 = XCanvasSch(DistOff + XEq * 1 / 2)
                            Y3 = Y1
                        Case 1
                            ' As with targets, X3 holds the regular-shape width at stage Rval
                            ' before becoming the canvas x of the top-right corner.
                            X3 = BtmLength(Rno) + 2 * Rval * BtmSS(Rno)
                            X1 = XCanvasSch(DistOff - X3 * 1 / 2)
                            Y1 = YCanvasSch(Rval)
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            X3 = XCanvasSch(DistOff + X3 * 1 / 2)
                            Y3 = Y1
                    End Select

                    For X = Grows To 0 Step -1
                        If Ys(X) < Rval And Ys(X) > 0 Then
                            X2 = XCanvasSch(DistOff - Xs(X) * 1 / 2)
                            Y2 = YCanvasSch(Ys(X))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        End If
                    Next X

                    X2 = XCanvasSch(DistOff - Xs(0) * 1 / 2)
                    Y2 = YCanvasSch(Ys(0))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    X2 = XCanvasSch(DistOff + Xs(0) * 1 / 2)
                    Y2 = YCanvasSch(Ys(0))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    For X = 1 To Grows
                        If Ys(X) < Rval And Ys(X) > 0 Then
                            X2 = XCanvasSch(DistOff + Xs(X) * 1 / 2)
                            Y2 = YCanvasSch(Ys(X))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        End If
                    Next X

                    sData = sData & " L " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture)

                    shp5.Data = Geometry.Parse(sData)
                    CanvasSch.Children.Add(shp5)

                    'Xlegend label and symbol
                    Dim shp7 As New Path()
                    shp7.Opacity = 0.3
                    shp7.Stroke = clr
                    shp7.StrokeThickness = 10
                    shp7.Fill = clr

                    ' Continues the shared legend row from wherever the target entries left XLgd.
                    X1 = XCanvasSch(xMn) - 1 / 100 * Me.CanvasSch.Width + XLgd
                    Y1 = Me.CanvasSch.Height * 0.925
                    X2 = X1 + 20
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    shp7.Data = Geometry.Parse(sData)
                    Me.CanvasSch.Children.Add(shp7)

                    lbl = New Controls.Label
                    lbl.Content = FSpDescr(Y, Rno)
                    lbl.Foreground = Brushes.Black
                    lbl.FontFamily = New FontFamily("Arial italic")
                    lbl.FontSize = 12
                    lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = lbl.DesiredSize
                    X1 = X2 + 5 : XLgd = XLgd + sz.Width + 20 + 5 + 12
                    Canvas.SetLeft(lbl, X1)
                    Canvas.SetTop(lbl, Y1 - sz.Height * 1 / 2)
                    CanvasSch.Children.Add(lbl)

                    ExtOut = True
                End If
            Next Y
        End If

        'plot pond profile
        If nCnt > 0 Then

            'filled stage storage area
            Dim shp5 As New Path
            ' The outline is a thick, semi-transparent green stroke with no fill. It is drawn
            ' after the bands so it lies on top of them.
            shp5.Stroke = Brushes.Green
            shp5.StrokeThickness = 6
            shp5.Opacity = 0.6

            sData = ""
            ' The path starts at the top left of the last kept row, goes down the left side row by
            ' row, crosses the bottom and climbs the right side. Points at stage 0 are raised by
            ' half the stroke width so the thick line's lower edge rests on the base line rather
            ' than hanging below it.
            X1 = XCanvasSch(DistOff - Xs(nCnt) * 1 / 2)
            Y1 = YCanvasSch(Ys(nCnt))
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            For X = nCnt - 1 To 0 Step -1
                X2 = XCanvasSch(DistOff - Xs(X) * 1 / 2)
                If Ys(X) = 0 Then
                    Y2 = YCanvasSch(Ys(X)) - shp5.StrokeThickness * 1 / 2
                Else
                    Y2 = YCanvasSch(Ys(X))
                End If
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next X

            X2 = XCanvasSch(DistOff + Xs(0) * 1 / 2)
            Y2 = YCanvasSch(Ys(0)) - shp5.StrokeThickness * 1 / 2
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            For X = 1 To nCnt
                X2 = XCanvasSch(DistOff + Xs(X) * 1 / 2)
                Y2 = YCanvasSch(Ys(X))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next X

            shp5.Data = Geometry.Parse(sData)
            CanvasSch.Children.Add(shp5)

            Dim shp6 As New Path()
            shp6.Opacity = 0.8
            sData = ""

            shp6.Stroke = Brushes.Green
            shp6.StrokeThickness = 2

            'top width grid lines
            Dim dx6 As Integer = 0
            Dim xPos As Single
            ' Short ticks every tenth of an x step cover the bottom width at stage Ys(0), and they
            ' point upward because canvas y grows downward. The counter dx6 alternates them: odd
            ' ones get a 2% tick with a 4-pixel hook, and even ones a plain 3% tick. As an If
            ' condition, dx6 Mod 2 is true for any nonzero remainder.
            For xPos = DistOff - Xs(0) * 1 / 2 To DistOff + Xs(0) * 1 / 2 Step sv * 0.1
                dx6 = dx6 + 1
                X1 = XCanvasSch(xPos)
                Y1 = YCanvasSch(Ys(0))
                X2 = X1

                If dx6 Mod 2 Then
                    Y2 = Y1 - 1 / 50 * Me.CanvasSch.Height
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    X2 = X2 + 4
                    Y2 = Y2 - 1 / 100 * Me.CanvasSch.Height
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Else
                    Y2 = Y1 - 3 / 100 * Me.CanvasSch.Height
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                End If

            Next xPos

            shp6.Data = Geometry.Parse(sData)
            CanvasSch.Children.Add(shp6)

        End If

        ' Two captions sit side by side around the canvas centre: "Profile" ends at the middle and
        ' "Plan" starts one width past it. Unlike the grid paths, they keep hit testing and a hand
        ' cursor, and their Name values tell them apart.
        Dim ProfileText As New TextBlock
        ProfileText.Text = "Profile"
        ProfileText.Name = "PondProfile"
        ProfileText.Cursor = Cursors.Hand
        ProfileText.IsHitTestVisible = True
        ProfileText.Foreground = Brushes.LightGray
        ProfileText.FontFamily = New FontFamily("Arial Bold")
        ProfileText.FontSize = 18
        ProfileText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = ProfileText.DesiredSize
        X1 = CanvasSch.Width * 0.5 : Y1 = CanvasSch.Height * 0.95
        Canvas.SetLeft(ProfileText, X1 - 1 * sz.Width)
        Canvas.SetTop(ProfileText, Y1)
        CanvasSch.Children.Add(ProfileText)

        Dim PlanText As New TextBlock
        PlanText.Text = "Plan"
        PlanText.Name = "PondPlan"
        PlanText.Cursor = Cursors.Hand
        PlanText.IsHitTestVisible = True
        PlanText.Foreground = Brushes.Gray
        PlanText.FontFamily = New FontFamily("Arial Bold")
        PlanText.FontSize = 18
        PlanText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = PlanText.DesiredSize
        ' X1 still holds the canvas centre here, because nothing after the Profile caption
        ' reassigns it.
        Canvas.SetLeft(PlanText, X1 + 1 * sz.Width)
        Canvas.SetTop(PlanText, Y1)
        CanvasSch.Children.Add(PlanText)

    End Sub

End Class
