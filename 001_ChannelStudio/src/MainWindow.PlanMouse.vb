' Handles the mouse on the plan canvas, where the view is the world window xMinP..xMaxP,
' yMinP..yMaxP that PlotPlanNew draws. Moving the mouse pans that window from extents saved at pan
' start, drags a user label, or shows world coordinates and elevation. Releasing ends a pan or
' label drag, or else hit-tests for a section and refreshes the grids. The wheel zooms the window
' by 5% of its span per side. When only the image background map is on, panning and zooming also
' drive the scalep/movep transforms on ibp and keep the window inside the map extents.
Imports Microsoft.Win32
Imports System.Security.Principal
Imports System.Math
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Data
Imports System.Data.SqlClient
Imports C1.WPF
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Windows.Markup

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub CanvasPl_MouseMove(sender As Object, e As MouseEventArgs) Handles CanvasPl.MouseMove
        Dim Zpt As Single = 0
        Dim D1, D2 As Double
        Dim name As String, LabNo As Integer

        'Get screen coordinates
        MousePoint = Mouse.GetPosition(CanvasPl)

        ' A world offset from the start point is subtracted from the saved extents, so the ground
        ' follows the cursor: dragging right by 50 world units gives xMinP = OrigxMin - 50.
        If IsPanning = True Then
            If BackMapOn = True And DXFBackOn = False And XMLBackOn = False Then
                D1 = XWorldPl(MousePoint.X) - XWorldPl(StartX)
                D2 = YWorldPl(MousePoint.Y) - YWorldPl(StartY)
                ' Over the image map, a pan happens only when zoomed in and the shifted window
                ' stays within the map. Otherwise nothing exits here, and the move falls through
                ' to the label and coordinate code below.
                If ibpScaleFactor > 1 And OrigxMin - D1 >= MapxMin And OrigxMax - D1 <= MapxMax And OrigyMin - D2 >= MapyMin And OrigyMax - D2 <= MapyMax Then
                    Dx = XWorldPl(MousePoint.X) - XWorldPl(StartX)
                    Dy = YWorldPl(MousePoint.Y) - YWorldPl(StartY)
                    xMinP = OrigxMin - Dx
                    xMaxP = OrigxMax - Dx
                    yMinP = OrigyMin - Dy
                    yMaxP = OrigyMax - Dy
                    PlotPlanNew()
                    ' Dx and Dy are reused as screen-pixel offsets and divided by the image scale,
                    ' so the picture's translation matches the replot. TotMoveXp/TotMoveYp hold
                    ' the earlier pans and grow on mouse up.
                    Dx = MousePoint.X - StartX
                    Dy = MousePoint.Y - StartY
                    movep.X = Dx / scalep.ScaleX + TotMoveXp
                    movep.Y = Dy / scalep.ScaleY + TotMoveYp
                    ibp.Transform = MapTrGrpp
                    XText.Text = "Panning"
                    YText.Text = ""
                    Exit Sub
                End If
            Else
                Dx = XWorldPl(MousePoint.X) - XWorldPl(StartX)
                Dy = YWorldPl(MousePoint.Y) - YWorldPl(StartY)
                xMinP = OrigxMin - Dx
                xMaxP = OrigxMax - Dx
                yMinP = OrigyMin - Dy
                yMaxP = OrigyMax - Dy
                PlotPlanNew()
                Exit Sub
            End If
        End If


        If LabelNo > 0 And ImEditingText = False Then
            ImMovingText = True
            'The following code loops through the text boxes to get the one that is being dragged. This has to be identified by LabelNo to be safe as the name can change!
            For Each tb As TextBlock In CanvasPl.Children.OfType(Of TextBlock)()
                name = tb.GetValue(Canvas.NameProperty)
                ' Every TextBlock name is parsed from its last two characters, so any TextBlock
                ' whose name doesn't end in digits makes CInt throw.
                LabNo = CInt(Right(name, 2))
                If LabNo = LabelNo And name.StartsWith("UserLab") = True Then
                    'We then just move the labbox
                    Canvas.SetLeft(tb, MousePoint.X - OffsetX)
                    Canvas.SetTop(tb, MousePoint.Y - OffsetY)
                    Exit Sub
                End If
            Next
        End If

        XText.Text = "X = " & Format(XWorldPl(MousePoint.X), "0") & " " & UnitFeet
        YText.Text = "Y = " & Format(YWorldPl(MousePoint.Y), "0") & " " & UnitFeet
        If SurfaceON = True Then
            Zpt = GetEndElev(XWorldPl(MousePoint.X), YWorldPl(MousePoint.Y))
            ' An elevation of zero is read as no surface result, so the field is cleared.
            If Zpt <> 0 Then
                ZText.Text = "Elev = " & Format(Zpt, UnitFormat) & " " & UnitFeet
            Else
                ZText.Text = ""
            End If
        End If
    End Sub
    Private Sub CanvasPl_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles CanvasPl.MouseUp
        Dim name As String
        e.Handled = True
        If IsPanning = True Then
            IsPanning = False
            CanvasPl.Cursor = Cursors.Arrow
            If BackMapOn = True And DXFBackOn = False And XMLBackOn = False Then
                ' Adds the last move's pixel offset, in image units, so the next pan starts from
                ' the image's current place.
                TotMoveXp += Dx / scalep.ScaleX
                TotMoveYp += Dy / scalep.ScaleY
            End If
        End If
        If ImMovingText = True Then
            ImMovingText = False
            ' Stores the label's top-left screen corner as world coordinates, then RefreshPlan
            ' redraws from them.
            MyLabel(LabelNo).X = XWorldPl(MousePoint.X - OffsetX)
            MyLabel(LabelNo).Y = YWorldPl(MousePoint.Y - OffsetY)
            LabelNo = 0
            SelectedLabelNo = 0
            RefreshPlan()
        Else
            IsDragging = False
            RchNo = 0
            SecNo = 0
            ' A Path or TextBlock whose name starts with "Section" yields a section number from
            ' its last three characters. SecNo stays 0 for any other hit, and then the quick
            ' results grid is set up.
            result = VisualTreeHelper.HitTest(CanvasPl, MousePoint)
            If result.VisualHit.GetType = GetType(Shapes.Path) Then
                name = result.VisualHit.GetValue(Canvas.NameProperty)
                If Strings.Left(name, 7) = "Section" Then SecNo = Right(name, 3)
            Else

                If result.VisualHit.GetType = GetType(TextBlock) Then
                    name = result.VisualHit.GetValue(Canvas.NameProperty)
                    If Strings.Left(name, 7) = "Section" Then SecNo = Right(name, 3)
                End If
            End If
            SetupSectionInputGrid()
            If TabReaches.IsSelected = True Then TabSection.IsSelected = True
            If SecNo = 0 Then SetupQuickResultsGrid()
            PlotPlanNew()
        End If
    End Sub
    Private Sub CanvasPl_MouseWheel(sender As Object, e As MouseWheelEventArgs) Handles CanvasPl.MouseWheel
        Dim ZoomFactor As Single = 0.05

        Dx = xMaxP - xMinP
        Dy = yMaxP - yMinP
        SetDx = MapxMax - MapxMin
        ' Zooming moves each side by 5% of the span: a span of 1000 grows to 1100 on zoom out or
        ' shrinks to 900 on zoom in. Zooming in stops with a beep once either span is 1 or less.
        If e.Delta < 0 Then
            xMinP -= ZoomFactor * Dx
            xMaxP += ZoomFactor * Dx
            yMinP -= ZoomFactor * Dy
            yMaxP += ZoomFactor * Dy
        ElseIf e.Delta > 0 Then
            If Dx <= 1 Or Dy <= 1 Then
                Beep()
                Exit Sub
            Else
                xMinP += ZoomFactor * Dx
                xMaxP -= ZoomFactor * Dx
                yMinP += ZoomFactor * Dy
                yMaxP -= ZoomFactor * Dy
            End If
        End If

        'Rescale the background map
        If BackMapOn = True And DXFBackOn = False And XMLBackOn = False Then
            Dx = xMaxP - xMinP
            ' Map span over view span gives the image scale, e.g. 2000/1000 = 2. A scale below 1
            ' or a window beyond the map resets to the full map with no translation.
            ibpScaleFactor = SetDx / Dx
            If ibpScaleFactor < 1 Or xMinP < MapxMin Or xMaxP > MapxMax Or yMinP < MapyMin Or yMaxP > MapyMax Then
                ibpScaleFactor = 1
                xMinP = MapxMin
                xMaxP = MapxMax
                yMinP = MapyMin
                yMaxP = MapyMax
                TotMoveXp = 0
                TotMoveYp = 0
                movep.X = 0
                movep.Y = 0
            End If

            scalep.ScaleX = ibpScaleFactor
            scalep.ScaleY = ibpScaleFactor
            ' Scaling about the canvas centre matches the zoom, which shrinks or grows the window
            ' evenly on both sides.
            scalep.CenterX = CanvasPl.Width * 0.5
            scalep.CenterY = CanvasPl.Height * 0.5
            ibp.Transform = MapTrGrpp '*put this here rather than before to make it paste on top
        End If

        PlotPlanNew()
        e.Handled = True

    End Sub
    Private Sub ButExtentsPl_Click(sender As Object, e As RoutedEventArgs) Handles ButExtentsPl.Click
        ' Resets the window to the drawing extents before replotting.
        DrawingExtentsPlan()
        PlotPlanNew()
    End Sub

End Class
