' Draws, on Canvas3, the pipes that discharge into the selected line (LineNo), fills the
' surface-flow summary grid for that line, and handles panning, wheel zooming and view switching
' on the same canvas. Drawing works in world units inside the window xMin3..xMax3, yMin3..yMax3,
' which XCanvas3 and YCanvas3 turn into pixels and XWorld3 and YWorld3 turn back. The mouse
' handlers change that window or a view flag and then call DrawSurface to redraw. Panning needs
' MouseDown to record the start point and the original extents before MouseMove shifts them, and
' MouseUp ends it. Panning and zooming set IsEditingSurface, and the refresh button clears it
' before redrawing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Markup
Imports System.Data.OleDb
Imports System.Windows.Controls.Control
Imports System.Windows.Media.Visual
Imports System.Deployment.Internal
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports C1.WPF
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

#Region " Variables "
#End Region

    ''' <summary>
    ''' Each shape is laid out horizontally, running in +X from the centerline point over the
    ''' incoming pipe's length, and is then turned about that point by the incoming line's Bearing
    ''' so it meets the current line at its real angle.
    ''' </summary>
    Public Sub DrawIncomingPipe()
        ' Draws the lines that flow into the current line on canvas 3
        Dim rt As New RotateTransform()
        ' Only lines numbered after LineNo are scanned, and a line counts as incoming when its
        ' DnsLn equals LineNo, so several incoming lines can be drawn in one pass.
        For ConnectingScanIndex = LineNo + 1 To LastLineNo
            If DnsLn(ConnectingScanIndex) = LineNo Then
                'This is an incoming line
                PipeLen = CInt(ReachLengths(ConnectingScanIndex))
                If LType(ConnectingScanIndex) = LineTypes.ltOrifice Then
                    ' The outer band is the span widened by twice InSx times PRise; for example
                    ' PSpan 4, InSx 2 and PRise 1 give 4 + 2*1*2 = 8.
                    PipeSpan = PSpan(ConnectingScanIndex) + InSx(ConnectingScanIndex) * PRise(ConnectingScanIndex) * 2
                    ' A zero width would give an invisible stroke, so the minimum span is
                    ' converted by InchesPerFt and used instead.
                    If PipeSpan = 0 Then PipeSpan = MnPS / InchesPerFt
                    PipeLen = CInt(ReachLengths(ConnectingScanIndex))
                    Dim drain As New Line
                    ' The world width is turned into pixels by multiplying by pixels per world
                    ' unit; 8 units on an 800 px canvas that shows 200 units give 32 px, and the 2
                    ' px floor keeps narrow openings visible.
                    drain.StrokeThickness = PipeSpan * Canvas3.Width / (xMax3 - xMin3)
                    If drain.StrokeThickness < 2 Then drain.StrokeThickness = 2
                    drain.Stroke = Brushes.YellowGreen
                    ' The round cap sits at the far, upstream end and the flat cap at the
                    ' centerline, so the pipe ends squarely against the current line.
                    drain.StrokeStartLineCap = PenLineCap.Round
                    drain.StrokeEndLineCap = PenLineCap.Flat
                    drain.X1 = XCanvas3(CenterlineX + PipeLen)
                    drain.Y1 = YCanvas3(CenterlineY)
                    drain.X2 = XCanvas3(CenterlineX)
                    drain.Y2 = drain.Y1
                    rt = New RotateTransform
                    rt.CenterX = XCanvas3(CenterlineX)
                    rt.CenterY = YCanvas3(CenterlineY)
                    rt.Angle = Bearing(ConnectingScanIndex)
                    drain.RenderTransform = rt
                    Canvas3.Children.Add(drain)

                    ' This narrower stroke of PSpan alone is added after the wider one, so it
                    ' paints over its middle and leaves the wider band showing only along both
                    ' edges.
                    drain = New Line
                    drain.StrokeThickness = PSpan(ConnectingScanIndex) * Canvas3.Width / (xMax3 - xMin3)
                    If drain.StrokeThickness < 2 Then drain.StrokeThickness = 2
                    drain.Stroke = Brushes.OliveDrab
                    drain.StrokeStartLineCap = PenLineCap.Round
                    drain.StrokeEndLineCap = PenLineCap.Flat
                    drain.X1 = XCanvas3(CenterlineX + PipeLen)
                    drain.Y1 = YCanvas3(CenterlineY)
                    drain.X2 = XCanvas3(CenterlineX)
                    drain.Y2 = drain.Y1
                    rt = New RotateTransform
                    rt.CenterX = XCanvas3(CenterlineX)
                    rt.CenterY = YCanvas3(CenterlineY)
                    rt.Angle = Bearing(ConnectingScanIndex)
                    drain.RenderTransform = rt
                    Canvas3.Children.Add(drain)

                    ' The depth check uses the incoming line's DepU.
                    If ResultsAreCurrent And SurfWaterOn And DepU(ConnectingScanIndex) > 0 Then
                        ' The water surface is one closed polygon: it runs down one side from the
                        ' centerline to the far end, crosses the far end with an arc, comes back
                        ' along the other side and closes at the start point.
                        Dim cPath3 As New Path
                        cPath3.Stroke = Brushes.DodgerBlue
                        cPath3.Fill = Brushes.DodgerBlue
                        cPath3.Opacity = 0.7
                        sData = ""
                        Dim Dd, Du As Single
                        ' Dd and Du use the same widening rule as the outer band, with the
                        ' downstream and upstream depths; PSpan 4, InSx 2 and depth 0.5 give 6.
                        Dd = PSpan(ConnectingScanIndex) + InSx(ConnectingScanIndex) * DepD(ConnectingScanIndex) * 2
                        Du = PSpan(ConnectingScanIndex) + InSx(ConnectingScanIndex) * DepU(ConnectingScanIndex) * 2
                        CurrentX = XCanvas3(CenterlineX)
                        CurrentY = YCanvas3(CSng(CenterlineY + Dd * 0.5))
                        ' InvariantCulture keeps the decimal point as '.', so Geometry.Parse reads
                        ' the coordinates correctly under any regional setting.
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        Dim dj1, dj2 As Single
                        If Jump(ConnectingScanIndex) Then
                            ' The heights at the two jump points are measured above InvD plus
                            ' SLInv times the distance along the pipe, then widened by the same
                            ' rule as Dd and Du.
                            Dim hj2 As Single = HgJ2(ConnectingScanIndex) - InvD(ConnectingScanIndex) - SLInv(ConnectingScanIndex) * JmpLoc(ConnectingScanIndex)
                            dj2 = PSpan(ConnectingScanIndex) + InSx(ConnectingScanIndex) * hj2 * 2
                            EndX = XCanvas3(CenterlineX + JmpLoc(ConnectingScanIndex))
                            EndY = YCanvas3(CSng(CenterlineY + dj2 * 0.5))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            Dim hj1 As Single = HgJ1(ConnectingScanIndex) - InvD(ConnectingScanIndex) - SLInv(ConnectingScanIndex) * (JmpLoc(ConnectingScanIndex) + JmpLen(ConnectingScanIndex))
                            dj1 = PSpan(ConnectingScanIndex) + InSx(ConnectingScanIndex) * hj1 * 2
                            EndX = XCanvas3(CenterlineX + JmpLoc(ConnectingScanIndex) + JmpLen(ConnectingScanIndex))
                            EndY = YCanvas3(CSng(CenterlineY + dj1 * 0.5))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        End If
                        EndX = XCanvas3(CenterlineX + PipeLen)
                        EndY = YCanvas3(CSng(CenterlineY + Du * 0.5))
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        Dim rx, ry As Single
                        ' The arc radius is half the upstream width in pixels, with rx equal to
                        ' ry, so the far end is closed by a half circle that matches the stroke's
                        ' round cap.
                        rx = CSng((Du * 0.5 * Canvas3.Width) / (xMax3 - xMin3))
                        ry = rx
                        EndY = YCanvas3(CSng(CenterlineY - Du * 0.5))
                        sData = sData & " A " & Convert.ToString(rx, CultureInfo.InvariantCulture) & "," & Convert.ToString(ry, CultureInfo.InvariantCulture) & ",90,1,1," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        ' The return side visits the jump points in reverse order; dj1 and dj2 are
                        ' set by the first Jump block, which tests the same flag, so they are
                        ' assigned whenever this block uses them.
                        If Jump(ConnectingScanIndex) Then
                            EndX = XCanvas3(CenterlineX + JmpLoc(ConnectingScanIndex) + JmpLen(ConnectingScanIndex))
                            EndY = YCanvas3(CSng(CenterlineY - dj1 * 0.5))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas3(CenterlineX + JmpLoc(ConnectingScanIndex))
                            EndY = YCanvas3(CSng(CenterlineY - dj2 * 0.5))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        End If
                        EndX = CurrentX
                        EndY = YCanvas3(CSng(CenterlineY - Dd * 0.5))
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        rt = New RotateTransform
                        rt.CenterX = XCanvas3(CenterlineX)
                        rt.CenterY = YCanvas3(CenterlineY)
                        rt.Angle = Bearing(ConnectingScanIndex)
                        cPath3.RenderTransform = rt
                        cPath3.Data = Geometry.Parse(sData)
                        Canvas3.Children.Add(cPath3)
                    End If
                Else
                    ' This start value centres the barrels on the centerline; with 3 barrels it is
                    ' -2 and the loop raises it to -1, 0 and 1, and with 2 barrels it goes from
                    ' -1.5 to -0.5 and 0.5.
                    Dim d As Single = BaseNodeCount(ConnectingScanIndex) - 1
                    d = d * -0.5 - 1
                    'Draw each barrel
                    For Z2 As Integer = BaseNodeCount(ConnectingScanIndex) To 1 Step -1
                        d += 1
                        Dim cPath As New Path
                        ' A barrel with zero span is drawn at the minimum size with a dashed
                        ' outline.
                        If PSpan(ConnectingScanIndex) = 0 Then
                            PipeSpan = MnPS / InchesPerFt
                            cPath.StrokeDashArray = LineDashArray
                            cPath.Stroke = LineColor
                        Else
                            PipeSpan = PSpan(ConnectingScanIndex)
                            cPath.Stroke = Brushes.LightGray
                        End If
                        Dim o As Single
                        cPath.StrokeThickness = 0
                        If LType(ConnectingScanIndex) = LineTypes.ltOverflow Then
                            cPath.Stroke = Brushes.DarkGray
                            cPath.Fill = Brushes.Gainsboro
                        Else
                            cPath.Fill = LineBrush
                        End If
                        sData = ""
                        ' Each barrel is offset by 1.1 spans per step, which leaves a gap of one
                        ' tenth of a span between neighbours.
                        o = CSng(PipeSpan * 1.1 * d)
                        CurrentX = XCanvas3(CenterlineX)
                        ' The four corners trace a rectangle PipeLen long and PipeSpan wide,
                        ' centred on the offset o, and the last L returns to the first corner.
                        CurrentY = YCanvas3(CSng(CenterlineY + PipeSpan * 0.5 + o))
                        EndX = XCanvas3(CenterlineX + PipeLen)
                        EndY = CurrentY
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        EndY = YCanvas3(CSng(CenterlineY - PipeSpan * 0.5 + o))
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        EndX = CurrentX
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        rt = New RotateTransform
                        ' CurrentX equals XCanvas3(CenterlineX) here, so the barrels turn about
                        ' the same pivot as the orifice shapes.
                        rt.CenterX = CurrentX
                        rt.CenterY = YCanvas3(CenterlineY)
                        rt.Angle = Bearing(ConnectingScanIndex)
                        cPath.RenderTransform = rt
                        cPath.Data = Geometry.Parse(sData)
                        Canvas3.Children.Add(cPath)
                    Next
                End If
                Dim lb As New Label
                lb.Content = "Line " & ConnectingScanIndex.ToString
                If LId(ConnectingScanIndex) <> "" Then lb.Content = lb.Content & " - " & LId(ConnectingScanIndex)
                lb.Foreground = Brushes.Black
                lb.FontFamily = New FontFamily("Arial")
                lb.FontSize = DefaultFontSize
                ' Measure with unlimited space fills DesiredSize before layout; its height centres
                ' the label on the centerline and its width places the arrow after the text.
                lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim sz As Size = lb.DesiredSize
                ' The label starts 6 times SiFeetFactor world units out along the pipe, so it
                ' clears the current line.
                CurrentX = XCanvas3(CenterlineX + 6 * SiFeetFactor)
                CurrentY = YCanvas3(CenterlineY) - (sz.Height * 0.5)
                rt = New RotateTransform
                ' A RenderTransform centre is in the label's own coordinates, so the pivot is
                ' given relative to the label's top-left corner to turn it about the same
                ' centerline point as the pipe.
                rt.CenterX = XCanvas3(CenterlineX) - CurrentX
                rt.CenterY = YCanvas3(CenterlineY) - CurrentY
                rt.Angle = Bearing(ConnectingScanIndex)
                lb.RenderTransform = rt
                Canvas.SetLeft(lb, CurrentX)
                Canvas.SetTop(lb, CurrentY)
                Canvas3.Children.Add(lb)

                ' The arrow is placed in pixels, not world units, so its size stays fixed when the
                ' view is zoomed.
                Dim cArrow As New Path
                sData = ""
                If LType(ConnectingScanIndex) = LineTypes.ltOrifice Then
                    cArrow.Stroke = Brushes.Black
                Else
                    cArrow.Stroke = Brushes.DodgerBlue
                End If
                cArrow.StrokeThickness = 4
                cArrow.Opacity = 0.5
                ' The arrow begins 20 px past the right edge of the label and is 50 px long; a 60
                ' px label at x 300 gives a line from 380 to 430.
                CurrentX = CurrentX + sz.Width + 20
                EndX = CurrentX + 50
                CurrentY = YCanvas3(CenterlineY)
                EndY = CurrentY
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                ' DrawLineArrow receives the unrotated pixel endpoints, while this path gets its
                ' rotation below.
                DrawLineArrow(CurrentX, EndX, EndY, CurrentY)
                rt = New RotateTransform
                rt.CenterX = XCanvas3(CenterlineX)
                rt.CenterY = YCanvas3(CenterlineY)
                rt.Angle = Bearing(ConnectingScanIndex)
                cArrow.RenderTransform = rt
                cArrow.Data = Geometry.Parse(sData)
                Canvas3.Children.Add(cArrow)
            End If
        Next

    End Sub
#Region " Surface Views "
    ''' <summary>
    ''' Row 0 holds the column captions, row 1 the values for LineNo and row 2 notes in columns 8
    ''' and 9; the notes are cleared first, so no text is left over from a line for which no branch
    ''' below sets them.
    ''' </summary>
    Private Sub UpdateSurfaceData()
        SurfaceDataGrid(2, 8) = ""
        SurfaceDataGrid(2, 9) = ""
        If ResultsAreCurrent And LineNo > 0 Then
            ' All three row headers show the current line number formatted with "##0".
            SurfaceDataGrid.RowHeaders(0, 0) = Format(LineNo, "##0")
            SurfaceDataGrid.RowHeaders(1, 0) = Format(LineNo, "##0")
            SurfaceDataGrid.RowHeaders(2, 0) = Format(LineNo, "##0")
            SurfaceDataGrid(1, 0) = Format(QIn(LineNo), UnitFormat)
            SurfaceDataGrid(1, 1) = Format(QCo(LineNo), UnitFormat)
            SurfaceDataGrid(1, 2) = Format(Qc(LineNo), UnitFormat)
            SurfaceDataGrid(1, 3) = Format(Qby(LineNo), UnitFormat)
            Select Case Inltype(LineNo)
                ' For this inlet type the four spread and depth cells are not applicable.
                Case InletTypes.tyBC
                    SurfaceDataGrid(1, 4) = "n/a"
                    SurfaceDataGrid(1, 5) = "n/a"
                    SurfaceDataGrid(1, 6) = "n/a"
                    SurfaceDataGrid(1, 7) = "n/a"

                Case InletTypes.tyCB_Weir
                    ' The weir case fills only the gutter cells, with depth converted by
                    ' InchesPerFt, and fills them only when WeirOvertop is 1 and the weir has
                    ' length.
                    If WeirOvertop(LineNo) = 1 And WeirLen(LineNo) > 0 Then
                        SurfaceDataGrid(1, 4) = Format(GutterSpread(LineNo), UnitFormat)
                        SurfaceDataGrid(1, 5) = "---"
                        SurfaceDataGrid(1, 6) = Format(GutterDepth(LineNo) * InchesPerFt, InchmmFormat)
                        SurfaceDataGrid(1, 7) = "---"
                    Else
                        SurfaceDataGrid(1, 4) = "n/a"
                        SurfaceDataGrid(1, 5) = "n/a"
                        SurfaceDataGrid(1, 6) = "n/a"
                        SurfaceDataGrid(1, 7) = "n/a"
                    End If
                Case Else
                    SurfaceDataGrid(1, 4) = Format(GutterSpread(LineNo), UnitFormat)
                    SurfaceDataGrid(1, 5) = Format(InletSpread(LineNo), UnitFormat)
                    SurfaceDataGrid(1, 6) = Format(GutterDepth(LineNo) * InchesPerFt, InchmmFormat)
                    SurfaceDataGrid(1, 7) = Format(InletDepth(LineNo) * InchesPerFt, InchmmFormat)
            End Select
        Else
            If LineNo > 0 Then
                SurfaceDataGrid.RowHeaders(0, 0) = Format(LineNo, "##0")
                SurfaceDataGrid.RowHeaders(1, 0) = Format(LineNo, "##0")
                SurfaceDataGrid.RowHeaders(2, 0) = Format(LineNo, "##0")
            Else
                SurfaceDataGrid.RowHeaders(0, 0) = "None"
                SurfaceDataGrid.RowHeaders(1, 0) = "None"
                SurfaceDataGrid.RowHeaders(2, 0) = "None"
            End If
            ' This loop fills columns 0 through Count-3 and stops there, because columns 8 and 9
            ' are written below; it uses the same ConnectingScanIndex variable as the scan loop in
            ' DrawIncomingPipe.
            For ConnectingScanIndex = 0 To SurfaceDataGrid.Columns.Count - 3
                SurfaceDataGrid(1, ConnectingScanIndex) = "----"
            Next
        End If
        ' Column 8 and the inlet name are written whether or not results are current.
        SurfaceDataGrid(1, 8) = InLid(LineNo)
        ' The default captions are restored on every call, so weir captions set for an earlier
        ' line do not carry over.
        SurfaceDataGrid(0, 3) = "= Bypassed"
        SurfaceDataGrid(0, 4) = "Gutter"
        SurfaceDataGrid(0, 5) = "Inlet"
        SurfaceDataGrid(0, 6) = "Gutter"
        SurfaceDataGrid(0, 7) = "Inlet"
        Select Case Inltype(LineNo)
            Case InletTypes.tyC, InletTypes.tyS0, InletTypes.tyBC, InletTypes.tyMultiple_Inlets
                SurfaceDataGrid(1, 9) = GetInletName(Inltype(LineNo))
            Case InletTypes.tyS, InletTypes.tyI, InletTypes.tySweeper, InletTypes.tyBrick
                Select Case InlSag(LineNo)
                    Case 0
                        SurfaceDataGrid(1, 9) = GetInletName(Inltype(LineNo)) & " on Grade"
                        ' The efficiency is Qc over (QIn + QCo) as a whole percent; Qc 3, QIn 4
                        ' and QCo 1 give 60%, and the zero check prevents a division by zero.
                        If QIn(LineNo) + QCo(LineNo) <> 0 And ResultsAreCurrent And LineNo > 0 Then SurfaceDataGrid(2, 9) = Format(Qc(LineNo) / (QIn(LineNo) + QCo(LineNo)) * 100, "0") & "% Efficiency" Else SurfaceDataGrid(2, 9) = ""
                    Case 1
                        SurfaceDataGrid(1, 9) = GetInletName(Inltype(LineNo)) & " in Sag"
                        SurfaceDataGrid(2, 9) = ""
                End Select
            Case InletTypes.tyCB_Weir
                SurfaceDataGrid(1, 9) = GetInletName(Inltype(LineNo))
                If WeirOvertop(LineNo) = 1 And WeirLen(LineNo) > 0 Then
                    SurfaceDataGrid(1, 9) &= " w/ Weir"
                    SurfaceDataGrid(0, 3) = "= Weir Flow"
                    SurfaceDataGrid(0, 4) = "Weir Flow"
                    SurfaceDataGrid(0, 5) = "---"
                    SurfaceDataGrid(0, 6) = "Weir Flow"
                    SurfaceDataGrid(0, 7) = "---"
                End If
        End Select
        ' The note is shown only when both GtL and InL are nonzero and GtL is the shorter of the
        ' two.
        If Inltype(LineNo) = InletTypes.tySweeper And GtL(LineNo) < InL(LineNo) And GtL(LineNo) <> 0 And InL(LineNo) <> 0 Then
            SurfaceDataGrid(2, 8) = "Sweeper"
        End If
        SurfaceDataGrid.Select(-1, -1)
    End Sub
