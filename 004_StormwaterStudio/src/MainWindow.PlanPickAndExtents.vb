' Handles the plan view's pick and extents buttons and its mouse-wheel zoom, all of which rewrite
' the shared world window xMin, xMax, yMin and yMax before a redraw. The pick button ends whatever
' drawing or editing mode is active. On the way it commits a pending text-box label with undo data
' and discards a drainage area that has too few points. The extents button picks one of three
' fitting routines, depending on whether lines exist, a surface is loaded, or a DXF or XML
' background is on. Each fitting routine pads a bounding box, widens the shorter axis to the
' canvas aspect ratio, and resets label scaling through UDefLabScaleFactor and SetDxLab, which the
' wheel handler later reads back.
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes


Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "LoadandCloseWindow"

    Private Sub PickBut_Click(sender As Object, e As RoutedEventArgs) Handles PickBut.Click
        ' A control point still being added is abandoned by stepping ControlPtIndex back by one.
        If ImAddingControlPt = True Then
            ImAddingControlPt = False
            ControlPtIndex -= 1
        End If
        Canvas1.ToolTip = Nothing
        ' While a label is being added or edited, its text lives in an on-canvas TextBox named
        ' "NewTb". Only the first such box with non-empty text is committed, because VB treats a
        ' string compared with Nothing as an empty string.
        If ImAddingText = True Or ImEditingText = True Then
            Dim TagStr As String
            Dim MyTB As TextBox
            For Each MyTB In Canvas1.Children.OfType(Of TextBox)()
                TagStr = MyTB.GetValue(FrameworkElement.NameProperty)
                If TagStr = "NewTb" And MyTB.Text <> Nothing Then
                    ' SaveUndo runs before MyLabel is changed, so the undo entry holds the state
                    ' before the label change; redo is turned off once this new change is
                    ' recorded.
                    SaveUndo()
                    ButRedo.IsEnabled = False
                    ButUndo.IsEnabled = True
                    If ImAddingText = True Then
                        ButUndo.ToolTip = "Undo Add Label"
                        ButRedo.ToolTip = "Redo Add Label"
                        ' LbIndex is incremented before use, so labels occupy slots from 1 upward,
                        ' matching the 1 To LbIndex scan in DrawingExtents.
                        LbIndex += 1
                        ' The box's Left and Top values are passed through Xworld and Yworld
                        ' before they are stored, along with the font family, size and brush.
                        MyLabel(LbIndex).X = Xworld(MyTB.GetValue(Window.LeftProperty))
                        MyLabel(LbIndex).Y = Yworld(MyTB.GetValue(Window.TopProperty))
                        MyLabel(LbIndex).Text = MyTB.Text
                        MyLabel(LbIndex).FName = MyTB.FontFamily
                        MyLabel(LbIndex).FSize = MyTB.FontSize
                        MyLabel(LbIndex).FColor = MyTB.Foreground
                    Else
                        ButUndo.ToolTip = "Undo Edit Label"
                        ButRedo.ToolTip = "Redo Edit Label"
                        ' In edit mode the existing slot SelectedLabelNo is overwritten in place,
                        ' and LbIndex is left unchanged.
                        MyLabel(SelectedLabelNo).X = Xworld(MyTB.GetValue(Window.LeftProperty))
                        MyLabel(SelectedLabelNo).Y = Yworld(MyTB.GetValue(Window.TopProperty))
                        MyLabel(SelectedLabelNo).Text = MyTB.Text
                        MyLabel(SelectedLabelNo).FName = MyTB.FontFamily
                        MyLabel(SelectedLabelNo).FSize = MyTB.FontSize
                        MyLabel(SelectedLabelNo).FColor = MyTB.Foreground
                    End If
                    ' The undo and redo captions are saved at the current urIndex entry next to
                    ' the undo data.
                    undoToolTip(urIndex) = ButUndo.ToolTip
                    redoToolTip(urIndex) = ButRedo.ToolTip
                    Exit For
                End If
            Next
            ' Closes the first open window whose title starts with "Font". Strings.Left returns
            ' the whole title when it has fewer than four characters, so short titles simply fail
            ' the match.
            For Each win As Window In Application.Current.Windows
                Dim chkstr As String
                chkstr = Strings.Left(win.Title, 4)
                If chkstr = "Font" Then
                    win.Close()
                    Exit For
                End If
            Next
        End If
        ' These modes can have changed the network geometry, so undo is enabled and
        ' ResultsAreCurrent is cleared.
        If ImAddingLines = True Or ImEditing = True Or ImAddingCrossing = True Or ImEditingCrossing = True Then
            ButUndo.IsEnabled = True
            ResultsAreCurrent = False
        End If
        If ImAddingDrainArea = True Then
            ButUndo.IsEnabled = True
            ResultsAreCurrent = False
            ' A drainage area needs at least three vertices to enclose anything. With fewer, the
            ' area value and every point slot 0 to MaxDAPts for LineNo are zeroed. CursorX is not
            ' declared here, so its earlier value is overwritten by the loop.
            If DAPointCount < 3 Then
                Area(LineNo) = 0.0
                DrainArea(LineNo, 0).X = 0.0
                DAPointCount = 0
                For CursorX = 0 To MaxDAPts
                    DrainArea(LineNo, CursorX).X = 0.0
                    DrainArea(LineNo, CursorX).Y = 0.0
                Next
            End If
        End If
        ' From here every mode flag is cleared and the cursor restored. RefreshPlan runs before
        ' DragSelector and LineNo are reset, so the redraw still sees their previous values.
        SnapCir.Visibility = Visibility.Hidden
        SetInputTabs(0)
        ImMoving = False
        ImAddingLines = False
        ImAddingChannel = False
        ImAddingDrainArea = False
        DrawingDrainArea = False
        ImAddingCrossing = False
        ImEditingCrossing = False
        ImAddingTextBox = False
        ImEditingText = False
        LabelNo = 0
        SelectedLabelNo = 0
        IsDragging = False
        IsPanning = False
        ImEditing = False
        ImEditingCrossing = False
        Canvas1.Cursor = Cursors.Arrow
        RefreshPlan()
        DragSelector = False
        LineNo = 0
    End Sub

    ''' <summary>
    ''' With at least one line drawn, the view is fitted by DrawingExtents and then centred in the
    ''' scroller. Without lines, the choice falls through a surface, then a DXF or XML background,
    ''' then DrawingExtents.
    ''' </summary>
    Private Sub ExtentsBut_Click(sender As Object, e As RoutedEventArgs) Handles ExtentsBut.Click
        ImAddingControlPt = False
        If LastLineNo > 0 Then
            ImMoving = False
            ImAddingLines = False
            ImAddingDrainArea = False
            ImAddingChannel = False
            ImAddingTextBox = False
            ImEditingText = False
            IsDragging = False
            IsPanning = False
            ImEditing = False
            Canvas1.Cursor = Cursors.Arrow
            DrawingExtents()
            RefreshPlan()
            LabelNo = 0
            SelectedLabelNo = 0
            LineNo = 0
            ' The "##0" format prints the line count as a plain integer with no thousands
            ' separator.
            StatusBarNoLines.Text = "Total Lines = " & Format(LastLineNo, "##0")
            StatusBarDx.Text = ""
            StatusBarDy.Text = ""
            DrArea.Text = ""
            ' Scrolling to half of each scrollable range centres the ScrollViewer on the canvas.
            ScrollViewer1.ScrollToVerticalOffset(ScrollViewer1.ScrollableHeight / 2)
            ScrollViewer1.ScrollToHorizontalOffset(ScrollViewer1.ScrollableWidth / 2)

        Else
            If SurfaceON = True Or SurfaceONEx = True Then
                DrawingExtentsTIN()
                RefreshPlan()
            ElseIf DXFBackOn = True Or XMLBackOn = True Then
                DrawingExtentsBackground()
                RefreshPlan()
            Else
                DrawingExtents()
                RefreshPlan()
            End If
        End If

    End Sub

#End Region

#Region "MouseWheel"

    ''' <summary>
    ''' Each wheel notch moves every side of the world window by 5% of the current span. Zooming out
    ''' turns a span of 200 into 220, and zooming in turns it into 180. A Delta of zero leaves the
    ''' window unchanged. SetDx captures the full map width before any change.
    ''' </summary>
    Private Sub Canvas1_MouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs) Handles Canvas1.MouseWheel
        DragDeltaX = xMax - xMin
        DragDeltaY = yMax - yMin
        SetDx = MapxMax - MapxMin

        If e.Delta < 0 Then
            xMin = xMin - 0.05 * DragDeltaX
            xMax = xMax + 0.05 * DragDeltaX
            yMin = yMin - 0.05 * DragDeltaY
            yMax = yMax + 0.05 * DragDeltaY

        ElseIf e.Delta > 0 Then
            ' Zooming in is refused with a beep once either span is 1 world unit or less, which
            ' stops the window from shrinking towards zero or inverting.
            If DragDeltaX <= 1 Or DragDeltaY <= 1 Then
                Beep()
                Return
            End If
            xMin = xMin + 0.05 * DragDeltaX
            xMax = xMax - 0.05 * DragDeltaX
            yMin = yMin + 0.05 * DragDeltaY
            yMax = yMax - 0.05 * DragDeltaY
        End If
        ' SetDxLab is the span at which labels draw at scale 1, so halving the span from 200 to
        ' 100 doubles UDefLabScaleFactor to 2. When SetDxLab is still zero, it is set to the
        ' current span first, giving a factor of 1.
        If SetDxLab = 0 Then SetDxLab = xMax - xMin
        UDefLabScaleFactor = SetDxLab / (xMax - xMin)

        ' Only for a raster background map, the brush is scaled by full map width over current
        ' span; a map 1000 wide viewed at a span of 500 gives a factor of 2. Zooming out past the
        ' whole map, or any edge leaving the map bounds, snaps the view back to the full map and
        ' clears the pan offsets.
        If BackMapOn = True And DXFBackOn = False And XMLBackOn = False Then
            DragDeltaX = xMax - xMin
            ibScaleFactor = SetDx / DragDeltaX
            If ibScaleFactor < 1 Or xMin < MapxMin Or xMax > MapxMax Or yMin < MapyMin Or yMax > MapyMax Then
                ibScaleFactor = 1
                xMin = MapxMin
                xMax = MapxMax
                yMin = MapyMin
                yMax = MapyMax
                TotMoveX = 0
                TotMoveY = 0
                move.X = 0
                move.Y = 0

            End If
            ' Scaling is centred on the canvas midpoint, so the image zooms about the same centre
            ' as the world window.
            scale.ScaleX = ibScaleFactor
            scale.ScaleY = ibScaleFactor
            scale.CenterX = Canvas1.Width * 0.5
            scale.CenterY = Canvas1.Height * 0.5

            BackMapBrush.Transform = MapTrGrp
        End If

        ' A wheel turn while a crossing exists cancels crossing placement, and input tabs reset
        ' only if a crossing was being edited.
        If Crossing.Exist = True Then
            If ImEditingCrossing = True Then
                SetInputTabs(0)
            End If
            ImAddingCrossing = False
            Canvas1.Cursor = Cursors.Arrow
        End If

        ' The redraw depends on the mode. Junction graphics for every line are removed first. In
        ' drainage-area mode, junctions are redrawn for LineNo and temporary areas for all other
        ' lines. In edit mode, junctions are redrawn for every line except LineNo.
        ' ConnectingScanIndex is not declared here and is reused as the loop counter.
        If ImAddingLines = True Then
            For ConnectingScanIndex = 1 To LastLineNo
                RemoveGraphicJunctions(ConnectingScanIndex)
            Next
            RefreshPlanEditing()
            LabelDraw(1, LastLineNo)
        ElseIf ImAddingDrainArea = True Then
            For ConnectingScanIndex = 1 To LastLineNo
                RemoveGraphicJunctions(ConnectingScanIndex)
            Next
            DrawGraphicJunctions(LineNo)
            RefreshPlanEditing()
            For ConnectingScanIndex = 1 To LastLineNo
                If ConnectingScanIndex <> LineNo Then AddTempDrainageAreas(ConnectingScanIndex)
            Next
            LabelDraw(1, LastLineNo)
        ElseIf ImEditing = True Then
            For ConnectingScanIndex = 1 To LastLineNo
                RemoveGraphicJunctions(ConnectingScanIndex)
            Next
            RefreshPlanEditing()
            For LineNumber As Integer = 1 To LastLineNo
                If LineNumber <> LineNo Then DrawGraphicJunctions(LineNumber)
            Next
            LabelDraw(1, LastLineNo)
        Else
            RefreshPlan()
        End If
        ' Marking the event handled keeps the enclosing ScrollViewer from also scrolling on the
        ' same wheel turn.
        e.Handled = True
    End Sub

