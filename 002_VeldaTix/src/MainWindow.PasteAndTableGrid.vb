' Pastes a copied hydrograph record into an empty slot, fills the summary grid with one row per
' hydrograph slot, and responds to tab changes, the precipitation dialog and window resizing. All
' data lives in shared arrays indexed by hydrograph number and storm index: HNo is the current
' slot, CopyHyd the copied source and IdfIndex the storm shown. BuildTableGrid lays out the fixed
' headers and column widths, while SetUpTableGrid rewrites every row and the time-unit header from
' those arrays, and does nothing before the window is loaded. A successful paste then calls
' AddNewHydrograph, SetUpTableGrid, ChooseInputTab and SetupChartList in that order, so the new
' record shows up in the grid, the input tab and the chart list.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Controls.UserControl
Imports Microsoft.Win32

Imports C1.WPF
Imports C1.WPF.C1Chart
Imports C1.WPF.Core

Partial Public Class MainWindow
    Inherits Window

#Region "***** Hydrograph Record Control *******"

    ''' <summary>
    ''' Copies the input fields and computed results from slot CopyHyd into slot HNo. It acts only
    ''' on tab indexes 0 to 2, and only when the target slot is empty and something has been copied;
    ''' otherwise it shows a message explaining why.
    ''' </summary>
    Private Sub btnPaste_Click(sender As Object, e As RoutedEventArgs) Handles btnPaste.Click
        Dim Pt As Integer

        Select Case TabControl1.SelectedIndex

            ' Any higher tab index falls to the empty Case Else, so paste does nothing there.
            Case Is <= 2
                ' An empty HydType marks a free slot, and a CopyHyd of 0 means nothing has been
                ' copied.
                If HydType(HNo) = "" And CopyHyd <> 0 Then

                    HydType(HNo) = HydType(CopyHyd)
                    ' The name is not copied; copying slot 3 names the new record "Copy of 3".
                    HydName(HNo) = "Copy of " & Format(CopyHyd, "#0")
                    AR(HNo) = AR(CopyHyd)
                    BS(HNo) = BS(CopyHyd)
                    Hyl(HNo) = Hyl(CopyHyd)
                    CN(HNo) = CN(CopyHyd)
                    ALF(HNo) = ALF(CopyHyd)
                    RLF(HNo) = RLF(CopyHyd)

                    ' Per-storm arrays run from 1 to Idf, so the values for every storm index are
                    ' carried over.
                    For Pt = 1 To Idf
                        MRQT(HNo, Pt) = MRQT(CopyHyd, Pt)
                        MRSDF(HNo, Pt) = MRSDF(CopyHyd, Pt)
                        MRStor(HNo, Pt) = MRStor(CopyHyd, Pt)
                        Intens(HNo, Pt) = Intens(CopyHyd, Pt)
                    Next

                    MalcomCN(HNo) = MalcomCN(CopyHyd)
                    TcMethod(HNo) = TcMethod(CopyHyd)
                    Tc(HNo) = Tc(CopyHyd)
                    Lag(HNo) = Lag(CopyHyd)
                    HydNamePrefix(HNo) = HydNamePrefix(CopyHyd)

                    ' Computed results are copied as well, so the pasted slot holds the same peak,
                    ' time, volume and centre-of-mass values as the source.
                    For Pt = 1 To Idf
                        Qpk(HNo, Pt) = Qpk(CopyHyd, Pt)
                        Tpk(HNo, Pt) = Tpk(CopyHyd, Pt)
                        Vol(HNo, Pt) = Vol(CopyHyd, Pt)
                        CenterOfMass(HNo, Pt, 0) = CenterOfMass(CopyHyd, Pt, 0)
                        CenterOfMass(HNo, Pt, 1) = CenterOfMass(CopyHyd, Pt, 1)
                    Next

                    ' Composite entries use indexes 1 to MaxComposite.
                    For Pt = 1 To MaxComposite
                        CompDesc(HNo, Pt) = CompDesc(CopyHyd, Pt)
                        CompA(HNo, Pt) = CompA(CopyHyd, Pt)
                        CompCN(HNo, Pt) = CompCN(CopyHyd, Pt)
                    Next
                    UseWeightedVol(HNo) = UseWeightedVol(CopyHyd)

                    ' Each hydrograph has three entries, indexed 1 to 3, in each of the sheet,
                    ' shallow and channel field groups.
                    For Pt = 1 To 3
                        SheetDescr(HNo, Pt) = SheetDescr(CopyHyd, Pt)
                        SheetNv(HNo, Pt) = SheetNv(CopyHyd, Pt)
                        SheetFl(HNo, Pt) = SheetFl(CopyHyd, Pt)
                        SheetPrecip(HNo, Pt) = SheetPrecip(CopyHyd, Pt)

                        SheetSlope(HNo, Pt) = SheetSlope(CopyHyd, Pt)

                        ShallowFl(HNo, Pt) = ShallowFl(CopyHyd, Pt)
                        ShallowSlope(HNo, Pt) = ShallowSlope(CopyHyd, Pt)
                        ShallowSurface(HNo, Pt) = ShallowSurface(CopyHyd, Pt)

                        ChannelArea(HNo, Pt) = ChannelArea(CopyHyd, Pt)
                        ChannelWp(HNo, Pt) = ChannelWp(CopyHyd, Pt)
                        ChannelSlope(HNo, Pt) = ChannelSlope(CopyHyd, Pt)
                        ChannelNv(HNo, Pt) = ChannelNv(CopyHyd, Pt)
                        ChannelFl(HNo, Pt) = ChannelFl(CopyHyd, Pt)
                    Next

                    ' Hyd is indexed by point (0 to Pts) first, then hydrograph, then storm, so
                    ' the slot number is the middle index.
                    For X = 1 To Idf
                        For Y = 0 To Pts
                            Hyd(Y, HNo, X) = Hyd(Y, CopyHyd, X)
                        Next
                    Next

                    ' Inflow links and canvas coordinates are set to 0 instead of copied, so the
                    ' paste does not reuse the source's connections or position.
                    InflowA(HNo) = 0
                    InflowB(HNo) = 0

                    XCoord(HNo) = 0
                    YCoord(HNo) = 0

                    ' The record is registered before the grid, input tab and chart list are
                    ' refreshed from the arrays.
                    AddNewHydrograph()
                    SetUpTableGrid()
                    ChooseInputTab()
                    SetupChartList()
                Else
                    ' If the first test failed and CopyHyd is nonzero, the slot must be occupied,
                    ' so Msg is always set before the box is shown.
                    If CopyHyd = 0 Then
                        Msg = "Nothing to Paste."
                    Else
                        If HydType(HNo) <> "" Then
                            Msg = "Cannot paste over an existing hydrograph"
                        End If
                    End If

                    MessageBox.Show(Msg, "Paste Hydrograph")
                End If

            Case Else
        End Select

    End Sub

#End Region

#Region "***** Hydrograph Summary Table *****"

    ''' <summary>
    ''' Header row 0 holds the titles, split over two lines with vbCr; row 1 holds each column's
    ''' unit, from UnitQ, UnitVol and UnitFeet and the storm-dependent time label. Columns 0 to 10
    ''' get fixed widths.
    ''' </summary>
    Sub BuildTableGrid()
        Dim GridTab As C1.WPF.FlexGrid.C1FlexGrid

        ' The label placed in column 4 is also what SetUpTableGrid compares against "(min)" or
        ' "(hrs)" when formatting times.
        TFormat = TimeFormat(StmDur(StormIndex))
        GridTab = GridTable
        GridTab.ColumnHeaders.Rows(0).Height = "40"
        GridTab.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        GridTab.ColumnHeaders(0, 0) = "Hyd." & vbCr & "No."
        GridTab.Columns(0).Width = New GridLength(40)
        GridTab.Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        GridTab.ColumnHeaders(0, 1) = "Hydrograph" & vbCr & "Type"
        GridTab.Columns(1).Width = New GridLength(100)
        GridTab.ColumnHeaders(0, 2) = "Peak" & vbCr & "Flow"
        GridTab.Columns(2).Width = New GridLength(75)
        GridTab.ColumnHeaders(0, 3) = "Time of" & vbCr & "Conc."
        GridTab.Columns(3).Width = New GridLength(60)
        GridTab.Columns(3).HorizontalAlignment = HorizontalAlignment.Center
        GridTab.ColumnHeaders(0, 4) = "Time" & vbCr & "to Peak"
        GridTab.Columns(4).Width = New GridLength(60)
        GridTab.Columns(4).HorizontalAlignment = HorizontalAlignment.Center
        GridTab.ColumnHeaders(0, 5) = "Volume"
        GridTab.Columns(5).Width = New GridLength(75)
        GridTab.ColumnHeaders(0, 6) = "Critical" & vbCr & "Volume"
        GridTab.Columns(6).Width = New GridLength(75)
        GridTab.ColumnHeaders(0, 7) = "Inflow" & vbCr & "Hyd(s)"
        GridTab.Columns(7).Width = New GridLength(50)
        GridTab.Columns(7).HorizontalAlignment = HorizontalAlignment.Center
        GridTab.ColumnHeaders(0, 8) = "Maximum" & vbCr & "Elevation"
        GridTab.Columns(8).Width = New GridLength(75)
        GridTab.ColumnHeaders(0, 9) = "Maximum" & vbCr & "Storage"
        GridTab.Columns(9).Width = New GridLength(75)
        GridTab.ColumnHeaders(0, 10) = "Hydrograph" & vbCr & "Name"
        GridTab.Columns(10).Width = New GridLength(150)

        GridTab.ColumnHeaders.Rows(1).Height = "25"
        GridTab.ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
        GridTab.ColumnHeaders(1, 1) = "(origin)"
        GridTab.ColumnHeaders(1, 2) = "(" & UnitQ & ")"
        GridTab.ColumnHeaders(1, 3) = "(min)"
        GridTab.ColumnHeaders(1, 4) = TFormat
        GridTab.ColumnHeaders(1, 5) = "(" & UnitVol & ")"
        GridTab.ColumnHeaders(1, 6) = "(" & UnitVol & ")"
        GridTab.ColumnHeaders(1, 8) = "(" & UnitFeet & ")"
        GridTab.ColumnHeaders(1, 9) = "(" & UnitVol & ")"

        GridTab = Nothing

        ' Star sizing with weight 1 makes column 11 take whatever width columns 0 to 10 leave,
        ' with 50 as its minimum.
        GridTable.Columns(11).MinWidth = 50
        GridTable.Columns(11).Width = New GridLength(1, GridUnitType.Star)

    End Sub

    ''' <summary>
    ''' Refills all MaxHyd rows from the shared arrays. Grid row c is hydrograph R minus 1, so
    ''' hydrograph 1 sits in row 0. It returns without changes until the window has loaded.
    ''' </summary>
    Sub SetUpTableGrid()
        Dim c As Integer
        Dim R As Integer
        Dim s As String

        If Me.IsLoaded = False Then Exit Sub

        TFormat = TimeFormat(StmDur(StormIndex))
        ' The time header is reset on every refresh, so a change of storm duration updates its
        ' unit label.
        GridTable.ColumnHeaders(1, 4) = TFormat

        Try
            For R = 1 To MaxHyd
                c = R - 1
                GridTable.Item(c, 0) = Format(R, "0")
                ' "(i)" marks a pond route with PondConnect set; that flag also changes the
                ' inflow, elevation and storage cells below.
                If HydType(R) = "Pond Route" And PondConnect(R) Then
                    GridTable.Item(c, 1) = "Pond Route" & "(i)"
                Else
                    GridTable.Item(c, 1) = HydType(R)
                End If

                ' Negative values and empty slots leave the cell blank; FormatQ chooses the format
                ' string from the value itself.
                If Qpk(R, IdfIndex) >= 0 And HydType(R) <> Nothing Then
                    GridTable.Item(c, 2) = Format(Qpk(R, IdfIndex), FormatQ(Qpk(R, IdfIndex)))
                Else
                    GridTable.Item(c, 2) = Nothing
                End If

                'time of concentration
                Select Case HydType(R)
                    ' Tc is shown only for these five types; every other type gets a blank cell
                    ' even if Tc holds a value.
                    Case "NRCS Runoff", "Rational", "Mod Rational", "Manual", "Malcom"
                        If Tc(R) >= 0 And HydType(R) <> Nothing Then
                            GridTable.Item(c, 3) = Format(Tc(R), "0.00")
                        Else
                            GridTable.Item(c, 3) = Nothing
                        End If
                    Case Else
                        GridTable.Item(c, 3) = Nothing
                End Select

                'time to peak
                GridTable.Columns(4).HorizontalAlignment = HorizontalAlignment.Center
                ' Tpk is divided by 60 for hours, so a stored 90 displays as "90" under "(min)"
                ' and as "1.50" under "(hrs)". Any other label leaves the cell unchanged.
                If Tpk(R, IdfIndex) >= 0 And HydType(R) <> Nothing Then
                    Select Case TFormat
                        Case "(min)"
                            GridTable.Item(c, 4) = Format(Tpk(R, IdfIndex), "0")
                        Case "(hrs)"
                            GridTable.Item(c, 4) = Format(Tpk(R, IdfIndex) / 60, "0.00")
                    End Select
                Else
                    GridTable.Item(c, 4) = Nothing
                End If

                If Vol(R, IdfIndex) >= 0 And HydType(R) <> Nothing Then
                    GridTable.Item(c, 5) = Format(Vol(R, IdfIndex), FormatVol(Vol(R, IdfIndex)))
                Else
                    GridTable.Item(c, 5) = Nothing
                End If

                Dim CritHydVol As Single
                ' The critical-volume column is visible only when the window is valid (start at
                ' least 0, end after start). In that case column 5 is retitled "Total Volume". The
                ' test is repeated on every row but gives the same result each time.
                If CriticalTimeFrom >= 0 And CriticalTimeTo > CriticalTimeFrom Then
                    'Volume must be computed for each hydrograph and could vary depending upon critical time parameters
                    GridTable.ColumnHeaders(0, 5) = "Total" & vbCr & "Volume"
                    CritHydVol = GetCritHydVolume(R, IdfIndex)
                    If CritHydVol >= 0 And HydType(R) <> Nothing Then
                        GridTable.Item(c, 6) = Format(CritHydVol, FormatVol(CritHydVol))
                    Else
                        GridTable.Item(c, 6) = Nothing
                    End If
                    ' These three types show "n/a", overriding any value just written.
                    If HydType(R) = "Rational" Or HydType(R) = "Mod Rational" Or HydType(R) = "Malcom" Then
                        GridTable.Item(c, 6) = "n/a"
                    End If
                    GridTable.Columns(6).Visible = True
                Else
                    GridTable.ColumnHeaders(0, 5) = "Volume"
                    GridTable.Item(c, 6) = Nothing
                    GridTable.Columns(6).Visible = False
                End If

                Select Case HydType(R)
                    Case "SBUH Runoff", "NRCS Runoff", "Rational", "Mod Rational", "Manual", "Malcom"
                        GridTable.Item(c, 7) = Nothing
                    ' Reach and Pond Route show InflowA. A connected pond whose InflowB is above 0
                    ' and points to an occupied slot appends that slot too, giving for example "4,
                    ' 6".
                    Case "Reach", "Pond Route"
                        GridTable.Item(c, 7) = Format(InflowA(R), "#0")
                        If PondConnect(R) And InflowB(R) > 0 And HydType(InflowB(R)) <> Nothing Then
                            GridTable.Item(c, 7) = GridTable.Item(c, 7) & ", " & Format(InflowB(R), "#0")
                        End If
                    ' For each lower-numbered Y with ComboSel(R, Y) set, this builds a list such
                    ' as "1, 2, 5, " and then trims the trailing ", ". TW grows by 20 per inflow,
                    ' so three inflows give 60, and the column is widened to 60 because that
                    ' exceeds 50. Nothing here narrows the column again.
                    Case "Junction"
                        Dim TW As Integer
                        TW = 0
                        GridTable.Item(c, 7) = Nothing
                        For Y = 1 To R - 1
                            If ComboSel(R, Y) Then
                                GridTable.Item(c, 7) = GridTable.Item(c, 7) & Format(Y, "#0") & ", "
                                TW = TW + 1 * 20
                            End If
                        Next

                        If GridTable.Item(c, 7) <> Nothing Then GridTable.Item(c, 7) = Strings.Left(GridTable.Item(c, 7), Len(GridTable.Item(c, 7)) - 2)
                        If TW > 50 Then
                            GridTable.Columns(7).Width = New GridLength(TW)
                        End If
                    Case "Diversion1", "Diversion2"
                        GridTable.Item(c, 7) = Format(InflowA(R), "#0")
                    Case Else
                        GridTable.Item(c, 7) = Nothing
                End Select

                Select Case HydType(R)
                    Case "Pond Route"
                        If PondConnect(R) Then
                            ' A connected pond shows two maximum elevations, InMEL first and then
                            ' Mel, separated by a comma.
                            GridTable.Item(c, 8) = Format(InMEL(R, IdfIndex), UnitFormat) & ", " & Format(Mel(R, IdfIndex), UnitFormat)
                        Else
                            GridTable.Item(c, 8) = Format(Mel(R, IdfIndex), UnitFormat)
                        End If
                    Case Else
                        GridTable.Item(c, 8) = Nothing
                End Select

                Select Case HydType(R)
                    Case "Pond Route"
                        If PondConnect(R) Then
                            ' A connected pond shows both storages joined with " + ", each
                            ' formatted for its own size.
                            GridTable.Item(c, 9) = Format(InMSTOR(R, IdfIndex), FormatVol(InMSTOR(R, IdfIndex))) & " + " & Format(Mstor(R, IdfIndex), FormatVol(Mstor(R, IdfIndex)))
                        Else
                            GridTable.Item(c, 9) = Format(Mstor(R, IdfIndex), FormatVol(Mstor(R, IdfIndex)))
                        End If
                    Case Else
                        GridTable.Item(c, 9) = Nothing
                End Select


                s = HydName(R)

                ' A prefix index above 0 puts the text from GetHydNamePrefix in front of the name,
                ' followed by a space.
                If HydNamePrefix(R) > 0 Then
                    s = GetHydNamePrefix(HydNamePrefix(R)) & " " & s
                End If

                GridTable.Item(c, 10) = s
            Next R
        Catch
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Clicking the table clears the X and Y text boxes and hides the font and grid-settings
    ''' panels.
    ''' </summary>
    Private Sub Table_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles Table.MouseUp
        XText.Text = ""
        YText.Text = ""

        GroupFont.Visibility = Windows.Visibility.Collapsed
        GridSettings.Visibility = Windows.Visibility.Collapsed

    End Sub

