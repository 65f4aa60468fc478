' Draws a side-section profile of pond Rno, with its outlets, onto CanvasPlPr, clearing and
' rebuilding the canvas on every call. The method first packs the stage rows into local width and
' stage arrays. It then picks tick spacings and sets the window-level xMin, xMax, yMin and yMax
' before the first XCanvasPlPr or YCanvasPlPr call, so every later shape is given in pond units
' centred on TextX. Shapes are layered in a fixed order: the first free-standing weir, then
' culvert 1 with its riser, headwall or restrictor plate, then one perforated riser, then the
' tailwater, water-surface, action-stage, target and storage-pool overlays, and last the green
' pond outline and the Profile/Plan captions. Canvas children added later paint over earlier ones,
' so this order decides what covers what. Many values live in window fields rather than locals
' (TotalX, TotalY, RiserWid, X1 to Y2, sData, X, Y), so they hold this method's last values after
' it returns.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

#Region " Plot Pond Profile "
    ''' <summary>
    ''' Reads the pond index Rno, StorageIndex, Grows and the per-outlet arrays, and converts
    ''' CanvasPlPr.Width and Height straight into pixel positions. The canvas therefore needs
    ''' explicit sizes; an unset WPF size is NaN and would spread NaN through every coordinate.
    ''' </summary>
    Public Sub PlotPondOutletsProfile()
        ' Plots the pond profile with its outlets

        TotalX = 0!
        TotalY = 0!
        ' Removing the old children keeps repeated calls from stacking a new drawing on top of the
        ' previous one.
        CanvasPlPr.Children.Clear()
        Dim WRat As Double = CanvasPlPr.Width / CanvasPlPr.Height      ' Width to height ratio

        Dim PFt As Double = 12        ' Profile font size

        ' Each array holds Grows * 4 + 1 entries, more than the Grows + 1 rows the loop below can
        ' fill. Unfilled entries stay 0, and the later loops skip them through their StageArr(X) >
        ' 0 tests.
        Dim DepthArr(Grows * 4), ElevArr(Grows * 4) As Single
        Dim DistArr(Grows * 4), StageArr(Grows * 4) As Single
        Dim ttlStorV As Single = 0

        Dim SIdx As Integer = 0, Seg As Integer = -1, PDist As Single = 0, yDis As Single
        ' yDis is the depth of one grid row for the trapezoid case. For example, BtmDepth 6 over
        ' Grows 6 gives 1 unit per row.
        yDis = BtmDepth(Rno) / Grows
        SIdx = StorageIndex
        ' Only rows whose Cnt is positive are stored. They are packed from index 0 by Seg, so Seg
        ' ends as the index of the last stored row, and stays -1 when no row qualifies.
        For X = 0 To Grows
            If Cnt(SIdx, X, Rno) > 0 Then
                Seg += 1
                DepthArr(Seg) = Cnt(SIdx, X, Rno)
                ElevArr(Seg) = Elev(SIdx, X, Rno)
                Select Case SIdx
                    Case Is = 0
                        ' With SIdx 0 the drawn width of a row is the square root of its Cnt
                        ' value, so Cnt 400 gives a width of 20. TotalX keeps the largest width
                        ' seen.
                        PDist = Math.Sqrt(DepthArr(Seg))
                        DistArr(Seg) = PDist
                        StageArr(Seg) = Stg(SIdx, X, Rno)
                        TotalY = StageArr(Seg)
                        If PDist > TotalX Then TotalX = PDist
                    Case Is = 1
                        ' With SIdx 1 the width grows linearly with depth on both sides. For
                        ' example, BtmLength 50, yDis 1, BtmSS 3 at row X 2 gives 50 + 2*2*1*3 =
                        ' 62, and TotalX becomes the top width 50 + 2*6*3 = 86.
                        DistArr(Seg) = BtmLength(Rno) + (2 * X) * yDis * BtmSS(Rno)
                        StageArr(Seg) = Stg(SIdx, X, Rno)
                        TotalX = BtmLength(Rno) + 2 * BtmDepth(Rno) * BtmSS(Rno)
                        TotalY = BtmDepth(Rno)
                End Select
            End If
        Next
        ' The title's total is read from Ts at the last stored index, and only when at least two
        ' rows were stored. Otherwise it stays 0, which also turns off the target and storage-pool
        ' overlays further down, since both require ttlStorV > 0.
        If Seg > 0 Then ttlStorV = Ts(StorageIndex, Seg, Rno)

        ' A narrow pond still gets a plot at least 10 * SIFeetFactor wide, so the axes never
        ' collapse to a few units.
        If TotalX < 10 * SIFeetFactor Then TotalX = 10 * SIFeetFactor
        ' CInt rounds TotalX to a whole number first; for example 37.3 becomes 37.
        xMax = Fix(CInt(TotalX))

        ' Compute the yMin for the inverted culvert (sets up profile plot)
        Dim T0 As Single = 0
        ' When culvert 1 is present and its invert CSI lies below the pond bottom Ele(0), the axis
        ' is dropped to show it. For CSI 98.4 and Ele 100, Fix(-1.6) truncates toward zero to -1,
        ' so T0 = -2.
        If CSR(1, Rno) > 0 And ActiveCulv(1, Rno) And CSI(1, Rno) < Ele(0, Rno) And CSI(1, Rno) > 0 Then T0 = Fix(CSI(1, Rno) - Ele(0, Rno)) - 1

        ' Now X0 is 0
        Dim X0 As Single = 0
        ' YTop takes TotalY rounded to a whole number and becomes the top of the labelled y range
        ' before rounding to the tick step.
        Dim YTop As Integer = TotalY
        Dim TCnt As Integer = 0
        Dim BigMajor As Integer = 1

        Dim BigMajorX As Single
        Dim LogStage As Double

        ' Select the major tick interval on the x-axis from the total width
        If GoMetric Then
            ' Select Case takes the first Case that matches, so a value on a shared boundary gets
            ' the smaller spacing: 4 gives 0.5 and 8 gives 1. Zero, negative values and widths
            ' above 1000 fall to Case Else and get 1.
            LogStage = xMax
            Select Case LogStage
                Case 1 To 4
                    BigMajorX = 0.5
                Case 4 To 8
                    BigMajorX = 1
                Case 8 To 15
                    BigMajorX = 2
                Case 15 To 50
                    BigMajorX = 5
                Case 50 To 150
                    BigMajorX = 10
                Case 150 To 300
                    BigMajorX = 20
                Case 300 To 500
                    BigMajorX = 25
                Case 500 To 1000
                    BigMajorX = 50
                Case Else
                    BigMajorX = 1
            End Select
        Else  ' US
            LogStage = xMax
            ' For the US ranges, widths above 2000 use 200, while 0 and negatives use Case Else
            ' and get 1. For example, a width of 37 lands in 24 To 75 and gets 5.
            Select Case LogStage
                Case 1 To 10
                    BigMajorX = 1
                Case 10 To 24
                    BigMajorX = 2
                Case 24 To 75
                    BigMajorX = 5
                Case 75 To 160
                    BigMajorX = 10
                Case 160 To 250
                    BigMajorX = 20
                Case 250 To 450
                    BigMajorX = 25
                Case 450 To 800
                    BigMajorX = 50
                Case 800 To 2000
                    BigMajorX = 100
                Case Is > 2000
                    BigMajorX = 200
                Case Else
                    BigMajorX = 1
            End Select
        End If
        ' xMax is pushed to the next multiple of the spacing, one full step past the current one
        ' even when it is already a multiple. For example 37 with spacing 5 gives (7 + 1) * 5 =
        ' 40, and 40 would give 45.
        xMax = (Fix(xMax / BigMajorX) + 1) * BigMajorX

        ' xRng is the number of major x intervals, 8 in the example above. An odd count is made
        ' even so that TextX, at half the span, falls on a major line whose label reads 0.
        Dim xRng As Integer = CInt(Int(xMax / BigMajorX))
        Dim ticnt As Integer
        If xRng * BigMajorX > xMax Then xMax += BigMajorX
        If xRng Mod 2 = 0 Then
        Else : xRng += 1
        End If

        ' These provisional y limits are replaced once the tick step is known.
        yMin = T0
        yMax = YTop
        ' *** Make the left and right y-labels the same
        TCnt = 6
        ' Big Y minor is total height of labels divided by number of labels
        BigMajor = CInt(Fix((YTop - T0) / TCnt))   ' Minimum Major for stage & volume
        ticnt = BigMajor
        ' The step is rounded down to a multiple of 10, else of 5, else of 2, else to a whole
        ' number, with a floor of 1. For 7 the multiple of 10 is 0, so the multiple of 5 gives 5;
        ' for a step of 1 every stage gives 0 until Fix(1) = 1.
        ticnt = CInt(Fix(BigMajor / 10) * 10)
        If ticnt = 0 Then
            ticnt = CInt(Fix(BigMajor / 5) * 5)
            If ticnt = 0 Then
                ticnt = CInt(Fix(BigMajor / 2) * 2)
                If ticnt = 0 Then
                    ticnt = Fix(BigMajor)
                    If ticnt = 0 Then ticnt = 1
                End If
            End If
        End If

        ' TCnt becomes the number of intervals at the chosen step. If the top line would still be
        ' at or under YTop, one more interval is added. For T0 0, YTop 45 and step 5: CInt(45 / 5)
        ' = 9, and 0 + 45 <= 45, so TCnt becomes 10.
        TCnt = CInt((YTop - T0) / ticnt)
        ' *** May need to increase TCnt by 1 since TCnt should be number of intervals
        If T0 + (ticnt * TCnt) <= YTop Then
            TCnt += 1
        ElseIf T0 + (ticnt * (TCnt - 1)) > YTop Then
            TCnt -= 1
        End If

        BigMajor = ticnt ' Need this to determine major increment
        ' YTop is lifted to the last labelled line, 50 in the example, so the grid ends on a whole
        ' step.
        YTop = CInt(T0 + (BigMajor * TCnt)) ' Calculate YMax based on major increment

        ' The plotted y range adds 12.75% of the labelled span above (for the title) and 20% below
        ' (for x labels and the legend). For T0 0, step 1 and TCnt 8 this gives yMin -1.6 and yMax
        ' 9.02.
        yMax = YTop + 0.1275 * BigMajor * TCnt
        yMin = T0 - 0.2 * BigMajor * TCnt

        ' The x range adds 10% of the gridded width on each side. For spacing 5 and xRng 8 this
        ' gives xMin -4 and xMax 44; these window fields are set here, before the first
        ' XCanvasPlPr call.
        xMin = X0 - 0.1 * (BigMajorX * xRng)
        xMax = X0 + 1.1 * (BigMajorX * xRng)

        Dim myPath As New Path
        sData = ""
        myPath.Stroke = Brushes.LightGray
        myPath.StrokeThickness = 1
        ' Grid paths ignore hit testing, so the mouse reaches the outlet shapes that carry
        ' tooltips and hand cursors.
        myPath.IsHitTestVisible = False
        ' Use BigMajor to determine smaller number of ticmarks
        Dim BigMi As Single
        If GoMetric Then
            BigMi = BigMajor * 4
        Else
            BigMi = BigMajor * 2
        End If
        ' This assignment sets the value the minor loop uses, two sub-steps per major interval,
        ' whichever unit branch ran above.
        BigMi = 2
        ' Minor lines run the full gridded width, from X0 to X0 + xRng * BigMajorX.
        X1 = XCanvasPlPr(X0)
        X2 = XCanvasPlPr(X0 + (xRng * BigMajorX))
        ' *** draw minor horizontal lines
        Dim YFrac As Single
        ' For each major interval, YFrac steps by 1 / BigMi from the interval's lower line. With
        ' step 5 and T0 0 the lines fall at 2.5, 5, 7.5, 10 and so on, so every second minor line
        ' coincides with a major line.
        For X = 0 To TCnt - 1
            YFrac = X
            For Y = 1 To CInt(BigMi)
                YFrac += 1 / BigMi
                Y1 = YCanvasPlPr(T0 + (YFrac * BigMajor))
                Y2 = Y1
                ' Coordinates are written with InvariantCulture because the path mini-language
                ' read by Geometry.Parse expects a dot decimal and a comma between X and Y; a
                ' comma-decimal culture would make the string unparseable.
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next
        Next
        ' All move/line pairs go into a single Path, so the whole minor grid is one canvas child.
        myPath.Data = Geometry.Parse(sData)
        CanvasPlPr.Children.Add(myPath)


        myPath = New Path
        ' TextX is the middle of the gridded width; pond, outlets and overlays are all centred on
        ' it. For xRng 8 and spacing 5 it is 20.
        Dim TextX As Single = X0 + xRng * BigMajorX * 0.5
        ' *** draw major vertical lines and tics on X-axis
        sData = ""
        myPath.Stroke = Brushes.DarkSlateGray
        myPath.StrokeThickness = 1
        myPath.IsHitTestVisible = False
        ' For each major x line, the line runs from YTop down past T0 by 1% of the canvas height.
        ' WPF y grows downward, so the added pixels make a short tick below the axis.
        For X = 0 To xRng
            X1 = XCanvasPlPr(X0 + (X * BigMajorX))
            Y1 = YCanvasPlPr(T0) + 0.01 * CanvasPlPr.Height
            X2 = X1
            Y2 = YCanvasPlPr(YTop)
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' *** add X-axis labels below the X-axis
            Dim Lbl As New Label()
            ' X labels are measured from the centre, so the example grid reads -20, -15, and on up
            ' to 20.
            Lbl.Content = Format((X0 + (X * BigMajorX)) - TextX, "0.##")
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Lbl.FontSize = PFt
            ' Measuring with unlimited space fills DesiredSize before layout, which lets the label
            ' be centred on its line right away.
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim LblSize As Size = Lbl.DesiredSize
            Canvas.SetLeft(Lbl, X1 - 0.5 * LblSize.Width)
            Canvas.SetTop(Lbl, Y1)
            CanvasPlPr.Children.Add(Lbl)
        Next
        myPath.Data = Geometry.Parse(sData)
        CanvasPlPr.Children.Add(myPath)


        ' Add the scale label for both X & Y axes
        Dim YAx1Label As New Label()
        ' The unit note is anchored to the bottom-right corner by its own measured size, not by
        ' plot coordinates.
        If GoMetric Then
            YAx1Label.Content = "Dimensions in meters"
        Else
            YAx1Label.Content = "Dimensions in feet"
        End If
        YAx1Label.Foreground = Brushes.Black
        YAx1Label.FontFamily = New System.Windows.Media.FontFamily("Arial italic")
        YAx1Label.FontSize = 12
        YAx1Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim LblSize2 As Size = YAx1Label.DesiredSize
        X1 = CanvasPlPr.Width - LblSize2.Width * 1.2
        Y1 = CanvasPlPr.Height - LblSize2.Height * 1
        Canvas.SetLeft(YAx1Label, X1)
        Canvas.SetTop(YAx1Label, Y1 - LblSize2.Height * 0.5)
        CanvasPlPr.Children.Add(YAx1Label)


        ' *** Draw horizontal major lines for each tic on the y-axes
        myPath = New Path
        sData = ""
        myPath.Stroke = Brushes.DarkSlateGray
        myPath.StrokeThickness = 1
        myPath.IsHitTestVisible = False
        ' Draw Y1 axis labels on left side
        For ce As Integer = 0 To TCnt
            X1 = XCanvasPlPr(X0) - 0.01 * CanvasPlPr.Width
            X2 = XCanvasPlPr(X0 + xRng * BigMajorX) + 0.01 * CanvasPlPr.Width
            Y1 = YCanvasPlPr(T0 + (ce * BigMajor))
            Y2 = Y1
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' Add the y-axis text to the left side of the canvas
            Dim YAxLab As New Label()
            ' Left labels show elevation: the axis value plus the bottom elevation Elev(SIdx, 0,
            ' Rno). With Elev 100, T0 -2 and step 1 they read 98, 99, 100 and so on.
            YAxLab.Content = Format((T0 + Elev(SIdx, 0, Rno) + (ce * BigMajor)), "0.##")
            YAxLab.Foreground = Brushes.Black
            YAxLab.FontFamily = New System.Windows.Media.FontFamily("Arial")
            YAxLab.FontSize = PFt
            YAxLab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim YAxLabSize As Size = YAxLab.DesiredSize
            Canvas.SetLeft(YAxLab, X1 - 1.2 * YAxLabSize.Width)
            Canvas.SetTop(YAxLab, Y1 - 0.5 * YAxLabSize.Height)
            CanvasPlPr.Children.Add(YAxLab)

            ' *** Add labels to the right of the canvas
            YAxLab = New Label()
            ' Right labels show the stage itself, measured from the pond bottom, on the same lines
            ' as the left ones: -2, -1, 0 in that example.
            YAxLab.Content = Format((T0 + (ce * BigMajor)), "0.##")
            YAxLab.Foreground = Brushes.Black
            YAxLab.FontFamily = New System.Windows.Media.FontFamily("Arial")
            YAxLab.FontSize = PFt
            YAxLab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            YAxLabSize = YAxLab.DesiredSize
            Canvas.SetLeft(YAxLab, X2 + 0.01 * CanvasPlPr.Width)
            Canvas.SetTop(YAxLab, Y1 - 0.5 * YAxLabSize.Height)
            CanvasPlPr.Children.Add(YAxLab)

        Next
        myPath.Data = Geometry.Parse(sData)
        CanvasPlPr.Children.Add(myPath)

        ' *** Label y-axes
        ' *** Add the first y-axes label
        Dim YAxLabAll As New Label()
        ' UnitFeet supplies the unit text for both axis captions.
        YAxLabAll.Content = "Elev (" & UnitFeet & ")"
        YAxLabAll.Foreground = Brushes.Black
        YAxLabAll.FontFamily = New System.Windows.Media.FontFamily("Arial")
        YAxLabAll.FontSize = PFt
        YAxLabAll.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim YAxLabAllSize As Size = YAxLabAll.DesiredSize
        X1 = XCanvasPlPr(X0) - 0.01 * CanvasPlPr.Width
        Y1 = YCanvasPlPr(YTop)
        Canvas.SetLeft(YAxLabAll, X1 - 1.1 * YAxLabAllSize.Width)
        Canvas.SetTop(YAxLabAll, Y1 - 1.5 * YAxLabAllSize.Height)
        CanvasPlPr.Children.Add(YAxLabAll)

        ' *** Now add the second y-axes label
        YAxLabAll = New Label()
        YAxLabAll.Content = "Stage (" & UnitFeet & ")"

        YAxLabAll.Foreground = Brushes.Black
        YAxLabAll.FontFamily = New System.Windows.Media.FontFamily("Arial")
        YAxLabAll.FontSize = PFt
        YAxLabAll.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        YAxLabAllSize = YAxLabAll.DesiredSize
        X1 = XCanvasPlPr(X0 + (xRng * BigMajorX)) + 0.01 * CanvasPlPr.Width
        Y1 = YCanvasPlPr(YTop)
        Canvas.SetLeft(YAxLabAll, X1 - 0 * YAxLabAllSize.Width)
        Canvas.SetTop(YAxLabAll, Y1 - 1.5 * YAxLabAllSize.Height)
        CanvasPlPr.Children.Add(YAxLabAll)


        ' ADD Graph Title
        Dim PndPlnTitleLabel As New Label()
        ' FormatVol chooses the number format from the value itself. When no storage row was found
        ' ttlStorV is 0 and the title reports 0.
        PndPlnTitleLabel.Content = Rv(Rno) & " - Pond Profile | Total Stor = " &
            Format(ttlStorV, FormatVol(ttlStorV)) & " " & UnitVol
        PndPlnTitleLabel.Foreground = Brushes.Gray
        PndPlnTitleLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
        PndPlnTitleLabel.FontSize = 18
        PndPlnTitleLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim LblSize4 As Size = PndPlnTitleLabel.DesiredSize
        X1 = XCanvasPlPr(X0 + xRng * BigMajorX * 0.5)
        Y1 = YCanvasPlPr(YTop)
        Canvas.SetLeft(PndPlnTitleLabel, X1 - 0.5 * LblSize4.Width)
        Canvas.SetTop(PndPlnTitleLabel, Y1 - 1.5 * LblSize4.Height)
        CanvasPlPr.Children.Add(PndPlnTitleLabel)

        Dim BotX As Single

        ' sCSM records that a riser was drawn. The restrictor-plate height and the
        ' perforated-riser branch below depend on it.
        Dim sCSM As Boolean = False     ' Set if Riser is present

        ' Row W of TwoPts and TwoStage holds up to eight x offsets (from the outlet centre) and
        ' elevations for outlet W. Row 1 is reused later for the riser outline.
        Dim TwoPts(MaxOutlets, 7), TwoStage(MaxOutlets, 7) As Single
        ' Weir openings are drawn down from the current top of the pond.
        Dim PondLR As Single = CurrentTopOfPond(Rno)
        Dim RowPrs As Integer = 0
        '20170213 these vars are used by normal and perf culvert to determine length of weir
        Dim pRight As Single = 0
        Dim pLeft As Single = 0
        Dim W As Integer

        ' Find the first weir to draw according to type by looping through weirs
        For W = 1 To MaxOutlets
            If ActiveWeir(W, Rno) And WSL(W, Rno) > 0 And Not WSM(W, Rno) Then
                Select Case WType(W, Rno)
                    ' Risers fill nothing here and do not exit, so the search moves on to the next
                    ' weir.
                    Case "Riser"
                        ' The riser is drawn with the culvert

                    Case "Rectangular"
                        '20170213 left of zero, right of zero, where zero is the center of the weir
                        TwoPts(W, 0) = WSL(W, Rno) * -0.5
                        TwoStage(W, 0) = PondLR
                        TwoPts(W, 1) = TwoPts(W, 0)
                        TwoStage(W, 1) = WSEL(W, Rno)
                        TwoPts(W, 2) = TwoPts(W, 1) + WSL(W, Rno)
                        TwoStage(W, 2) = WSEL(W, Rno)
                        TwoPts(W, 3) = TwoPts(W, 2)
                        TwoStage(W, 3) = TwoStage(W, 0)
                        pRight = TwoPts(W, 0)
                        pLeft = TwoPts(W, 3)
                        RowPrs = 3
                        Exit For

                    Case "Broad Crested"

                        '20170213 set the effective weir
                        Dim BcExt As Single = PondLR - WSEL(W, Rno)
                        BcExt = BcExt * WSEX(W, Rno)

                        '20170209 draw as trapezoid
                        TwoPts(W, 0) = WSL(W, Rno) * -0.5 - BcExt
                        TwoStage(W, 0) = PondLR
                        TwoPts(W, 1) = TwoPts(W, 0) + BcExt
                        TwoStage(W, 1) = WSEL(W, Rno)
                        TwoPts(W, 2) = TwoPts(W, 1) + WSL(W, Rno)
                        TwoStage(W, 2) = WSEL(W, Rno)
                        TwoPts(W, 3) = TwoPts(W, 2) + BcExt
                        TwoStage(W, 3) = TwoStage(W, 0)
                        pRight = TwoPts(W, 0)
                        pLeft = TwoPts(W, 3)
                        RowPrs = 3
                        Exit For

                    Case "Compound"
                        ' A compound weir is an outer notch of width WSL down to WSELUp, with an
                        ' inner notch of width WSEX centred in it down to WSEL. For WSL 10 and
                        ' WSEX 4 the x points are -5, -5, -2, -2, 2, 2, 5, 5.
                        TwoPts(W, 0) = WSL(W, Rno) * -0.5
                        TwoStage(W, 0) = PondLR
                        TwoPts(W, 1) = TwoPts(W, 0)
                        TwoStage(W, 1) = WSELUp(W, Rno)
                        TwoPts(W, 2) = TwoPts(W, 0) + WSL(W, Rno) * 0.5 - WSEX(W, Rno) * 0.5
                        TwoStage(W, 2) = WSELUp(W, Rno)
                        TwoPts(W, 3) = TwoPts(W, 2)
                        TwoStage(W, 3) = WSEL(W, Rno)
                        TwoPts(W, 4) = TwoPts(W, 3) + WSEX(W, Rno)
                        TwoStage(W, 4) = TwoStage(W, 3)
                        TwoPts(W, 5) = TwoPts(W, 4)
                        TwoStage(W, 5) = WSELUp(W, Rno)
                        TwoPts(W, 6) = TwoPts(W, 0) + WSL(W, Rno)
                        TwoStage(W, 6) = TwoStage(W, 5)
                        TwoPts(W, 7) = TwoPts(W, 6)
                        TwoStage(W, 7) = TwoStage(W, 0)
                        pRight = TwoPts(W, 0)
                        pLeft = TwoPts(W, 7)
                        RowPrs = 7
                        Exit For

                    Case "Cipoletti"
                        '20170209 draw as trapezoid
                        Dim CipExt As Single = PondLR - WSEL(W, Rno)
                        CipExt = CipExt * 0.25
                        TwoPts(W, 0) = WSL(W, Rno) * -0.5 - CipExt
                        TwoStage(W, 0) = PondLR
                        TwoPts(W, 1) = TwoPts(W, 0) + CipExt
                        TwoStage(W, 1) = WSEL(W, Rno)
                        TwoPts(W, 2) = TwoPts(W, 1) + WSL(W, Rno)
                        TwoStage(W, 2) = WSEL(W, Rno)
                        TwoPts(W, 3) = TwoPts(W, 2) + CipExt
                        TwoStage(W, 3) = TwoStage(W, 0)
                        pRight = TwoPts(W, 0)
                        pLeft = TwoPts(W, 3)
                        RowPrs = 3
                        Exit For

                    Case "V-notch"
                        ' For a V-notch, WSL is read as the full notch angle in degrees, and half
                        ' of it is converted to radians. The half top width is the head times the
                        ' tangent: a 90 degree notch with a head of 2 gives EffBase 2 and points
                        ' (-2,top), (0,crest), (2,top).
                        Dim Ang As Double = (WSL(W, Rno) * 0.5) * 2 * Math.PI / 360
                        Dim EffBase As Single = (PondLR - WSEL(W, Rno)) * Math.Tan(Ang)
                        ' A notch whose top width exceeds TotalX raises TotalX.
                        If EffBase * 2 > TotalX And Not WSM(W, Rno) Then TotalX = EffBase * 2
                        TwoPts(W, 0) = 0 - EffBase
                        TwoStage(W, 0) = PondLR
                        TwoPts(W, 1) = TwoPts(W, 0) + EffBase
                        TwoStage(W, 1) = WSEL(W, Rno)
                        TwoPts(W, 2) = TwoPts(W, 0) + 2 * EffBase
                        TwoStage(W, 2) = PondLR
                        pRight = TwoPts(W, 0)
                        pLeft = TwoPts(W, 2)
                        RowPrs = 2
                        Exit For

                End Select
            End If
        Next

        ' *** Now once array is complete, draw the weir as a closed line
        If RowPrs > 0 Then
            ' The weir polygon is shifted by TextX so its centre sits on the pond centre, and
            ' filled white so it blanks out what lies behind it.
            Dim WeirX As Single = TextX
            myPath = New Path()
            sData = ""
            myPath.Stroke = Brushes.White
            myPath.StrokeThickness = 1
            myPath.Fill = Brushes.White
            ' The name carries the array index W, while the tooltip numbers the weir as W - 1.
            myPath.Name = "Weir" & Format(W, "0")
            myPath.ToolTip = WType(W, Rno) & " Weir " & Format(W - 1, "0")
            myPath.Cursor = Cursors.Hand
            ' Elevations are turned into stages by subtracting the bottom elevation Ele(0, Rno),
            ' because the y axis is laid out in stage.
            sData = " M " & Convert.ToString(XCanvasPlPr(TwoPts(W, 0) + WeirX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(TwoStage(W, 0) - Ele(0, Rno)), CultureInfo.InvariantCulture)  ' (pixels)
            For X = 1 To RowPrs
                sData = sData & " L " & Convert.ToString(XCanvasPlPr(TwoPts(W, X) + WeirX), CultureInfo.InvariantCulture) _
                    & "," & Convert.ToString(YCanvasPlPr(TwoStage(W, X) - Ele(0, Rno)), CultureInfo.InvariantCulture)  ' (pixels)
            Next
            ' Returning to the first point closes the filled outline.
            sData = sData & " L " & Convert.ToString(XCanvasPlPr(TwoPts(W, 0) + WeirX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(TwoStage(W, 0) - Ele(0, Rno)), CultureInfo.InvariantCulture)   ' (pixels)

            myPath.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(myPath)

            ' *** Form the outline (gray)
            myPath = New Path()
            sData = ""
            ' The gray outline retraces the same points 1.5 px higher and is left open, so the
            ' pond-top side of the notch carries no edge.
            myPath.Stroke = Brushes.Gray
            myPath.StrokeThickness = 3
            myPath.StrokeStartLineCap = PenLineCap.Round
            myPath.StrokeEndLineCap = PenLineCap.Round

            sData = " M " & Convert.ToString(XCanvasPlPr(TwoPts(W, 0) + WeirX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(TwoStage(W, 0) - Ele(0, Rno)) - 1.5, CultureInfo.InvariantCulture)    ' (pixels)
            For X = 1 To RowPrs
                sData = sData & " L " & Convert.ToString(XCanvasPlPr(TwoPts(W, X) + WeirX), CultureInfo.InvariantCulture) _
                    & "," & Convert.ToString(YCanvasPlPr(TwoStage(W, X) - Ele(0, Rno)) - 1.5, CultureInfo.InvariantCulture)
            Next
            myPath.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(myPath)

        End If

        ' *************************************
        Dim CulvDelta As Single = DistArr(0) * 0.5
        ' CulvDelta, set just above, starts as half the bottom width DistArr(0). That places the
        ' culvert entrance at the pond's bottom edge unless the invert sits above the bottom.
        Dim RiserVert As Single = 0
        ' Culvert 1 is always the one drawn in side view; later blocks reuse W for other outlets.
        W = 1

        ' Add the culvert - culvert dimensions are in feet
        If CulvType(W, Rno) = "Culvert" And CSR(W, Rno) > 0 And ActiveCulv(W, Rno) Then
            ' BotX is the inlet invert as a stage above the bottom. Only a positive value moves
            ' the culvert entrance up the side slope.
            BotX = CSI(1, Rno) - Ele(0, Rno)      ' Set the elevation of the pipe by subtracting the elev from the inlet invert
            If BotX > 0 Then
                Select Case SIdx
                    Case Is = 0
                        ' The side is found by linear interpolation between the two rows that
                        ' bracket BotX. With stages 1.0 and 2.0, widths 40 and 50 and BotX 1.4, Dy
                        ' is 0.4 and PDist = 40 + 0.4 * 10 / 1 = 44, so CulvDelta becomes 22. If
                        ' no row reaches BotX, PDist keeps its last value.
                        For X = 1 To Grows
                            If Stg(SIdx, X, Rno) >= BotX Then
                                Dy = BotX - Stg(SIdx, X - 1, Rno)
                                Dim StgDiv As Single = Stg(SIdx, X, Rno) - Stg(SIdx, X - 1, Rno)
                                Dim Dist0 As Single = DistArr(X - 1)
                                Dim Dist1 As Single = DistArr(X)
                                PDist = Dist0 + (Dy * (Dist1 - Dist0) / StgDiv)
                                Exit For
                            End If
                        Next
                        CulvDelta = PDist * 0.5
                    Case Is = 1
                        ' On the trapezoid the width at BotX comes from the side slope directly,
                        ' and halving it gives the distance from the centre.
                        CulvDelta = BtmLength(Rno) + 2 * BotX * BtmSS(Rno)    ' Distance at the elevation of the bottom of the culvert
                        CulvDelta = CulvDelta * 0.5
                End Select
            End If

            myPath = New Path()
            Dim CulvertTTip As String = ""
            myPath.Name = "Culvert"
            myPath.Cursor = Cursors.Hand
            ' Shape 0 is labelled by CSR alone; other shapes show CSR x CSS, each in UnitIn.
            If CulvShape(W, Rno) = 0 Then
                CulvertTTip = Format(CSR(W, Rno), "0.##") & "-" & UnitIn
            Else
                CulvertTTip = Format(CSR(W, Rno), "0") & " x " & Format(CSS(W, Rno), "0") & "-" & UnitIn
            End If
            Select Case CulvShape(W, Rno)
                Case Is = 0
                    myPath.ToolTip = CulvertTTip & " Culvert"
                Case Is = 1
                    myPath.ToolTip = CulvertTTip & " Rectangular Culvert"
                Case Is = 2
                    myPath.ToolTip = CulvertTTip & " Elliptical Culvert"
            End Select
            Dim CulvSum As Single = 0
            Dim Culv2 As Single = 0
            sData = ""
            ' Shapes 0 and 2 use PipeBrush; shape 1 gets a plain filled box with a heavier edge.
            If CulvShape(W, Rno) = 0 Or CulvShape(W, Rno) = 2 Then
                myPath.Stroke = Brushes.Gray
                myPath.Fill = PipeBrush
                myPath.StrokeThickness = 1
            Else
                myPath.StrokeThickness = 2
                myPath.Stroke = Brushes.Gray
                myPath.Fill = Brushes.WhiteSmoke
            End If

            ' The culvert is plotted from the pond to the right of the plotted section, creating a side view of the pipe
            sData = sData & " M " & Convert.ToString(XCanvasPlPr(CulvDelta + TextX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CSI(W, Rno) - Ele(0, Rno) + CSR(W, Rno) / InchesPerFt), CultureInfo.InvariantCulture)       ' draws up from culvert, not down
            ' The culvert is a rectangle from the entrance at CulvDelta right of centre to the
            ' right end of the grid, CSR / InchesPerFt high above its invert, so the pipe runs off
            ' the plot to the right.
            sData = sData & " H " & Convert.ToString(XCanvasPlPr(X0 + xRng * BigMajorX), CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(YCanvasPlPr(CSI(W, Rno) - Ele(0, Rno)), CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(XCanvasPlPr(CulvDelta + TextX), CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(YCanvasPlPr(CSI(W, Rno) - Ele(0, Rno) + CSR(W, Rno) / InchesPerFt), CultureInfo.InvariantCulture)

            myPath.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(myPath)

            ' Plot the riser that overlaps this culvert
            If ActiveWeir(1, Rno) And WSL(1, Rno) > 0 And WType(1, Rno) = "Riser" Then
                ' The riser is drawn only when weir 1 is an active riser with a length, and then
                ' sCSM switches the restrictor and perforated-riser drawing to their riser forms.
                sCSM = True
                Dim EffSumLen As Single = 0
                ' EffSumLen adds the crest lengths of the other active WSM weirs with a positive
                ' crest; these are the weirs later drawn on the riser wall.
                For Y = 2 To MaxOutlets
                    If WSM(Y, Rno) And WSEL(Y, Rno) > 0 And WSL(Y, Rno) > 0 And ActiveWeir(Y, Rno) Then
                        If WType(Y, Rno) = "V-notch" Then
                            ' A V-notch adds its top width at the riser crest WSEL(1). A 60 degree
                            ' notch with its vertex 1 below the crest adds 1 * tan(30 degrees) *
                            ' 2, about 1.155.
                            Dim EffAng As Double = (WSL(Y, Rno) * 0.5) * 2 * Math.PI / 360
                            ' *** multiply by 2 to include both sides of the notch
                            EffSumLen += (WSEL(1, Rno) - WSEL(Y, Rno)) * Math.Tan(EffAng) * 2
                        Else
                            EffSumLen += WSL(Y, Rno)
                        End If
                    End If
                Next

                ' RiserVert is the wall thickness in plot units, and RiserWid, a window field kept
                ' for the perforated riser below, is the inside width.
                Select Case RiserShape(Rno)
                    Case "Circular"
                        RiserVert = 0.333 * SIFeetFactor
                        ' Total crest length is taken as the circumference, so dividing by pi
                        ' gives the diameter: a length of 12.57 gives about 4.
                        RiserWid = (WSL(W, Rno) + EffSumLen) / Math.PI
                    Case "Box"
                        RiserVert = 0.5 * SIFeetFactor
                        ' For a box, the crest length is split over four equal sides, so a length
                        ' of 16 gives a 4 unit width.
                        RiserWid = (WSL(W, Rno) + EffSumLen) * 0.25
                    Case "Sloped"
                        ' A sloped riser takes its width from WSEX in side view, otherwise from
                        ' WSL, and keeps RiserVert at 0.
                        If SideView Then
                            RiserWid = WSEX(W, Rno)
                        Else
                            RiserWid = WSL(W, Rno)
                        End If
                End Select

                ' *** Form the profile
                ' *** TwoPts() are the x coordinates of the shape, TwoStage() the elevations
                Select Case RiserShape(Rno)
                    Case "Circular", "Box"
                        ' Circular and box risers are a closed rectangle whose outer width
                        ' includes both walls, from the crest WSEL down to the pond bottom.
                        TwoPts(W, 0) = (RiserWid * -0.5) - RiserVert
                        TwoStage(W, 0) = WSEL(W, Rno)
                        TwoPts(W, 1) = (RiserWid * -0.5) + RiserWid + RiserVert
                        TwoStage(W, 1) = TwoStage(W, 0)
                        TwoPts(W, 2) = TwoPts(W, 1)
                        TwoStage(W, 2) = Ele(0, Rno)
                        ' Under the same condition that lowered T0, the riser continues down to
                        ' the culvert invert so it meets the pipe.
                        If CSR(1, Rno) > 0 And ActiveCulv(1, Rno) And CSI(1, Rno) < Ele(0, Rno) And CSI(1, Rno) > 0 Then TwoStage(W, 2) = CSI(1, Rno)
                        TwoPts(W, 3) = TwoPts(W, 0)
                        TwoStage(W, 3) = TwoStage(W, 2)
                        TwoPts(W, 4) = TwoPts(W, 0)
                        TwoStage(W, 4) = TwoStage(W, 0)
                    Case "Sloped"
                        ' The sloped riser's top runs from WSEL at the left to WSELUp at the
                        ' right. Entries 5 and 6 are cleared, and only points 0 to 4 are drawn.
                        TwoPts(W, 0) = (RiserWid * -0.5)
                        TwoStage(W, 0) = WSEL(W, Rno)
                        TwoPts(W, 1) = (RiserWid * -0.5) + RiserWid
                        TwoStage(W, 1) = WSELUp(W, Rno)
                        TwoPts(W, 2) = TwoPts(W, 1)
                        TwoStage(W, 2) = Ele(0, Rno)
                        If CSR(1, Rno) > 0 And ActiveCulv(1, Rno) And CSI(1, Rno) < Ele(0, Rno) And CSI(1, Rno) > 0 Then TwoStage(W, 2) = CSI(1, Rno)
                        TwoPts(W, 3) = TwoPts(W, 0)
                        TwoStage(W, 3) = TwoStage(W, 2)
                        TwoPts(W, 4) = TwoPts(W, 0)
                        TwoStage(W, 4) = TwoStage(W, 0)
                        TwoPts(W, 5) = 0
                        TwoStage(W, 5) = 0
                        TwoPts(W, 6) = 0
                        TwoStage(W, 6) = 0
                End Select

                ' RSLen sets how many line steps follow the first point: four, closing the
                ' five-point outline.
                Dim RSLen As Object = 4 ' *** changed from 3 5/26/16
                myPath = New Path()
                myPath.Name = "Riser"
                myPath.Cursor = Cursors.Hand
                myPath.ToolTip = WType(W, Rno) & " Structure"
                sData = ""
                Select Case RiserShape(Rno)
                    Case Is = "Circular"
                        myPath.Stroke = Brushes.Gray
                        myPath.Fill = RiserBrush
                        myPath.StrokeThickness = 1
                    Case Is = "Box"
                        myPath.Stroke = Brushes.Gray
                        myPath.Fill = Brushes.WhiteSmoke
                        myPath.StrokeThickness = 2
                    Case "Sloped"
                        myPath.Stroke = Brushes.Gray
                        myPath.Fill = Brushes.WhiteSmoke
                        myPath.StrokeThickness = 2
                End Select
                ' Subtracting RiserWid / 2 + RiserVert moves the outline so its right outer edge,
                ' at TwoPts(W,1), falls exactly at CulvDelta + TextX, the culvert entrance. The
                ' left outer edge falls at RiserWid + 2 * RiserVert left of it.
                sData = " M " & Convert.ToString(XCanvasPlPr(CulvDelta + TwoPts(W, 0) + TextX - (RiserWid * 0.5) - RiserVert), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(TwoStage(W, 0) - Ele(0, Rno)), CultureInfo.InvariantCulture)
                For X = 1 To RSLen
                    sData = sData & " L " & Convert.ToString(XCanvasPlPr(CulvDelta + TwoPts(W, X) + TextX - (RiserWid * 0.5) - RiserVert), CultureInfo.InvariantCulture) _
                        & "," & Convert.ToString(YCanvasPlPr(TwoStage(W, X) - Ele(0, Rno)), CultureInfo.InvariantCulture)
                Next
                myPath.Data = Geometry.Parse(sData)
                CanvasPlPr.Children.Add(myPath)

                ' *** Add the weirs in the riser
                For W = 2 To MaxOutlets
                    ' Each active WSM weir with a length is shown as a bar on the riser's left
                    ' wall, from its crest WSEL(W) up to the riser crest WSEL(1).
                    If WSM(W, Rno) And ActiveWeir(W, Rno) And WSL(W, Rno) > 0 Then
                        myPath = New Path()
                        ' Wall thickness is converted to pixels with the canvas width per x unit,
                        ' so the bar matches the wall. For a sloped riser RiserVert is 0, and the
                        ' bar is drawn with zero thickness.
                        myPath.StrokeThickness = RiserVert * CanvasPlPr.Width / (xMax - xMin)
                        myPath.Stroke = Brushes.DimGray
                        myPath.Opacity = 0.8
                        myPath.ToolTip = WType(W, Rno) & " Weir"
                        Y1 = YCanvasPlPr(WSEL(W, Rno) - Ele(0, Rno))
                        ' TwoPts(W,0) is 0 for these weirs, since the weir search only filled a
                        ' non-WSM row. X1 therefore lands on the riser's left outer edge, moved 2
                        ' px inward.
                        X1 = XCanvasPlPr(CulvDelta + TwoPts(W, 0) + TextX - RiserWid - RiserVert * 2) + 2
                        X2 = X1
                        Y2 = YCanvasPlPr(WSEL(1, Rno) - Ele(0, Rno))
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        myPath.Data = Geometry.Parse(sData)
                        CanvasPlPr.Children.Add(myPath)
                    End If
                Next

                ' *** Now add the orifice if active 09/05/12
                For W = 2 To MaxOutlets
                    ' Active orifices (outlets 2 and up) are drawn as bars of wall thickness on
                    ' the same left wall, from their invert up by CSR / InchesPerFt.
                    If CulvType(W, Rno) = "Orifice" And CSR(W, Rno) > 0 And ActiveCulv(W, Rno) Then
                        ' The orifice is attached to the riser
                        myPath = New Path()
                        myPath.StrokeThickness = RiserVert * CanvasPlPr.Width / (xMax - xMin)
                        myPath.Stroke = Brushes.DimGray
                        myPath.Opacity = 0.8
                        myPath.ToolTip = "Orifice"
                        Y1 = YCanvasPlPr(CSI(W, Rno) - Ele(0, Rno))
                        X1 = XCanvasPlPr(CulvDelta + TextX - RiserWid - RiserVert * 2) + 2
                        X2 = X1
                        Y2 = YCanvasPlPr(CSI(W, Rno) + CSR(W, Rno) / InchesPerFt - Ele(0, Rno))
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        myPath.Data = Geometry.Parse(sData)
                        CanvasPlPr.Children.Add(myPath)
                    End If
                Next
            ElseIf CulvType(5, Rno) = "Perf" And CSR(5, Rno) > 0 And ActiveCulv(5, Rno) Then
                ' *** The perforated riser is drawn below
            Else    ' Plot a headwall in place of the riser
                ' Without a riser or a perforated outlet 5, a headwall 1 * SIFeetFactor thick is
                ' drawn just left of the culvert entrance, rising 1.5 times the culvert height
                ' above the invert.
                Dim HdWl As New Path()
                Dim HdWlData As String = ""
                Dim HdWl_Y2 As Single = 0
                HdWl.ToolTip = CulvType(1, Rno) & " Headwall"
                HdWl.Stroke = Brushes.Gray
                HdWl.Fill = Brushes.WhiteSmoke
                HdWl.StrokeThickness = 2
                Y1 = YCanvasPlPr(CSI(1, Rno) - Ele(0, Rno))
                Y2 = YCanvasPlPr(CSI(1, Rno) - Ele(0, Rno) + (CSR(1, Rno) * 1.5 / InchesPerFt))
                HdWl_Y2 = Y2
                ' Draws a 1 foot thick headwall
                Dim HdWlThick As Single = 1 * SIFeetFactor
                X1 = XCanvasPlPr(CulvDelta + TextX - HdWlThick)
                X2 = XCanvasPlPr(CulvDelta + TextX)
                HdWlData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                HdWlData = HdWlData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                HdWlData = HdWlData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                HdWlData = HdWlData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                HdWlData = HdWlData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                HdWl.Data = Geometry.Parse(HdWlData)
                CanvasPlPr.Children.Add(HdWl)
            End If

            ' CSRPType 1 is a plate at height CSRP; 2 is a plate with an orifice of diameter
            ' CSRPDia. Any other value draws no plate.
            Select Case CSRPType(1, Rno)
                ' Draw the restrictor plate on the culvert
                Case Is = 1
                    ' The plate is drawn only when CSRP lies strictly between CSI and CSI + CSR / InchesPerFt.
                    If CSRP(1, Rno) > CSI(1, Rno) And CSRP(1, Rno) < CSI(1, Rno) + CSR(1, Rno) / InchesPerFt Then
                        ' The plate is only drawn when CSRP lies strictly inside the culvert
                        ' opening; a plate at or above the crown draws nothing.
                        Dim CulvRestrictor As New Path()
                        CulvRestrictor.StrokeThickness = 6
                        CulvRestrictor.Stroke = Brushes.SlateGray
                        CulvRestrictor.Fill = Brushes.SlateGray
                        CulvRestrictor.ToolTip = "Restrictor Plate"
                        CulvRestrictor.Name = "Restrictor"
                        Y1 = YCanvasPlPr(CSRP(1, Rno) - Ele(0, Rno))
                        ' With a riser the plate spans one culvert height above CSRP; without one
                        ' it reaches 1.25 culvert heights above the invert so it shows against the
                        ' headwall.
                        If sCSM Then
                            Y2 = YCanvasPlPr(CSRP(1, Rno) - Ele(0, Rno) + CSR(1, Rno) / InchesPerFt)
                        Else
                            Y2 = YCanvasPlPr(CSI(1, Rno) - Ele(0, Rno) + 1.25 * CSR(1, Rno) / InchesPerFt)
                        End If
                        ' Moving back by half the 6 px stroke keeps the plate's right edge on the
                        ' culvert entrance.
                        X1 = XCanvasPlPr(CulvDelta + TextX) - CulvRestrictor.StrokeThickness * 0.5
                        X2 = X1
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        CulvRestrictor.Data = Geometry.Parse(sData)
                        CanvasPlPr.Children.Add(CulvRestrictor)
                    End If

                ' For the orifice plate, the plate starts at the invert and is not limited to the
                ' opening; the opening is then painted over it.
                Case Is = 2
                    ' Orifice in a restrictor plate on the culvert
                    Dim CulvRestrictor As New Path()
                    CulvRestrictor.StrokeThickness = 6
                    CulvRestrictor.Stroke = Brushes.SlateGray
                    CulvRestrictor.Fill = Brushes.SlateGray
                    CulvRestrictor.ToolTip = "Restrictor Plate"
                    CulvRestrictor.Name = "Restrictor"
                    Y1 = YCanvasPlPr(CSI(1, Rno) - Ele(0, Rno))
                    If sCSM Then
                        Y2 = YCanvasPlPr(CSRP(1, Rno) - Ele(0, Rno) + CSR(1, Rno) / InchesPerFt)
                    Else
                        Y2 = YCanvasPlPr(CSI(1, Rno) - Ele(0, Rno) + 1.25 * CSR(1, Rno) / InchesPerFt)
                    End If
                    X1 = XCanvasPlPr(CulvDelta + TextX) - CulvRestrictor.StrokeThickness * 0.5
                    X2 = X1
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    CulvRestrictor.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(CulvRestrictor)

                    ' Draw the orifice
                    CulvRestrictor = New Path()
                    ' A WhiteSmoke bar from CSRP up by CSRPDia / InchesPerFt is drawn after the
                    ' plate so the opening shows through it.
                    CulvRestrictor.StrokeThickness = 6
                    CulvRestrictor.Stroke = Brushes.WhiteSmoke
                    CulvRestrictor.Fill = Brushes.WhiteSmoke
                    CulvRestrictor.ToolTip = "Restrictor Plate"
                    CulvRestrictor.Name = "Restrictor"
                    Y1 = YCanvasPlPr(CSRP(1, Rno) - Ele(0, Rno))
                    Y2 = YCanvasPlPr(CSRP(1, Rno) - Ele(0, Rno) + CSRPDia(1, Rno) / InchesPerFt)
                    X1 = XCanvasPlPr(CulvDelta + TextX) - CulvRestrictor.StrokeThickness * 0.5
                    X2 = X1
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    CulvRestrictor.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(CulvRestrictor)
            End Select
        End If


        ' Only the first active perforated outlet from index 2 upward is drawn; Exit For stops the
        ' search after it.
        For W = 2 To MaxOutlets
            ' *** 02/21/2013 - Add the perforated riser (keyhole structures)
            If CulvType(W, Rno) = "Perf" And CSR(W, Rno) > 0 And ActiveCulv(W, Rno) Then
                ' When a riser was drawn, the perforations show as a 6 px plate on the riser's
                ' left outer edge, from CSI(W) up by RL(W, Rno).
                If sCSM Then
                    ' Draw an orifice plate on the riser
                    Dim RiserCircle2 As New Path()
                    RiserCircle2.Name = "PerfRiser"
                    RiserCircle2.Cursor = Cursors.Hand
                    RiserCircle2.ToolTip = RiserCircle2.Name & " as Orifice Plate"
                    sData = ""
                    RiserCircle2.Fill = Brushes.SlateGray
                    RiserCircle2.Stroke = Brushes.SlateGray
                    RiserCircle2.StrokeThickness = 6
                    Y1 = YCanvasPlPr(CSI(W, Rno) - Ele(0, Rno))
                    Y2 = YCanvasPlPr(CSI(W, Rno) - Ele(0, Rno) + RL(W, Rno))
                    ' TwoPts(1,0) is still the riser's left outer x, so this sum lands on the same
                    ' wall edge as the riser outline.
                    X1 = XCanvasPlPr(CulvDelta + TwoPts(1, 0) + TextX - (RiserWid * 0.5) - RiserVert)
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    RiserCircle2.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(RiserCircle2)
                Else
                    ' The perforated riser is plotted as a rectangle
                    RiserWid = 2 * SIFeetFactor
                    ' Without a riser the perforated riser is a box 2 * SIFeetFactor wide, widened
                    ' to TempVert when CSM(W) is set and TempVert is larger.
                    Dim TempVert As Single = (CSS(1, Rno) * CSN(1, Rno) + CSS(1, Rno)) / InchesPerFt
                    If CSM(W, Rno) And RiserWid < TempVert Then RiserWid = TempVert
                    ' PerfLen is typed Object, so the arithmetic below is late bound and the loop
                    ' bounds take whatever numeric value results.
                    Dim PerfLen As Object = 4
                    Dim PerfPts(PerfLen), PerfStage(PerfLen) As Single
                    PerfPts(0) = RiserWid * -0.5
                    ' The box top sits half an opening above the top row at CSI + RL, and its
                    ' bottom is the pond bottom.
                    PerfStage(0) = CSI(W, Rno) + RL(W, Rno) + CSR(W, Rno) / InchesPerFt * 0.5
                    PerfPts(1) = PerfPts(0) + RiserWid
                    PerfStage(1) = PerfStage(0)
                    PerfPts(2) = PerfPts(1)
                    PerfStage(2) = Ele(0, Rno)
                    PerfPts(3) = PerfPts(0)
                    PerfStage(3) = PerfStage(2)
                    PerfPts(4) = PerfPts(0)
                    PerfStage(4) = PerfStage(0)
                    Dim RiserCircle2 As New Path()
                    RiserCircle2.Name = "PerfRiser"
                    RiserCircle2.Cursor = Cursors.Hand
                    RiserCircle2.ToolTip = RiserCircle2.Name
                    sData = ""
                    RiserCircle2.Fill = RiserBrush
                    RiserCircle2.Stroke = Brushes.Gray
                    RiserCircle2.StrokeThickness = 2
                    ' Subtracting RiserWid / 2 puts the box's right edge at CulvDelta + TextX,
                    ' against the culvert entrance.
                    sData = " M " & Convert.ToString(XCanvasPlPr(PerfPts(0) + TextX + CulvDelta - (RiserWid * 0.5)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(PerfStage(0) - Ele(0, Rno)), CultureInfo.InvariantCulture)
                    For X = 1 To PerfLen
                        sData = sData & " L " & Convert.ToString(XCanvasPlPr(PerfPts(X) + TextX + CulvDelta - (RiserWid * 0.5)), CultureInfo.InvariantCulture) _
                            & "," & Convert.ToString(YCanvasPlPr(PerfStage(X) - Ele(0, Rno)), CultureInfo.InvariantCulture)
                    Next
                    RiserCircle2.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(RiserCircle2)

                    ' Draw the rows of perforations across the riser
                    PerfLen = (RL(W, Rno) / (CSR(W, Rno) / InchesPerFt)) + 2
                    ' PerfLen, just reassigned, becomes the number of bars: rows by opening height
                    ' plus 2. For RL 3 and CSR / InchesPerFt of 0.5 it is 8, so each array holds
                    ' 25 entries.
                    Dim BarStage(PerfLen * 3 + 1), BarPts(PerfLen * 3 + 1) As Single
                    For X = 0 To PerfLen * 3 - 3 Step 3
                        myPath = New Path()
                        BarPts(X) = -RiserWid * 0.5
                        ' X steps by 3 up to PerfLen * 3 - 3, and the stage is scaled by the same
                        ' divisor. The bars therefore run evenly from CSI to CSI + RL; with
                        ' PerfLen 8, X goes 0 to 21 and gives eight bars.
                        BarStage(X) = CSI(W, Rno) + RL(W, Rno) / (PerfLen * 3 - 3) * X
                        BarPts(X + 1) = RiserWid * 0.5
                        BarStage(X + 1) = BarStage(X)
                        sData = ""
                        myPath.Stroke = Brushes.Gray
                        myPath.StrokeThickness = 6
                        sData = sData & " M " & Convert.ToString(XCanvasPlPr(BarPts(X) + TextX + CulvDelta - (RiserWid * 0.5)), CultureInfo.InvariantCulture) _
                            & "," & Convert.ToString(YCanvasPlPr(BarStage(X) - Ele(0, Rno)), CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(XCanvasPlPr(BarPts(X + 1) + TextX + CulvDelta - (RiserWid * 0.5)), CultureInfo.InvariantCulture) _
                            & "," & Convert.ToString(YCanvasPlPr(BarStage(X + 1) - Ele(0, Rno)), CultureInfo.InvariantCulture)
                        myPath.Data = Geometry.Parse(sData)
                        CanvasPlPr.Children.Add(myPath)
                    Next
                End If
                ' Leaving here means a second perforated outlet is never drawn.
                Exit For
            End If
        Next
        ' *** Add the tailwater line
        If Tail(Rno) > Ele(0, Rno) Then
            ' The tailwater is shown only when it is above the pond bottom, as a line at its stage
            ' from the pond's right side to the right end of the grid.
            Dim TwStg As Single = Tail(Rno) - Ele(0, Rno)
            Dim TwTS As New Path()
            TwTS.Name = "Tailwater"
            TwTS.ToolTip = "Tailwater"
            TwTS.Cursor = Cursors.Hand
            sData = ""
            TwTS.Stroke = IDFColors(5)
            TwTS.StrokeThickness = 4
            TwTS.Opacity = 0.7
            Select Case SIdx
                Case Is = 0
                    ' The same row interpolation finds the side at the tailwater stage. If no row
                    ' reaches it, PDist keeps its previous value.
                    For X = 1 To Grows
                        If Stg(SIdx, X, Rno) >= TwStg Then
                            Dy = TwStg - Stg(SIdx, X - 1, Rno)
                            Dim StgDiv As Single = Stg(SIdx, X, Rno) - Stg(SIdx, X - 1, Rno)
                            Dim Dist0 As Single = DistArr(X - 1)
                            Dim Dist1 As Single = DistArr(X)
                            PDist = Dist0 + (Dy * (Dist1 - Dist0) / StgDiv)
                            Exit For
                        End If
                    Next
                    X1 = XCanvasPlPr(TextX + PDist * 0.5)
                    Y1 = YCanvasPlPr(TwStg)
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    X2 = XCanvasPlPr((X0 + (xRng * BigMajorX)))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                Case Is = 1
                    ' On the trapezoid the side at that stage comes straight from the side slope,
                    ' halved to measure from the centre.
                    X1 = BtmLength(Rno) + 2 * TwStg * BtmSS(Rno)    ' Width of the pond at the tailwater stage
                    X1 = XCanvasPlPr(TextX + X1 * 0.5)
                    Y1 = YCanvasPlPr(TwStg)
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    X2 = XCanvasPlPr((X0 + (xRng * BigMajorX)))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            End Select

            TwTS.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(TwTS)

        End If

        ' Draw the water surface line for the return period
        Dim lblWid, midPt As Single
        Dim ptlOff As Single = 0    ' Offset of the legend entries
        ' The return-period water surface is drawn only when HGLOn is set and Mel(0, IdfIndex) has
        ' a positive value.
        If HGLOn And Mel(0, IdfIndex) > 0 Then
            ' When HGL is turned on, show the WSL for the return period
            SIdx = StorageIndex
            ' This color is shared with the target overlay below, so both read as the same return
            ' period.
            Dim IDFWQDColor As New SolidColorBrush(System.Windows.Media.Color.FromRgb(37, 141, 218))
            ' Mel is an elevation, so it is turned into a stage the same way as the other outlets.
            Dim WsElev As Single = Mel(0, IdfIndex) - Ele(0, Rno)

            ' *** Select the row in the trial route grid
            For Y = 0 To TrialRoutGrid.Rows.Count - 1
                ' The trial-route row whose header matches the return period is selected, keeping
                ' the table in step with the plot.
                If TrialRoutGrid.RowHeaders(Y, 0) = GetReturnPeriod(IdfIndex) Then
                    TrialRoutGrid.Select(Y, -1)
                    Exit For
                End If
            Next

            ' Y is reused: after the grid search it holds IdfIndex for the ActiveP check and the
            ' legend text.
            Y = IdfIndex
            If ActiveP(Y) Then
                Dim myOtlPath As New Path()
                myOtlPath.Opacity = 0.45
                myOtlPath.Stroke = IDFWQDColor
                myOtlPath.StrokeThickness = 1
                myOtlPath.Fill = IDFWQDColor
                sData = ""

                ' The fill starts on the left side at the water stage; midPt and lblWid keep the
                ' right end as canvas x and y, despite their names.
                Select Case SIdx
                    Case Is = 0
                        For X = 1 To Grows
                            If Stg(SIdx, X, Rno) >= WsElev Then
                                Dy = WsElev - Stg(SIdx, X - 1, Rno)
                                Dim StgDiv As Single = Stg(SIdx, X, Rno) - Stg(SIdx, X - 1, Rno)
                                Dim Dist0 As Single = DistArr(X - 1)
                                Dim Dist1 As Single = DistArr(X)
                                PDist = Dist0 + (Dy * (Dist1 - Dist0) / StgDiv)
                                Exit For
                            End If
                        Next
                        X1 = XCanvasPlPr(TextX - PDist * 0.5)
                        Y1 = YCanvasPlPr(WsElev)
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        midPt = XCanvasPlPr(TextX + PDist * 0.5)
                        lblWid = Y1
                    Case Is = 1
                        midPt = BtmLength(Rno) + 2 * WsElev * BtmSS(Rno)    ' Width of the pond at the water surface
                        X1 = XCanvasPlPr(TextX - midPt * 0.5)
                        Y1 = YCanvasPlPr(WsElev)
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        midPt = XCanvasPlPr(TextX + midPt * 0.5)
                        lblWid = Y1

                End Select
                ' The walk goes down the left side through stored rows below the surface, across
                ' the bottom row, then up the right side, and closes at midPt. The result is a
                ' filled water body shaped like the pond.
                For X = Grows To 0 Step -1
                    If StageArr(X) < WsElev And StageArr(X) > 0 Then
                        X2 = XCanvasPlPr(TextX - DistArr(X) * 0.5)
                        Y2 = YCanvasPlPr(StageArr(X))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    End If
                Next
                X2 = XCanvasPlPr(TextX - DistArr(0) * 0.5)
                Y2 = YCanvasPlPr(StageArr(0))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                X2 = XCanvasPlPr(TextX + DistArr(0) * 0.5)
                Y2 = YCanvasPlPr(StageArr(0))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                For X = 1 To Grows
                    If StageArr(X) < WsElev And StageArr(X) > 0 Then
                        X2 = XCanvasPlPr(TextX + DistArr(X) * 0.5)
                        Y2 = YCanvasPlPr(StageArr(X))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    End If
                Next
                ' *** Close the line at the water surface
                sData = sData & " L " & Convert.ToString(midPt, CultureInfo.InvariantCulture) & "," & Convert.ToString(lblWid, CultureInfo.InvariantCulture)
                ' The shape is the polygon just built, ending at the right side of the water
                ' surface.
                myOtlPath.Data = Geometry.Parse(sData)
                CanvasPlPr.Children.Add(myOtlPath)

                myOtlPath = New Path()
                myOtlPath.Opacity = 0.45
                myOtlPath.Stroke = IDFWQDColor
                myOtlPath.StrokeThickness = 10
                myOtlPath.Fill = IDFWQDColor
                ' Draw a sample line and the label
                X1 = XCanvasPlPr(X0) - 0.01 * CanvasPlPr.Width
                ' Legend entries sit at 92% of the canvas height and start at the left grid edge.
                Y1 = CanvasPlPr.Height * 0.92
                X2 = X1 + 20
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                myOtlPath.Data = Geometry.Parse(sData)
                CanvasPlPr.Children.Add(myOtlPath)
                Dim RPLabel As New Label()
                RPLabel.Content = GetReturnPeriod(Y) & "-yr Water Surface"
                RPLabel.Foreground = Brushes.Black
                RPLabel.FontFamily = New System.Windows.Media.FontFamily("Arial italic")
                RPLabel.FontSize = 12
                RPLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim RPLabelSize As Size = RPLabel.DesiredSize
                X1 = X2 + 5
                ' ptlOff grows by each label's width plus 20 for the sample line, 5 for the gap
                ' and 12 of spacing, so the next entry moves right. For a 100 px label it grows by
                ' 137.
                ptlOff = ptlOff + RPLabelSize.Width + 20 + 5 + 12
                Canvas.SetLeft(RPLabel, X1)
                Canvas.SetTop(RPLabel, Y1 - RPLabelSize.Height * 0.5)
                CanvasPlPr.Children.Add(RPLabel)
            End If
        End If

        ' Draw the Action Stage
        If PlPrPlotElev > Ele(0, Rno) Then
            ' The action stage is drawn only when PlPrPlotElev is above the pond bottom.
            Dim AStgBrush As New SolidColorBrush(System.Windows.Media.Color.FromRgb(32, 170, 190))
            Dim WsElev As Single = PlPrPlotElev - Ele(0, Rno)
            Dim myOA1 As New Path()
            myOA1.Stroke = AStgBrush
            ' With HGLOn it is a solid 4 px line only; otherwise it becomes a translucent filled
            ' pool.
            If HGLOn Then
                myOA1.StrokeThickness = 4
                myOA1.Opacity = 1
            Else
                myOA1.Fill = AStgBrush
                myOA1.StrokeThickness = 1
                myOA1.Opacity = 0.55
            End If

            sData = ""
            SIdx = StorageIndex
            Select Case SIdx
                Case Is = 0
                    For X = 1 To Grows
                        If Stg(SIdx, X, Rno) >= WsElev Then
                            Dy = WsElev - Stg(SIdx, X - 1, Rno)
                            Dim StgDiv As Single = Stg(SIdx, X, Rno) - Stg(SIdx, X - 1, Rno)
                            Dim Dist0 As Single = DistArr(X - 1)
                            Dim Dist1 As Single = DistArr(X)
                            PDist = Dist0 + (Dy * (Dist1 - Dist0) / StgDiv)
                            Exit For
                        End If
                    Next
                    X1 = XCanvasPlPr(TextX - PDist * 0.5)
                    ' The 2 px downward offset keeps the line from sitting exactly on the
                    ' water-surface overlay's edge.
                    Y1 = YCanvasPlPr(WsElev) + 2
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    midPt = XCanvasPlPr(TextX + PDist * 0.5)
                    lblWid = Y1
                Case Is = 1
                    midPt = BtmLength(Rno) + 2 * WsElev * BtmSS(Rno)    ' Width of the pond at the action stage
                    X1 = XCanvasPlPr(TextX - midPt * 0.5)
                    Y1 = YCanvasPlPr(WsElev) + 2
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    midPt = XCanvasPlPr(TextX + midPt * 0.5)
                    lblWid = Y1

            End Select
            ' Skipping the side walk under HGLOn leaves the path as a single segment across the
            ' pond.
            If Not HGLOn Then
                For X = Grows To 0 Step -1
                    If StageArr(X) < WsElev And StageArr(X) > 0 Then
                        X2 = XCanvasPlPr(TextX - DistArr(X) * 0.5)
                        Y2 = YCanvasPlPr(StageArr(X))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    End If
                Next
                X2 = XCanvasPlPr(TextX - DistArr(0) * 0.5)
                Y2 = YCanvasPlPr(StageArr(0))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                X2 = XCanvasPlPr(TextX + DistArr(0) * 0.5)
                Y2 = YCanvasPlPr(StageArr(0))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                For X = 1 To Grows
                    If StageArr(X) < WsElev And StageArr(X) > 0 Then
                        X2 = XCanvasPlPr(TextX + DistArr(X) * 0.5)
                        Y2 = YCanvasPlPr(StageArr(X))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    End If
                Next
            End If
            ' *** Close the line at the water surface
            sData = sData & " L " & Convert.ToString(midPt, CultureInfo.InvariantCulture) & "," & Convert.ToString(lblWid, CultureInfo.InvariantCulture)
            myOA1.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(myOA1)
        End If

        ' The target overlay needs the checkbox ticked, HGLOn off, ShowStageTargets on and a
        ' stored volume; a tick box that is unset counts as not ticked.
        If TargetQCheck.IsChecked And Not HGLOn And ShowStageTargets And ttlStorV > 0 Then
            ' If HGL is on, the HGL has control of the axes
            SIdx = StorageIndex

            ' Show the target stage for the selected return period
            Dim IDFWQDColor As New SolidColorBrush(System.Windows.Media.Color.FromRgb(37, 141, 218))

            ' *** Select the row in the trial route grid
            For Y = 0 To TrialRoutGrid.Rows.Count - 1
                ' As for the water surface, the matching trial-route row is selected first.
                If TrialRoutGrid.RowHeaders(Y, 0) = GetReturnPeriod(IdfIndex) Then
                    TrialRoutGrid.Select(Y, -1)
                    Exit For
                End If
            Next

            Y = IdfIndex
            ' *** Draw the stage target
            If ActiveP(Y) Then
                ' Both a required storage and a stage target must be positive before anything is
                ' drawn for the target.
                If ReqStor(Y, Rno) > 0 And StageTarget(Y, Rno) > 0 Then
                    Dim myOTPath As New Path()
                    myOTPath.Opacity = 0.45
                    myOTPath.Stroke = IDFWQDColor
                    myOTPath.StrokeThickness = 6
                    myOTPath.Fill = IDFWQDColor

                    sData = ""
                    ' StageTarget is already a stage, so it is used without subtracting Ele.
                    Select Case SIdx
                        Case Is = 0
                            For X = 1 To Grows
                                If Stg(SIdx, X, Rno) >= StageTarget(Y, Rno) Then
                                    Dy = StageTarget(Y, Rno) - Stg(SIdx, X - 1, Rno)
                                    Dim StgDiv As Single = Stg(SIdx, X, Rno) - Stg(SIdx, X - 1, Rno)
                                    Dim Dist0 As Single = DistArr(X - 1)
                                    Dim Dist1 As Single = DistArr(X)
                                    PDist = Dist0 + (Dy * (Dist1 - Dist0) / StgDiv)
                                    Exit For
                                End If
                            Next
                            X1 = XCanvasPlPr(TextX - PDist * 0.5)
                            Y1 = YCanvasPlPr(StageTarget(Y, Rno))
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            midPt = XCanvasPlPr(TextX + PDist * 0.5)
                            lblWid = Y1
                        Case Is = 1
                            midPt = BtmLength(Rno) + 2 * StageTarget(Y, Rno) * BtmSS(Rno)    ' Width of the pond at the target stage
                            X1 = XCanvasPlPr(TextX - midPt * 0.5)
                            Y1 = YCanvasPlPr(StageTarget(Y, Rno))
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            midPt = XCanvasPlPr(TextX + midPt * 0.5)
                            lblWid = Y1
                    End Select
                    ' The target is a single 6 px line across the pond at the target stage, with
                    ' no fill.
                    sData = sData & " L " & Convert.ToString(midPt, CultureInfo.InvariantCulture) & "," & Convert.ToString(lblWid, CultureInfo.InvariantCulture)
                    myOTPath.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(myOTPath)

                    ' Show the actual elevation at the target flow if the pond has points
                    Dim Outlt As Integer = 0
                    ' Outlt finds the first point with a positive Dis. The actual-elevation line
                    ' is drawn only when that index is above 0, so a pond whose point 0 already
                    ' has a positive Dis skips it.
                    For X = 0 To PondPts
                        If Dis(X, Rno) > 0 Then
                            Outlt = X
                            Exit For
                        End If
                    Next
                    If Outlt > 0 Then
                        ' GetElevatTargetQ turns the target flow into an elevation, which is then
                        ' made a stage like the others.
                        Dim DepthOfEleTargetQ As Single = GetElevatTargetQ(QTarget(Y, Rno)) - Ele(0, Rno)
                        Dim myOAPath As New Path()
                        myOAPath.Stroke = Brushes.Red
                        myOAPath.Opacity = 0.5
                        myOAPath.StrokeThickness = 6
                        myOAPath.ToolTip = "Actual Elevation @ Target Q = " &
                                Format(QTarget(Y, Rno), FormatQ(QTarget(Y, Rno))) & " " & UnitQ
                        myOAPath.ToolTip = myOAPath.ToolTip & vbCr & "Adjust outlets to match Target elevation"

                        Select Case SIdx
                            Case Is = 0
                                For X = 1 To Grows
                                    If Stg(SIdx, X, Rno) >= DepthOfEleTargetQ Then
                                        Dy = DepthOfEleTargetQ - Stg(SIdx, X - 1, Rno)
                                        Dim StgDiv As Single = Stg(SIdx, X, Rno) - Stg(SIdx, X - 1, Rno)
                                        Dim Dist0 As Single = DistArr(X - 1)
                                        Dim Dist1 As Single = DistArr(X)
                                        PDist = Dist0 + (Dy * (Dist1 - Dist0) / StgDiv)
                                        Exit For
                                    End If
                                Next
                                X1 = XCanvasPlPr(TextX - PDist * 0.5)
                                Y1 = YCanvasPlPr(DepthOfEleTargetQ)
                                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                midPt = XCanvasPlPr(TextX + PDist * 0.5)
                                lblWid = Y1
                            Case Is = 1
                                midPt = BtmLength(Rno) + 2 * DepthOfEleTargetQ * BtmSS(Rno)    ' Width of the pond at the actual stage
                                X1 = XCanvasPlPr(TextX - midPt * 0.5)
                                Y1 = YCanvasPlPr(DepthOfEleTargetQ)
                                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                midPt = XCanvasPlPr(TextX + midPt * 0.5)
                                lblWid = Y1
                        End Select
                        sData = sData & " L " & Convert.ToString(midPt, CultureInfo.InvariantCulture) & "," & Convert.ToString(lblWid, CultureInfo.InvariantCulture)
                        myOAPath.Data = Geometry.Parse(sData)
                        CanvasPlPr.Children.Add(myOAPath)

                        Dim myOAPath10 As New Path()
                        myOAPath10.Opacity = 0.5
                        myOAPath10.Stroke = myOAPath.Stroke
                        myOAPath10.StrokeThickness = 10
                        myOAPath10.Fill = myOAPath.Stroke
                        myOAPath10.ToolTip = "<-- Select Return Period by clicking on Trial Route Table"
                        ' The legend sample is moved right by ptlOff, so it follows any
                        ' water-surface entry already placed.
                        X1 = XCanvasPlPr(X0) - 0.01 * CanvasPlPr.Width + ptlOff
                        Y1 = CanvasPlPr.Height * 0.92
                        X2 = X1 + 20
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        myOAPath10.Data = Geometry.Parse(sData)
                        CanvasPlPr.Children.Add(myOAPath10)

                        ' Label next to the return period text
                        Dim RPALabel As New Label()
                        RPALabel.ToolTip = "<-- Select Return Period by clicking on Trial Route Table"
                        RPALabel.Content = GetReturnPeriod(Y) & "-yr Actual"
                        ' The sum equals the elevation returned for the target flow, so a result
                        ' of 0 or one above the pond top adds the note.
                        If Ele(0, Rno) + DepthOfEleTargetQ = 0 Or Ele(0, Rno) + DepthOfEleTargetQ > CurrentTopOfPond(Rno) Then RPALabel.Content &= " (Above Top of Pond)"
                        RPALabel.Foreground = Brushes.DarkSlateGray
                        RPALabel.FontFamily = New System.Windows.Media.FontFamily("Arial italic")
                        RPALabel.FontSize = 14
                        RPALabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim RPALabelSize As Size = RPALabel.DesiredSize
                        X1 = X2 + 5
                        ptlOff = ptlOff + RPALabelSize.Width + 20 + 5 + 12
                        Canvas.SetLeft(RPALabel, X1)
                        Canvas.SetTop(RPALabel, Y1 - RPALabelSize.Height * 0.5)
                        CanvasPlPr.Children.Add(RPALabel)

                    End If

                    ' Create a sample line followed by a label telling what the line is
                    Dim myTargetLine As New Path()
                    myTargetLine.Opacity = 0.45
                    myTargetLine.Stroke = IDFWQDColor
                    myTargetLine.StrokeThickness = 10
                    myTargetLine.Fill = IDFWQDColor
                    myTargetLine.ToolTip = "<-- Select Return Period by clicking on Trial Route Table"
                    ' The target entry is placed after the actual entry, so ptlOff again sets its
                    ' offset.
                    X1 = XCanvasPlPr(X0) - 0.01 * CanvasPlPr.Width + ptlOff
                    Y1 = CanvasPlPr.Height * 0.92
                    X2 = X1 + 20
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    myTargetLine.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(myTargetLine)

                    Dim RPLabel As New Label()
                    RPLabel.Content = GetReturnPeriod(Y) & "-yr Target"
                    RPLabel.ToolTip = "<-- Select Return Period by clicking on Trial Route Table"
                    RPLabel.Foreground = Brushes.DarkSlateGray
                    RPLabel.FontFamily = New System.Windows.Media.FontFamily("Arial italic")
                    RPLabel.FontSize = 14
                    RPLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim RPLabelSize As Size = RPLabel.DesiredSize
                    X1 = X2 + 5
                    ptlOff = ptlOff + RPLabelSize.Width + 20 + 5 + 12
                    Canvas.SetLeft(RPLabel, X1)
                    Canvas.SetTop(RPLabel, Y1 - RPLabelSize.Height * 0.5)
                    CanvasPlPr.Children.Add(RPLabel)

                End If
            End If
        End If

        ' *** Storage pool levels
        Dim leg As Boolean = False
        ' Storage pools are drawn only when EDLinesCheck is ticked and a stored volume exists.
        If EDLinesCheck.IsChecked And ttlStorV > 0 Then
            For Y = 4 To 1 Step -1
                ' Pools go from 4 down to 1, so pool 1 is added last and paints over the others;
                ' each needs a positive volume and a positive stage from GetFSPStage.
                Dim EDLines As Single = GetFSPStage(FSpVol(Y, Rno), Rno)
                If FSpVol(Y, Rno) > 0 And EDLines > 0 Then
                    SIdx = StorageIndex
                    Dim myForpoolPath As New SolidColorBrush()
                    ' Pool Y takes HGLColors at index Y * 2, that is 8, 6, 4 and 2.
                    myForpoolPath = HGLColors(Y * 2)
                    Dim myEDPath As New Path()
                    myEDPath.Opacity = 0.3
                    myEDPath.Stroke = myForpoolPath
                    myEDPath.StrokeThickness = 1
                    myEDPath.Fill = myForpoolPath
                    ' The tooltip gives the pool description and its volume with thousands
                    ' separators.
                    myEDPath.ToolTip = FSpDescr(Y, Rno) & " @ " & Format(FSpVol(Y, Rno), "#,##0") & " (" & UnitVol & ")"
                    sData = ""

                    Select Case SIdx
                        Case Is = 0
                            For X = 1 To Grows
                                If Stg(SIdx, X, Rno) >= EDLines Then
                                    Dy = EDLines - Stg(SIdx, X - 1, Rno)
                                    Dim StgDiv As Single = Stg(SIdx, X, Rno) - Stg(SIdx, X - 1, Rno)
                                    Dim Dist0 As Single = DistArr(X - 1)
                                    Dim Dist1 As Single = DistArr(X)
                                    PDist = Dist0 + (Dy * (Dist1 - Dist0) / StgDiv)
                                    Exit For
                                End If
                            Next
                            X1 = XCanvasPlPr(TextX - PDist * 0.5)
                            Y1 = YCanvasPlPr(EDLines)
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            midPt = XCanvasPlPr(TextX + PDist * 0.5)
                            lblWid = Y1
                        Case Is = 1
                            midPt = BtmLength(Rno) + 2 * EDLines * BtmSS(Rno)
                            X1 = XCanvasPlPr(TextX - midPt * 0.5)
                            Y1 = YCanvasPlPr(EDLines)
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            midPt = XCanvasPlPr(TextX + midPt * 0.5)
                            lblWid = Y1

                    End Select
                    ' Do a pass for the left side going down
                    For X = Grows To 0 Step -1
                        ' The same down-across-up walk as the water surface fills the pool shape
                        ' below its stage.
                        If StageArr(X) < EDLines And StageArr(X) > 0 Then
                            X2 = XCanvasPlPr(TextX - DistArr(X) * 0.5)
                            Y2 = YCanvasPlPr(StageArr(X))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        End If
                    Next
                    ' Then for 0, then the right
                    X2 = XCanvasPlPr(TextX - DistArr(0) * 0.5)
                    Y2 = YCanvasPlPr(StageArr(0))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    X2 = XCanvasPlPr(TextX + DistArr(0) * 0.5)
                    Y2 = YCanvasPlPr(StageArr(0))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    For X = 1 To Grows
                        If StageArr(X) < EDLines And StageArr(X) > 0 Then
                            X2 = XCanvasPlPr(TextX + DistArr(X) * 0.5)
                            Y2 = YCanvasPlPr(StageArr(X))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        End If
                    Next
                    ' *** Close the line at the pool level
                    sData = sData & " L " & Convert.ToString(midPt, CultureInfo.InvariantCulture) & "," & Convert.ToString(lblWid, CultureInfo.InvariantCulture)
                    myEDPath.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(myEDPath)

                    ' Add the sample line in the legend
                    Dim myEDPath10 As New Path()
                    myEDPath10.Opacity = 0.3
                    myEDPath10.Stroke = myForpoolPath
                    myEDPath10.StrokeThickness = 10
                    myEDPath10.Fill = myForpoolPath
                    X1 = XCanvasPlPr(X0) - 0.01 * CanvasPlPr.Width + ptlOff
                    Y1 = CanvasPlPr.Height * 0.92
                    X2 = X1 + 20
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    myEDPath10.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(myEDPath10)

                    Dim RP2Label As New Label()
                    RP2Label.Content = FSpDescr(Y, Rno)
                    RP2Label.Foreground = Brushes.Black
                    RP2Label.FontFamily = New System.Windows.Media.FontFamily("Arial italic")
                    RP2Label.FontSize = 12
                    RP2Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim RP2LabelSize As Size = RP2Label.DesiredSize
                    X1 = X2 + 5
                    ptlOff = ptlOff + RP2LabelSize.Width + 20 + 5 + 12
                    Canvas.SetLeft(RP2Label, X1)
                    Canvas.SetTop(RP2Label, Y1 - RP2LabelSize.Height * 0.5)
                    CanvasPlPr.Children.Add(RP2Label)
                    ' leg records that at least one pool entry went into the legend.
                    leg = True
                End If
            Next
        End If
        '*********************

        ' Line representing the pond bottom and sides in the profile
        If Seg > 0 Then

            ' The pond outline needs at least two stored rows, so a single-row pond draws no
            ' outline.
            Dim EDPath As New Path()
            EDPath.Stroke = Brushes.Green
            EDPath.StrokeThickness = 6
            EDPath.Opacity = 0.6
            sData = ""
            ' The outline starts at the top-left corner, the widest stored row on the left side.
            X1 = XCanvasPlPr(TextX - DistArr(Seg) * 0.5)
            Y1 = YCanvasPlPr(StageArr(Seg))
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            For X = Seg - 1 To 0 Step -1
                X2 = XCanvasPlPr(TextX - DistArr(X) * 0.5)
                ' Points at stage 0 are lifted half the 6 px stroke so the thick bottom line sits
                ' inside the plot rather than straddling the axis.
                If StageArr(X) = 0 Then
                    Y2 = YCanvasPlPr(StageArr(X)) - EDPath.StrokeThickness * 0.5
                Else
                    Y2 = YCanvasPlPr(StageArr(X))
                End If
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next
            X2 = XCanvasPlPr(TextX + DistArr(0) * 0.5)
            Y2 = YCanvasPlPr(StageArr(0)) - EDPath.StrokeThickness * 0.5
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' After the right side reaches the top, the path runs left along the pond top to
            ' pLeft, jumps with a move to pRight, and continues to the start. This leaves the gap
            ' over the weir opening.
            For X = 1 To Seg
                X2 = XCanvasPlPr(TextX + DistArr(X) * 0.5)
                Y2 = YCanvasPlPr(StageArr(X))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next
            ' *** Run the line across the top of the pond to the weir
            sData = sData & " L " & Convert.ToString(XCanvasPlPr(pLeft + TextX), CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            ' ** Continue from the other side of the weir to the start
            sData = sData & " M " & Convert.ToString(XCanvasPlPr(pRight + TextX), CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            ' Ending a quarter stroke short of X1 keeps the rejoined top line from overlapping the
            ' start point.
            sData = sData & " L " & Convert.ToString(X1 - EDPath.StrokeThickness * 0.25, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            EDPath.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(EDPath)
        End If

        ' The Profile and Plan captions are named and hit-testable, unlike the grid paths, and
        ' Profile is drawn in the lighter color.
        Dim PondTitle As New TextBlock()
        PondTitle.Text = "Profile"
        PondTitle.Name = "PondProfile"
        PondTitle.Cursor = Cursors.Hand
        PondTitle.IsHitTestVisible = True
        PondTitle.Foreground = Brushes.LightGray
        PondTitle.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        PondTitle.FontSize = 20
        PondTitle.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim PondTitleSz As Size = PondTitle.DesiredSize
        X1 = CanvasPlPr.Width * 0.5
        Y1 = CanvasPlPr.Height * 0.96
        Canvas.SetLeft(PondTitle, X1 - 1 * PondTitleSz.Width)
        Canvas.SetTop(PondTitle, Y1)
        CanvasPlPr.Children.Add(PondTitle)

        ' Plan
        PondTitle = New TextBlock()
        PondTitle.Text = "Plan"
        PondTitle.Name = "PondPlan"
        PondTitle.Cursor = Cursors.Hand
        PondTitle.IsHitTestVisible = True
        PondTitle.Foreground = Brushes.Gray
        PondTitle.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        PondTitle.FontSize = 20
        PondTitle.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim PondTitleSz2 As Size = PondTitle.DesiredSize
        ' Plan is placed one caption-width right of the centre and Profile one width left of it,
        ' so the two sit apart on either side.
        Canvas.SetLeft(PondTitle, X1 + 1 * PondTitleSz2.Width)
        Canvas.SetTop(PondTitle, Y1)
        CanvasPlPr.Children.Add(PondTitle)

    End Sub

#End Region
End Class
