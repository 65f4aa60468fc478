' Lays out hydrograph icons on the canvas, handles the toolbar buttons that create each kind of
' hydrograph, and tracks the canvas selection shown by six highlight rectangles. All of it works
' on shared arrays indexed by hydrograph number from 1 to MaxHyd (HydType, InflowA, InflowB,
' ComboSel, XCoord, YCoord), on the current number HNo, and on the selection slots HydSelections(1
' To MaxSelections). The junction, reach, route and divert buttons read the selection that
' CanvasSelectorMD builds and CanvasSelectorMU sorts. Each create button fills a free slot, then
' calls AddNewHydrograph, SetUpTableGrid, SetupChartList and GetNextHydrograph, selects grid row
' HNo - 1 and calls ChooseInputTab, in that order.
Imports System
Imports System.Data
Imports System.Globalization.CultureInfo
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports C1.WPF.FlexGrid
Imports Microsoft.Win32
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class MainWindow
    Inherits Window

#Region "Declarations"

#End Region

    ''' <summary>
    ''' Assigns XCoord/YCoord for every hydrograph in number order, using BaseX/BaseY as a moving
    ''' cursor. Runoff types go in a row stepping 2*IconWid to the right, and downstream types step
    ''' 2*IconHt down from their inflow. An unmodified model is fully re-laid out; a modified one
    ''' only places icons still at (0,0).
    ''' </summary>
    Private Sub ArrangeIcons()

        Dim j As Integer = 0
        Dim RCount As Integer = 0
        Dim SCount As Integer = 1
        X1 = 0
        Y1 = 0
        X2 = Canvas1.Width

        If Not ModelHasBeenModified Then

            ' Counts the runoff hydrographs so that the row of runoff icons can be centred on the
            ' canvas width.
            For i = 1 To MaxHyd
                Select Case HydType(i)
                    Case "SBUH Runoff", "NRCS Runoff", "Rational", "Mod Rational", "Malcom", "Manual"
                        RCount += 1
                    Case "Pond Route", "Junction", "Reach", "Diversion1"
                        SCount += 1
                End Select
            Next

            ' Example: X2 = 800, RCount = 3, IconWid = 20 gives (800 - 80) * 0.5 - 40 = 320. The
            ' first runoff is then placed at 360, and the row 360, 400, 440 is centred on 400.
            BaseX = (((X2 - ((RCount - 1) * IconWid * 2)) * 0.5) - 2 * IconWid)

            ' With many runoff hydrographs the centring goes negative, so the row starts at the
            ' left edge.
            If BaseX < 0 Then BaseX = 0
            BaseY = IconHt

            If SnaptoGridCheck.IsChecked Then
                ' Fix truncates toward zero, so the cursor drops to a grid multiple and is then
                ' shifted by half an icon.
                BaseX = Fix(BaseX / gridsize) * gridsize - IconWid * 0.5
                BaseY = Fix(BaseY / gridsize) * gridsize + IconHt * 0.5
            End If

        ElseIf ModelHasBeenModified Then

            ' Moves the cursor to the lowest row already placed. A hydrograph at least one icon
            ' height below the current BaseY resets both coordinates to its position; otherwise
            ' BaseX only grows to the widest X seen. New icons therefore continue after existing
            ' ones.
            BaseX = 0
            BaseY = 0
            For i = 1 To MaxHyd
                If XCoord(i) > BaseX Then BaseX = XCoord(i)
                If YCoord(i) >= (BaseY + IconHt) Then
                    BaseY = YCoord(i)
                    BaseX = XCoord(i)
                End If
                ' Keeps the cursor off the top edge when no placed icon has a nonzero Y.
                If BaseY = 0 Then BaseY = IconHt
            Next
        End If

        Dim TotalX As Single
        Dim SumX As Single

        For i = 1 To MaxHyd

            Select Case HydType(i)

                Case "SBUH Runoff", "NRCS Runoff", "Rational", "Mod Rational", "Malcom", "Manual"
                    ' The Case already ensures a nonempty type. The test reduces to: always place
                    ' in an unmodified model, but in a modified one only place unplaced icons.
                    If (HydType(i) <> Nothing And Not ModelHasBeenModified) Or
                        (ModelHasBeenModified And XCoord(i) = 0 And YCoord(i) = 0 And HydType(i) <> Nothing) Then

                        ' Steps before assigning, which is why the centring formula subtracts an
                        ' extra 2*IconWid.
                        BaseX = (BaseX + (2 * IconWid))
                        XCoord(i) = BaseX
                        YCoord(i) = BaseY
                    End If

                Case "Junction"
                    If (HydType(i) <> Nothing And Not ModelHasBeenModified) Or
                         (ModelHasBeenModified And XCoord(i) = 0 And YCoord(i) = 0 And HydType(i) <> Nothing) Then

                        ' A junction's X is the mean X of its inflows, the j where ComboSel(i, j)
                        ' is nonzero. Example: inflows at 360 and 440 give 400. Only j up to i is
                        ' scanned, because btnAdd numbers a junction above all its inflows. With
                        ' no inflows found, the current BaseX is kept.
                        TotalX = 0
                        SumX = 0
                        For j = 1 To i
                            If ComboSel(i, j) Then
                                SumX = SumX + XCoord(j)
                                TotalX += 1
                            End If
                        Next
                        If TotalX > 0 Then
                            BaseX = SumX / TotalX
                        End If
                        BaseY = BaseY + (2 * IconHt)
                        XCoord(i) = BaseX
                        YCoord(i) = BaseY
                    End If

                Case "Diversion1"
                    If (HydType(i) <> Nothing And Not ModelHasBeenModified) Or
                         (ModelHasBeenModified And XCoord(i) = 0 And YCoord(i) = 0 And HydType(i) <> Nothing) Then

                        ' Diversion1 goes one icon width left of its inflow and one step down.
                        ' Diversion2, numbered next by btnDivert, goes one width right at the same
                        ' BaseY, so the pair sits side by side under the inflow.
                        BaseX = XCoord(InflowA(i)) - 1 * IconWid
                        BaseY = BaseY + (2 * IconHt)
                        XCoord(i) = BaseX
                        YCoord(i) = BaseY
                    End If

                Case "Diversion2"
                    If (HydType(i) <> Nothing And Not ModelHasBeenModified) Or
                        (ModelHasBeenModified And XCoord(i) = 0 And YCoord(i) = 0 And HydType(i) <> Nothing) Then

                        BaseX = XCoord(InflowA(i)) + 1 * IconWid
                        XCoord(i) = BaseX
                        YCoord(i) = BaseY
                    End If

                Case "Reach"
                    If (HydType(i) <> Nothing And Not ModelHasBeenModified) Or
                        (ModelHasBeenModified And XCoord(i) = 0 And YCoord(i) = 0 And HydType(i) <> Nothing) Then

                        ' A reach sits directly below its inflow, one step lower than the previous
                        ' placement.
                        BaseX = XCoord(InflowA(i))
                        BaseY = BaseY + (2 * IconHt)
                        XCoord(i) = BaseX
                        YCoord(i) = BaseY
                    End If

                Case "Pond Route"
                    If (HydType(i) <> Nothing And Not ModelHasBeenModified) Or
                        (ModelHasBeenModified And XCoord(i) = 0 And YCoord(i) = 0 And HydType(i) <> Nothing) Then

                        ' A pond route is placed the same way as a reach: directly below its
                        ' inflow.
                        BaseX = XCoord(InflowA(i))
                        BaseY = BaseY + (2 * IconHt)
                        XCoord(i) = BaseX
                        YCoord(i) = BaseY
                    End If

                Case Else
                    ' Empty or unrecognised types are reset to (0,0), which in a modified model
                    ' marks them as unplaced.
                    XCoord(i) = 0
                    YCoord(i) = 0

            End Select

        Next i

    End Sub

    'Exit from menu
    Private Sub MenuExit_Click(sender As Object, e As RoutedEventArgs) Handles MenuExit.Click
        ' Sets the flag before Close so it is already true when the window's closing sequence
        ' starts.
        ExitFromMenu = True
        Me.Close()
    End Sub

    Private Sub MenuNew_Click(sender As Object, e As RoutedEventArgs) Handles MenuNew.Click
        ' The save dialog runs before NewProject, while the current project is still in place.
        SaveProjectDialog()
        NewProject()
    End Sub

    ''' <summary>
    ''' Creates an NRCS runoff hydrograph in slot HNo if that slot is empty; an HNo of zero or less
    ''' is treated as 1. A runoff has no inflows, so InflowA/InflowB are zeroed.
    ''' </summary>
    Private Sub btnSCS_Click(sender As Object, e As RoutedEventArgs) Handles btnSCS.Click
        If HNo <= 0 Then HNo = 1
        If HNo <= MaxHyd And HydType(HNo) = Nothing Then
            HydType(HNo) = "NRCS Runoff"
            InflowA(HNo) = 0
            InflowB(HNo) = 0
            AddNewHydrograph()
            SetUpTableGrid()
            SetupChartList()
            GetNextHydrograph()
            ' Grid rows are zero-based while hydrograph numbers start at 1.
            GridTable.Select(HNo - 1, 1, True)
            ChooseInputTab()
        ElseIf HydType(HNo) <> "" Then
            MessageBox.Show("Hydrograph " & HNo.ToString & " already exists. Please unselect.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
        Else
            MessageBox.Show("Not enough remaining hydrographs. " & MaxHyd.ToString & " is the maximum.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If

    End Sub

    ''' <summary>
    ''' Same flow as btnSCS_Click, but the new hydrograph's type is Rational.
    ''' </summary>
    Private Sub btnRat_Click(sender As Object, e As RoutedEventArgs) Handles btnRat.Click
        If HNo <= 0 Then HNo = 1
        If HNo <= MaxHyd And HydType(HNo) = Nothing Then
            HydType(HNo) = "Rational"
            InflowA(HNo) = 0
            InflowB(HNo) = 0
            AddNewHydrograph()
            SetUpTableGrid()
            SetupChartList()
            GetNextHydrograph()
            GridTable.Select(HNo - 1, 1, True)
            ChooseInputTab()
        ElseIf HydType(HNo) <> "" Then
            MessageBox.Show("Hydrograph " & HNo.ToString & " already exists. Please unselect.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
        Else
            MessageBox.Show("Not enough remaining hydrographs. " & MaxHyd.ToString & " is the maximum.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Sub

    ''' <summary>
    ''' Builds a junction from the current selection. After CanvasSelectorMU's sort, a nonzero slot
    ''' 2 means at least two hydrographs are selected.
    ''' </summary>
    Private Sub btnAdd_Click(sender As Object, e As RoutedEventArgs) Handles btnAdd.Click
        If HydSelections(2) = 0 Then
            MessageBox.Show("Must have at least two existing inflow hydrographs selected.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End If

        ' Leaves HNo at the last nonzero selection, which after the ascending sort is the highest
        ' selected number.
        For X = 1 To MaxSelections
            If HydSelections(X) > 0 Then
                HNo = HydSelections(X)
            End If
        Next

        ' The junction takes the first empty slot above every inflow, which ArrangeIcons relies on
        ' when it scans ComboSel(i, j) for j up to i.
        For X = HNo + 1 To MaxHyd
            If HydType(X) = Nothing Then

                If X > MaxHyd Then
                    MessageBox.Show("Not enough remaining hydrographs. " & MaxHyd.ToString & " is the maximum.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If

                HNo = X
                For Y = 1 To MaxSelections
                    If HydSelections(Y) > 0 Then
                        ' Stores the inflow number in ComboSel(junction, inflow); any nonzero
                        ' entry marks that inflow as part of the junction.
                        ComboSel(HNo, HydSelections(Y)) = HydSelections(Y)
                    End If
                Next
                InflowA(HNo) = 0
                InflowB(HNo) = 0
                HydType(HNo) = "Junction"
                AddNewHydrograph()
                SetUpTableGrid()
                SetupChartList()
                GetNextHydrograph()
                GridTable.Select(HNo - 1, 1, True)
                ChooseInputTab()
                Exit For
            End If
        Next
        ' When the loop runs out without Exit For, X ends at MaxHyd + 1, which signals that no
        ' free slot was found.
        If X > MaxHyd Then
            MessageBox.Show("Not enough remaining hydrographs. " & MaxHyd.ToString & " is the maximum.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Sub

    Private Sub btnReach_Click(sender As Object, e As RoutedEventArgs) Handles btnReach.Click
        ' Requires exactly one selected hydrograph, which must be the current HNo and must exist.
        ' The reach takes the first empty slot above it, with that selection as InflowA.
        If HydSelections(1) = HNo And HydSelections(2) = 0 And HydType(HNo) <> Nothing Then
            For X = HNo + 1 To MaxHyd
                If HydType(X) = Nothing Then
                    HNo = X
                    InflowA(HNo) = HydSelections(1)
                    InflowB(HNo) = 0
                    HydType(HNo) = "Reach"
                    AddNewHydrograph()
                    SetUpTableGrid()
                    SetupChartList()
                    GetNextHydrograph()
                    GridTable.Select(HNo - 1, 1, True)
                    ChooseInputTab()
                    Exit For
                End If
            Next
            ' X exceeds MaxHyd only if the loop finished without finding an empty slot.
            If X > MaxHyd Then MessageBox.Show("Not enough remaining hydrographs. " & MaxHyd.ToString & " is the maximum.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
        ElseIf HydSelections(2) > 0 Then
            MessageBox.Show("Please select a single inflow hydrograph.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
        Else
            MessageBox.Show("Please select an inflow hydrograph.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Sub

    Private Sub btnRoute_Click(sender As Object, e As RoutedEventArgs) Handles btnRoute.Click
        ' Same rules as btnReach_Click, but creates a Pond Route fed by the single selection.
        If HydSelections(1) = HNo And HydSelections(2) = 0 And HydType(HNo) <> Nothing Then
            For X = HNo + 1 To MaxHyd
                If HydType(X) = Nothing Then
                    HNo = X
                    InflowA(HNo) = HydSelections(1)
                    InflowB(HNo) = 0
                    HydType(HNo) = "Pond Route"
                    AddNewHydrograph()
                    SetUpTableGrid()
                    SetupChartList()
                    GetNextHydrograph()
                    GridTable.Select(HNo - 1, 1, True)
                    ChooseInputTab()
                    Exit For
                End If
            Next
            If X > MaxHyd Then MessageBox.Show("Not enough remaining hydrographs. " & MaxHyd.ToString & " is the maximum.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
        ElseIf HydSelections(2) > 0 Then
            MessageBox.Show("Please select a single inflow hydrograph.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
        Else
            MessageBox.Show("Please select an inflow hydrograph.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Sub

    Private Sub btnDivert_Click(sender As Object, e As RoutedEventArgs) Handles btnDivert.Click
        ' A diversion needs two consecutive empty slots above HNo. Example: HNo = 5 with 6 and 7
        ' free gives Diversion1 at 6 and Diversion2 at 7, with HNo ending at 7. Both halves share
        ' the same InflowA.
        If HydSelections(1) = HNo And HydSelections(2) = 0 And HNo < (MaxHyd - 1) And HydType(HNo) <> Nothing Then
            For X = HNo + 1 To MaxHyd - 1
                If HydType(X) = Nothing And HydType(X + 1) = Nothing Then
                    HNo = X
                    HydType(HNo) = "Diversion1"
                    InflowA(HNo) = HydSelections(1)
                    ' The first half only gets an icon; only the second half goes through
                    ' AddNewHydrograph and the grid/chart refresh.
                    AddNewIcon(HNo)
                    HNo += 1
                    HydType(HNo) = "Diversion2"
                    InflowA(HNo) = HydSelections(1)
                    AddNewHydrograph()
                    SetUpTableGrid()
                    SetupChartList()
                    GetNextHydrograph()
                    GridTable.Select(HNo - 1, 1, True)
                    ChooseInputTab()
                    Exit For
                End If
            Next
            If X > MaxHyd - 1 Then MessageBox.Show("Not enough remaining hydrographs. " & MaxHyd.ToString & " is the maximum.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
        ElseIf HydSelections(1) = HNo And (HNo + 2) >= MaxHyd Then
            MessageBox.Show("Not enough remaining hydrographs. " & MaxHyd.ToString & " is the maximum.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
        ElseIf HydSelections(2) > 0 Then
            MessageBox.Show("Please select a single inflow hydrograph.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
        ElseIf HydSelections(1) = 0 Or HydType(HNo) = Nothing Then
            MessageBox.Show("Please select an inflow hydrograph.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as btnSCS_Click, but does not reset InflowA/InflowB and selects TabNew before
    ''' ChooseInputTab.
    ''' </summary>
    Private Sub btnManual_Click(sender As Object, e As RoutedEventArgs) Handles btnManual.Click
        If HNo <= 0 Then HNo = 1
        If HNo <= MaxHyd And HydType(HNo) = Nothing Then
            HydType(HNo) = "Manual"
            AddNewHydrograph()
            SetUpTableGrid()
            SetupChartList()
            GetNextHydrograph()
            GridTable.Select(HNo - 1, 1, True)
            TabNew.IsSelected = True
            ChooseInputTab()
        ElseIf HydType(HNo) <> "" Then
            MessageBox.Show("Hydrograph " & HNo.ToString & " already exists. Please unselect.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
        Else
            MessageBox.Show("Not enough remaining hydrographs. " & MaxHyd.ToString & " is the maximum.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Sub

    ''' <summary>
    ''' Updates the selection when the mouse goes down, with HNo as the hydrograph under the pointer
    ''' when ImHit is set. A plain click replaces the selection with HNo; a shift-click adds it to
    ''' the first empty slot. Rectangles are only positioned here, and CanvasSelectorMU makes them
    ''' visible.
    ''' </summary>
    Public Sub CanvasSelectorMD() 'Canvas Selector Mouse Down
        Select Case ImHit
            Case True
                If My.Computer.Keyboard.ShiftKeyDown Then
                    ' A filled last slot means the selection list is full, so the click only
                    ' beeps.
                    If HydSelections(MaxSelections) > 0 Then
                        System.Media.SystemSounds.Beep.Play()
                        Exit Sub
                    End If
                    ' A shift-click fills the first empty slot; slot 1 is normally set by a plain
                    ' click and is only empty when nothing is selected. A hydrograph already in the
                    ' list only beeps.
                    For X = 1 To MaxSelections
                        If HydSelections(X) = 0 Then
                            For Y = 1 To MaxSelections
                                If HydSelections(Y) = HNo Then
                                    System.Media.SystemSounds.Beep.Play()
                                    Exit Sub
                                End If
                            Next
                            HydSelections(X) = HNo
                            Select Case X
                                Case 1
                                    ' Each slot has its own rectangle. It is placed at the mouse
                                    ' point less OffsetX/OffsetY and the rectangle's own
                                    ' RectOffsetX/RectOffsetY.
                                    SelRect1.SetValue(Canvas.LeftProperty, (MousePoint.X - OffsetX) - RectOffsetX)
                                    SelRect1.SetValue(Canvas.TopProperty, (MousePoint.Y - OffsetY) - RectOffsetY)
                                Case 2
                                    SelRect2.SetValue(Canvas.LeftProperty, (MousePoint.X - OffsetX) - RectOffsetX)
                                    SelRect2.SetValue(Canvas.TopProperty, (MousePoint.Y - OffsetY) - RectOffsetY)
                                Case 3
                                    SelRect3.SetValue(Canvas.LeftProperty, (MousePoint.X - OffsetX) - RectOffsetX)
                                    SelRect3.SetValue(Canvas.TopProperty, (MousePoint.Y - OffsetY) - RectOffsetY)
                                Case 4
                                    SelRect4.SetValue(Canvas.LeftProperty, (MousePoint.X - OffsetX) - RectOffsetX)
                                    SelRect4.SetValue(Canvas.TopProperty, (MousePoint.Y - OffsetY) - RectOffsetY)
                                Case 5
                                    SelRect5.SetValue(Canvas.LeftProperty, (MousePoint.X - OffsetX) - RectOffsetX)
                                    SelRect5.SetValue(Canvas.TopProperty, (MousePoint.Y - OffsetY) - RectOffsetY)
                                Case 6
                                    SelRect6.SetValue(Canvas.LeftProperty, (MousePoint.X - OffsetX) - RectOffsetX)
                                    SelRect6.SetValue(Canvas.TopProperty, (MousePoint.Y - OffsetY) - RectOffsetY)
                            End Select
                            Exit For
                        End If
                    Next
                Else
                    TurnOffSelectorRect()
                    ' Clearing from index 0 for MaxSelections + 1 elements empties slot 0 and
                    ' every slot up to MaxSelections.
                    Array.Clear(HydSelections, 0, MaxSelections + 1)
                    HydSelections(1) = HNo
                    SelRect1.SetValue(Canvas.LeftProperty, (MousePoint.X - OffsetX) - RectOffsetX)
                    SelRect1.SetValue(Canvas.TopProperty, (MousePoint.Y - OffsetY) - RectOffsetY)
                End If
            Case False
                ' A click on empty canvas drops the whole selection.
                TurnOffSelectorRect()
        End Select
    End Sub

    Public Sub CanvasSelectorMU() 'Canvas Selector Mouse Up
        ' A drag ends the selection: the list is cleared and SelRect1 is hidden.
        If IsDragging Then
            SelRect1.Visibility = Visibility.Hidden
            Array.Clear(HydSelections, 0, MaxSelections + 1)
        ElseIf ImHit Then
            ' Shows rectangles by slot before the sort, so each rectangle matches the slot it was
            ' positioned for in CanvasSelectorMD.
            For X = 1 To MaxSelections
                If HydSelections(X) > 0 Then
                    Select Case X
                        Case 1
                            SelRect1.Visibility = Visibility.Visible
                        Case 2
                            SelRect2.Visibility = Visibility.Visible
                        Case 3
                            SelRect3.Visibility = Visibility.Visible
                        Case 4
                            SelRect4.Visibility = Visibility.Visible
                        Case 5
                            SelRect5.Visibility = Visibility.Visible
                        Case 6
                            SelRect6.Visibility = Visibility.Visible
                    End Select
                End If
            Next

            'Bubble Sort Hydraduph Numbers in ascending order (ignores zeros)
            For i1 = 1 To MaxSelections - 1
                ' Zeros never move, and nonzero entries end in ascending order among themselves.
                ' Example: 7,3,0,5 becomes 3,7,0,5 and then 3,5,0,7.
                For j1 = i1 + 1 To MaxSelections
                    If HydSelections(i1) > HydSelections(j1) And HydSelections(j1) > 0 Then
                        Dim iTemp As Integer = HydSelections(i1)
                        HydSelections(i1) = HydSelections(j1)
                        HydSelections(j1) = iTemp
                    End If
                Next j1
            Next i1
        End If
    End Sub

    ''' <summary>
    ''' Clears every selection slot and hides all six rectangles, so list and display stay in step.
    ''' </summary>
    Public Sub TurnOffSelectorRect()
        Array.Clear(HydSelections, 0, MaxSelections + 1)
        SelRect1.Visibility = Visibility.Hidden
        SelRect2.Visibility = Visibility.Hidden
        SelRect3.Visibility = Visibility.Hidden
        SelRect4.Visibility = Visibility.Hidden
        SelRect5.Visibility = Visibility.Hidden
        SelRect6.Visibility = Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Shows only SelRect1, treating XCoord/YCoord as the icon centre and shifting by half an icon.
    ''' It stays hidden when nothing is selected or the hydrograph has no type.
    ''' </summary>
    Public Sub TurnOnSelectorRect(ByVal SelectedHydNo As Integer)
        If HydSelections(1) > 0 And HydType(SelectedHydNo) <> "" Then
            SelRect1.SetValue(Canvas.LeftProperty, XCoord(SelectedHydNo) - 0.5 * IconWid - RectOffsetX)
            SelRect1.SetValue(Canvas.TopProperty, YCoord(SelectedHydNo) - 0.5 * IconHt - RectOffsetY)
            SelRect1.Visibility = Visibility.Visible
        Else
            SelRect1.Visibility = Visibility.Hidden
        End If
    End Sub

End Class