#End Region

#Region " Canvas 3 "
    Private Sub Canvas3_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Canvas3.MouseDown
        MousePoint = Mouse.GetPosition(Canvas3)
        result = VisualTreeHelper.HitTest(Canvas3, MousePoint)
        ' A hit on a named TextBlock switches one of three view pairs and redraws; text with any
        ' other name does nothing.
        If result.VisualHit.GetType() = GetType(TextBlock) Then
            Select Case CStr(result.VisualHit.GetValue(FrameworkElement.NameProperty))
                Case "Inlet"
                    InletView = True
                    DrawSurface()
                Case "Gutter"
                    InletView = False
                    DrawSurface()
                Case "Upstream"
                    UpstreamView = True
                    DrawSurface()
                Case "Downstream"
                    UpstreamView = False
                    DrawSurface()
                Case "ApronSection"
                    ApronSectionView = True
                    DrawSurface()
                Case "ApronPlan"
                    ApronSectionView = False
                    DrawSurface()
            End Select
        ElseIf result.VisualHit.GetType() = GetType(Canvas) Then
            ' A hit on the bare canvas starts a pan instead.
            Canvas3.Cursor = Cursors.ScrollAll
            IsPanningSurface = True
            ' Mouse capture keeps MouseMove and MouseUp arriving while the pointer is outside the
            ' canvas, so the pan does not get stuck.
            Canvas3.CaptureMouse()
            StartX = MousePoint.X
            StartY = MousePoint.Y
            ' The extents at the moment of the press are kept, so each move is measured from the
            ' press and not added to the previous move.
            OrigxMax = xMax3
            OrigxMin = xMin3
            OrigyMax = yMax3
            OrigyMin = yMin3

        End If
    End Sub
    Private Sub Canvas3_MouseMove(sender As Object, e As MouseEventArgs) Handles Canvas3.MouseMove
        MousePoint = Mouse.GetPosition(Canvas3)
        If IsPanningSurface Then
            IsEditingSurface = True
            ' The drag is measured in world units, because both points are converted through the
            ' current window before the difference is taken.
            DragDeltaX = XWorld3(CSng(MousePoint.X)) - XWorld3(CSng(StartX))
            DragDeltaY = YWorld3(CSng(MousePoint.Y)) - YWorld3(CSng(StartY))
            ' The window moves opposite to the drag, so the drawing follows the cursor; dragging
            ' 10 units to the right lowers xMin3 and xMax3 by 10.
            xMin3 = OrigxMin - DragDeltaX
            xMax3 = OrigxMax - DragDeltaX
            yMin3 = OrigyMin - DragDeltaY
            yMax3 = OrigyMax - DragDeltaY
            DrawSurface()
        End If

        ' The section view reports X relative to XZero and Y as an elevation, found from the
        ' offset from YZero plus a reference elevation.
        If BtnSurfSection.IsChecked Then
            XText.Text = "X = " & Format(XWorld3(CSng(MousePoint.X)) - XZero, UnitFormat) & " " & UnitFeet

            ' For an orifice seen from downstream, the reference is InvD plus PRise instead of the
            ' line's end elevation.
            If LType(LineNo) = LineTypes.ltOrifice And UpstreamView = False Then
                YText.Text = "Y = " & Format(YWorld3(CSng(MousePoint.Y)) - YZero + (InvD(LineNo) + PRise(LineNo)), UnitFormat) & " " & UnitFeet
            Else
                YText.Text = "Y = " & Format(YWorld3(CSng(MousePoint.Y)) - YZero + EndElevations(LineNo), UnitFormat) & " " & UnitFeet
            End If

        Else
            XText.Text = "X = " & Format(XWorld3(CSng(MousePoint.X)), UnitFormat) & " " & UnitFeet
            YText.Text = "Y = " & Format(YWorld3(CSng(MousePoint.Y)), UnitFormat) & " " & UnitFeet
        End If
    End Sub
    Private Sub Canvas3_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Canvas3.MouseUp
        ' Releasing any mouse button ends panning, even if no pan was started.
        IsPanningSurface = False
        Canvas3.ReleaseMouseCapture()
        Canvas3.Cursor = Cursors.Arrow
        e.Handled = True
    End Sub
    Private Sub Canvas3_MouseWheel(sender As Object, e As MouseWheelEventArgs) Handles Canvas3.MouseWheel
        IsEditingSurface = True
        ' Each wheel step changes the window by 10% of its span on each side: a 100-unit span
        ' becomes 120 when zooming out and 80 when zooming in.
        DragDeltaX = xMax3 - xMin3
        DragDeltaY = yMax3 - yMin3
        If e.Delta < 0 Then
            xMin3 -= 0.1 * DragDeltaX
            xMax3 += 0.1 * DragDeltaX
            yMin3 -= 0.1 * DragDeltaY
            If BtnSurfPlan.IsChecked Then
                ' In plan view the height is derived from the width through CanvasSizeRatio3,
                ' which keeps the aspect ratio; a 120 wide window with a ratio of 2 gets a height
                ' of 60.
                yMax3 = yMin3 + (xMax3 - xMin3) / CanvasSizeRatio3
            Else
                yMax3 += 0.1 * DragDeltaY
            End If
        ElseIf e.Delta > 0 Then
            ' Zooming in stops with a beep once either span is 1 unit or less, which keeps the
            ' window from shrinking to nothing.
            If DragDeltaX <= 1 Or DragDeltaY <= 1 Then
                Beep()
                Exit Sub
            End If
            xMin3 += 0.1 * DragDeltaX
            xMax3 -= 0.1 * DragDeltaX
            yMin3 += 0.1 * DragDeltaY
            If BtnSurfPlan.IsChecked Then
                yMax3 = yMin3 + (xMax3 - xMin3) / CanvasSizeRatio3

            Else
                yMax3 -= 0.1 * DragDeltaY
            End If
        End If

        DrawSurface()
        e.Handled = True
    End Sub

    Private Sub BtnSurfRefresh_Click(sender As Object, e As RoutedEventArgs) Handles BtnSurfRefresh.Click
        'Button clicked to refresh
        IsEditingSurface = False
        DrawSurface()
    End Sub
#End Region

End Class
