Imports System.Windows
Imports System.Windows.Media
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Culvert Screen"
    ''' <summary>
    ''' Rebuilds the plan view of culvert CulvNo on CanvasCu from scratch. Pieces added later sit on
    ''' top of earlier ones, so the draw order matters: barrels, embankments, crown, pavement and
    ''' stripes, waterway lines, the end piece for each barrel, and last the hydraulic grade line.
    ''' Besides the canvas it writes shared state: xMin, xMax, yMin and yMax (unless zooming),
    ''' DeltaX, DeltaY, DepthOfEmbed, QIndex, ItemIndex, ZCoord, sData and the Chart coordinates. It
    ''' can also raise CulvLength(CulvNo).
    ''' </summary>
    Private Sub PlotCulvPlan()
        ' Tp is the current barrel's offset from the crossing axis in plot units. Each barrel loop
        ' sets it afresh for every barrel. Because it is declared for the whole method, the last
        ' barrel's value is still there when code after a loop reads it, which several skew
        ' centres further down do.
        Dim Tp As Single
        ' D is the width of the left HGL band found by the channel search. It is declared once for
        ' the whole method and never reset between barrels, so a width found while drawing one
        ' barrel is reused for a later barrel whose own search finds nothing.
        Dim D As Single

        ' This runs before any early exit, so even a call that ends up drawing nothing leaves the
        ' status bar collapsed.
        StatusBar.Visibility = Visibility.Collapsed 'hide status bar
        ' The clamp writes back into CulvLength, so the stored length itself is raised to
        ' MinLineLength, not only the drawn one.
        If CulvLength(CulvNo) <= MinLineLength Then CulvLength(CulvNo) = MinLineLength
        ' AspectRatio is width over height, so 2 means a view twice as wide as it is tall. The
        ' window fit further down divides the x range by it or multiplies the y range by it, so
        ' that both axes end up with the same scale on screen.
        Dim AspectRatio As Single
        ' Before layout the canvas reports a zero size, so the window's Width / Height ratio is
        ' used until then.
        If CanvasCu.ActualHeight = 0.0# Or CanvasCu.ActualWidth = 0.0# Then
            AspectRatio = Width / Height
        Else
            AspectRatio = CanvasCu.ActualWidth / CanvasCu.ActualHeight
        End If
        ' The canvas is cleared before any early exit, so the exits below leave it empty rather
        ' than showing an older plot.
        CanvasCu.Children.Clear()
        ' For shape 6 the embed depth is span minus rise, so RiseHeight and HalfOfExs below work
        ' from the span: rise 4 and span 6 give a RiseHeight of 6.
        If CuShape(CulvNo) = 6 Then
            DepthOfEmbed = PSpan(CulvNo) - PRise(CulvNo)
        Else
            ' Every other shape gets no embed, so RiseHeight and HalfOfExs follow PRise directly
            ' and a zero rise stays zero in the wall margin.
            DepthOfEmbed = 0.0
        End If
        ' XsExs is how far the embankments and the HGL bands reach past the barrel ends; it is set
        ' once below from the final window width. SideSlope and SlopeX are the left and right fill
        ' slopes, and GStep is the barrel position counter reset before each barrel loop.
        Dim GStep As Single, XsExs As Single, SideSlope As Single, SlopeX As Single
        Dim RiseHeight As Single
        ' A zero rise is replaced by MinPipeSlope / InchesPerFt so that the sloped reaches
        ' RiseHeight / SideSlope below stay above zero. Such barrels are drawn dashed further
        ' down.
        RiseHeight = If(PRise(CulvNo) = 0, MinPipeSlope / InchesPerFt, PRise(CulvNo) + DepthOfEmbed)

        Dim HalfOfExs As Single
        ' The wall margin comes from the wall thickness factor: rise 4, no embed and
        ' PipeWallThickness 1.1 give 4 × 0.1 × 0.5 = 0.2. A factor of 1 makes every wall margin
        ' below zero. Barrel pitch is PSpan + 3 × HalfOfExs.
        HalfOfExs = (PRise(CulvNo) + DepthOfEmbed) * (PipeWallThickness - 1) * 0.5
        ' Slopes exist only when the roadway is longer than the crown. Each slope is the height
        ' from mid-barrel up to TopElev over half the run outside the crown. For example, TopElev
        ' 110, InvD 100, RiseHeight 4, CulvLength 80 and TopWidth 40 give 8 / 20 = 0.4.
        ' SideSlope uses InvD and serves the left end (x below 0); SlopeX uses InvU and serves the
        ' right end.
        If CulvLength(CulvNo) > 0.0 And CulvLength(CulvNo) > TopWidth(CulvNo) Then
            SideSlope = (TopElev(CulvNo) - InvD(CulvNo) - RiseHeight / 2)
            ' The divisor is the run outside the crown on one side. The enclosing test makes
            ' CulvLength larger than TopWidth, so this divisor is always positive and cannot be
            ' zero.
            SideSlope /= (CulvLength(CulvNo) - TopWidth(CulvNo)) / 2
            ' The 0.167 floor caps each sloped reach RiseHeight / slope at about six rises, so low
            ' fills or high inverts cannot push the ends far out of view.
            If SideSlope < 0.167 Then SideSlope = 0.167
            ' SlopeX repeats the same rule with InvU in place of InvD, so unequal inverts give
            ' unequal ends. With the example above and InvU 102 it gives (110 - 102 - 2) / 20 =
            ' 0.3, which already passes the floor.
            SlopeX = (TopElev(CulvNo) - InvU(CulvNo) - RiseHeight / 2)
            SlopeX /= (CulvLength(CulvNo) - TopWidth(CulvNo)) / 2
            ' Each slope is floored on its own, so one end can sit at 0.167 while the other keeps
            ' its computed value.
            If SlopeX < 0.167 Then SlopeX = 0.167
        Else
            ' With both slopes zero, every branch that needs a positive slope is skipped,
            ' including the whole end-piece section.
            SideSlope = 0
            SlopeX = 0
        End If

        ' These are declared for the whole method, so the values left by the end-piece section are
        ' still present when the HGL section at the end reads ExsRight and assigns CenterX again.
        Dim ExsLeft As Single, ExsRight As Single, CenterX As Single, CenterY As Single
        ' XLength and YLength are used only by the aspect fit, as the length an axis must grow to
        ' so its span matches the other axis at the canvas shape.
        Dim XLength As Single, YLength As Single
        ' While zooming, the current window limits are kept so that a redraw does not undo the
        ' zoom.
        If Not ImZooming Then
            ' yMax starts far below any real extent so the first comparison always replaces it.
            ' yMin stays at 0, so before the margins the y range runs from 0 up to yMax.
            yMax = -10000
            yMin = 0.0
            ' This estimates the vertical extent: the roadway length turned by the skew, plus half
            ' the barrel stack. CulvLength 60, skew 30° and two barrels of span 6 give 60 × 0.5
            ' + 6 = 36. The stack alone is 12, so yMax becomes Fix(36 × 1.5 + 1) = 55. QIndex is
            ' only scratch here; the barrel loop reuses it.
            QIndex = CulvLength(CulvNo) * Math.Sin(Math.Abs(SkewAng(CulvNo) * Math.PI / 180)) + BarrelCount(CulvNo) / 2 * PSpan(CulvNo)
            If QIndex > yMax Then yMax = QIndex
            If BarrelCount(CulvNo) * PSpan(CulvNo) > yMax Then yMax = BarrelCount(CulvNo) * PSpan(CulvNo)
            yMax = Fix(yMax * 1.5 + 1)
            QIndex = yMax
            ' yMax comes out at least 1 whenever the skewed estimate or the stack width is zero or
            ' more, since Fix(0 × 1.5 + 1) is 1. It can only be zero or less when both are
            ' negative, and then the method stops with the canvas already empty.
            If yMax <= 0 Then Exit Sub
            ' The horizontal range includes the sloped reaches only for edge type 2 with both
            ' slopes positive, matching the barrel outline drawn below.
            If InlEdge(CulvNo) = 2 And SideSlope > 0.0 And SlopeX > 0.0 Then
                ' The left limit moves out by the full sloped reach: RiseHeight 4 and SideSlope
                ' 0.4 give xMin = -10.
                xMin = -RiseHeight / SideSlope
                ' The right limit uses SlopeX instead: CulvLength 80, RiseHeight 4 and SlopeX 0.3
                ' give about 80 + 13.33 = 93.33.
                xMax = CulvLength(CulvNo) + RiseHeight / SlopeX
            Else
                ' Without sloped reaches the x range is simply the barrel, from 0 to CulvLength.
                xMin = 0.00
                xMax = CulvLength(CulvNo)
            End If
            If xMax < MinLineLength Then xMax = MinLineLength
            ' These spans are taken before the margins, so the 10% padding is a share of the bare
            ' extent. For example, x from -10 to 93.33 gives DeltaX 103.33 and about 10.33 of
            ' padding on each side.
            DeltaX = (xMax - xMin)
            DeltaY = (yMax - yMin)
            If DeltaY <= 0.0 Then
                NothingToPlot("Culvert") : Exit Sub
            End If
            ' Adds a 10% margin on each side before the aspect correction.
            xMin = xMin - 0.1 * DeltaX
            xMax = xMax + 0.1 * DeltaX
            yMin = yMin - 0.1 * DeltaY
            yMax = yMax + 0.1 * DeltaY
            'adjust nearest edge
            'first test for limiting conditions
            If (xMax - xMin) / AspectRatio >= yMax - yMin Then
                DeltaY = (yMax - yMin)
                YLength = CSng((xMax - xMin) / AspectRatio)
                yMax = yMax + (YLength - DeltaY) * 0.5
                yMin = yMin - (YLength - DeltaY) * 0.5
            Else
                ' Here the y range is the larger need: an x range of 60, a y range of 40 and a
                ' ratio of 2 give XLength 80, so xMin and xMax each move out by 10.
                DeltaX = (xMax - xMin)
                XLength = CSng((yMax - yMin) * AspectRatio)
                xMax = xMax + (XLength - DeltaX) * 0.5
                xMin = xMin - (XLength - DeltaX) * 0.5
            End If
        End If

        ' CulvWallColor is read only after this call.
        GetCulvWallColor()

        ' GStep starts at -(n - 1)/2 - 1 and is incremented before each use, so barrel offsets are
        ' symmetric about the crossing axis: three barrels give -1, 0, 1 and two give -0.5, 0.5.
        ' The same reset is repeated before each later barrel loop and must stay identical so
        ' every layer lines up.
        GStep = BarrelCount(CulvNo) - 1
        GStep = GStep * -0.5 - 1.0
        ' The spans are taken again from the final limits, after margins and the aspect fit or
        ' from the kept zoom window. Every later fraction of DeltaX or DeltaY, such as the 5%
        ' reaches and the window centre, is a share of this visible window.
        DeltaX = (xMax - xMin)
        DeltaY = (yMax - yMin)
        'aprons
        If InlEdge(CulvNo) = 2 And SideSlope > 0.0 Then
            ' Embankments reach 5% of the window width past the left sloped end. DeltaX 120,
            ' RiseHeight 4 and SideSlope 0.4 give 6 + 10 = 16. The same XsExs is used past
            ' CulvLength on the right side and for the outer ends of the HGL bands.
            XsExs = 0.05 * DeltaX + RiseHeight / SideSlope
        Else
            XsExs = 0.05 * DeltaX
        End If
        ' Barrels are drawn from QIndex = BarrelCount down to 1, each taking the next GStep. With
        ' no barrels the body never runs. For any count of one or more, QIndex is left at 0 when
        ' the loop ends, and that is the value other code sees in this shared field.
        For QIndex = BarrelCount(CulvNo) To 1 Step -1
            ' Each barrel gets its own Path, so each can carry its own skew centre at its own
            ' offset across the axis.
            Dim myCul = New System.Windows.Shapes.Path()
            sData = ""
            ' Shapes 1 and 7 fill with the wall colour that GetCulvWallColor set; every other
            ' shape fills with the metal brush. Both get a one-unit black outline, which the
            ' zero-rise case below turns dashed.
            If CuShape(CulvNo) = 1 Or CuShape(CulvNo) = 7 Then
                myCul.Fill = CulvWallColor
                myCul.Stroke = Brushes.Black
                myCul.StrokeThickness = 1
            Else
                myCul.Fill = CulvMetalBrush
                myCul.Stroke = Brushes.Black
                myCul.StrokeThickness = 1
            End If
            ' Every shape here ignores hit tests, so mouse input reaches the canvas itself.
            myCul.IsHitTestVisible = False
            ' A barrel with zero rise is outlined dashed to set it apart from a sized barrel.
            If PRise(CulvNo) = 0.0 Then
                myCul.StrokeThickness = 1
                myCul.Stroke = Brushes.Black
                myCul.StrokeDashArray = LineDashArray
            End If
            GStep += 1
            ' This is the barrel's offset from the crossing axis. Span 6 and HalfOfExs 0.2 give a
            ' pitch of 6.6, so the middle of three barrels sits at 0 and its neighbours at ±6.6.
            Tp = (PSpan(CulvNo) + 3 * HalfOfExs) * GStep
            'invert soffit
            If InlEdge(CulvNo) = 2 And SideSlope > 0.0 And SlopeX > 0.0 Then
                ' Shapes 2, 3 and 4 run out to the full sloped reach. The other shapes stop
                ' halfway, where their end pieces start.
                Select Case CuShape(CulvNo)
                    Case 2, 3, 4
                        ChartX1 = XCanvas(-RiseHeight / SideSlope)
                        ChartX2 = XCanvas(CulvLength(CulvNo) + RiseHeight / SlopeX)
                    Case Else
                        ChartX1 = XCanvas(-RiseHeight * 0.5 / SideSlope)
                        ChartX2 = XCanvas(CulvLength(CulvNo) + RiseHeight * 0.5 / SlopeX)
                End Select
                ' The barrel's lower edge is the window's y centre plus Tp, minus half the span
                ' and one wall margin. yMin -5, DeltaY 60, span 6, HalfOfExs 0.2 and Tp 0 give 25
                ' - 3 - 0.2 = 21.8, and the upper edge set below comes to 28.2.
                ChartY1 = YCanvas(yMin + DeltaY * 0.5 - PSpan(CulvNo) * 0.5 - HalfOfExs + Tp)
                ChartY2 = ChartY1
                ' Coordinates are written with the invariant culture so the decimal mark is always
                ' a period. Geometry.Parse reads the path markup with a comma between x and y, so
                ' a comma used as a decimal mark would split the numbers wrongly.
                sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ' The path walks the rectangle: along the lower edge, across the right end to the
                ' upper edge, back along the upper edge, down the left end and back to the
                ' starting corner.
                ChartY2 = YCanvas(yMin + DeltaY * 0.5 + PSpan(CulvNo) * 0.5 + HalfOfExs + Tp)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartX2 = ChartX1
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            Else
                ChartX1 = XCanvas(0.0)
                ChartX2 = XCanvas(CulvLength(CulvNo))
                ' The wall margin across the span is the same as in the sloped case, so the two
                ' branches differ only in how far the barrel runs in x.
                ChartY1 = YCanvas(yMin + DeltaY * 0.5 - PSpan(CulvNo) * 0.5 - HalfOfExs + Tp)
                ChartY2 = ChartY1
                sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartY2 = YCanvas(yMin + DeltaY * 0.5 + PSpan(CulvNo) * 0.5 + HalfOfExs + Tp)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartX2 = ChartX1
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            End If
            'end of invert soffit

            If SkewAng(CulvNo) <> 0 Then
                ' The skew centre is the middle of the barrel length on this barrel's own centre
                ' line, so each barrel shears and turns about its own midpoint rather than about
                ' the middle of the whole stack.
                ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                ' TransformGroup applies its children in the order added, so the shape is sheared
                ' first and then rotated, both by SkewAng degrees and both about the same centre
                ' point.
                Dim myGroup = New TransformGroup()
                Dim mySkew = New SkewTransform()
                mySkew.CenterX = ChartX2
                mySkew.CenterY = ChartY2
                ' AngleX shears along x in proportion to y, so vertical edges of the barrel tilt
                ' by SkewAng while horizontal edges stay level; the rotation that follows then
                ' turns the whole sheared outline.
                mySkew.AngleX = SkewAng(CulvNo)
                myGroup.Children.Add(mySkew)
                Dim myRotate = New RotateTransform()
                myRotate.CenterX = ChartX2
                myRotate.CenterY = ChartY2
                myRotate.Angle = SkewAng(CulvNo)
                myGroup.Children.Add(myRotate)
                myCul.RenderTransform = myGroup
            End If

            ' The markup is parsed after the transform is set; a render transform acts on the
            ' finished shape as a whole, so the order of these two steps does not change what is
            ' drawn.
            myCul.Data = Geometry.Parse(sData)
            CanvasCu.Children.Add(myCul)

        Next QIndex
        'paint embankment
        Dim myEmb = New System.Windows.Shapes.Path()
        ' The left embankment is a single filled rectangle per call, not one per barrel, and it
        ' takes no skew transform.
        myEmb.Stroke = Brushes.DarkGreen
        myEmb.StrokeThickness = 1.0
        myEmb.Fill = EmbBrushLt
        myEmb.IsHitTestVisible = False
        ' Embankments are added after the barrels and so lie over them; at 0.9 opacity the barrels
        ' still show faintly underneath.
        myEmb.Opacity = 0.9
        sData = ""
        ChartX1 = XCanvas(-XsExs)
        ' The band runs 5% past both y limits of the window, so its top and bottom edges lie
        ' beyond the visible limits on both sides.
        ChartY1 = YCanvas(yMin - 0.05 * DeltaY)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(yMax + 0.05 * DeltaY)
        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The left embankment stops at the left crown edge. CulvLength 80 and TopWidth 40 give x =
        ' 20, so the band covers -XsExs to 20.
        ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5 - TopWidth(CulvNo) * 0.5)
        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY2 = ChartY1
        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        myEmb.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(myEmb)
        'RHF
        myEmb = New System.Windows.Shapes.Path()
        myEmb.Stroke = Brushes.DarkGreen
        myEmb.StrokeThickness = 1.0
        myEmb.Fill = EmbBrushRt
        myEmb.IsHitTestVisible = False
        myEmb.Opacity = 0.9
        sData = ""
        ' The right embankment mirrors the left, running from the right crown edge to CulvLength
        ' + XsExs.
        ChartX1 = XCanvas(CulvLength(CulvNo) * 0.5 + TopWidth(CulvNo) * 0.5)
        ChartY1 = YCanvas(yMin - 0.05 * DeltaY)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(yMax + 0.05 * DeltaY)
        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' With CulvLength 80 and TopWidth 40 this band covers 60 out to 80 + XsExs, matching the
        ' left one in width when the slopes reach the same way.
        ChartX2 = XCanvas(CulvLength(CulvNo) + XsExs)
        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY2 = ChartY1
        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        myEmb.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(myEmb)


        ' The crown strip lies between the two embankments, centred on CulvLength / 2.
        Dim myFlag = New System.Windows.Shapes.Path()
        myFlag.Stroke = Brushes.DarkGreen
        myFlag.StrokeThickness = 1.0
        myFlag.Fill = Brushes.YellowGreen
        myFlag.Opacity = 0.9
        myFlag.IsHitTestVisible = False
        sData = ""
        ' With CulvLength 80 and TopWidth 40 the crown strip covers 20 to 60, meeting the inner
        ' edges of both embankments exactly, so no gap shows between the three bands.
        ChartX1 = XCanvas(CulvLength(CulvNo) * 0.5 - TopWidth(CulvNo) * 0.5)
        ChartY1 = YCanvas(yMin - 0.05 * DeltaY)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(yMax + 0.05 * DeltaY)
        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5 + TopWidth(CulvNo) * 0.5)
        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY2 = ChartY1
        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        myFlag.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(myFlag)

        ' Pavement appears only for crowns of at least 12 × SIFeetFactor and covers the middle 84%
        ' of the crown (0.42 on each side).
        If TopWidth(CulvNo) >= 12 * SIFeetFactor Then
            'pavement
            myFlag = New System.Windows.Shapes.Path()
            ' Pavement uses the same brush for outline and fill, so it shows as one flat band.
            myFlag.Stroke = PavementColor
            myFlag.StrokeThickness = 1.0
            myFlag.Fill = PavementColor
            myFlag.Opacity = 0.9
            myFlag.IsHitTestVisible = False
            sData = ""
            ' CulvLength 80 and TopWidth 40 give 40 ± 16.8, so the pavement covers 23.2 to 56.8
            ' and leaves 3.2 of crown showing on each side.
            ChartX1 = XCanvas(CulvLength(CulvNo) * 0.5 - TopWidth(CulvNo) * 0.42)
            ChartY1 = YCanvas(yMin - 0.05 * DeltaY)
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            ChartX2 = ChartX1
            ChartY2 = YCanvas(yMax + 0.05 * DeltaY)
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5 + TopWidth(CulvNo) * 0.42)
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ChartY2 = ChartY1
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            myFlag.Data = Geometry.Parse(sData)
            CanvasCu.Children.Add(myFlag)
            ' Edge stripes appear from 16 × SIFeetFactor up, set 0.5 × SIFeetFactor inside each
            ' pavement edge.
            If TopWidth(CulvNo) >= 16 * SIFeetFactor Then
                'stripe
                myFlag = New System.Windows.Shapes.Path()
                myFlag.Stroke = Brushes.White
                ' Stripe width shrinks as the crest gets longer and is held between 3 and 6.
                ' CrestLength 24 gives 4; CrestLength 6 gives 7, held to 6; CrestLength 36 gives
                ' 2, held to 3.
                myFlag.StrokeThickness = 8 - CrestLength(CulvNo) / 6
                If myFlag.StrokeThickness > 6 Then myFlag.StrokeThickness = 6
                If myFlag.StrokeThickness < 3 Then myFlag.StrokeThickness = 3
                myFlag.Fill = Brushes.White
                myFlag.Opacity = 0.9
                myFlag.IsHitTestVisible = False
                sData = ""
                ' Each stripe is a plain vertical line: in the example above the left one sits at
                ' 23.2 + 0.5 × SIFeetFactor and the right one at 56.8 - 0.5 × SIFeetFactor. A
                ' two-point figure has no area, so only the white stroke shows.
                ChartX1 = XCanvas(CulvLength(CulvNo) * 0.5 - TopWidth(CulvNo) * 0.42 + 0.5 * SIFeetFactor)
                ChartY1 = YCanvas(yMin - 0.05 * DeltaY)
                sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                ChartX2 = ChartX1
                ChartY2 = YCanvas(yMax + 0.05 * DeltaY)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5 + TopWidth(CulvNo) * 0.42 - 0.5 * SIFeetFactor)
                ' The second stripe begins with a move, so the two edge lines stay separate
                ' instead of being joined across the pavement.
                sData &= " M " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartY2 = ChartY1
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                myFlag.Data = Geometry.Parse(sData)
                CanvasCu.Children.Add(myFlag)
            End If

            ' The centre line appears from 28 × SIFeetFactor up. A wide yellow line is drawn
            ' first, then a pavement-coloured line one third as wide on top, leaving two yellow
            ' bands. A width of 4 gives a 12-wide yellow line split by a 4-wide gap.
            If TopWidth(CulvNo) >= 28 * SIFeetFactor Then
                myFlag = New System.Windows.Shapes.Path()
                Dim mySolidColorBrush As New SolidColorBrush()
                mySolidColorBrush.Color = Color.FromRgb(255, 194, 14)
                myFlag.Stroke = mySolidColorBrush
                ' The same clamp as the edge stripes keeps this between 3 and 6 before it is
                ' tripled, so the yellow line is between 9 and 18 wide.
                myFlag.StrokeThickness = 8 - CrestLength(CulvNo) / 6
                If myFlag.StrokeThickness > 6 Then myFlag.StrokeThickness = 6
                If myFlag.StrokeThickness < 3 Then myFlag.StrokeThickness = 3
                myFlag.StrokeThickness = myFlag.StrokeThickness * 3
                myFlag.Opacity = 0.9
                myFlag.IsHitTestVisible = False
                sData = ""
                ' The centre line runs at x = CulvLength / 2, the middle of the crown, for the
                ' full height plus the 5% reach at each end.
                ChartX1 = XCanvas(CulvLength(CulvNo) * 0.5)
                ChartY1 = YCanvas(yMin - 0.05 * DeltaY)
                sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                ChartX2 = ChartX1
                ChartY2 = YCanvas(yMax + 0.05 * DeltaY)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                myFlag.Data = Geometry.Parse(sData)
                CanvasCu.Children.Add(myFlag)

                ' This second line is drawn at exactly the same x and y as the yellow one, so it
                ' must be added after it to sit on top and split it into two bands.
                myFlag = New System.Windows.Shapes.Path()
                myFlag.Stroke = PavementColor
                myFlag.Fill = PavementColor
                myFlag.Opacity = 0.9
                myFlag.IsHitTestVisible = False
                myFlag.StrokeThickness = 8 - CrestLength(CulvNo) / 6
                If myFlag.StrokeThickness > 6 Then myFlag.StrokeThickness = 6
                If myFlag.StrokeThickness < 3 Then myFlag.StrokeThickness = 3
                sData = ""
                ChartX1 = XCanvas(CulvLength(CulvNo) * 0.5)
                ChartY1 = YCanvas(yMin - 0.05 * DeltaY)
                sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                ChartX2 = ChartX1
                ChartY2 = YCanvas(yMax + 0.05 * DeltaY)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                myFlag.Data = Geometry.Parse(sData)
                CanvasCu.Children.Add(myFlag)

            End If
        End If

        ' Waterway lines are drawn only while half the crest length leaves more than the 5% margin
        ' below the centre, that is, while CrestLength is under 0.9 × DeltaY.
        If yMin + DeltaY * 0.5 - CrestLength(CulvNo) * 0.5 > yMin + 0.05 * DeltaY Then
            'if so, paint waterway
            myEmb = New System.Windows.Shapes.Path()
            myEmb.Stroke = Brushes.DarkGray
            myEmb.StrokeThickness = 1.0
            myEmb.Fill = Brushes.DarkGray
            myEmb.Opacity = 0.9
            myEmb.IsHitTestVisible = False
            sData = ""
            ChartX1 = XCanvas(CulvLength(CulvNo) * 0.5 - TopWidth(CulvNo) * 0.5)
            ' The lower line sits at the window centre minus half the crest: centre 25 and
            ' CrestLength 24 give 13, and the upper line below sits at 37. Both span only the
            ' crown width, from 20 to 60 in the earlier example.
            ChartY1 = YCanvas(yMin + DeltaY * 0.5 - CrestLength(CulvNo) * 0.5)
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5 + TopWidth(CulvNo) * 0.5)
            ChartY2 = ChartY1
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ChartX1 = XCanvas(CulvLength(CulvNo) * 0.5 - TopWidth(CulvNo) * 0.5)
            ChartY1 = YCanvas(yMin + DeltaY * 0.5 + CrestLength(CulvNo) * 0.5)
            ' These are two separate lines at ±CrestLength / 2 across the crown; the move keeps
            ' them from being joined.
            sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5 + TopWidth(CulvNo) * 0.5)
            ChartY2 = ChartY1
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            myEmb.Data = Geometry.Parse(sData)
            ' The two waterway lines share one Path, so they take a single transform between them.
            If SkewAng(CulvNo) <> 0 Then
                ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                ' Tp still holds the offset of the last barrel from the loop above, so this skew
                ' centre sits at that barrel's offset, not on the crossing axis.
                ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                Dim myGroup = New TransformGroup()
                Dim mySkew = New SkewTransform()
                mySkew.CenterX = ChartX2
                mySkew.CenterY = ChartY2
                mySkew.AngleX = SkewAng(CulvNo)
                myGroup.Children.Add(mySkew)
                Dim myRotate = New RotateTransform()
                myRotate.CenterX = ChartX2
                myRotate.CenterY = ChartY2
                myRotate.Angle = SkewAng(CulvNo)
                myGroup.Children.Add(myRotate)
                myEmb.RenderTransform = myGroup
            End If

            CanvasCu.Children.Add(myEmb)
        End If
        'apron
        GStep = BarrelCount(CulvNo) - 1
        GStep = GStep * -0.5 - 1.0
        ' End pieces scale with half of RiseHeight + HalfOfExs over each slope. Both values must
        ' be positive for any end piece to be drawn.
        If SideSlope > 0.0 Then
            ' RiseHeight 4, HalfOfExs 0.2 and SideSlope 0.4 give 4.2 × 0.5 / 0.4 = 5.25. On the
            ' other side SlopeX 0.3 gives ExsRight 7.
            ExsLeft = (RiseHeight + HalfOfExs) * 0.5 / SideSlope
        Else
            ExsLeft = 0.0
        End If
        If SlopeX > 0.0 Then
            ExsRight = (RiseHeight + HalfOfExs) * 0.5 / SlopeX
        Else
            ExsRight = 0.0
        End If
        ' Some cases inside this loop reassign ExsLeft and ExsRight. The new values carry over to
        ' later barrels and past the loop.
        If ExsRight > 0.0 And ExsLeft > 0.0 Then
            ' Counts down over the barrels again with the shared QIndex counter, which again ends
            ' at 0. The same edge type and shape are chosen for every barrel, so each barrel gets
            ' the same kind of end piece.
            For QIndex = BarrelCount(CulvNo) To 1 Step -1
                GStep += 1
                Tp = (PSpan(CulvNo) + 3 * HalfOfExs) * GStep
                ' Every branch below replaces this Path before drawing, so each end piece starts
                ' from fresh fill, stroke and transform settings.
                Dim myExs As New System.Windows.Shapes.Path()
                sData = ""
                Select Case InlEdge(CulvNo)
                    ' Edge type 1 draws a slab 0.5 × SIFeetFactor deep at each end. The left slab
                    ' extends 4 wall margins past the span on each side; the right slab extends 3.
                    Case 1  'square cut inlet
                        myExs = New System.Windows.Shapes.Path()
                        sData = ""
                        ' Square-cut slabs use light gray for both fill and outline and get the
                        ' same skew transform as their barrel.
                        myExs.Fill = Brushes.LightGray
                        myExs.Stroke = Brushes.LightGray
                        myExs.StrokeThickness = 1
                        myExs.IsHitTestVisible = False
                        ChartX1 = XCanvas(0.0)
                        ' The left slab reaches 4 wall margins past each side of the span: span 6
                        ' and HalfOfExs 0.2 give 3.8 either side of the barrel's centre line, 7.6
                        ' in all.
                        ChartY1 = YCanvas(yMin + DeltaY * 0.5 - PSpan(CulvNo) * 0.5 - 4 * HalfOfExs + Tp)
                        ChartX2 = ChartX1
                        ChartY2 = YCanvas(yMin + DeltaY * 0.5 + PSpan(CulvNo) * 0.5 + 4 * HalfOfExs + Tp)
                        sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        ' The slab runs inward from x = 0 by 0.5 × SIFeetFactor, over the start of
                        ' the barrel.
                        ChartX2 = XCanvas(0.0 + 0.5 * SIFeetFactor)
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        ChartY2 = ChartY1
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        ChartX2 = ChartX1
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

                        If SkewAng(CulvNo) <> 0 Then
                            ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                            ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                            Dim myGroup = New TransformGroup()
                            Dim mySkew = New SkewTransform()
                            mySkew.CenterX = ChartX2
                            mySkew.CenterY = ChartY2
                            mySkew.AngleX = SkewAng(CulvNo)
                            myGroup.Children.Add(mySkew)
                            Dim myRotate = New RotateTransform()
                            myRotate.CenterX = ChartX2
                            myRotate.CenterY = ChartY2
                            myRotate.Angle = SkewAng(CulvNo)
                            myGroup.Children.Add(myRotate)
                            myExs.RenderTransform = myGroup
                        End If
                        myExs.Data = Geometry.Parse(sData)
                        CanvasCu.Children.Add(myExs)

                        myExs = New System.Windows.Shapes.Path()
                        sData = ""
                        myExs.Fill = Brushes.LightGray
                        myExs.Stroke = Brushes.LightGray
                        myExs.StrokeThickness = 1
                        myExs.IsHitTestVisible = False
                        ChartX1 = XCanvas(CulvLength(CulvNo))
                        ' The right slab uses 3 wall margins instead: the same numbers give 3.6
                        ' either side of the centre line, 7.2 in all.
                        ChartY1 = YCanvas(yMin + DeltaY * 0.5 - PSpan(CulvNo) * 0.5 - 3 * HalfOfExs + Tp)
                        ChartX2 = ChartX1
                        ChartY2 = YCanvas(yMin + DeltaY * 0.5 + PSpan(CulvNo) * 0.5 + 3 * HalfOfExs + Tp)
                        sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        ' It runs inward from CulvLength by 0.5 × SIFeetFactor, back over the end
                        ' of the barrel.
                        ChartX2 = XCanvas(CulvLength(CulvNo) - 0.5 * SIFeetFactor)
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        ChartY2 = ChartY1
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        ChartX2 = ChartX1
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                        If SkewAng(CulvNo) <> 0 Then
                            ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                            ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                            Dim myGroup = New TransformGroup()
                            Dim mySkew = New SkewTransform()
                            mySkew.CenterX = ChartX2
                            mySkew.CenterY = ChartY2
                            mySkew.AngleX = SkewAng(CulvNo)
                            myGroup.Children.Add(mySkew)
                            Dim myRotate = New RotateTransform()
                            myRotate.CenterX = ChartX2
                            myRotate.CenterY = ChartY2
                            myRotate.Angle = SkewAng(CulvNo)
                            myGroup.Children.Add(myRotate)
                            myExs.RenderTransform = myGroup
                        End If
                        myExs.Data = Geometry.Parse(sData)
                        CanvasCu.Children.Add(myExs)

                    ' Edge type 2 places end pieces out on the sloped reaches, and the barrel
                    ' shape chooses between rectangles, half-ellipses and full ellipses.
                    Case 2  'headwall/wingwall
                        Select Case CuShape(CulvNo)
                            ' For shapes 1 and 7, an outer wall-coloured block reaches the sloped
                            ' end plus one wall margin. A light-gray block of exactly span width
                            ' goes on top, leaving a wall-margin rim around the opening. The right
                            ' end repeats this from CulvLength.
                            Case 1, 7   'frame or arch
                                'upstream huw
                                myExs = New System.Windows.Shapes.Path()
                                myExs.Fill = CulvWallColor
                                myExs.Stroke = CulvWallColor
                                myExs.StrokeThickness = 0.0
                                myExs.IsHitTestVisible = False
                                CenterY = yMin + DeltaY * 0.5
                                CenterX = -ExsLeft
                                'left huw
                                myExs = New System.Windows.Shapes.Path()
                                sData = ""
                                myExs.Fill = CulvWallColor
                                myExs.Stroke = CulvWallColor
                                myExs.StrokeThickness = 1
                                myExs.IsHitTestVisible = False
                                ' The outer wall block runs from the left sloped end minus one
                                ' wall margin to one margin inside the barrel. RiseHeight 4,
                                ' SideSlope 0.4 and HalfOfExs 0.2 give x from -10.2 to 0.2, and in
                                ' y the span plus one margin on each side.
                                ChartX1 = XCanvas(-RiseHeight / SideSlope - HalfOfExs)
                                ChartX2 = XCanvas(0.0 + HalfOfExs)
                                ChartY1 = YCanvas(yMin + DeltaY * 0.5 + PSpan(CulvNo) * 0.5 + HalfOfExs + Tp)
                                ChartY2 = ChartY1
                                sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                ChartY2 = YCanvas(yMin + DeltaY * 0.5 - PSpan(CulvNo) * 0.5 - HalfOfExs + Tp)
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                ChartX2 = ChartX1
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                                If SkewAng(CulvNo) <> 0 Then
                                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                                    ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                                    Dim myGroup = New TransformGroup()
                                    Dim mySkew = New SkewTransform()
                                    mySkew.CenterX = ChartX2
                                    mySkew.CenterY = ChartY2
                                    mySkew.AngleX = SkewAng(CulvNo)
                                    myGroup.Children.Add(mySkew)
                                    Dim myRotate = New RotateTransform()
                                    myRotate.CenterX = ChartX2
                                    myRotate.CenterY = ChartY2
                                    myRotate.Angle = SkewAng(CulvNo)
                                    myGroup.Children.Add(myRotate)
                                    myExs.RenderTransform = myGroup
                                End If
                                myExs.Data = Geometry.Parse(sData)
                                CanvasCu.Children.Add(myExs)

                                CenterY = yMin + DeltaY * 0.5
                                CenterX = -ExsLeft
                                'right huw
                                myExs = New System.Windows.Shapes.Path()
                                sData = ""
                                myExs.Fill = Brushes.LightGray
                                myExs.Stroke = CulvWallColor
                                myExs.StrokeThickness = 1
                                myExs.IsHitTestVisible = False
                                ' The opening block covers -10 to 0 in the same example and
                                ' exactly the span in y, so the outer block shows as a 0.2 rim on
                                ' every side.
                                ChartX1 = XCanvas(-RiseHeight / SideSlope)
                                ChartX2 = XCanvas(0.0)
                                ChartY1 = YCanvas(yMin + DeltaY * 0.5 + PSpan(CulvNo) * 0.5 + Tp)
                                ChartY2 = ChartY1
                                sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                ChartY2 = YCanvas(yMin + DeltaY * 0.5 - PSpan(CulvNo) * 0.5 + Tp)
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                ChartX2 = ChartX1
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                                If SkewAng(CulvNo) <> 0 Then
                                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                                    ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                                    Dim myGroup = New TransformGroup()
                                    Dim mySkew = New SkewTransform()
                                    mySkew.CenterX = ChartX2
                                    mySkew.CenterY = ChartY2
                                    mySkew.AngleX = SkewAng(CulvNo)
                                    myGroup.Children.Add(mySkew)
                                    Dim myRotate = New RotateTransform()
                                    myRotate.CenterX = ChartX2
                                    myRotate.CenterY = ChartY2
                                    myRotate.Angle = SkewAng(CulvNo)
                                    myGroup.Children.Add(myRotate)
                                    myExs.RenderTransform = myGroup
                                End If
                                myExs.Data = Geometry.Parse(sData)
                                CanvasCu.Children.Add(myExs)

                                'downstream huw
                                myExs = New System.Windows.Shapes.Path()
                                myExs.Fill = CulvWallColor
                                myExs.Stroke = CulvWallColor
                                myExs.StrokeThickness = 0.0
                                myExs.IsHitTestVisible = False
                                CenterY = yMin + DeltaY * 0.5
                                CenterX = CulvLength(CulvNo)
                                'left huw
                                myExs = New System.Windows.Shapes.Path()
                                sData = ""
                                myExs.Fill = CulvWallColor
                                myExs.Stroke = CulvWallColor
                                myExs.StrokeThickness = 1
                                myExs.IsHitTestVisible = False
                                ' CenterX is CulvLength here. With CulvLength 80, RiseHeight 4,
                                ' SlopeX 0.3 and HalfOfExs 0.2 the outer block runs from 79.8 to
                                ' about 93.53.
                                ChartX1 = XCanvas(CenterX - HalfOfExs)
                                ChartX2 = XCanvas(CenterX + RiseHeight / SlopeX + HalfOfExs)
                                ChartY1 = YCanvas(yMin + DeltaY * 0.5 + PSpan(CulvNo) * 0.5 + HalfOfExs + Tp)
                                ChartY2 = ChartY1
                                sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                ChartY2 = YCanvas(yMin + DeltaY * 0.5 - PSpan(CulvNo) * 0.5 - HalfOfExs + Tp)
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                ChartX2 = ChartX1
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                                If SkewAng(CulvNo) <> 0 Then
                                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                                    ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                                    Dim myGroup = New TransformGroup()
                                    Dim mySkew = New SkewTransform()
                                    mySkew.CenterX = ChartX2
                                    mySkew.CenterY = ChartY2
                                    mySkew.AngleX = SkewAng(CulvNo)
                                    myGroup.Children.Add(mySkew)
                                    Dim myRotate = New RotateTransform()
                                    myRotate.CenterX = ChartX2
                                    myRotate.CenterY = ChartY2
                                    myRotate.Angle = SkewAng(CulvNo)
                                    myGroup.Children.Add(myRotate)
                                    myExs.RenderTransform = myGroup
                                End If
                                myExs.Data = Geometry.Parse(sData)
                                CanvasCu.Children.Add(myExs)

                                CenterY = yMin + DeltaY * 0.5
                                CenterX = CulvLength(CulvNo)
                                'right huw
                                myExs = New System.Windows.Shapes.Path()
                                sData = ""
                                myExs.Fill = Brushes.LightGray
                                myExs.Stroke = CulvWallColor
                                myExs.StrokeThickness = 1
                                myExs.IsHitTestVisible = False
                                ChartX1 = XCanvas(CenterX)
                                ' In that example the right opening runs from 80 to about 93.33
                                ' and covers exactly the span in y, one margin inside the outer
                                ' block.
                                ChartX2 = XCanvas(CenterX + RiseHeight / SlopeX)
                                ChartY1 = YCanvas(yMin + DeltaY * 0.5 + PSpan(CulvNo) * 0.5 + Tp)
                                ChartY2 = ChartY1
                                sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                ChartY2 = YCanvas(yMin + DeltaY * 0.5 - PSpan(CulvNo) * 0.5 + Tp)
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                ChartX2 = ChartX1
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                                If SkewAng(CulvNo) <> 0 Then
                                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                                    ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                                    Dim myGroup = New TransformGroup()
                                    Dim mySkew = New SkewTransform()
                                    mySkew.CenterX = ChartX2
                                    mySkew.CenterY = ChartY2
                                    mySkew.AngleX = SkewAng(CulvNo)
                                    myGroup.Children.Add(mySkew)
                                    Dim myRotate = New RotateTransform()
                                    myRotate.CenterX = ChartX2
                                    myRotate.CenterY = ChartY2
                                    myRotate.Angle = SkewAng(CulvNo)
                                    myGroup.Children.Add(myRotate)
                                    myExs.RenderTransform = myGroup
                                End If
                                myExs.Data = Geometry.Parse(sData)
                                CanvasCu.Children.Add(myExs)

                            ' For shapes 2, 3 and 4, each end is an outer half-ellipse in wall
                            ' colour plus an inner one for the opening. The flat side lies at the
                            ' sloped end and the curve bulges toward the barrel. ExsLeft and
                            ' ExsRight are reset here to the full RiseHeight over each slope.
                            Case 2, 3, 4    'circle
                                ' Casenes sets the sample count: the arrays hold Casenes + 1 = 41
                                ' points, indices 0 to 40.
                                Const Casenes As Integer = 40
                                Dim xs(Casenes) As Single, ys(Casenes) As Single
                                'invert
                                'downstream
                                If SideSlope > 0.0 Then
                                    ExsLeft = RiseHeight * 1.0 / SideSlope
                                Else
                                    ExsLeft = 0.0
                                End If
                                If SlopeX > 0.0 Then
                                    ExsRight = RiseHeight * 1.0 / SlopeX
                                Else
                                    ExsRight = 0.0
                                End If
                                CenterY = CSng(yMin + DeltaY * 0.5 + Tp)
                                ' The flat side sits at the left sloped end. With ExsLeft 10 and
                                ' HalfOfExs 0.2 the outer curve runs from x = -10 out to its tip
                                ' at 0.2, just inside the barrel.
                                CenterX = -ExsLeft

                                Dim X As Double, dX As Double
                                Dim sXs As Single, sHuw As Single
                                ' sXs is the half-height across the barrel and sHuw the reach
                                ' along it: span 6 and HalfOfExs 0.2 give sXs 3.2, and ExsLeft 10
                                ' gives sHuw 10.2.
                                sXs = PSpan(CulvNo) * 0.5 + HalfOfExs
                                sHuw = ExsLeft + HalfOfExs
                                ItemIndex = -1
                                ' Steps of π/40 from -π/2 to π/2 sample the half-ellipse, and x =
                                ' CenterX + sHuw·cos stays at or right of CenterX. The index check
                                ' keeps writes within the 41 slots even if floating additions give
                                ' an extra step.
                                dX = Math.PI / Casenes
                                X = -Math.PI / 2.0
                                Do Until X > Math.PI / 2.0
                                    ItemIndex += 1
                                    If ItemIndex <= Casenes Then
                                        xs(ItemIndex) = CSng(sHuw * Math.Cos(X) + CenterX)
                                        ys(ItemIndex) = CSng(sXs * Math.Sin(X) + CenterY)
                                    End If
                                    X += dX
                                Loop

                                myExs = New System.Windows.Shapes.Path()
                                myExs.Fill = CulvWallColor
                                myExs.Stroke = CulvWallColor
                                myExs.StrokeThickness = 1.0
                                myExs.IsHitTestVisible = False

                                ' The polyline follows all 41 points and then returns to the
                                ' first, so the closing segment is the flat side at x = CenterX,
                                ' from the lowest point to the highest.
                                sData = " M " & Convert.ToString(XCanvas(xs(0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(0)), CultureInfo.InvariantCulture)
                                For ItemIndex = 1 To Casenes
                                    sData &= " L " & Convert.ToString(XCanvas(xs(ItemIndex)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(ItemIndex)), CultureInfo.InvariantCulture)
                                Next
                                sData &= " L " & Convert.ToString(XCanvas(xs(0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(0)), CultureInfo.InvariantCulture)

                                If SkewAng(CulvNo) <> 0 Then
                                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                                    ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                                    Dim myGroup = New TransformGroup()
                                    Dim mySkew = New SkewTransform()
                                    mySkew.CenterX = ChartX2
                                    mySkew.CenterY = ChartY2
                                    mySkew.AngleX = SkewAng(CulvNo)
                                    myGroup.Children.Add(mySkew)
                                    Dim myRotate = New RotateTransform()
                                    myRotate.CenterX = ChartX2
                                    myRotate.CenterY = ChartY2
                                    myRotate.Angle = SkewAng(CulvNo)
                                    myGroup.Children.Add(myRotate)
                                    myExs.RenderTransform = myGroup
                                End If
                                myExs.Data = Geometry.Parse(sData)
                                CanvasCu.Children.Add(myExs)

                                'end of downstream invert

                                'invert
                                'upstream
                                CenterY = yMin + DeltaY * 0.5 + Tp
                                ' The inner opening sits one wall margin inside the outer shape on
                                ' each side, so the outer shape shows as a rim of HalfOfExs.
                                CenterX = -ExsLeft + HalfOfExs
                                ' The opening in the example is centred at -9.8 with sHuw 9.8, so
                                ' its tip lands exactly at x = 0, and its half-height is the bare
                                ' half span, 3.
                                sXs = PSpan(CulvNo) * 0.5
                                sHuw = ExsLeft - HalfOfExs
                                ItemIndex = -1
                                dX = Math.PI / Casenes
                                X = -Math.PI / 2.0
                                Do Until X > Math.PI / 2.0
                                    ItemIndex += 1
                                    If ItemIndex <= Casenes Then
                                        xs(ItemIndex) = CSng(sHuw * Math.Cos(X) + CenterX)
                                        ys(ItemIndex) = CSng(sXs * Math.Sin(X) + CenterY)
                                    End If
                                    X += dX
                                Loop

                                myExs = New System.Windows.Shapes.Path()
                                If CuShape(CulvNo) = 4 Then
                                    myExs.Fill = Brushes.Olive
                                    myExs.Stroke = CulvWallColor
                                Else
                                    myExs.Fill = Brushes.LightGray
                                    myExs.Stroke = CulvWallColor
                                End If
                                ' When a current HGL exists, the opening is painted with the HGL
                                ' brush.
                                If Not ErrorHGL And CuCurrentCalc(CulvNo) Then
                                    myExs.Fill = HGLBrush
                                    myExs.Stroke = HGLBrush
                                End If
                                myExs.StrokeThickness = 1.0
                                myExs.IsHitTestVisible = False

                                sData = " M " & Convert.ToString(XCanvas(xs(0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(0)), CultureInfo.InvariantCulture)
                                For ItemIndex = 1 To Casenes
                                    sData &= " L " & Convert.ToString(XCanvas(xs(ItemIndex)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(ItemIndex)), CultureInfo.InvariantCulture)
                                Next
                                sData &= " L " & Convert.ToString(XCanvas(xs(0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(0)), CultureInfo.InvariantCulture)

                                If SkewAng(CulvNo) <> 0 Then
                                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                                    ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                                    Dim myGroup = New TransformGroup()
                                    Dim mySkew = New SkewTransform()
                                    mySkew.CenterX = ChartX2
                                    mySkew.CenterY = ChartY2
                                    mySkew.AngleX = SkewAng(CulvNo)
                                    myGroup.Children.Add(mySkew)
                                    Dim myRotate = New RotateTransform()
                                    myRotate.CenterX = ChartX2
                                    myRotate.CenterY = ChartY2
                                    myRotate.Angle = SkewAng(CulvNo)
                                    myGroup.Children.Add(myRotate)
                                    myExs.RenderTransform = myGroup
                                End If
                                myExs.Data = Geometry.Parse(sData)
                                CanvasCu.Children.Add(myExs)

                                'end of upstream invert

                                'invert
                                'downstream
                                ReDim xs(Casenes)
                                ReDim ys(Casenes)
                                CenterY = yMin + DeltaY * 0.5 + Tp
                                ' The flat side sits at the right sloped end. CulvLength 80,
                                ' RiseHeight 4 and SlopeX 0.3 give ExsRight about 13.33, so with
                                ' the margin the curve runs from about 93.33 back to its tip at
                                ' 79.8.
                                CenterX = CulvLength(CulvNo) + ExsRight
                                sXs = PSpan(CulvNo) * 0.5 + HalfOfExs
                                sHuw = ExsRight + HalfOfExs
                                ItemIndex = -1
                                ' The right end samples a full turn but keeps only angles from π/2
                                ' to 3π/2, where cos ≤ 0. That puts the shape left of CenterX,
                                ' bulging back toward the barrel. About 21 of the 41 slots are
                                ' filled.
                                dX = 2 * Math.PI / Casenes
                                X = 0.0
                                Do Until X > 2 * Math.PI
                                    If X >= Math.PI / 2 And X <= Math.PI * 3 / 2 Then
                                        ItemIndex += 1
                                        If ItemIndex <= Casenes Then
                                            xs(ItemIndex) = CSng(sHuw * Math.Cos(X) + CenterX)
                                            ys(ItemIndex) = CSng(sXs * Math.Sin(X) + CenterY)
                                        End If
                                    End If
                                    X += dX
                                Loop
                                myExs = New System.Windows.Shapes.Path()
                                myExs.Fill = CulvWallColor
                                myExs.Stroke = CulvWallColor
                                myExs.StrokeThickness = 1.0
                                myExs.IsHitTestVisible = False

                                sData = " M " & Convert.ToString(XCanvas(xs(0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(0)), CultureInfo.InvariantCulture)
                                ' The upper bound is read once, when the loop starts. It therefore
                                ' equals the last index the sampling loop filled, and only those
                                ' kept points are drawn.
                                For ItemIndex = 1 To ItemIndex
                                    sData &= " L " & Convert.ToString(XCanvas(xs(ItemIndex)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(ItemIndex)), CultureInfo.InvariantCulture)
                                Next
                                sData &= " L " & Convert.ToString(XCanvas(xs(0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(0)), CultureInfo.InvariantCulture)

                                If SkewAng(CulvNo) <> 0 Then
                                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                                    ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                                    Dim myGroup = New TransformGroup()
                                    Dim mySkew = New SkewTransform()
                                    mySkew.CenterX = ChartX2
                                    mySkew.CenterY = ChartY2
                                    mySkew.AngleX = SkewAng(CulvNo)
                                    myGroup.Children.Add(mySkew)
                                    Dim myRotate = New RotateTransform()
                                    myRotate.CenterX = ChartX2
                                    myRotate.CenterY = ChartY2
                                    myRotate.Angle = SkewAng(CulvNo)
                                    myGroup.Children.Add(myRotate)
                                    myExs.RenderTransform = myGroup
                                End If
                                myExs.Data = Geometry.Parse(sData)
                                CanvasCu.Children.Add(myExs)
                                'end of downstream invert

                                'invert
                                'upstream
                                ReDim xs(Casenes)
                                ReDim ys(Casenes)
                                CenterY = yMin + DeltaY * 0.5 + Tp
                                ' The right opening is centred at about 93.13 with sHuw about
                                ' 13.13, so its tip lands exactly at x = 80, one margin inside the
                                ' outer curve.
                                CenterX = CulvLength(CulvNo) + ExsRight - HalfOfExs
                                sXs = PSpan(CulvNo) * 0.5
                                sHuw = ExsRight - HalfOfExs
                                ItemIndex = -1
                                dX = 2 * Math.PI / Casenes
                                X = 0.0
                                Do Until X > 2 * Math.PI
                                    If X >= Math.PI / 2 And X <= Math.PI * 3 / 2 Then
                                        ItemIndex += 1
                                        If ItemIndex <= Casenes Then
                                            xs(ItemIndex) = CSng(sHuw * Math.Cos(X) + CenterX)
                                            ys(ItemIndex) = CSng(sXs * Math.Sin(X) + CenterY)
                                        End If
                                    End If
                                    X += dX
                                Loop
                                myExs = New System.Windows.Shapes.Path()
                                If CuShape(CulvNo) = 4 Then
                                    myExs.Fill = Brushes.Olive
                                    myExs.Stroke = CulvWallColor
                                Else
                                    myExs.Fill = Brushes.LightGray
                                    myExs.Stroke = CulvWallColor
                                End If
                                If Not ErrorHGL And CuCurrentCalc(CulvNo) Then
                                    myExs.Fill = HGLBrush
                                    myExs.Stroke = HGLBrush
                                End If
                                myExs.StrokeThickness = 1.0
                                myExs.IsHitTestVisible = False

                                sData = " M " & Convert.ToString(XCanvas(xs(0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(0)), CultureInfo.InvariantCulture)
                                For ItemIndex = 1 To ItemIndex
                                    sData &= " L " & Convert.ToString(XCanvas(xs(ItemIndex)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(ItemIndex)), CultureInfo.InvariantCulture)
                                Next
                                sData &= " L " & Convert.ToString(XCanvas(xs(0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(0)), CultureInfo.InvariantCulture)

                                If SkewAng(CulvNo) <> 0 Then
                                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                                    ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                                    Dim myGroup = New TransformGroup()
                                    Dim mySkew = New SkewTransform()
                                    mySkew.CenterX = ChartX2
                                    mySkew.CenterY = ChartY2
                                    mySkew.AngleX = SkewAng(CulvNo)
                                    myGroup.Children.Add(mySkew)
                                    Dim myRotate = New RotateTransform()
                                    myRotate.CenterX = ChartX2
                                    myRotate.CenterY = ChartY2
                                    myRotate.Angle = SkewAng(CulvNo)
                                    myGroup.Children.Add(myRotate)
                                    myExs.RenderTransform = myGroup
                                End If
                                myExs.Data = Geometry.Parse(sData)
                                CanvasCu.Children.Add(myExs)

                            ' For the remaining shapes, full ellipses are centred at half the
                            ' sloped reach beyond each end: an outer wall-coloured one and an
                            ' inner opening, each straddling its centre point. With stroke
                            ' thickness 0, only the fill of the outer ellipse shows.
                            Case Else    'rectangle
                                Const Casenes As Integer = 40
                                Dim xs(Casenes) As Single, ys(Casenes) As Single
                                Dim X As Double, dX As Double
                                Dim sXs As Single, sHuw As Single
                                If SideSlope > 0.0 Then
                                    ' Here ExsLeft becomes half the sloped reach: RiseHeight 4 and
                                    ' SideSlope 0.4 give 5, which centres the ellipse at -5,
                                    ' midway between the sloped end and the barrel.
                                    ExsLeft = RiseHeight * 0.5 / SideSlope
                                Else
                                    ExsLeft = 0.0
                                End If
                                CenterY = yMin + DeltaY * 0.5 + Tp
                                CenterX = -ExsLeft
                                sXs = PSpan(CulvNo) * 0.5 + HalfOfExs
                                ' The outer ellipse is one margin larger on both axes, so in the
                                ' example it spans x from -10.2 to 0.2 and in y the span plus a
                                ' margin on each side.
                                sHuw = ExsLeft + HalfOfExs
                                ItemIndex = -1
                                dX = 2 * Math.PI / Casenes
                                X = 0.0
                                ' A full turn in steps of π/20 gives 41 points with the last on
                                ' top of the first; the index check keeps a floating-point extra
                                ' step from writing past slot 40.
                                Do Until X > 2 * Math.PI
                                    ItemIndex += 1
                                    If ItemIndex <= Casenes Then
                                        xs(ItemIndex) = CSng(sHuw * Math.Cos(X) + CenterX)
                                        ys(ItemIndex) = CSng(sXs * Math.Sin(X) + CenterY)
                                    End If
                                    X += dX
                                Loop
                                myExs = New System.Windows.Shapes.Path()
                                myExs.Fill = CulvWallColor
                                myExs.Stroke = CulvWallColor
                                myExs.StrokeThickness = 0.0
                                myExs.IsHitTestVisible = False

                                ' No closing segment is added; the fill closes the figure back to
                                ' the first point.
                                sData = " M " & Convert.ToString(XCanvas(xs(0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(0)), CultureInfo.InvariantCulture)
                                For ItemIndex = 1 To Casenes
                                    sData &= " L " & Convert.ToString(XCanvas(xs(ItemIndex)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(ItemIndex)), CultureInfo.InvariantCulture)
                                Next
                                myExs.Data = Geometry.Parse(sData)
                                If SkewAng(CulvNo) <> 0 Then
                                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                                    ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                                    Dim myGroup = New TransformGroup()
                                    Dim mySkew = New SkewTransform()
                                    mySkew.CenterX = ChartX2
                                    mySkew.CenterY = ChartY2
                                    mySkew.AngleX = SkewAng(CulvNo)
                                    myGroup.Children.Add(mySkew)
                                    Dim myRotate = New RotateTransform()
                                    myRotate.CenterX = ChartX2
                                    myRotate.CenterY = ChartY2
                                    myRotate.Angle = SkewAng(CulvNo)
                                    myGroup.Children.Add(myRotate)
                                    myExs.RenderTransform = myGroup
                                End If
                                CanvasCu.Children.Add(myExs)

                                ' ExsLeft is set to the same half reach again. The inner ellipse
                                ' uses it without the margin, so it runs from -10 to 0 in the
                                ' example and leaves a 0.2 rim of the outer one.
                                If SideSlope > 0.0 Then
                                    ExsLeft = RiseHeight * 0.5 / SideSlope
                                Else
                                    ExsLeft = 0.0
                                End If
                                CenterY = yMin + DeltaY * 0.5 + Tp
                                CenterX = -ExsLeft
                                sXs = PSpan(CulvNo) * 0.5
                                sHuw = ExsLeft
                                ItemIndex = -1
                                dX = 2 * Math.PI / Casenes
                                X = 0.0
                                Do Until X > 2 * Math.PI
                                    ItemIndex += 1
                                    If ItemIndex <= Casenes Then
                                        xs(ItemIndex) = CSng(sHuw * Math.Cos(X) + CenterX)
                                        ys(ItemIndex) = CSng(sXs * Math.Sin(X) + CenterY)
                                    End If
                                    X += dX
                                Loop
                                myExs = New System.Windows.Shapes.Path()
                                myExs.Fill = Brushes.LightGray
                                ' Only the fill follows the HGL state here, because the stroke is
                                ' set to the wall colour after this check in every case.
                                If Not ErrorHGL And CuCurrentCalc(CulvNo) Then
                                    myExs.Fill = HGLBrush
                                    myExs.Stroke = HGLBrush
                                End If
                                myExs.Stroke = CulvWallColor
                                myExs.StrokeThickness = 1.0
                                myExs.IsHitTestVisible = False

                                sData = " M " & Convert.ToString(XCanvas(xs(0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(0)), CultureInfo.InvariantCulture)
                                For ItemIndex = 1 To Casenes
                                    sData &= " L " & Convert.ToString(XCanvas(xs(ItemIndex)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(ItemIndex)), CultureInfo.InvariantCulture)
                                Next
                                myExs.Data = Geometry.Parse(sData)
                                If SkewAng(CulvNo) <> 0 Then
                                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                                    ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                                    Dim myGroup = New TransformGroup()
                                    Dim mySkew = New SkewTransform()
                                    mySkew.CenterX = ChartX2
                                    mySkew.CenterY = ChartY2
                                    mySkew.AngleX = SkewAng(CulvNo)
                                    myGroup.Children.Add(mySkew)
                                    Dim myRotate = New RotateTransform()
                                    myRotate.CenterX = ChartX2
                                    myRotate.CenterY = ChartY2
                                    myRotate.Angle = SkewAng(CulvNo)
                                    myGroup.Children.Add(myRotate)
                                    myExs.RenderTransform = myGroup
                                End If
                                CanvasCu.Children.Add(myExs)

                                If SlopeX > 0.0 Then
                                    ' ExsRight becomes half the right reach: RiseHeight 4 and
                                    ' SlopeX 0.3 give about 6.67, centring the ellipses at about
                                    ' 86.67 for CulvLength 80.
                                    ExsRight = RiseHeight * 0.5 / SlopeX
                                Else
                                    ExsRight = 0.0
                                End If
                                CenterY = yMin + DeltaY * 0.5 + Tp
                                CenterX = CulvLength(CulvNo) + ExsRight
                                sXs = PSpan(CulvNo) * 0.5 + HalfOfExs
                                sHuw = ExsRight + HalfOfExs
                                ItemIndex = -1
                                dX = 2 * Math.PI / Casenes
                                X = 0.0
                                Do Until X > 2 * Math.PI
                                    ItemIndex += 1
                                    If ItemIndex <= Casenes Then
                                        xs(ItemIndex) = CSng(sHuw * Math.Cos(X) + CenterX)
                                        ys(ItemIndex) = CSng(sXs * Math.Sin(X) + CenterY)
                                    End If
                                    X += dX
                                Loop
                                myExs = New System.Windows.Shapes.Path()
                                myExs.Fill = CulvWallColor
                                myExs.Stroke = CulvWallColor
                                myExs.StrokeThickness = 0.0
                                myExs.IsHitTestVisible = False

                                sData = " M " & Convert.ToString(XCanvas(xs(0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(0)), CultureInfo.InvariantCulture)
                                For ItemIndex = 1 To Casenes
                                    sData &= " L " & Convert.ToString(XCanvas(xs(ItemIndex)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(ItemIndex)), CultureInfo.InvariantCulture)
                                Next
                                If SkewAng(CulvNo) <> 0 Then
                                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                                    ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                                    Dim myGroup = New TransformGroup()
                                    Dim mySkew = New SkewTransform()
                                    mySkew.CenterX = ChartX2
                                    mySkew.CenterY = ChartY2
                                    mySkew.AngleX = SkewAng(CulvNo)
                                    myGroup.Children.Add(mySkew)
                                    Dim myRotate = New RotateTransform()
                                    myRotate.CenterX = ChartX2
                                    myRotate.CenterY = ChartY2
                                    myRotate.Angle = SkewAng(CulvNo)
                                    myGroup.Children.Add(myRotate)
                                    myExs.RenderTransform = myGroup
                                End If
                                myExs.Data = Geometry.Parse(sData)
                                CanvasCu.Children.Add(myExs)

                                If SlopeX > 0.0 Then
                                    ExsRight = RiseHeight * 0.5 / SlopeX
                                Else
                                    ExsRight = 0.0
                                End If
                                CenterY = yMin + DeltaY * 0.5 + Tp
                                CenterX = CulvLength(CulvNo) + ExsRight
                                sXs = PSpan(CulvNo) * 0.5
                                ' The inner right ellipse has no margin, so it spans from
                                ' CulvLength to CulvLength + 2 × ExsRight in x, about 80 to 93.33
                                ' in the example.
                                sHuw = ExsRight
                                ItemIndex = -1
                                dX = 2 * Math.PI / Casenes
                                X = 0.0
                                Do Until X > 2 * Math.PI
                                    ItemIndex += 1
                                    If ItemIndex <= Casenes Then
                                        xs(ItemIndex) = CSng(sHuw * Math.Cos(X) + CenterX)
                                        ys(ItemIndex) = CSng(sXs * Math.Sin(X) + CenterY)
                                    End If
                                    X += dX
                                Loop
                                myExs = New System.Windows.Shapes.Path()
                                myExs.Fill = Brushes.LightGray
                                If Not ErrorHGL And CuCurrentCalc(CulvNo) Then
                                    myExs.Fill = HGLBrush
                                    myExs.Stroke = HGLBrush
                                End If
                                myExs.Stroke = CulvWallColor
                                myExs.StrokeThickness = 1.0
                                myExs.IsHitTestVisible = False

                                sData = " M " & Convert.ToString(XCanvas(xs(0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(0)), CultureInfo.InvariantCulture)
                                For ItemIndex = 1 To Casenes
                                    sData &= " L " & Convert.ToString(XCanvas(xs(ItemIndex)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(ItemIndex)), CultureInfo.InvariantCulture)
                                Next
                                If SkewAng(CulvNo) <> 0 Then
                                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                                    ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                                    Dim myGroup = New TransformGroup()
                                    Dim mySkew = New SkewTransform()
                                    mySkew.CenterX = ChartX2
                                    mySkew.CenterY = ChartY2
                                    mySkew.AngleX = SkewAng(CulvNo)
                                    myGroup.Children.Add(mySkew)
                                    Dim myRotate = New RotateTransform()
                                    myRotate.CenterX = ChartX2
                                    myRotate.CenterY = ChartY2
                                    myRotate.Angle = SkewAng(CulvNo)
                                    myGroup.Children.Add(myRotate)
                                    myExs.RenderTransform = myGroup
                                End If
                                myExs.Data = Geometry.Parse(sData)
                                CanvasCu.Children.Add(myExs)

                        End Select

                    ' For any other edge type, end pieces lie inside the barrel ends, from x = 0
                    ' and from x = CulvLength inward. They are sized from half of ExsLeft or
                    ' ExsRight plus a wall margin.
                    Case Else
                        ' For edge types other than 1 and 2, shapes 1 and 7 get rectangles and
                        ' every other shape gets half-ellipses, all lying inside the barrel ends.
                        Select Case CuShape(CulvNo)
                            Case 1, 7   'frame or arch
                                'invert downstream
                                CenterY = yMin + DeltaY * 0.5
                                ' The rectangle spans 0 to ExsLeft / 2 + HalfOfExs in x, and the
                                ' span plus one wall margin on each side in y.
                                CenterX = 0.0 + ExsLeft * 0.5 + HalfOfExs
                                myExs = New System.Windows.Shapes.Path()
                                sData = ""
                                myExs.Fill = Brushes.LightGray
                                myExs.Stroke = CulvWallColor
                                ' With zero stroke thickness only the light-gray fill shows; the
                                ' wall-colour stroke draws nothing.
                                myExs.StrokeThickness = 0
                                myExs.IsHitTestVisible = False
                                ' With ExsLeft 5.25 and HalfOfExs 0.2 this rectangle covers x from
                                ' 0 to 2.825.
                                ChartX1 = XCanvas(0.0)
                                ChartX2 = XCanvas(CenterX)
                                ChartY1 = YCanvas(yMin + DeltaY * 0.5 + PSpan(CulvNo) * 0.5 + HalfOfExs + Tp)
                                ChartY2 = ChartY1
                                sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                ChartY2 = YCanvas(yMin + DeltaY * 0.5 - PSpan(CulvNo) * 0.5 - HalfOfExs + Tp)
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                ChartX2 = ChartX1
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                                If SkewAng(CulvNo) <> 0 Then
                                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                                    ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                                    Dim myGroup = New TransformGroup()
                                    Dim mySkew = New SkewTransform()
                                    mySkew.CenterX = ChartX2
                                    mySkew.CenterY = ChartY2
                                    mySkew.AngleX = SkewAng(CulvNo)
                                    myGroup.Children.Add(mySkew)
                                    Dim myRotate = New RotateTransform()
                                    myRotate.CenterX = ChartX2
                                    myRotate.CenterY = ChartY2
                                    myRotate.Angle = SkewAng(CulvNo)
                                    myGroup.Children.Add(myRotate)
                                    myExs.RenderTransform = myGroup
                                End If
                                myExs.Data = Geometry.Parse(sData)
                                CanvasCu.Children.Add(myExs)

                                'invert upstream
                                CenterY = yMin + DeltaY * 0.5
                                ' The right rectangle mirrors the left from CulvLength inward.
                                ' ExsRight 7 and margin 0.2 put its inner edge at 80 - 3.5 - 0.2 =
                                ' 76.3.
                                CenterX = CulvLength(CulvNo) - ExsRight * 0.5 - HalfOfExs
                                myExs = New System.Windows.Shapes.Path()
                                sData = ""
                                myExs.Fill = Brushes.LightGray
                                myExs.Stroke = CulvWallColor
                                myExs.StrokeThickness = 0
                                myExs.IsHitTestVisible = False
                                ChartX1 = XCanvas(CenterX)
                                ChartX2 = XCanvas(CulvLength(CulvNo))
                                ChartY1 = YCanvas(yMin + DeltaY * 0.5 + PSpan(CulvNo) * 0.5 + HalfOfExs + Tp)
                                ChartY2 = ChartY1
                                sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                ChartY2 = YCanvas(yMin + DeltaY * 0.5 - PSpan(CulvNo) * 0.5 - HalfOfExs + Tp)
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                ChartX2 = ChartX1
                                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                                If SkewAng(CulvNo) <> 0 Then
                                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                                    ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                                    Dim myGroup = New TransformGroup()
                                    Dim mySkew = New SkewTransform()
                                    mySkew.CenterX = ChartX2
                                    mySkew.CenterY = ChartY2
                                    mySkew.AngleX = SkewAng(CulvNo)
                                    myGroup.Children.Add(mySkew)
                                    Dim myRotate = New RotateTransform()
                                    myRotate.CenterX = ChartX2
                                    myRotate.CenterY = ChartY2
                                    myRotate.Angle = SkewAng(CulvNo)
                                    myGroup.Children.Add(myRotate)
                                    myExs.RenderTransform = myGroup
                                End If
                                myExs.Data = Geometry.Parse(sData)
                                CanvasCu.Children.Add(myExs)

                            ' All shapes other than 1 and 7 get a half-ellipse at each barrel end,
                            ' filled by material.
                            Case Else
                                'downstream half of circle
                                Const Casenes As Integer = 40
                                Dim xs(Casenes) As Single, ys(Casenes) As Single
                                Dim sXs As Single, sHuw As Single
                                Dim X As Double, dX As Double
                                ' The left half-ellipse is centred on x = 0 at this barrel's
                                ' offset. ExsLeft 5.25 gives sHuw 2.825, so it reaches from 0 into
                                ' the barrel to 2.825, the same depth as the rectangle used for
                                ' shapes 1 and 7.
                                CenterY = yMin + DeltaY * 0.5 + Tp
                                CenterX = 0.0
                                sXs = PSpan(CulvNo) * 0.5 + HalfOfExs
                                If ExsLeft > 0.0 Then
                                    ' The half-ellipse is half the left reach plus a wall margin
                                    ' wide and bulges into the barrel from x = 0.
                                    sHuw = ExsLeft * 0.5 + HalfOfExs
                                Else
                                    sHuw = 0.0
                                End If
                                ItemIndex = -1
                                dX = Math.PI / Casenes
                                X = -Math.PI / 2.0
                                Do Until X > Math.PI / 2.0
                                    ItemIndex += 1
                                    If ItemIndex <= Casenes Then
                                        xs(ItemIndex) = CSng(sHuw * Math.Cos(X) + CenterX)
                                        ys(ItemIndex) = CSng(sXs * Math.Sin(X) + CenterY)
                                    End If
                                    X += dX
                                Loop
                                myExs = New System.Windows.Shapes.Path()
                                ' Materials 0 and 3 use CulvBrush; every other material uses
                                ' CulvMetalBrush.
                                If CulvMat(CulvNo) = 0 Or CulvMat(CulvNo) = 3 Then
                                    myExs.Fill = CulvBrush
                                    myExs.Stroke = CulvWallColor
                                Else
                                    myExs.Fill = CulvMetalBrush
                                    myExs.Stroke = CulvWallColor
                                End If
                                myExs.StrokeThickness = 0.0
                                myExs.IsHitTestVisible = False

                                sData = " M " & Convert.ToString(XCanvas(xs(0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(0)), CultureInfo.InvariantCulture)
                                For ItemIndex = 1 To Casenes
                                    sData &= " L " & Convert.ToString(XCanvas(xs(ItemIndex)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(ItemIndex)), CultureInfo.InvariantCulture)
                                Next
                                sData &= " L " & Convert.ToString(XCanvas(xs(0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(0)), CultureInfo.InvariantCulture)
                                If SkewAng(CulvNo) <> 0 Then
                                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                                    ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                                    Dim myGroup = New TransformGroup()
                                    Dim mySkew = New SkewTransform()
                                    mySkew.CenterX = ChartX2
                                    mySkew.CenterY = ChartY2
                                    mySkew.AngleX = SkewAng(CulvNo)
                                    myGroup.Children.Add(mySkew)
                                    Dim myRotate = New RotateTransform()
                                    myRotate.CenterX = ChartX2
                                    myRotate.CenterY = ChartY2
                                    myRotate.Angle = SkewAng(CulvNo)
                                    myGroup.Children.Add(myRotate)
                                    myExs.RenderTransform = myGroup
                                End If
                                myExs.Data = Geometry.Parse(sData)
                                CanvasCu.Children.Add(myExs)

                                ReDim xs(Casenes)
                                ReDim ys(Casenes)
                                CenterY = yMin + DeltaY * 0.5 + Tp
                                ' The right half-ellipse is centred on CulvLength and keeps the
                                ' cos ≤ 0 half, so it bulges back into the barrel. ExsRight 7
                                ' gives sHuw 3.7, reaching from 80 back to 76.3.
                                CenterX = CulvLength(CulvNo)
                                sXs = PSpan(CulvNo) * 0.5 + HalfOfExs
                                If ExsRight > 0.0 Then
                                    sHuw = ExsRight * 0.5 + HalfOfExs
                                Else
                                    sHuw = 0.0
                                End If
                                ItemIndex = -1
                                dX = 2 * Math.PI / Casenes
                                X = 0.0
                                Do Until X > 2 * Math.PI
                                    If X >= Math.PI / 2 And X <= Math.PI * 3 / 2 Then
                                        ItemIndex += 1
                                        If ItemIndex <= Casenes Then
                                            xs(ItemIndex) = CSng(sHuw * Math.Cos(X) + CenterX)
                                            ys(ItemIndex) = CSng(sXs * Math.Sin(X) + CenterY)
                                        End If
                                    End If
                                    X += dX
                                Loop
                                myExs = New System.Windows.Shapes.Path()
                                If CulvMat(CulvNo) = 0 Or CulvMat(CulvNo) = 3 Then
                                    myExs.Fill = CulvBrush
                                    myExs.Stroke = CulvWallColor
                                Else
                                    myExs.Fill = CulvMetalBrush
                                    myExs.Stroke = CulvWallColor
                                End If
                                myExs.StrokeThickness = 0.0
                                myExs.IsHitTestVisible = False
                                sData = " M " & Convert.ToString(XCanvas(xs(0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(0)), CultureInfo.InvariantCulture)
                                For ItemIndex = 1 To ItemIndex
                                    sData &= " L " & Convert.ToString(XCanvas(xs(ItemIndex)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(ItemIndex)), CultureInfo.InvariantCulture)
                                Next
                                sData &= " L " & Convert.ToString(XCanvas(xs(0)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ys(0)), CultureInfo.InvariantCulture)
                                If SkewAng(CulvNo) <> 0 Then
                                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                                    ChartY2 = YCanvas(yMin + DeltaY * 0.5 + Tp)
                                    Dim myGroup = New TransformGroup()
                                    Dim mySkew = New SkewTransform()
                                    mySkew.CenterX = ChartX2
                                    mySkew.CenterY = ChartY2
                                    mySkew.AngleX = SkewAng(CulvNo)
                                    myGroup.Children.Add(mySkew)
                                    Dim myRotate = New RotateTransform()
                                    myRotate.CenterX = ChartX2
                                    myRotate.CenterY = ChartY2
                                    myRotate.Angle = SkewAng(CulvNo)
                                    myGroup.Children.Add(myRotate)
                                    myExs.RenderTransform = myGroup
                                End If
                                myExs.Data = Geometry.Parse(sData)
                                CanvasCu.Children.Add(myExs)
                        End Select
                End Select
                'end of invert
            Next QIndex

        End If
        'end of apron

        'plot hgl
        If Not ErrorHGL And CuCurrentCalc(CulvNo) Then
            ' The 0.6 opacity is applied only to the overall HGL shape; the per-barrel bands are
            ' left opaque.
            Dim myTransparency As Double = 0.6
            myFlag = New System.Windows.Shapes.Path()
            ' GStep restarts as in the other barrel loops, so each HGL band lines up with its
            ' barrel.
            GStep = BarrelCount(CulvNo) - 1
            GStep = GStep * -0.5 - 1.0

            Dim YCrest As Single
            ' YCrest is the window's y centre, the line that every Tp offset is measured from; it
            ' is not taken from any elevation.
            YCrest = yMin + DeltaY * 0.5
            CenterX = CulvLength(CulvNo) - ExsRight
            Dim HGLtop As Single, HGLbottom As Single
            ' Both stay zero if BarrelCount is below 1, because the loop then never runs and the
            ' overall shape below starts from zero.
            HGLtop = 0.0
            HGLbottom = 0.0
            ' The loop starts at Barrel = BarrelCount, which has the lowest offset, and ends at
            ' Barrel = 1, which has the highest. HGLtop and HGLbottom therefore bound the whole
            ' barrel stack in world y.
            For Barrel As Integer = BarrelCount(CulvNo) To 1 Step -1
                GStep += 1
                Tp = (PSpan(CulvNo) + 3 * HalfOfExs) * GStep
                'huw
                myFlag = New System.Windows.Shapes.Path()
                myFlag.Stroke = HGLBrush
                myFlag.StrokeThickness = 0
                ' Each barrel's right band is filled with HGLBrush and has no visible outline.
                myFlag.Fill = HGLBrush
                myFlag.IsHitTestVisible = False
                ' The right band starts at CulvLength + XsExs and runs back to where each
                ' shape's end piece meets the barrel.
                ChartX1 = XCanvas(CulvLength(CulvNo) + XsExs)
                ChartY1 = YCanvas(YCrest - PSpan(CulvNo) * 0.5 + Tp)
                If Barrel = BarrelCount(CulvNo) Then
                    HGLtop = CSng(YCrest - PSpan(CulvNo) * 0.5 + Tp)
                End If
                If Barrel = 1 Then
                    HGLbottom = CSng(YCrest + PSpan(CulvNo) * 0.5 + Tp)
                End If
                sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                ' The band's inner end matches each shape's end piece. Shapes 0, 5 and 6 stop at
                ' half the reach, the centre of their ellipses, about 86.67 in the earlier
                ' example; shapes 2, 3 and 4 stop at the flat side of the inner opening, about
                ' 93.13; shapes 1 and 7 stop at CulvLength.
                If (InlEdge(CulvNo) = 2 And SlopeX > 0.0) Then
                    Select Case CuShape(CulvNo)
                        Case 0, 5 'Circle, 42" - 60" RCP
                            ChartX2 = XCanvas(CulvLength(CulvNo) + RiseHeight * 0.5 / SlopeX)
                        Case 6  'RCB
                            ChartX2 = XCanvas(CulvLength(CulvNo) + RiseHeight * 0.5 / SlopeX)

                        Case 1, 7   'frame or arch
                            ChartX2 = XCanvas(CulvLength(CulvNo))
                        Case 2, 3, 4
                            ChartX2 = XCanvas(CulvLength(CulvNo) + RiseHeight / SlopeX - HalfOfExs)
                    End Select
                Else
                    ChartX2 = XCanvas(CulvLength(CulvNo))
                End If
                ' The right band is a rectangle one span tall at this barrel's offset, from the
                ' outer start back to the inner end.
                ChartY2 = ChartY1
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartY2 = YCanvas(YCrest + PSpan(CulvNo) * 0.5 + Tp)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartX2 = ChartX1
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                If SkewAng(CulvNo) <> 0 Then
                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                    ChartY2 = YCanvas(YCrest + Tp)
                    Dim myGroup = New TransformGroup()
                    Dim mySkew = New SkewTransform()
                    mySkew.CenterX = ChartX2
                    mySkew.CenterY = ChartY2
                    mySkew.AngleX = SkewAng(CulvNo)
                    myGroup.Children.Add(mySkew)
                    Dim myRotate = New RotateTransform()
                    myRotate.CenterX = ChartX2
                    myRotate.CenterY = ChartY2
                    myRotate.Angle = SkewAng(CulvNo)
                    myGroup.Children.Add(myRotate)
                    myFlag.RenderTransform = myGroup
                End If
                myFlag.Data = Geometry.Parse(sData)
                CanvasCu.Children.Add(myFlag)

                myFlag = New System.Windows.Shapes.Path()
                myFlag.Stroke = HGLBrush
                myFlag.StrokeThickness = 0
                myFlag.Fill = HGLBrush
                myFlag.IsHitTestVisible = False
                ' When the start condition names a channel, the left band takes that channel's
                ' width, centred on YCrest without the barrel offset, so every barrel redraws the
                ' same band. Any exception falls back to the barrel-width band in the Catch.
                If StartHG(CulvNo).StartsWith("Channel") Then
                    Try
                        ' The channel index is read with Val from the last two characters of
                        ' StartHG.
                        ZCoord = Val(Right(StartHG(CulvNo), 2))
                        ' Val reads only from the start of the text until the first non-digit, so
                        ' a name ending in a letter and one digit, such as Channel3, gives "l3"
                        ' from Right and a value of 0.
                        Select Case ChType(ZCoord)
                            Case 0
                                ' Channel type 0 uses its bottom width as is.
                                D = ChBWidth(ZCoord)
                            Case Else
                                Dim Qx As Single, S As Single, Dep As Single, Dif As Single
                                Dim Save As Integer
                                ' ChannelNumber is switched to the channel being searched and set
                                ' back once the search finishes.
                                Save = ChannelNumber : ChannelNumber = ZCoord
                                Dif = 0.01
                                S = ChDepthDia(ZCoord)
                                ' Searches depth in 0.01 steps up to 0.1 past the channel depth.
                                ' The first depth whose Manning flow reaches ChannelFlow(CulvNo)
                                ' gives the top width. If no depth gets there, D keeps its earlier
                                ' value, which is zero on the first barrel.
                                For Dep = Dif To S + 0.1 Step Dif
                                    Channel.ComputeArea(Dep)
                                    ' Type 3 recomputes Manning's n at each depth as (CompNV /
                                    ' wetted perimeter)^0.667 and stores it as the composite n for
                                    ' row 0.
                                    If ChType(ZCoord) = 3 Then
                                        ChannelManningN(ZCoord) = CSng((CompNV(ZCoord) / ChannelWettedPerimeterTable(ZCoord, 0)) ^ 0.667)
                                        ChannelCompositeNTable(ZCoord, 0) = ChannelManningN(ZCoord)
                                    End If
                                    ' Manning's formula is Q = K·A·R^(2/3)·S^(1/2)/n with R = A/P.
                                    ' ChSlinv is in percent, hence the 0.01. Area 10, perimeter
                                    ' 10, slope 1% and n 0.03 give K × 10 × 1 × 0.1 / 0.03 ≈ 33.3
                                    ' × K.
                                    Qx = CSng(ManningEquationConstant * ChArea(ZCoord, 0) * (ChArea(ZCoord, 0) / ChannelWettedPerimeterTable(ZCoord, 0)) ^ 0.667)
                                    Qx = CSng(Qx * (ChSlinv(ZCoord) * 0.01) ^ 0.5)
                                    Qx = Qx / ChannelManningN(ZCoord)
                                    If Qx >= ChannelFlow(CulvNo) Then
                                        D = ChTopWid(ZCoord, 0)
                                        Exit For
                                    End If
                                Next
                                ChannelNumber = Save
                        End Select
                        ' The band tapers from the channel width at -XsExs to the barrel span at
                        ' the barrel's left end.
                        ChartX1 = XCanvas(-XsExs)
                        ' With D 20 the band starts 10 either side of YCrest, the same for every
                        ' barrel, and narrows to this barrel's span at its inner end.
                        ChartY1 = YCanvas(YCrest - D * 0.5)
                        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                        ChartY2 = YCanvas(YCrest + D * 0.5)
                        ChartX2 = ChartX1
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    Catch
                        ChartX1 = XCanvas(-XsExs)
                        ChartY1 = YCanvas(YCrest - PSpan(CulvNo) * 0.5 + Tp)
                        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                        ChartY2 = YCanvas(YCrest + PSpan(CulvNo) * 0.5 + Tp)
                        ChartX2 = ChartX1
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    End Try
                Else
                    ChartX1 = XCanvas(-XsExs)
                    ChartY1 = YCanvas(YCrest - PSpan(CulvNo) * 0.5 + Tp)
                    sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                    ChartY2 = YCanvas(YCrest + PSpan(CulvNo) * 0.5 + Tp)
                    ChartX2 = ChartX1
                    sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                End If

                ' The inner end on the left mirrors the right band: half the reach for shapes 0, 5
                ' and 6, the flat side of the inner opening at -RiseHeight / SideSlope + HalfOfExs
                ' for shapes 2, 3 and 4, and x = 0 for shapes 1 and 7.
                If InlEdge(CulvNo) = 2 And SideSlope > 0.0 Then
                    Select Case CuShape(CulvNo)
                        Case 0, 5 'Circle, 42" - 60" RCP
                            ChartX2 = XCanvas(-RiseHeight * 0.5 / SideSlope)
                        Case 6  'RCB
                            ChartX2 = XCanvas(-RiseHeight * 0.5 / SideSlope)
                        Case 1, 7   'frame or arch
                            ChartX2 = XCanvas(0.0)
                        Case 2, 3, 4
                            ChartX2 = XCanvas(-RiseHeight / SideSlope + HalfOfExs)
                    End Select
                Else
                    ChartX2 = XCanvas(0.0)
                End If
                ' The path goes from the outer start edge to the inner end's upper corner, then
                ' its lower corner, and back to the start, so a channel width D gives a taper from
                ' D down to the span.
                ChartY2 = YCanvas(YCrest + PSpan(CulvNo) * 0.5 + Tp)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartY2 = YCanvas(YCrest - PSpan(CulvNo) * 0.5 + Tp)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                If SkewAng(CulvNo) <> 0 Then
                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                    ChartY2 = YCanvas(YCrest + Tp)
                    Dim myGroup = New TransformGroup()
                    Dim mySkew = New SkewTransform()
                    mySkew.CenterX = ChartX2
                    mySkew.CenterY = ChartY2
                    mySkew.AngleX = SkewAng(CulvNo)
                    myGroup.Children.Add(mySkew)
                    Dim myRotate = New RotateTransform()
                    myRotate.CenterX = ChartX2
                    myRotate.CenterY = ChartY2
                    myRotate.Angle = SkewAng(CulvNo)
                    myGroup.Children.Add(myRotate)
                    myFlag.RenderTransform = myGroup
                End If
                myFlag.Data = Geometry.Parse(sData)
                CanvasCu.Children.Add(myFlag)

            Next
            'now just plot the HGL trapezoid
            myFlag = New System.Windows.Shapes.Path()
            ' This overall shape is a single Path over the whole barrel stack, added after the
            ' per-barrel bands so it lies on top of them at 0.6 opacity.
            myFlag.Stroke = HGLBrush
            myFlag.StrokeThickness = 1.0
            myFlag.Fill = HGLBrush
            myFlag.Opacity = myTransparency
            myFlag.IsHitTestVisible = False
            ' Overtopping: when the junction HGL is above TopElev, the shaded shape runs from the
            ' right end across the whole crown to -XsExs. Over the crown it widens to the crest
            ' width, which is RdTopWid for top type 1 and CrestLength otherwise.
            If HglJunction(CulvNo) > TopElev(CulvNo) Then
                Dim CrDepth As Single
                If TopType(CulvNo) = 1 Then
                    CrDepth = RdTopWid(CulvNo)
                Else
                    CrDepth = CrestLength(CulvNo)
                End If
                ' HGLtop and HGLbottom come from the barrel loop; one wall margin is added outside
                ' each.
                ChartY1 = HGLtop - HalfOfExs
                If InlEdge(CulvNo) = 2 And SlopeX > 0.0 Then
                    ' The shape starts one wall margin past the right sloped end when there is
                    ' one, else at CulvLength. Unlike the barrel code, ChartX and ChartY here hold
                    ' plot values and pass through XCanvas and YCanvas only as each point is
                    ' written.
                    ChartX1 = CulvLength(CulvNo) + RiseHeight / SlopeX + HalfOfExs
                Else
                    ChartX1 = CulvLength(CulvNo)
                End If
                sData = " M " & Convert.ToString(XCanvas(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
                ' From the start at the stack top, the outline runs in to the right crown edge at
                ' half the crest width, across the crown, out to -XsExs, back along the other
                ' side, and down to the stack bottom. With CulvLength 80 and TopWidth 40 the crown
                ' corners sit at 60 and 20.
                ChartX2 = 0.5 * (CulvLength(CulvNo) + TopWidth(CulvNo))
                ChartY2 = YCrest - 0.5 * CrDepth
                sData &= " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                ChartX2 = 0.5 * (CulvLength(CulvNo) - TopWidth(CulvNo))
                sData &= " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                ChartX2 = -XsExs
                sData &= " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                ChartY2 = YCrest + 0.5 * CrDepth
                sData &= " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                ChartX2 = 0.5 * (CulvLength(CulvNo) - TopWidth(CulvNo))
                sData &= " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                ChartX2 = 0.5 * (CulvLength(CulvNo) + TopWidth(CulvNo))
                sData &= " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                ' The last corner mirrors the start: the stack bottom plus one wall margin, at the
                ' same x as the first point.
                ChartY2 = HGLbottom + HalfOfExs
                ChartX2 = ChartX1
                sData &= " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(XCanvas(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
                If SkewAng(CulvNo) <> 0 Then
                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                    ' Tp still holds the offset of the last barrel from the HGL loop, so the skew
                    ' centre sits at that barrel's offset.
                    ChartY2 = YCanvas(YCrest + Tp)
                    Dim myGroup = New TransformGroup()
                    Dim mySkew = New SkewTransform()
                    mySkew.CenterX = ChartX2
                    mySkew.CenterY = ChartY2
                    mySkew.AngleX = SkewAng(CulvNo)
                    myGroup.Children.Add(mySkew)
                    Dim myRotate = New RotateTransform()
                    myRotate.CenterX = ChartX2
                    myRotate.CenterY = ChartY2
                    myRotate.Angle = SkewAng(CulvNo)
                    myGroup.Children.Add(myRotate)
                    myFlag.RenderTransform = myGroup
                End If
                myFlag.Data = Geometry.Parse(sData)
                CanvasCu.Children.Add(myFlag)

            ElseIf HglJunction(CulvNo) > InvU(CulvNo) + RiseHeight + HalfOfExs Or InlEdge(CulvNo) = 2 Then
                ' This branch runs when the junction HGL is above the upstream soffit plus one
                ' margin, or for edge type 2 regardless of the HGL. InvU 102, RiseHeight 4 and
                ' HalfOfExs 0.2 need more than 106.2. When neither holds, no overall shape is
                ' drawn.
                If TopType(CulvNo) = 1 Then
                    ' ChartY1 first holds the crest edge in plot y; it feeds DpY and is then
                    ' reused for the start point.
                    ChartY1 = YCrest - 0.5 * RdTopWid(CulvNo)
                Else
                    ChartY1 = YCrest - 0.5 * CrestLength(CulvNo)
                End If
                Dim YJut As Single, DpY As Single, XJut As Single, SID1 As Single
                ' YJut is how fast the band widens per unit x, from the edge of the barrel stack
                ' out to the crest edge over half the run. A spread of 8 over a half run of 20
                ' gives 0.4.
                DpY = (ChartY1 - HGLtop) * -1
                XJut = 0.5 * (CulvLength(CulvNo) - TopWidth(CulvNo))
                ' With no run outside the crown, YJut is zero and the wedge gets no spread beyond
                ' the stack.
                If XJut > 0.0 Then
                    YJut = DpY / XJut
                Else
                    YJut = 0.0
                End If
                ' For edge type 2 the slope is measured from TopElev down to the soffit at InvU;
                ' otherwise SlopeX is used.
                SID1 = If(InlEdge(CulvNo) = 2, CSng(TopElev(CulvNo) - InvU(CulvNo) - RiseHeight) / (0.5 * (CulvLength(CulvNo) - TopWidth(CulvNo))), SlopeX)
                ' The wedge starts at the stack top minus one margin, at the same x as the
                ' overtopping shape.
                ChartY1 = HGLtop - HalfOfExs
                If InlEdge(CulvNo) = 2 And SlopeX > 0.0 Then
                    ChartX1 = CulvLength(CulvNo) + RiseHeight / SlopeX + HalfOfExs
                Else
                    ChartX1 = CulvLength(CulvNo)
                End If
                sData = " M " & Convert.ToString(XCanvas(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
                If SID1 > 0.0 Then
                    ' This is the distance beyond the right crown edge where the HGL meets the
                    ' slope. TopElev 110, HglJunction 106 and a slope of 0.4 give 10, so with
                    ' CulvLength 80 and TopWidth 40 the wedge reaches x = 70.
                    ChartX2 = (TopElev(CulvNo) - HglJunction(CulvNo)) / SID1
                    ChartX2 = 0.5 * (CulvLength(CulvNo) + TopWidth(CulvNo)) + ChartX2
                Else
                    ' With no usable slope, the wedge collapses onto the right end.
                    ChartX2 = ChartX1
                End If
                ' XJut is now the wedge length, from the start back to the meeting point. With the
                ' start near 93.53 and the meeting point at 70 it is about 23.53, which the next
                ' line holds to 20.
                XJut = ChartX1 - ChartX2
                ' XJut is held to the half run outside the crown, so the wedge never grows wider
                ' than it is at the crest edge.
                If XJut > 0.5 * (CulvLength(CulvNo) - TopWidth(CulvNo)) Then XJut = 0.5 * (CulvLength(CulvNo) - TopWidth(CulvNo))
                ' The wedge edges spread by XJut × YJut outside the stack: XJut 20 and YJut 0.4
                ' give 8 beyond the top here and 8 beyond the bottom on the next point.
                ChartY2 = HGLtop - XJut * YJut
                sData &= " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                ChartY2 = HGLbottom + XJut * YJut
                sData &= " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                ' The outline closes at the stack bottom plus one margin, mirroring the start
                ' point.
                ChartX2 = ChartX1
                ChartY2 = HGLbottom + HalfOfExs
                sData &= " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(XCanvas(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
                If SkewAng(CulvNo) <> 0 Then
                    ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5)
                    ' Tp still holds the offset of the last barrel from the HGL loop, so the skew
                    ' centre sits at that barrel's offset.
                    ChartY2 = YCanvas(YCrest + Tp)
                    Dim myGroup = New TransformGroup()
                    Dim mySkew = New SkewTransform()
                    mySkew.CenterX = ChartX2
                    mySkew.CenterY = ChartY2
                    mySkew.AngleX = SkewAng(CulvNo)
                    myGroup.Children.Add(mySkew)
                    Dim myRotate = New RotateTransform()
                    myRotate.CenterX = ChartX2
                    myRotate.CenterY = ChartY2
                    myRotate.Angle = SkewAng(CulvNo)
                    myGroup.Children.Add(myRotate)
                    myFlag.RenderTransform = myGroup
                End If
                myFlag.Data = Geometry.Parse(sData)
                CanvasCu.Children.Add(myFlag)

            End If
        End If
        'end of hgl
    End Sub
#End Region

End Class
