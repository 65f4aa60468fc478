' Collects the input for routing a hydrograph through a pond, runs the route, and also handles the
' chart toolbar, the composite and Tc dialogs, and Save As. The pond and wet-elevation combo boxes
' fill per-hydrograph arrays indexed by HNo. routeButOk checks that input, clears the runoff
' parameters, runs ComputePondRoute and, for connected ponds, ComputeConnectedRoute, then redraws
' the plan, table and chart unless NoSolution was raised. Child dialogs get their values through
' shared fields such as Rno, TotalA, Comp and MyOrigin, which are set before ShowDialog and read
' or cleared after it closes. The chart buttons set flags that PlotHyd reads, and the volume and
' elevation views cannot both be on.
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.ComponentModel
Imports System.IO
Imports System.Deployment

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Rebuilds the wet-elevation list for the newly chosen pond, using that pond's Ele and Dis
    ''' columns.
    ''' </summary>
    Private Sub RoutePondName_DropDownClosed(sender As Object, e As EventArgs) Handles RoutePondName.DropDownClosed
        'When user changes the target Pond Name, need to update the list of wet elevations
        Rno = RoutePondName.SelectedIndex + 1
        RouteWetElev.Items.Clear()
        ' Entry 0 is always "Dry pond", so the elevation entries start at index 1, the same base
        ' as the pond point index that routeButOk passes to Dis.
        RouteWetElev.Items.Add("Dry pond")
        Dim PP As Integer
        PP = PondPts
        For X = 1 To PP
            ' Only points with a positive elevation get an entry, and each shows the elevation,
            ' the outflow at that elevation and the flow unit.
            If Ele(X, Rno) > 0 Then RouteWetElev.Items.Add(Format(Ele(X, Rno), UnitFormat) + " Qo = " + Format(Dis(X, Rno), UnitFormat) + " " + UnitQ)
        Next
        ' Goes back to "Dry pond" whenever the pond changes, so no wet elevation chosen for
        ' another pond is carried over.
        RouteWetElev.SelectedIndex = 0
    End Sub

    Private Sub routeButOk_Click(sender As Object, e As RoutedEventArgs) Handles routeButOk.Click
        'Ok for routing
        If routehydname.Text = "" Then
            MessageBox.Show("Please enter a name for this hydrograph", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            routehydname.Focus()
            Exit Sub
        Else
            HydName(HNo) = routehydname.Text
        End If
        InflowA(HNo) = RouteInflowHyd.SelectedIndex + 1
        Rn(HNo) = RoutePondName.SelectedIndex + 1
        If PondConnect(HNo) = True Then
            LowerRn(HNo) = RouteLowPondName.SelectedIndex + 1
            ' In connected mode the upper pond (Rn) and the lower pond (LowerRn) must differ.
            If LowerRn(HNo) = Rn(HNo) Then
                MessageBox.Show("Upper and Lower ponds cannot be the same.", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                RouteLowPondName.Focus()
                Exit Sub

            End If
            ' Val reads the leading hydrograph number from an entry such as "12 - ..." and gives 0
            ' for "Optional", which means no additional inflow.
            InflowB(HNo) = Val(RouteWetElev.SelectedItem)

        End If
        If PondConnect(HNo) = False Then
            ' For a single pond, a wet start elevation is rejected if the pond already discharges
            ' at that elevation; index 0 (dry) is not checked.
            If RouteWetElev.SelectedIndex > 0 Then
                If Dis(RouteWetElev.SelectedIndex, Rno) > 0 Then
                    MessageBox.Show("Invalid wet pond elevation. Outflow is > 0 at this elevation.", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    RouteWetElev.Focus()
                    Exit Sub
                End If
            End If
        End If
        ' StartElev holds the list index of the wet elevation, so 0 means a dry start; connected
        ' routes always start at 0.
        If PondConnect(HNo) = True Then StartElev(HNo) = 0 Else StartElev(HNo) = RouteWetElev.SelectedIndex
        ' A routed hydrograph has no drainage-area parameters of its own, so the runoff and Tc
        ' fields for this slot are zeroed.
        Cl(HNo) = 0 : AR(HNo) = 0 : CN(HNo) = 0 : BS(HNo) = 0 : Hyl(HNo) = 0 : Cv(HNo) = 0
        TcMethod(HNo) = Nothing : Tc(HNo) = 0
        RLF(HNo) = 0 : ALF(HNo) = 0
        'Test progress bar
        RouteBar.Visibility = Windows.Visibility.Visible
        RouteBar.Minimum = 0
        RouteBar.Maximum = 100
        RouteBar.Value = 0
        Dim Z As Double = 0
        ' The delegate calls RouteBar.SetValue, and Dispatcher.Invoke at Background priority lets
        ' the window render between steps.
        Dim updatePBarDelegate As New UpdateProgressBarDelegate(AddressOf RouteBar.SetValue)
        ' Z rises by 0.1 per pass, about 1000 passes to reach 100; RangeBase clamps any value
        ' above Maximum to Maximum, so rounding drift in Z cannot keep the loop running.
        Do While Not RouteBar.Value = RouteBar.Maximum
            Z = Z + 0.1
            Dispatcher.Invoke(updatePBarDelegate,
                              DispatcherPriority.Background,
                              New Object() {System.Windows.Controls.Primitives.RangeBase.ValueProperty, CDbl(Z)})
        Loop
        RouteBar.Visibility = Windows.Visibility.Hidden

        ' For an unconnected route, the InMSTOR and InMEL rows for every storm index 1 to Idf are
        ' zeroed before computing.
        If PondConnect(HNo) = False Then
            For X = 1 To Idf
                InMSTOR(HNo, X) = 0 : InMEL(HNo, X) = 0
            Next
        End If
        Mouse.OverrideCursor = Cursors.Wait
        'Hmm, does the new  computer process so quickly the flashing, dancing cursor shows up?
        ComputePondRoute(False)
        ' The connected route runs only after the single-pond route finds a solution.
        If PondConnect(HNo) = True And NoSolution = False Then ComputeConnectedRoute()
        ' CalcCenterOfMass runs before the NoSolution check, so it runs even when routing failed.
        CalcCenterOfMass(HNo)
        Mouse.OverrideCursor = Nothing
        ' On failure the flag is reset so the next attempt starts clean, and all redrawing and
        ' marking of the project as changed is skipped.
        If NoSolution = True Then NoSolution = False : Exit Sub
        DrawConnections()
        DrawPlanLabels(HNo)
        SetUpTableGrid()
        PlotHyd()
        SetupChartList()
        INeedSaved.ProjectFile = True

        ' Refreshes the routing inputs from the values just stored.
        SetupPondRouteInput()
    End Sub

    ''' <summary>
    ''' Opens the pond designer as a modal window, or brings the existing one forward if a window
    ''' titled "Pond Designer" is already open.
    ''' </summary>
    Private Sub btnPond_Click(sender As Object, e As RoutedEventArgs) Handles btnPond.Click
        'Launch pond designer
        'Don't npx want more than one of these running, so need to check for that
        Dim lastIdf As Integer = IdfIndex
        For Each item As Window In Application.Current.Windows
            Dim s As String = item.Title
            If s = "Pond Designer" Then
                item.Activate()
                item.WindowState = WindowState.Normal
                ' Returns at once when the designer is already open, so the tab refresh below runs
                ' only after a new designer closes.
                Exit Sub
            End If
        Next
        Dim myD As New PondDesignWindow
        myD.ShowDialog()
        IdfIndex = lastIdf
        'There's probably a more efficient way to do this but my head is tired.
        Select Case TabControl1.SelectedIndex
            Case 0
                'Get Outlet Hydrograph
                DragSelector = False
                CanvasSelectorMU()
                IsDragging = False
                ImHit = False
                For X = 0 To MaxSelections
                    HydSelections(X) = 0
                Next
                GetNextHydrograph()
                ChooseInputTab()
            Case 1
                'Now check the tab and update this button function accordingly
            Case 2
        End Select

    End Sub

    Private Sub HydroChart_ActionEnter(sender As Object, e As EventArgs) Handles HydroChart.ActionEnter
        HydroChart.Cursor = Cursors.Hand
    End Sub

    Private Sub HydroChart_ActionLeave(sender As Object, e As EventArgs) Handles HydroChart.ActionLeave
        HydroChart.Cursor = Cursors.Arrow
        ' Scrollbars are resynced once a chart zoom or pan action ends.
        UpdateScrollbars()
    End Sub

    ''' <summary>
    ''' A double click returns both axes to Scale 1 centred at 0.5, which removes any zoom or pan;
    ''' BeginUpdate and EndUpdate group the changes into one redraw.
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
    ''' ActiveP(1) to ActiveP(8) map in order to the 1, 2, 3, 5, 10, 25, 50 and 100 year button
    ''' pairs; each pair is disabled and dimmed to 0.65 opacity when its storm is inactive.
    ''' </summary>
    Private Sub SetupYearRadButs()
        Year001.IsEnabled = ActiveP(1)
        Year001Ch.IsEnabled = ActiveP(1)
        If ActiveP(1) = False Then Year001.Opacity = 0.65 : Year001Ch.Opacity = 0.65 Else Year001.Opacity = 1 : Year001Ch.Opacity = 1

        Year002.IsEnabled = ActiveP(2)
        Year002Ch.IsEnabled = ActiveP(2)
        If ActiveP(2) = False Then Year002.Opacity = 0.65 : Year002Ch.Opacity = 0.65 Else Year002.Opacity = 1 : Year002Ch.Opacity = 1

        Year003.IsEnabled = ActiveP(3)
        Year003Ch.IsEnabled = ActiveP(3)
        If ActiveP(3) = False Then Year003.Opacity = 0.65 : Year003Ch.Opacity = 0.65 Else Year003.Opacity = 1 : Year003Ch.Opacity = 1

        Year005.IsEnabled = ActiveP(4)
        Year005Ch.IsEnabled = ActiveP(4)
        If ActiveP(4) = False Then Year005.Opacity = 0.65 : Year005Ch.Opacity = 0.65 Else Year005.Opacity = 1 : Year005Ch.Opacity = 1

        Year010.IsEnabled = ActiveP(5)
        Year010Ch.IsEnabled = ActiveP(5)
        If ActiveP(5) = False Then Year010.Opacity = 0.65 : Year010Ch.Opacity = 0.65 Else Year010.Opacity = 1 : Year010Ch.Opacity = 1

        Year025.IsEnabled = ActiveP(6)
        Year025Ch.IsEnabled = ActiveP(6)
        If ActiveP(6) = False Then Year025.Opacity = 0.65 : Year025Ch.Opacity = 0.65 Else Year025.Opacity = 1 : Year025Ch.Opacity = 1

        Year050.IsEnabled = ActiveP(7)
        Year050Ch.IsEnabled = ActiveP(7)
        If ActiveP(7) = False Then Year050.Opacity = 0.65 : Year050Ch.Opacity = 0.65 Else Year050.Opacity = 1 : Year050Ch.Opacity = 1

        Year100.IsEnabled = ActiveP(8)
        Year100Ch.IsEnabled = ActiveP(8)
        If ActiveP(8) = False Then Year100.Opacity = 0.65 : Year100Ch.Opacity = 0.65 Else Year100.Opacity = 1 : Year100Ch.Opacity = 1


        'Set radio buttons by choosing the lowest active cored
        For X = 1 To Idf
            ' Checks both buttons for the lowest active index and then stops; if none is active,
            ' nothing is checked, and indexes above 8 match no case.
            If ActiveP(X) = True Then
                Select Case X
                    Case 1 : Year001.IsChecked = True : Year001Ch.IsChecked = True
                    Case 2 : Year002.IsChecked = True : Year002Ch.IsChecked = True
                    Case 3 : Year003.IsChecked = True : Year003Ch.IsChecked = True
                    Case 4 : Year005.IsChecked = True : Year005Ch.IsChecked = True
                    Case 5 : Year010.IsChecked = True : Year010Ch.IsChecked = True
                    Case 6 : Year025.IsChecked = True : Year025Ch.IsChecked = True
                    Case 7 : Year050.IsChecked = True : Year050Ch.IsChecked = True
                    Case 8 : Year100.IsChecked = True : Year100Ch.IsChecked = True
                End Select
                Exit For
            End If
        Next

    End Sub

    Private Sub C1ChartButLeg_Click(sender As Object, e As RoutedEventArgs) Handles C1ChartButLeg.Click
        ChartLegendOn = C1ChartButLeg.IsChecked
        PlotHyd()
    End Sub

    Private Sub C1ChartButVol_Click(sender As Object, e As RoutedEventArgs) Handles C1ChartButVol.Click
        ChartVolOn = C1ChartButVol.IsChecked
        ' Turning on the volume view turns off the elevation view.
        If ChartVolOn = True Then ElvTOn = False : C1ChartButElvt.IsChecked = False
        PlotHyd()
    End Sub

    Private Sub C1ChartButElvt_Click(sender As Object, e As RoutedEventArgs) Handles C1ChartButElvt.Click
        ' The elevation view only applies to "Pond Route" hydrographs; for any other type the
        ' button is unchecked and no replot happens.
        If HydType(HNo) <> "Pond Route" Then ElvTOn = False : C1ChartButElvt.IsChecked = False : Exit Sub
        ElvTOn = C1ChartButElvt.IsChecked
        If ElvTOn = True Then ChartVolOn = False : C1ChartButVol.IsChecked = False
        PlotHyd()
    End Sub

    Private Sub C1ChartButExp_Click(sender As Object, e As RoutedEventArgs) Handles C1ChartButExp.Click
        'Save chart as image file
        Dim dlg As Microsoft.Win32.SaveFileDialog = New SaveFileDialog()
        ' The image format follows the extension of the chosen file name; any name not ending in
        ' .jpg or .bmp is written as PNG.
        dlg.Filter = "Jpeg files (*.jpg)|*.jpg|Bmp files (*.bmp)|*.bmp|Png files (*.png)|*.png"
        If dlg.ShowDialog() = True Then
            ' The Using block closes the stream that OpenFile created once the image has been
            ' written.
            Using fs = dlg.OpenFile()
                If dlg.SafeFileName.EndsWith(".jpg", StringComparison.OrdinalIgnoreCase) Then
                    ' Save in image in jpg format
                    Export.SaveImage(HydroChart, fs, ImageFormat.Jpeg)
                ElseIf dlg.SafeFileName.EndsWith(".bmp", StringComparison.OrdinalIgnoreCase) Then
                    ' Save in image in bmp format
                    Export.SaveImage(HydroChart, fs, ImageFormat.Bmp)
                Else
                    ' Save in image in png format
                    Export.SaveImage(HydroChart, fs, ImageFormat.Png)
                End If
            End Using
        End If
    End Sub

    Private Sub PondEditBut_Click(sender As Object, e As RoutedEventArgs) Handles PondEditBut.Click
        'Call the wet pond editor. Need to reset RNo
        Rno = RoutePondName.SelectedIndex + 1
        btnPond_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Points Rno at the lower pond only while the designer is open; because btnPond_Click waits on
    ''' ShowDialog, Rno is restored after the designer closes.
    ''' </summary>
    Private Sub PondIntEditBut_Click(sender As Object, e As RoutedEventArgs) Handles PondIntEditBut.Click
        'Call the wet pond editor for the interior pond. Need to temprorarily reset RNo
        Dim lastrNo As Integer
        lastrNo = Rno
        Rno = RouteLowPondName.SelectedIndex + 1
        btnPond_Click(sender, e)
        Rno = lastrNo
    End Sub

    ''' <summary>
    ''' The same combo box serves two uses: in connected mode it lists hydrographs for additional
    ''' inflow, otherwise it lists the pond's wet elevations.
    ''' </summary>
    Private Sub PondLowCheck_Click(sender As Object, e As RoutedEventArgs) Handles PondLowCheck.Click
        'When the interior pond checkbox is clicked, toggle between a wet pond controlled hydrograph
        'and an hydrograph added aditional inflow
        PondConnect(HNo) = PondLowCheck.IsChecked
        Select Case PondConnect(HNo)
            Case True
                WetPondLabel.Content = "Additional Inflow "
                'Need to update the wet elevations list
                RouteWetElev.Items.Clear()
                RouteWetElev.Items.Add("Optional")
                ' Only hydrographs after the inflow and before this one are listed; for example,
                ' with InflowA = 2 and HNo = 6 the entries are 3, 4 and 5, and if the range is
                ' empty only "Optional" remains.
                Dim Lo As Integer = InflowA(HNo) + 1
                Dim Hi As Integer = HNo - 1
                For X = Lo To Hi
                    RouteWetElev.Items.Add(Format(X, "##0") + " - " + HydType(X))
                Next
                If InflowB(HNo) = 0 Then
                    RouteWetElev.SelectedIndex = 0
                Else
                    ' The stored InflowB is found by rebuilding its entry text; if that text is
                    ' not in the list, IndexOf gives -1 and nothing is selected.
                    RouteWetElev.SelectedIndex = RouteWetElev.Items.IndexOf(Format(InflowB(HNo), "##0") + " - " + HydType(InflowB(HNo)))
                End If
                RouteLowPondName.IsEnabled = True
                PondIntEditBut.IsEnabled = True
            Case False
                WetPondLabel.Content = "Wet Pond Elev "
                'Update the wet elevations list
                RouteWetElev.Items.Clear()
                RouteWetElev.Items.Clear()
                RouteWetElev.Items.Add("Dry pond")
                Dim PP As Integer
                PP = PondPts
                For X = 1 To PP
                    If Ele(X, Rno) > 0 Then RouteWetElev.Items.Add(Format(Ele(X, Rno), UnitFormat) + " Qo = " + Format(Dis(X, Rno), UnitFormat) + " " + UnitQ)
                Next
                ' Restores the saved wet-elevation index, which relies on the rebuilt list
                ' matching the one it was chosen from.
                RouteWetElev.SelectedIndex = StartElev(HNo)
                RouteLowPondName.IsEnabled = False
                PondIntEditBut.IsEnabled = False

        End Select
    End Sub


#Region "TC Buttons"

    ''' <summary>
    ''' Passes the current area and coefficient to CompositeInputDialog through TotalA and Comp,
    ''' with MyOrigin telling the dialog it was opened for the Rational method, and reads the
    ''' results back once it closes.
    ''' </summary>
    Private Sub ratbutcomp_Click(sender As Object, e As RoutedEventArgs) Handles ratbutcomp.Click
        'Note this button flag is used to set and get parameters
        Dim Lo As Integer
        'Need to pass current values as globals   
        TotalA = AR(HNo)
        Comp = CN(HNo)
        MyOrigin = "Rational"


        Dim myC As New CompositeInputDialog
        myC.ShowDialog()
        MyOrigin = ""

        ratda.Text = Format(TotalA, "0.0##")
        RationalRunoffCoefficient.Text = Format(Comp, "0.00")
        ratda.IsEnabled = True : RationalRunoffCoefficient.IsEnabled = True
        'check for multiple subcomposites
        Lo = MaxComposite
        ' If any sub-area has both an area and a value above zero, the totals come from the
        ' composite, so both text boxes are locked.
        For X = 1 To Lo
            If CompA(HNo, X) > 0 And CompCN(HNo, X) > 0 Then ratda.IsEnabled = False : RationalRunoffCoefficient.IsEnabled = False
        Next
        'Finally set a focus
        If TotalA = 0 Then ratda.Focus() : Exit Sub
        If Comp = 0 Then RationalRunoffCoefficient.Focus() : Exit Sub

        rattc.Focus()
    End Sub

    ''' <summary>
    ''' Same flow as the Rational composite, with MyOrigin "SCS" and the results written to the SCS
    ''' area and curve-number boxes.
    ''' </summary>
    Private Sub SCSbutComp_Click(sender As Object, e As RoutedEventArgs) Handles SCSbutComp.Click
        Dim Lo As Integer
        'Need to pass current values as globals   
        TotalA = AR(HNo)
        Comp = CN(HNo)
        MyOrigin = "SCS"
        Dim myC As New CompositeInputDialog
        myC.ShowDialog()
        MyOrigin = ""

        ScsDrainageArea.Text = Format(TotalA, "0.0##")
        ScsCurveNumber.Text = Format(Comp, "0.00")
        ScsDrainageArea.IsEnabled = True : ScsCurveNumber.IsEnabled = True
        'check for multiple subcomposites
        Lo = MaxComposite
        For X = 1 To Lo
            If CompA(HNo, X) > 0 And CompCN(HNo, X) > 0 Then ScsDrainageArea.IsEnabled = False : ScsCurveNumber.IsEnabled = False
        Next

        'Finally set a focus
        If TotalA = 0 Then ScsDrainageArea.Focus() : Exit Sub
        If Comp = 0 Then ScsCurveNumber.Focus() : Exit Sub

        ScsTc.Focus()
    End Sub

    Private Sub ratbuttc_Click(sender As Object, e As RoutedEventArgs) Handles ratbuttc.Click
        'This button getes the Tc 
        Dim tcoption As String
        ' The option is read from the ComboBoxItem content; "FAA" opens no dialog but still
        ' redisplays Tc(HNo), and any other option leaves the box unchanged.
        tcoption = CType(rattcmethod.SelectedItem, ComboBoxItem).Content.ToString
        Select Case tcoption
            Case "TR55"
                'Launch the TR 55 Tc ui
                MyOrigin = "Rat"
                Dim myT As New TR55
                myT.ShowDialog()
                MyOrigin = ""
            Case "FAA"
            Case Else
                Exit Sub
        End Select
        ' The TR55 dialog is expected to write Tc(HNo); "##0" shows it as a whole number.
        rattc.Text = Format(Tc(HNo), "##0")
    End Sub

    Private Sub scsbuttc_Click(sender As Object, e As RoutedEventArgs) Handles scsbuttc.Click
        Dim tcoption As String
        tcoption = CType(scstcmethod.SelectedItem, ComboBoxItem).Content.ToString
        Select Case tcoption
            Case "TR55"
                'Launch the TR 55 Tc ui
                MyOrigin = "SCS"
                Dim myT As New TR55
                myT.ShowDialog()
                MyOrigin = ""
            ' Lag and Kirpich open the same LagTc dialog, and MyOrigin tells it which method to
            ' use.
            Case "Lag"
                MyOrigin = "Lag"
                Dim myT As New LagTc
                myT.ShowDialog()
                MyOrigin = ""
            Case "Kirpich"
                MyOrigin = "Kirpich"
                Dim myT As New LagTc
                myT.ShowDialog()
                MyOrigin = ""
            Case Else
                Exit Sub
        End Select
        ScsTc.Text = Format(Tc(HNo), "0.00")
    End Sub
#End Region

    Private Sub MenuSaveAs_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveAs.Click
        ' Unregistered copies see the Register window instead, and no save takes place.
        If My.Settings.IsReg = False Then
            Dim myRegWin As New Register
            myRegWin.ShowDialog()
        Else
            SaveDialog()
        End If
    End Sub


    ''' <summary>
    ''' Pre-fills the current file name; on OK, HysFilename takes the name only and HysFilePath the
    ''' full path, and both are set before SaveProjectFileNew runs. A cancel leaves both unchanged.
    ''' </summary>
    Sub SaveDialog()
        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.DefaultExt = ".hys"
        dlg.Filter = "VeldaTix file (.hys)|*.hys"
        dlg.FileName = HysFilename
        Dim result? As Boolean = dlg.ShowDialog()

        If result = True Then
            Dim filename As String = dlg.FileName
            HysFilename = System.IO.Path.GetFileName(dlg.FileName)

            HysFilePath = dlg.FileName
            SaveProjectFileNew()
        End If
    End Sub

End Class