#End Region

#Region "Drawing"

    ''' <summary>
    ''' Fits the view to the surface extents stored in xMin3d..yMax3d and, when present,
    ''' xMin3dEx..yMax3dEx. With both surfaces, each box is padded by 5%, their union is taken, and
    ''' the union is padded by another 5%.
    ''' </summary>
    Private Sub DrawingExtentsTIN()
        If SurfaceON = True And SurfaceONEx = True Then
            Dim xMin3dplus, xMax3dplus As Double
            Dim yMin3dplus, yMax3dplus As Double
            Dim xMin3dExplus, xMax3dExplus As Double
            Dim yMin3dExplus, yMax3dExplus As Double
            Dim xMinTot, xMaxTot As Double
            Dim yMinTot, yMaxTot As Double
            xMin3dplus = xMin3d - 0.05 * (xMax3d - xMin3d)
            xMax3dplus = xMax3d + 0.05 * (xMax3d - xMin3d)
            yMin3dplus = yMin3d - 0.05 * (yMax3d - yMin3d)
            yMax3dplus = yMax3d + 0.05 * (yMax3d - yMin3d)
            xMin3dExplus = xMin3dEx - 0.05 * (xMax3dEx - xMin3dEx)
            xMax3dExplus = xMax3dEx + 0.05 * (xMax3dEx - xMin3dEx)
            yMin3dExplus = yMin3dEx - 0.05 * (yMax3dEx - yMin3dEx)
            yMax3dExplus = yMax3dEx + 0.05 * (yMax3dEx - yMin3dEx)
            xMinTot = 0.0
            xMaxTot = 0.0
            yMinTot = 0.0
            yMaxTot = 0.0
            If xMin3dplus <= xMin3dExplus Then
                xMinTot = xMin3dplus
            Else
                xMinTot = xMin3dExplus
            End If
            If xMax3dplus >= xMax3dExplus Then
                xMaxTot = xMax3dplus
            Else
                xMaxTot = xMax3dExplus
            End If
            If yMin3dplus <= yMin3dExplus Then
                yMinTot = yMin3dplus
            Else
                yMinTot = yMin3dExplus
            End If
            If yMax3dplus >= yMax3dExplus Then
                yMaxTot = yMax3dplus
            Else
                yMaxTot = yMax3dExplus
            End If
            ' Aspect fit: on an 800 by 400 canvas the ratio is 2. An x span of 100 and a y span of
            ' 80 give 100/2 = 50, which is below 80, so the else branch widens x by (160-100)/2 =
            ' 30 per side to a span of 160. That makes 160/80 match the ratio.
            CanvasSizeRatio = Canvas1.ActualWidth / Canvas1.ActualHeight
            xMin = xMinTot - 0.05 * (xMaxTot - xMinTot)
            xMax = xMaxTot + 0.05 * (xMaxTot - xMinTot)
            yMin = yMinTot - 0.05 * (yMaxTot - yMinTot)
            yMax = yMaxTot + 0.05 * (yMaxTot - yMinTot)
            If (xMax - xMin) / CanvasSizeRatio >= (yMax - yMin) Then
                Dim yDiff As Single
                yDiff = yMax - yMin
                Dim xDiff As Single
                xDiff = (xMax - xMin) / CanvasSizeRatio
                yMax = yMax + (xDiff - yDiff) * 0.5
                yMin = yMin - (xDiff - yDiff) * 0.5
            Else
                Dim xDiff As Single
                xDiff = xMax - xMin
                Dim yDiff As Single
                yDiff = (yMax - yMin) * CanvasSizeRatio
                xMax = xMax + (yDiff - xDiff) * 0.5
                xMin = xMin - (yDiff - xDiff) * 0.5
            End If
            ' Label scale restarts at 1, with SetDxLab set to the new span that the wheel handler
            ' divides by.
            UDefLabScaleFactor = 1
            SetDxLab = xMax - xMin
        ElseIf SurfaceON = True Then
            CanvasSizeRatio = Canvas1.ActualWidth / Canvas1.ActualHeight
            xMin = xMin3d - 0.05 * (xMax3d - xMin3d)
            xMax = xMax3d + 0.05 * (xMax3d - xMin3d)
            yMin = yMin3d - 0.05 * (yMax3d - yMin3d)
            yMax = yMax3d + 0.05 * (yMax3d - yMin3d)
            If (xMax - xMin) / CanvasSizeRatio >= (yMax - yMin) Then
                Dim yDiff As Single
                yDiff = yMax - yMin
                Dim xDiff As Single
                xDiff = (xMax - xMin) / CanvasSizeRatio
                yMax = yMax + (xDiff - yDiff) * 0.5
                yMin = yMin - (xDiff - yDiff) * 0.5
            Else
                Dim xDiff As Single
                xDiff = xMax - xMin
                Dim yDiff As Single
                yDiff = (yMax - yMin) * CanvasSizeRatio
                xMax = xMax + (yDiff - xDiff) * 0.5
                xMin = xMin - (yDiff - xDiff) * 0.5
            End If
            UDefLabScaleFactor = 1
            SetDxLab = xMax - xMin
        ElseIf SurfaceONEx = True Then
            CanvasSizeRatio = Canvas1.ActualWidth / Canvas1.ActualHeight
            xMin = xMin3dEx - 0.05 * (xMax3dEx - xMin3dEx)
            xMax = xMax3dEx + 0.05 * (xMax3dEx - xMin3dEx)
            yMin = yMin3dEx - 0.05 * (yMax3dEx - yMin3dEx)
            yMax = yMax3dEx + 0.05 * (yMax3dEx - yMin3dEx)
            If (xMax - xMin) / CanvasSizeRatio >= (yMax - yMin) Then
                Dim yDiff As Single
                yDiff = yMax - yMin
                Dim xDiff As Single
                xDiff = (xMax - xMin) / CanvasSizeRatio
                yMax = yMax + (xDiff - yDiff) * 0.5
                yMin = yMin - (xDiff - yDiff) * 0.5
            Else
                Dim xDiff As Single
                xDiff = xMax - xMin
                Dim yDiff As Single
                yDiff = (yMax - yMin) * CanvasSizeRatio
                xMax = xMax + (yDiff - xDiff) * 0.5
                xMin = xMin - (yDiff - xDiff) * 0.5
            End If
            UDefLabScaleFactor = 1
            SetDxLab = xMax - xMin
        End If
    End Sub

    ''' <summary>
    ''' A raster background map takes priority. The window becomes the map bounds, and every pan
    ''' offset and scale transform is reset so the image lines up with the window again.
    ''' </summary>
    Private Sub DrawingExtents()
        If BackMapOn = True And DXFBackOn = False And XMLBackOn = False Then
            xMax = MapxMax
            xMin = MapxMin
            yMax = MapyMax
            yMin = MapyMin
            SetDx = MapxMax - MapxMin
            ibScaleFactor = 1
            UDefLabScaleFactor = 1
            SetDxLab = xMax - xMin
            TotMoveX = 0
            TotMoveY = 0
            scale.ScaleX = 1
            scale.ScaleY = 1
            move.X = 0
            move.Y = 0
            BackMapBrush.Transform = MapTrGrp
        Else
            ' With nothing to fit, the default window runs from DefxMin to DefxMax, with its
            ' height taken from the canvas aspect ratio. That window is also copied into the map
            ' bounds and SetDx for the wheel handler.
            If LastLineNo <= 0 And DXFBackOn = False And SurfaceON = False And SurfaceONEx = False And XMLBackOn = False Then
                CanvasSizeRatio = Canvas1.ActualWidth / Canvas1.ActualHeight
                xMin = DefxMin
                xMax = DefxMax
                yMin = DefyMin
                yMax = yMin + ((xMax - xMin) / CanvasSizeRatio)
                MaxX = xMax
                MaxY = yMax
                MinX = xMin
                MinY = yMin
                MapxMax = xMax
                MapxMin = xMin
                MapyMax = yMax
                MapyMin = yMin
                SetDx = MapxMax - MapxMin
                UDefLabScaleFactor = 1
                SetDxLab = xMax - xMin
            Else
                ' The bounds start at plus and minus 100000000 so the first coordinate seen
                ' replaces each one. Line ends, label anchors and crossing end points all widen
                ' the box.
                MaxX = -100000000
                MaxY = -100000000
                MinX = 100000000
                MinY = 100000000
                CanvasSizeRatio = Canvas1.ActualWidth / Canvas1.ActualHeight
                For ConnectingScanIndex = 1 To LastLineNo
                    If ReachEndXs(ConnectingScanIndex) > MaxX Then MaxX = ReachEndXs(ConnectingScanIndex)
                    If ReachStartXs(ConnectingScanIndex) > MaxX Then MaxX = ReachStartXs(ConnectingScanIndex)
                    If Ycrd(ConnectingScanIndex) > MaxY Then MaxY = Ycrd(ConnectingScanIndex)
                    If YcrdD(ConnectingScanIndex) > MaxY Then MaxY = YcrdD(ConnectingScanIndex)
                    If ReachEndXs(ConnectingScanIndex) < MinX Then MinX = ReachEndXs(ConnectingScanIndex)
                    If ReachStartXs(ConnectingScanIndex) < MinX Then MinX = ReachStartXs(ConnectingScanIndex)
                    If Ycrd(ConnectingScanIndex) < MinY Then MinY = Ycrd(ConnectingScanIndex)
                    If YcrdD(ConnectingScanIndex) < MinY Then MinY = YcrdD(ConnectingScanIndex)
                Next
                For ConnectingScanIndex = 1 To LbIndex
                    If MyLabel(ConnectingScanIndex).X > MaxX Then MaxX = MyLabel(ConnectingScanIndex).X
                    If MyLabel(ConnectingScanIndex).Y > MaxY Then MaxY = MyLabel(ConnectingScanIndex).Y
                    If MyLabel(ConnectingScanIndex).X < MinX Then MinX = MyLabel(ConnectingScanIndex).X
                    If MyLabel(ConnectingScanIndex).Y < MinY Then MinY = MyLabel(ConnectingScanIndex).Y
                Next
                If Crossing.Exist = True Then
                    If Crossing.X1 > MaxX Then MaxX = Crossing.X1
                    If Crossing.Y1 > MaxY Then MaxY = Crossing.Y1
                    If Crossing.X2 > MaxX Then MaxX = Crossing.X2
                    If Crossing.Y2 > MaxY Then MaxY = Crossing.Y2
                    If Crossing.X1 < MinX Then MinX = Crossing.X1
                    If Crossing.Y1 < MinY Then MinY = Crossing.Y1
                    If Crossing.X2 < MinX Then MinX = Crossing.X2
                    If Crossing.Y2 < MinY Then MinY = Crossing.Y2
                End If
                ' With two or fewer lines, the box grows by 10*SiFeetFactor on each side, so a
                ' lone short line is not stretched across the canvas. If SiFeetFactor is 1, a line
                ' from (0,0) to (50,0) becomes -10..60 by -10..10.
                If LastLineNo <= 2 Then
                    MinX = MinX - 10 * SiFeetFactor
                    MaxX = MaxX + 10 * SiFeetFactor
                    MinY = MinY - 10 * SiFeetFactor
                    MaxY = MaxY + 10 * SiFeetFactor
                End If
                ' This routine pads each side by 10% of the span, where the other fitting routines
                ' use 5%. In the example above, the span of 70 becomes -17..67.
                xMin = MinX - 0.1 * (MaxX - MinX)
                xMax = MaxX + 0.1 * (MaxX - MinX)
                yMin = MinY - 0.1 * (MaxY - MinY)
                yMax = MaxY + 0.1 * (MaxY - MinY)
                If (xMax - xMin) / CanvasSizeRatio >= (yMax - yMin) Then
                    Dim yDiff As Single
                    yDiff = yMax - yMin
                    Dim xDiff As Single
                    xDiff = (xMax - xMin) / CanvasSizeRatio
                    yMax = yMax + (xDiff - yDiff) * 0.5
                    yMin = yMin - (xDiff - yDiff) * 0.5
                Else
                    Dim xDiff As Single
                    xDiff = xMax - xMin
                    Dim yDiff As Single
                    yDiff = (yMax - yMin) * CanvasSizeRatio
                    xMax = xMax + (yDiff - xDiff) * 0.5
                    xMin = xMin - (yDiff - xDiff) * 0.5
                End If
                UDefLabScaleFactor = 1
                SetDxLab = xMax - xMin
            End If
        End If
    End Sub

    ''' <summary>
    ''' A DXF background takes precedence over an XML one. If neither is on, the current window is
    ''' kept and only aspect-fitted.
    ''' </summary>
    Private Sub DrawingExtentsBackground()
        CanvasSizeRatio = Canvas1.ActualWidth / Canvas1.ActualHeight

        If DXFBackOn = True Then
            xMin = DXFMinX - 0.05 * (DXFMaxX - DXFMinX)
            xMax = DXFMaxX + 0.05 * (DXFMaxX - DXFMinX)
            yMin = DXFMinY - 0.05 * (DXFMaxY - DXFMinY)
            yMax = DXFMaxY + 0.05 * (DXFMaxY - DXFMinY)
        ElseIf XMLBackOn Then
            xMin = XMLMinX - 0.05 * (XMLMaxX - XMLMinX)
            xMax = XMLMaxX + 0.05 * (XMLMaxX - XMLMinX)
            yMin = XMLMinY - 0.05 * (XMLMaxY - XMLMinY)
            yMax = XMLMaxY + 0.05 * (XMLMaxY - XMLMinY)
        End If
        If (xMax - xMin) / CanvasSizeRatio >= (yMax - yMin) Then
            Dim yDiff As Single
            yDiff = yMax - yMin
            Dim xDiff As Single
            xDiff = (xMax - xMin) / CanvasSizeRatio
            yMax = yMax + (xDiff - yDiff) * 0.5
            yMin = yMin - (xDiff - yDiff) * 0.5
        Else
            Dim xDiff As Single
            xDiff = xMax - xMin
            Dim yDiff As Single
            yDiff = (yMax - yMin) * CanvasSizeRatio
            xMax = xMax + (yDiff - xDiff) * 0.5
            xMin = xMin - (yDiff - xDiff) * 0.5
        End If
        UDefLabScaleFactor = 1
        SetDxLab = xMax - xMin
    End Sub

#End Region

End Class
