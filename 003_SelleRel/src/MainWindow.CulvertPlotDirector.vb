Imports System.Data.OleDb
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Math
Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Checks the inputs, sets the profile slope and wall colour, then draws each view whose button
    ''' is checked.
    ''' </summary>
    Public Sub PlotDirectorCulv()
        'This check might lead to a blank graph so that one knows something is up.
        If TopElev(CulvNo) = 0 Or InvD(CulvNo) = 0 Or InvU(CulvNo) = 0 Or
            PRise(CulvNo) = 0 Or PSpan(CulvNo) = 0 Or CrestLength(CulvNo) = 0 Or
            CulvLength(CulvNo) = 0 Then
            ' Leaving here also keeps the slope below from dividing by a zero CulvLength.
            NothingToPlot("Culvert") : Exit Sub
        End If
        'Culvert profile slope.
        SLInv(CulvNo) = (InvU(CulvNo) - InvD(CulvNo)) / CulvLength(CulvNo)
        'Need to read the material that is currently input.
        GetCulvWallColor()
        'Now run the director.
        If RadButCulvProfile.IsChecked = True Then PlotCulvProf()
        ' The view buttons sit in three separate radio groups, so one from each group can be
        ' checked at once. Several plot routines can then run in one call, in this order.
        If RadButCulvSect.IsChecked = True Then PlotCulvSect()
        If RadButCulvPlan.IsChecked = True Then PlotCulvPlan()
        If RadButCulvRating.IsChecked = True Then PlotCulvRating()
        If RadButCulvScour.IsChecked = True Then
            ' ScourPlanView is toggled by clicking the "Plan" or "Profile" text on the canvas.
            If ScourPlanView = True Then PlotCulvScourPlan() Else PlotCulvScourProf()
        End If
        If RadButCulvApron.IsChecked = True Then
            ' The sense is reversed from the scour test: False draws the apron plan.
            If ApronSectionView = False Then PlotScourApronPlan() Else PlotScourApronProf()
        End If
    End Sub

    Private Sub btnSettingsCulv_Click(sender As Object, e As RoutedEventArgs) Handles btnSettingsCulv.Click
        ' Snapshot taken before the dialog so a unit change made inside it can be detected
        ' afterwards.
        Dim goMet As Boolean
        'Need to check if GoMetric has changed.  If so, need to delete the IDFFilePathSetting settings string. Save the value to a temporary boolean variable first.
        goMet = GoMetric
        Dim SettingsWin = New Settings
        SettingsWin.ShowDialog()
        ' A unit change discards the current project data through NewProject, not just the IDF
        ' path.
        If GoMetric <> goMet Then
            'They are not equal, therefore the value was changed and the old IDF file path needs to be removed.
            My.Settings.IDFFilePathSetting = ""
            'Recall Startup so that the new (or old) IDF information is used for this current project.
            Startup()
            'Clear the project data.
            NewProject()
            Msg = "Default IDF Curves have been loaded."
            Windows.MessageBox.Show(Msg, "Startup", MessageBoxButton.OK, MessageBoxImage.Information)
        Else
            UpdateCulvInputGrid()
            SetWindowTitle()
        End If
    End Sub

    ''' <summary>
    ''' Same steps as btnSettingsCulv_Click. A change to either handler must be made to both.
    ''' </summary>
    Private Sub btnSettingsCh_Click(sender As Object, e As RoutedEventArgs) Handles btnSettingsCh.Click
        'Open the Settings form and show.
        Dim goMet As Boolean
        'Need to check if GoMetric has changed.  If so, need to delete the IDFFilePathSetting settings string. Save the value to a temporary boolean variable first.
        goMet = GoMetric
        Dim SettingsWin = New Settings
        SettingsWin.ShowDialog()
        If GoMetric <> goMet Then
            'They are not equal, therefore the value was changed and the old IDF file path needs to be removed.
            My.Settings.IDFFilePathSetting = ""
            'Recall Startup so that the new (or old) IDF information is used for this current project.
            Startup()
            'Clear the project data.
            NewProject()
            Msg = "Default IDF Curves have been loaded."
            Windows.MessageBox.Show(Msg, "Startup", MessageBoxButton.OK, MessageBoxImage.Information)
        Else
            UpdateCulvInputGrid()
            SetWindowTitle()
        End If
    End Sub


    ''' <summary>
    ''' Handles the mouse down events for the canvases.  The specific event determined by the HitTest function.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub CanvasCu_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles CanvasCu.MouseDown
        Dim Result As HitTestResult
        Dim ItemHit As String = ""

        ' Uses the position stored by the last MouseMove, not the position in e.
        Result = VisualTreeHelper.HitTest(Me.CanvasCu, MousePoint)

        'Check if this is a plan drawing and kick off panning.  If this is anything else (i.e. profile, etc.), then a text click will be analyzed.
        'Boolean statement handles situation when drawing is zoomed out too much or drawing is not zoomed at all.
        If RadButCulvPlan.IsChecked = True And DeltaY > 1 Then
            ' Panning only starts in plan view with DeltaY above 1. DeltaY is written by the pan
            ' and wheel code, so this gate follows the last drag or zoom.
            MousePoint = System.Windows.Input.Mouse.GetPosition(Me.CanvasCu)
            CanvasCu.Cursor = Cursors.ScrollAll
            'Change the value of this boolean variable to let the system know that the drawing is 
            'being panned, to be used in the MouseMove routine.
            IsPanning = True
            StartX = MousePoint.X
            StartY = MousePoint.Y
            OrigxMax = xMax
            OrigxMin = xMin
            OrigyMax = yMax
            OrigyMin = yMin
        Else

            'The next section of the code deals with the toggle effects on the drawings.
            If Result.VisualHit.GetType() Is GetType(TextBlock) Then
                ' These names must match the Name of the text placed on the canvas, or the click
                ' does nothing.
                ItemHit = Result.VisualHit.GetValue(FrameworkElement.NameProperty)
                If ItemHit = "Profile" Then
                    ScourPlanView = False : PlotDirectorCulv()
                ElseIf ItemHit = "Plan" Then
                    ScourPlanView = True : PlotDirectorCulv()
                ElseIf ItemHit = "ApronSection" Then
                    ApronSectionView = True : PlotDirectorCulv()
                ElseIf ItemHit = "ApronPlan" Then
                    ApronSectionView = False : PlotDirectorCulv()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the X,Y text on the canvases.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub CanvasCu_MouseMove(sender As Object, e As MouseEventArgs) Handles CanvasCu.MouseMove
        'Get mouse position on the Canvas.
        MousePoint = System.Windows.Input.Mouse.GetPosition(Me.CanvasCu)

        'Shows all of the coordinate data assuming that this is a plan drawing.
        'Boolean statement handles situation when drawing is zoomed out too much or drawing is not zoomed at all.
        If RadButCulvPlan.IsChecked = True And DeltaY > 1 Then
            ' The bounds move opposite to the drag so the drawing follows the cursor. Dragging 5
            ' units right moves xMin 0 and xMax 100 to -5 and 95.
            If IsPanning Then
                'Change the value of this boolean variable to let the system know that the drawing is being zoomed, to be used in the MouseMove routine.
                ImZooming = True
                'Get the drawing displacement. 
                DeltaX = Me.XWorld(MousePoint.X) - Me.XWorld(StartX)
                DeltaY = Me.YWorld(MousePoint.Y) - Me.YWorld(StartY)
                'Get the new boundaries
                xMin = OrigxMin - DeltaX
                xMax = OrigxMax - DeltaX
                yMin = OrigyMin - DeltaY
                yMax = OrigyMax - DeltaY
                'Check to see if any variables are 0.  This happens if one clicks and the drawing and does not move the
                'mouse.  The 0 occurs because the starting coordinates and ending coordinates are the same and the difference between them is 0.
                'So check to see if the difference is zero, if so, then don't change the zoom.
                If xMin = 0 And xMax = 0 Then Exit Sub
                ' Redraws on every mouse move while the button is down.
                PlotCulvPlan()
            End If
        Else
            ' Coordinates are shown relative to CenterXx and CenterYy.
            XText.Text = "X = " + Format(Me.XWorld(MousePoint.X) - CenterXx, UnitFormat) + " " + UnitFeet
            'Nicely, the centerx variable is used as an indicator to see if the drawing has been initially loaded.
            'If no drawing loaded, then set to 0.
            If CenterYy = 0 Then
                YText.Text = "Elev = " + Format(Me.YWorld(MousePoint.Y) - CenterYy, UnitFormat) + " " + UnitFeet
            Else
                YText.Text = "Y = " + Format(Me.YWorld(MousePoint.Y) - CenterYy, UnitFormat) + " " + UnitFeet
            End If
        End If
    End Sub

    Private Sub CanvasCu_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles CanvasCu.MouseUp
        ' Ends panning in every view, not only in plan.
        Me.IsPanning = False
        CanvasCu.Cursor = Cursors.Arrow
    End Sub

    Private Sub CanvasCu_MouseWheel(sender As Object, e As MouseWheelEventArgs) Handles CanvasCu.MouseWheel
        'Boolean statement handles situation when drawing is zoomed out too much or drawing is not zoomed at all.
        If RadButCulvPlan.IsChecked = True And DeltaY > 1 Then
            'Get the zooom box size.
            DeltaX = xMax - xMin
            ' This overwrites the pan displacement with the current box size.
            DeltaY = yMax - yMin
            'Check for null zoom box.
            'This condition occurs after the first time the mean btn is clicked.
            If DeltaX = 0 And DeltaY = 1 Then Exit Sub

            'Zooming out, i.e. making the box larger.
            If e.Delta < 0 Then
                'Get the new boundaries.
                xMin -= 0.1 * DeltaX
                ' Each notch widens the box by 10% per side, 20% in all. xMin 0 and xMax 100
                ' become -10 and 110.
                xMax += 0.1 * DeltaX
                yMin -= 0.1 * DeltaY
                yMax += 0.1 * DeltaY
            ElseIf e.Delta > 0 Then
                '************ For Zooming IN ********************************
                'Check to see if the zoom box is too small and not allow zooming in.
                If DeltaX <= 1 Or DeltaY <= 1 Then ImZooming = False : Exit Sub
                'Get the new boundaries.
                xMin += 0.1 * DeltaX
                ' Each notch narrows the box by 10% per side. xMin 0 and xMax 100 become 10 and
                ' 90. Boxes of 1 unit or less are refused above.
                xMax -= 0.1 * DeltaX
                yMin += 0.1 * DeltaY
                yMax -= 0.1 * DeltaY
            End If
            'Change the value of this boolean variable to let the system know that the drawing is being zoomed, to be used in the MouseMove routine.
            ImZooming = True
            PlotCulvPlan()
            ' ImZooming is True only while PlotCulvPlan runs here.
            Me.ImZooming = False
        End If
    End Sub

    Public Sub GetCulvWallColor()
        ' Materials 0 and 3 are concrete and drawn gray. The metal materials are drawn dark slate
        ' gray.
        Select Case CulvMat(CulvNo)
            Case 0, 3
                CulvWallColor = Brushes.Gray
            Case 1, 2, 4, 5
                CulvWallColor = Brushes.DarkSlateGray
        End Select

    End Sub
    Public Sub SetCulvWallThickness()

        ' The combo binding is OneWay, so this line is what stores the selection. A SelectedIndex
        ' of -1 (no selection) falls to Case Else.
        CulvMat(CulvNo) = CulvNv.SelectedIndex

        Select Case CulvMat(CulvNo)
            '0 = Concrete, Circ
            '1 = Corrugated Metal 2 2/3 x 1/2 (68 x 13mm Corr)
            '2 = Corrugated Metal 6 x 1 (152 x 25mm Corr)
            '3 = Concrete, Arch, Tapered Inlet
            '4 = Smooth Steel
            '5 = Smooth Aluminum
            Case 0 'Concrete - Circ
                PipeWallThickness = 1.2
            Case 1 'Corrugated Metal 2 2/3 x 1/2 (68 x 13mm Corr)
                PipeWallThickness = 1.075
            Case 2 'Corrugated Metal 6 x 1 (152 x 25mm Corr)
                PipeWallThickness = 1.075
            Case 3 'Concrete - Arch, Tapered Inlet 
                PipeWallThickness = 1.075
            Case 4 'Smooth Steel
                PipeWallThickness = 1.12
            Case 5 'Smooth Aluminum
                PipeWallThickness = 1.12
            Case Else
                PipeWallThickness = 1.12
        End Select
    End Sub

    ''' <summary>
    ''' Set up the output grid for use.
    ''' </summary>
    Public Sub SetupCulvOutputGrid()
        'Remove all of the rows in the output grid.
        CulvOutputGrid.Rows.Clear()
        'Add a number of rows to acocmmodate for all of the input rows.
        'Add 1 to the value of 'nrows', since the first row of the grid is the header row and need to account for it.
        For ItemIndex = 1 To NPoints(CulvNo) + 1
            ' NPoints of 5 gives 6 rows. NPoints of 0 still gives 1 row.
            CulvOutputGrid.Rows.Add(New Row())
        Next ItemIndex
        'Set the ability to select ONLY ONE cell in the grid.
        CulvOutputGrid.Marquee.StrokeThickness = 1
        'Prevent the grid from being editable.
        CulvOutputGrid.IsReadOnly = True
        With CulvOutputGrid
            'The following sets the column headers to text intead of numbers.
            'First the rows to be merged.
            .ColumnHeaders.Rows(0).Height = "22"
            ' Adjacent cells in this row with equal text merge, so the repeated group names form
            ' one caption per group. Changing one cell's text splits its group.
            .ColumnHeaders.Rows(0).AllowMerging = True
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            'Merge all of the column headers using different column names.
            .ColumnHeaders(0, 0) = "DISCHARGE"
            .ColumnHeaders(0, 1) = "DISCHARGE"
            .ColumnHeaders(0, 2) = "DISCHARGE"
            .ColumnHeaders(0, 3) = "DISCHARGE"
            .ColumnHeaders(0, 4) = "VELOCITY"
            .ColumnHeaders(0, 5) = "VELOCITY"
            .ColumnHeaders(0, 6) = "VELOCITY"
            .ColumnHeaders(0, 7) = "DEPTH"
            .ColumnHeaders(0, 8) = "DEPTH"
            .ColumnHeaders(0, 9) = "DEPTH"
            .ColumnHeaders(0, 10) = "DEPTH"
            .ColumnHeaders(0, 11) = "HGL"
            .ColumnHeaders(0, 12) = "HGL"
            .ColumnHeaders(0, 13) = "HGL"
            .ColumnHeaders(0, 14) = "HEADWATER"
            .ColumnHeaders(0, 15) = "HEADWATER"
            .ColumnHeaders(0, 16) = "SCOUR"
            .ColumnHeaders(0, 17) = "SCOUR"
            .ColumnHeaders(0, 18) = "SCOUR"
            .ColumnHeaders(0, 19) = "SCOUR"
            .ColumnHeaders(0, 20) = "SCOUR"

            'Now we can set the neat column headers according to the organization above.
            'First set up the Second Row.
            .ColumnHeaders.Rows(1).Height = "22"
            'Next make all of the text centered in the row cells.
            .ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
            'Items in the Row 1... i.e. secondary column headers.
            .ColumnHeaders(1, 0) = "Ret Pd"
            .ColumnHeaders(1, 1) = "Total"
            .ColumnHeaders(1, 2) = "Pipe"
            .ColumnHeaders(1, 3) = "Overtop"
            .ColumnHeaders(1, 4) = "Channel"
            .ColumnHeaders(1, 5) = "Down"
            .ColumnHeaders(1, 6) = "Up"
            .ColumnHeaders(1, 7) = "Down"
            .ColumnHeaders(1, 8) = "Up"
            .ColumnHeaders(1, 9) = "Normal"
            .ColumnHeaders(1, 10) = "Critical"
            .ColumnHeaders(1, 11) = "Channel"
            .ColumnHeaders(1, 12) = "Down"
            .ColumnHeaders(1, 13) = "Up"
            .ColumnHeaders(1, 14) = "Hw"
            .ColumnHeaders(1, 15) = "Hw/D"
            .ColumnHeaders(1, 16) = "Depth"
            .ColumnHeaders(1, 17) = "Width"
            .ColumnHeaders(1, 18) = "Length"
            .ColumnHeaders(1, 19) = "Volume"
            .ColumnHeaders(1, 20) = "Location"

            'Now make the third row.
            .ColumnHeaders.Rows(2).Height = "22"
            'Next make all of the text centered in the row cells.
            .ColumnHeaders.Rows(2).HorizontalAlignment = HorizontalAlignment.Center
            'Items in the Row 2... i.e. tertiary column headers, i.e. units.
            .ColumnHeaders(2, 0) = "(Years)"
            ' The unit strings are read only when the grid is set up. It must be set up again
            ' after a unit change to refresh them.
            .ColumnHeaders(2, 1) = "(" + UnitQ + ")"
            .ColumnHeaders(2, 2) = "(" + UnitQ + ")"
            .ColumnHeaders(2, 3) = "(" + UnitQ + ")"
            .ColumnHeaders(2, 4) = "(" + UnitVel + ")"
            .ColumnHeaders(2, 5) = "(" + UnitVel + ")"
            .ColumnHeaders(2, 6) = "(" + UnitVel + ")"
            .ColumnHeaders(2, 7) = "(" + UnitFeet + ")"
            .ColumnHeaders(2, 8) = "(" + UnitFeet + ")"
            .ColumnHeaders(2, 9) = "(" + UnitFeet + ")"
            .ColumnHeaders(2, 10) = "(" + UnitFeet + ")"
            .ColumnHeaders(2, 11) = "(" + UnitFeet + ")"
            .ColumnHeaders(2, 12) = "(" + UnitFeet + ")"
            .ColumnHeaders(2, 13) = "(" + UnitFeet + ")"
            .ColumnHeaders(2, 14) = "(" + UnitFeet + ")"
            ' Hw/D is a ratio, so it has no unit.
            .ColumnHeaders(2, 15) = ""
            .ColumnHeaders(2, 16) = "(" + UnitFeet + ")"
            .ColumnHeaders(2, 17) = "(" + UnitFeet + ")"
            .ColumnHeaders(2, 18) = "(" + UnitFeet + ")"
            .ColumnHeaders(2, 19) = "(" + UnitVol + ")"
            .ColumnHeaders(2, 20) = "(" + UnitFeet + ")"


            ' Applies to every column in the grid, not just the 21 captioned above.
            For ItemIndex = 0 To CulvOutputGrid.Columns.Count - 1
                'Set the column header text to center all of the titles and values.
                .Columns(ItemIndex).HorizontalAlignment = HorizontalAlignment.Center
                .Columns(ItemIndex).Visible = True
            Next
            'Now, for the interior of the columns.
            For ItemIndex = 0 To CulvOutputGrid.Columns.Count - 1
                .Columns(ItemIndex).Width = New GridLength(65)

            Next

        End With
        'Keep the last column from disappearing if the zoom is too small.
        CulvOutputGrid.Columns(CulvOutputGrid.Columns.Count - 1).MinWidth = 10
        ' Star width lets the last column take the leftover space, after the fixed 65 set above.
        CulvOutputGrid.Columns(CulvOutputGrid.Columns.Count - 1).Width =
                                                    New GridLength(1, GridUnitType.Star)

    End Sub
End Class
