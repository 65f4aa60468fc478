Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

''' <summary>
''' The model view (Canvas1): drawing the reaches, sections, structures, labels and backgrounds,
''' the view extents of the model and plan views, and the status bar reach distance.
''' </summary>
Partial Public Class MainWindow
    Inherits Window

#Region "Model View"

    ''' <summary>
    ''' Redraws the model view from the data: backgrounds, TIN, axes, reaches with their junctions,
    ''' sections and structures, labels and control points. The snap circle and the new section
    ''' line stay on the canvas. RGeometry is rebuilt here from the main reach chain.
    ''' </summary>
    Public Sub RefreshPlan()
        ' Nothing can be placed before the window has sized the canvas (MainWindow_Loaded).
        If Not (Canvas1.Width > 0 And Canvas1.Height > 0) Then Exit Sub
        If xMax = xMin Or yMax = yMin Then DrawingExtents()

        ' The snap circle, the new section line and a label being typed stay.
        For I As Integer = Canvas1.Children.Count - 1 To 0 Step -1
            Dim C As UIElement = Canvas1.Children(I)
            If Not (C Is SnapCir Or C Is NewChSec Or TypeOf C Is TextBox) Then Canvas1.Children.RemoveAt(I)
        Next

        ' Backgrounds go first, so the model is drawn over them.
        If DXFBackOn Then
            DrawDXFBack(Canvas1, False)
        ElseIf XMLBackOn Then
            DrawXMLBack(Canvas1, False)
        End If
        If SurfaceON And TINVisibility.IsChecked Then DrawTINSurface()
        DrawXYAxis()

        ' Reaches
        For R As Integer = 1 To TotRch
            Dim Pn As New Path
            Pn.Name = "Reach" & Format(R, "000")
            Pn.StrokeThickness = 4
            Pn.StrokeStartLineCap = PenLineCap.Round
            Pn.StrokeEndLineCap = PenLineCap.Round
            If R = RchNo And ImEditingReach Then Pn.Stroke = EditLineColor Else Pn.Stroke = ReachColor
            If ImAddingSections Then
                Pn.Cursor = Cursors.Arrow
            Else
                Pn.Cursor = Cursors.Hand
                Pn.ToolTip = "Reach " & R.ToString & If(ReachId(R) <> "", " (" & ReachId(R) & ")", "") & ", L = " & Format(ChRlc(R), "0.#") & " " & UnitFeet
            End If
            Pn.Data = Geometry.Parse(" M " & Convert.ToString(XCanvas(XcrdRD(R)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(YcrdRD(R)), CultureInfo.InvariantCulture) & ReachPathData(R))
            Canvas1.Children.Add(Pn)
            If MenuReachNumbers.IsChecked Then
                Dim tbr As New TextBlock
                tbr.Name = "RchLab" & Format(R, "000")
                tbr.Text = R.ToString
                tbr.Foreground = Brushes.DarkBlue
                tbr.FontWeight = FontWeights.Bold
                tbr.IsHitTestVisible = False
                Canvas.SetLeft(tbr, XCanvas((XcrdR(R) + XcrdRD(R)) * 0.5) + 6)
                Canvas.SetTop(tbr, YCanvas((YcrdR(R) + YcrdRD(R)) * 0.5) + 2)
                Canvas1.Children.Add(tbr)
            End If
        Next
        BuildReachGeometry()
        For R As Integer = 1 To TotRch
            AddReachJunctions(R)
        Next

        ' Sections
        For S As Integer = 1 To TotSec
            If SectionType(S) = "Bridge" Or SectionType(S) = "Culvert" Or SectionType(S) = "Weir" Then DrawBrCulvSectionLine(S)
            Dim SecPath As New Path
            SecPath.Name = "Section" & Format(S, "000")
            If S = SecNo Then SecPath.Stroke = EditLineColor Else SecPath.Stroke = Brushes.DarkSlateBlue
            SecPath.StrokeThickness = 1.5
            SecPath.Fill = Brushes.White
            SecPath.Cursor = Cursors.Hand
            SecPath.ToolTip = "Section " & S.ToString & ", River Sta " & Format(RiverSta(S), "0.#") & " (" & SectionType(S) & ")"
            Dim sData As String = " M " & Convert.ToString(XCanvas(XcrdSB(S)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(YcrdSB(S)), CultureInfo.InvariantCulture) & " L " & Convert.ToString(XCanvas(XcrdST(S)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(YcrdST(S)), CultureInfo.InvariantCulture)
            ' The circle sits at XcrdSC, SecCirRad beyond the end of the line.
            Dim CircWid As Double = SecCirRad * Canvas1.Width / (xMax - xMin)
            If CircWid > 14 Then CircWid = 14
            If CircWid < 6 Then CircWid = 6
            If MenuSectionNumbers.IsChecked Then
                Dim Cx As Double = XCanvas(XcrdSC(S)), Cy As Double = YCanvas(YcrdSC(S))
                sData &= " M " & Convert.ToString(Cx + CircWid, CultureInfo.InvariantCulture) & "," & Convert.ToString(Cy - 0.01, CultureInfo.InvariantCulture) & " A " & Convert.ToString(CircWid, CultureInfo.InvariantCulture) & "," & Convert.ToString(CircWid, CultureInfo.InvariantCulture) & ",0,1,0," & Convert.ToString(Cx + CircWid, CultureInfo.InvariantCulture) & "," & Convert.ToString(Cy, CultureInfo.InvariantCulture)
            End If
            SecPath.Data = Geometry.Parse(sData)
            Canvas1.Children.Add(SecPath)
            If MenuSectionNumbers.IsChecked Then
                Dim tbx As New TextBlock
                tbx.Name = "Section" & Format(S, "000")
                tbx.Text = S.ToString
                tbx.Cursor = Cursors.Hand
                tbx.Foreground = SecPath.Stroke
                tbx.FontSize = CircWid
                tbx.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Canvas.SetLeft(tbx, XCanvas(XcrdSC(S)) - tbx.DesiredSize.Width * 0.5)
                Canvas.SetTop(tbx, YCanvas(YcrdSC(S)) - tbx.DesiredSize.Height * 0.5)
                Canvas1.Children.Add(tbx)
            End If
        Next

        ' Overbanks: lines through the left and right bank stations of the sections, each placed
        ' on its section line from the centre line (CLSta) along the ST to SB direction.
        If MenuOverbanks.IsChecked Then
            Dim sL As String = "", sR As String = ""
            For S As Integer = 1 To TotSec
                Dim Ux As Double = XcrdSB(S) - XcrdST(S), Uy As Double = YcrdSB(S) - YcrdST(S)
                Dim Ul As Double = Math.Sqrt(Ux * Ux + Uy * Uy)
                If Ul = 0 Or BStaR(S) <= BStaL(S) Then Continue For
                Ux /= Ul : Uy /= Ul
                XcrdSLOB(S) = XcrdSCL(S) + (BStaL(S) - CLSta(S)) * Ux : YcrdSLOB(S) = YcrdSCL(S) + (BStaL(S) - CLSta(S)) * Uy
                XcrdSROB(S) = XcrdSCL(S) + (BStaR(S) - CLSta(S)) * Ux : YcrdSROB(S) = YcrdSCL(S) + (BStaR(S) - CLSta(S)) * Uy
                sL &= If(sL = "", " M ", " L ") & Convert.ToString(XCanvas(XcrdSLOB(S)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(YcrdSLOB(S)), CultureInfo.InvariantCulture)
                sR &= If(sR = "", " M ", " L ") & Convert.ToString(XCanvas(XcrdSROB(S)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(YcrdSROB(S)), CultureInfo.InvariantCulture)
            Next
            If sL <> "" Then
                Dim Ob As New Path
                Ob.Name = "Overbanks"
                Ob.Stroke = Brushes.DarkGreen
                Ob.StrokeThickness = 1.5
                Ob.StrokeDashArray = LineDashArray
                Ob.IsHitTestVisible = False
                Ob.Data = Geometry.Parse(sL & sR)
                Canvas1.Children.Add(Ob)
            End If
        End If

        ' User labels
        If MenuUserDefinedLables.IsChecked Then
            For L As Integer = 1 To LbIndex
                Dim tbl As New TextBlock
                tbl.Name = "UserLab" & Format(L, "00")
                tbl.Text = MyLabel(L).Text
                If MyLabel(L).FName IsNot Nothing Then tbl.FontFamily = MyLabel(L).FName
                If MyLabel(L).FSize > 0 Then tbl.FontSize = MyLabel(L).FSize
                If L = SelectedLabelNo Then
                    tbl.Foreground = EditLineColor
                ElseIf MyLabel(L).FColor IsNot Nothing Then
                    tbl.Foreground = MyLabel(L).FColor
                End If
                tbl.Cursor = Cursors.Hand
                Canvas.SetLeft(tbl, XCanvas(MyLabel(L).X))
                Canvas.SetTop(tbl, YCanvas(MyLabel(L).Y))
                Canvas1.Children.Add(tbl)
            Next
        End If

        If BackMapOn Then DrawControlPts()
    End Sub

    ''' <summary>
    ''' RGeometry, in canvas units: the main reach chain, from reach 1 upstream while each reach
    ''' drains into the one before. River stations are measured along it (SetSectionAutomatically,
    ''' GetRiverStation, the section editing on the model view).
    ''' </summary>
    Private Sub BuildReachGeometry()
        Dim sMain As String = ""
        For R As Integer = 1 To TotRch
            If DnsRn(R) <> R - 1 Then Exit For
            If R = 1 Then sMain = " M " & Convert.ToString(XCanvas(XcrdRD(R)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(YcrdRD(R)), CultureInfo.InvariantCulture)
            sMain &= ReachPathData(R)
        Next
        If sMain <> "" Then
            RGeometry = PathGeometry.CreateFromGeometry(Geometry.Parse(sMain))
        Else
            RGeometry = New PathGeometry
        End If
    End Sub

    ''' <summary>
    ''' Path data of reach R from its downstream end (not included) to its upstream end: a quadratic
    ''' curve through the PI for a curved reach, as the plan view draws it, else a straight line.
    ''' </summary>
    Private Function ReachPathData(R As Integer) As String
        If Rlc(R) > MinChannelLength And DnsRn(R) > 0 And Math.Abs(AngRPt(R)) > MinCurvAng And (XCrdRPI(R) <> 0 Or YCrdRPI(R) <> 0) Then
            Return " Q " & Convert.ToString(XCanvas(XCrdRPI(R)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(YCrdRPI(R)), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvas(XcrdR(R)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(YcrdR(R)), CultureInfo.InvariantCulture)
        End If
        Return " L " & Convert.ToString(XCanvas(XcrdR(R)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(YcrdR(R)), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Junction markers of reach R: a circle "RJnnn" at its upstream end, where further reaches
    ''' join, and one at the downstream end of the model for a reach that drains into none.
    ''' </summary>
    Public Sub AddReachJunctions(R As Integer)
        If R < 1 Or R > TotRch Then Exit Sub
        For E As Integer = 0 To 1
            If E = 1 And DnsRn(R) <> 0 Then Exit For
            RChJ = New Ellipse
            RChJ.Name = "RJ" & Format(R, "000")
            RChJ.Width = 10
            RChJ.Height = 10
            RChJ.Fill = Brushes.White
            RChJ.Stroke = ReachColor
            RChJ.StrokeThickness = 2
            RChJ.ToolTip = If(E = 0, "Upstream end of Reach ", "Downstream end of Reach ") & R.ToString
            Dim Px As Double = If(E = 0, XCanvas(XcrdR(R)), XCanvas(XcrdRD(R)))
            Dim Py As Double = If(E = 0, YCanvas(YcrdR(R)), YCanvas(YcrdRD(R)))
            Canvas.SetLeft(RChJ, Px - 5)
            Canvas.SetTop(RChJ, Py - 5)
            Canvas1.Children.Add(RChJ)
        Next
    End Sub

    ''' <summary>
    ''' World x and y axes along the bottom and left edges of the model view, with ticks and
    ''' coordinate labels about every 100 pixels. They take no mouse input.
    ''' </summary>
    Private Sub DrawXYAxis()
        If Not (Canvas1.Width > 0 And Canvas1.Height > 0) Or xMax <= xMin Or yMax <= yMin Then Exit Sub
        Dim Axis As New Path
        Axis.Name = "Axis"
        Axis.Stroke = Brushes.Gray
        Axis.StrokeThickness = 1
        Axis.IsHitTestVisible = False
        ' A round tick spacing: 1, 2 or 5 times a power of ten, near 100 pixels.
        Dim Raw As Double = 100 * (xMax - xMin) / Canvas1.Width
        Dim Pow As Double = 10 ^ Math.Floor(Math.Log10(Raw))
        Dim Tick As Double = Pow
        If Raw / Pow > 5 Then
            Tick = 10 * Pow
        ElseIf Raw / Pow > 2 Then
            Tick = 5 * Pow
        ElseIf Raw / Pow > 1 Then
            Tick = 2 * Pow
        End If
        Dim B As Double = Canvas1.Height - 1
        Dim sData As String = " M 1," & Convert.ToString(B, CultureInfo.InvariantCulture) & " L " & Convert.ToString(Canvas1.Width, CultureInfo.InvariantCulture) & "," & Convert.ToString(B, CultureInfo.InvariantCulture) & " M 1," & Convert.ToString(B, CultureInfo.InvariantCulture) & " L 1,0"
        Dim V As Double = Math.Ceiling(xMin / Tick) * Tick
        While V <= xMax
            Dim Cx As Double = XCanvas(V)
            sData &= " M " & Convert.ToString(Cx, CultureInfo.InvariantCulture) & "," & Convert.ToString(B, CultureInfo.InvariantCulture) & " L " & Convert.ToString(Cx, CultureInfo.InvariantCulture) & "," & Convert.ToString(B - 6, CultureInfo.InvariantCulture)
            AxisLabel(Format(V, "0"), Cx + 2, B - 18)
            V += Tick
        End While
        V = Math.Ceiling(yMin / Tick) * Tick
        While V <= yMax
            Dim Cy As Double = YCanvas(V)
            sData &= " M 1," & Convert.ToString(Cy, CultureInfo.InvariantCulture) & " L 7," & Convert.ToString(Cy, CultureInfo.InvariantCulture)
            AxisLabel(Format(V, "0"), 9, Cy - 8)
            V += Tick
        End While
        Axis.Data = Geometry.Parse(sData)
        Canvas1.Children.Add(Axis)
    End Sub

    Private Sub AxisLabel(Txt As String, Lx As Double, Ly As Double)
        Dim tb As New TextBlock
        tb.Text = Txt
        tb.FontSize = 9
        tb.Foreground = Brushes.Gray
        tb.IsHitTestVisible = False
        Canvas.SetLeft(tb, Lx)
        Canvas.SetTop(tb, Ly)
        Canvas1.Children.Add(tb)
    End Sub

#End Region

#Region "Extents"

    ''' <summary>
    ''' Widens the shorter side of the extents equally on both sides so that one world unit spans
    ''' as many pixels in x as in y on a canvas of the given width-to-height ratio.
    ''' </summary>
    Private Shared Sub FitAspect(ByRef X0 As Double, ByRef X9 As Double, ByRef Y0 As Double, ByRef Y9 As Double, Ratio As Double)
        If Double.IsNaN(Ratio) Or Double.IsInfinity(Ratio) Or Ratio <= 0 Then Ratio = 1
        If (X9 - X0) / Ratio >= (Y9 - Y0) Then
            Dim Grow As Double = ((X9 - X0) / Ratio - (Y9 - Y0)) * 0.5
            Y9 += Grow : Y0 -= Grow
        Else
            Dim Grow As Double = ((Y9 - Y0) * Ratio - (X9 - X0)) * 0.5
            X9 += Grow : X0 -= Grow
        End If
    End Sub

    ''' <summary>
    ''' Bounds of the model in world units: reach ends and PIs, section lines and markers, labels.
    ''' False when there is nothing to measure.
    ''' </summary>
    Private Function GetModelBounds(ByRef X0 As Double, ByRef Y0 As Double, ByRef X9 As Double, ByRef Y9 As Double) As Boolean
        Dim Pts As New List(Of Point)
        For R As Integer = 1 To TotRch
            Pts.Add(New Point(XcrdR(R), YcrdR(R)))
            Pts.Add(New Point(XcrdRD(R), YcrdRD(R)))
            If XCrdRPI(R) <> 0 Or YCrdRPI(R) <> 0 Then Pts.Add(New Point(XCrdRPI(R), YCrdRPI(R)))
        Next
        For S As Integer = 1 To TotSec
            Pts.Add(New Point(XcrdSB(S), YcrdSB(S)))
            Pts.Add(New Point(XcrdST(S), YcrdST(S)))
            Pts.Add(New Point(XcrdSC(S), YcrdSC(S)))
        Next
        For L As Integer = 1 To LbIndex
            Pts.Add(New Point(MyLabel(L).X, MyLabel(L).Y))
        Next
        If Pts.Count = 0 Then Return False
        X0 = Pts.Min(Function(P) P.X) : X9 = Pts.Max(Function(P) P.X)
        Y0 = Pts.Min(Function(P) P.Y) : Y9 = Pts.Max(Function(P) P.Y)
        Return True
    End Function

    ''' <summary>
    ''' Zooms the model view to everything in it: the raster map when one is shown, else the model
    ''' padded by 10% (and any DXF, LandXML or TIN background with it), else the start-up extents.
    ''' </summary>
    Public Sub DrawingExtents()
        CanvasSizeRatio = Canvas1.ActualWidth / Canvas1.ActualHeight
        If BackMapOn And Not DXFBackOn And Not XMLBackOn Then
            xMin = MapxMin : xMax = MapxMax : yMin = MapyMin : yMax = MapyMax
            SetDx = MapxMax - MapxMin
            ibScaleFactor = 1
            TotMoveX = 0 : TotMoveY = 0
            scale.ScaleX = 1 : scale.ScaleY = 1
            move.X = 0 : move.Y = 0
            ib.Transform = MapTrGrp
            Exit Sub
        End If
        Dim X0, Y0, X9, Y9 As Double
        If GetModelBounds(X0, Y0, X9, Y9) Then
            ' A single point or short reach gets 10 units each way, so the span is never zero.
            If X9 - X0 < 20 * SIFt And Y9 - Y0 < 20 * SIFt Then
                X0 -= 10 * SIFt : X9 += 10 * SIFt : Y0 -= 10 * SIFt : Y9 += 10 * SIFt
            End If
            xMin = X0 - 0.1 * (X9 - X0) : xMax = X9 + 0.1 * (X9 - X0)
            yMin = Y0 - 0.1 * (Y9 - Y0) : yMax = Y9 + 0.1 * (Y9 - Y0)
            FitAspect(xMin, xMax, yMin, yMax, CanvasSizeRatio)
        ElseIf DXFBackOn Or XMLBackOn Then
            DrawingExtentsBackground()
        ElseIf SurfaceON Then
            DrawingExtentsTIN()
        Else
            xMin = DefxMin : xMax = DefxMax : yMin = DefyMin
            yMax = yMin + (xMax - xMin) / If(CanvasSizeRatio > 0 And Not Double.IsInfinity(CanvasSizeRatio), CanvasSizeRatio, 1)
        End If
    End Sub

    ''' <summary>
    ''' Zooms the model view to the TIN surface, padded by 5%.
    ''' </summary>
    Public Sub DrawingExtentsTIN()
        If Not SurfaceON Or xMax3DS <= xMin3DS Then Exit Sub
        CanvasSizeRatio = Canvas1.ActualWidth / Canvas1.ActualHeight
        xMin = xMin3DS - 0.05 * (xMax3DS - xMin3DS) : xMax = xMax3DS + 0.05 * (xMax3DS - xMin3DS)
        yMin = yMin3DS - 0.05 * (yMax3DS - yMin3DS) : yMax = yMax3DS + 0.05 * (yMax3DS - yMin3DS)
        FitAspect(xMin, xMax, yMin, yMax, CanvasSizeRatio)
    End Sub

    ''' <summary>
    ''' Zooms the model view to the DXF background (which wins over a LandXML one), padded by 5%;
    ''' with a raster map, to the map. With none, the view is only refitted to the canvas.
    ''' </summary>
    Public Sub DrawingExtentsBackground()
        CanvasSizeRatio = Canvas1.ActualWidth / Canvas1.ActualHeight
        If DXFBackOn Then
            xMin = DXFMinX - 0.05 * (DXFMaxX - DXFMinX) : xMax = DXFMaxX + 0.05 * (DXFMaxX - DXFMinX)
            yMin = DXFMinY - 0.05 * (DXFMaxY - DXFMinY) : yMax = DXFMaxY + 0.05 * (DXFMaxY - DXFMinY)
        ElseIf XMLBackOn Then
            xMin = XMLMinX - 0.05 * (XMLMaxX - XMLMinX) : xMax = XMLMaxX + 0.05 * (XMLMaxX - XMLMinX)
            yMin = XMLMinY - 0.05 * (XMLMaxY - XMLMinY) : yMax = XMLMaxY + 0.05 * (XMLMaxY - XMLMinY)
        ElseIf BackMapOn Then
            DrawingExtents()
            Exit Sub
        End If
        FitAspect(xMin, xMax, yMin, yMax, CanvasSizeRatio)
    End Sub

    ''' <summary>
    ''' Zooms the plan view (CanvasPl) to the model, padded by 10%; with no model, to the raster
    ''' map, DXF, LandXML or TIN background, else to the model view's extents.
    ''' </summary>
    Public Sub DrawingExtentsPlan()
        Dim Ratio As Double = CanvasPl.ActualWidth / CanvasPl.ActualHeight
        Dim X0, Y0, X9, Y9 As Double
        If BackMapOn And Not DXFBackOn And Not XMLBackOn Then
            xMinP = MapxMin : xMaxP = MapxMax : yMinP = MapyMin : yMaxP = MapyMax
            ibpScaleFactor = 1
            TotMoveXp = 0 : TotMoveYp = 0
            scalep.ScaleX = 1 : scalep.ScaleY = 1
            movep.X = 0 : movep.Y = 0
            ibp.Transform = MapTrGrpp
            Exit Sub
        ElseIf GetModelBounds(X0, Y0, X9, Y9) Then
            If X9 - X0 < 20 * SIFt And Y9 - Y0 < 20 * SIFt Then
                X0 -= 10 * SIFt : X9 += 10 * SIFt : Y0 -= 10 * SIFt : Y9 += 10 * SIFt
            End If
            ' Channel widths reach past the section lines, so the padding is wider than the model
            ' view's.
            Dim Px As Double = 0.15 * (X9 - X0), Py As Double = 0.15 * (Y9 - Y0)
            X0 -= Px : X9 += Px : Y0 -= Py : Y9 += Py
        ElseIf DXFBackOn Then
            X0 = DXFMinX : X9 = DXFMaxX : Y0 = DXFMinY : Y9 = DXFMaxY
        ElseIf XMLBackOn Then
            X0 = XMLMinX : X9 = XMLMaxX : Y0 = XMLMinY : Y9 = XMLMaxY
        ElseIf SurfaceON And xMax3DS > xMin3DS Then
            X0 = xMin3DS : X9 = xMax3DS : Y0 = yMin3DS : Y9 = yMax3DS
        Else
            X0 = xMin : X9 = xMax : Y0 = yMin : Y9 = yMax
        End If
        FitAspect(X0, X9, Y0, Y9, Ratio)
        xMinP = X0 : xMaxP = X9 : yMinP = Y0 : yMaxP = Y9
    End Sub

    ''' <summary>
    ''' Bounds of the model for printing the model view: X1, Y1 the lower left and X2, Y2 the upper
    ''' right corner, in world units.
    ''' </summary>
    Private Sub GetPrintPlanRect()
        Dim X0, Y0, X9, Y9 As Double
        If Not GetModelBounds(X0, Y0, X9, Y9) Then X0 = xMin : X9 = xMax : Y0 = yMin : Y9 = yMax
        X1 = X0 : Y1 = Y0 : X2 = X9 : Y2 = Y9
    End Sub

    ''' <summary>
    ''' As GetPrintPlanRect, for the plan view: the model and the channel edges that PlotPlan drew.
    ''' </summary>
    Private Sub GetPrintPlanRectPl()
        Dim X0, Y0, X9, Y9 As Double
        If Not GetModelBounds(X0, Y0, X9, Y9) Then X0 = xMinP : X9 = xMaxP : Y0 = yMinP : Y9 = yMaxP
        If ChEdgeLX IsNot Nothing And ChEdgeRX IsNot Nothing Then
            For S As Integer = 1 To Math.Min(TotSec, UBound(ChEdgeLX))
                For Each P As Point In {New Point(ChEdgeLX(S), ChEdgeLY(S)), New Point(ChEdgeRX(S), ChEdgeRY(S))}
                    If P.X = 0 And P.Y = 0 Then Continue For
                    X0 = Math.Min(X0, P.X) : X9 = Math.Max(X9, P.X)
                    Y0 = Math.Min(Y0, P.Y) : Y9 = Math.Max(Y9, P.Y)
                Next
            Next
        End If
        X1 = X0 : Y1 = Y0 : X2 = X9 : Y2 = Y9
    End Sub

#End Region

#Region "Status Bar"

    ''' <summary>
    ''' Shows the channel reach length of the current section (its distance to the next section
    ''' downstream) in the status bar.
    ''' </summary>
    Public Sub StatusbarReachDistance()
        If SecNo < 1 Or SecNo > TotSec Then
            StatusBarSecL.Text = ""
        Else
            StatusBarSecL.Text = "Reach L = " & Format(RlCh(SecNo), "0.#") & " " & UnitFeet
        End If
    End Sub

#End Region

End Class
