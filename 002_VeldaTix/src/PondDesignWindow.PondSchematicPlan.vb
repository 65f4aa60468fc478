' Draws a plan view of the selected pond onto CanvasSch as WPF paths and labels, or hands off to
' PlotPondSchematicProfile when PondPlanview is False. The plan path first collects the contour
' rows with a positive Cnt value into packed temporary arrays. It then sizes a model-unit range to
' the canvas aspect and draws a labelled grid centred on the pond. Contours, required-storage
' targets and extended-detention levels are each drawn as a rounded rectangle through XCanvasSch
' and YCanvasSch, and one running offset lays their legend swatches out along the bottom. Geometry
' is read from shared arrays indexed by storage type, row and Rno, and the canvas is cleared on
' every plan-view call, so everything is redrawn from scratch.
Imports System.Globalization
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports C1.WPF.FlexGrid

Partial Public Class PondDesignWindow
    Inherits Window

#Region "Subs - Schematic"

    ''' <summary>
    ''' Shape sizes are only filled in when StorageIndex is 0 or 1, because both Select Case blocks
    ''' handle just those two values. Besides drawing, the method leaves new values in the range
    ''' members xMin, xMax, yMin and yMax, and in CenterY, TotalX, TotalY and sData.
    ''' </summary>
    Public Sub PlotPondSchematicPlan()

        ' A canvas that has never been sized takes the current size of GridEstSt. CanvasRatio
        ' below divides by the height, and every later placement in pixels scales from these two
        ' dimensions.
        If CanvasSch.Height = 0 Or CanvasSch.Width = 0 Then
            CanvasSch.Height = GridEstSt.ActualHeight
            CanvasSch.Width = GridEstSt.ActualWidth
        End If

        ' Plan and profile share the same canvas. With plan view off, the profile is drawn instead
        ' and none of the layout below runs.
        If PondPlanview = False Then PlotPondSchematicProfile() : Exit Sub

        Dim Lbl As Label
        Dim lblsize As Size
        Dim CanvasRatio As Double
        Dim i As Double
        ' i is the font size used for all tic labels on both axes.
        i = 12

        ' TotalX and TotalY are not declared in this method. They are reset here so that the
        ' extents found below describe only the current pond.
        TotalX = 0
        TotalY = 0

        ' Every earlier shape, label and switch is removed, so each call builds the whole picture
        ' again.
        CanvasSch.Children.Clear()

        ' Width over height. It is used twice: once to stretch the raw pond extent, and again to
        ' stretch the padded axis range so the model spans keep the canvas proportions.
        CanvasRatio = CanvasSch.Width / CanvasSch.Height

        ' These arrays hold one entry per contour row with a positive Cnt, packed from index 0
        ' upward through Winv. Only entries 0 to Winv are ever read.
        Dim TempCnt(Grows * 4) As Single
        Dim TempElv(Grows * 4) As Single
        Dim TempT(Grows * 4) As Single
        Dim TempW(Grows * 4) As Single
        Dim TotalStorageVol As Single
        Dim Jvp As Integer
        Dim Winv As Integer
        Dim TopRow As Integer
        TotalStorageVol = 0

        ' Winv starts at -1 so that the first kept row lands at index 0. After the loop it is the
        ' last used index, and -1 means that no row qualified.
        Winv = -1

        Dim WingL As Single
        WingL = 0
        Dim DInc As Single
        ' DInc is the depth step between rows. For example, BtmDepth 3 over Grows 6 gives 0.5 per
        ' row.
        DInc = BtmDepth(Rno) / Grows
        Dim Kst As Integer

        Kst = StorageIndex
        For X = 0 To Grows
            ' Rows whose Cnt is zero or negative are skipped. TopRow ends as the highest row index
            ' that was kept.
            If Cnt(Kst, X, Rno) > 0 Then
                Winv = Winv + 1
                TopRow = X

                TempCnt(Winv) = Cnt(Kst, X, Rno)
                TempElv(Winv) = Elev(Kst, X, Rno)

                Select Case Kst
                    Case 0 'circle
                        ' The drawn side is the square root of the contour value, so the square's
                        ' area equals Cnt; for example, Cnt 400 gives a side of 20. TotalX tracks
                        ' the largest side seen, and TotalY copies it so the extent stays square.
                        WingL = CSng(Math.Sqrt(TempCnt(Winv)))
                        TempT(Winv) = WingL
                        TempW(Winv) = WingL
                        If WingL > TotalX Then TotalX = WingL : TotalY = TotalX
                    Case 1 'Prism
                        ' Each side grows by twice the row depth times BtmSS. For example,
                        ' BtmLength 20, BtmSS 3, DInc 0.5 and X 2 give 20 + 2·2·0.5·3 = 26. The
                        ' original row index X is used, not Winv, so skipped rows do not shift the
                        ' depth.
                        TempT(Winv) = BtmLength(Rno) + 2 * X * DInc * BtmSS(Rno)
                        TempW(Winv) = BtmWidth(Rno) + 2 * X * DInc * BtmSS(Rno)
                        ' The overall extent uses the full BtmDepth, so it is the same for every
                        ' kept row.
                        TotalX = BtmLength(Rno) + 2 * BtmDepth(Rno) * BtmSS(Rno)
                        TotalY = BtmWidth(Rno) + 2 * BtmDepth(Rno) * BtmSS(Rno)
                End Select

            End If
        Next

        ' Total storage is read from Ts at the top kept row, but only when at least two rows were
        ' kept. Otherwise it stays 0, and the target and extended-detention overlays further down
        ' are then skipped.
        If Winv > 0 Then
            TotalStorageVol = Ts(StorageIndex, TopRow, Rno)
        End If

        ' Both extents are held to at least 10 times SIFeetFactor, so a very small pond, or one
        ' with no kept rows, still gets a readable grid.
        If TotalX < 10 * SIFeetFactor Then TotalX = 10 * SIFeetFactor
        If TotalY < 10 * SIFeetFactor Then TotalY = 10 * SIFeetFactor
        ' The short side is stretched to match the canvas aspect. For example, a 600×400 canvas
        ' (ratio 1.5) with TotalX = TotalY = 30 gives 30/1.5 = 20 < 30, so TotalX becomes 45.
        If (TotalX / CanvasRatio) < TotalY Then TotalX = TotalY * CanvasRatio _
            Else TotalY = CSng(TotalX / CanvasRatio)

        ' Only the whole-number part of the horizontal extent is used to choose the tic interval.
        xMax = Fix(CInt(TotalX))

        Dim Ymn As Single
        Dim Xmn As Single
        Ymn = 0
        Xmn = 0
        Dim yMx As Integer
        yMx = CInt(Ymn + TotalY)
        Dim NumYtics As Integer
        Dim Ystp As Integer
        Dim nXtics As Integer
        Dim XIntvl As Single
        NumYtics = 0
        Ystp = 1

        ' Select Case takes the first Case that matches, so a shared boundary such as 4 goes to
        ' the earlier branch (metric 4 gives 0.5). Metric extents above 1000, and anything below
        ' 1, fall to Case Else and get an interval of 1.
        If GoMetric = True Then
            Select Case xMax
                Case 1 To 4
                    XIntvl = 0.5
                Case 4 To 8
                    XIntvl = 1
                Case 8 To 15
                    XIntvl = 2
                Case 15 To 50
                    XIntvl = 5
                Case 50 To 150
                    XIntvl = 10
                Case 150 To 300
                    XIntvl = 20
                Case 300 To 500
                    XIntvl = 25
                Case 500 To 1000
                    XIntvl = 50
                Case Else
                    XIntvl = 1
            End Select
        Else
            ' The same first-match rule applies here, so 10 gives 1 and 24 gives 2. Extents above
            ' 2000 use 200, and anything below 1 falls to Case Else with an interval of 1.
            Select Case xMax
                Case 1 To 10
                    XIntvl = 1
                Case 10 To 24
                    XIntvl = 2
                Case 24 To 75
                    XIntvl = 5
                Case 75 To 160
                    XIntvl = 10
                Case 160 To 250
                    XIntvl = 20
                Case 250 To 450
                    XIntvl = 25
                Case 450 To 800
                    XIntvl = 50
                Case 800 To 2000
                    XIntvl = 100
                Case Is > 2000
                    XIntvl = 200
                Case Else
                    XIntvl = 1
            End Select
        End If

        ' xMax is rounded up to the next multiple of the interval strictly above it. For example,
        ' 60 with an interval of 5 becomes 65, which gives 13 tics.
        xMax = (Fix(xMax / XIntvl) + 1) * XIntvl
        nXtics = Int(xMax / XIntvl)
        If nXtics * (XIntvl) > xMax Then xMax = xMax + XIntvl
        ' An odd tic count is made even so that the grid midpoint falls exactly on a tic, and that
        ' tic is the one labelled 0. In the example, 13 becomes 14.
        If nXtics Mod 2 = 0 Then Else nXtics = nXtics + 1

        yMin = Ymn
        yMax = yMx
        ' Both axes share one step. Ystp is an Integer, so the Single interval is converted when
        ' it is assigned here.
        Ystp = XIntvl
        ' The tic count is derived from the height, then nudged by one so that count times step
        ' covers yMx, and finally made even just as on the X axis. For example, yMx 40 with step 5
        ' gives 8, which needs no change.
        NumYtics = (yMx - Ymn) / Ystp
        If Ymn + NumYtics * Ystp < yMx Then NumYtics = NumYtics + 1 _
            Else If Ymn + Ystp * (NumYtics - 1) > yMx Then NumYtics = NumYtics - 1
        If NumYtics Mod 2 = 0 Then Else NumYtics = NumYtics + 1
        ' yMx is snapped onto the top grid line so that the vertical lines and the title line up
        ' with it.
        yMx = Ymn + Ystp * NumYtics
        ' The padding adds 20% of the grid height above and below, and 10% of the grid width on
        ' each side. With 8 tics of 5 the Y range is -8 to 48; with 14 tics of 5 the X range is -7
        ' to 77.
        yMax = yMx + 0.2 * Ystp * NumYtics
        yMin = Ymn - 0.2 * Ystp * NumYtics
        xMin = Xmn - 0.1 * (XIntvl * nXtics)
        xMax = Xmn + 1.1 * (XIntvl * nXtics)

        Dim ActualYdim As Single
        Dim ActualXdim As Single
        Dim ReqdYdim As Single
        Dim ReqdXdim As Single

        ' The axis whose padded span is short for the canvas is widened equally on both sides,
        ' which keeps the grid centred. For example, with ratio 2, an X span of 84 and a Y span of
        ' 56: 84/2 = 42 < 56, so the X branch runs.
        If ((xMax - xMin) / CanvasRatio) >= (yMax - yMin) Then
            ActualYdim = yMax - yMin
            ReqdYdim = (xMax - xMin) / CanvasRatio
            yMax = yMax + (ReqdYdim - ActualYdim) * 0.5
            yMin = yMin - (ReqdYdim - ActualYdim) * 0.5
        Else
            ' Continuing the example, ReqdXdim is 56·2 = 112, so xMax becomes 77 + 14 = 91 and
            ' xMin becomes -7 - 14 = -21.
            ActualXdim = xMax - xMin
            ReqdXdim = (yMax - yMin) * CanvasRatio
            xMax = xMax + (ReqdXdim - ActualXdim) * 0.5
            xMin = xMin - (ReqdXdim - ActualXdim) * 0.5
            ' If widening left spare room, two tics are added (keeping the count even) and the
            ' padded range is recentred on the new grid.
            If nXtics * XIntvl < (xMax - 2 * XIntvl) Then
                nXtics = nXtics + 2
                ' With 16 tics of 5 and ReqdXdim 112, xMin = 0.5·(80 - 112) = -16 and xMax = 96.
                ' The 0 to 80 grid is therefore centred in the range again.
                xMin = Xmn + 0.5 * (XIntvl * nXtics - ReqdXdim)
                xMax = xMin + ReqdXdim
            End If
        End If

        Dim PathCanvas As System.Windows.Shapes.Path
        PathCanvas = New System.Windows.Shapes.Path()
        Dim CenterX As Single
        ' CenterX is the midpoint of the tic grid. Because nXtics is even, it sits on a tic. All
        ' axis labels and every pond shape below are measured from this point.
        CenterX = CSng(Xmn + nXtics * XIntvl * 0.5)

        ' sData is not declared in this method, so it carries text over from earlier use. It is
        ' emptied before each path because Geometry.Parse reads the whole string.
        sData = ""

        'draw vertical axis and tics
        PathCanvas.Stroke = Brushes.DarkSlateGray
        PathCanvas.StrokeThickness = 1
        ' The grid path takes no mouse input.
        PathCanvas.IsHitTestVisible = False

        ' All vertical grid lines go into one Path as M/L pairs in a single string, which is
        ' parsed once after the loop.
        For X = 0 To nXtics
            ' X1 is the tic's canvas position. Its label shows the offset from CenterX, so 14 tics
            ' of 5 are labelled -35 through 35, with 0 in the middle.
            X1 = XCanvasSch(Xmn + X * XIntvl)

            ' The 1% overhang is added in canvas pixels after conversion, so it does not depend on
            ' the model scale. Each tic label hangs from this lower end.
            Y1 = CSng(YCanvasSch(Ymn) + 0.01 * CanvasSch.Height)

            X2 = X1
            Y2 = YCanvasSch(yMx)
            ' Coordinates are written with InvariantCulture so the decimal mark is always a
            ' period. The path syntax separates x and y with a comma, and a culture that uses a
            ' decimal comma would break the parse.
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' Create a Label.
            Lbl = New Label

            ' Define the text to be drawn.
            Lbl.Content = Format(Xmn + (X * XIntvl) - CenterX, "0.##")

            ' Define the text properties
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = i

            ' Measure the size needed for the ContentLabel.
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

            ' Get the desired size of the Label.
            lblsize = Lbl.DesiredSize

            ' Set the Label position on the Canvas.
            Canvas.SetLeft(Lbl, X1 - 0.5 * lblsize.Width)
            ' Each label is centred horizontally under its line, just below the overhang.
            Canvas.SetTop(Lbl, Y1)

            ' Draw label on the Canvas.
            CanvasSch.Children.Add(Lbl)

        Next
        ' Parsed once here, after the loop has added every tic.
        PathCanvas.Data = Geometry.Parse(sData)
        CanvasSch.Children.Add(PathCanvas)

        '-----------------------------
        CenterY = CSng(Ymn + NumYtics * Ystp * 0.5)
        'horizontal axis and tics
        Dim PathCanvas2 As System.Windows.Shapes.Path
        ' CenterY, set just above and not declared in this method, is the vertical midpoint of the
        ' grid. With an even NumYtics it lies on a grid line, and that line is labelled 0.
        PathCanvas2 = New System.Windows.Shapes.Path()
        sData = ""

        PathCanvas2.Stroke = Brushes.DarkSlateGray
        PathCanvas2.StrokeThickness = 1
        PathCanvas2.IsHitTestVisible = False

        Dim iTic As Integer
        ' Each horizontal line runs 1% of the canvas width past both outer vertical lines, and it
        ' gets the same offset label at both ends.
        For iTic = 0 To NumYtics
            X1 = CSng(XCanvasSch(Xmn) - 0.01 * CanvasSch.Width)
            X2 = CSng(XCanvasSch(Xmn + nXtics * XIntvl) + 0.01 * CanvasSch.Width)
            Y1 = YCanvasSch(Ymn + iTic * Ystp)
            Y2 = Y1
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' Create a Label.
            Lbl = New Label

            ' Define the text to be drawn.
            Lbl.Content = Format(Ymn + (iTic * Ystp) - CenterY, "0.##")

            ' Define the text properties
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = i
            ' Measure the size needed for the ContentLabel.
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

            ' Get the desired size of the Label.
            lblsize = Lbl.DesiredSize

            ' Set the Label position on the Canvas.
            Canvas.SetLeft(Lbl, X1 - 1.2 * lblsize.Width)
            ' The left label ends a little short of the line's start and is centred vertically on
            ' the line.
            Canvas.SetTop(Lbl, Y1 - 0.5 * lblsize.Height)

            ' Draw label on the Canvas.
            CanvasSch.Children.Add(Lbl)

            ' Create a Label.
            Lbl = New Label

            ' Define the text to be drawn.
            Lbl.Content = Format(Ymn + (iTic * Ystp) - CenterY, "0.##")

            ' Define the text properties
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = i

            ' Measure the size needed for the ContentLabel.
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

            ' Get the desired size of the Label.
            lblsize = Lbl.DesiredSize

            ' Set the Label position on the Canvas.
            Canvas.SetLeft(Lbl, X2 + 0.01 * CanvasSch.Width)
            ' The right copy starts a further 1% of canvas width past the line's right end.
            Canvas.SetTop(Lbl, Y1 - 0.5 * lblsize.Height)

            ' Draw label on the Canvas.
            CanvasSch.Children.Add(Lbl)

        Next
        PathCanvas2.Data = Geometry.Parse(sData)
        CanvasSch.Children.Add(PathCanvas2)


        ' A unit note in the bottom-right corner; its wording depends on GoMetric.
        Lbl = New Label
        If GoMetric = True Then
            Lbl.Content = "Dimensions in meters"
        Else
            Lbl.Content = "Dimensions in feet"
        End If
        Lbl.Foreground = Brushes.Black
        Lbl.FontFamily = New FontFamily("Arial italic")
        Lbl.FontSize = 12

        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblsize = Lbl.DesiredSize
        X1 = CSng(CanvasSch.Width - lblsize.Width * 1.2)
        Y1 = CSng(CanvasSch.Height - lblsize.Height * 1)

        Canvas.SetLeft(Lbl, X1)
        Canvas.SetTop(Lbl, Y1 - lblsize.Height * 0.5)
        CanvasSch.Children.Add(Lbl)

        Lbl = New Label
        ' The title combines Rv for this pond with the total storage, formatted with the pattern
        ' that FormatVol returns for that value.
        Lbl.Content = Rv(Rno) & " - Pond Plan | " _
            & "Total Stor = " & Format(TotalStorageVol, FormatVol(TotalStorageVol)) & " " & UnitVol
        Lbl.Foreground = Brushes.Gray
        Lbl.FontFamily = New FontFamily("Arial")
        Lbl.FontSize = 18
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblsize = Lbl.DesiredSize
        ' The title is centred over the grid midpoint and raised 1.5 label heights above the top
        ' grid line.
        X1 = XCanvasSch(CSng(Xmn + nXtics * XIntvl * 0.5))
        Y1 = YCanvasSch(yMx)
        Canvas.SetLeft(Lbl, X1 - (0.5 * lblsize.Width))
        Canvas.SetTop(Lbl, Y1 - (1.5 * lblsize.Height))
        CanvasSch.Children.Add(Lbl)

        Dim Kr As Single
        Dim Kprf As Single
        Dim Dtmp As Single

        ' The step is -1 for storage type 0 and -2 for type 1, starting from the outermost kept
        ' row. For example, with a prism and Winv 6 the rows drawn are 6, 4, 2 and 0; with Winv 5
        ' they are 5, 3 and 1, so index 0 is not drawn.
        Jvp = -1
        If StorageIndex = 1 Then
            Jvp = -2
        End If
        ' Kr is the corner inset in model units, a quarter of the tic interval; an interval of 5
        ' gives 1.25. The same value is used for every contour and overlay.
        Kr = CSng(XIntvl * 0.25)

        ' Contours are drawn from the largest to the smallest. Each has a white fill, so each
        ' smaller one covers the inside of the one before it, and the contours show as nested
        ' outlines.
        For X = Winv To 0 Step Jvp

            Dim PathCanvas4 As System.Windows.Shapes.Path
            PathCanvas4 = New System.Windows.Shapes.Path()

            If StorageIndex = 1 Then
                PathCanvas4.StrokeThickness = 1
                PathCanvas4.Stroke = Brushes.Black
            Else
                PathCanvas4.StrokeThickness = 2
                PathCanvas4.Stroke = Brushes.DimGray
            End If
            PathCanvas4.Fill = Brushes.White

            sData = ""
            ' The outline starts Kr in from the left end of the CenterY - W/2 side. It turns four
            ' corners as quadratic curves and joins them with straight sides. For example, with T
            ' 20, W 12, Kr 1.25 and the centre at (40,30), it starts at (31.25,24) and curves
            ' round (30,24) to (30,25.25).
            X1 = XCanvasSch(CSng(CenterX - 0.5 * TempT(X) + Kr))
            Y1 = YCanvasSch(CSng(CenterY - 0.5 * TempW(X)))
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            ' For each corner, Dtmp and Kprf hold the curve's control point, which is the true
            ' rectangle corner. The curve then ends Kr along the next side.
            Dtmp = XCanvasSch(CSng(CenterX - 0.5 * TempT(X)))
            Kprf = Y1
            X2 = Dtmp
            Y2 = YCanvasSch(CSng(CenterY - 0.5 * TempW(X) + Kr))
            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            Y2 = YCanvasSch(CSng(CenterY + 0.5 * TempW(X) - Kr))
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            Kprf = YCanvasSch(CSng(CenterY + 0.5 * TempW(X)))
            Dtmp = XCanvasSch(CSng(CenterX - 0.5 * TempT(X)))

            Y2 = YCanvasSch(CSng(CenterY + 0.5 * TempW(X)))
            X2 = XCanvasSch(CSng(CenterX - 0.5 * TempT(X) + Kr))
            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            X2 = XCanvasSch(CSng(CenterX + 0.5 * TempT(X) - Kr))
            Y2 = YCanvasSch(CSng(CenterY + 0.5 * TempW(X)))
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' The same corner pattern continues, working round clockwise in model terms: left
            ' side, CenterY + W/2 side, right side, and back to the first side.
            Dtmp = XCanvasSch(CSng(CenterX + 0.5 * TempT(X)))
            Kprf = YCanvasSch(CSng(CenterY + 0.5 * TempW(X)))

            X2 = XCanvasSch(CSng(CenterX + 0.5 * TempT(X)))
            Y2 = YCanvasSch(CSng(CenterY + 0.5 * TempW(X) - Kr))

            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            Y2 = YCanvasSch(CSng(CenterY - 0.5 * TempW(X) + Kr))
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            Dtmp = XCanvasSch(CSng(CenterX + 0.5 * TempT(X)))
            Kprf = YCanvasSch(CSng(CenterY - 0.5 * TempW(X)))

            X2 = XCanvasSch(CSng(CenterX + 0.5 * TempT(X) - Kr))
            Y2 = YCanvasSch(CSng(CenterY - 0.5 * TempW(X)))

            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            ' The closing line returns to X1,Y1. These have not been changed since the start of
            ' the outline, so the shape closes on itself.
            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            PathCanvas4.Data = Geometry.Parse(sData)
            CanvasSch.Children.Add(PathCanvas4)

        Next


        'ADD CENTER LINE
        Lbl = New Label
        ' The row 0 elevation is printed at the centre of the plan, and the "+" marks the centre
        ' point.
        Lbl.Content = "+ " & Format(Elev(StorageIndex, 0, Rno), UnitFormat)
        Lbl.Foreground = Brushes.DimGray
        Lbl.FontFamily = New FontFamily("Arial")
        Lbl.FontSize = 12
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblsize = Lbl.DesiredSize
        X1 = XCanvasSch(CenterX)
        Y1 = YCanvasSch(CenterY)
        Canvas.SetLeft(Lbl, X1 - (0.5 * lblsize.Width))
        Canvas.SetTop(Lbl, Y1 - (0.5 * lblsize.Height))
        CanvasSch.Children.Add(Lbl)
        Dim XstorTargets As Single
        XstorTargets = 0

        ' Required-storage targets are drawn only when the checkbox is ticked, ShowStageTargets is
        ' set and a total storage was found above.
        If ShowTargetsCheck.IsChecked And ShowStageTargets And TotalStorageVol > 0 Then
            Dim MaxStageTarget As Single
            Dim TargetsPlotted As Integer

            MaxStageTarget = 0
            TargetsPlotted = 0

            Kst = StorageIndex

            ' One brush serves every target's fill, outline and legend swatch, so all targets
            ' share the same colour.
            Dim BrushTarget As New SolidColorBrush(Color.FromRgb(37, 141, 218))

            ' Indexes run from Idf down to 1. Each index with both a positive required storage and
            ' a positive stage target gets a shape and a legend entry. At 0.3 opacity, overlapping
            ' targets build up darker bands.
            For Y = Idf To 1 Step -1
                If ReqStor(Y, Rno) > 0 And StageTarget(Y, Rno) > 0 Then

                    Dim PathCanvas3 As System.Windows.Shapes.Path
                    PathCanvas3 = New System.Windows.Shapes.Path()
                    PathCanvas3.Opacity = 0.3
                    PathCanvas3.Stroke = BrushTarget
                    PathCanvas3.StrokeThickness = 1
                    PathCanvas3.Fill = BrushTarget
                    PathCanvas3.ToolTip = "Req Stor " & GetReturnPeriod(Y) & "-yr @ " &
                        Format(ReqStor(Y, Rno), "#,##0") & " (" & UnitVol & ")"
                    sData = ""

                    Select Case Kst
                        Case 0 'circle
                            ' This finds the first row whose stage reaches the target and
                            ' interpolates Cnt linearly from the row below. For example, stages
                            ' 1.0 to 2.0, Cnt 100 to 144 and a target of 1.5 give C = 100 + 0.5·44
                            ' = 122, so the side is about 11.05. If no row reaches the target,
                            ' WingL keeps the value it last held.
                            For X = 1 To Grows
                                If Stg(Kst, X, Rno) >= StageTarget(Y, Rno) Then
                                    Dim XX As Single
                                    Dim YY As Single
                                    Dim Y3 As Single
                                    Dy = StageTarget(Y, Rno) - Stg(Kst, X - 1, Rno)
                                    XX = Stg(Kst, X, Rno) - Stg(Kst, X - 1, Rno)
                                    YY = Cnt(Kst, X - 1, Rno)
                                    Y3 = Cnt(Kst, X, Rno)
                                    Dim C As Single
                                    C = CSng(YY + (Dy * (Y3 - YY) / XX))
                                    WingL = CSng(Math.Sqrt(C))
                                    Exit For
                                End If
                            Next
                            ' The same rounded-rectangle outline as the contours, here with a
                            ' square of side WingL.
                            X1 = XCanvasSch(CSng(CenterX - 0.5 * WingL + Kr))
                            Y1 = YCanvasSch(CSng(CenterY - 0.5 * WingL))

                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            Dtmp = XCanvasSch(CSng(CenterX - 0.5 * WingL))
                            Kprf = Y1
                            X2 = Dtmp
                            Y2 = YCanvasSch(CSng(CenterY - 0.5 * WingL + Kr))
                            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Y2 = YCanvasSch(CSng(CenterY + 0.5 * WingL - Kr))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Kprf = YCanvasSch(CSng(CenterY + 0.5 * WingL))
                            Dtmp = XCanvasSch(CSng(CenterX - 0.5 * WingL))

                            Y2 = YCanvasSch(CSng(CenterY + 0.5 * WingL))
                            X2 = XCanvasSch(CSng(CenterX - 0.5 * WingL + Kr))
                            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            X2 = XCanvasSch(CSng(CenterX + 0.5 * WingL - Kr))
                            Y2 = YCanvasSch(CSng(CenterY + 0.5 * WingL))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Dtmp = XCanvasSch(CSng(CenterX + 0.5 * WingL))
                            Kprf = YCanvasSch(CSng(CenterY + 0.5 * WingL))

                            X2 = XCanvasSch(CSng(CenterX + 0.5 * WingL))
                            Y2 = YCanvasSch(CSng(CenterY + 0.5 * WingL - Kr))

                            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Y2 = YCanvasSch(CSng(CenterY - 0.5 * WingL + Kr))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Dtmp = XCanvasSch(CSng(CenterX + 0.5 * WingL))
                            Kprf = YCanvasSch(CSng(CenterY - 0.5 * WingL))

                            X2 = XCanvasSch(CSng(CenterX + 0.5 * WingL - Kr))
                            Y2 = YCanvasSch(CSng(CenterY - 0.5 * WingL))

                            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                        Case 1 'Prism
                            Dim WL As Single
                            Dim WW As Single
                            ' The target stage is used as the depth above the bottom, so each side
                            ' grows by twice the stage times BtmSS. For example, BtmLength 20,
                            ' BtmSS 3 and stage 1.5 give 29.
                            WL = BtmLength(Rno) + (2 * StageTarget(Y, Rno) * BtmSS(Rno))
                            WW = BtmWidth(Rno) + (2 * StageTarget(Y, Rno) * BtmSS(Rno))

                            X1 = XCanvasSch(CSng(CenterX - 0.5 * WL + Kr))
                            Y1 = YCanvasSch(CSng(CenterY - 0.5 * WW))

                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            Dtmp = XCanvasSch(CSng(CenterX - 0.5 * WL))
                            Kprf = Y1
                            X2 = Dtmp
                            Y2 = YCanvasSch(CSng(CenterY - 0.5 * WW + Kr))
                            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Y2 = YCanvasSch(CSng(CenterY + 0.5 * WW - Kr))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Kprf = YCanvasSch(CSng(CenterY + 0.5 * WW))
                            Dtmp = XCanvasSch(CSng(CenterX - 0.5 * WL))

                            Y2 = YCanvasSch(CSng(CenterY + 0.5 * WW))
                            X2 = XCanvasSch(CSng(CenterX - 0.5 * WL + Kr))
                            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            X2 = XCanvasSch(CSng(CenterX + 0.5 * WL - Kr))
                            Y2 = YCanvasSch(CSng(CenterY + 0.5 * WW))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Dtmp = XCanvasSch(CSng(CenterX + 0.5 * WL))
                            Kprf = YCanvasSch(CSng(CenterY + 0.5 * WW))

                            X2 = XCanvasSch(CSng(CenterX + 0.5 * WL))
                            Y2 = YCanvasSch(CSng(CenterY + 0.5 * WW - Kr))

                            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Y2 = YCanvasSch(CSng(CenterY - 0.5 * WW + Kr))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Dtmp = XCanvasSch(CSng(CenterX + 0.5 * WL))
                            Kprf = YCanvasSch(CSng(CenterY - 0.5 * WW))

                            X2 = XCanvasSch(CSng(CenterX + 0.5 * WL - Kr))
                            Y2 = YCanvasSch(CSng(CenterY - 0.5 * WW))

                            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    End Select

                    PathCanvas3.Data = Geometry.Parse(sData)
                    CanvasSch.Children.Add(PathCanvas3)
                    ' TargetsPlotted counts the legend entries, and the loop that follows runs
                    ' exactly once.
                    TargetsPlotted = TargetsPlotted + 1

                    For X = TargetsPlotted To TargetsPlotted

                        Dim PathCan As System.Windows.Shapes.Path
                        PathCan = New System.Windows.Shapes.Path()
                        PathCan.Opacity = 0.3
                        PathCan.Stroke = BrushTarget
                        PathCan.StrokeThickness = 10
                        PathCan.Fill = BrushTarget
                        ' Each swatch is a 10-px stroke, 20 px long, at 92.5% of the canvas
                        ' height. It starts 1% of canvas width left of the grid and is shifted
                        ' right by the legend entries already placed.
                        X1 = CSng(XCanvasSch(Xmn) - 0.01 * CanvasSch.Width + XstorTargets)
                        Y1 = CSng(CanvasSch.Height * 0.925)
                        X2 = X1 + 20
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        PathCan.Data = Geometry.Parse(sData)
                        CanvasSch.Children.Add(PathCan)
                    Next

                    Dim Lbl2 As Label
                    Lbl2 = New Label

                    Lbl2.Content = "Req Stor " & GetReturnPeriod(Y) & "-yr"
                    Lbl2.Foreground = Brushes.Black
                    Lbl2.FontFamily = New FontFamily("Arial italic")
                    Lbl2.FontSize = 12

                    Lbl2.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblsize = Lbl2.DesiredSize
                    X1 = X2 + 5
                    ' XstorTargets advances by the label width plus the 20 px swatch, the 5 px gap
                    ' and 12 px of spacing; for example, a 90 px label moves it on by 127 px. The
                    ' extended-detention legend continues from this same offset.
                    XstorTargets = CSng(XstorTargets + lblsize.Width + 20 + 5 + 12)
                    Canvas.SetLeft(Lbl2, X1)
                    Canvas.SetTop(Lbl2, Y1 - (lblsize.Height * 0.5))
                    CanvasSch.Children.Add(Lbl2)

                ElseIf ReqStor(Y, Rno) > 0 Then
                    ' This records the required storage of indexes that have no stage target. The
                    ' loop runs downward, so the value kept at the end comes from the lowest such
                    ' index.
                    MaxStageTarget = ReqStor(Y, Rno)
                End If
            Next

            ' The notice is placed at the bottom left, half a label height above the unit note's
            ' row.
            If MaxStageTarget > 0 Then
                Dim Lbl2 As Label
                Lbl2 = New Label
                Lbl2.Content = "Below estimated required storage of " & Format(MaxStageTarget, "#,##0") & " (" & UnitVol & ")"
                Lbl2.Foreground = Brushes.Black
                Lbl2.FontFamily = New FontFamily("Arial italic")
                Lbl2.FontSize = 12

                Lbl2.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblsize = Lbl2.DesiredSize
                X1 = 5
                Y1 = CSng(CanvasSch.Height - lblsize.Height * 1)
                Canvas.SetLeft(Lbl2, X1)
                Canvas.SetTop(Lbl2, Y1 - (lblsize.Height * 0.5))
                CanvasSch.Children.Add(Lbl2)
            End If

        End If

        Dim ShadeRegions As Boolean
        ShadeRegions = False

        ' Extended-detention levels are drawn only when that checkbox is ticked and a total
        ' storage was found above.
        If ShowExtDetCheck.IsChecked And TotalStorageVol > 0 Then

            Dim TargetsPlotted As Integer
            TargetsPlotted = 0

            ' Four levels are checked, from index 4 down to 1, so lower indexes are drawn on top
            ' of higher ones.
            For Y = 4 To 1 Step -1

                Dim H As Single
                ' H is the stage that GetFSPStage returns for this level's volume. A shape is
                ' drawn only when both the volume and H are positive.
                H = PondCalcs.GetFSPStage(FSpVol(Y, Rno), Rno)

                If FSpVol(Y, Rno) > 0 And H > 0 Then
                    Kst = StorageIndex

                    Dim SolidC As New SolidColorBrush
                    ' Each level takes the HGLColors entry at twice its index: entries 8, 6, 4 and
                    ' 2.
                    SolidC = HGLColors(Y * 2)

                    Dim PathCanvas3 As System.Windows.Shapes.Path
                    PathCanvas3 = New System.Windows.Shapes.Path()
                    PathCanvas3.Opacity = 0.3
                    PathCanvas3.Stroke = SolidC
                    PathCanvas3.StrokeThickness = 1
                    PathCanvas3.Fill = SolidC
                    PathCanvas3.ToolTip = FSpDescr(Y, Rno) & " @ " &
                        Format(FSpVol(Y, Rno), "#,##0") & " (" & UnitVol & ")"
                    sData = ""

                    Select Case Kst
                        Case 0 'circle
                            For X = 1 To Grows
                                ' The same interpolation of Cnt as for the targets, here at stage
                                ' H. If no row reaches H, WingL keeps the value it last held.
                                If Stg(Kst, X, Rno) >= H Then
                                    Dim XX As Single
                                    Dim YY As Single
                                    Dim Y3 As Single
                                    Dy = H - Stg(Kst, X - 1, Rno)
                                    XX = Stg(Kst, X, Rno) - Stg(Kst, X - 1, Rno)
                                    YY = Cnt(Kst, X - 1, Rno)
                                    Y3 = Cnt(Kst, X, Rno)
                                    Dim C As Single
                                    C = CSng(YY + (Dy * (Y3 - YY) / XX))
                                    WingL = CSng(Math.Sqrt(C))
                                    Exit For
                                End If
                            Next
                            X1 = XCanvasSch(CSng(CenterX - 0.5 * WingL + Kr))
                            Y1 = YCanvasSch(CSng(CenterY - 0.5 * WingL))

                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            Dtmp = XCanvasSch(CSng(CenterX - 0.5 * WingL))
                            Kprf = Y1
                            X2 = Dtmp
                            Y2 = YCanvasSch(CSng(CenterY - 0.5 * WingL + Kr))
                            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Y2 = YCanvasSch(CSng(CenterY + 0.5 * WingL - Kr))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Kprf = YCanvasSch(CSng(CenterY + 0.5 * WingL))
                            Dtmp = XCanvasSch(CSng(CenterX - 0.5 * WingL))

                            Y2 = YCanvasSch(CSng(CenterY + 0.5 * WingL))
                            X2 = XCanvasSch(CSng(CenterX - 0.5 * WingL + Kr))
                            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            X2 = XCanvasSch(CSng(CenterX + 0.5 * WingL - Kr))
                            Y2 = YCanvasSch(CSng(CenterY + 0.5 * WingL))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Dtmp = XCanvasSch(CSng(CenterX + 0.5 * WingL))
                            Kprf = YCanvasSch(CSng(CenterY + 0.5 * WingL))

                            X2 = XCanvasSch(CSng(CenterX + 0.5 * WingL))
                            Y2 = YCanvasSch(CSng(CenterY + 0.5 * WingL - Kr))

                            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Y2 = YCanvasSch(CSng(CenterY - 0.5 * WingL + Kr))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Dtmp = XCanvasSch(CSng(CenterX + 0.5 * WingL))
                            Kprf = YCanvasSch(CSng(CenterY - 0.5 * WingL))

                            X2 = XCanvasSch(CSng(CenterX + 0.5 * WingL - Kr))
                            Y2 = YCanvasSch(CSng(CenterY - 0.5 * WingL))

                            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                        Case 1 'Prism
                            Dim WL As Single
                            Dim WW As Single
                            ' The same slope growth as for the targets, using H as the depth above
                            ' the bottom.
                            WL = BtmLength(Rno) + (2 * H * BtmSS(Rno))
                            WW = BtmWidth(Rno) + (2 * H * BtmSS(Rno))

                            X1 = XCanvasSch(CSng(CenterX - 0.5 * WL + Kr))
                            Y1 = YCanvasSch(CSng(CenterY - 0.5 * WW))

                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            Dtmp = XCanvasSch(CSng(CenterX - 0.5 * WL))
                            Kprf = Y1
                            X2 = Dtmp
                            Y2 = YCanvasSch(CSng(CenterY - 0.5 * WW + Kr))
                            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Y2 = YCanvasSch(CSng(CenterY + 0.5 * WW - Kr))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Kprf = YCanvasSch(CSng(CenterY + 0.5 * WW))
                            Dtmp = XCanvasSch(CSng(CenterX - 0.5 * WL))

                            Y2 = YCanvasSch(CSng(CenterY + 0.5 * WW))
                            X2 = XCanvasSch(CSng(CenterX - 0.5 * WL + Kr))
                            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            X2 = XCanvasSch(CSng(CenterX + 0.5 * WL - Kr))
                            Y2 = YCanvasSch(CSng(CenterY + 0.5 * WW))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Dtmp = XCanvasSch(CSng(CenterX + 0.5 * WL))
                            Kprf = YCanvasSch(CSng(CenterY + 0.5 * WW))

                            X2 = XCanvasSch(CSng(CenterX + 0.5 * WL))
                            Y2 = YCanvasSch(CSng(CenterY + 0.5 * WW - Kr))

                            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Y2 = YCanvasSch(CSng(CenterY - 0.5 * WW + Kr))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Dtmp = XCanvasSch(CSng(CenterX + 0.5 * WL))
                            Kprf = YCanvasSch(CSng(CenterY - 0.5 * WW))

                            X2 = XCanvasSch(CSng(CenterX + 0.5 * WL - Kr))
                            Y2 = YCanvasSch(CSng(CenterY - 0.5 * WW))

                            sData = sData & " Q " & Convert.ToString(Dtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(Kprf, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    End Select

                    PathCanvas3.Data = Geometry.Parse(sData)
                    CanvasSch.Children.Add(PathCanvas3)

                    Dim PathCan As System.Windows.Shapes.Path
                    PathCan = New System.Windows.Shapes.Path()
                    PathCan.Opacity = 0.3
                    PathCan.Stroke = SolidC
                    PathCan.StrokeThickness = 10
                    PathCan.Fill = SolidC
                    ' The swatch and label follow the same layout as the target legend, continuing
                    ' from the shared XstorTargets offset.
                    X1 = CSng(XCanvasSch(Xmn) - 0.01 * CanvasSch.Width + XstorTargets)
                    Y1 = CSng(CanvasSch.Height * 0.925)
                    X2 = X1 + 20
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    PathCan.Data = Geometry.Parse(sData)
                    CanvasSch.Children.Add(PathCan)

                    Lbl = New Label

                    Lbl.Content = FSpDescr(Y, Rno)
                    Lbl.Foreground = Brushes.Black
                    Lbl.FontFamily = New FontFamily("Arial italic")
                    Lbl.FontSize = 12

                    Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblsize = Lbl.DesiredSize
                    X1 = X2 + 5
                    XstorTargets = CSng(XstorTargets + lblsize.Width + 20 + 5 + 12)
                    Canvas.SetLeft(Lbl, X1)
                    Canvas.SetTop(Lbl, Y1 - (lblsize.Height * 0.5))
                    CanvasSch.Children.Add(Lbl)

                    ShadeRegions = True
                End If
            Next
        End If

        ' "Profile" is drawn in a darker gray than "Plan". Its right edge sits at the canvas
        ' centre, 95% of the way down. Both texts are named, take a hand cursor and are
        ' hit-testable, unlike the grid paths.
        Dim TextPond As New TextBlock
        TextPond.Text = "Profile"
        TextPond.Name = "PondProfile"
        TextPond.Cursor = Cursors.Hand
        TextPond.IsHitTestVisible = True

        TextPond.Foreground = Brushes.Gray
        TextPond.FontFamily = New FontFamily("Arial Bold")
        TextPond.FontSize = 18
        TextPond.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblsize = TextPond.DesiredSize
        X1 = CSng(CanvasSch.Width * 0.5)
        Y1 = CSng(CanvasSch.Height * 0.95)
        Canvas.SetLeft(TextPond, X1 - (1 * lblsize.Width))
        Canvas.SetTop(TextPond, Y1)
        CanvasSch.Children.Add(TextPond)

        TextPond = New TextBlock
        TextPond.Text = "Plan"
        TextPond.Name = "PondPlan"
        TextPond.Cursor = Cursors.Hand
        TextPond.IsHitTestVisible = True

        TextPond.Foreground = Brushes.LightGray
        TextPond.FontFamily = New FontFamily("Arial Bold")
        TextPond.FontSize = 18
        TextPond.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblsize = TextPond.DesiredSize
        ' "Plan" starts one Plan-width to the right of the canvas centre, leaving a gap of that
        ' size after "Profile".
        Canvas.SetLeft(TextPond, X1 + (1 * lblsize.Width))
        Canvas.SetTop(TextPond, Y1)
        CanvasSch.Children.Add(TextPond)


        Exit Sub

    End Sub

#End Region

End Class
