' Drawing helpers and event handlers for the pond design window's canvases, expanders, grids and
' contour paste. Mouse clicks are hit-tested by the clicked element's name: text labels switch a
' canvas between plan and profile views, and outlet shapes select the matching outlet input. Mouse
' moves turn canvas points back into world coordinates measured from the centre of the shared
' xMin..yMax extents. Expander and grid-selection events resize a canvas or set a plot elevation,
' then redraw. The contour paste fills the storage arrays for the current Rno and StorageIndex
' before FillPondTable rebuilds the table.
Imports System.Globalization
Imports C1.WPF.FlexGrid
Imports System.IO
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Set to Ele of the row selected in PlanProfGrid, and reset to 0 whenever Expander2 collapses
    ''' or expands.
    ''' </summary>
    Private PlPrPlotElev As Single
    'The string aData contains the points used to draw the line with arrowhead

    'The Extents of the drawing are contained in these variables


    Private Sub DrawHeadwallPondPlan(ByVal Adj As Single, ByVal bX As Single, ByVal XTick As Integer, ByVal scx As Single)

        'Plots Headwall for Planview Culvert Plot

        Dim HW As New System.Windows.Shapes.Path
        Dim pData As String = ""
        Dim culvH As Single = 0
        Dim FloorY As Single
        Dim BW As Single

        ' The tooltip names the structure type stored in CulvType(1, Rno).
        HW.ToolTip = CulvType(1, Rno) & " Structure"
        HW.Stroke = Brushes.Gray
        HW.Fill = Brushes.WhiteSmoke
        HW.StrokeThickness = 2

        ' In plan view the headwall is 95% of the culvert height, centred on CenterY. For example,
        ' with CSS = 24, CSN = 2 and InchesPerFt = 12, culvH = (48 + 24) / 12 = 6, which scales to
        ' 5.7, so the box spans CenterY ± 2.85.
        If PlanViewStep3 Then
            BW = 0.5 * SIFeetFactor
            culvH = (CSS(1, Rno) * CSN(1, Rno) + CSS(1, Rno)) / InchesPerFt
            culvH = culvH * 0.95
            Y1 = YCanvasPlPr(CenterY + culvH * 0.5)
            Y2 = YCanvasPlPr(CenterY - culvH * 0.5)
            FloorY = Y2
        Else
            ' In profile view world Y is measured from Ele(0, Rno). The headwall rises from 0 to
            ' the culvert invert plus 1.5 times CSR, converted from inches.
            Y1 = YCanvasPlPr(0)
            Y2 = YCanvasPlPr(CSI(1, Rno) - Ele(0, Rno) + CSR(1, Rno) * 1.5 / InchesPerFt)
            FloorY = Y2
            BW = 0.5 * SIFeetFactor
        End If

        ' The headwall is BW wide and centred on Adj along X.
        X1 = XCanvasPlPr(0 + Adj - BW * 0.5)
        X2 = XCanvasPlPr(0 + Adj + BW * 0.5)

        'create the path that follows counterclockwise from the beginning (X1,Y1)
        pData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) '                               start
        pData = pData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture) '                       up Y Axis
        pData = pData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture) '                       up Y Axis
        pData = pData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) '                       back to X axis
        pData = pData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) '                       back to start
        ' Coordinates are written with the invariant culture so that Geometry.Parse reads dots as
        ' decimal points under any locale. X1, X2, Y1 and Y2 are class fields, so these values
        ' remain after the call.
        HW.Data() = Geometry.Parse(pData)
        CanvasPlPr.Children.Add(HW)

    End Sub
    ''' <summary>
    ''' Draws nothing itself: it appends a closed triangle to the shared aData string, with its tip
    ''' at the Dn point and pointing away from the Up point. The caller must reset aData and parse
    ''' it into a path.
    ''' </summary>
    Public Sub DrawLineArrow(ByVal DnXcrd As Single, ByVal UpXcrd As Single,
                               ByVal DnYcrd As Single, ByVal UpYcrd As Single)

        ' This sub draws an arrowhead at the specified point.
        Dim ArwLng As Single
        ' Vertical spans are scaled by the diagram's width-to-height ratio before the length is
        ' chosen.
        Dim AspectRatio As Double = SchematicDiagram.Width / SchematicDiagram.Height
        Dx = DnXcrd - UpXcrd
        Dy = DnYcrd - UpYcrd

        ' The arrow length is 20% of the larger span, clamped to the range 3 to 8. For example, Dx
        ' = 100 gives 20, clamped to 8; Dx = 10 gives 2, raised to 3.
        If Math.Abs(Dx) > Math.Abs(Dy) Then
            ArwLng = Math.Abs(Dx) * 0.2
        Else
            ArwLng = Math.Abs(Dy) * 0.2 * AspectRatio
        End If
        If ArwLng > 8 Then ArwLng = 8
        If ArwLng < 3 Then ArwLng = 3

        Dim ArwHdAngle1, ArwHdAngle2 As Single
        Dim Ang, Ang1, Ang2 As Single

        ' Atan only returns angles between -π/2 and π/2, so π is added when Dx is negative. A
        ' vertical line is handled separately to avoid dividing by zero. For example, Dx = -1 and
        ' Dy = 1 gives -π/4 + π = 3π/4.
        If Dx <> 0 Then
            Ang = Math.Atan(Dy / Dx)
            If Dx < 0 Then Ang = Ang + Math.PI
        Else
            '90 degrees = Pi / 2 radians
            '270 degrees = 3 Pi / 2 radians
            If Dy < 0 Then Ang = (3 * Math.PI / 2) Else Ang = (Math.PI / 2)
        End If
        ' Normalises the angle to the range 0 to 2π.
        If Ang < 0 Then Ang = Ang + 2 * Math.PI

        Ang1 = Ang + 25 * Math.PI / 180
        Ang2 = Ang - 25 * Math.PI / 180

        ' Each barb point lies ArwLng back from the tip, along the direction rotated 25° either
        ' side. For an arrow pointing right (Ang = 0) with ArwLng = 8, the barbs are at about (tip
        ' X − 7.25, tip Y ∓ 3.38).
        ArwHdAngle1 = DnYcrd - ArwLng * Math.Sin(Ang1)
        ArwHdAngle2 = DnYcrd - ArwLng * Math.Sin(Ang2)
        Dim PtRhsY As Single = ArwHdAngle1
        Dim PtLhsY As Single = ArwHdAngle2

        ArwHdAngle1 = DnXcrd - ArwLng * Math.Cos(Ang1)
        ArwHdAngle2 = DnXcrd - ArwLng * Math.Cos(Ang2)
        Dim PtRhsX As Single = ArwHdAngle1
        Dim PtLhsX As Single = ArwHdAngle2
        ' Each call appends its own M…Z figure, so several arrowheads can build up in one aData
        ' string.
        aData = aData & " M " & Convert.ToString(PtRhsX, CultureInfo.InvariantCulture) & "," & Convert.ToString(PtRhsY, CultureInfo.InvariantCulture)
        aData = aData & " L " & Convert.ToString(DnXcrd, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnYcrd, CultureInfo.InvariantCulture)
        aData = aData & " L " & Convert.ToString(PtLhsX, CultureInfo.InvariantCulture) & "," & Convert.ToString(PtLhsY, CultureInfo.InvariantCulture) & " Z"

    End Sub


    'Routines for the Schematic Diagram on the Outlets Step 3 Tab

    Private Sub CanvasSch_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles CanvasSch.MouseDown
        ' Only TextBlocks named PondProfile or PondPlan act on a click; clicks on any other
        ' element just leave their name in HitPathName.
        HitPathName = ""
        MousePoint = System.Windows.Input.Mouse.GetPosition(CanvasSch)
        Dim myHitResult As System.Windows.Media.HitTestResult = System.Windows.Media.VisualTreeHelper.HitTest(CanvasSch, MousePoint)
        HitPathName = myHitResult.VisualHit.GetValue(FrameworkElement.NameProperty)
        If myHitResult.VisualHit.GetType() Is GetType(System.Windows.Controls.TextBlock) Then
            HitPathName = myHitResult.VisualHit.GetValue(FrameworkElement.NameProperty)
            ' PondPlanview also decides how CanvasSch_MouseMove labels the Y coordinate.
            If HitPathName = "PondProfile" Then
                PondPlanview = False
                PlotPondSchematicProfile()
            ElseIf HitPathName = "PondPlan" Then
                PondPlanview = True
                PlotPondSchematicPlan()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Redraws only the chart on the selected tab: index 1 is stage-storage and index 2 is the
    ''' schematic plan. Other tabs are not redrawn.
    ''' </summary>
    Private Sub ShowTargetsCheck_Click(sender As Object, e As RoutedEventArgs) Handles ShowTargetsCheck.Click
        Select Case PondTab.SelectedIndex
            Case 1
                PlotStageStorage()
            Case 2
                PlotPondSchematicPlan()
        End Select
    End Sub
    ''' <summary>
    ''' Uses the same tab-based redraw as ShowTargetsCheck_Click.
    ''' </summary>
    Private Sub ShowExtDetCheck_Click(sender As Object, e As RoutedEventArgs) Handles ShowExtDetCheck.Click
        Select Case PondTab.SelectedIndex
            Case 1
                PlotStageStorage()
            Case 2
                PlotPondSchematicPlan()
        End Select
    End Sub
    ''' <summary>
    ''' X is reported relative to the centre of the current extents. For example, with xMin = 0 and
    ''' xMax = 200 the origin is 100, so a world X of 130 shows as X = 30.
    ''' </summary>
    Private Sub CanvasSch_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles CanvasSch.MouseMove
        MousePoint = System.Windows.Input.Mouse.GetPosition(CanvasSch)
        Dim OriginX As Double = xMin + (xMax - xMin) * 0.5
        Dim OriginY As Double = yMin + (yMax - yMin) * 0.5
        If PondPlanview Then
            PondX.Content = "X = " & Format(XWorldSch(MousePoint.X) - OriginX, UnitFormat) & " " & UnitFeet
            PondY.Content = "Y = " & Format(YWorldSch(MousePoint.Y) - OriginY, UnitFormat) & " " & UnitFeet
        Else
            PondX.Content = "X = " & Format(XWorldSch(MousePoint.X) - OriginX, UnitFormat) & " " & UnitFeet
            ' In profile view world Y is relative to Ele(0, Rno), so adding it back gives an
            ' absolute elevation.
            PondY.Content = "Elev = " & Format(YWorldSch(MousePoint.Y) + Ele(0, Rno), UnitFormat) & " " & UnitFeet
        End If
    End Sub
    ''' <summary>
    ''' Works like CanvasSch_MouseDown but for the outlets canvas. The PlanViewStep3 flag set here
    ''' also chooses the headwall geometry in DrawHeadwallPondPlan and the label format in
    ''' CanvasPlPr_MouseMove.
    ''' </summary>
    Private Sub CanvasPlPr_MouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles CanvasPlPr.MouseDown
        HitPathName = ""
        MousePoint = System.Windows.Input.Mouse.GetPosition(CanvasPlPr)
        Dim myHitResult As System.Windows.Media.HitTestResult = System.Windows.Media.VisualTreeHelper.HitTest(CanvasPlPr, MousePoint)
        HitPathName = myHitResult.VisualHit.GetValue(FrameworkElement.NameProperty)
        If myHitResult.VisualHit.GetType() Is GetType(System.Windows.Controls.TextBlock) Then
            HitPathName = myHitResult.VisualHit.GetValue(FrameworkElement.NameProperty)
            If HitPathName = "PondProfile" Then
                PlanViewStep3 = False
                PlotPondOutletsProfile()
            ElseIf HitPathName = "PondPlan" Then
                PlanViewStep3 = True
                PlotPondOutletsPlan()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the same centre-of-extents origin and elevation offset as CanvasSch_MouseMove, but with
    ''' the PlPr coordinate conversions.
    ''' </summary>
    Private Sub CanvasPlPr_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles CanvasPlPr.MouseMove
        MousePoint = System.Windows.Input.Mouse.GetPosition(CanvasPlPr)
        Dim OriginX As Double = xMin + (xMax - xMin) * 0.5
        Dim OriginY As Double = yMin + (yMax - yMin) * 0.5
        If PlanViewStep3 Then
            SchematicXLabel.Content = "X = " & Format(XWorldPlPr(MousePoint.X) - OriginX, UnitFormat) & " " & UnitFeet
            SchematicYLabel.Content = "Y = " & Format(YWorldPlPr(MousePoint.Y) - OriginY, UnitFormat) & " " & UnitFeet
        Else
            SchematicXLabel.Content = "X = " & Format(XWorldPlPr(MousePoint.X) - OriginX, UnitFormat) & " " & UnitFeet
            SchematicYLabel.Content = "Elev = " & Format(YWorldPlPr(MousePoint.Y) + Ele(0, Rno), UnitFormat) & " " & UnitFeet
        End If
    End Sub
    Private Sub CanvasPlPr_PreviewMouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles CanvasPlPr.PreviewMouseUp

        MousePoint = System.Windows.Input.Mouse.GetPosition(CanvasPlPr)
        ' This local variable hides the HitPathName field, so a mouse-up leaves the field as the
        ' last mouse-down set it.
        Dim HitPathName As String = ""

        Dim myHitResult As System.Windows.Media.HitTestResult = System.Windows.Media.VisualTreeHelper.HitTest(CanvasPlPr, MousePoint)
        HitPathName = myHitResult.VisualHit.GetValue(FrameworkElement.NameProperty)
        ' The shape type and its name together choose the outlet. Paths can be Culvert, Riser,
        ' PerfRiser or Weir2 to Weir4; ellipses can be Riser or PerfRiser; lines can only be
        ' Culvert.
        If myHitResult.VisualHit.GetType() Is GetType(System.Windows.Shapes.Path) Then
            Select Case HitPathName
                Case "Culvert"
                    OutletsCulvBut.IsChecked = True
                Case "Riser"
                    OutletsRiserBut.IsChecked = True
                Case "PerfRiser"
                    OutletsPerfBut.IsChecked = True
                ' The three weir cases differ only in WI, the number taken from the shape name;
                ' each then runs the same button, type, input and help-image steps in the same
                ' order.
                Case "Weir2"
                    WI = 2
                    OutletsButtonSet(3)
                    OutletType = "Weir"
                    SetupOutletsInput()
                    SetOutletsHelpImage()
                Case "Weir3"
                    WI = 3
                    OutletsButtonSet(3)
                    OutletType = "Weir"
                    SetupOutletsInput()
                    SetOutletsHelpImage()
                Case "Weir4"
                    WI = 4
                    OutletsButtonSet(3)
                    OutletType = "Weir"
                    SetupOutletsInput()
                    SetOutletsHelpImage()
            End Select
        ElseIf myHitResult.VisualHit.GetType() Is GetType(System.Windows.Shapes.Ellipse) Then
            Select Case HitPathName
                Case "Riser"
                    OutletsRiserBut.IsChecked = True
                Case "PerfRiser"
                    OutletsPerfBut.IsChecked = True
            End Select
        ElseIf myHitResult.VisualHit.GetType() Is GetType(System.Windows.Shapes.Line) Then
            Select Case HitPathName
                Case "Culvert"
                    OutletsCulvBut.IsChecked = True
            End Select
        End If
    End Sub

    Private Sub CheckSkipStep1_Click(sender As Object, e As RoutedEventArgs) Handles CheckSkipStep1.Click
        ' Saves the checkbox state to the user settings as soon as it is clicked.
        My.Settings.SkipStep1 = CheckSkipStep1.IsChecked.Value
    End Sub

    ' Routines for the Trial Outlets and Contours tabs

    Private Sub ExpanderTrial_Collapsed(sender As Object, e As RoutedEventArgs) Handles ExpanderTrial.Collapsed
        ' When collapsed, the chart spans both grid rows. Its bottom margin of 37 keeps it clear
        ' of the 25-high expander header.
        Grid.SetRowSpan(StageVDTChart, 2)
        ExpanderTrial.Height = 25
        StageVDTChart.Margin = New System.Windows.Thickness(3, 3, 3, 37)
    End Sub

    Private Sub ExpanderTrial_Expanded(sender As Object, e As RoutedEventArgs) Handles ExpanderTrial.Expanded
        Grid.SetRowSpan(StageVDTChart, 1)
        ExpanderTrial.Height = 215
        StageVDTChart.Margin = New System.Windows.Thickness(3, 3, 3, 3)
    End Sub

    'Routines for the Outlets Step 1 Tab
    Private Sub Expander1_Collapsed(sender As Object, e As RoutedEventArgs) Handles Expander1.Collapsed
        ' Gives the diagram the grid height minus two header heights. UpdateLayout applies the new
        ' size before redrawing, because DrawLineArrow reads the diagram's width and height.
        Grid.SetRowSpan(SchematicDiagram, 2)
        Expander1.Height = 25
        SchematicDiagram.Height = DetailGrid.ActualHeight - 2 * Expander1.Height
        SchematicDiagram.UpdateLayout()
        ' Clearing both elevations redraws the schematic without a selected level.
        PlotElev = 0
        RiserElev = 0
        Call PlotNewSchematic()
    End Sub
    Private Sub Expander1_Expanded(sender As Object, e As RoutedEventArgs) Handles Expander1.Expanded
        Grid.SetRowSpan(SchematicDiagram, 1)
        SchematicDiagram.Height = DetailGrid.RowDefinitions(0).ActualHeight
        Expander1.Height = 198
        SchematicDiagram.UpdateLayout()
        ' Moves the grid selection back to its first row before the redraw.
        StructurePlotGrid.Select(0, -1)
        PlotElev = 0
        RiserElev = 0
        Call PlotNewSchematic()
    End Sub
    Private Sub StructurePlotGrid_SelectionChanged(ByVal sender As Object, ByVal e As CellRangeEventArgs) Handles StructurePlotGrid.SelectionChanged
        ' Adding 1 here and subtracting 1 below cancel out, so the bottom row of the selection is
        ' the index used. With several rows selected, the lowest one sets the elevations.
        Dim RwNum As Integer = StructurePlotGrid.Selection.BottomRow + 1
        PlotElev = Ele(RwNum - 1, Rno)
        RiserElev = RiserHG(RwNum - 1, Rno)
        Call PlotNewSchematic()
    End Sub

    'Routines for the Outlets Step 2 Tab

    Private Sub Expander2_Collapsed(sender As Object, e As RoutedEventArgs) Handles Expander2.Collapsed
        ' Same resize-and-redraw pattern as Expander1, applied to the Step 2 plan/profile canvas.
        Grid.SetRowSpan(CanvasPlPr, 2)
        Expander2.Height = 25
        CanvasPlPr.Height = GridPlanProf.ActualHeight - 2 * Expander2.Height
        CanvasPlPr.UpdateLayout()
        PlPrPlotElev = 0
        Call PlotPondOutletsPlan()
    End Sub
    Private Sub Expander2_Expanded(sender As Object, e As RoutedEventArgs) Handles Expander2.Expanded
        Grid.SetRowSpan(CanvasPlPr, 1)
        CanvasPlPr.Height = GridPlanProf.RowDefinitions(0).ActualHeight
        Expander2.Height = 198
        CanvasPlPr.UpdateLayout()
        PlanProfGrid.Select(0, -1)
        PlPrPlotElev = 0
        Call PlotPondOutletsPlan()
    End Sub
    Private Sub PlanProfGrid_SelectionChanged(ByVal sender As Object, ByVal e As CellRangeEventArgs) Handles PlanProfGrid.SelectionChanged
        Dim RwNum As Integer = PlanProfGrid.Selection.BottomRow + 1
        ' Only the elevation changes here; the plan view is then redrawn with it.
        PlPrPlotElev = Ele(RwNum - 1, Rno)
        Call PlotPondOutletsPlan()
    End Sub

    'Routines for the Contours Tab

    Private Sub MenuPasteContours_Click(sender As Object, e As RoutedEventArgs) Handles MenuPasteContours.Click
        Dim Barrel As Single
        Dim StopRead As Boolean = False
        ' Blanks every grid cell so that rows from an earlier, longer paste do not stay visible.
        For X = 0 To PondContoursGrid.Rows.Count - 1
            For Y = 0 To PondContoursGrid.Columns.Count - 1
                PondContoursGrid.Item(X, Y) = ""
            Next
        Next

        ' Rows 0 to Grows of the current storage set are zeroed so that no old values remain past
        ' the end of the new data. Incremental storage stays 0 in case 3, which never writes it
        ' for rows above 0.
        For X = 0 To Grows
            Elev(StorageIndex, X, Rno) = 0
            Cnt(StorageIndex, X, Rno) = 0
            Stg(StorageIndex, X, Rno) = 0
            Ins(StorageIndex, X, Rno) = 0
            Ts(StorageIndex, X, Rno) = 0
        Next X

        PondContoursGrid.IsReadOnly = False
        PondContoursGrid.SelectionMode = C1.WPF.FlexGrid.SelectionMode.None
        ' The paste starts at row 0, column 1, so column 1 receives elevations and column 2
        ' receives areas or storages.
        PondContoursGrid.Select(0, 1, True)
        PondContoursGrid.Paste()
        ' Case 0 reads elevation–contour area pairs and builds storage from them. Case 3 reads
        ' elevation–total storage pairs directly. Any other StorageIndex only clears the grid and
        ' arrays.
        Select Case StorageIndex
            Case 0
                For X = 0 To Grows
                    Elev(StorageIndex, X, Rno) = Val(PondContoursGrid.Item(X, 1))
                    If X = 0 Then
                        Stg(StorageIndex, X, Rno) = 0
                    Else
                        ' Stage is the depth above the first row's elevation.
                        Stg(StorageIndex, X, Rno) = Elev(StorageIndex, X, Rno) - Elev(StorageIndex, 0, Rno)
                    End If
                    ' An elevation of 0 ends the read at that row. Its stage is written, but no
                    ' area is read for it.
                    If Elev(StorageIndex, X, Rno) = 0 Then
                        Exit For
                    End If
                    Cnt(StorageIndex, X, Rno) = Val(PondContoursGrid.Item(X, 2))
                    If X > 0 Then
                        ' Contour areas must not decrease. A smaller area is raised to the
                        ' previous one and a message is shown; that row is still finished, and the
                        ' read stops after it.
                        If Cnt(StorageIndex, X, Rno) < Cnt(StorageIndex, X - 1, Rno) Then
                            System.Windows.MessageBox.Show("Countours cannot decrease with stage.", "Contours", MessageBoxButton.OK, MessageBoxImage.Error)
                            Cnt(StorageIndex, X, Rno) = Cnt(StorageIndex, X - 1, Rno)
                            StopRead = True
                        End If
                    End If
                    Select Case X
                        Case 0
                            Ins(StorageIndex, 0, Rno) = 0
                        Case Else
                            If Stg(StorageIndex, X, Rno) > 0 Then
                                ' Barrel is the depth between this row and the one before it.
                                Barrel = Stg(StorageIndex, X, Rno) - Stg(StorageIndex, X - 1, Rno)
                                Select Case CVolumeBy(Rno)
                                    ' The conic method uses (A1 + A2 + √(A1·A2)) · depth / 3;
                                    ' otherwise the average of the two areas times the depth is
                                    ' used. For example, A1 = 1000, A2 = 1600 and depth 2 give
                                    ' about 2576 by the conic method and 2600 otherwise.
                                    Case "Conic"
                                        Ins(StorageIndex, X, Rno) = (Cnt(StorageIndex, X - 1, Rno) * Cnt(StorageIndex, X, Rno)) ^ 0.5
                                        Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) + Cnt(StorageIndex, X - 1, Rno) + Cnt(StorageIndex, X, Rno)
                                        Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) * 0.3333 * Barrel
                                    Case Else
                                        Ins(StorageIndex, X, Rno) = (Cnt(StorageIndex, X - 1, Rno) + Cnt(StorageIndex, X, Rno)) * 0.5
                                        Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) * Barrel
                                End Select
                                ' CVoids is a percentage, so a value of 40 keeps 40% of the volume
                                ' (about 1030 in the conic example).
                                Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) * CVoids(Rno) * 0.01
                            Else
                                Ins(StorageIndex, X, Rno) = 0
                            End If
                    End Select
                    Select Case X
                        Case 0
                            Ts(StorageIndex, 0, Rno) = 0
                        Case Else
                            If Stg(StorageIndex, X, Rno) > 0 Then
                                ' Total storage adds up the incremental volumes from the bottom
                                ' row upward.
                                Ts(StorageIndex, X, Rno) = Ts(StorageIndex, X - 1, Rno) + Ins(StorageIndex, X, Rno)
                            Else
                                Ts(StorageIndex, X, Rno) = 0
                            End If
                    End Select
                    If StopRead Then Exit For
                Next X
                ' The first row's elevation becomes the bottom elevation shown in PondGrid.
                CBtmElev(Rno) = Elev(StorageIndex, 0, Rno)
                PondGrid.Item(1, 0) = Format(CBtmElev(Rno), UnitFormat)
            Case 3

                For X = 0 To Grows
                    Elev(StorageIndex, X, Rno) = Val(PondContoursGrid.Item(X, 1))
                    If X = 0 Then
                        Stg(StorageIndex, X, Rno) = 0
                    Else
                        Stg(StorageIndex, X, Rno) = Elev(StorageIndex, X, Rno) - Elev(StorageIndex, 0, Rno)
                    End If
                    If Elev(StorageIndex, X, Rno) = 0 Then
                        Exit For
                    End If
                    If X > 0 Then
                        ' In this mode column 2 holds total storage, which must strictly increase.
                        ' A value that does not is set equal to the previous one and the read
                        ' stops.
                        Ts(StorageIndex, X, Rno) = Val(PondContoursGrid.Item(X, 2))
                        If Ts(StorageIndex, X, Rno) <= Ts(StorageIndex, X - 1, Rno) Then
                            System.Windows.MessageBox.Show("Total Storage must increase with Stage", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            Ts(StorageIndex, X, Rno) = Ts(StorageIndex, X - 1, Rno)
                            Exit For
                        End If
                    Else
                        Ts(StorageIndex, 0, Rno) = 0
                        Ins(StorageIndex, 0, Rno) = 0
                    End If
                Next X
                ' Same as case 0, but the bottom elevation is stored in MBtmElev.
                MBtmElev(Rno) = Elev(StorageIndex, 0, Rno)
                PondGrid.Item(1, 0) = Format(MBtmElev(Rno), UnitFormat)
        End Select
        ' The table is rebuilt from the arrays filled above, not from the pasted cells.
        FillPondTable()
        NextStep3But.IsEnabled = False
    End Sub


End Class
