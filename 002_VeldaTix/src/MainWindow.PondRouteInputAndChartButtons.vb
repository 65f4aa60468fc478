' Imports hydrograph ordinates from a text file, loads and saves the pond-routing form for the
' current hydrograph HNo, and handles the pond designer, chart zoom and return-period controls.
' All methods work on shared arrays indexed by HNo, such as HydName, Rn, InflowA, RoutOpt and
' StartElev, and on the loop counters X and Y, which are not declared locally. SetupPondRouteInput
' copies these arrays into the controls and writes defaults back for unset entries.
' routeButOk_Click reads the controls back into the arrays, validates them, runs the routing
' computation and redraws. It then calls SetupPondRouteInput again so the form shows the stored
' values.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Media3D
Imports System.Windows.Threading
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports System.Drawing.Printing
Imports C1.WPF
Imports Microsoft.Win32

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Reads a file whose first line is the time interval in minutes and whose later lines each
    ''' hold one ordinate. It copies them into Hyd for hydrograph HNo and index MIndex, optionally
    ''' converts the interval, refreshes the manual table and flags the project as changed.
    ''' </summary>
    Private Sub manualButImport_Click(sender As Object, e As RoutedEventArgs) Handles manualButImport.Click
        Dim FileNum As Integer
        Dim HydroImportDialog As New OpenFileDialog
        HydroImportDialog.DefaultExt = "txt"
        HydroImportDialog.Filter = "Text documents (.txt)|*.txt|Comma separated files(.csv)|*.csv"
        If HydroImportDialog.ShowDialog() = True Then
            Try
                Dim FileName As String = HydroImportDialog.FileName
                ' FreeFile returns an unused legacy file number. FileNum is declared outside the
                ' Try so the Finally block can close it.
                FileNum = FreeFile()
                FileOpen(FileNum, FileName, OpenMode.Input)
                ' xtemp holds Pts+1 values (indexes 0 to Pts). Slots the file does not fill stay
                ' 0, so a short file gives trailing zero ordinates.
                Dim xtemp(Pts) As Single
                Dim rec As String
                rec = LineInput(FileNum)
                Dim xdur As Integer
                ' Val reads only the leading number, so "5 min" gives 5 and a non-numeric line
                ' gives 0.
                xdur = Val(rec)
                ' X starts at -1 so the first increment stores at index 0. Reading stops after
                ' Pts+1 ordinates, and any further lines are ignored.
                X = -1
                Do While Not EOF(FileNum)
                    If X < Pts Then
                        rec = LineInput(FileNum)
                        X = X + 1
                        xtemp(X) = Val(rec)
                    Else
                        Exit Do
                    End If
                Loop
                FileClose(FileNum)

                'Check for time interval conflict
                Dim tdres As MessageBoxResult = MessageBoxResult.No
                ' tdres defaults to No, so matching intervals, or a No answer, copy the data
                ' unconverted. Cancel returns before Hyd is touched, and Finally still closes the
                ' file.
                If xdur <> Dur Then
                    Msg = "Imported hydrograph time interval of " & xdur.ToString & " min does not match the project time interval." & vbCr & "Ok to convert?"
                    tdres = MessageBox.Show(Msg, "Import Manual Hydrograph", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
                    If tdres = MessageBoxResult.Cancel Then
                        Return
                    End If
                End If

                ' Every slot 0 to Pts is overwritten, so the previous manual hydrograph is fully
                ' replaced.
                For X = 0 To Pts
                    Hyd(X, HNo, MIndex) = xtemp(X)
                Next X
                ' The conversion is given only the imported interval and MIndex, so it works on
                ' the values just copied into Hyd. That is why it runs after the copy.
                If tdres = MessageBoxResult.Yes Then
                    Call ConvertHydTimeInterval(xdur, MIndex)
                End If

                SetupManualTable()
                manualButOk.Focus()

                INeedSaved.ProjectFile = True
            Catch ex As Exception
                MsgBox(ex.Message)
            Finally
                ' This also closes the file when an error interrupts reading before the close
                ' above.
                FileClose(FileNum)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Fills the routing form for hydrograph HNo. Unset or out-of-range stored values get defaults
    ''' that are written back to the arrays. Grid rows are shown or collapsed by height according to
    ''' the routing option.
    ''' </summary>
    Public Sub SetupPondRouteInput()
        routehydno.Content = HNo.ToString
        ' A prefix of 0 means none, 1 pre and 2 post. Any other value is reset to 0 in both the
        ' form and the array.
        Select Case HydNamePrefix(HNo)
            Case is = 0
                RadRouteNone.IsChecked = True
            Case is = 1
                RadRoutePre.IsChecked = True
            Case is = 2
                RadRoutePost.IsChecked = True
            Case Else
                RadRouteNone.IsChecked = True
                HydNamePrefix(HNo) = 0
        End Select
        ' "<name>" is the placeholder shown when no name is stored.
        If HydName(HNo) <> Nothing Then routehydname.Text = HydName(HNo) Else routehydname.Text = "<name>"

        Dim defhyd As String = ""
        RouteInflowHyd.Items.Clear()
        ' Only hydrographs numbered below HNo can be inflows, so list item i is hydrograph i+1.
        ' For example, HNo = 4 lists 1, 2 and 3. An unnamed entry shows its type instead.
        For X = 1 To HNo - 1
            Select Case HydName(X)
                Case is = "", "<name>"
                    defhyd = HydType(X)
                Case Else
                    defhyd = HydName(X)
                    If HydNamePrefix(X) > 0 Then
                        defhyd = GetHydNamePrefix(HydNamePrefix(X)) & " " & defhyd
                    End If
            End Select
            RouteInflowHyd.Items.Add(Format(X, "##0") & " - " & defhyd)
        Next X

        ' InflowA = 0 means unset and defaults to the first hydrograph, index 0.
        If InflowA(HNo) = 0 Then InflowA(HNo) = 1
        RouteInflowHyd.SelectedIndex = InflowA(HNo) - 1

        Dim ponddisplay As String
        RoutePondName.Items.Clear()
        ' Every pond slot from 1 to MaxPonds is listed, including unused ones, so list index + 1
        ' always equals the pond number.
        For X = 1 To MaxPonds
            ponddisplay = Format(X, "#0")
            If Rv(X) <> Nothing Then
                ponddisplay &= " - " & Rv(X)
            Else
                ponddisplay &= " - Unused"
            End If
            RoutePondName.Items.Add(ponddisplay)
        Next X

        ' Rno is the current pond, used below by ComputeDischarge and by the Ele and Dis lookups.
        If Rn(HNo) = 0 Then Rn(HNo) = 1
        Rno = Rn(HNo)
        RoutePondName.SelectedIndex = Rn(HNo) - 1

        ' RoutOpt picks the layout. 0 is a single pond, 1 connects upper and lower ponds, 2 is a
        ' wet pond with a starting elevation, and 3 is fully paved tailwater routing using the FP
        ' options grid. Unused rows are hidden with zero height.
        Select Case RoutOpt(HNo)
            Case is = 0
                RadRouteOptNone.IsChecked = True
                UpperPond.Content = "Pond Name"
                PondConnect(HNo) = False
                InterRowDef.Height = New GridLength(0)   'Additional Inflow Pond
                WetRowDef.Height = New GridLength(0)
                'FP Hydro Options Grid
                SetupFPOptGrid()
                FPOptGrid.Select(-1, -1, False)
                FPOptBorder.Visibility = Visibility.Collapsed
                FPRowDef.Height = New GridLength(0)
            Case is = 1
                RadRouteOptInter.IsChecked = True
                UpperPond.Content = "Upper Pond"
                PondConnect(HNo) = True
                InterRowDef.Height = New GridLength(26)
                WetRowDef.Height = New GridLength(26)
                RouteLowPondName.Items.Clear()
                For X = 1 To MaxPonds
                    ponddisplay = Format(X, "#0")
                    If Rv(X) <> Nothing Then
                        ponddisplay &= " - " & Rv(X)
                    Else
                        ponddisplay &= " - Unused"
                    End If
                    RouteLowPondName.Items.Add(ponddisplay)
                Next X
                ' A LowerRn of 0 means unset and selects the first pond.
                If LowerRn(HNo) = 0 Then RouteLowPondName.SelectedIndex = 0 Else RouteLowPondName.SelectedIndex = LowerRn(HNo) - 1

                WetPondLabel.Content = "Additional Inflow "
                RouteWetElev.Items.Clear()
                RouteWetElev.Items.Add("Optional")
                ' Additional-inflow choices follow "Optional" and start after InflowA. For
                ' example, InflowA = 2 and HNo = 6 list 3, 4 and 5. The stored choice is found by
                ' matching its item text. If no item matches, IndexOf gives -1 and nothing is
                ' selected.
                For X = InflowA(HNo) + 1 To HNo - 1
                    RouteWetElev.Items.Add(Format(X, "##0") & " - " & HydType(X))
                Next X
                If InflowB(HNo) = 0 Then
                    RouteWetElev.SelectedIndex = 0    'No Additional Inflow
                Else
                    RouteWetElev.SelectedIndex = RouteWetElev.Items.IndexOf(Format(InflowB(HNo), "##0") & " - " & HydType(InflowB(HNo)))
                End If
                'FP Hydro Options Grid
                SetupFPOptGrid()
                FPOptGrid.Select(-1, -1, False)
                FPOptBorder.Visibility = Visibility.Collapsed
                FPRowDef.Height = New GridLength(0)
            Case is = 2
                RadRouteOptWet.IsChecked = True
                UpperPond.Content = "Pond Name"
                PondConnect(HNo) = False
                ' Fills Dis for pond Rno so the elevation list below can show outflows.
                ComputeDischarge(Rno, 0)
                InterRowDef.Height = New GridLength(0)
                WetRowDef.Height = New GridLength(26)
                WetPondLabel.Content = "Wet Pond Elev "
                RouteWetElev.Items.Clear()
                RouteWetElev.Items.Add("Dry pond")
                ' Only points with elevation > 0 are listed after "Dry pond". routeButOk_Click
                ' reads Dis(SelectedIndex, Rno), treating list item k as pond point k.
                For X = 1 To PondPts
                    If Ele(X, Rno) > 0 Then RouteWetElev.Items.Add(Format(Ele(X, Rno), UnitFormat) & " Qo = " & Format(Dis(X, Rno), UnitFormat) & " " & UnitQ)
                Next X
                ' StartElev stores the list index, where 0 means a dry pond.
                RouteWetElev.SelectedIndex = StartElev(HNo)
                UpperPond.Content = "Pond Name"
                'FP Hydro Options Grid
                SetupFPOptGrid()
                FPOptGrid.Select(-1, -1, False)
                FPOptBorder.Visibility = Visibility.Collapsed
                FPRowDef.Height = New GridLength(0)
            Case is = 3
                'Fully Paved TW Routing
                RadRouteOptTw.IsChecked = True
                UpperPond.Content = "Pond Name"
                PondConnect(HNo) = False
                InterRowDef.Height = New GridLength(0)
                WetRowDef.Height = New GridLength(0)
                FPOptBorder.Visibility = Visibility.Visible
                FPRowDef.Height = New GridLength(FPOptGridHt)
                'FP Hydro Options Grid
                SetupFPOptGrid()
                FPOptGrid.Select(-1, -1, False)
        End Select
        routehydname.Focus()
    End Sub
    ''' <summary>
    ''' The wet-elevation list depends on the chosen pond, so the whole form is rebuilt.
    ''' </summary>
    Private Sub RoutePondName_DropDownClosed(sender As Object, e As EventArgs) Handles RoutePondName.DropDownClosed
        Rn(HNo) = RoutePondName.SelectedIndex + 1
        Rno = Rn(HNo)
        SetupPondRouteInput()
    End Sub
    ''' <summary>
    ''' Validates the form, stores it for HNo, clears this hydrograph's runoff parameters, routes it
    ''' and redraws. Any validation failure exits before anything is computed.
    ''' </summary>
    Private Sub routeButOk_Click(sender As Object, e As RoutedEventArgs) Handles routeButOk.Click
        If routehydname.Text = "" Then
            MessageBox.Show("Please enter a name for this hydrograph", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            routehydname.Focus()
            Exit Sub
        End If
        ' If no prefix option is checked, the stored prefix is kept.
        If RadRouteNone.IsChecked Then
            HydNamePrefix(HNo) = 0
        ElseIf RadRoutePre.IsChecked Then
            HydNamePrefix(HNo) = 1
        ElseIf RadRoutePost.IsChecked Then
            HydNamePrefix(HNo) = 2
        End If
        HydName(HNo) = routehydname.Text

        ' The list index + 1 mapping matches the lists built by SetupPondRouteInput.
        InflowA(HNo) = RouteInflowHyd.SelectedIndex + 1
        Rn(HNo) = RoutePondName.SelectedIndex + 1
        Rno = Rn(HNo)

        Select Case RoutOpt(HNo)
            Case is = 0
                PondConnect(HNo) = False
                StartElev(HNo) = 0
            Case is = 1
                PondConnect(HNo) = True
                LowerRn(HNo) = RouteLowPondName.SelectedIndex + 1
                ' Rejects the same pond as both upper and lower, clearing PondConnect before
                ' leaving.
                If LowerRn(HNo) = Rn(HNo) Then
                    MessageBox.Show("Upper and Lower ponds cannot be the same.", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    PondConnect(HNo) = False
                    RouteLowPondName.Focus()
                    Exit Sub
                End If
                ' Val takes the leading number of the item text. "5 - Pond Route" gives hydrograph
                ' 5, and "Optional" gives 0, meaning no additional inflow.
                InflowB(HNo) = Val(RouteWetElev.SelectedItem)
                StartElev(HNo) = 0
            Case is = 2
                ' Index 0 is a dry pond. A wet start elevation is accepted only where the pond's
                ' outflow is zero.
                If RouteWetElev.SelectedIndex > 0 Then
                    If Dis(RouteWetElev.SelectedIndex, Rno) > 0 Then
                        MessageBox.Show("Invalid wet pond elevation. Outflow is > 0 at this elevation.", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        RouteWetElev.Focus()
                        Exit Sub
                    End If
                End If
                StartElev(HNo) = RouteWetElev.SelectedIndex
                PondConnect(HNo) = False
            Case is = 3
                PondConnect(HNo) = False
                StartElev(HNo) = 0
                ' Y counts active return periods, so grid row Y-1 belongs to the Xth period. For
                ' example, with periods 1 and 4 active, row 0 feeds period 1 and row 1 feeds
                ' period 4. Negative tailwater values are stored as 0.
                Y = 0
                For X = 1 To Idf
                    If ActiveP(X) = True Then
                        Y += 1
                        FPFixedTW(HNo, X) = Val(FPOptGrid.Item(Y - 1, 0))
                        If FPFixedTW(HNo, X) < 0 Then FPFixedTW(HNo, X) = 0
                    End If
                Next X
            ' An unknown option is reset to single-pond routing.
            Case else
                RoutOpt(HNo) = 0
                PondConnect(HNo) = False
                StartElev(HNo) = 0
            End Select

        ' Clears the runoff parameters, since this hydrograph is now defined by routing.
        Cl(HNo) = 0
        AR(HNo) = 0
        CN(HNo) = 0
        BS(HNo) = 0
        Hyl(HNo) = 0
        Cv(HNo) = 0
        TcMethod(HNo) = Nothing
        Tc(HNo) = 0
        RLF(HNo) = 0
        ALF(HNo) = 0
        RouteBar.Visibility = Visibility.Visible
        RouteBar.Minimum = 0
        RouteBar.Maximum = 100
        RouteBar.Value = 0.0
        Dim xval As Double = 0.0
        ' Animates the bar in steps of 0.2 through Dispatcher.Invoke at Background priority,
        ' letting the window render each step. WPF coerces values above Maximum down to Maximum,
        ' which ends the loop.
        Dim progressUpdater As New UpdateProgressBarDelegate(AddressOf RouteBar.SetValue)
        Do Until RouteBar.Value = RouteBar.Maximum
            xval += 0.2
            Me.Dispatcher.Invoke(progressUpdater, DispatcherPriority.Background, RangeBase.ValueProperty, xval)
        Loop
        RouteBar.Visibility = Visibility.Hidden
        ' Unconnected routes reset the per-period InMEL and InMSTOR values. Connected routes show
        ' the wait cursor for the longer computation.
        If Not PondConnect(HNo) Then
            For X = 1 To Idf
                InMEL(HNo, X) = 0
                InMSTOR(HNo, X) = 0
            Next X
        Else
            Mouse.OverrideCursor = Cursors.Wait
        End If
        ' The connected route runs only after the single-pond route succeeds. The cursor is
        ' restored before the failure check so an early exit does not leave it stuck.
        Call ComputePondRoute(False)
        If PondConnect(HNo) And Not NoSolution Then Call ComputeConnectedRoute()
        Call CalcCenterOfMass(HNo)
        Mouse.OverrideCursor = Nothing
        ' On failure the flag is cleared for the next run and nothing is redrawn or marked as
        ' changed.
        If NoSolution Then
            NoSolution = False
            Exit Sub
        End If

        DrawConnections()
        DrawPlanLabels(HNo)
        SetUpTableGrid()
        UpdateQuickResultsGrid(HNo)
        PlotHyd()
        SetupChartList()

        INeedSaved.ProjectFile = True

        ' Reloads the form so it shows the normalised stored values.
        SetupPondRouteInput()
    End Sub

    ''' <summary>
    ''' Keeps one Pond Designer open by matching the window title. An open one is brought forward
    ''' and restored; otherwise a new one opens modally.
    ''' </summary>
    Private Sub btnPond_Click(sender As Object, e As RoutedEventArgs) Handles btnPond.Click
        Dim x1 As String
        Dim UserWindow As Window
        Dim SaveIDF As Integer = IdfIndex
        For Each UserWindow In Application.Current.Windows
            x1 = UserWindow.Title
            If x1 = "Pond Designer" Then
                UserWindow.Activate()
                UserWindow.WindowState = WindowState.Normal
                Exit Sub
            End If
        Next
        Dim PondWin As New PondDesignWindow
        PondWin.ShowDialog()
        ' IdfIndex is restored after the dialog closes, so any change made inside the designer
        ' does not carry back to the main window.
        IdfIndex = SaveIDF
    End Sub

    Private Sub HydroChart_ActionEnter(sender As Object, e As EventArgs) Handles HydroChart.ActionEnter
        HydroChart.Cursor = Cursors.Hand
    End Sub
    Private Sub HydroChart_ActionLeave(sender As Object, e As EventArgs) Handles HydroChart.ActionLeave
        HydroChart.Cursor = Cursors.Arrow
        ' Leaving a chart action such as a zoom or pan brings the scrollbars in line with the new
        ' view.
        UpdateScrollbars()
    End Sub

    ''' <summary>
    ''' Double-click resets the zoom. Scale 1 shows the full axis range, and Value 0.5 centres it.
    ''' </summary>
    Private Sub HydroChart_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles HydroChart.MouseDoubleClick
        HydroChart.BeginUpdate()
        HydroChart.View.AxisX.Scale = 1
        HydroChart.View.AxisX.Value = 0.5
        HydroChart.View.AxisY.Scale = 1
        HydroChart.View.AxisY.Value = 0.5
        UpdateScrollbars()
        HydroChart.EndUpdate()
    End Sub
    ''' <summary>
    ''' Labels and enables the return-period controls. Slots 6 to 8 use the configurable years
    ''' IDFIndex6 to IDFIndex8. Inactive periods are disabled and dimmed to 0.65 opacity.
    ''' </summary>
    Private Sub SetupYearRadButs()
        manualRetPd.Items.Clear()
        manualRetPd.Items.Add("1-Yr")
        manualRetPd.Items.Add("2-Yr")
        manualRetPd.Items.Add("3-Yr")
        manualRetPd.Items.Add("5-Yr")
        manualRetPd.Items.Add("10-Yr")
        manualRetPd.Items.Add(IDFIndex6.ToString & "-Yr")
        manualRetPd.Items.Add(IDFIndex7.ToString & "-Yr")
        manualRetPd.Items.Add(IDFIndex8.ToString & "-Yr")
        Year025Ch.Content = IDFIndex6.ToString & "-Yr"
        Year050Ch.Content = IDFIndex7.ToString & "-Yr"
        Year100Ch.Content = IDFIndex8.ToString & "-Yr"
        Year025.Content = IDFIndex6.ToString & "-Yr"
        Year050.Content = IDFIndex7.ToString & "-Yr"
        Year100.Content = IDFIndex8.ToString & "-Yr"

        Year001.IsEnabled = ActiveP(1)
        Year001Ch.IsEnabled = ActiveP(1)
        If Not ActiveP(1) Then
            Year001.Opacity = 0.65
            Year001Ch.Opacity = 0.65
        Else
            Year001.Opacity = 1
            Year001Ch.Opacity = 1
        End If
        Year002.IsEnabled = ActiveP(2)
        Year002Ch.IsEnabled = ActiveP(2)
        If Not ActiveP(2) Then
            Year002.Opacity = 0.65
            Year002Ch.Opacity = 0.65
        Else
            Year002.Opacity = 1
            Year002Ch.Opacity = 1
        End If
        Year003.IsEnabled = ActiveP(3)
        Year003Ch.IsEnabled = ActiveP(3)
        If Not ActiveP(3) Then
            Year003.Opacity = 0.65
            Year003Ch.Opacity = 0.65
        Else
            Year003.Opacity = 1
            Year003Ch.Opacity = 1
        End If
        Year005.IsEnabled = ActiveP(4)
        Year005Ch.IsEnabled = ActiveP(4)
        If Not ActiveP(4) Then
            Year005.Opacity = 0.65
            Year005Ch.Opacity = 0.65
        Else
            Year005.Opacity = 1
            Year005Ch.Opacity = 1
        End If
        Year010.IsEnabled = ActiveP(5)
        Year010Ch.IsEnabled = ActiveP(5)
        If Not ActiveP(5) Then
            Year010.Opacity = 0.65
            Year010Ch.Opacity = 0.65
        Else
            Year010.Opacity = 1
            Year010Ch.Opacity = 1
        End If
        Year025.IsEnabled = ActiveP(6)
        Year025Ch.IsEnabled = ActiveP(6)
        If Not ActiveP(6) Then
            Year025.Opacity = 0.65
            Year025Ch.Opacity = 0.65
        Else
            Year025.Opacity = 1
            Year025Ch.Opacity = 1
        End If
        Year050.IsEnabled = ActiveP(7)
        Year050Ch.IsEnabled = ActiveP(7)
        If Not ActiveP(7) Then
            Year050.Opacity = 0.65
            Year050Ch.Opacity = 0.65
        Else
            Year050.Opacity = 1
            Year050Ch.Opacity = 1
        End If
        Year100.IsEnabled = ActiveP(8)
        Year100Ch.IsEnabled = ActiveP(8)
        If Not ActiveP(8) Then
            Year100.Opacity = 0.65
            Year100Ch.Opacity = 0.65
        Else
            Year100.Opacity = 1
            Year100Ch.Opacity = 1
        End If

        RTNChkBox1.IsChecked = False
        RTNChkBox2.IsChecked = False
        RTNChkBox3.IsChecked = False
        RTNChkBox5.IsChecked = False
        RTNChkBox10.IsChecked = False
        RTNChkBox25.IsChecked = False
        RTNChkBox50.IsChecked = False
        RTNChkBox100.IsChecked = False
        RTNChkBox25.Label = IDFIndex6.ToString & "-Yr"
        RTNChkBox50.Label = IDFIndex7.ToString & "-Yr"
        RTNChkBox100.Label = IDFIndex8.ToString & "-Yr"
        ' Each active period's RTN checkbox is checked, so every active period is selected.
        For X = 1 To Idf
            If ActiveP(X) Then
                Select Case X
                    Case 1
                        RTNChkBox1.IsChecked = True
                    Case 2
                        RTNChkBox2.IsChecked = True
                    Case 3
                        RTNChkBox3.IsChecked = True
                    Case 4
                        RTNChkBox5.IsChecked = True
                    Case 5
                        RTNChkBox10.IsChecked = True
                    Case 6
                        RTNChkBox25.IsChecked = True
                    Case 7
                        RTNChkBox50.IsChecked = True
                    Case 8
                        RTNChkBox100.IsChecked = True
                End Select
            End If
        Next X

        ' Unlike the checkboxes, only the first active period's Year pair is checked because of
        ' the Exit For below.
        For X = 1 To Idf
            If ActiveP(X) Then
                Select Case X
                    Case 1
                        Year001.IsChecked = True
                        Year001Ch.IsChecked = True
                    Case 2
                        Year002.IsChecked = True
                        Year002Ch.IsChecked = True
                    Case 3
                        Year003.IsChecked = True
                        Year003Ch.IsChecked = True
                    Case 4
                        Year005.IsChecked = True
                        Year005Ch.IsChecked = True
                    Case 5
                        Year010.IsChecked = True
                        Year010Ch.IsChecked = True
                    Case 6
                        Year025.IsChecked = True
                        Year025Ch.IsChecked = True
                    Case 7
                        Year050.IsChecked = True
                        Year050Ch.IsChecked = True
                    Case 8
                        Year100.IsChecked = True
                        Year100Ch.IsChecked = True
                End Select
                Exit For
            End If
        Next X
    End Sub

    Private Sub C1ChartButLeg_Click(sender As Object, e As RoutedEventArgs) Handles C1ChartButLeg.Click
        ' The legend flag is stored and the chart is replotted to apply it.
        ChartLegendOn = C1ChartButLeg.IsChecked
        PlotHyd()
    End Sub
    Private Sub C1ChartButVol_Click(sender As Object, e As RoutedEventArgs) Handles C1ChartButVol.Click
        ChartVolOn = C1ChartButVol.IsChecked
        ' The volume and elevation overlays are mutually exclusive, so turning one on turns the
        ' other off.
        If ChartVolOn Then
            ElvTOn = False
            C1ChartButElvt.IsChecked = False
        End If
        PlotHyd()
    End Sub
    Private Sub C1ChartButElvt_Click(sender As Object, e As RoutedEventArgs) Handles C1ChartButElvt.Click
        ' Elevation plotting applies only to "Pond Route" hydrographs. Otherwise the button is
        ' unchecked and the chart is not replotted.
        If HydType(HNo) <> "Pond Route" Then
            ElvTOn = False
            C1ChartButElvt.IsChecked = False
            Exit Sub
        End If
        ElvTOn = C1ChartButElvt.IsChecked
        If ElvTOn Then
            ChartVolOn = False
            C1ChartButVol.IsChecked = False
        End If
        PlotHyd()
    End Sub

End Class