#End Region

#Region "***** TabControl *****"

    ''' <summary>
    ''' Acts only after the window has loaded, and only for tabs 0 to 2.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles TabControl1.SelectionChanged
        If Me.IsLoaded = False Then Exit Sub

        Select Case TabControl1.SelectedIndex

            Case 0  'Setup

                Try
                    ' HydSelections(2) = 0 means at most one hydrograph is selected, so its
                    ' selector is shown again. Otherwise all selections from 0 to MaxSelections
                    ' are cleared and HNo moves to the first empty slot, labelled for example
                    ' "Hyd. No. = 7 - New".
                    If HydSelections(2) = 0 Then
                        TurnOnSelectorRect(HydSelections(1))
                    Else
                        Array.Clear(HydSelections, 0, MaxSelections + 1)
                        For X = 1 To MaxHyd
                            If HydType(X) = Nothing Then
                                HNo = X
                                HydroNo.Text = "Hyd. No. = " & X & " - New"
                                Exit For
                            End If
                        Next X
                    End If
                Catch
                End Try

            Case 1  'Storage
                ' With several hydrographs selected, the selector rectangle is turned off on this
                ' tab.
                If HydSelections(2) > 0 Then TurnOffSelectorRect()

                ' Storm indexes 1 to 8 map to the radio buttons in order, so index 4 checks
                ' Year005 and index 8 checks Year100. Any other value leaves the buttons as they
                ' are.
                Select Case IdfIndex
                    Case 1
                        Year001.IsChecked = True
                    Case 2
                        Year002.IsChecked = True
                    Case 3
                        Year003.IsChecked = True
                    Case 4
                        Year005.IsChecked = True
                    Case 5
                        Year010.IsChecked = True
                    Case 6
                        Year025.IsChecked = True
                    Case 7
                        Year050.IsChecked = True
                    Case 8
                        Year100.IsChecked = True
                End Select

                ' Selects grid row HNo - 1, which matches the row layout used by SetUpTableGrid.
                GridTable.Select(HNo - 1, 1, True)

            Case 2  'Plotting
                ' Uses the same index-to-button mapping as the Storage tab, but on the plotting
                ' tab's own buttons.
                Select Case IdfIndex
                    Case 1
                        Year001Ch.IsChecked = True
                    Case 2
                        Year002Ch.IsChecked = True
                    Case 3
                        Year003Ch.IsChecked = True
                    Case 4
                        Year005Ch.IsChecked = True
                    Case 5
                        Year010Ch.IsChecked = True
                    Case 6
                        Year025Ch.IsChecked = True
                    Case 7
                        Year050Ch.IsChecked = True
                    Case 8
                        Year100Ch.IsChecked = True
                End Select

                If HydSelections(2) > 0 Then TurnOffSelectorRect()

                SelectChartListItem()

        End Select

    End Sub

