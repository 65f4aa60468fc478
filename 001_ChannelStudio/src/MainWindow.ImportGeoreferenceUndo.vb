' Handles plan and cross-section editing commands: scaling a channel cross section's length by 10%
' steps, adding or clearing a TIN ground surface, two-point georeferencing of the background map,
' undo/redo button state, and cubic Bezier control points for smooth curves. Most steps read and
' write module-level state such as SecNo, the section arrays, ControlPt/MousePt arrays and the map
' extents, then call the shared redraw routines. Georeferencing expects both control points to be
' captured first, and ModifySectionLength applies the new length before GetGroundProfPts runs.
' Undo and redo rely on SetUndoRedo storing tooltips at the urIndex that UndoRedo.SaveUndo leaves
' behind.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports System.Windows.Xps.Serialization
Imports System.Printing
Imports System.Linq
Imports System.Deployment.Application
Imports System.Windows.Media.Media3D

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Real-world plan extents; GeoreferenceMap derives them from the two control points and copies
    ''' them into the Map* extents and into the P-suffixed set below.
    ''' </summary>
    Dim xMax As Double, xMin As Double, yMax As Double, yMin As Double
    '------------------------------------------------------------
    Dim xMaxP As Double, xMinP As Double, yMaxP As Double, yMinP As Double
    '------------------------------------------------------------------------------------
    Dim Dx As Double
    Dim Dy As Double

    ''' <summary>
    ''' Acts only on a selected Channel section: it takes half the end-to-end distance, scales it by
    ''' 1.1 or 0.9, applies it, redraws, and if the next section is a structure, gives that section
    ''' the same geometry.
    ''' </summary>
    Private Sub ModifySectionLength(SecIncrease As Boolean)
        If SecNo > 0 And SectionType(SecNo) = "Channel" Then
            Dy = YcrdST(SecNo) - YcrdSB(SecNo)
            Dx = XcrdST(SecNo) - XcrdSB(SecNo)
            ' Half the straight-line length: ends at (0,0) and (60,80) are 100 apart, so SecLen
            ' starts at 50, then becomes 55 on increase or 45 on decrease.
            SecLen = CSng(0.5 * Math.Sqrt(Dx ^ 2 + Dy ^ 2))
            If SecIncrease Then
                SecLen = 1.1 * SecLen
            Else
                SecLen = 0.9 * SecLen
            End If
            ' The new length is applied before GetGroundProfPts runs for this section, and the
            ' copy below reads this section's StaEl after that call, so the order of these steps
            ' matters.
            SetSectionLength(SecNo)
            GetGroundProfPts(SecNo, False)
            'if BE left, set sect ln to adj XS as well
            If SecNo < MaxSec Then
                ' A Bridge, Culvert or Weir after this section takes on its length,
                ' station-elevation points and channel fields, so the two stay identical.
                If SectionType(SecNo + 1) = "Bridge" Or SectionType(SecNo + 1) = "Culvert" Or SectionType(SecNo + 1) = "Weir" Then
                    'that is, if BE Left, or if BE is Right... set the following XS to same length
                    SetSectionLength(SecNo + 1)
                    ' Slots 1 to MaxSecPts are all copied, both columns, so slots past the end of
                    ' this profile are overwritten as well.
                    For X = 1 To MaxSecPts
                        StaEl(X, 0, SecNo + 1) = StaEl(X, 0, SecNo)
                        StaEl(X, 1, SecNo + 1) = StaEl(X, 1, SecNo)
                    Next
                    ChInvEl(SecNo + 1) = ChInvEl(SecNo)
                    ChType(SecNo + 1) = ChType(SecNo)
                    CLSta(SecNo + 1) = CLSta(SecNo)
                    ChDepth(SecNo + 1) = ChDepth(SecNo)
                    BStaL(SecNo + 1) = BStaL(SecNo)
                    BStaR(SecNo + 1) = BStaR(SecNo)
                End If
            End If
            PlotChSec()
        End If
    End Sub

    ''' <summary>
    ''' Steps compound and don't cancel: 50 grows to 55, and a later decrease gives 49.5.
    ''' </summary>
    Private Sub ButSECIncrease_Click(sender As Object, e As RoutedEventArgs) Handles ButSECIncrease.Click
        Call ModifySectionLength(True)
    End Sub

    Private Sub ButSECDecrease_Click(sender As Object, e As RoutedEventArgs) Handles ButSECDecrease.Click
        Call ModifySectionLength(False)
    End Sub


    Private Sub CheckShowTIN_Click(sender As Object, e As RoutedEventArgs) Handles CheckShowTIN.Click
        ' Clicks before the window has loaded are ignored.
        If Not Me.IsLoaded Then Exit Sub
        PlotChSec()
    End Sub

    Private Sub MenuImportXMLSurface_Click(sender As Object, e As RoutedEventArgs) Handles MenuImportXMLSurface.Click
        ' The same menu both removes and adds: with a surface present it only offers removal;
        ' otherwise it opens the TIN dialog.
        If SurfaceON = True Then
            Dim result
            Msg = "Remove existing TIN surface?"
            result = MessageBox.Show(Msg, "Clear TIN Surface", MessageBoxButton.YesNo)
            Select Case result
                Case MessageBoxResult.No
                    Exit Sub
                ' A YesNo box can only return Yes here; after clearing, extents are recomputed
                ' from the background map when one is shown, otherwise from the drawing.
                Case Else
                    Call ClearTINSurface()
                    If BackMapOn Then
                        Call DrawingExtentsBackground()
                    Else
                        Call DrawingExtents()
                    End If
                    Call RefreshPlan()
            End Select
        Else
            ' Reset before the dialog so an old True can't abort this import; the dialog sets it
            ' on cancel, and it is reset again afterwards.
            TINCancel = False
            Call OpenTINDialog()
            If TINCancel = True Then
                TINCancel = False
                Exit Sub
            End If
            ButSurface.ToolTip = "Remove Existing TIN Surface"
            Call UpdateTINGround()
        End If
    End Sub

    Private Sub ButSurface_Click(sender As Object, e As RoutedEventArgs) Handles ButSurface.Click
        If SurfaceON = True Then
            ' The button's context menu is closed before the removal prompt is shown.
            ButSurface.ContextMenu.IsOpen = False
            Dim result
            Msg = "Remove existing TIN surface?"
            result = MessageBox.Show(Msg, "Clear TIN Surface", MessageBoxButton.YesNo)
            Select Case result
                Case MessageBoxResult.No
                    Exit Sub
                Case Else
                    Call ClearTINSurface()
                    If BackMapOn Then
                        Call DrawingExtentsBackground()
                    Else
                        Call DrawingExtents()
                    End If
                    Call RefreshPlan()
            End Select
        Else
            ' With no surface, the click offers the import choices from the button's context menu
            ' instead of importing directly.
            ButSurface.ContextMenu.IsEnabled = True
            ButSurface.ContextMenu.IsOpen = True
        End If
    End Sub

    Private Sub MenuImportPtCloud_Click(sender As Object, e As RoutedEventArgs) Handles MenuImportPtCloud.Click
        ' Dialog box to import grid of points in text file in 3D for importing surfaces from point cloud
        If SurfaceON = True Then
            Dim result
            Msg = "Remove existing TIN surface?"
            result = MessageBox.Show(Msg, "Clear TIN Surface", MessageBoxButton.YesNo)
            Select Case result
                Case MessageBoxResult.No
                    Exit Sub
                Case Else
                    Call ClearTINSurface()
                    If BackMapOn Then
                        Call DrawingExtentsBackground()
                    Else
                        Call DrawingExtents()
                    End If
                    Call RefreshPlan()
            End Select
        Else
            TINCancel = False
            ImportType = "Surface"
            Call OpenImportDialog()
            ' A cancel, or an ImportType cleared by the dialog, ends the import with SurfaceON
            ' left False.
            If TINCancel = True Or ImportType = "" Then
                TINCancel = False
                SurfaceON = False
                Exit Sub
            End If
            '  Import the surface data here
            '-------------------------------------
            Call ImportSurfacePoints(ImportFilename)  '  parse data into 3dTIN variables
            '------------------------------------
            If XMLChannelIsGood Then
                ButSurface.ToolTip = "Remove Existing TIN Surface"
                ' Rebuilt from scratch; ReDim Preserve grows the array to each kept index, so
                ' indexes stay equal to vertex numbers and triangles still point at the right
                ' entries. With vertices 1–5 and vertex 3 at Z 0, the upper bound is 5 and slot 3
                ' stays all zeros; if vertex 5 had Z 0, the bound would be 4.
                ReDim TINary3d(0)
                ReDim TINOrder(0)
                For X = 1 To MaxVertices
                    If Vertex(X).z <> 0 Then ' no bogus zero value point please
                        ReDim Preserve TINary3d(X)
                        TINary3d(X).X = Vertex(X).x
                        TINary3d(X).Y = Vertex(X).y
                        TINary3d(X).Z = Vertex(X).z
                    End If
                Next
                For X = 1 To MaxTriangles
                    ' A triangle with any zero vertex index is dropped, leaving a zero slot at its
                    ' number, just as skipped vertices do.
                    If Triangle(X).vv0 > 0 And Triangle(X).vv1 > 0 And Triangle(X).vv2 > 0 Then
                        ReDim Preserve TINOrder(X)
                        TINOrder(X).X = Triangle(X).vv0
                        TINOrder(X).Y = Triangle(X).vv1
                        TINOrder(X).Z = Triangle(X).vv2
                    End If
                Next
                'now get some summary measures
                elevMax3d = -10000000
                elevMin3d = 10000000
                xMax3DS = -10000000
                xMin3DS = 100000000
                yMax3DS = xMax3DS
                yMin3DS = xMin3DS
                For X = 1 To UBound(TINary3d)
                    Dim x0 As Double = TINary3d(X).X
                    Dim y0 As Double = TINary3d(X).Y
                    Dim z0 As Double = TINary3d(X).Z
                    ' Gap slots and index 0 hold zeros; skipping them keeps (0,0) from pulling the
                    ' minimum extents to the origin.
                    If z0 = 0 Then Continue For
                    If x0 > xMax3DS Then xMax3DS = x0
                    If x0 < xMin3DS Then xMin3DS = x0
                    If y0 > yMax3DS Then yMax3DS = y0
                    If y0 < yMin3DS Then yMin3DS = y0
                    If z0 > elevMax3d Then elevMax3d = z0
                    If z0 < elevMin3d Then elevMin3d = z0
                Next
                SurfaceON = True
                Dim X1 As Integer
                ' Slots with Z 0 (index 0 and the gaps) fall out, so each kept vertex counts once;
                ' faces are counted the same way through a nonzero first index.
                X1 = TINary3d.Count(Function(p) p.Z <> 0)
                Dim X2 As Integer
                X2 = TINOrder.Count(Function(t) t.X > 0)
                ' Both counts are the numbers of kept vertices and faces.
                Msg = "We found " & X1.ToString & " Points and " & X2.ToString & " Faces"
                Msg = Msg & vbCr & vbCr & "Click [Ok] to continue"
                MessageBox.Show(Msg, "Point Cloud Surface Import Successful!", MessageBoxButton.OK)
                ' Extents are recomputed from the new surface before the surface controls and name
                ' are shown.
                Call DrawingExtentsTIN()
                TINSurfaceOptions.Visibility = Windows.Visibility.Visible
                ZText.Visibility = Windows.Visibility.Visible
                TINSurfaceName.Visibility = Windows.Visibility.Visible
                SurfName = ImportFileTitle
                TINSurfaceName.Text = "TIN Surface: " & SurfName
                ' The project is marked unsaved, and the parse flag is cleared before the ground
                ' profiles are refreshed from the new surface.
                INeedSaved = True
                XMLChannelIsGood = False
                Call UpdateTINGround()
                RefreshPlan()
            End If
        End If
    End Sub

    Private Sub MenuAddControlPt_Click(sender As Object, e As RoutedEventArgs) Handles MenuAddControlPt.Click
        ' Arms capture of the first control point: sets ImAddingControlPt and the index, and
        ' switches the canvas to a crosshair with a prompt; the second menu differs only in the
        ' index.
        ControlPtIndex = 1
        ImAddingControlPt = True
        Me.Canvas1.Cursor = Cursors.Cross
        Me.Canvas1.ToolTip = "Click on Control Point Location"
    End Sub

    Private Sub MenuAddControlPt2_Click(sender As Object, e As RoutedEventArgs) Handles MenuAddControlPt2.Click
        ControlPtIndex = 2
        ImAddingControlPt = True
        Me.Canvas1.Cursor = Cursors.Cross
        Me.Canvas1.ToolTip = "Click on Control Point Location"
    End Sub
    ''' <summary>
    ''' Fits a separate scale on each axis from two captured points, then extends it to the whole
    ''' canvas to get the map extents; no rotation is fitted.
    ''' </summary>
    Private Sub GeoreferenceMap()
        '------------------------
        'brute force method to georeference map  after 2 pt sel
        For Z = 1 To 2
            ' A coordinate of exactly 0 counts as unset, for both the clicked and the real-world
            ' values.
            If MousePtX(Z) = 0 Or ControlPtX(Z) = 0 Or MousePtY(Z) = 0 Or ControlPtY(Z) = 0 Then
                Msg = "Invalid control point(s). Georeferencing cannot be completed."
                MessageBox.Show(Msg, "Georeference Background Map", MessageBoxButton.OK)
                ' Resetting the index to 0 sends DrawControlPts to its branch that hides the
                ' markers.
                ControlPtIndex = 0
                Exit Sub
            End If
        Next
        '--- if we got here...
        Dim xReal1 As Double = 0
        Dim yReal1 As Double = 0
        Dim xReal2 As Double = 0
        Dim yReal2 As Double = 0
        'first convert to canvas units
        MousePtX(1) = XCanvas(MousePtX(1))
        MousePtX(2) = XCanvas(MousePtX(2))
        MousePtY(1) = YCanvas(MousePtY(1))
        MousePtY(2) = YCanvas(MousePtY(2))
        ' Abs drops direction, so the extents below only hold when control point 1 lies left of
        ' and below point 2. Two clicks on the same canvas column or row would give a zero
        ' divisor, so they are refused like an unset point.
        xReal1 = Math.Abs(MousePtX(2) - MousePtX(1))
        yReal1 = Math.Abs(MousePtY(2) - MousePtY(1))
        If xReal1 = 0 Or yReal1 = 0 Then
            Msg = "Invalid control point(s). Georeferencing cannot be completed."
            MessageBox.Show(Msg, "Georeference Background Map", MessageBoxButton.OK)
            ControlPtIndex = 0
            Exit Sub
        End If
        Dim XCalibrate As Double
        Dim YCalibrate As Double
        Dim xDiff As Double = Math.Abs(ControlPtX(2) - ControlPtX(1))
        Dim yDiff As Double = Math.Abs(ControlPtY(2) - ControlPtY(1))
        'Convert from canvas units to real units
        XCalibrate = xDiff / xReal1
        YCalibrate = yDiff / yReal1
        ' With that scale, xMin = 1000 − 2·100 = 800; on a 1000-wide canvas xMax = 2000 + 2·(1000
        ' − 600) = 2800, which matches 800 + 2·1000.
        xMin = ControlPtX(1) - XCalibrate * MousePtX(1)
        xMax = xMin + XCalibrate * Canvas1.Width
        xMax = ControlPtX(2) + XCalibrate * (Canvas1.Width - MousePtX(2))
        ' Canvas Y grows downward, so yMin is measured from the bottom edge: control Y 500 and
        ' 1500 at canvas Y 400 and 150 on a 600-high canvas give scale 4, yMin = 500 − 4·200 =
        ' −300 and yMax = 1500 + 4·150 = 2100.
        yMin = ControlPtY(1) - YCalibrate * (Canvas1.Height - MousePtY(1))
        yMax = ControlPtY(2) + YCalibrate * MousePtY(2)
        MapxMax = xMax
        MapxMin = xMin
        MapyMax = yMax
        MapyMin = yMin
        xMaxP = MapxMax
        xMinP = MapxMin
        yMinP = MapyMin
        yMaxP = MapyMax
        ' The extents are applied before the plan is redrawn.
        Call DrawingExtents()
        Call RefreshPlan()
        Msg = "Thank you!" & vbCr & vbCr & "Georeferencing is complete."
        MessageBox.Show(Msg, "Georeference Background Map", MessageBoxButton.OK)
    End Sub
    ''' <summary>
    ''' Shows both markers once point 2 has been captured, only marker 1 while point 1 is being set,
    ''' and hides all markers in every other case, including index 0.
    ''' </summary>
    Private Sub DrawControlPts()
        ' if both control points are set then draw them
        If ControlPtX(1) <> 0 And ControlPtY(1) <> 0 And ControlPtX(2) <> 0 And ControlPtY(2) <> 0 And ControlPtIndex = 2 Then
            'Plot Point 1
            X1 = XCanvas(ControlPtX(1))
            Y1 = YCanvas(ControlPtY(1))
            ' Each marker is centred on the point: a 10-wide marker at X1 = 200 gets Left 195.
            Canvas.SetLeft(CntrlPtOut1, X1 - CntrlPtOut1.Width * 0.5)
            Canvas.SetTop(CntrlPtOut1, Y1 - CntrlPtOut1.Height * 0.5)
            Canvas.SetLeft(CntrlPtIn1, X1 - CntrlPtIn1.Width * 0.5)
            Canvas.SetTop(CntrlPtIn1, Y1 - CntrlPtIn1.Height * 0.5)
            CntrlPtOut1.ToolTip = "Georeference Control Point 1"
            CntrlPtIn1.ToolTip = "Georeference Control Point 1"
            CntrlPtOut1.Visibility = Windows.Visibility.Visible
            CntrlPtIn1.Visibility = Windows.Visibility.Visible
            Me.Canvas1.Children.Add(CntrlPtOut1)
            Me.Canvas1.Children.Add(CntrlPtIn1)
            'Plot Point 2
            X2 = XCanvas(ControlPtX(2))
            Y2 = YCanvas(ControlPtY(2))
            Canvas.SetLeft(CntrlPtOut2, X2 - CntrlPtOut2.Width * 0.5)
            Canvas.SetTop(CntrlPtOut2, Y2 - CntrlPtOut2.Height * 0.5)
            Canvas.SetLeft(CntrlPtIn2, X2 - CntrlPtIn2.Width * 0.5)
            Canvas.SetTop(CntrlPtIn2, Y2 - CntrlPtIn2.Height * 0.5)
            CntrlPtOut2.ToolTip = "Georeference Control Point 2"
            CntrlPtIn2.ToolTip = "Georeference Control Point 2"
            CntrlPtOut2.Visibility = Windows.Visibility.Visible
            CntrlPtIn2.Visibility = Windows.Visibility.Visible
            Me.Canvas1.Children.Add(CntrlPtOut2)
            Me.Canvas1.Children.Add(CntrlPtIn2)
        ElseIf ControlPtIndex = 1 And ControlPtX(1) <> 0 And ControlPtY(1) <> 0 Then
            'Plot Point 1
            X1 = XCanvas(MousePtX(1))
            Y1 = YCanvas(MousePtY(1))
            Canvas.SetLeft(CntrlPtOut1, X1 - CntrlPtOut1.Width * 0.5)
            Canvas.SetTop(CntrlPtOut1, Y1 - CntrlPtOut1.Height * 0.5)
            Canvas.SetLeft(CntrlPtIn1, X1 - CntrlPtIn1.Width * 0.5)
            Canvas.SetTop(CntrlPtIn1, Y1 - CntrlPtIn1.Height * 0.5)
            CntrlPtOut1.ToolTip = "Georeference Control Point 1"
            CntrlPtIn1.ToolTip = "Georeference Control Point 1"
            CntrlPtOut1.Visibility = Windows.Visibility.Visible
            CntrlPtIn1.Visibility = Windows.Visibility.Visible
            Me.Canvas1.Children.Add(CntrlPtOut1)
            Me.Canvas1.Children.Add(CntrlPtIn1)
        Else  'start over
            CntrlPtOut1.ToolTip = Nothing
            CntrlPtIn1.ToolTip = Nothing
            CntrlPtOut2.ToolTip = Nothing
            CntrlPtIn2.ToolTip = Nothing
            CntrlPtOut1.Visibility = Windows.Visibility.Hidden
            CntrlPtIn1.Visibility = Windows.Visibility.Hidden
            CntrlPtOut2.Visibility = Windows.Visibility.Hidden
            CntrlPtIn2.Visibility = Windows.Visibility.Hidden
        End If
    End Sub
    '---------------------------------------
    ' Flow input grid mgmt
    '---------------------------------------
    Private Sub FlowInputGrid_BeginningEdit(sender As Object, e As CellEditEventArgs) Handles FlowInputGrid.BeginningEdit
        ' Any cell edit makes the flow OK button available.
        ButFlowsOk.IsEnabled = True
    End Sub

    ' one at a time (for undo/redo purposes)
    Private Sub FlowInputGrid_CellEditEnded(sender As Object, e As CellEditEventArgs) Handles FlowInputGrid.CellEditEnded
        ' Only the first ended edit while StillGridEditing is False records an undo step; later
        ' cell edits join that step until the flag is cleared.
        If StillGridEditing = False Then
            SetUndoRedo("Edit Flow Rates", True)
            StillGridEditing = True
        End If
    End Sub

    Private Sub ButUndo_Click(sender As Object, e As RoutedEventArgs) Handles ButUndo.Click
        ' Undo moves urIndex back; the undo tooltip then comes from the new index and the redo
        ' tooltip from the step just undone, so from 3 to 2 the tips come from slots 2 and 3.
        UndoRedo.Undo()
        If urIndex = 0 Then
            ButUndo.IsEnabled = False
        Else
            ButUndo.IsEnabled = True
            ButUndo.ToolTip = undoToolTip(urIndex)
        End If
        ButRedo.IsEnabled = True
        ButRedo.ToolTip = redoToolTip(urIndex + 1)
        ' Results are marked stale, then every grid and view is refreshed from the restored data.
        ResultsAreCurrent = False
        Call UpdateReachInputGrid()
        If TotSec > 0 Then
            Call UpdateSecInputGrid()
            Call UpdateFlowInputGrid()
        End If
        Call PlotChSec()
        Call RefreshPlan()
        Call PlotProf()
        If TabPlan.IsSelected Then Call PlotPlanNew()
        If Tab3D.IsSelected = True Then PlotChannel3D()
        Call UpdateSecList()
        ' Single-line If with a nested Else If: the reach tab wins when a reach is selected,
        ' otherwise the section tab if a section is.
        If RchNo > 0 Then InputTab.SelectedIndex = 0 Else If SecNo > 0 Then InputTab.SelectedIndex = 1
    End Sub

    Private Sub ButRedo_Click(sender As Object, e As RoutedEventArgs) Handles ButRedo.Click
        UndoRedo.Redo()
        ButUndo.IsEnabled = True
        ButUndo.ToolTip = undoToolTip(urIndex)
        ' Redo stops at urStored, the last step saved.
        If urIndex = urStored Then
            ButRedo.IsEnabled = False
        Else
            ButRedo.IsEnabled = True
            ButRedo.ToolTip = redoToolTip(urIndex + 1)
        End If
        ResultsAreCurrent = False
        Call UpdateReachInputGrid()
        If TotSec > 0 Then
            Call UpdateSecInputGrid()
            Call UpdateFlowInputGrid()
        End If
        Call PlotChSec()
        Call RefreshPlan()
        Call PlotProf()
        If TabPlan.IsSelected Then Call PlotPlanNew()
        If Tab3D.IsSelected = True Then PlotChannel3D()
        Call UpdateSecList()
        If RchNo > 0 Then
            InputTab.SelectedIndex = 0
        ElseIf SecNo > 0 Then
            InputTab.SelectedIndex = 1
        End If
    End Sub

    ''' <summary>
    ''' A new step drops any pending redo; EnUndo lets the caller save a step and still leave Undo
    ''' disabled.
    ''' </summary>
    Sub SetUndoRedo(tip As String, EnUndo As Boolean)
        UndoRedo.SaveUndo()
        ButRedo.IsEnabled = False
        ButUndo.IsEnabled = EnUndo
        ButUndo.ToolTip = "Undo " + tip
        ButRedo.ToolTip = "Redo " + tip
        ' Stored after SaveUndo, at the index it leaves, which is where the undo and redo handlers
        ' look them up.
        undoToolTip(urIndex) = ButUndo.ToolTip
        redoToolTip(urIndex) = ButRedo.ToolTip
    End Sub

    Private Sub MenuOverbanks_Click(sender As Object, e As RoutedEventArgs) Handles MenuOverbanks.Click
        ' Nothing to redraw without sections.
        If TotSec <= 0 Then Exit Sub
        RefreshPlan()
    End Sub

    Private Sub CheckAutoOverbank_Click(sender As Object, e As RoutedEventArgs) Handles CheckAutoOverbank.Click
        ' Redrawn only when the cross-section tab is showing.
        If TabXSections.IsSelected Then PlotChSec()
    End Sub

    ''' <summary>
    ''' Computes the two inner control points of each cubic Bezier segment joining consecutive
    ''' knots, so n+1 knots give n pairs; the first points are solved per axis from a tridiagonal
    ''' system.
    ''' </summary>
    Private Sub GetCurveControlPoints(ByVal knots() As Point, ByRef firstControlPoints() As Point, ByRef secondControlPoints() As Point)
        If knots Is Nothing Then Throw New ArgumentNullException("knots")
        Dim n As Integer = knots.Length - 1
        If n < 1 Then Throw New ArgumentException("At least two knot points required", "knots")
        ' Two knots: controls at one and two thirds along the line, so (0,0) to (3,3) gives (1,1)
        ' and (2,2).
        If n = 1 Then
            ' Special case: Bezier curve is a straight line.
            ReDim firstControlPoints(0)
            firstControlPoints(0).X = (2 * knots(0).X + knots(1).X) / 3
            firstControlPoints(0).Y = (2 * knots(0).Y + knots(1).Y) / 3
            ReDim secondControlPoints(0)
            secondControlPoints(0).X = 2 * firstControlPoints(0).X - knots(0).X
            secondControlPoints(0).Y = 2 * firstControlPoints(0).Y - knots(0).Y
            Exit Sub
        End If
        ' Calculate first Bezier control points
        ' Right hand side vector
        Dim rhs(n - 1) As Double

        ' Set right hand side X values
        For i As Integer = 1 To n - 1 - 1
            rhs(i) = 4 * knots(i).X + 2 * knots(i + 1).X
        Next
        rhs(0) = knots(0).X + 2 * knots(1).X
        ' Knot X values 0, 1, 2 give rhs 2 and (8·1 + 2)/2 = 5, which the solver turns into first
        ' controls 1/3 and 4/3.
        rhs(n - 1) = (8 * knots(n - 1).X + knots(n).X) / 2.0
        ' Get first control points X-values
        Dim x As Double() = GetFirstControlPoints(rhs)

        ' Set right hand side Y values
        For i As Integer = 1 To n - 1 - 1
            rhs(i) = 4 * knots(i).Y + 2 * knots(i + 1).Y
        Next
        rhs(0) = knots(0).Y + 2 * knots(1).Y
        rhs(n - 1) = (8 * knots(n - 1).Y + knots(n).Y) / 2.0
        ' Get first control points Y-values
        Dim y As Double() = GetFirstControlPoints(rhs)

        ' Fill output arrays.
        ReDim firstControlPoints(n - 1)
        ReDim secondControlPoints(n - 1)
        For i As Integer = 0 To n - 1
            ' First control point
            firstControlPoints(i) = New Point(x(i), y(i))
            ' Second control point
            If i < n - 1 Then
                secondControlPoints(i) = New Point(2 * knots(i + 1).X - x(i + 1), 2 * knots(i + 1).Y - y(i + 1))
            Else
                ' The last second control is the midpoint of the end knot and the last first
                ' control: (2 + 4/3)/2 = 5/3, so the points fall at even thirds from 0 to 2.
                secondControlPoints(i) = New Point((knots(n).X + x(n - 1)) / 2, (knots(n).Y + y(n - 1)) / 2)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Solves a tridiagonal system with off-diagonals 1 and a diagonal of 2 in the first row, 3.5
    ''' in the last and 4 elsewhere: a forward sweep keeps 1/b in tmp, then back-substitution
    ''' corrects from the end.
    ''' </summary>
    Private Function GetFirstControlPoints(ByVal rhs() As Double) As Double()
        Dim n As Integer = rhs.Length
        Dim x As Double() = New Double(n - 1) {}
        Dim tmp As Double() = New Double(n - 1) {}
        Dim b As Double = 2.0

        x(0) = rhs(0) / b
        For i As Integer = 1 To n - 1
            tmp(i) = 1 / b
            ' For rhs (2, 5): x0 = 1, then b = 3.5 − 0.5 = 3 and x1 = (5 − 1)/3 = 4/3; the back
            ' step gives x0 = 1 − 0.5·4/3 = 1/3.
            b = (If(i < n - 1, 4.0, 3.5)) - tmp(i)
            x(i) = (rhs(i) - x(i - 1)) / b
        Next

        For i As Integer = 1 To n - 1
            x(n - i - 1) -= tmp(n - i) * x(n - i)
        Next

        Return x
    End Function


    Private Sub ButPlanCurved_Click(sender As Object, e As RoutedEventArgs) Handles ButPlanCurved.Click
        ' Switches between curved and straight plan drawing and redraws at once.
        DrawCurvedPl = Not DrawCurvedPl
        PlotPlanNew()
    End Sub
End Class
