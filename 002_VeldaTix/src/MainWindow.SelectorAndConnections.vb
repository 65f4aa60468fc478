' Handles the window's hydrograph toolbar buttons, selection of hydrograph icons on the plan
' canvas, drawing of the connection arrows between icons, and deletion of a selected hydrograph or
' range. All of it works on shared 1-based state: HNo is the current hydrograph, HydType marks
' which slots are used (Nothing and "" compare equal in VB, so both mean empty), InflowA, InflowB
' and ComboSel record links, XCoord and YCoord hold icon centres, and HydSelections lists the
' selected numbers. Mouse-down positions the selector rectangles, mouse-up shows them and sorts
' HydSelections, and the buttons and delete then read that sorted list. DrawConnections rebuilds
' the shared sData path string, and DrawLineArrow appends arrowheads to it before the string is
' parsed into IconPath. Every change ends by refreshing the grid, chart list and input tab in a
' fixed order.
Imports System.IO
Imports System.Globalization
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended

Partial Public Class MainWindow
    Inherits System.Windows.Window


    'Build a Hydrograph
    Private Sub btnReach_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnReach.Click
        ' A reach is allowed only when exactly one hydrograph is selected, that hydrograph is the
        ' current HNo, and its slot is in use.
        If (HydSelections(1) = HNo And HydSelections(2) = 0 And HydType(HNo) <> Nothing) Then
            ' The new reach takes the first empty slot after HNo. X is not local to this loop, so
            ' if no slot is found it ends at MaxHyd + 1, which the check after the loop detects.
            ' For example, with MaxHyd = 10 and HNo = 10 the loop never runs and X is 11.
            For X = (HNo + 1) To MaxHyd
                If (HydType(X) = Nothing) Then
                    HNo = X
                    InflowA(HNo) = HydSelections(1)
                    InflowB(HNo) = 0
                    HydType(HNo) = "Reach"
                    Call AddNewHydrograph()
                    Call SetUpTableGrid()
                    Call SetupChartList()
                    Call GetNextHydrograph()
                    ' The grid row passed here is one less than the hydrograph number.
                    Me.GridTable.Select(HNo - 1, 1)
                    Call ChooseInputTab()

                    Exit For
                End If
            Next X
            If (X > MaxHyd) Then MessageBox.Show("Not enough remaining hydrographs. " & CStr(MaxHyd) & " is the maximum.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            If (HydSelections(2) > 0) Then
                MessageBox.Show("Please select a single inflow hydrograph.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
            Else
                MessageBox.Show("Please select an inflow hydrograph.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Follows the same rules as the reach button, except that the new slot is typed "Pond Route".
    ''' </summary>
    Private Sub btnRoute_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnRoute.Click
        If (HydSelections(1) = HNo And HydSelections(2) = 0 And HydType(HNo) <> Nothing) Then
            For X = (HNo + 1) To MaxHyd
                If (HydType(X) = Nothing) Then
                    HNo = X
                    InflowA(HNo) = HydSelections(1)
                    InflowB(HNo) = 0
                    HydType(HNo) = "Pond Route"
                    Call AddNewHydrograph()
                    Call SetUpTableGrid()
                    Call SetupChartList()
                    Call GetNextHydrograph()
                    Me.GridTable.Select(HNo - 1, 1)
                    Call ChooseInputTab()
                    Exit For
                End If
            Next X
            If (X > MaxHyd) Then MessageBox.Show("Not enough remaining hydrographs. " & CStr(MaxHyd) & " is the maximum.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            If (HydSelections(2) > 0) Then
                MessageBox.Show("Please select a single inflow hydrograph.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
            Else
                MessageBox.Show("Please select an inflow hydrograph.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
        End If
    End Sub
    Private Sub btnDivert_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnDivert.Click
        ' A diversion needs two adjacent empty slots, so HNo must be below MaxHyd - 1. For
        ' example, with MaxHyd = 10 the largest valid HNo is 8, and the loop then tests only the
        ' pair 9 and 10.
        If (HydSelections(1) = HNo And HydSelections(2) = 0 And HNo < MaxHyd - 1 And HydType(HNo) <> Nothing) Then
            ' Both halves get the selected hydrograph as InflowA. The first half only gets an
            ' icon, and the full add and refresh sequence runs once, for the second half.
            For X = (HNo + 1) To MaxHyd - 1
                If (HydType(X) = Nothing And HydType(X + 1) = Nothing) Then
                    HNo = X
                    HydType(HNo) = "Diversion1"
                    InflowA(HNo) = HydSelections(1)
                    Call AddNewIcon(HNo)
                    HNo = HNo + 1
                    HydType(HNo) = "Diversion2"
                    InflowA(HNo) = HydSelections(1)
                    Call AddNewHydrograph()
                    Call SetUpTableGrid()
                    Call SetupChartList()
                    Call GetNextHydrograph()
                    Me.GridTable.Select(HNo - 1, 1)
                    Call ChooseInputTab()
                    Exit For
                End If
            Next X
            If (X > MaxHyd - 1) Then MessageBox.Show("Not enough remaining hydrographs. " & CStr(MaxHyd) & " is the maximum.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
        ElseIf (HydSelections(1) = HNo And HNo + 2 >= MaxHyd) Then
            MessageBox.Show("Not enough remaining hydrographs. " & CStr(MaxHyd) & " is the maximum.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
        ElseIf HydSelections(2) > 0 Then
            MessageBox.Show("Please select a single inflow hydrograph.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
        ElseIf HydSelections(1) = 0 Or HydType(HNo) = Nothing Then
            MessageBox.Show("Please select an inflow hydrograph.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub
    ''' <summary>
    ''' A manual hydrograph is created in the slot HNo itself rather than after it, and HNo is
    ''' raised to 1 when nothing is current.
    ''' </summary>
    Private Sub btnManual_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnManual.Click
        If HNo <= 0 Then HNo = 1
        ' If the slot is taken, the "already exists" message is shown. The capacity message
        ' appears only when the slot is empty but HNo is beyond MaxHyd.
        If (HNo <= MaxHyd And HydType(HNo) = Nothing) Then
            HydType(HNo) = "Manual"
            Call AddNewHydrograph()
            Call SetUpTableGrid()
            Call SetupChartList()
            Call GetNextHydrograph()
            Me.GridTable.Select(HNo - 1, 1)
            ' The New tab is selected before ChooseInputTab runs.
            Me.TabNew.IsSelected = True
            Call ChooseInputTab()
        ElseIf HydType(HNo) <> "" Then
            MessageBox.Show("Hydrograph " & HNo & " already exists.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            MessageBox.Show("Not enough remaining hydrographs. " & CStr(MaxHyd) & " is the maximum.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub
    ''' <summary>
    ''' Handles a mouse press on the canvas. It reads ImHit, HNo and MousePoint, which must already
    ''' describe the press. It only positions the selector rectangles, and CanvasSelectorMU makes
    ''' them visible on release.
    ''' </summary>
    Public Sub CanvasSelectorMD()
        
        'Selecting and Positioning the Hydrographs on the Canvas
        Select Case ImHit
            Case False
                Call TurnOffSelectorRect()
            Case True
                If My.Computer.Keyboard.ShiftKeyDown Then 'Add new selection
                    ' When the last slot is filled the list is full, and a further shift-click
                    ' only beeps.
                    If HydSelections(MaxSelections) > 0 Then
                        Beep()
                        Exit Sub
                    End If
                    ' Shift-click fills the first empty slot; slot 1 is normally set by a plain
                    ' click and is only empty when nothing is selected. Selecting a hydrograph
                    ' already in the list just beeps.
                    For X = 1 To MaxSelections
                        If HydSelections(X) = 0 Then
                            For Y = 1 To MaxSelections
                                If HydSelections(Y) = HNo Then
                                    Beep()
                                    Exit Sub
                                End If
                            Next Y
                            HydSelections(X) = HNo
                            Select Case X
                                Case 1
                                    ' Each slot from 1 to 6 has its own rectangle, placed at the
                                    ' mouse point less OffsetX/OffsetY and the rectangle offset. A
                                    ' slot beyond 6 would store the selection without placing any
                                    ' rectangle.
                                    Me.SelRect1.SetValue(Canvas.LeftProperty, MousePoint.X - OffsetX - RectOffsetX)
                                    Me.SelRect1.SetValue(Canvas.TopProperty, MousePoint.Y - OffsetY - RectOffsetY)
                                Case 2
                                    Me.SelRect2.SetValue(Canvas.LeftProperty, MousePoint.X - OffsetX - RectOffsetX)
                                    Me.SelRect2.SetValue(Canvas.TopProperty, MousePoint.Y - OffsetY - RectOffsetY)
                                Case 3
                                    Me.SelRect3.SetValue(Canvas.LeftProperty, MousePoint.X - OffsetX - RectOffsetX)
                                    Me.SelRect3.SetValue(Canvas.TopProperty, MousePoint.Y - OffsetY - RectOffsetY)
                                Case 4
                                    Me.SelRect4.SetValue(Canvas.LeftProperty, MousePoint.X - OffsetX - RectOffsetX)
                                    Me.SelRect4.SetValue(Canvas.TopProperty, MousePoint.Y - OffsetY - RectOffsetY)
                                Case 5
                                    Me.SelRect5.SetValue(Canvas.LeftProperty, MousePoint.X - OffsetX - RectOffsetX)
                                    Me.SelRect5.SetValue(Canvas.TopProperty, MousePoint.Y - OffsetY - RectOffsetY)
                                Case 6
                                    Me.SelRect6.SetValue(Canvas.LeftProperty, MousePoint.X - OffsetX - RectOffsetX)
                                    Me.SelRect6.SetValue(Canvas.TopProperty, MousePoint.Y - OffsetY - RectOffsetY)
                            End Select
                            Exit For
                        End If
                    Next X
                Else
                    'Straight selection
                    Call TurnOffSelectorRect()
                    ' The clear starts at index 0 and spans MaxSelections + 1 entries, so slot 0
                    ' and slots 1 to MaxSelections are all zeroed before slot 1 is set.
                    Array.Clear(HydSelections, 0, MaxSelections + 1)
                    HydSelections(1) = HNo
                    Me.SelRect1.SetValue(Canvas.LeftProperty, MousePoint.X - OffsetX - RectOffsetX)
                    Me.SelRect1.SetValue(Canvas.TopProperty, MousePoint.Y - OffsetY - RectOffsetY)
                End If

        End Select
    End Sub
    ''' <summary>
    ''' Handles the mouse release. A drag ends with no selection, while a hit reveals a rectangle
    ''' for each filled slot and sorts the selected numbers.
    ''' </summary>
    Public Sub CanvasSelectorMU()
        Dim ch As Integer
        ' After a drag, the rectangle placed on mouse-down is hidden and the selection list is
        ' emptied.
        If (IsDragging) Then
            Me.SelRect1.Visibility = Visibility.Hidden
            System.Array.Clear(HydSelections, 0, MaxSelections + 1)
        ElseIf (ImHit) Then
            For X = 1 To MaxSelections
                If HydSelections(X) > 0 Then
                    Select Case X
                        Case 1
                            Me.SelRect1.Visibility = Visibility.Visible
                        Case 2
                            Me.SelRect2.Visibility = Visibility.Visible
                        Case 3
                            Me.SelRect3.Visibility = Visibility.Visible
                        Case 4
                            Me.SelRect4.Visibility = Visibility.Visible
                        Case 5
                            Me.SelRect5.Visibility = Visibility.Visible
                        Case 6
                            Me.SelRect6.Visibility = Visibility.Visible
                    End Select
                End If
            Next X

            ' This exchange sort puts the numbers in ascending order and never moves a zero
            ' forward, so the empty slots stay at the end. For example, {5, 2, 0} becomes {2, 5,
            ' 0}. btnDelete relies on this order, because it takes slot 1 as the lowest number and
            ' the last non-zero slot as the highest.
            For I = 1 To MaxSelections - 1 'sort into time sequence
                For J = I + 1 To MaxSelections
                    If HydSelections(I) > HydSelections(J) And HydSelections(J) > 0 Then
                        ch = HydSelections(I)
                        HydSelections(I) = HydSelections(J)
                        HydSelections(J) = ch
                    End If
                Next J
            Next I
        End If
    End Sub
    ''' <summary>
    ''' Empties the whole selection list along with hiding all six rectangles, so callers need not
    ''' clear HydSelections separately.
    ''' </summary>
    Public Sub TurnOffSelectorRect()
        System.Array.Clear(HydSelections, 0, MaxSelections + 1)
        Me.SelRect1.Visibility = Visibility.Hidden
        Me.SelRect2.Visibility = Visibility.Hidden
        Me.SelRect3.Visibility = Visibility.Hidden
        Me.SelRect4.Visibility = Visibility.Hidden
        Me.SelRect5.Visibility = Visibility.Hidden
        Me.SelRect6.Visibility = Visibility.Hidden
    End Sub
    ''' <summary>
    ''' Places rectangle 1 on the icon of SelectedHydNo, but only when some selection exists and
    ''' that slot is in use.
    ''' </summary>
    Public Sub TurnOnSelectorRect(ByVal SelectedHydNo As Integer)
        'Turn On Selector Rect if single hydrograph selected
        If (HydSelections(1) > 0 And HydType(SelectedHydNo) <> "") Then
            ' XCoord and YCoord are icon centres, so half the icon size is subtracted to reach the
            ' icon's corner.
            Me.SelRect1.SetValue(Canvas.LeftProperty, XCoord(SelectedHydNo) - (IconWid * 0.5) - RectOffsetX)
            Me.SelRect1.SetValue(Canvas.TopProperty, YCoord(SelectedHydNo) - (IconHt * 0.5) - RectOffsetY)
            Me.SelRect1.Visibility = Visibility.Visible
        Else
            Me.SelRect1.Visibility = Visibility.Hidden
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the geometry of every connection line and arrowhead as one path string and assigns
    ''' it to the single IconPath on Canvas1.
    ''' </summary>
    Public Sub DrawConnections()

        'Draws connection arrows between selected hydrographs
        Dim DnYcrd As Single
        Dim DnXcrd As Single
        Dim UpYcrd As Single
        Dim UpXcrd As Single
        Dim scale As Single
        Dim FG As New SolidColorBrush
        Dim BG As New SolidColorBrush

        Dim wd2 As Double
        Dim ht2 As Double

        wd2 = IconWid * 0.5
        ht2 = IconHt * 0.5

        BG.Color = Colors.Black

        FG.Color = ColorConverter.ConvertFromString("#FF293955")

        IconPath.Stroke = FG
        IconPath.StrokeThickness = 1
        IconPath.Fill = FG

        ' IconPath is removed and then added back after its data is set. WPF throws if an element
        ' that is already in the collection is added again, and a re-added element is drawn above
        ' the icons.
        Canvas1.Children.Remove(IconPath)

        ' sData is shared with DrawLineArrow, so it is reset here before any line or arrowhead is
        ' appended.
        sData = ""
        For i = MaxHyd To 1 Step -1
            Select Case HydType(i)
                ' Runoff and manual hydrographs have no inflow, so no line is drawn for them.
                Case "SCS Runoff", "SBUH Runoff", "Rational", "Mod Rational", "Manual"
                Case "Reach", "Pond Route", "Diversion1", "Diversion2"
                    If InflowA(i) > 0 Then
                        'find location where line intersects the icon perimeter
                        scale = Math.Pow(ht2, 2) + Math.Pow(wd2, 2)
                        scale = Math.Pow(scale, 0.5)
                        DnXcrd = Math.Pow((XCoord(i) - XCoord(InflowA(i))), 2) + Math.Pow((YCoord(i) - YCoord(InflowA(i))), 2)
                        DnXcrd = Math.Pow(DnXcrd, 0.5)
                        scale = 1 - (scale / DnXcrd)
                        ' When the icons are 2r or less apart the scale is floored at 0.5. Both
                        ' end points then fall on the midpoint, which gives an empty segment with
                        ' no arrow. If the centres coincide, the Single division gives infinity
                        ' rather than an error, and the floor still applies.
                        If scale < 0.5 Then scale = 0.5
                        ' Worked example with a 40x30 icon, so r = 25: an upstream icon at
                        ' (100,100) and this one at (200,100) give d = 100 and a scale of 0.75. Dn
                        ' becomes (125,100), near the upstream icon, and Up becomes (175,100),
                        ' near this one.
                        DnXcrd = XCoord(i) - XCoord(InflowA(i))
                        DnXcrd = XCoord(i) - (DnXcrd * scale)
                        DnYcrd = YCoord(i) - YCoord(InflowA(i))
                        DnYcrd = YCoord(i) - (DnYcrd * scale)

                        UpXcrd = XCoord(InflowA(i)) - XCoord(i)
                        UpXcrd = XCoord(InflowA(i)) - (UpXcrd * scale)
                        UpYcrd = YCoord(InflowA(i)) - YCoord(i)
                        UpYcrd = YCoord(InflowA(i)) - (UpYcrd * scale)

                        ' The invariant culture keeps '.' as the decimal point, which
                        ' Geometry.Parse needs, because in some cultures a comma decimal would be
                        ' read as a separator.
                        sData = sData & " M " & UpXcrd.ToString(CultureInfo.InvariantCulture) & "," & UpYcrd.ToString(CultureInfo.InvariantCulture)
                        sData = sData & " L " & DnXcrd.ToString(CultureInfo.InvariantCulture) & "," & DnYcrd.ToString(CultureInfo.InvariantCulture)

                        ' Up and Dn are passed in swapped order to DrawLineArrow's parameters. The
                        ' tip therefore lands on the end near hydrograph i, so the arrow points
                        ' into the receiving hydrograph.
                        If scale > 0.5 Then DrawLineArrow(UpXcrd, DnXcrd, UpYcrd, DnYcrd)
                    End If

                    ' A second inflow line is drawn only for a lower-numbered InflowB, and only
                    ' when PondConnect is set for this slot.
                    If InflowB(i) > 0 And InflowB(i) < i And PondConnect(i) Then
                        scale = Math.Pow(ht2, 2) + Math.Pow(wd2, 2)
                        scale = Math.Pow(scale, 0.5)
                        DnXcrd = Math.Pow((XCoord(i) - XCoord(InflowB(i))), 2) + Math.Pow((YCoord(i) - YCoord(InflowB(i))), 2)
                        DnXcrd = Math.Pow(DnXcrd, 0.5)

                        scale = 1 - (scale / DnXcrd)
                        If scale < 0.5 Then scale = 0.5
                        DnXcrd = XCoord(i) - XCoord(InflowB(i))
                        DnXcrd = XCoord(i) - (DnXcrd * scale)
                        DnYcrd = YCoord(i) - YCoord(InflowB(i))
                        DnYcrd = YCoord(i) - (DnYcrd * scale)

                        UpXcrd = XCoord(InflowB(i)) - XCoord(i)
                        UpXcrd = XCoord(InflowB(i)) - (UpXcrd * scale)
                        UpYcrd = YCoord(InflowB(i)) - YCoord(i)
                        UpYcrd = YCoord(InflowB(i)) - (UpYcrd * scale)

                        sData = sData & " M " & UpXcrd.ToString(CultureInfo.InvariantCulture) & "," & UpYcrd.ToString(CultureInfo.InvariantCulture)
                        sData = sData & " L " & DnXcrd.ToString(CultureInfo.InvariantCulture) & "," & DnYcrd.ToString(CultureInfo.InvariantCulture)

                        If scale > 0.5 Then DrawLineArrow(UpXcrd, DnXcrd, UpYcrd, DnYcrd)
                    End If

                ' A junction gets one line from each lower or equal slot marked in ComboSel, using
                ' the same end-point trimming.
                Case "Junction"
                    For Y = 1 To i
                        If ComboSel(i, Y) Then
                            scale = Math.Pow(ht2, 2) + Math.Pow(wd2, 2)
                            scale = Math.Pow(scale, 0.5)
                            DnXcrd = Math.Pow((XCoord(i) - XCoord(Y)), 2) + Math.Pow((YCoord(i) - YCoord(Y)), 2)
                            DnXcrd = Math.Pow(DnXcrd, 0.5)

                            scale = 1 - (scale / DnXcrd)
                            If scale < 0.5 Then scale = 0.5
                            DnXcrd = XCoord(i) - XCoord(Y)
                            DnXcrd = XCoord(i) - (DnXcrd * scale)
                            DnYcrd = YCoord(i) - YCoord(Y)
                            DnYcrd = YCoord(i) - (DnYcrd * scale)

                            UpXcrd = XCoord(Y) - XCoord(i)
                            UpXcrd = XCoord(Y) - (UpXcrd * scale)
                            UpYcrd = YCoord(Y) - YCoord(i)
                            UpYcrd = YCoord(Y) - (UpYcrd * scale)
                            sData = sData & " M " & UpXcrd.ToString(CultureInfo.InvariantCulture) & "," & UpYcrd.ToString(CultureInfo.InvariantCulture)
                            sData = sData & " L " & DnXcrd.ToString(CultureInfo.InvariantCulture) & "," & DnYcrd.ToString(CultureInfo.InvariantCulture)

                            If scale > 0.5 Then DrawLineArrow(UpXcrd, DnXcrd, UpYcrd, DnYcrd)
                        End If

                    Next Y
            End Select
        Next i

        ' All segments and arrowheads are parsed in one call, so the whole network becomes a
        ' single Path.
        IconPath.Data = Geometry.Parse(sData)
        Canvas1.Children.Add(IconPath)

    End Sub
    ''' <summary>
    ''' Appends a filled arrowhead to sData, with its tip at the first point. Because of the call
    ''' order, the parameter named DnXcrd/DnYcrd receives the caller's point near the downstream
    ''' icon.
    ''' </summary>
    Public Sub DrawLineArrow(ByVal DnXcrd As Single, ByVal UpXcrd As Single, ByVal DnYcrd As Single, ByVal UpYcrd As Single)

        'Does the Fancy connector arrow
        Dim ArrowWid As Single
        Dim Angle As Single
        Dim CrossAngleA As Single
        Dim CrossAngleB As Single
        Dim X3 As Single
        Dim X4 As Single
        Dim Y3 As Single
        Dim Y4 As Single
        Dim deltaX As Single
        Dim deltaY As Single

        ' The arrow size grows with PlanSlider.Value. At a value of 1 each side is 6 units long.
        ArrowWid = 6 * PlanSlider.Value
        deltaX = DnXcrd - UpXcrd
        deltaY = DnYcrd - UpYcrd

        If ShowArrow = True Then
            ' Atan gives only -π/2 to π/2, so adding π when deltaX is negative restores the full
            ' direction. A vertical line takes π/2 or 3π/2 directly, which avoids dividing by
            ' zero.
            If deltaX <> 0 Then
                Angle = Math.Atan(deltaY / deltaX)
                If deltaX < 0 Then Angle = Angle + 3.141592653589793
            Else
                If deltaY < 0 Then Angle = 4.71238898 Else Angle = 1.57079632679489
            End If
            ' Negative angles are shifted by 2π, so every angle ends up between 0 and 2π.
            If Angle < 0 Then Angle = Angle + 6.283185307179586
            ' The two sides of the arrow sit 45 degrees either side of the line's direction.
            CrossAngleA = Angle + 0.7853981633974483
            CrossAngleB = Angle - 0.7853981633974483
            ' The side points are stepped back from the tip along the two cross angles. Continuing
            ' the example, a tip at (175,100) with angle 0 and width 6 gives side points of about
            ' (170.76, 95.76) and (170.76, 104.24).
            Y3 = CSng(DnYcrd - (ArrowWid * Math.Sin(CrossAngleA)))
            Y4 = CSng(DnYcrd - (ArrowWid * Math.Sin(CrossAngleB)))
            X3 = CSng(DnXcrd - (ArrowWid * Math.Cos(CrossAngleA)))
            X4 = CSng(DnXcrd - (ArrowWid * Math.Cos(CrossAngleB)))
            ' The closing Z turns the three points into a triangle, which the Fill set in
            ' DrawConnections paints solid.
            sData = sData & " M " & X3.ToString(CultureInfo.InvariantCulture) & "," & Y3.ToString(CultureInfo.InvariantCulture)
            sData = sData & " L " & DnXcrd.ToString(CultureInfo.InvariantCulture) & "," & DnYcrd.ToString(CultureInfo.InvariantCulture)
            sData = sData & " L " & X4.ToString(CultureInfo.InvariantCulture) & "," & Y4.ToString(CultureInfo.InvariantCulture) & " Z"
        End If
    End Sub


    ''' <summary>
    ''' Deletes the selected hydrograph, or every slot from the lowest to the highest selected
    ''' number, including unselected slots in between. After each slot is cleared, the hydrographs
    ''' above it are compacted.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnDelete.Click
        'delete button
        Dim Resp As Object
        FromHyd = 0
        ToHyd = 0

        ' This reads the list sorted on mouse-up, so FromHyd is the lowest selected number and
        ' ToHyd ends as the highest non-zero entry.
        FromHyd = HydSelections(1)
        For X = 1 To MaxSelections
            If HydSelections(X) > 0 Then ToHyd = HydSelections(X)
        Next X
        If FromHyd = 0 Then Exit Sub
        If FromHyd = ToHyd Then
            ' Either half of a diversion widens the range to cover both halves. If Diversion2 is
            ' selected, the range starts one slot lower, on its Diversion1.
            If HydType(FromHyd) = "Diversion2" Then
                ToHyd = FromHyd
                FromHyd = FromHyd - 1
            End If
            If HydType(FromHyd) = "Diversion1" Then
                ToHyd = FromHyd + 1
                Msg = "Delete Diversion hydrographs" & Str(FromHyd) & " and" & Str(ToHyd) & " ?"
                Resp = MessageBox.Show(Msg, "VeldaTix", MessageBoxButton.YesNo, MessageBoxImage.Question)
                If Resp = vbNo Then Exit Sub
            Else
                ' An empty slot skips the confirmation and goes straight on to clearing.
                If HydType(FromHyd) <> "" Then
                    If HydName(FromHyd) <> "" Then
                        Msg = "Delete Hydrograph " & Format(FromHyd, "##0") & " - " & HydName(FromHyd) & "?"
                    Else
                        Msg = "Delete Hydrograph " & Format(FromHyd, "##0") & " ?"
                    End If
                    Resp = MessageBox.Show(Msg, "VeldaTix", MessageBoxButton.YesNo, MessageBoxImage.Question)
                    If Resp = MessageBoxResult.No Then Exit Sub
                End If
            End If

        Else
            Msg = "Delete hydrographs " & FromHyd.ToString & " thru " & ToHyd.ToString & "?"
            Resp = MessageBox.Show(Msg, "VeldaTix", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If Resp = vbNo Then Exit Sub
        End If

        ' The wait cursor is set only after every early exit, and is cleared at the end of the
        ' method.
        Mouse.OverrideCursor = Cursors.Wait

        ' Deleting from the top down means the calls for each slot only pass numbers from HNo
        ' upward, so the lower numbers still to be deleted are not among them. For example,
        ' deleting 3 to 5 handles 5, then 4, then 3. This loop also leaves the shared HNo at
        ' FromHyd - 1.
        For HNo = ToHyd To FromHyd Step -1

            Call ClearHydrograph(HNo)
            ' A deleted hydrograph can no longer be a copy source, so CopyHyd is reset.
            If HNo = CopyHyd Then CopyHyd = 0

            For X = (HNo + 1) To MaxHyd
                Call MoveHydrographUp(X)
            Next X

            ' Icons are removed from the top down to HNo and then re-added only for slots still in
            ' use, so each remaining icon matches its new slot.
            For X = MaxHyd To HNo Step -1
                Call RemoveIconImage(X)
            Next X

            For X = HNo To MaxHyd
                If HydType(X) <> "" Then Call AddNewIcon(X)
            Next X

            ' Connections and selection are refreshed after each slot is deleted, so they never
            ' point at a slot that has just been cleared.
            Call DrawConnections()
            Call TurnOffSelectorRect()

        Next HNo

        ' If every slot is now empty, the model is treated as unmodified. "Nope" serves as a
        ' marker that no slot type was found.
        If ModelHasBeenModified Then
            Dim H As String = "Nope"
            For X = 1 To MaxHyd
                If HydType(X) <> "" Then H = HydType(X)
            Next X
            If H = "Nope" Then ModelHasBeenModified = False
        End If

        ' An emptied model gets a fresh hydrograph through AddNewHydrograph, while a model with
        ' hydrographs left only has its canvas resized.
        If Not ModelHasBeenModified Then
            AddNewHydrograph()
        Else
            Call SizeCanvas()
        End If

        Call SetUpTableGrid()

        Call GetNextHydrograph()
        Me.GridTable.Select(HNo - 1, 0)
        Call ChooseInputTab()
        Call SetupChartList()

        Mouse.OverrideCursor = Nothing

    End Sub
End Class