#End Region

    Private Sub btnPrecip_Click(sender As Object, e As RoutedEventArgs) Handles btnPrecip.Click
        Dim w As New WindowIDF

        ' ShowDialog waits until the dialog closes, so the grid refreshes below see whatever was
        ' edited in it.
        w.ShowDialog()

        SetupQuickResultsGrid()
        SetupFPOptGrid()

        Select Case TabControl1.SelectedIndex

            Case 0  'Setup
                ' On the setup tab, any drag in progress is ended and every selection slot is
                ' zeroed before the next hydrograph and input tab are chosen.
                DragSelector = False
                CanvasSelectorMU()
                IsDragging = False
                ImHit = False

                For X = 0 To MaxSelections
                    HydSelections(X) = 0
                Next X

                GetNextHydrograph()
                ChooseInputTab()

            Case 1  'Storage
            Case 2  'Plotting
        End Select

        ' These refreshes run whichever tab is active.
        SetupYearRadButs()
        RefreshDesStormCombo()
        Initialize()

    End Sub

#Region "***** Control Canvas Size *****"

    Private Sub MainWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        ' Resize events that arrive before the window has loaded are ignored; after that, each
        ' resize resizes the canvas.
        If Me.IsLoaded = False Then Exit Sub
        SizeCanvas()
    End Sub

#End Region

End Class
