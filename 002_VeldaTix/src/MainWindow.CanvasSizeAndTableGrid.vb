' Sizes the schematic canvas, pastes a copied hydrograph into an empty slot, lays out and fills
' the results table, and handles tab switches, the precipitation dialog, window resizing and a
' rational-method dropdown. The data source is a set of shared arrays indexed by hydrograph
' number, and table row index is that number minus one. BuildTableGrid fixes the headers and
' column widths, while SetUpTableGrid refills every row from the arrays for the current IdfIndex
' and does nothing until the window is loaded. HNo, the current hydrograph, decides which slot is
' pasted into and which table row is selected.
Imports System.Deployment.Application
Imports C1.WPF.FlexGrid
Imports C1.WPF.Extended
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading


Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Scans slots 1..MaxHyd for the largest X and Y coordinate, adds two icon sizes of margin, and
    ''' takes the larger of that and the visible viewport size. The canvas therefore fills the
    ''' viewport but grows to reach far icons. Example: a largest X of 800 with IconWid 40 gives
    ''' 880, so an 1000-wide viewport keeps width 1000, while a 700-wide viewport makes the canvas
    ''' 880 wide.
    ''' </summary>
    Public Sub SizeCanvas()
        ' Starting at zero means an empty or negative-coordinate layout falls back to the viewport
        ' size.
        Dim xValue As Single = 0
        Dim yValue As Single = 0

        For i = 1 To MaxHyd
            If XCoord(i) > xValue Then xValue = XCoord(i)
            If YCoord(i) > yValue Then yValue = YCoord(i)
        Next

        xValue += 2 * IconWid
        yValue += 2 * IconHt

        If xValue > CSng(ScrollViewer1.ActualWidth) Then
            Canvas1.Width = xValue
        Else
            Canvas1.Width = ScrollViewer1.ActualWidth
        End If

        If yValue > CSng(ScrollViewer1.ActualHeight) Then
            Canvas1.Height = yValue
        Else
            Canvas1.Height = ScrollViewer1.ActualHeight
        End If
    End Sub

    ''' <summary>
    ''' Pasting works on tabs 0 to 2 only, and only when slot HNo is empty and a source CopyHyd is
    ''' set. Every input and result array of the source is copied into HNo, and the name becomes
    ''' "Copy of " plus the source number, e.g. "Copy of 7".
    ''' </summary>
    Private Sub btnPaste_Click(sender As Object, e As RoutedEventArgs) Handles btnPaste.Click
        Dim II As Integer
        Select Case TabControl1.SelectedIndex
            Case Is <= 2
                If HydType(HNo) = "" And CopyHyd <> 0 Then
                    HydType(HNo) = HydType(CopyHyd)
                    HydName(HNo) = "Copy of " & Format(CopyHyd, "#0")
                    AR(HNo) = AR(CopyHyd)
                    BS(HNo) = BS(CopyHyd)
                    Hyl(HNo) = Hyl(CopyHyd)
                    CN(HNo) = CN(CopyHyd)
                    ALF(HNo) = ALF(CopyHyd)
                    RLF(HNo) = RLF(CopyHyd)
                    For II = 1 To Idf
                        MRQT(HNo, II) = MRQT(CopyHyd, II)
                        MRSDF(HNo, II) = MRSDF(CopyHyd, II)
                        MRStor(HNo, II) = MRStor(CopyHyd, II)
                        Intens(HNo, II) = Intens(CopyHyd, II)
                    Next

                    TcMethod(HNo) = TcMethod(CopyHyd)
                    Tc(HNo) = Tc(CopyHyd)
                    Lag(HNo) = Lag(CopyHyd)
                    For II = 1 To Idf
                        Qpk(HNo, II) = Qpk(CopyHyd, II)
                        Tpk(HNo, II) = Tpk(CopyHyd, II)
                        Vol(HNo, II) = Vol(CopyHyd, II)
                        CenterOfMass(HNo, II, 0) = CenterOfMass(CopyHyd, II, 0)
                        CenterOfMass(HNo, II, 1) = CenterOfMass(CopyHyd, II, 1)
                    Next

                    For II = 1 To MaxComposite
                        CompDesc(HNo, II) = CompDesc(CopyHyd, II)
                        CompA(HNo, II) = CompA(CopyHyd, II)
                        CompCN(HNo, II) = CompCN(CopyHyd, II)
                    Next

                    For II = 1 To 3
                        SheetDescr(HNo, II) = SheetDescr(CopyHyd, II)
                        SheetNv(HNo, II) = SheetNv(CopyHyd, II)
                        SheetFl(HNo, II) = SheetFl(CopyHyd, II)
                        SheetPrecip(HNo, II) = SheetPrecip(CopyHyd, II)
                        SheetSlope(HNo, II) = SheetSlope(CopyHyd, II)
                        ShallowFl(HNo, II) = ShallowFl(CopyHyd, II)
                        ShallowSlope(HNo, II) = ShallowSlope(CopyHyd, II)
                        ShallowSurface(HNo, II) = ShallowSurface(CopyHyd, II)
                        ChannelArea(HNo, II) = ChannelArea(CopyHyd, II)
                        ChannelWp(HNo, II) = ChannelWp(CopyHyd, II)
                        ChannelSlope(HNo, II) = ChannelSlope(CopyHyd, II)
                        ChannelNv(HNo, II) = ChannelNv(CopyHyd, II)
                        ChannelFl(HNo, II) = ChannelFl(CopyHyd, II)
                    Next

                    ' The Hyd array is indexed (point, hydrograph, index), so all points 0..Pts
                    ' are copied for every index 1..Idf.
                    For X = 1 To Idf
                        For Y = 0 To Pts
                            Hyd(Y, HNo, X) = Hyd(Y, CopyHyd, X)
                        Next
                    Next

                    ' Inflow links and coordinates are zeroed instead of copied, so the pasted
                    ' hydrograph starts unconnected and does not inherit the source's icon
                    ' position.
                    InflowA(HNo) = 0
                    InflowB(HNo) = 0

                    XCoord(HNo) = 0
                    YCoord(HNo) = 0

                    ' Once the data is in place, the schematic, table, input tab and chart list
                    ' are refreshed in that order.
                    AddNewHydrograph()
                    SetUpTableGrid()
                    ChooseInputTab()
                    SetupChartList()
                Else
                    ' The Else branch is reached only when one of the two conditions fails, so one
                    ' message is set; when both fail, the nothing-to-paste message is the one
                    ' shown.
                    If CopyHyd = 0 Then
                        Msg = "Nothing to Paste."
                    ElseIf HydType(HNo) <> "" Then
                        Msg = "Cannot paste over an existing hydrograph"
                    End If
                    MessageBox.Show(Msg, "Paste Hydrograph")
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Builds two header rows. The first holds titles split by vbCr at 40 px height; the second
    ''' holds units taken from UnitQ, UnitVol, UnitFeet and the time format. Columns 0 to 9 get
    ''' fixed widths, and column 10 is star-sized with a 50 px minimum so it absorbs the leftover
    ''' width.
    ''' </summary>
    Public Sub BuildTableGrid()
        ' The time unit depends on the storm duration. SetUpTableGrid recomputes it and rewrites
        ' header cell (1,4), since the storm can change after the layout is built.
        TFormat = TimeFormat(StmDur(StormIndex))
        Dim GT As C1FlexGrid = GridTable
        With GT
            .ColumnHeaders.Rows(0).Height = "40"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "Hyd." & vbCr & "No."
            .Columns(0).Width = New GridLength(40)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 1) = "Hydrograph" & vbCr & "Type"
            .Columns(1).Width = New GridLength(100)
            .ColumnHeaders(0, 2) = "Peak" & vbCr & "Flow"
            .Columns(2).Width = New GridLength(75)
            .ColumnHeaders(0, 3) = "Time of" & vbCr & "Conc."
            .Columns(3).Width = New GridLength(60)
            .Columns(3).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 4) = "Time" & vbCr & "to Peak"
            .Columns(4).Width = New GridLength(60)
            .Columns(4).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 5) = "Volume"
            .Columns(5).Width = New GridLength(75)
            .ColumnHeaders(0, 6) = "Inflow" & vbCr & "Hyd(s)"
            .Columns(6).Width = New GridLength(50)
            .Columns(6).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 7) = "Maximum" & vbCr & "Elevation"
            .Columns(7).Width = New GridLength(75)
            .ColumnHeaders(0, 8) = "Maximum" & vbCr & "Storage"
            .Columns(8).Width = New GridLength(75)
            .ColumnHeaders(0, 9) = "Hydrograph" & vbCr & "Name"
            .Columns(9).Width = New GridLength(150)
            .ColumnHeaders.Rows(1).Height = "25"
            .ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(1, 1) = "(origin)"
            .ColumnHeaders(1, 2) = "(" & UnitQ & ")"
            .ColumnHeaders(1, 3) = "(min)"
            .ColumnHeaders(1, 4) = TFormat
            .ColumnHeaders(1, 5) = "(" & UnitVol & ")"
            .ColumnHeaders(1, 7) = "(" & UnitFeet & ")"
            .ColumnHeaders(1, 8) = "(" & UnitVol & ")"
        End With
        GridTable.Columns(10).MinWidth = 50
        GridTable.Columns(10).Width = New GridLength(1, GridUnitType.Star)
    End Sub

    ''' <summary>
    ''' Fills one row per slot 1..MaxHyd. Results come from the IdfIndex column of the result
    ''' arrays, and a cell is blanked when the slot has no type or the value is negative. An
    ''' exception ends the filling at that row without a message, and UpdateQuickResultsGrid still
    ''' runs afterwards.
    ''' </summary>
    Public Sub SetUpTableGrid()
        If IsLoaded = False Then Exit Sub
        Dim RowIndex As Integer
        TFormat = TimeFormat(StmDur(StormIndex))
        GridTable.ColumnHeaders(1, 4) = TFormat
        Dim Row As Integer
        Try
            For Row = 1 To MaxHyd
                RowIndex = Row - 1
                GridTable(RowIndex, 0) = Format(Row, "0")
                ' A connected pond is shown as "Pond Route(i)", and its inflow, elevation and
                ' storage cells then carry two values.
                If HydType(Row) = "Pond Route" And PondConnect(Row) Then
                    GridTable(RowIndex, 1) = "Pond Route(i)"
                Else
                    GridTable(RowIndex, 1) = HydType(Row)
                End If
                ' FormatQ picks the format string from the value itself, so the number of decimals
                ' varies with the flow's magnitude.
                If Qpk(Row, IdfIndex) >= 0 And HydType(Row) <> Nothing Then
                    GridTable(RowIndex, 2) = Format(Qpk(Row, IdfIndex), FormatQ(Qpk(Row, IdfIndex)))
                Else
                    GridTable(RowIndex, 2) = Nothing
                End If
                ' Time of concentration is shown only for the runoff-type hydrographs listed here;
                ' every other type leaves the cell blank.
                Select Case HydType(Row)
                    Case "SCS Runoff", "Rational", "Mod. Rational", "Manual"
                        If Tc(Row) >= 0 And HydType(Row) <> Nothing Then
                            GridTable(RowIndex, 3) = Format(Tc(Row), "0.00")
                        Else
                            GridTable(RowIndex, 3) = Nothing
                        End If
                    Case Else
                        GridTable(RowIndex, 3) = Nothing
                End Select

                GridTable.Columns(4).HorizontalAlignment = HorizontalAlignment.Center
                If Tpk(Row, IdfIndex) >= 0 And HydType(Row) <> Nothing Then
                    ' A "(min)" unit shows whole minutes, and "(hrs)" divides by 60, so a Tpk of
                    ' 735 appears as 12.25.
                    Select Case TFormat
                        Case "(min)"
                            GridTable(RowIndex, 4) = Format(Tpk(Row, IdfIndex), "0")
                        Case "(hrs)"
                            GridTable(RowIndex, 4) = Format(Tpk(Row, IdfIndex) / 60, "0.00")
                    End Select
                Else
                    GridTable(RowIndex, 4) = Nothing
                End If

                If Vol(Row, IdfIndex) >= 0 And HydType(Row) <> Nothing Then
                    GridTable(RowIndex, 5) = Format(Vol(Row, IdfIndex), FormatVol(Vol(Row, IdfIndex)))
                Else
                    GridTable(RowIndex, 5) = Nothing
                End If

                ' Reaches and ponds show InflowA. A connected pond appends ", " and InflowB when
                ' InflowB is positive and refers to a slot that has a type.
                Select Case HydType(Row)
                    Case "SBUH Runoff", "SCS Runoff", "Rational", "Mod Rational", "Manual"
                        GridTable(RowIndex, 6) = Nothing
                    Case "Reach", "Pond Route"
                        GridTable(RowIndex, 6) = Format(InflowA(Row), "#0")
                        If PondConnect(Row) And InflowB(Row) > 0 And HydType(InflowB(Row)) <> Nothing Then GridTable(RowIndex, 6) = GridTable(RowIndex, 6) & ", " & Format(InflowB(Row), "#0")
                    Case "Junction"
                        Dim ColWid As Integer = 0
                        GridTable(RowIndex, 6) = Nothing
                        ' Junction inflows are the earlier slots Y < Row flagged in ComboSel.
                        ' Example: with slots 1 and 3 flagged, the text builds as "1, 3, ", the
                        ' trailing two characters are trimmed to "1, 3", and ColWid becomes 40.
                        ' Only three or more inflows (60 px and up) widen the column.
                        For Y = 1 To Row - 1
                            If ComboSel(Row, Y) Then
                                GridTable(RowIndex, 6) = GridTable(RowIndex, 6) & Format(Y, "#0") & ", "
                                ColWid += 20
                            End If
                        Next
                        If GridTable(RowIndex, 6) <> Nothing Then GridTable(RowIndex, 6) = Strings.Left(GridTable(RowIndex, 6), Len(GridTable(RowIndex, 6)) - 2)
                        If ColWid > 50 Then GridTable.Columns(6).Width = New GridLength(ColWid)
                    Case "Diversion1", "Diversion2"
                        GridTable(RowIndex, 6) = Format(InflowA(Row), "#0")
                    Case Else
                        GridTable(RowIndex, 6) = Nothing
                End Select

                ' For a connected pond, the elevation cell holds InMEL and Mel separated by a
                ' comma, and the storage cell below holds InMSTOR plus Mstor.
                Select Case HydType(Row)
                    Case "Pond Route"
                        If PondConnect(Row) = True Then
                            GridTable(RowIndex, 7) = Format(InMEL(Row, IdfIndex), UnitFormat) & ", " & Format(Mel(Row, IdfIndex), UnitFormat)
                        Else
                            GridTable(RowIndex, 7) = Format(Mel(Row, IdfIndex), UnitFormat)
                        End If
                    Case Else
                        GridTable(RowIndex, 7) = Nothing
                End Select

                Select Case HydType(Row)
                    Case "Pond Route"
                        If PondConnect(Row) = True Then
                            GridTable(RowIndex, 8) = Format(InMSTOR(Row, IdfIndex), FormatVol(InMSTOR(Row, IdfIndex))) & " + " &
                                Format(Mstor(Row, IdfIndex), FormatVol(Mstor(Row, IdfIndex)))
                        Else
                            GridTable(RowIndex, 8) = Format(Mstor(Row, IdfIndex), FormatVol(Mstor(Row, IdfIndex)))
                        End If
                    Case Else
                        GridTable(RowIndex, 8) = Nothing
                End Select
                GridTable(RowIndex, 9) = HydName(Row)
            Next
        Catch

        Finally

        End Try

        UpdateQuickResultsGrid(HNo)
    End Sub

    ''' <summary>
    ''' Releasing the mouse over the table clears the two coordinate text boxes.
    ''' </summary>
    Private Sub Table_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Table.MouseUp
        XText.Text = ""
        YText.Text = ""
    End Sub
   
    ''' <summary>
    ''' On the schematic tab, a single selection (HydSelections(2) = 0) redraws the selector around
    ''' HydSelections(1). Otherwise the multi-selection is cleared, and the first slot without a
    ''' type becomes HNo and is labelled as new. The table and chart tabs drop the selector
    ''' rectangle and check the radio button matching IdfIndex 1 to 8; any other value leaves the
    ''' buttons unchanged.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles TabControl1.SelectionChanged
        'Checks to see if the User clicked on table and chart tabs.
        If IsLoaded = False Then Exit Sub
        Select Case TabControl1.SelectedIndex
            Case 0 'Schematic View
                Try
                    If HydSelections(2) = 0 Then
                        TurnOnSelectorRect(HydSelections(1))
                    Else
                        ' Clears MaxSelections + 1 entries, i.e. indexes 0 through MaxSelections
                        ' inclusive.
                        Array.Clear(HydSelections, 0, MaxSelections + 1)
                        For X = 1 To MaxHyd
                            If HydType(X) = Nothing Then
                                HNo = X
                                HydroNo.Text = "Hyd. No. = " & X & " - New"
                                Exit For
                            End If
                        Next
                    End If
                Catch
                End Try
            Case 1 'Table View

                If HydSelections(2) > 0 Then TurnOffSelectorRect()

                Select Case IdfIndex
                    Case 1 : Year001.IsChecked = True
                    Case 2 : Year002.IsChecked = True
                    Case 3 : Year003.IsChecked = True
                    Case 4 : Year005.IsChecked = True
                    Case 5 : Year010.IsChecked = True
                    Case 6 : Year025.IsChecked = True
                    Case 7 : Year050.IsChecked = True
                    Case 8 : Year100.IsChecked = True
                End Select

                ' Row HNo - 1 follows the row mapping used by SetUpTableGrid, so the current
                ' hydrograph's type cell is selected.
                GridTable.Select(HNo - 1, 1, True)

            Case 2
                Select Case IdfIndex
                    Case 1 : Year001Ch.IsChecked = True
                    Case 2 : Year002Ch.IsChecked = True
                    Case 3 : Year003Ch.IsChecked = True
                    Case 4 : Year005Ch.IsChecked = True
                    Case 5 : Year010Ch.IsChecked = True
                    Case 6 : Year025Ch.IsChecked = True
                    Case 7 : Year050Ch.IsChecked = True
                    Case 8 : Year100Ch.IsChecked = True
                End Select

                If HydSelections(2) > 0 Then TurnOffSelectorRect()
                SelectChartListItem()

        End Select
    End Sub

    ''' <summary>
    ''' If any open window title starts with one of these five-letter prefixes, that window is
    ''' brought forward and no second dialog opens. Otherwise the precipitation dialog runs modally,
    ''' and the refresh code below runs only after it closes.
    ''' </summary>
    Private Sub btnPrecip_Click(sender As Object, e As RoutedEventArgs) Handles btnPrecip.Click

        For Each wd As Window In Application.Current.Windows
            Select Case Strings.Left(wd.Title, 5)
                Case "Rainf", "Preci", "Storm"
                    wd.Activate()
                    Exit Sub
            End Select
        Next

        Dim Prec As New WindowIDF
        Prec.ShowDialog()
        ' Quick results are rebuilt because the dialog can change the data they show.
        SetupQuickResultsGrid()
        Select Case TabControl1.SelectedIndex
            Case 0
                ' On the schematic tab, drag and hit flags are reset and every selection entry is
                ' set to Nothing (zero) before the next hydrograph is chosen, so no stale
                ' selection survives the dialog.
                DragSelector = False
                CanvasSelectorMU()
                IsDragging = False
                ImHit = False
                For X = 0 To MaxSelections
                    HydSelections(X) = Nothing
                Next
                GetNextHydrograph()
                ChooseInputTab()
            Case 1
            Case 2
        End Select
        ' The year radio buttons are set up again after the dialog on every tab.
        SetupYearRadButs()
    End Sub

    ''' <summary>
    ''' Sets the canvas to the viewport size divided by the slider value. For example, a 1200-wide
    ''' viewport at slider 1.5 gives 800. This replaces the icon-based extent from SizeCanvas until
    ''' that runs again.
    ''' </summary>
    Private Sub MainWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        Canvas1.Height = ScrollViewer1.ActualHeight / PlanSlider.Value
        Canvas1.Width = ScrollViewer1.ActualWidth / PlanSlider.Value
    End Sub

    ''' <summary>
    ''' Method 0 puts the OK button and bar in rows 11 and 13, enables the two limit fields and
    ''' shows the Tc fields, with no table. Method 1 moves the button and bar down to rows 16 and 18
    ''' to make room for the table, disables the limits, hides the Tc fields, then builds the table
    ''' and focuses its first cell. Other indexes change nothing.
    ''' </summary>
    Private Sub ratcalcmethod_DropDownClosed(sender As Object, e As EventArgs) Handles ratcalcmethod.DropDownClosed
        Select Case ratcalcmethod.SelectedIndex
            Case 0
                Grid.SetRow(ratButOk, 11)
                Grid.SetRow(RatBar, 13)
                ratreclimb.IsEnabled = True
                ratasclimb.IsEnabled = True
                xTc1.Visibility = Visibility.Visible
                xTc2.Visibility = Visibility.Visible
                RatTableBorder.Visibility = Visibility.Collapsed
                ratasclimb.Focus()
            Case 1
                Grid.SetRow(ratButOk, 16)
                Grid.SetRow(RatBar, 18)
                ratreclimb.IsEnabled = False
                ratasclimb.IsEnabled = False
                xTc1.Visibility = Visibility.Hidden
                xTc2.Visibility = Visibility.Hidden
                SetupRatModTable()
                RatTableBorder.Visibility = Visibility.Visible
                RatModTable.Focus()
                RatModTable.Select(0, 0)
        End Select
    End Sub
End Class
