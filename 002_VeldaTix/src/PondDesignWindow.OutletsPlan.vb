' Rebuilds the pond plan view on CanvasPlPr from scratch. It draws the pond outlines, taken from
' the stage-sa table rows or from the custom bottom dimensions, on a grid centered on the pond
' whose labels show offsets from the center. On top of that it places the culvert barrels and
' headwall, one user-drawn weir notch, a riser or perforated riser, and optional overlays: the
' return-period water surface, the plot elevation, target and actual stages and flood-source
' outlines, with a legend row along the bottom. The world extents xMin, xMax, yMin and yMax are
' settled first, and most shapes are then placed through XCanvasPlPr and YCanvasPlPr, so the grid
' setup has to run before any drawing. Many working values (X, Y, Dy, X1 to Y2, c1X aside, sData,
' CenterY, RiserWid, TotalX, TotalY) are not declared in the method, so they are shared with the
' rest of the class. Shapes are added in painting order, so later overlays sit above earlier
' outlines.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Works in stages: it collects the outline sizes, fits a grid to the canvas ratio, draws the
    ''' grid, the titles and the outlines, then adds outlet structures and overlays. When fewer than
    ''' two rows qualify, it returns right after the grid and title. Several locals (S, C, X, Y,
    ''' LastPt) are reused for unrelated purposes part way through, so check which meaning applies
    ''' before changing any block.
    ''' </summary>
    Sub PlotPondOutletsPlan()
        '// start out with an assumed canvas height and width from source grid
        If CanvasPlPr.Height = 0 Or CanvasPlPr.Width = 0 Then
            CanvasPlPr.Height = GridEstSt.ActualHeight
            CanvasPlPr.Width = GridEstSt.ActualWidth
        End If
        ' The plan drawing applies only when PlanViewStep3 is true. Otherwise the profile drawing
        ' is done instead and nothing else here runs.
        If PlanViewStep3 = False Then
            PlotPondOutletsProfile()
            Exit Sub
        End If
        Dim L1 As System.Windows.Controls.Label
        Dim DS1 As System.Windows.Size
        ' YOffset is used only as the font size of the grid labels.
        Dim YOffset As Double = 12
        ' Both totals are reset because the table case below keeps a running maximum in them.
        TotalX = 0
        TotalY = 0
        ' Clearing the canvas first means each call draws the whole plan again, so no shape from
        ' an earlier call survives.
        CanvasPlPr.Children.Clear()

        ' Width over height of the canvas, for example 800 by 400 gives 2. The world extents are
        ' later stretched to this ratio so that the square outlines stay square on screen.
        Dim ScreenRatio As Double = CanvasPlPr.Width / CanvasPlPr.Height
        ' The three arrays hold Grows*4+1 entries, but the loop below fills at most Grows+1 of
        ' them, one per table row it keeps.
        Dim Plan(Grows * 4) As Single
        Dim PlanX(Grows * 4) As Single
        Dim PlanY(Grows * 4) As Single
        Dim PondVol As Single = 0
        Dim S As Integer = 0
        ' LastPt starts at -1 to mean that no row has been kept. After the loop it is the index of
        ' the last kept row, so LastPt+1 rows are stored.
        Dim LastPt As Integer = -1
        Dim DX1 As Single = 0
        ' BtmDepth is split into Grows equal steps, so in the custom case X*MaxDepth is the depth
        ' at row X.
        Dim MaxDepth As Single = BtmDepth(Rno) / Grows

        ' StorageIndex picks the shape: 0 builds squares from the Cnt column of the stage-sa
        ' table, and 1 builds rectangles from the bottom length, width and side slope.
        S = StorageIndex ' always in plan view

        For X = 0 To Grows
            ' Rows whose Cnt is not positive are skipped, and the kept rows are packed into
            ' indexes 0 to LastPt. An index into PlanX or PlanY therefore counts kept rows, not
            ' table rows.
            If Cnt(S, X, Rno) > 0 Then
                LastPt = LastPt + 1

                Plan(LastPt) = Cnt(S, X, Rno)

                Select Case S
                    Case 0
                        ' Square case: the side is the square root of the Cnt entry, so 2500 gives
                        ' a 50 by 50 square. TotalX and TotalY keep the largest side seen, so the
                        ' view is sized to the biggest square.
                        DX1 = Math.Sqrt(Plan(LastPt))
                        PlanX(LastPt) = DX1
                        PlanY(LastPt) = DX1
                        If DX1 > TotalX Then
                            TotalX = DX1
                            TotalY = TotalX
                        End If

                    Case 1
                        ' Custom case example: with BtmLength 100, BtmWidth 50, BtmDepth 10, Grows
                        ' 10 and BtmSS 3, MaxDepth is 1 and row 4 gives 100+2*4*1*3 = 124 by 50+24
                        ' = 74.
                        PlanX(LastPt) = BtmLength(Rno) + 2 * X * MaxDepth * BtmSS(Rno)
                        PlanY(LastPt) = BtmWidth(Rno) + 2 * X * MaxDepth * BtmSS(Rno)
                        ' The totals are the full-depth footprint whichever rows were kept. In the
                        ' same example they are 100+2*10*3 = 160 by 50+60 = 110.
                        TotalX = BtmLength(Rno) + 2 * BtmDepth(Rno) * BtmSS(Rno)
                        TotalY = BtmWidth(Rno) + 2 * BtmDepth(Rno) * BtmSS(Rno)

                End Select
            End If
        Next

        ' PondVol is read from Ts at the last kept row and stays 0 when at most one row was kept.
        ' It appears in the title and gates the target-stage and flood-source overlays further
        ' down.
        If LastPt > 0 Then
            PondVol = Ts(StorageIndex, LastPt, Rno)
        End If
        ' Each extent has a floor of 10*SIFeetFactor, so a tiny or empty pond still gets a usable
        ' grid.
        If TotalX < 10 * SIFeetFactor Then TotalX = 10 * SIFeetFactor
        If TotalY < 10 * SIFeetFactor Then TotalY = 10 * SIFeetFactor
        ' The short side is widened, never shrunk, to match the canvas ratio. For example, with
        ' ratio 2 and totals 160 by 110, 160/2 = 80 is below 110, so TotalX becomes 110*2 = 220.
        If TotalX / ScreenRatio < TotalY Then
            TotalX = TotalY * ScreenRatio
        Else
            TotalY = TotalX / ScreenRatio
        End If
        ' Here xMax briefly holds the rounded world width, used only to choose the tick spacing.
        ' It is replaced by the real plot extent further down.
        xMax = Fix(CInt(TotalX))

        ' YEnd is an Integer, so the assignment from TotalY below rounds the height to a whole
        ' number.
        Dim YStart As Single, XStart As Single, YEnd As Integer
        Dim NoOfY As Integer, YInc As Integer
        Dim XInc As Single, NoOfX As Int32
        YStart = 0
        XStart = 0
        YEnd = YStart + TotalY
        NoOfY = 0
        YInc = 1
        ' Tick spacing is chosen from the rounded width. In a Select Case the first matching range
        ' wins, so a value shared by two ranges, such as 4 in the metric table, takes the smaller
        ' spacing of 0.5.
        If GoMetric = True Then
            Select Case xMax
                Case 1 To 4
                    XInc = 0.5
                Case 4 To 8
                    XInc = 1
                Case 8 To 15
                    XInc = 2
                Case 15 To 50
                    XInc = 5
                Case 50 To 150
                    XInc = 10
                Case 150 To 300
                    XInc = 20
                Case 300 To 500
                    XInc = 25
                Case 500 To 1000
                    XInc = 50
                ' In the metric table, a width of 0, a negative width or one above 1000 falls
                ' through to a spacing of 1.
                Case Else
                    XInc = 1
            End Select
        Else
            ' Imperial example: a width of 220 falls in 160 To 250, so XInc is 20.
            Select Case xMax
                Case 1 To 10
                    XInc = 1
                Case 10 To 24
                    XInc = 2
                Case 24 To 75
                    XInc = 5
                Case 75 To 160
                    XInc = 10
                Case 160 To 250
                    XInc = 20
                Case 250 To 450
                    XInc = 25
                Case 450 To 800
                    XInc = 50
                Case 800 To 2000
                    XInc = 100
                Case Is > 2000
                    XInc = 200
                ' This branch catches widths of zero or below, since Case Is > 2000 covers the
                ' large ones.
                Case Else
                    XInc = 1
            End Select
        End If

        '// adjust to next XInc
        xMax = (Fix(xMax / XInc) + 1) * XInc
        ' xMax was first rounded up to the next multiple of XInc, always adding a step even when
        ' it was already a multiple: 220 with XInc 20 gives (11+1)*20 = 240. NoOfX then counts 12
        ' columns.
        NoOfX = Int(xMax / XInc)
        If NoOfX * XInc > xMax Then
            xMax = xMax + XInc
        End If

        ' NoOfX is made even so that CenterX falls exactly on a grid line: 13 becomes 14, and 12
        ' stays 12.
        If NoOfX Mod 2 = 0 Then
        Else
            NoOfX = NoOfX + 1
        End If

        ' These values are provisional. The vertical extent is recomputed once NoOfY has been
        ' rounded below.
        yMin = YStart
        yMax = YEnd
        ' The same spacing serves both axes, so the grid cells are square in world units.
        YInc = XInc

        ' adjust yMax
        NoOfY = (YEnd - YStart) / YInc

        ' NoOfY comes from an Integer assignment of the quotient, which rounds, so it is corrected
        ' here. It goes up one step if the grid would stop short of YEnd, and down one step if a
        ' step fewer would still pass YEnd. Example: 110/20 = 5.5 rounds to 6, 6*20 = 120 reaches
        ' 110, and 5*20 = 100 does not pass it, so 6 stays.
        If YStart + (YInc * NoOfY) < YEnd Then
            NoOfY = NoOfY + 1
        ElseIf YStart + YInc * (NoOfY - 1) > YEnd Then
            NoOfY = NoOfY - 1
        End If
        ' NoOfY is made even so that CenterY lands on a grid row: 5 becomes 6.
        If NoOfY Mod 2 = 0 Then
        Else
            NoOfY = NoOfY + 1
        End If
        ' YEnd snaps to the top grid line, 6*20 = 120 in the example. The view then adds a 20%
        ' margin of the grid height above and below: yMax = 120+24 = 144 and yMin = -24.
        YEnd = YStart + (YInc * NoOfY)
        yMax = YEnd + 0.2 * YInc * NoOfY
        yMin = YStart - 0.2 * YInc * NoOfY

        ' There is a 10% horizontal margin on each side: with 12 columns of 20, xMin is -24 and
        ' xMax is 1.1*240 = 264.
        xMin = XStart - 0.1 * (XInc * NoOfX)
        xMax = XStart + 1.1 * (XInc * NoOfX)

        ' The shorter axis is extended equally on both sides so that world width over world height
        ' equals ScreenRatio. Example: 288 wide, 168 tall, ratio 2. Since 288/2 = 144 is below
        ' 168, the x range grows to 168*2 = 336, giving xMin -48 and xMax 288.
        If (xMax - xMin) / ScreenRatio >= yMax - yMin Then
            Dim Delts As Single = yMax - yMin
            Dim d As Single = (xMax - xMin) / ScreenRatio
            yMax = yMax + (d - Delts) * 0.5
            yMin = yMin - (d - Delts) * 0.5
        Else
            Dim Delts As Single = xMax - xMin
            Dim d As Single = (yMax - yMin) * ScreenRatio
            xMax = xMax + (d - Delts) * 0.5
            xMin = xMin - (d - Delts) * 0.5

            '// adjust NoOfX to fill screen
            If NoOfX * XInc < xMax - 2 * XInc Then
                ' When the widened view leaves more than two steps of empty space past the grid,
                ' two more columns are added and the 10% margins recomputed. In the example 240 <
                ' 288-40, so NoOfX becomes 14, xMin -28 and xMax 308. The y extent is not
                ' revisited.
                NoOfX = NoOfX + 2
                xMin = XStart - 0.1 * (XInc * NoOfX)
                xMax = XStart + 1.1 * (XInc * NoOfX)

            End If
        End If

        Dim S1 As New System.Windows.Shapes.Path
        ' CenterX is the middle of the grid, 14*20/2 = 140 in the example. The outlines, the
        ' notches and the structures are all centered on it, and the axis labels count from it.
        Dim CenterX As Single = XStart + NoOfX * XInc * 0.5
        ' sData is the shared buffer for path markup. It is emptied or overwritten before each new
        ' path is built.
        sData = ""
        S1.Stroke = Brushes.DarkSlateGray
        S1.StrokeThickness = 1
        S1.IsHitTestVisible = False

        ' One vertical line per grid column, all in a single path. Each line gets a label at its
        ' foot showing the offset from CenterX, so 14 columns of 20 are labelled -140 through 140.
        For X = 0 To NoOfX
            X1 = XCanvasPlPr(XStart + X * XInc)
            ' The foot of each line is pushed 1% of the canvas height past YStart, which leaves
            ' room for the label placed there.
            Y1 = YCanvasPlPr(YStart) + 0.01 * CanvasPlPr.Height

            X2 = X1
            Y2 = YCanvasPlPr(YEnd)

            ' Coordinates are written with InvariantCulture so a period is always the decimal
            ' mark. In path markup a comma separates coordinates, so a locale decimal comma would
            ' break Geometry.Parse.
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            L1 = New System.Windows.Controls.Label
            L1.Content = Format(XStart + X * XInc - CenterX, "0.##")
            L1.Foreground = Brushes.Black
            L1.FontFamily = New System.Windows.Media.FontFamily("Arial")
            L1.FontSize = YOffset
            ' Measuring with unlimited space fills DesiredSize before layout, so the label can be
            ' centered on its line right away.
            L1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            DS1 = L1.DesiredSize
            ' The label's center sits on the line and its top sits at the line's foot.
            Canvas.SetLeft(L1, X1 - 0.5 * DS1.Width)
            Canvas.SetTop(L1, Y1)
            CanvasPlPr.Children.Add(L1)

        Next

        ' All grid lines are parsed into one geometry. IsHitTestVisible was set false so the grid
        ' takes no mouse hits.
        S1.Data = Geometry.Parse(sData)
        CanvasPlPr.Children.Add(S1)

        ' CenterY is the middle grid row, 6*20/2 = 60 in the example. It is not declared here, so
        ' the value stays visible to the rest of the class after this call.
        CenterY = YStart + NoOfY * YInc * 0.5

        Dim S2 As New System.Windows.Shapes.Path

        sData = ""

        S2.Stroke = Brushes.DarkSlateGray
        S2.StrokeThickness = 1
        S2.IsHitTestVisible = False

        ' Horizontal grid lines extend 1% of the canvas width past the grid on both sides, and
        ' each one is labelled at both ends with its offset from CenterY.
        For YLine As Integer = 0 To NoOfY
            X1 = XCanvasPlPr(XStart) - 0.01 * CanvasPlPr.Width
            X2 = XCanvasPlPr(XStart + NoOfX * XInc) + 0.01 * CanvasPlPr.Width
            Y1 = YCanvasPlPr(YStart + YLine * YInc)
            Y2 = Y1

            ' The horizontal lines share a second path, S2, separate from the vertical ones.
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            L1 = New System.Windows.Controls.Label
            L1.Content = Format(YStart + YLine * YInc - CenterY, "0.##")
            L1.Foreground = Brushes.Black
            L1.FontFamily = New System.Windows.Media.FontFamily("Arial")
            L1.FontSize = YOffset
            L1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            DS1 = L1.DesiredSize
            ' The left label ends 20% of its own width before the line starts and is centered
            ' vertically on the line.
            Canvas.SetLeft(L1, X1 - 1.2 * DS1.Width)
            Canvas.SetTop(L1, Y1 - 0.5 * DS1.Height)
            CanvasPlPr.Children.Add(L1)

            L1 = New System.Windows.Controls.Label
            L1.Content = Format(YStart + YLine * YInc - CenterY, "0.##")
            L1.Foreground = Brushes.Black
            L1.FontFamily = New System.Windows.Media.FontFamily("Arial")
            L1.FontSize = YOffset
            L1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            DS1 = L1.DesiredSize
            ' The right label starts 1% of the canvas width beyond the line's right end.
            Canvas.SetLeft(L1, X2 + 0.01 * CanvasPlPr.Width)
            Canvas.SetTop(L1, Y1 - 0.5 * DS1.Height)
            CanvasPlPr.Children.Add(L1)
        Next

        S2.Data = Geometry.Parse(sData)
        CanvasPlPr.Children.Add(S2)

        ' The units note is placed from the canvas edges, not from world coordinates: its left
        ' side sits 1.2 label widths in from the right edge, near the bottom.
        L1 = New System.Windows.Controls.Label
        If GoMetric = True Then
            L1.Content = "Dimensions in meters"
        Else
            L1.Content = "Dimensions in feet"
        End If
        L1.Foreground = Brushes.Black
        L1.FontFamily = New System.Windows.Media.FontFamily("Arial italic")
        L1.FontSize = 12
        L1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        DS1 = L1.DesiredSize

        X1 = CanvasPlPr.Width - DS1.Width * 1.2
        Y1 = CanvasPlPr.Height - DS1.Height * 1
        Canvas.SetLeft(L1, X1)
        Canvas.SetTop(L1, Y1 - DS1.Height * 0.5)
        CanvasPlPr.Children.Add(L1)

        L1 = New System.Windows.Controls.Label

        ' The title joins the Rv entry for Rno with PondVol, formatted through FormatVol and
        ' followed by UnitVol.
        L1.Content = Rv(Rno) & " - Pond Plan | Total Stor = " & Format(PondVol, FormatVol(PondVol)) & " " & UnitVol

        L1.Foreground = Brushes.Gray
        L1.FontFamily = New System.Windows.Media.FontFamily("Arial")
        L1.FontSize = 18

        L1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        DS1 = L1.DesiredSize

        ' The title is centered over the grid and raised one and a half label heights above the
        ' top grid line.
        X1 = XCanvasPlPr(XStart + NoOfX * XInc * 0.5)
        Y1 = YCanvasPlPr(YEnd)
        Canvas.SetLeft(L1, X1 - 0.5 * DS1.Width)
        Canvas.SetTop(L1, Y1 - 1.5 * DS1.Height)
        CanvasPlPr.Children.Add(L1)

        '// Plot stage-storage plan view
        If LastPt <= 0 Then Exit Sub
        '==============================
        '  Draw storage elevation plan
        '==============================
        Dim HW As Single = XInc * 0.25
        ' The method has already returned if LastPt is 0 or less, so at least two outlines exist
        ' from here on. HW, a quarter of XInc, is the corner radius of every rounded outline: an
        ' XInc of 20 rounds the corners by 5 world units.
        Dim S5 As New System.Windows.Shapes.Path
        ' A white filled copy of the outermost outline hides the grid inside the pond footprint.
        ' It is added before the outline strokes so they draw on top of it.
        S5.Stroke = Brushes.White
        S5.StrokeThickness = 1
        S5.Fill = Brushes.White

        sData = ""
        X = LastPt
        ' The rounded rectangle is traced clockwise in world terms. It starts HW past a corner
        ' along one edge, and each Q curve uses the true corner as its control point to reach HW
        ' along the next edge. L segments run the straight sides. With PlanX 124 and CenterX 140,
        ' the left side is at 78 and the path starts at 83.
        X1 = XCanvasPlPr(CenterX - PlanX(X) * 0.5 + HW)
        Y1 = YCanvasPlPr(CenterY - PlanY(X) * 0.5)
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        Dim c1X As Single = XCanvasPlPr(CenterX - PlanX(X) * 0.5)
        Dim c1Y As Single = Y1
        X2 = c1X
        Y2 = YCanvasPlPr(CenterY - PlanY(X) * 0.5 + HW)
        ' The Q command takes the control point and then the end point, four numbers in all.
        sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        Y2 = YCanvasPlPr(CenterY + PlanY(X) * 0.5 - HW)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        c1Y = YCanvasPlPr(CenterY + PlanY(X) * 0.5)
        c1X = XCanvasPlPr(CenterX - PlanX(X) * 0.5)

        Y2 = YCanvasPlPr(CenterY + PlanY(X) * 0.5)
        X2 = XCanvasPlPr(CenterX - PlanX(X) * 0.5 + HW)
        sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        X2 = XCanvasPlPr(CenterX + PlanX(X) * 0.5 - HW)
        Y2 = YCanvasPlPr(CenterY + PlanY(X) * 0.5)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        c1X = XCanvasPlPr(CenterX + PlanX(X) * 0.5)
        c1Y = YCanvasPlPr(CenterY + PlanY(X) * 0.5)

        X2 = XCanvasPlPr(CenterX + PlanX(X) * 0.5)
        Y2 = YCanvasPlPr(CenterY + PlanY(X) * 0.5 - HW)
        sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        Y2 = YCanvasPlPr(CenterY - PlanY(X) * 0.5 + HW)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        c1X = XCanvasPlPr(CenterX + PlanX(X) * 0.5)
        c1Y = YCanvasPlPr(CenterY - PlanY(X) * 0.5)

        X2 = XCanvasPlPr(CenterX + PlanX(X) * 0.5 - HW)
        Y2 = YCanvasPlPr(CenterY - PlanY(X) * 0.5)

        sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        ' The last line returns to the starting point, which closes the shape for the fill.
        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

        S5.Data = Geometry.Parse(sData)
        CanvasPlPr.Children.Add(S5)

        ' These flags and sizes are filled in by the outlet checks below. HalfX and RiserLen also
        ' position the riser drawing near the end.
        Dim HasRiser As Boolean = False
        Dim Perf As Boolean = False
        Dim Headwall As Boolean = False
        ' HalfX defaults to half the length of the innermost kept outline. The culvert, headwall,
        ' riser and perforated riser are all anchored at CenterX+HalfX.
        Dim HalfX As Single = PlanX(0) * 0.5
        Dim WallThk As Single = 0
        Dim RiserLen As Single = 0

        ' The riser water shapes share this brush. Their code sets Opacity on the brush itself,
        ' which changes it for every shape using it.
        Dim WSBrush As New SolidColorBrush(Color.FromRgb(37, 141, 218))
        ' A riser is drawn only when outlet 1 is an active weir with positive WSL, WSM set and
        ' type "Riser". The And operator does not short-circuit, so every operand is evaluated.
        If ActiveWeir(1, Rno) And WSL(1, Rno) > 0 And WSM(1, Rno) And WType(1, Rno) = "Riser" Then HasRiser = True

        ' A headwall culvert needs outlet 1 to be of type "Culvert" with positive CSR and set
        ' active.
        If CulvType(1, Rno) = "Culvert" And CSR(1, Rno) > 0 And ActiveCulv(1, Rno) Then Headwall = True

        ' A perforated riser uses outlet 5 and requires type "Perf", a positive CSR and an active
        ' flag.
        If CulvType(5, Rno) = "Perf" And CSR(5, Rno) > 0 And ActiveCulv(5, Rno) Then Perf = True

        ' For a bare culvert with no riser, HalfX is moved to the outline at the height CSI(1,
        ' Rno) minus Ele(0, Rno). The culvert and headwall then start at that outline. When the
        ' height is not positive, HalfX keeps its default.
        If Headwall = True And HasRiser = False Then
            Dim YFt As Single = CSI(1, Rno) - Ele(0, Rno)
            If YFt > 0 Then
                Select Case S
                    Case 0 ' stage-sa table
                        ' The code finds the first row whose Stg reaches YFt and interpolates
                        ' PlanX linearly from the row before it. Example: Stg 2 and 4, PlanX 60
                        ' and 70, YFt 3 gives 60+1*10/2 = 65, so HalfX is 32.5. If no row reaches
                        ' YFt, DX1 keeps whatever value it held before.
                        For X = 1 To Grows
                            If Stg(S, X, Rno) >= YFt Then
                                Dy = YFt - Stg(S, X - 1, Rno)
                                Dim N1 As Single = Stg(S, X, Rno) - Stg(S, X - 1, Rno)
                                Dim N2 As Single = PlanX(X - 1)
                                Dim N3 As Single = PlanX(X)
                                DX1 = N2 + Dy * (N3 - N2) / N1
                                Exit For
                            End If
                        Next

                        HalfX = DX1 * 0.5
                    Case 1 ' custom
                        ' Custom case: the bottom length plus the side slope on both ends at that
                        ' height, halved. For example 100+2*3*3 = 118 gives 59.
                        HalfX = BtmLength(Rno) + 2 * YFt * BtmSS(Rno)
                        HalfX = HalfX * 0.5
                End Select

            End If
        End If

        ' C selects outlet 1 for the culvert block. It is reused later as the scan index for the
        ' weirs.
        Dim C As Integer = 1

        '------- Draw Culvert(s)
        If Headwall = True Then
            ' PipeOff is the canvas-pixel offset of each barrel from the pond centerline.
            Dim PipeOff As Single = 0
            ' PipeNo spreads the barrels evenly around the centerline. It starts at -(CSN-1)/2-1
            ' and is incremented before each use, so CSN 3 gives -1, 0 and 1, and CSN 2 gives -0.5
            ' and 0.5, in units of the stroke thickness.
            Dim PipeNo As Single = CSN(C, Rno) - 1
            PipeNo = PipeNo * -0.5 - 1
            ' S is reused here as the barrel counter, so it no longer holds StorageIndex. It is
            ' set back before the weir code, which branches on S.
            For S = CSN(C, Rno) To 1 Step -1
                PipeNo = PipeNo + 1
                Dim CulvSize As String = ""
                Dim CulvLine As New System.Windows.Shapes.Line
                CulvLine.Name = "Culvert"
                CulvLine.Cursor = Cursors.Hand
                ' A shape of 0 shows the size as CSR alone. Other shapes show CSR x CSS, and the
                ' tooltip names the shape for codes 0, 1 and 2.
                If CulvShape(C, Rno) = 0 Then
                    CulvSize = Format(CSR(C, Rno), "0.##") & "-" & UnitIn
                Else
                    CulvSize = Format(CSR(C, Rno), "0") & " x " & Format(CSS(C, Rno), "0") & "-" & UnitIn
                End If
                Select Case CulvShape(C, Rno)
                    Case 0
                        CulvLine.ToolTip = CulvSize & " Culvert"
                    Case 1
                        CulvLine.ToolTip = CulvSize & " Rectangular Culvert"
                    Case 2
                        CulvLine.ToolTip = CulvSize & " Elliptical Culvert"
                End Select
                ' The line thickness is CSS divided by InchesPerFt, then scaled by canvas pixels
                ' per world unit across the x extent, so the line is as wide as the barrel at plot
                ' scale.
                CulvLine.StrokeThickness = CSS(C, Rno) / InchesPerFt * CanvasPlPr.Width / (xMax - xMin)
                If CulvShape(C, Rno) = 0 Or CulvShape(C, Rno) = 2 Then
                    CulvLine.Stroke = PipeBrush
                Else
                    CulvLine.Stroke = Brushes.LightGray
                End If
                ' The offset is in canvas pixels and is added after the Y mapping, so barrels sit
                ' one line width apart.
                PipeOff = CulvLine.StrokeThickness * PipeNo
                CulvLine.X1 = XCanvasPlPr(CenterX + HalfX)
                CulvLine.Y1 = YCanvasPlPr(CenterY) + PipeOff
                ' The barrel runs RL past the anchor. If that would pass the grid's right edge,
                ' which lies NoOfX*XInc/2 from the center, it is cut off at that edge.
                If RL(C, Rno) < NoOfX * XInc * 0.5 - HalfX Then
                    CulvLine.X2 = XCanvasPlPr(CenterX + HalfX + RL(C, Rno))
                Else
                    CulvLine.X2 = XCanvasPlPr(XStart + NoOfX * XInc)
                End If
                CulvLine.Y2 = CulvLine.Y1
                CanvasPlPr.Children.Add(CulvLine)
            Next
        End If

        ' The headwall is drawn only for a bare culvert, with no riser and no perforated riser.
        If Headwall = True And HasRiser = False And Perf = False Then
            Dim HeadPath As System.Windows.Shapes.Path, sd As String
            HeadPath = New System.Windows.Shapes.Path
            sd = ""
            HeadPath.ToolTip = CulvType(1, Rno) & " Headwall"
            HeadPath.Stroke = Brushes.Gray
            HeadPath.Fill = Brushes.WhiteSmoke
            HeadPath.StrokeThickness = 2
            ' dx sets the wall thickness at one SIFeetFactor unit. The wall lies just inside the
            ' anchor, between CenterX+HalfX-dx and CenterX+HalfX.
            Dim dx As Single = 1 * SIFeetFactor
            ' The wall spans all barrels plus one extra barrel size, reduced to 95%. For example
            ' CSS 24 and CSN 2 give (48+24)/InchesPerFt*0.95.
            Dim WallDepth As Single = (CSS(1, Rno) * CSN(1, Rno) + CSS(1, Rno)) / InchesPerFt
            WallDepth = WallDepth * 0.95
            Y1 = YCanvasPlPr(CenterY + WallDepth * 0.5)
            Y2 = YCanvasPlPr(CenterY - WallDepth * 0.5)
            X1 = XCanvasPlPr(CenterX + HalfX - dx)
            X2 = XCanvasPlPr(CenterX + HalfX)
            sd = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sd = sd & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sd = sd & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sd = sd & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sd = sd & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            HeadPath.Data = Geometry.Parse(sd)
            CanvasPlPr.Children.Add(HeadPath)
        End If

        '====================
        ' Draw riser(s)
        '====================
        Dim StgShift As Integer = -1

        ' The custom shape outlines every other row. The loop steps down from LastPt, so with a
        ' step of -2 row 0 is drawn only when LastPt is even.
        If StorageIndex = 1 Then StgShift = -2
        For X = LastPt To 0 Step StgShift

            Dim RPath As System.Windows.Shapes.Path
            RPath = New System.Windows.Shapes.Path
            ' Custom outlines use a thin black line and table outlines a thicker dim gray one. The
            ' weir outline below copies this style so it matches.
            If StorageIndex = 1 Then
                RPath.StrokeThickness = 1
                RPath.Stroke = Brushes.Black
            Else
                RPath.StrokeThickness = 2
                RPath.Stroke = Brushes.DimGray
            End If
            sData = ""

            ' The corner tracing is the same as for the white mask, with PlanX and PlanY of row X.
            X1 = XCanvasPlPr(CenterX - PlanX(X) * 0.5 + HW)
            Y1 = YCanvasPlPr(CenterY - PlanY(X) * 0.5)
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            c1X = XCanvasPlPr(CenterX - PlanX(X) * 0.5)
            c1Y = Y1
            X2 = c1X
            Y2 = YCanvasPlPr(CenterY - PlanY(X) * 0.5 + HW)
            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            Y2 = YCanvasPlPr(CenterY + PlanY(X) * 0.5 - HW)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            c1Y = YCanvasPlPr(CenterY + PlanY(X) * 0.5)
            c1X = XCanvasPlPr(CenterX - PlanX(X) * 0.5)

            Y2 = YCanvasPlPr(CenterY + PlanY(X) * 0.5)
            X2 = XCanvasPlPr(CenterX - PlanX(X) * 0.5 + HW)
            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            X2 = XCanvasPlPr(CenterX + PlanX(X) * 0.5 - HW)
            Y2 = YCanvasPlPr(CenterY + PlanY(X) * 0.5)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            c1X = XCanvasPlPr(CenterX + PlanX(X) * 0.5)
            c1Y = YCanvasPlPr(CenterY + PlanY(X) * 0.5)

            X2 = XCanvasPlPr(CenterX + PlanX(X) * 0.5)
            Y2 = YCanvasPlPr(CenterY + PlanY(X) * 0.5 - HW)
            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            Y2 = YCanvasPlPr(CenterY - PlanY(X) * 0.5 + HW)

            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            c1X = XCanvasPlPr(CenterX + PlanX(X) * 0.5)
            c1Y = YCanvasPlPr(CenterY - PlanY(X) * 0.5)
            X2 = XCanvasPlPr(CenterX + PlanX(X) * 0.5 - HW)
            Y2 = YCanvasPlPr(CenterY - PlanY(X) * 0.5)

            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            RPath.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(RPath)
        Next

        ' The center label shows the Elev entry of row 0 for the current StorageIndex, prefixed
        ' with "+ ".
        L1 = New System.Windows.Controls.Label
        L1.Content = "+ " & Format(Elev(StorageIndex, 0, Rno), UnitFormat)
        L1.Foreground = Brushes.DimGray
        L1.FontFamily = New System.Windows.Media.FontFamily("Arial")
        L1.FontSize = 12

        L1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        DS1 = L1.DesiredSize

        X1 = XCanvasPlPr(CenterX)
        Y1 = YCanvasPlPr(CenterY)
        Canvas.SetLeft(L1, X1 - 0.5 * DS1.Width)
        Canvas.SetTop(L1, Y1 - 0.5 * DS1.Height)
        CanvasPlPr.Children.Add(L1)
        '=====================
        ' Create user drawn weir
        Dim UserWeirB(MaxOutlets, 7) As Single
        ' UserWeirX holds offsets from CenterX and UserWeirB offsets from CenterY, eight points
        ' per outlet. Points 0 to 3 form the notch polygon, and points 4 to 7 hold extra edge
        ' lines or the inner compound rectangle.
        Dim UserWeirX(MaxOutlets, 7) As Single
        ' UserLeftL is half the width of the outermost outline, where the outer end of every notch
        ' sits.
        Dim UserLeftL As Single = PlanY(LastPt) * 0.5
        Dim UserLines As Int32 = 0

        ' LeftL defaults to half the width of the innermost outline. A qualifying weir replaces it
        ' with the interpolated outline at its crest height.
        Dim LeftL As Single = PlanY(0) * 0.5
        ' S is restored to StorageIndex after its use as the barrel counter, since the weir and
        ' overlay blocks branch on it.
        S = StorageIndex

        ' Outlets 2 to MaxOutlets are scanned. The first qualifying weir of a drawable type builds
        ' its geometry and leaves the loop, so at most one user weir is drawn and C keeps its
        ' index. A "Riser" type sets nothing, so the scan moves on past it.
        For C = 2 To MaxOutlets

            ' A weir qualifies when it is active, has a positive WSL and does not have WSM set.
            If ActiveWeir(C, Rno) And WSL(C, Rno) > 0 And Not WSM(C, Rno) Then

                ' The crest height is taken above Ele(0). The interpolation here runs on PlanY,
                ' because the notch cuts across the outline's sides in the Y direction.
                Dim YFt As Single = WSEL(C, Rno) - Ele(0, Rno)
                If YFt > 0 Then
                    Select Case S
                        Case 0 ' stage-sa table
                            ' This uses the same first-row-reaching-the-height linear
                            ' interpolation as the culvert anchor. If no row reaches the height,
                            ' DX1 keeps its earlier value.
                            For X = 1 To Grows
                                If Stg(S, X, Rno) >= YFt Then
                                    Dy = YFt - Stg(S, X - 1, Rno)
                                    Dim N1 As Single = Stg(S, X, Rno) - Stg(S, X - 1, Rno)
                                    Dim N2 As Single = PlanY(X - 1)
                                    Dim N3 As Single = PlanY(X)
                                    DX1 = N2 + Dy * (N3 - N2) / N1
                                    Exit For
                                End If
                            Next

                            LeftL = DX1 * 0.5
                        Case 1 ' custom
                            ' Custom case example: a width of 50 at a height of 2 with slope 3
                            ' gives 50+12 = 62, so LeftL is 31.
                            LeftL = BtmWidth(Rno) + 2 * YFt * BtmSS(Rno)
                            LeftL = LeftL * 0.5
                    End Select

                End If

                Select Case WType(C, Rno)
                    Case "Riser"

                    Case "Rectangular"
                        ' The rectangular notch is WSL wide and centered on CenterX. It runs from
                        ' the crest outline (LeftL) to the outer edge (UserLeftL). UserLines 3
                        ' means three segments after point 0, and the path closes back to point 0.
                        UserWeirX(C, 0) = WSL(C, Rno) * -0.5
                        UserWeirB(C, 0) = LeftL
                        UserWeirX(C, 1) = UserWeirX(C, 0)
                        UserWeirB(C, 1) = UserLeftL
                        UserWeirX(C, 2) = UserWeirX(C, 1) + WSL(C, Rno)
                        UserWeirB(C, 2) = UserLeftL
                        UserWeirX(C, 3) = UserWeirX(C, 2)
                        UserWeirB(C, 3) = UserWeirB(C, 0)
                        UserLines = 3
                        Exit For
                    Case "Broad Crested", "Cipoletti"
                        Dim DS As Single
                        ' For these two types the opening flares by DS on each side at the outer
                        ' edge. DS is the drop from CurrentTopOfPond to WSEL, times WSEX for broad
                        ' crested or times 0.25 for Cipoletti. Example Cipoletti: WSL 4, top 105,
                        ' WSEL 101 gives DS 1, so x runs from ±2 at the crest to ±3 at the outer
                        ' edge.
                        DS = CurrentTopOfPond(Rno) - WSEL(C, Rno)
                        If WType(C, Rno) = "Broad Crested" Then
                            DS = DS * WSEX(C, Rno)
                        ElseIf WType(C, Rno) = "Cipoletti" Then
                            DS = DS * 0.25
                        End If
                        ' user drawn weirs
                        UserWeirX(C, 0) = WSL(C, Rno) * -0.5
                        UserWeirB(C, 0) = LeftL
                        UserWeirX(C, 1) = UserWeirX(C, 0) - DS
                        UserWeirB(C, 1) = UserLeftL
                        UserWeirX(C, 2) = WSL(C, Rno) * 0.5 + DS
                        UserWeirB(C, 2) = UserLeftL
                        UserWeirX(C, 3) = WSL(C, Rno) * 0.5
                        UserWeirB(C, 3) = UserWeirB(C, 0)

                        ' Points 4 to 7 are two straight lines at ±WSL/2 from the crest to the
                        ' outer edge. They are drawn later as thin edges inside the flared
                        ' opening.
                        UserWeirX(C, 4) = WSL(C, Rno) * -0.5
                        UserWeirB(C, 4) = UserWeirB(C, 0)
                        UserWeirX(C, 5) = WSL(C, Rno) * -0.5
                        UserWeirB(C, 5) = UserWeirB(C, 1)

                        UserWeirX(C, 6) = WSL(C, Rno) * 0.5
                        UserWeirB(C, 6) = UserWeirB(C, 0)
                        UserWeirX(C, 7) = WSL(C, Rno) * 0.5
                        UserWeirB(C, 7) = UserWeirB(C, 1)
                        UserLines = 3
                        Exit For
                    Case "Compound"
                        '--- start with 1st weir
                        YFt = WSELUp(C, Rno) - Ele(0, Rno)

                        ' Compound: the upper opening is WSL wide, starting at the outline at
                        ' WSELUp (BUp). The lower inner rectangle is WSEX wide, starting at the
                        ' outline at WSEL (BDown). When a height is not positive, its B value
                        ' stays 0, which puts that edge on CenterY.
                        Dim BUp As Single = 0
                        Dim BDown As Single = 0
                        If YFt > 0 Then
                            Select Case S
                                Case 0 ' stage-sa table
                                    For X = 1 To Grows
                                        If Stg(S, X, Rno) >= YFt Then
                                            Dy = YFt - Stg(S, X - 1, Rno)
                                            Dim N1 As Single = Stg(S, X, Rno) - Stg(S, X - 1, Rno)
                                            Dim N2 As Single = PlanY(X - 1)
                                            Dim N3 As Single = PlanY(X)
                                            DX1 = N2 + Dy * (N3 - N2) / N1
                                            Exit For
                                        End If
                                    Next

                                    BUp = DX1 * 0.5
                                Case 1 ' custom
                                    BUp = BtmWidth(Rno) + 2 * YFt * BtmSS(Rno)
                                    BUp = BUp * 0.5
                            End Select
                        End If
                        UserWeirX(C, 0) = WSL(C, Rno) * -0.5
                        UserWeirB(C, 0) = BUp
                        UserWeirX(C, 1) = UserWeirX(C, 0)
                        UserWeirB(C, 1) = UserLeftL
                        UserWeirX(C, 2) = UserWeirX(C, 1) + WSL(C, Rno)
                        UserWeirB(C, 2) = UserLeftL
                        UserWeirX(C, 3) = UserWeirX(C, 2)
                        UserWeirB(C, 3) = UserWeirB(C, 0)

                        ' YFt is reused for the lower crest. The inner rectangle points are set
                        ' only when this height is positive, so otherwise points 4 to 7 keep
                        ' earlier contents.
                        YFt = WSEL(C, Rno) - Ele(0, Rno)
                        If YFt > 0 Then
                            Select Case S
                                Case 0 ' stage-sa table
                                    For X = 1 To Grows
                                        If Stg(S, X, Rno) >= YFt Then
                                            Dy = YFt - Stg(S, X - 1, Rno)
                                            Dim N1 As Single = Stg(S, X, Rno) - Stg(S, X - 1, Rno)
                                            Dim N2 As Single = PlanY(X - 1)
                                            Dim N3 As Single = PlanY(X)
                                            DX1 = N2 + Dy * (N3 - N2) / N1
                                            Exit For
                                        End If
                                    Next

                                    BDown = DX1 * 0.5
                                Case 1 ' custom
                                    BDown = BtmWidth(Rno) + 2 * YFt * BtmSS(Rno)
                                    BDown = BDown * 0.5
                            End Select

                            ' Points 4 to 7 hold the inner rectangle, WSEX wide, drawn later as a
                            ' filled shape inside the outer one.
                            UserWeirX(C, 4) = WSEX(C, Rno) * -0.5
                            UserWeirB(C, 4) = BDown
                            UserWeirX(C, 5) = UserWeirX(C, 4)
                            UserWeirB(C, 5) = UserLeftL
                            UserWeirX(C, 6) = UserWeirX(C, 5) + WSEX(C, Rno)
                            UserWeirB(C, 6) = UserLeftL
                            UserWeirX(C, 7) = UserWeirX(C, 6)
                            UserWeirB(C, 7) = UserWeirB(C, 4)
                        End If
                        UserLines = 3
                        Exit For

                    Case "V-notch"
                        Dim Theta As Double
                        ' WSL is taken as the full notch angle in degrees, and half of it is
                        ' converted to radians. DS is the drop from the top of the pond to the
                        ' crest times the tangent. Example: WSL 90 and a drop of 4 give 45
                        ' degrees, tan 1, DS 4, so the triangle runs from its apex at the crest on
                        ' the centerline to x = -4 and 4 at the outer edge.
                        Theta = WSL(C, Rno) * 0.5 * 2 * Math.PI / 360
                        Dim DS As Single
                        DS = (CurrentTopOfPond(Rno) - WSEL(C, Rno)) * Math.Tan(Theta)
                        UserWeirX(C, 0) = 0
                        UserWeirB(C, 0) = LeftL
                        UserWeirX(C, 1) = 0 - DS
                        UserWeirB(C, 1) = UserLeftL
                        UserWeirX(C, 2) = 0 + DS
                        UserWeirB(C, 2) = UserLeftL

                        ' Only two segments follow point 0 for the triangle before the path
                        ' closes.
                        UserLines = 2
                        Exit For
                End Select
            End If

        Next

        ' UserLines is positive only when the scan found a weir. C still holds that weir's index
        ' for every lookup below.
        If UserLines > 0 Then

            Dim WPath As System.Windows.Shapes.Path
            WPath = New System.Windows.Shapes.Path
            sData = ""
            ' A white filled polygon with no stroke hides the outline strokes inside the notch.
            ' The outline is then drawn again on top of it.
            WPath.Stroke = Brushes.White
            WPath.StrokeThickness = 0
            WPath.Fill = Brushes.White
            ' The shape's name carries the outlet index C, and its tooltip numbers the weir as
            ' C-1.
            WPath.Name = "Weir" & Format(C, "0")
            WPath.ToolTip = WType(C, Rno) & " Weir " & Format(C - 1, "0")
            WPath.Cursor = Cursors.Hand

            sData = " M " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)
            For X = 1 To UserLines
                sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, X)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, X)), CultureInfo.InvariantCulture)
            Next

            sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)

            WPath.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(WPath)

            ' The second path retraces the same points with the outline style, so the notch edges
            ' match the other outlines.
            WPath = New System.Windows.Shapes.Path

            If StorageIndex = 1 Then
                WPath.StrokeThickness = 1
                WPath.Stroke = Brushes.Black
            Else
                WPath.StrokeThickness = 2
                WPath.Stroke = Brushes.DimGray
            End If

            sData = " M " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)
            For X = 1 To UserLines
                sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, X)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, X)), CultureInfo.InvariantCulture)
            Next

            sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)
            WPath.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(WPath)

            Select Case WType(C, Rno)
                ' The two thin edge lines go into one path, with two separate M segments: from
                ' point 4 to 5 and from point 6 to 7.
                Case "Broad Crested", "Cipoletti"
                    WPath = New System.Windows.Shapes.Path
                    WPath.StrokeThickness = 1
                    WPath.Stroke = Brushes.DimGray
                    sData = ""

                    sData = " M " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 4)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 4)), CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 5)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 5)), CultureInfo.InvariantCulture)
                    sData = sData & " M " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 6)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 6)), CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 7)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 7)), CultureInfo.InvariantCulture)
                    WPath.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(WPath)
                ' The compound inner rectangle is filled white and outlined, so it covers the
                ' outer notch where they overlap.
                Case "Compound"
                    WPath = New System.Windows.Shapes.Path
                    If StorageIndex = 1 Then
                        WPath.StrokeThickness = 1
                        WPath.Stroke = Brushes.Black
                    Else
                        WPath.StrokeThickness = 2
                        WPath.Stroke = Brushes.DimGray
                    End If
                    WPath.Fill = Brushes.White
                    sData = " M " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 4)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 4)), CultureInfo.InvariantCulture)
                    For X = 5 To 7
                        sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, X)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, X)), CultureInfo.InvariantCulture)
                    Next
                    sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 4)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 4)), CultureInfo.InvariantCulture)
                    WPath.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(WPath)
                ' The V-notch gets a centerline from the apex (B0) to the outer edge (B1) at
                ' CenterX.
                Case "V-notch"
                    WPath = New System.Windows.Shapes.Path
                    WPath.StrokeThickness = 1
                    WPath.Stroke = Brushes.DimGray
                    sData = ""
                    sData = " M " & Convert.ToString(XCanvasPlPr(CenterX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 1)), CultureInfo.InvariantCulture)
                    WPath.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(WPath)

            End Select

        End If

        ' SSX is the running x offset of legend entries along the bottom. Each entry moves it by
        ' its label width plus 37 (a 20-pixel swatch, a 5-pixel gap and 12 pixels of spacing), so
        ' a 100-pixel label moves the next entry 137 pixels right.
        Dim SSX As Single = 0

        '====================================
        '  Draw Return period water surfaces
        '====================================
        If HGLOn And Mel(0, IdfIndex) > 0 Then

            ' The water surface is drawn for IdfIndex only when HGLOn is set and the Mel entry is
            ' positive.
            S = StorageIndex
            Dim RBrush1 As New SolidColorBrush(Color.FromRgb(37, 141, 218))

            ' YFt1 is the water height above Ele(0). The outline is interpolated at this height.
            Dim YFt1 As Single = Mel(0, IdfIndex) - Ele(0, Rno)
            ' The first TrialRoutGrid row whose header equals GetReturnPeriod(IdfIndex) is
            ' selected, which changes the grid's selection as a side effect. Y is then reused as
            ' the return-period index.
            For Y = 0 To TrialRoutGrid.Rows.Count - 1
                If TrialRoutGrid.RowHeaders(Y, 0) = GetReturnPeriod(IdfIndex) Then
                    TrialRoutGrid.Select(Y, -1)
                    Exit For
                End If
            Next

            ' From here on Y holds IdfIndex. The Mel, ActiveP and GetReturnPeriod lookups that
            ' follow rely on it.
            Y = IdfIndex
            If ActiveP(Y) = True Then
                Dim HalfX1 As Single = 0

                Dim S4 As System.Windows.Shapes.Path
                S4 = New System.Windows.Shapes.Path
                ' The surface is a semi-transparent blue fill with no visible stroke, so the
                ' outlines still show through.
                S4.Opacity = 0.45
                S4.Stroke = RBrush1
                S4.StrokeThickness = 0
                S4.Fill = RBrush1
                sData = ""
                Select Case S
                    Case 0 ' stage-sa table
                        ' The table case interpolates Cnt rather than PlanX and takes the square
                        ' root as the side of a square. Example: Cnt 900 and 1600 with the height
                        ' halfway between the rows gives 1250, a side of about 35.36.
                        For X = 1 To Grows
                            If Stg(S, X, Rno) >= YFt1 Then
                                Dy = YFt1 - Stg(S, X - 1, Rno)
                                Dim N1 As Single = Stg(S, X, Rno) - Stg(S, X - 1, Rno)
                                Dim N2 As Single = Cnt(S, X - 1, Rno)
                                Dim N3 As Single = Cnt(S, X, Rno)
                                Dim Sa As Single = N2 + Dy * (N3 - N2) / N1
                                DX1 = Math.Sqrt(Sa)
                                Exit For
                            End If
                        Next

                        ' HalfX1 is half the water outline's side. The water inside any weir notch
                        ' starts at this edge.
                        HalfX1 = DX1 * 0.5
                        X1 = XCanvasPlPr(CenterX - DX1 * 0.5 + HW)
                        Y1 = YCanvasPlPr(CenterY - DX1 * 0.5)

                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        c1X = XCanvasPlPr(CenterX - DX1 * 0.5)
                        c1Y = Y1
                        X2 = c1X
                        Y2 = YCanvasPlPr(CenterY - DX1 * 0.5 + HW)
                        sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                        Y2 = YCanvasPlPr(CenterY + DX1 * 0.5 - HW)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                        c1Y = YCanvasPlPr(CenterY + DX1 * 0.5)
                        c1X = XCanvasPlPr(CenterX - DX1 * 0.5)

                        Y2 = YCanvasPlPr(CenterY + DX1 * 0.5)
                        X2 = XCanvasPlPr(CenterX - DX1 * 0.5 + HW)
                        sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                        X2 = XCanvasPlPr(CenterX + DX1 * 0.5 - HW)
                        Y2 = YCanvasPlPr(CenterY + DX1 * 0.5)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                        c1X = XCanvasPlPr(CenterX + DX1 * 0.5)
                        c1Y = YCanvasPlPr(CenterY + DX1 * 0.5)

                        X2 = XCanvasPlPr(CenterX + DX1 * 0.5)
                        Y2 = YCanvasPlPr(CenterY + DX1 * 0.5 - HW)
                        sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                        Y2 = YCanvasPlPr(CenterY - DX1 * 0.5 + HW)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                        c1X = XCanvasPlPr(CenterX + DX1 * 0.5)
                        c1Y = YCanvasPlPr(CenterY - DX1 * 0.5)

                        X2 = XCanvasPlPr(CenterX + DX1 * 0.5 - HW)
                        Y2 = YCanvasPlPr(CenterY - DX1 * 0.5)

                        sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    Case 1 ' custom
                        Dim Len1 As Single
                        Dim Width1 As Single
                        ' Custom case: length and width at the water height. For example 100+2*2*3
                        ' = 112 by 50+12 = 62.
                        Len1 = BtmLength(Rno) + 2 * YFt1 * BtmSS(Rno)

                        Width1 = BtmWidth(Rno) + 2 * YFt1 * BtmSS(Rno)

                        ' HalfX1 uses the width, the Y direction, because the notches cut across
                        ' the Y sides.
                        HalfX1 = Width1 * 0.5
                        X1 = XCanvasPlPr(CenterX - Len1 * 0.5 + HW)
                        Y1 = YCanvasPlPr(CenterY - Width1 * 0.5)

                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        c1X = XCanvasPlPr(CenterX - Len1 * 0.5)
                        c1Y = Y1
                        X2 = c1X
                        Y2 = YCanvasPlPr(CenterY - Width1 * 0.5 + HW)

                        sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                        Y2 = YCanvasPlPr(CenterY + Width1 * 0.5 - HW)

                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                        c1Y = YCanvasPlPr(CenterY + Width1 * 0.5)
                        c1X = XCanvasPlPr(CenterX - Len1 * 0.5)

                        Y2 = YCanvasPlPr(CenterY + Width1 * 0.5)
                        X2 = XCanvasPlPr(CenterX - Len1 * 0.5 + HW)

                        sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                        X2 = XCanvasPlPr(CenterX + Len1 * 0.5 - HW)
                        Y2 = YCanvasPlPr(CenterY + Width1 * 0.5)

                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                        c1X = XCanvasPlPr(CenterX + Len1 * 0.5)
                        c1Y = YCanvasPlPr(CenterY + Width1 * 0.5)

                        X2 = XCanvasPlPr(CenterX + Len1 * 0.5)
                        Y2 = YCanvasPlPr(CenterY + Width1 * 0.5 - HW)
                        sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                        Y2 = YCanvasPlPr(CenterY - Width1 * 0.5 + HW)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                        c1X = XCanvasPlPr(CenterX + Len1 * 0.5)
                        c1Y = YCanvasPlPr(CenterY - Width1 * 0.5)

                        X2 = XCanvasPlPr(CenterX + Len1 * 0.5 - HW)
                        Y2 = YCanvasPlPr(CenterY - Width1 * 0.5)

                        sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                End Select
                S4.Data = Geometry.Parse(sData)

                CanvasPlPr.Children.Add(S4)
                '--------- Draw counterpart weirs
                For C = 2 To MaxOutlets
                    ' The water inside a notch is drawn for the first qualifying weir whose crest
                    ' is below Mel. It also needs UserLines positive, so it appears only when a
                    ' user weir was drawn above, and the Exit For at the end allows just one.
                    If ActiveWeir(C, Rno) And WSL(C, Rno) > 0 And Not WSM(C, Rno) And Mel(0, Y) > WSEL(C, Rno) And UserLines > 0 Then
                        S4 = New System.Windows.Shapes.Path
                        S4.Opacity = 0.45
                        S4.Stroke = RBrush1
                        S4.StrokeThickness = 0
                        S4.Fill = RBrush1
                        sData = ""
                        Select Case WType(C, Rno)
                            ' Rectangular: the water fills the notch across its WSL width, from
                            ' the water outline to the outer edge. The points overwrite the ones
                            ' stored for the notch outline.
                            Case "Rectangular"
                                UserWeirX(C, 0) = WSL(C, Rno) * -0.5
                                UserWeirB(C, 0) = HalfX1
                                UserWeirX(C, 1) = UserWeirX(C, 0)
                                UserWeirB(C, 1) = UserLeftL
                                UserWeirX(C, 2) = UserWeirX(C, 1) + WSL(C, Rno)
                                UserWeirB(C, 2) = UserLeftL
                                UserWeirX(C, 3) = UserWeirX(C, 2)
                                UserWeirB(C, 3) = UserWeirB(C, 0)

                                sData = " M " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)
                                For X = 1 To UserLines
                                    sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, X)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, X)), CultureInfo.InvariantCulture)
                                Next

                                sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)

                            Case "Broad Crested", "Cipoletti"

                                Dim DS As Single
                                ' Here DS depends on the water level, not the top of the pond, and
                                ' the water forms a plain rectangle widened by DS on each side
                                ' instead of the flared shape. Example: WSL 4, water 1 ft above
                                ' the crest, Cipoletti gives x from -2.25 to 2.25.
                                DS = Mel(0, Y) - WSEL(C, Rno)
                                If WType(C, Rno) = "Broad Crested" Then
                                    DS = DS * WSEX(C, Rno)
                                ElseIf WType(C, Rno) = "Cipoletti" Then
                                    DS = DS * 0.25
                                End If
                                ' user drawn weirs
                                UserWeirX(C, 0) = WSL(C, Rno) * -0.5 - DS
                                UserWeirB(C, 0) = HalfX1
                                UserWeirX(C, 1) = UserWeirX(C, 0)
                                UserWeirB(C, 1) = UserLeftL
                                UserWeirX(C, 2) = WSL(C, Rno) * 0.5 + DS
                                UserWeirB(C, 2) = UserLeftL
                                UserWeirX(C, 3) = UserWeirX(C, 2)
                                UserWeirB(C, 3) = UserWeirB(C, 0)

                                sData = " M " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)
                                For X = 1 To UserLines
                                    sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, X)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, X)), CultureInfo.InvariantCulture)
                                Next

                                sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)

                            Case "Compound"
                                ' user drawn weirs
                                If Mel(0, Y) > WSELUp(C, Rno) Then
                                    ' Water above WSELUp fills the full upper width WSL. Otherwise
                                    ' it fills only the inner width WSEX.
                                    UserWeirX(C, 0) = WSL(C, Rno) * -0.5
                                    UserWeirB(C, 0) = HalfX1
                                    UserWeirX(C, 1) = UserWeirX(C, 0)
                                    UserWeirB(C, 1) = UserLeftL
                                    UserWeirX(C, 2) = UserWeirX(C, 1) + WSL(C, Rno)
                                    UserWeirB(C, 2) = UserLeftL
                                    UserWeirX(C, 3) = UserWeirX(C, 2)
                                    UserWeirB(C, 3) = UserWeirB(C, 0)
                                Else
                                    UserWeirX(C, 0) = WSEX(C, Rno) * -0.5
                                    UserWeirB(C, 0) = HalfX1
                                    UserWeirX(C, 1) = UserWeirX(C, 0)
                                    UserWeirB(C, 1) = UserLeftL
                                    UserWeirX(C, 2) = UserWeirX(C, 1) + WSEX(C, Rno)
                                    UserWeirB(C, 2) = UserLeftL
                                    UserWeirX(C, 3) = UserWeirX(C, 2)
                                    UserWeirB(C, 3) = UserWeirB(C, 0)
                                End If

                                sData = " M " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)
                                ' Four corners are used whatever UserLines holds, so the V-notch
                                ' water below is also a rectangle.
                                For X = 1 To 3
                                    sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, X)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, X)), CultureInfo.InvariantCulture)
                                Next

                                sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)

                            Case "V-notch"
                                Dim Theta As Double
                                Theta = WSL(C, Rno) * 0.5 * 2 * Math.PI / 360
                                Dim DS As Single
                                ' The V-notch water is a rectangle 2*DS wide, where DS is the
                                ' water height above the crest times the tangent of half the notch
                                ' angle.
                                DS = (Mel(0, Y) - WSEL(C, Rno)) * Math.Tan(Theta)
                                UserWeirX(C, 0) = 0 - DS
                                UserWeirB(C, 0) = HalfX1
                                UserWeirX(C, 1) = 0 - DS
                                UserWeirB(C, 1) = UserLeftL
                                UserWeirX(C, 2) = 0 + DS
                                UserWeirB(C, 2) = UserLeftL
                                UserWeirX(C, 3) = 0 + DS
                                UserWeirB(C, 3) = HalfX1

                                sData = " M " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)
                                For X = 1 To 3
                                    sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, X)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, X)), CultureInfo.InvariantCulture)
                                Next
                                sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)

                        End Select

                        S4.Data = Geometry.Parse(sData)

                        CanvasPlPr.Children.Add(S4)
                        ' Leaving after the first drawn weir matches the single weir drawn by the
                        ' outline scan.
                        Exit For
                    End If
                Next
            End If

            ' The legend swatch is a thick 20-pixel line at 92% of the canvas height. It starts 1%
            ' of the width left of the grid plus SSX, and it is added even when ActiveP is false.
            Dim S6 As New System.Windows.Shapes.Path
            S6.Opacity = 0.45
            S6.Stroke = RBrush1
            S6.StrokeThickness = 10
            S6.Fill = RBrush1

            X1 = XCanvasPlPr(XStart) - 0.01 * CanvasPlPr.Width + SSX
            ' All legend entries share this row height, so SSX alone keeps them apart.
            Y1 = CanvasPlPr.Height * 0.92
            X2 = X1 + 20
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            S6.Data = Geometry.Parse(sData)
            CanvasPlPr.Children.Add(S6)

            L1 = New System.Windows.Controls.Label
            ' The label shows GetReturnPeriod for Y and the Mel value in UnitFormat.
            L1.Content = GetReturnPeriod(Y) & "-yr W.S. @ " & Format(Mel(0, Y), UnitFormat)
            L1.Foreground = Brushes.Black
            L1.FontFamily = New System.Windows.Media.FontFamily("Arial italic")
            L1.FontSize = 12
            L1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            DS1 = L1.DesiredSize
            X1 = X2 + 5
            ' SSX advances past this entry so that later entries, from the target and flood-source
            ' blocks, continue along the same row.
            SSX = SSX + DS1.Width + 20 + 5 + 12
            Canvas.SetLeft(L1, X1)
            Canvas.SetTop(L1, Y1 - DS1.Height * 0.5)
            CanvasPlPr.Children.Add(L1)

        End If

        '===============================
        'Draw pond-bottom elevation
        '===============================

        If PlPrPlotElev > Ele(0, Rno) Then
            ' The plot elevation overlay is drawn only when PlPrPlotElev lies above Ele(0).
            Dim PBrush As New SolidColorBrush(Color.FromRgb(32, 170, 190))

            S = StorageIndex
            ' YFt1 is this elevation's height above Ele(0). It is interpolated the same way as the
            ' water surface.
            Dim YFt1 As Single = PlPrPlotElev - Ele(0, Rno)
            Dim HalfX1 As Single = 0
            Dim ppath As System.Windows.Shapes.Path
            ppath = New System.Windows.Shapes.Path
            ppath.Stroke = PBrush

            ' With HGLOn set, the overlay is a thick, opaque, unfilled outline, which leaves the
            ' HGL fill visible. Otherwise it is a filled shape at 0.55 opacity.
            If HGLOn = True Then
                ppath.StrokeThickness = 4
                ppath.Opacity = 1
            Else
                ppath.StrokeThickness = 1
                ppath.Fill = PBrush
                ppath.Opacity = 0.55
            End If

            sData = ""
            Select Case S
                Case 0 ' stage-sa table
                    ' This is the same square-from-Cnt interpolation as the water surface. If no
                    ' row reaches the height, DX1 keeps its previous value.
                    For X = 1 To Grows
                        If Stg(S, X, Rno) >= YFt1 Then
                            Dy = YFt1 - Stg(S, X - 1, Rno)
                            Dim N1 As Single = Stg(S, X, Rno) - Stg(S, X - 1, Rno)
                            Dim N2 As Single = Cnt(S, X - 1, Rno)
                            Dim N3 As Single = Cnt(S, X, Rno)
                            Dim Sa As Single = N2 + Dy * (N3 - N2) / N1
                            DX1 = Math.Sqrt(Sa)
                            Exit For
                        End If
                    Next

                    ' HalfX1 sets where the notch fill below begins.
                    HalfX1 = DX1 * 0.5
                    X1 = XCanvasPlPr(CenterX - DX1 * 0.5 + HW)
                    Y1 = YCanvasPlPr(CenterY - DX1 * 0.5)

                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    c1X = XCanvasPlPr(CenterX - DX1 * 0.5)
                    c1Y = Y1
                    X2 = c1X
                    Y2 = YCanvasPlPr(CenterY - DX1 * 0.5 + HW)
                    sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    Y2 = YCanvasPlPr(CenterY + DX1 * 0.5 - HW)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    c1Y = YCanvasPlPr(CenterY + DX1 * 0.5)
                    c1X = XCanvasPlPr(CenterX - DX1 * 0.5)

                    Y2 = YCanvasPlPr(CenterY + DX1 * 0.5)
                    X2 = XCanvasPlPr(CenterX - DX1 * 0.5 + HW)
                    sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    X2 = XCanvasPlPr(CenterX + DX1 * 0.5 - HW)
                    Y2 = YCanvasPlPr(CenterY + DX1 * 0.5)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    c1X = XCanvasPlPr(CenterX + DX1 * 0.5)
                    c1Y = YCanvasPlPr(CenterY + DX1 * 0.5)

                    X2 = XCanvasPlPr(CenterX + DX1 * 0.5)
                    Y2 = YCanvasPlPr(CenterY + DX1 * 0.5 - HW)
                    sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    Y2 = YCanvasPlPr(CenterY - DX1 * 0.5 + HW)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    c1X = XCanvasPlPr(CenterX + DX1 * 0.5)
                    c1Y = YCanvasPlPr(CenterY - DX1 * 0.5)

                    X2 = XCanvasPlPr(CenterX + DX1 * 0.5 - HW)
                    Y2 = YCanvasPlPr(CenterY - DX1 * 0.5)

                    sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                Case 1 ' custom
                    Dim Len1 As Single
                    Dim Width1 As Single
                    Len1 = BtmLength(Rno) + 2 * YFt1 * BtmSS(Rno)

                    Width1 = BtmWidth(Rno) + 2 * YFt1 * BtmSS(Rno)

                    HalfX1 = Width1 * 0.5
                    X1 = XCanvasPlPr(CenterX - Len1 * 0.5 + HW)
                    Y1 = YCanvasPlPr(CenterY - Width1 * 0.5)

                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    c1X = XCanvasPlPr(CenterX - Len1 * 0.5)
                    c1Y = Y1
                    X2 = c1X
                    Y2 = YCanvasPlPr(CenterY - Width1 * 0.5 + HW)

                    sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    Y2 = YCanvasPlPr(CenterY + Width1 * 0.5 - HW)

                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    c1Y = YCanvasPlPr(CenterY + Width1 * 0.5)
                    c1X = XCanvasPlPr(CenterX - Len1 * 0.5)

                    Y2 = YCanvasPlPr(CenterY + Width1 * 0.5)
                    X2 = XCanvasPlPr(CenterX - Len1 * 0.5 + HW)

                    sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    X2 = XCanvasPlPr(CenterX + Len1 * 0.5 - HW)
                    Y2 = YCanvasPlPr(CenterY + Width1 * 0.5)

                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    c1X = XCanvasPlPr(CenterX + Len1 * 0.5)
                    c1Y = YCanvasPlPr(CenterY + Width1 * 0.5)

                    X2 = XCanvasPlPr(CenterX + Len1 * 0.5)
                    Y2 = YCanvasPlPr(CenterY + Width1 * 0.5 - HW)
                    sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    Y2 = YCanvasPlPr(CenterY - Width1 * 0.5 + HW)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    c1X = XCanvasPlPr(CenterX + Len1 * 0.5)
                    c1Y = YCanvasPlPr(CenterY - Width1 * 0.5)

                    X2 = XCanvasPlPr(CenterX + Len1 * 0.5 - HW)
                    Y2 = YCanvasPlPr(CenterY - Width1 * 0.5)

                    sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            End Select
            ppath.Data = Geometry.Parse(sData)

            CanvasPlPr.Children.Add(ppath)
            '--------- Draw counterpart weirs
            For C = 2 To MaxOutlets
                ' The same counterpart rule as for the water surface applies, now tested against
                ' PlPrPlotElev: one qualifying weir, and only if a user weir exists.
                If ActiveWeir(C, Rno) And WSL(C, Rno) > 0 And Not WSM(C, Rno) And PlPrPlotElev > WSEL(C, Rno) And UserLines > 0 Then
                    ppath = New System.Windows.Shapes.Path
                    ppath.Stroke = PBrush
                    If HGLOn = True Then
                        ppath.StrokeThickness = 4
                        ppath.Opacity = 1
                    Else
                        ppath.StrokeThickness = 1
                        ppath.Fill = PBrush
                        ppath.Opacity = 0.55
                    End If

                    sData = ""
                    Select Case WType(C, Rno)
                        Case "Rectangular"
                            UserWeirX(C, 0) = WSL(C, Rno) * -0.5
                            UserWeirB(C, 0) = HalfX1
                            UserWeirX(C, 1) = UserWeirX(C, 0)
                            UserWeirB(C, 1) = UserLeftL
                            UserWeirX(C, 2) = UserWeirX(C, 1) + WSL(C, Rno)
                            UserWeirB(C, 2) = UserLeftL
                            UserWeirX(C, 3) = UserWeirX(C, 2)
                            UserWeirB(C, 3) = UserWeirB(C, 0)

                            sData = " M " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)
                            For X = 1 To UserLines
                                sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, X)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, X)), CultureInfo.InvariantCulture)
                            Next

                            sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)

                        Case "Broad Crested", "Cipoletti"

                            Dim DS As Single
                            ' The widening uses PlPrPlotElev minus WSEL, scaled by WSEX or 0.25 as
                            ' in the outline.
                            DS = PlPrPlotElev - WSEL(C, Rno)
                            If WType(C, Rno) = "Broad Crested" Then
                                DS = DS * WSEX(C, Rno)
                            ElseIf WType(C, Rno) = "Cipoletti" Then
                                DS = DS * 0.25
                            End If
                            ' user drawn weirs
                            UserWeirX(C, 0) = WSL(C, Rno) * -0.5 - DS
                            UserWeirB(C, 0) = HalfX1
                            UserWeirX(C, 1) = UserWeirX(C, 0)
                            UserWeirB(C, 1) = UserLeftL
                            UserWeirX(C, 2) = WSL(C, Rno) * 0.5 + DS
                            UserWeirB(C, 2) = UserLeftL
                            UserWeirX(C, 3) = UserWeirX(C, 2)
                            UserWeirB(C, 3) = UserWeirB(C, 0)

                            sData = " M " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)
                            For X = 1 To UserLines
                                sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, X)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, X)), CultureInfo.InvariantCulture)
                            Next

                            sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)

                        Case "Compound"
                            ' user drawn weirs
                            If PlPrPlotElev > WSELUp(C, Rno) Then
                                ' Above WSELUp the full upper width WSL is filled. Otherwise only
                                ' the inner width WSEX.
                                UserWeirX(C, 0) = WSL(C, Rno) * -0.5
                                UserWeirB(C, 0) = HalfX1
                                UserWeirX(C, 1) = UserWeirX(C, 0)
                                UserWeirB(C, 1) = UserLeftL
                                UserWeirX(C, 2) = UserWeirX(C, 1) + WSL(C, Rno)
                                UserWeirB(C, 2) = UserLeftL
                                UserWeirX(C, 3) = UserWeirX(C, 2)
                                UserWeirB(C, 3) = UserWeirB(C, 0)
                            Else
                                UserWeirX(C, 0) = WSEX(C, Rno) * -0.5
                                UserWeirB(C, 0) = HalfX1
                                UserWeirX(C, 1) = UserWeirX(C, 0)
                                UserWeirB(C, 1) = UserLeftL
                                UserWeirX(C, 2) = UserWeirX(C, 1) + WSEX(C, Rno)
                                UserWeirB(C, 2) = UserLeftL
                                UserWeirX(C, 3) = UserWeirX(C, 2)
                                UserWeirB(C, 3) = UserWeirB(C, 0)
                            End If

                            sData = " M " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)
                            For X = 1 To 3
                                sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, X)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, X)), CultureInfo.InvariantCulture)
                            Next

                            sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)

                        Case "V-notch"
                            Dim Theta As Double
                            Theta = WSL(C, Rno) * 0.5 * 2 * Math.PI / 360
                            Dim DS As Single
                            DS = (PlPrPlotElev - WSEL(C, Rno)) * Math.Tan(Theta)
                            UserWeirX(C, 0) = 0 - DS
                            UserWeirB(C, 0) = HalfX1
                            UserWeirX(C, 1) = 0 - DS
                            UserWeirB(C, 1) = UserLeftL
                            UserWeirX(C, 2) = 0 + DS
                            UserWeirB(C, 2) = UserLeftL
                            UserWeirX(C, 3) = 0 + DS
                            UserWeirB(C, 3) = HalfX1

                            sData = " M " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)
                            For X = 1 To 3
                                sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, X)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, X)), CultureInfo.InvariantCulture)
                            Next
                            sData = sData & " L " & Convert.ToString(XCanvasPlPr(CenterX + UserWeirX(C, 0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(CenterY + UserWeirB(C, 0)), CultureInfo.InvariantCulture)

                    End Select

                    ppath.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(ppath)
                    Exit For
                End If
            Next
        End If

        ' Draw the target stage selected from trial routing results
        If TargetQCheck.IsChecked = True And HGLOn = False And ShowStageTargets = True And PondVol > 0 Then

            ' The target overlay needs TargetQCheck ticked, HGLOn off, ShowStageTargets set and
            ' PondVol positive.
            S = StorageIndex
            Dim RBrush1 As New SolidColorBrush(Color.FromRgb(37, 141, 218))
            ' locate trial route that matches the selected return period
            For Y = 0 To TrialRoutGrid.Rows.Count - 1
                ' This is the same row selection in TrialRoutGrid as the HGL block, again reusing
                ' Y as the return-period index after the loop.
                If TrialRoutGrid.RowHeaders(Y, 0) = GetReturnPeriod(IdfIndex) Then
                    TrialRoutGrid.Select(Y, -1)
                    Exit For
                End If
            Next
            Y = IdfIndex
            ' The target outline needs an active return period, with positive ReqStor and
            ' StageTarget for it.
            If ActiveP(Y) = True Then
                ' draw storage elevation in Stage-sa view
                If ReqStor(Y, Rno) > 0 And StageTarget(Y, Rno) > 0 And ActiveP(Y) = True Then
                    ' The target is an unfilled blue outline 6 pixels thick.
                    Dim S4 As System.Windows.Shapes.Path
                    S4 = New System.Windows.Shapes.Path
                    S4.Opacity = 0.5
                    S4.Stroke = RBrush1
                    S4.StrokeThickness = 6

                    sData = ""
                    Select Case S
                        Case 0 ' stage-sa table
                            For X = 1 To Grows
                                ' StageTarget is compared directly with Stg and used directly as
                                ' the height in the custom case. The label later adds Ele(0), so
                                ' it is handled as a height above Ele(0), unlike the elevations
                                ' subtracted above.
                                If Stg(S, X, Rno) >= StageTarget(Y, Rno) Then
                                    Dy = StageTarget(Y, Rno) - Stg(S, X - 1, Rno)
                                    Dim N1 As Single = Stg(S, X, Rno) - Stg(S, X - 1, Rno)
                                    Dim N2 As Single = Cnt(S, X - 1, Rno)
                                    Dim N3 As Single = Cnt(S, X, Rno)
                                    Dim Sa As Single = N2 + Dy * (N3 - N2) / N1
                                    DX1 = Math.Sqrt(Sa)
                                    Exit For
                                End If
                            Next

                            X1 = XCanvasPlPr(CenterX - DX1 * 0.5 + HW)
                            Y1 = YCanvasPlPr(CenterY - DX1 * 0.5)

                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            c1X = XCanvasPlPr(CenterX - DX1 * 0.5)
                            c1Y = Y1
                            X2 = c1X
                            Y2 = YCanvasPlPr(CenterY - DX1 * 0.5 + HW)
                            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Y2 = YCanvasPlPr(CenterY + DX1 * 0.5 - HW)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            c1Y = YCanvasPlPr(CenterY + DX1 * 0.5)
                            c1X = XCanvasPlPr(CenterX - DX1 * 0.5)

                            Y2 = YCanvasPlPr(CenterY + DX1 * 0.5)
                            X2 = XCanvasPlPr(CenterX - DX1 * 0.5 + HW)
                            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            X2 = XCanvasPlPr(CenterX + DX1 * 0.5 - HW)
                            Y2 = YCanvasPlPr(CenterY + DX1 * 0.5)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            c1X = XCanvasPlPr(CenterX + DX1 * 0.5)
                            c1Y = YCanvasPlPr(CenterY + DX1 * 0.5)

                            X2 = XCanvasPlPr(CenterX + DX1 * 0.5)
                            Y2 = YCanvasPlPr(CenterY + DX1 * 0.5 - HW)
                            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Y2 = YCanvasPlPr(CenterY - DX1 * 0.5 + HW)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            c1X = XCanvasPlPr(CenterX + DX1 * 0.5)
                            c1Y = YCanvasPlPr(CenterY - DX1 * 0.5)

                            X2 = XCanvasPlPr(CenterX + DX1 * 0.5 - HW)
                            Y2 = YCanvasPlPr(CenterY - DX1 * 0.5)

                            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        Case 1 ' custom
                            Dim Len1 As Single
                            Dim Width1 As Single
                            ' Custom case: the length and width grow with the side slope up to the
                            ' target height.
                            Len1 = BtmLength(Rno) + 2 * StageTarget(Y, Rno) * BtmSS(Rno)

                            Width1 = BtmWidth(Rno) + 2 * StageTarget(Y, Rno) * BtmSS(Rno)

                            X1 = XCanvasPlPr(CenterX - Len1 * 0.5 + HW)
                            Y1 = YCanvasPlPr(CenterY - Width1 * 0.5)

                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            c1X = XCanvasPlPr(CenterX - Len1 * 0.5)
                            c1Y = Y1
                            X2 = c1X
                            Y2 = YCanvasPlPr(CenterY - Width1 * 0.5 + HW)

                            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Y2 = YCanvasPlPr(CenterY + Width1 * 0.5 - HW)

                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            c1Y = YCanvasPlPr(CenterY + Width1 * 0.5)
                            c1X = XCanvasPlPr(CenterX - Len1 * 0.5)

                            Y2 = YCanvasPlPr(CenterY + Width1 * 0.5)
                            X2 = XCanvasPlPr(CenterX - Len1 * 0.5 + HW)

                            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            X2 = XCanvasPlPr(CenterX + Len1 * 0.5 - HW)
                            Y2 = YCanvasPlPr(CenterY + Width1 * 0.5)

                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            c1X = XCanvasPlPr(CenterX + Len1 * 0.5)
                            c1Y = YCanvasPlPr(CenterY + Width1 * 0.5)

                            X2 = XCanvasPlPr(CenterX + Len1 * 0.5)
                            Y2 = YCanvasPlPr(CenterY + Width1 * 0.5 - HW)
                            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Y2 = YCanvasPlPr(CenterY - Width1 * 0.5 + HW)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            c1X = XCanvasPlPr(CenterX + Len1 * 0.5)
                            c1Y = YCanvasPlPr(CenterY - Width1 * 0.5)

                            X2 = XCanvasPlPr(CenterX + Len1 * 0.5 - HW)
                            Y2 = YCanvasPlPr(CenterY - Width1 * 0.5)

                            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    End Select

                    S4.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(S4)

                    ' draw the actual elevation at the target discharge
                    LastPt = 0
                    ' LastPt is reused: it becomes the first index from 0 to PondPts with a
                    ' positive Dis entry. The actual outline is drawn only when that index is
                    ' above 0, and nothing after this block reads LastPt.
                    For X = 0 To PondPts
                        If Dis(X, Rno) > 0 Then
                            LastPt = X
                            Exit For
                        End If
                    Next
                    ' The actual outline is skipped when no Dis entry is positive, or when the
                    ' first positive one is at index 0.
                    If LastPt > 0 Then
                        ' ActStg is the elevation returned by GetElevatTargetQ for the QTarget
                        ' value, taken above Ele(0) so it can be interpolated like the other
                        ' heights.
                        Dim ActStg As Single = GetElevatTargetQ(QTarget(Y, Rno)) - Ele(0, Rno)
                        Dim APath As New System.Windows.Shapes.Path
                        APath.Stroke = Brushes.Red
                        APath.Opacity = 0.5
                        APath.StrokeThickness = 6
                        ' The tooltip has two lines joined by a carriage return.
                        APath.ToolTip = "Actual Elevation @ Target Q = " & Format(QTarget(Y, Rno), FormatQ(QTarget(Y, Rno))) & " " & UnitQ
                        APath.ToolTip = APath.ToolTip & ControlChars.Cr & "Adjust outlets to match Target elevation"
                        Select Case S
                            Case 0 ' stage-sa table
                                For X = 1 To Grows
                                    If Stg(S, X, Rno) >= ActStg Then
                                        Dy = ActStg - Stg(S, X - 1, Rno)
                                        Dim N1 As Single = Stg(S, X, Rno) - Stg(S, X - 1, Rno)
                                        Dim N2 As Single = Cnt(S, X - 1, Rno)
                                        Dim N3 As Single = Cnt(S, X, Rno)
                                        Dim Sa As Single = N2 + Dy * (N3 - N2) / N1
                                        DX1 = Math.Sqrt(Sa)
                                        Exit For
                                    End If
                                Next

                                X1 = XCanvasPlPr(CenterX - DX1 * 0.5 + HW)
                                Y1 = YCanvasPlPr(CenterY - DX1 * 0.5)

                                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                c1X = XCanvasPlPr(CenterX - DX1 * 0.5)
                                c1Y = Y1
                                X2 = c1X
                                Y2 = YCanvasPlPr(CenterY - DX1 * 0.5 + HW)
                                sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                                Y2 = YCanvasPlPr(CenterY + DX1 * 0.5 - HW)
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                                c1Y = YCanvasPlPr(CenterY + DX1 * 0.5)
                                c1X = XCanvasPlPr(CenterX - DX1 * 0.5)

                                Y2 = YCanvasPlPr(CenterY + DX1 * 0.5)
                                X2 = XCanvasPlPr(CenterX - DX1 * 0.5 + HW)
                                sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                                X2 = XCanvasPlPr(CenterX + DX1 * 0.5 - HW)
                                Y2 = YCanvasPlPr(CenterY + DX1 * 0.5)
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                                c1X = XCanvasPlPr(CenterX + DX1 * 0.5)
                                c1Y = YCanvasPlPr(CenterY + DX1 * 0.5)

                                X2 = XCanvasPlPr(CenterX + DX1 * 0.5)
                                Y2 = YCanvasPlPr(CenterY + DX1 * 0.5 - HW)
                                sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                                Y2 = YCanvasPlPr(CenterY - DX1 * 0.5 + HW)
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                                c1X = XCanvasPlPr(CenterX + DX1 * 0.5)
                                c1Y = YCanvasPlPr(CenterY - DX1 * 0.5)

                                X2 = XCanvasPlPr(CenterX + DX1 * 0.5 - HW)
                                Y2 = YCanvasPlPr(CenterY - DX1 * 0.5)

                                sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            Case 1 ' custom
                                Dim Len1 As Single = BtmLength(Rno) + 2 * ActStg * BtmSS(Rno)
                                Dim Width1 As Single = BtmWidth(Rno) + 2 * ActStg * BtmSS(Rno)

                                X1 = XCanvasPlPr(CenterX - Len1 * 0.5 + HW)
                                Y1 = YCanvasPlPr(CenterY - Width1 * 0.5)

                                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                c1X = XCanvasPlPr(CenterX - Len1 * 0.5)
                                c1Y = Y1
                                X2 = c1X
                                Y2 = YCanvasPlPr(CenterY - Width1 * 0.5 + HW)

                                sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                                Y2 = YCanvasPlPr(CenterY + Width1 * 0.5 - HW)

                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                                c1Y = YCanvasPlPr(CenterY + Width1 * 0.5)
                                c1X = XCanvasPlPr(CenterX - Len1 * 0.5)

                                Y2 = YCanvasPlPr(CenterY + Width1 * 0.5)
                                X2 = XCanvasPlPr(CenterX - Len1 * 0.5 + HW)

                                sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                                X2 = XCanvasPlPr(CenterX + Len1 * 0.5 - HW)
                                Y2 = YCanvasPlPr(CenterY + Width1 * 0.5)

                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                                c1X = XCanvasPlPr(CenterX + Len1 * 0.5)
                                c1Y = YCanvasPlPr(CenterY + Width1 * 0.5)

                                X2 = XCanvasPlPr(CenterX + Len1 * 0.5)
                                Y2 = YCanvasPlPr(CenterY + Width1 * 0.5 - HW)
                                sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                                Y2 = YCanvasPlPr(CenterY - Width1 * 0.5 + HW)
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                                c1X = XCanvasPlPr(CenterX + Len1 * 0.5)
                                c1Y = YCanvasPlPr(CenterY - Width1 * 0.5)

                                X2 = XCanvasPlPr(CenterX + Len1 * 0.5 - HW)
                                Y2 = YCanvasPlPr(CenterY - Width1 * 0.5)

                                sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                        End Select
                        APath.Data = Geometry.Parse(sData)
                        CanvasPlPr.Children.Add(APath)

                        ' The red legend swatch reuses APath's stroke brush for both stroke and
                        ' fill.
                        Dim A4 As New System.Windows.Shapes.Path
                        A4.Opacity = 0.5
                        A4.Stroke = APath.Stroke
                        A4.StrokeThickness = 10
                        A4.Fill = APath.Stroke
                        A4.ToolTip = "<-- Select Return Period by clicking on Trial Route Table"

                        ' The red entry takes the next legend slot at the current SSX.
                        X1 = XCanvasPlPr(XStart) - 0.01 * CanvasPlPr.Width + SSX
                        Y1 = CanvasPlPr.Height * 0.92
                        X2 = X1 + 20

                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                        A4.Data = Geometry.Parse(sData)
                        CanvasPlPr.Children.Add(A4)

                        L1 = New System.Windows.Controls.Label
                        L1.ToolTip = "<-- Select Return Period by clicking on Trial Route Table"
                        L1.Content = GetReturnPeriod(Y) & "-yr Actual @ " & Format(ActStg + Ele(0, Rno), UnitFormat)
                        ' When the actual elevation comes to exactly 0 or lies above
                        ' CurrentTopOfPond, the label shows the above-top text instead of the
                        ' number.
                        If Ele(0, Rno) + ActStg = 0 Or Ele(0, Rno) + ActStg > CurrentTopOfPond(Rno) Then
                            L1.Content = GetReturnPeriod(Y) & "-yr Actual (Above Top of Pond)"
                        End If
                        L1.Foreground = Brushes.DarkSlateGray
                        L1.FontFamily = New System.Windows.Media.FontFamily("Arial italic")
                        L1.FontSize = 14
                        L1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        DS1 = L1.DesiredSize
                        X1 = X2 + 5
                        SSX = SSX + DS1.Width + 20 + 5 + 12
                        Canvas.SetLeft(L1, X1)
                        Canvas.SetTop(L1, Y1 - DS1.Height * 0.5)
                        CanvasPlPr.Children.Add(L1)
                    End If

                    ' The blue target legend entry is added even when the actual outline was
                    ' skipped.
                    Dim X4 As New System.Windows.Shapes.Path
                    X4.Opacity = 0.5
                    X4.Stroke = RBrush1
                    X4.StrokeThickness = 10
                    X4.Fill = RBrush1
                    X4.ToolTip = "<-- Select Return Period by clicking on Trial Route Table"

                    X1 = XCanvasPlPr(XStart) - 0.01 * CanvasPlPr.Width + SSX
                    Y1 = CanvasPlPr.Height * 0.92
                    X2 = X1 + 20

                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    X4.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(X4)

                    L1 = New System.Windows.Controls.Label
                    ' The label adds Ele(0) back to StageTarget, showing it as an elevation.
                    L1.Content = GetReturnPeriod(Y) & "-yr Target @ " & Format(StageTarget(Y, Rno) + Ele(0, Rno), UnitFormat)

                    L1.ToolTip = "<-- Select Return Period by clicking on Trial Route Table"
                    L1.Foreground = Brushes.DarkSlateGray
                    L1.FontFamily = New System.Windows.Media.FontFamily("Arial italic")
                    L1.FontSize = 14
                    L1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    DS1 = L1.DesiredSize
                    X1 = X2 + 5
                    SSX = SSX + DS1.Width + 20 + 5 + 12
                    Canvas.SetLeft(L1, X1)
                    Canvas.SetTop(L1, Y1 - DS1.Height * 0.5)
                    CanvasPlPr.Children.Add(L1)

                End If
            End If
        End If
        ''===================================================
        ''  Plan View floodsource path boxes step 4
        ''===================================================

        Dim DrewEDLine As Boolean = False

        ' Flood-source outlines are drawn for indexes 4 down to 1, and only when PondVol is
        ' positive. Entries drawn later sit on top, so index 1 is uppermost.
        If EDLinesCheck.IsChecked = True And PondVol > 0 Then
            ' Add Highest flood source path
            Y = 4
            Do
                ' The stage comes from PondCalcs.GetFSPStage for the FSpVol entry. It is computed
                ' before the test below, so the call is made even for a volume that is not
                ' positive.
                Dim FSPStg As Single = PondCalcs.GetFSPStage(FSpVol(Y, Rno), Rno)

                ' An entry is drawn only when both its volume and its stage are positive.
                If FSpVol(Y, Rno) > 0 And FSPStg > 0 Then
                    S = StorageIndex

                    Dim S3 As New System.Windows.Media.SolidColorBrush
                    ' The colors come from HGLColors at even indexes, 8, 6, 4 and 2 for entries 4
                    ' to 1.
                    S3 = HGLColors(Y * 2)
                    Dim S4 As System.Windows.Shapes.Path
                    S4 = New System.Windows.Shapes.Path
                    ' The faint 0.3 fill keeps overlapping flood-source outlines readable.
                    S4.Opacity = 0.3
                    S4.Stroke = S3
                    S4.StrokeThickness = 1
                    S4.Fill = S3
                    ' The tooltip shows the description and the volume with thousands separators,
                    ' followed by UnitVol.
                    S4.ToolTip = FSpDescr(Y, Rno) & " @ " & Format(FSpVol(Y, Rno), "#,##0") & " (" & UnitVol & ")"
                    sData = ""
                    Select Case S
                        Case 0 ' stage-sa table
                            For X = 1 To Grows
                                If Stg(S, X, Rno) >= FSPStg Then
                                    Dy = FSPStg - Stg(S, X - 1, Rno)
                                    Dim N1 As Single = Stg(S, X, Rno) - Stg(S, X - 1, Rno)
                                    Dim N2 As Single = Cnt(S, X - 1, Rno)
                                    Dim N3 As Single = Cnt(S, X, Rno)
                                    Dim Sa As Single = N2 + Dy * (N3 - N2) / N1
                                    DX1 = Math.Sqrt(Sa)
                                    Exit For
                                End If
                            Next

                            X1 = XCanvasPlPr(CenterX - DX1 * 0.5 + HW)
                            Y1 = YCanvasPlPr(CenterY - DX1 * 0.5)

                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            c1X = XCanvasPlPr(CenterX - DX1 * 0.5)
                            c1Y = Y1
                            X2 = c1X
                            Y2 = YCanvasPlPr(CenterY - DX1 * 0.5 + HW)
                            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Y2 = YCanvasPlPr(CenterY + DX1 * 0.5 - HW)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            c1Y = YCanvasPlPr(CenterY + DX1 * 0.5)
                            c1X = XCanvasPlPr(CenterX - DX1 * 0.5)

                            Y2 = YCanvasPlPr(CenterY + DX1 * 0.5)
                            X2 = XCanvasPlPr(CenterX - DX1 * 0.5 + HW)
                            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            X2 = XCanvasPlPr(CenterX + DX1 * 0.5 - HW)
                            Y2 = YCanvasPlPr(CenterY + DX1 * 0.5)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            c1X = XCanvasPlPr(CenterX + DX1 * 0.5)
                            c1Y = YCanvasPlPr(CenterY + DX1 * 0.5)

                            X2 = XCanvasPlPr(CenterX + DX1 * 0.5)
                            Y2 = YCanvasPlPr(CenterY + DX1 * 0.5 - HW)
                            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Y2 = YCanvasPlPr(CenterY - DX1 * 0.5 + HW)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            c1X = XCanvasPlPr(CenterX + DX1 * 0.5)
                            c1Y = YCanvasPlPr(CenterY - DX1 * 0.5)

                            X2 = XCanvasPlPr(CenterX + DX1 * 0.5 - HW)
                            Y2 = YCanvasPlPr(CenterY - DX1 * 0.5)

                            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        Case 1 ' custom
                            Dim Len1 As Single = BtmLength(Rno) + 2 * FSPStg * BtmSS(Rno)
                            Dim Width1 As Single = BtmWidth(Rno) + 2 * FSPStg * BtmSS(Rno)

                            X1 = XCanvasPlPr(CenterX - Len1 * 0.5 + HW)
                            Y1 = YCanvasPlPr(CenterY - Width1 * 0.5)

                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            c1X = XCanvasPlPr(CenterX - Len1 * 0.5)
                            c1Y = Y1
                            X2 = c1X
                            Y2 = YCanvasPlPr(CenterY - Width1 * 0.5 + HW)

                            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Y2 = YCanvasPlPr(CenterY + Width1 * 0.5 - HW)

                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            c1Y = YCanvasPlPr(CenterY + Width1 * 0.5)
                            c1X = XCanvasPlPr(CenterX - Len1 * 0.5)

                            Y2 = YCanvasPlPr(CenterY + Width1 * 0.5)
                            X2 = XCanvasPlPr(CenterX - Len1 * 0.5 + HW)

                            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            X2 = XCanvasPlPr(CenterX + Len1 * 0.5 - HW)
                            Y2 = YCanvasPlPr(CenterY + Width1 * 0.5)

                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            c1X = XCanvasPlPr(CenterX + Len1 * 0.5)
                            c1Y = YCanvasPlPr(CenterY + Width1 * 0.5)

                            X2 = XCanvasPlPr(CenterX + Len1 * 0.5)
                            Y2 = YCanvasPlPr(CenterY + Width1 * 0.5 - HW)
                            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            Y2 = YCanvasPlPr(CenterY - Width1 * 0.5 + HW)
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                            c1X = XCanvasPlPr(CenterX + Len1 * 0.5)
                            c1Y = YCanvasPlPr(CenterY - Width1 * 0.5)

                            X2 = XCanvasPlPr(CenterX + Len1 * 0.5 - HW)
                            Y2 = YCanvasPlPr(CenterY - Width1 * 0.5)

                            sData = sData & " Q " & Convert.ToString(c1X, CultureInfo.InvariantCulture) & "," & Convert.ToString(c1Y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    End Select

                    S4.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(S4)

                    ' The legend swatch uses the entry's own color at the same faint opacity.
                    Dim X4 As New System.Windows.Shapes.Path
                    X4.Opacity = 0.3
                    X4.Stroke = S3
                    X4.StrokeThickness = 10
                    X4.Fill = S3

                    X1 = XCanvasPlPr(XStart) - 0.01 * CanvasPlPr.Width + SSX
                    Y1 = CanvasPlPr.Height * 0.92
                    X2 = X1 + 20

                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    X4.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(X4)

                    L1 = New System.Windows.Controls.Label
                    L1.Content = FSpDescr(Y, Rno)
                    L1.Foreground = Brushes.Black
                    L1.FontFamily = New System.Windows.Media.FontFamily("Arial italic")
                    L1.FontSize = 12
                    L1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    DS1 = L1.DesiredSize
                    X1 = X2 + 5
                    ' SSX keeps advancing, so flood-source entries follow any water-surface or
                    ' target entries on the same row.
                    SSX = SSX + DS1.Width + 20 + 5 + 12
                    Canvas.SetLeft(L1, X1)
                    Canvas.SetTop(L1, Y1 - DS1.Height * 0.5)
                    CanvasPlPr.Children.Add(L1)
                    DrewEDLine = True
                End If
                Y = Y - 1
            Loop Until Y < 1
        End If

        '====================
        ' Draw riser structure
        '====================
        If HasRiser Then
            ' The riser is outlet 1. HalfX was not moved for it, since that happens only without a
            ' riser, so the riser sits against the innermost outline.
            C = 1
            ' Each shape gets its own wall thickness and plan size. Any other RiserShape value
            ' leaves RiserWid, RiserLen and WallThk as they were.
            Select Case RiserShape(Rno)
                Case "Circular"
                    ' Circular: WSL is taken as the circumference, so WSL/π is the diameter. About
                    ' 12.57 gives 4.
                    WallThk = 0.333 * SIFeetFactor
                    RiserWid = WSL(C, Rno) / Math.PI
                    RiserLen = RiserWid
                Case "Box"
                    ' Box: WSL is split over four equal sides, so 16 gives a 4 by 4 box.
                    WallThk = 0.5 * SIFeetFactor
                    RiserWid = WSL(C, Rno) * 0.25
                    RiserLen = RiserWid
                Case "Sloped"
                    ' Sloped: the length comes from WSEX and the width is WSL, with no wall.
                    RiserLen = WSEX(C, Rno)
                    RiserWid = WSL(C, Rno)
                    WallThk = 0
            End Select

            ' Box and sloped risers are drawn as rectangles, and circular ones as ellipses,
            ' further down.
            Select Case RiserShape(Rno)
                Case "Box", "Sloped"
                    Dim RData As String = ""
                    Dim RPath As New System.Windows.Shapes.Path
                    RPath.StrokeThickness = 2
                    RPath.Fill = Brushes.WhiteSmoke
                    RPath.Stroke = Brushes.Gray
                    ' The outer rectangle includes the walls. Its right edge is at CenterX+HalfX,
                    ' and it reaches RiserLen plus two walls toward the center. Its Y span is
                    ' RiserWid plus one wall on each side.
                    Y1 = CenterY + RiserWid * 0.5 + WallThk
                    Y2 = CenterY - RiserWid * 0.5 - WallThk
                    X1 = CenterX + HalfX - RiserLen - WallThk * 2
                    X2 = CenterX + HalfX
                    sData = " M " & Convert.ToString(XCanvasPlPr(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(Y1), CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(XCanvasPlPr(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(Y1), CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(XCanvasPlPr(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(Y2), CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(XCanvasPlPr(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(Y2), CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(XCanvasPlPr(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(Y1), CultureInfo.InvariantCulture)
                    ' RData keeps the outer outline so the water fill below can reuse it.
                    RData = sData
                    RPath.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(RPath)

                    ' The inner rectangle is inset by one wall on each side. It carries the
                    ' "Riser" name, a hand cursor and a tooltip.
                    RPath = New System.Windows.Shapes.Path
                    RPath.Name = "Riser"
                    RPath.Cursor = Cursors.Hand
                    RPath.ToolTip = WType(C, Rno) & " Structure"
                    RPath.StrokeThickness = 2
                    RPath.Fill = Brushes.White
                    RPath.Stroke = Brushes.Gray
                    Y1 = CenterY + RiserWid * 0.5
                    Y2 = CenterY - RiserWid * 0.5
                    ' The inner left edge is one wall in from the outer left edge, and the inner
                    ' right edge one wall in from the anchor.
                    X1 = CenterX + HalfX - RiserLen - WallThk
                    X2 = CenterX + HalfX - WallThk
                    sData = " M " & Convert.ToString(XCanvasPlPr(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(Y1), CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(XCanvasPlPr(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(Y1), CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(XCanvasPlPr(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(Y2), CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(XCanvasPlPr(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(Y2), CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(XCanvasPlPr(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(Y1), CultureInfo.InvariantCulture)
                    RPath.Data = Geometry.Parse(sData)
                    CanvasPlPr.Children.Add(RPath)

                    ' X is reused as the return-period index IdfIndex for the riser water checks.
                    X = IdfIndex
                    ' Water in the riser is shown in HGL mode only when the MaxRiser entry is
                    ' positive and the return period is active.
                    If HGLOn And MaxRiser(0, X) > 0 And ActiveP(X) Then
                        Dim WSPath As New System.Windows.Shapes.Path
                        WSPath.ToolTip = GetReturnPeriod(X) & "-yr ws"
                        WSPath.IsHitTestVisible = True
                        WSPath.Fill = WSBrush
                        ' This sets the shared WSBrush's opacity, so every shape filled with it
                        ' turns semi-transparent.
                        WSBrush.Opacity = 0.45
                        ' The riser shows water only when Mel is above the crest WSEL(1).
                        If Mel(0, X) > WSEL(1, Rno) Then
                            If RiserShape(Rno) = "Sloped" Then
                                ' A sloped riser fills only the wetted length, in proportion to
                                ' the water height over the rise from WSEL to WSELUp. Example:
                                ' WSEL 100, WSELUp 102, RiserLen 8 and Mel 101 give a wet length
                                ' of 4. A rise of zero or less fills the full length.
                                Dim SlopeH As Single = WSELUp(1, Rno) - WSEL(1, Rno)
                                Dim WetLen As Single
                                If SlopeH > 0 Then
                                    WetLen = (Mel(0, X) - WSEL(1, Rno)) * RiserLen / SlopeH
                                Else
                                    WetLen = RiserLen
                                End If
                                Y1 = CenterY + RiserWid * 0.5 + WallThk
                                Y2 = CenterY - RiserWid * 0.5 - WallThk
                                X1 = CenterX + HalfX - RiserLen - WallThk * 2
                                X2 = X1 + WetLen
                                RData = " M " & Convert.ToString(XCanvasPlPr(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(Y1), CultureInfo.InvariantCulture)
                                RData = RData & " L " & Convert.ToString(XCanvasPlPr(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(Y1), CultureInfo.InvariantCulture)
                                RData = RData & " L " & Convert.ToString(XCanvasPlPr(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(Y2), CultureInfo.InvariantCulture)
                                RData = RData & " L " & Convert.ToString(XCanvasPlPr(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(Y2), CultureInfo.InvariantCulture)
                                RData = RData & " L " & Convert.ToString(XCanvasPlPr(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPlPr(Y1), CultureInfo.InvariantCulture)
                                WSPath.Data = Geometry.Parse(RData)
                                CanvasPlPr.Children.Add(WSPath)
                            Else
                                ' Other shapes fill the whole outer outline kept in RData.
                                WSPath.Data = Geometry.Parse(RData)
                                CanvasPlPr.Children.Add(WSPath)
                            End If
                        End If
                    Else
                        ' Outside HGL mode, the target stage fills the riser under the same
                        ' conditions as the target outline.
                        If TargetQCheck.IsChecked = True And ReqStor(X, Rno) > 0 And StageTarget(X, Rno) > 0 And ActiveP(X) And Not HGLOn And ShowStageTargets And PondVol > 0 Then
                            Dim TPath As New System.Windows.Shapes.Path
                            TPath.ToolTip = GetReturnPeriod(X) & "-yr ws"
                            TPath.IsHitTestVisible = True
                            TPath.Fill = WSBrush
                            WSBrush.Opacity = 0.45
                            ' StageTarget is a height above Ele(0), so it is compared with the
                            ' crest taken above Ele(0).
                            If StageTarget(X, Rno) > WSEL(1, Rno) - Ele(0, Rno) Then
                                TPath.Data = Geometry.Parse(RData)
                                CanvasPlPr.Children.Add(TPath)
                            End If
                        End If
                    End If

                Case "Circular"
                    ' The outer circle includes the walls. Its diameter in canvas pixels comes
                    ' from the X span of RiserLen plus two walls.
                    Dim REll As New System.Windows.Shapes.Ellipse
                    REll.Name = "Riser"
                    REll.Cursor = Cursors.Hand
                    REll.ToolTip = WType(C, Rno) & " Structure"
                    REll.IsHitTestVisible = True
                    REll.StrokeThickness = 2
                    REll.Fill = Brushes.WhiteSmoke
                    REll.Stroke = Brushes.Gray
                    ' Y1 is the mapped edge used as the ellipse's top position. Y2 is computed but
                    ' not used in the placement.
                    Y1 = YCanvasPlPr(CenterY + RiserWid * 0.5 + WallThk)
                    Y2 = YCanvasPlPr(CenterY - RiserWid * 0.5 - WallThk)
                    X1 = XCanvasPlPr(CenterX + HalfX - RiserLen - WallThk * 2)
                    X2 = XCanvasPlPr(CenterX + HalfX)
                    ' Height is set equal to Width in canvas pixels, so the riser looks round on
                    ' screen whatever the Y scale.
                    REll.Width = X2 - X1
                    REll.Height = REll.Width
                    Canvas.SetLeft(REll, X1)
                    Canvas.SetTop(REll, Y1)
                    CanvasPlPr.Children.Add(REll)

                    ' The inner circle, inset by one wall, also carries the "Riser" name so either
                    ' circle can be picked.
                    REll = New System.Windows.Shapes.Ellipse
                    REll.Name = "Riser"
                    REll.Cursor = Cursors.Hand
                    REll.ToolTip = WType(C, Rno) & " Structure"
                    REll.StrokeThickness = 2
                    REll.Fill = Brushes.White
                    REll.Stroke = Brushes.Gray
                    Y1 = YCanvasPlPr(CenterY + RiserWid * 0.5)
                    Y2 = YCanvasPlPr(CenterY - RiserWid * 0.5)
                    X1 = XCanvasPlPr(CenterX + HalfX - RiserLen - WallThk)
                    X2 = XCanvasPlPr(CenterX + HalfX - WallThk)
                    REll.Width = X2 - X1
                    REll.Height = REll.Width
                    Canvas.SetLeft(REll, X1)
                    Canvas.SetTop(REll, Y1)
                    CanvasPlPr.Children.Add(REll)

                    X = IdfIndex
                    ' The HGL water in a circular riser fills the whole outer circle, and only
                    ' when Mel is above the crest.
                    If HGLOn And MaxRiser(0, X) > 0 And ActiveP(X) Then
                        Dim WSEll As New System.Windows.Shapes.Ellipse
                        WSEll.ToolTip = GetReturnPeriod(X) & "-yr ws"
                        WSEll.IsHitTestVisible = True
                        WSEll.Fill = WSBrush
                        WSBrush.Opacity = 0.45
                        If Mel(0, X) > WSEL(1, Rno) Then
                            Y1 = YCanvasPlPr(CenterY + RiserWid * 0.5 + WallThk)
                            Y2 = YCanvasPlPr(CenterY - RiserWid * 0.5 - WallThk)
                            X1 = XCanvasPlPr(CenterX + HalfX - RiserLen - WallThk * 2)
                            X2 = XCanvasPlPr(CenterX + HalfX)
                            WSEll.Width = X2 - X1
                            WSEll.Height = WSEll.Width
                            Canvas.SetLeft(WSEll, X1)
                            Canvas.SetTop(WSEll, Y1)
                            CanvasPlPr.Children.Add(WSEll)
                        End If
                    Else
                        ' The target fill in a circular riser uses the inner circle's size, and
                        ' only when the target height is above the crest.
                        If TargetQCheck.IsChecked = True And ReqStor(X, Rno) > 0 And StageTarget(X, Rno) > 0 And ActiveP(X) And Not HGLOn And ShowStageTargets And PondVol > 0 Then
                            Dim TEll As New System.Windows.Shapes.Ellipse
                            TEll.ToolTip = GetReturnPeriod(X) & "-yr ws"
                            TEll.IsHitTestVisible = True
                            TEll.Fill = WSBrush
                            WSBrush.Opacity = 0.45
                            ' This is the same crest test as for box risers, using heights above
                            ' Ele(0).
                            If StageTarget(X, Rno) > WSEL(1, Rno) - Ele(0, Rno) Then
                                Y1 = YCanvasPlPr(CenterY + RiserWid * 0.5)
                                Y2 = YCanvasPlPr(CenterY - RiserWid * 0.5 - WallThk)
                                X1 = XCanvasPlPr(CenterX + HalfX - RiserLen - WallThk)
                                X2 = XCanvasPlPr(CenterX + HalfX - WallThk)
                                TEll.Width = X2 - X1
                                TEll.Height = TEll.Width
                                Canvas.SetLeft(TEll, X1)
                                Canvas.SetTop(TEll, Y1)
                                CanvasPlPr.Children.Add(TEll)
                            End If
                        End If
                    End If
            End Select
        ElseIf Perf Then
            ' The perforated riser uses outlet 5, starting from a circle 2*SIFeetFactor across.
            C = 5
            RiserWid = 2 * SIFeetFactor
            ' PerfDepth is the size of outlet 1's barrels: all barrels plus one more barrel size,
            ' divided by InchesPerFt, the same span as the headwall before its 95% reduction.
            Dim PerfDepth As Single = (CSS(1, Rno) * CSN(1, Rno) + CSS(1, Rno)) / InchesPerFt
            ' When CSM is set for outlet 5 and the default circle is smaller than PerfDepth, the
            ' circle grows to PerfDepth.
            If CSM(C, Rno) And RiserWid < PerfDepth Then
                RiserWid = PerfDepth
                RiserLen = PerfDepth
            End If
            Dim PEll As New System.Windows.Shapes.Ellipse
            PEll.Name = "PerfRiser"
            PEll.Cursor = Cursors.Hand
            PEll.ToolTip = PEll.Name
            PEll.IsHitTestVisible = True
            PEll.StrokeThickness = 2
            PEll.Fill = Brushes.White
            PEll.Stroke = Brushes.Gray
            Y1 = YCanvasPlPr(CenterY + RiserWid * 0.5)
            Y2 = YCanvasPlPr(CenterY - RiserWid * 0.5)
            ' The circle's right edge touches the anchor CenterX+HalfX, and its diameter is
            ' RiserWid measured along X.
            X1 = XCanvasPlPr(CenterX + HalfX - RiserWid)
            X2 = XCanvasPlPr(CenterX + HalfX)
            PEll.Width = X2 - X1
            ' The height matches the width in canvas pixels, so the circle stays round.
            PEll.Height = PEll.Width
            Canvas.SetLeft(PEll, X1)
            Canvas.SetTop(PEll, Y1)
            CanvasPlPr.Children.Add(PEll)
        End If

        '// view switch labels
        Dim TB As System.Windows.Controls.TextBlock
        ' The two view switch texts sit below the plot and carry the names "PondProfile" and
        ' "PondPlan" with hand cursors. The gray "Profile" ends at the canvas center.
        TB = New System.Windows.Controls.TextBlock
        TB.Text = "Profile"
        TB.Name = "PondProfile"
        TB.Cursor = Cursors.Hand
        TB.IsHitTestVisible = True
        TB.Foreground = Brushes.Gray
        TB.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        TB.FontSize = 20
        TB.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        DS1 = TB.DesiredSize
        ' The labels are placed from the canvas size at 96% of its height, independent of the
        ' world extents.
        X1 = CanvasPlPr.Width * 0.5
        Y1 = CanvasPlPr.Height * 0.96
        Canvas.SetLeft(TB, X1 - 1 * DS1.Width)
        Canvas.SetTop(TB, Y1)
        CanvasPlPr.Children.Add(TB)

        TB = New System.Windows.Controls.TextBlock
        TB.Text = "Plan"
        TB.Name = "PondPlan"
        TB.Cursor = Cursors.Hand
        TB.IsHitTestVisible = True
        TB.Foreground = Brushes.LightGray
        TB.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        TB.FontSize = 20
        TB.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        DS1 = TB.DesiredSize
        ' "Plan" begins one of its own widths to the right of the center, leaving a gap between
        ' the two labels. Its lighter gray shows it as the current view.
        Canvas.SetLeft(TB, X1 + 1 * DS1.Width)
        Canvas.SetTop(TB, Y1)
        CanvasPlPr.Children.Add(TB)

    End Sub

End Class
