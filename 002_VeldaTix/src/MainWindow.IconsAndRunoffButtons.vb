' Draws and lays out the hydrograph model on the Model tab canvas, and handles the toolbar buttons
' that add runoff and junction hydrographs. The shared arrays keyed by hydrograph number drive
' everything: HydType marks which slots are in use, ArrangeIcons writes icon centre positions into
' XCoord and YCoord, and AddNewIcon turns those centres into an Image and a Label on Canvas1.
' Every rebuild follows the same order: arrange coordinates, remove the old icons, add one icon
' per typed slot, draw connections, hide the selector, then resize the canvas. Box selection on
' mouse up fills HydSelections from slot 1 upward, and btnAdd reads that list to build a junction.
' After each add, GetNextHydrograph moves HNo to the next free slot.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart

Partial Public Class MainWindow
    Inherits System.Windows.Window

    '**************** These two local variables used for stacking the icons in new models
    '**************** so they do not overlap when a default layout is created

    '**************** These local variables used for dragging icons with the mouse
    '**************** These local images used for icons displayed on the canvas in the Model tab

    '***************************************************************************
    '***************************************************************************
    Private Sub Canvas1_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Canvas1.MouseUp
        ' A mouse up ends a box selection only while the drag selector is active and its rectangle
        ' has a nonzero width and height. Any other mouse up is handled as a click. Because VB's
        ' And does not short-circuit, all three conditions are evaluated.
        If DragSelector = True And SelRectDrag.Width > 0 And SelRectDrag.Height > 0 Then
            DragSelector = False
            SelRectDrag.Width = 0
            SelRectDrag.Height = 0
            SelRectDrag.Visibility = Visibility.Hidden

            ' Y counts the hits. Icons are tested in ascending hydrograph number, and each
            ' XCoord/YCoord pair is an icon centre. So the hits kept are the first MaxSelections
            ' hydrographs, by number, whose centres fall inside X1..X2 and Y1..Y2.
            Y = 0
            For X = 1 To MaxHyd
                If XCoord(X) >= X1 And XCoord(X) <= X2 Then
                    If YCoord(X) >= Y1 And YCoord(X) <= Y2 Then
                        ' Hits beyond MaxSelections are dropped. Of the kept hits, only slots 1 to
                        ' 6 have a highlight rectangle to show.
                        If Y < MaxSelections Then
                            Y = Y + 1
                            HydSelections(Y) = X
                            Select Case Y
                                Case 1
                                    ' Each highlight rectangle is placed at the icon's top-left
                                    ' corner, pulled back by the rectangle offset. For example,
                                    ' with a centre of 200, IconWid 32 and RectOffsetX 4, Left is
                                    ' 200 - 16 - 4 = 180.
                                    SelRect1.SetValue(Canvas.LeftProperty, CDbl(XCoord(X) - IconWid * 0.5 - RectOffsetX))
                                    SelRect1.SetValue(Canvas.TopProperty, CDbl(YCoord(X) - IconHt * 0.5 - RectOffsetY))
                                    SelRect1.Visibility = Visibility.Visible
                                Case 2
                                    SelRect2.SetValue(Canvas.LeftProperty, CDbl(XCoord(X) - IconWid * 0.5 - RectOffsetX))
                                    SelRect2.SetValue(Canvas.TopProperty, CDbl(YCoord(X) - IconHt * 0.5 - RectOffsetY))
                                    SelRect2.Visibility = Visibility.Visible
                                Case 3
                                    SelRect3.SetValue(Canvas.LeftProperty, CDbl(XCoord(X) - IconWid * 0.5 - RectOffsetX))
                                    SelRect3.SetValue(Canvas.TopProperty, CDbl(YCoord(X) - IconHt * 0.5 - RectOffsetY))
                                    SelRect3.Visibility = Visibility.Visible
                                Case 4
                                    SelRect4.SetValue(Canvas.LeftProperty, CDbl(XCoord(X) - IconWid * 0.5 - RectOffsetX))
                                    SelRect4.SetValue(Canvas.TopProperty, CDbl(YCoord(X) - IconHt * 0.5 - RectOffsetY))
                                    SelRect4.Visibility = Visibility.Visible
                                Case 5
                                    SelRect5.SetValue(Canvas.LeftProperty, CDbl(XCoord(X) - IconWid * 0.5 - RectOffsetX))
                                    SelRect5.SetValue(Canvas.TopProperty, CDbl(YCoord(X) - IconHt * 0.5 - RectOffsetY))
                                    SelRect5.Visibility = Visibility.Visible
                                Case 6
                                    SelRect6.SetValue(Canvas.LeftProperty, CDbl(XCoord(X) - IconWid * 0.5 - RectOffsetX))
                                    SelRect6.SetValue(Canvas.TopProperty, CDbl(YCoord(X) - IconHt * 0.5 - RectOffsetY))
                                    SelRect6.Visibility = Visibility.Visible
                            End Select
                        End If
                    End If
                End If
            Next X

        Else
            ' The click path clears the drag state before CanvasSelectorMU runs and before the hit
            ' flags are reset.
            DragSelector = False

            CanvasSelectorMU()

            IsDragging = False
            ImHit = False

            ' If slot 1 of the selection is empty, nothing was hit. In that case the next free
            ' hydrograph number is prepared and the New tab is shown. Otherwise a single click
            ' opens the input tab for the selection.
            If HydSelections(1) = 0 Then
                GetNextHydrograph()
                TabNew.IsSelected = True
                ChooseInputTab()
            Else
                If e.ClickCount = 1 Then ChooseInputTab()
            End If

            ' The canvas is resized on the click path only. The box-selection path does not change
            ' any icon positions.
            SizeCanvas()
        End If
    End Sub

    ''' <summary>
    ''' Scans upward for the first slot whose HydType equals Nothing. For VB strings, an empty
    ''' string also compares equal to Nothing. When every slot is taken, HNo and the HydroNo text
    ''' stay unchanged.
    ''' </summary>
    Sub GetNextHydrograph()
        Dim X As Integer
        For X = 1 To MaxHyd
            If HydType(X) = Nothing Then
                HNo = X
                HydroNo.Text = "Hyd. No. = " & CStr(X) & " - New"
                Exit For
            End If
        Next X
    End Sub

    ''' <summary>
    ''' Rebuilds the default layout. This is refused while a background image is shown, because
    ''' positions there are tied to the image.
    ''' </summary>
    Private Sub ZoomReset_Click(sender As Object, e As RoutedEventArgs) Handles ZoomReset.Click

        If BGImageOn = False Then
            ' Clearing the modified flag and every coordinate, including index 0 (MaxHyd + 1
            ' elements), makes ArrangeIcons place every hydrograph from scratch.
            ModelHasBeenModified = False
            Array.Clear(XCoord, 0, MaxHyd + 1)
            Array.Clear(YCoord, 0, MaxHyd + 1)
            ArrangeIcons()
            For X = MaxHyd To 1 Step -1
                RemoveIconImage(X)     ' remove old icons first
            Next X
            ' Only slots with a type get an icon, so unused numbers leave no image behind.
            For X = 1 To MaxHyd
                If HydType(X) <> "" Then
                    AddNewIcon(X)
                End If
            Next X
            ' Connections are drawn only after every icon has its new coordinates.
            DrawConnections()
            TurnOffSelectorRect()
            SizeCanvas()
        Else
            Msg = "Cannot reset while background image is on."
            System.Windows.MessageBox.Show(Msg, "Reset to default layout", MessageBoxButton.OK, MessageBoxImage.Information)
        End If

    End Sub
    '***************************************************************************
    '***************************************************************************
    Sub AddNewHydrograph()
        ' Rebuilds the canvas after a hydrograph is added, using the same sequence as
        ' ZoomReset_Click. The difference is that hand-placed positions survive once the model has
        ' been modified.
        Dim I As Integer

        ' In an unmodified model every coordinate is wiped, so the whole default layout is
        ' recomputed. In a modified model, existing positions stay, and ArrangeIcons places only
        ' hydrographs still at (0,0).
        If ModelHasBeenModified = False Then
            Array.Clear(XCoord, 0, MaxHyd + 1)
            Array.Clear(YCoord, 0, MaxHyd + 1)
        End If

        ArrangeIcons()
        For I = MaxHyd To 1 Step -1
            RemoveIconImage(I)     ' remove old icons first
        Next I
        For I = 1 To MaxHyd
            If HydType(I) <> "" Then
                AddNewIcon(I)
            End If
        Next I
        DrawConnections()
        TurnOffSelectorRect()
        SizeCanvas()

        ' Any change to the model marks the project file as needing to be saved.
        INeedSaved.ProjectFile = True
    End Sub
    '***************************************************************************
    '***************************************************************************
    Sub AddNewIcon(XX As Integer)
        ' X and Y here are the icon's top-left corner on the canvas, not its centre. They default
        ' to 0.
        Dim X As Double = 0
        Dim Y As Double = 0

        If HydType(XX) <> "" Then
            ' A centre of (200,100) with a 32 by 32 icon gives a top-left corner of (184,84). A
            ' slot with no position is drawn at the canvas corner, and its centre stays recorded
            ' as (0,0). ArrangeIcons therefore still treats that slot as unplaced.
            If XCoord(XX) > 0 Or YCoord(XX) > 0 Then
                Y = YCoord(XX) - 0.5 * IconHt
                X = XCoord(XX) - 0.5 * IconWid
            Else
                XCoord(XX) = 0
                YCoord(XX) = 0
            End If

            ' option to define icon for model
            HydroImage = New System.Windows.Controls.Image
            ' The name is "H" plus a three-digit number, for example H007 for hydrograph 7. The
            ' label below is given the same name, so both elements carry the hydrograph number.
            HydroImage.Name = "H" & Format(XX, "000")
            HydroImage.Width = CDbl(IconWid)
            HydroImage.Height = CDbl(IconHt)
            HydroImage.Source = IconImage(XX)
            HydroImage.Cursor = System.Windows.Input.Cursors.Hand
            HydroImage.ToolTip = "Hyd. No. " & XX.ToString
            HydroImage.SetValue(Canvas.LeftProperty, CDbl(X))
            HydroImage.SetValue(Canvas.TopProperty, CDbl(Y))
            Canvas1.Children.Add(HydroImage)

            ' add label to image box
            IconLabel = New System.Windows.Controls.Label
            IconLabel.Name = HydroImage.Name

            ' The number is shown when the hydrograph has no name or when labelContent is
            ' "Number". Otherwise the stored name is shown.
            If HydName(XX) Is Nothing Or labelContent = "Number" Then
                IconLabel.Content = XX.ToString
            Else
                IconLabel.Content = HydName(XX)
            End If

            IconLabel.Foreground = Brushes.Black
            IconLabel.FontFamily = New FontFamily("Arial")
            IconLabel.FontSize = 12
            ' The label has not been laid out yet. Measuring it against unlimited space gives its
            ' natural text size in DesiredSize, which the offsets below need.
            IconLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim LX As Size = IconLabel.DesiredSize
            ' LabelAdjustX chooses the label's side. Value 1 puts the label left of the icon, with
            ' its middle level with the icon's top edge. Value 2 puts it left of the icon and
            ' centred vertically. Values -1 and -2 put it right of the icon and centred
            ' vertically. For example, an icon at X 184 with a label 40 wide gives a left-side
            ' label at 144. Any other value leaves Left and Top unset.
            Select Case LabelAdjustX(XX)
                Case 1
                    IconLabel.SetValue(Canvas.LeftProperty, CDbl(X - LX.Width * 1))
                    IconLabel.SetValue(Canvas.TopProperty, CDbl(Y - LX.Height * 0.5))
                Case -1
                    IconLabel.SetValue(Canvas.LeftProperty, CDbl(X + IconWid))
                    IconLabel.SetValue(Canvas.TopProperty, CDbl(Y + IconHt * 0.5 - LX.Height * 0.5))
                Case 2
                    IconLabel.SetValue(Canvas.LeftProperty, CDbl(X - LX.Width * 1))
                    IconLabel.SetValue(Canvas.TopProperty, CDbl(Y + IconHt * 0.5 - LX.Height * 0.5))
                Case -2
                    IconLabel.SetValue(Canvas.LeftProperty, CDbl(X + IconWid))
                    IconLabel.SetValue(Canvas.TopProperty, CDbl(Y + IconHt * 0.5 - LX.Height * 0.5))
            End Select


            ' Hidden labels are still added to the canvas, so switching plan labels on or off only
            ' needs a visibility change.
            If ShowPlanLabels = True Then
                IconLabel.Visibility = Visibility.Visible
            Else
                IconLabel.Visibility = Visibility.Hidden
            End If
            Canvas1.Children.Add(IconLabel)
        End If
    End Sub
    '***************************************************************************
    '***************************************************************************
    Function IconImage(J As Integer) As BitmapImage
        ' Maps a hydrograph type to its shared bitmap. Rational and Mod Rational use the same
        ' image. Diversion1 and Diversion2 each have their own. Any other value, including an
        ' empty type, falls back to the SCS image.
        Select Case HydType(J)
            Case "SCS Runoff"
                Return SCSImage
            Case "SBUH Runoff"
                Return SBUHImage
            Case "Rational"
                Return RatImage
            Case "Mod Rational"
                Return RatImage
            Case "Manual"
                Return ManualImage
            Case "Junction"
                Return AddImage
            Case "Reach"
                Return ReachImage
            Case "Pond Route"
                Return PondImage
            Case "Diversion1"
                Return Divert1Image
            Case "Diversion2"
                Return Divert2Image

            Case Else
                Return SCSImage
        End Select

    End Function
    '***************************************************************************
    '***************************************************************************
    Private Sub ArrangeIcons()
        ' DefaultModel is always True, so the later comparison with it is the same as testing
        ' whether the model has been modified.
        Dim DefaultModel As Boolean = True
        Dim X, I As Integer
        Dim NumSelected As Single
        Dim XTotal, YTotal As Single
        Dim InCount As Integer = 0
        Dim OutCount As Integer = 0
        Dim NotUsedCount As Integer = 1

        ' X2 is set to the canvas width and serves as the layout width. X1 and Y1, which the box
        ' selection in Canvas1_MouseUp also reads, are zeroed.
        X1 = 0
        Y1 = 0
        X2 = CSng(Canvas1.Width)

        ' In an unmodified model, the runoff types (SBUH, SCS, Rational, Mod Rational, Manual) are
        ' counted. The first row of icons is then centred on that count.
        If ModelHasBeenModified = False Then
            For X = 1 To MaxHyd
                Select Case HydType(X)
                    Case "SBUH Runoff"
                        InCount += 1
                    Case "SCS Runoff"
                        InCount += 1
                    Case "Rational"
                        InCount += 1
                    Case "Mod Rational"
                        InCount += 1
                    Case "Manual"
                        InCount += 1
                    Case "Pond Route"
                        OutCount += 1
                    Case "Junction"
                        OutCount += 1
                    Case "Reach"
                        OutCount += 1
                    Case "Diversion1"
                        OutCount += 1
                End Select
            Next X
            ' Each runoff icon first adds 2 * IconWid to BaseX and then takes BaseX. For example,
            ' a canvas width of 800, IconWid 32 and three runoff hydrographs give (800 - 128) *
            ' 0.5 - 64 = 272. The icons then sit at 336, 400 and 464, centred on 400. A negative
            ' result on a narrow canvas is clamped to 0.
            BaseX = CSng(((X2 - (InCount - 1) * IconWid * 2) * 0.5) - 2 * IconWid)
            If BaseX < 0 Then BaseX = 0
            BaseY = IconHt
        Else
            ' In a modified model, placement continues from the existing drawing. BaseX tracks the
            ' largest XCoord seen so far. Whenever a YCoord lies more than one icon height below
            ' BaseY, both bases jump to that hydrograph's position. The starting point therefore
            ' depends on hydrograph order.
            If ModelHasBeenModified = DefaultModel Then
                BaseX = 0       ' default setting for baseX and BaseY
                BaseY = 0

                For X = 1 To MaxHyd
                    If XCoord(X) > BaseX Then
                        BaseX = XCoord(X)
                    End If
                    If YCoord(X) > BaseY + IconHt Then
                        BaseY = YCoord(X)
                        BaseX = XCoord(X)
                    End If
                Next X
            End If
        End If

        For X = 1 To MaxHyd
            Select Case HydType(X)
                Case "SBUH Runoff"      ' put all hydrographs without coordinates descending below BaseX, BaseY
                    ' In an unmodified model every typed hydrograph is placed. In a modified model
                    ' only those still at (0,0) are placed. The same test guards every type below.
                    If (HydType(X) <> "" And ModelHasBeenModified = False) Or
                        (ModelHasBeenModified = True And XCoord(X) = 0 And YCoord(X) = 0 And HydType(X) <> "") Then
                        ' All runoff hydrographs share one row at BaseY, spaced two icon widths
                        ' apart.
                        BaseX += 2 * IconWid
                        XCoord(X) = BaseX
                        YCoord(X) = BaseY
                    End If
                Case "SCS Runoff"
                    If (HydType(X) <> "" And ModelHasBeenModified = False) Or
                        (ModelHasBeenModified = True And XCoord(X) = 0 And YCoord(X) = 0 And HydType(X) <> "") Then
                        BaseX += 2 * IconWid
                        XCoord(X) = BaseX
                        YCoord(X) = BaseY
                    End If
                Case "Rational"
                    If (HydType(X) <> "" And ModelHasBeenModified = False) Or
                        (ModelHasBeenModified = True And XCoord(X) = 0 And YCoord(X) = 0 And HydType(X) <> "") Then
                        BaseX += 2 * IconWid
                        XCoord(X) = BaseX
                        YCoord(X) = BaseY
                    End If
                Case "Mod Rational"
                    If (HydType(X) <> "" And ModelHasBeenModified = False) Or
                        (ModelHasBeenModified = True And XCoord(X) = 0 And YCoord(X) = 0 And HydType(X) <> "") Then
                        BaseX += 2 * IconWid
                        XCoord(X) = BaseX
                        YCoord(X) = BaseY
                    End If
                Case "Manual"
                    If (HydType(X) <> "" And ModelHasBeenModified = False) Or
                        (ModelHasBeenModified = True And XCoord(X) = 0 And YCoord(X) = 0 And HydType(X) <> "") Then
                        BaseX += 2 * IconWid
                        XCoord(X) = BaseX
                        YCoord(X) = BaseY
                    End If
                Case "Junction"
                    If (HydType(X) <> "" And ModelHasBeenModified = False) Or
                        (ModelHasBeenModified = True And XCoord(X) = 0 And YCoord(X) = 0 And HydType(X) <> "") Then
                        ' A junction is centred under its inflows. It takes the mean XCoord of the
                        ' hydrographs flagged in ComboSel(X, I), looking only at numbers up to its
                        ' own. For example, inflows at 336 and 464 give 400. With no flagged
                        ' inflows it keeps the current BaseX. It always drops two icon heights.
                        NumSelected = 0
                        YTotal = 0
                        XTotal = 0
                        For I = 1 To X
                            If ComboSel(X, I) = True Then
                                XTotal += XCoord(I)
                                NumSelected += 1
                            End If
                        Next I
                        If NumSelected > 0 Then
                            BaseX = XTotal / NumSelected
                        End If
                        BaseY += 2 * IconHt
                        XCoord(X) = BaseX
                        YCoord(X) = BaseY
                    End If
                Case "Diversion1"
                    If (HydType(X) <> "" And ModelHasBeenModified = False) Or
                        (ModelHasBeenModified = True And XCoord(X) = 0 And YCoord(X) = 0 And HydType(X) <> "") Then
                        ' Diversion1 goes one icon width left of its InflowA hydrograph and one
                        ' row lower. Diversion2 does not lower BaseY, and goes one icon width
                        ' right of its own InflowA hydrograph. With a shared inflow, the pair sits
                        ' side by side on the same row.
                        BaseX = CSng(XCoord(InflowA(X)) - 1 * IconWid)
                        BaseY += 2 * IconHt
                        XCoord(X) = BaseX
                        YCoord(X) = BaseY
                    End If
                Case "Diversion2"
                    If (HydType(X) <> "" And ModelHasBeenModified = False) Or
                        (ModelHasBeenModified = True And XCoord(X) = 0 And YCoord(X) = 0 And HydType(X) <> "") Then
                        BaseX = CSng(XCoord(InflowA(X)) + 1 * IconWid)
                        XCoord(X) = BaseX
                        YCoord(X) = BaseY
                    End If
                Case "Reach"
                    If (HydType(X) <> "" And ModelHasBeenModified = False) Or
                        (ModelHasBeenModified = True And XCoord(X) = 0 And YCoord(X) = 0 And HydType(X) <> "") Then
                        ' Reach and Pond Route sit directly below their InflowA hydrograph, one
                        ' row further down. BaseY only grows, so each downstream element gets a
                        ' new row.
                        BaseX = XCoord(InflowA(X))
                        BaseY += 2 * IconHt
                        XCoord(X) = BaseX
                        YCoord(X) = BaseY
                    End If
                Case "Pond Route"
                    If (HydType(X) <> "" And ModelHasBeenModified = False) Or
                        (ModelHasBeenModified = True And XCoord(X) = 0 And YCoord(X) = 0 And HydType(X) <> "") Then
                        BaseX = XCoord(InflowA(X))
                        BaseY += 2 * IconHt
                        XCoord(X) = BaseX
                        YCoord(X) = BaseY
                    End If
                ' Unrecognised or empty types have their coordinates zeroed, which marks those
                ' slots as unplaced.
                Case Else
                    XCoord(X) = 0
                    YCoord(X) = 0
            End Select
        Next X
    End Sub
    '***************************************************************************
    '***************************************************************************
    Private Sub MenuExit_Click(sender As Object, e As RoutedEventArgs) Handles MenuExit.Click
        ' The flag is set before Close, so it already holds when the window's closing logic runs.
        ExitFromMenu = True
        Close()
    End Sub
    '***************************************************************************
    '***************************************************************************
    Private Sub MenuNew_Click(sender As Object, e As RoutedEventArgs) Handles MenuNew.Click
        ' The user is offered a save before NewProject replaces the current model.
        SaveProjectDialog()
        NewProject()
    End Sub
    '***************************************************************************
    '***************************************************************************
    Private Sub btnSCS_Click(sender As Object, e As RoutedEventArgs) Handles btnSCS.Click
        ' HNo is raised to at least 1 before it is used as an index. The message branches tell an
        ' occupied slot apart from running past MaxHyd.
        If HNo <= 0 Then HNo = 1
        If HNo <= MaxHyd And HydType(HNo) = Nothing Then
            If HNo <= 0 Then
                HNo = 1
            End If
            ' A runoff hydrograph has no upstream inflows, so both inflow links are zeroed.
            HydType(HNo) = "SCS Runoff"
            InflowA(HNo) = 0
            InflowB(HNo) = 0
            ' The canvas, grid and chart list are rebuilt first. GetNextHydrograph then moves HNo
            ' to the next free slot. Grid rows are zero-based, so the row selected is HNo - 1 of
            ' that next free number.
            AddNewHydrograph()
            SetUpTableGrid()
            SetupChartList()
            GetNextHydrograph()
            GridTable.Select(HNo - 1, 1, True)
            ChooseInputTab()
        ElseIf HydType(HNo) <> "" Then
            MessageBox.Show("Hydrograph " & HNo & " already exists.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            MessageBox.Show("Not enough remaining hydrographs. " & MaxHyd & " is the maximum.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub
    '***************************************************************************
    '***************************************************************************
    Private Sub btnRat_Click(sender As Object, e As RoutedEventArgs) Handles btnRat.Click
        ' Adds a Rational hydrograph in HNo's slot, using the same checks and rebuild sequence as
        ' btnSCS_Click.
        If HNo <= 0 Then HNo = 1
        If HNo <= MaxHyd And HydType(HNo) = Nothing Then
            If HNo <= 0 Then
                HNo = 1
            End If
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
            MessageBox.Show("Hydrograph " & HNo & " already exists.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            MessageBox.Show("Not enough remaining hydrographs. " & MaxHyd & " is the maximum.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub
    '***************************************************************************
    '***************************************************************************
    Private Sub btnAdd_Click(sender As Object, e As RoutedEventArgs) Handles btnAdd.Click
        ' Slot 2 being filled means at least two hydrographs are selected, since selections are
        ' filled from slot 1 upward.
        If HydSelections(2) = 0 Then
            MessageBox.Show("Must have at least two existing inflow hydrographs selected.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            ' identify last hydrograph selected in list
            For X = 1 To MaxSelections
                ' HNo ends at the last filled selection slot. For a box selection, that is the
                ' highest selected hydrograph number.
                If HydSelections(X) > 0 Then
                    HNo = HydSelections(X)      ' keep resetting to the last selected
                End If
            Next X
            ' find first hyd. number that can be used for this junction
            ' find first hydrograph available for use
            For X = HNo + 1 To MaxHyd
                ' The search starts above that hydrograph, so the junction's number is larger than
                ' every inflow. This matches ArrangeIcons, which averages only inflows numbered up
                ' to the junction's own.
                If HydType(X) = Nothing Then
                    If X > MaxHyd Then
                        MessageBox.Show("Not enough remaining hydrographs. " & MaxHyd & " is the maximum.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
                        Exit Sub
                    End If
                    HNo = X
                    For Y = 1 To MaxSelections
                        If HydSelections(Y) > 0 Then
                            ' CBool of a positive hydrograph number is True. This marks each
                            ' selected hydrograph as an inflow of the new junction in ComboSel.
                            ComboSel(HNo, HydSelections(Y)) = CBool(HydSelections(Y))
                        End If
                    Next Y
                    InflowA(HNo) = 0
                    InflowB(HNo) = 0
                    HydType(HNo) = "Junction"
                    ' Uses the same rebuild and selection sequence as the single-hydrograph
                    ' buttons, then stops searching.
                    AddNewHydrograph()
                    SetUpTableGrid()
                    SetupChartList()
                    GetNextHydrograph()
                    GridTable.Select(HNo - 1, 1, True)
                    ChooseInputTab()
                    Exit For
                End If
            Next X
            ' X keeps its value after the loop. When no free slot was found, or HNo was already
            ' MaxHyd, it ends at MaxHyd + 1.
            If X > MaxHyd Then
                MessageBox.Show("Not enough remaining hydrographs. " & MaxHyd & " is the maximum.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
        End If
    End Sub
    '***************************************************************************
End Class
