' Handles the channel-reach and diversion input panels of the main window. The reach OK handler
' checks the name, the length and the fields for the chosen section, and writes the entries into
' shared arrays indexed by HNo. It then works out the routing coefficients x and m from the
' section geometry and runs either the Modified Att-Kin or the Muskingum-Cunge routine. Last, it
' refreshes the plan, table and charts and flags the project as needing a save. The two drop-down
' handlers turn input boxes on or off to match the section and method. The diversion radio buttons
' pass a numeric option code to DiversionOptions.
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

Imports Microsoft.Win32
Imports C1.WPF.C1Chart

Partial Public Class MainWindow
    Inherits Window



#Region "Reach input"

    ''' <summary>
    ''' Each failed check shows an error, moves focus to the offending box and exits before routing.
    ''' HydName, ReachMethod and ReachType are written before the numeric checks, so a later failure
    ''' leaves those three updated while the numeric arrays keep their earlier values.
    ''' </summary>
    Private Sub reachButOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles reachButOk.Click

        If reachhydname.Text = "" Then
            MessageBox.Show("Please enter a name for this hydrograph", "Input Error",
                MessageBoxButton.OK, MessageBoxImage.Error)
            reachhydname.Focus()
            Exit Sub
        Else
            HydName(HNo) = reachhydname.Text
        End If

        ' Both combo boxes need a selection, because the cast reads the selected ComboBoxItem's
        ' Content. That text must match the literal names tested by the Select Case blocks below.
        ReachMethod(HNo) = CType(ReachRouteMethod.SelectedItem, ComboBoxItem).Content.ToString

        ReachType(HNo) = CType(ReachSecType.SelectedItem, ComboBoxItem).Content.ToString

        ' Val returns 0 for blank or non-numeric text and reads only a leading number, so "abc"
        ' fails this check and "12abc" passes as 12.
        If Val(reachLn.Text) <= 0.0 Then
            MessageBox.Show("Channel/Pipe length must be > 0", "Input Error",
                MessageBoxButton.OK, MessageBoxImage.Error)
            reachLn.Focus()
            Exit Sub
        End If

        Select Case ReachType(HNo)

            ' x and m are derived from the geometry here, so the manual x/m boxes are cleared.
            ' Rectangular forces side slope 0, which makes the flow-area term below reduce to
            ' width times depth.
            Case Is = "Trapezoidal", "Rectangular"
                reachcx.Text = Nothing
                reachcm.Text = Nothing
                If ReachType(HNo) = "Rectangular" Then reachSSl.Text = "0"

                If Val(reachSl.Text) <= 0.0 Then
                    MessageBox.Show("Channel slope must be > 0", "Input Error",
                        MessageBoxButton.OK, MessageBoxImage.Error)
                    reachSl.Focus()
                    Exit Sub
                End If

                If Val(reachn.Text) <= 0.0 Or Val(reachn.Text) >= 1.0 Then
                    MessageBox.Show("Manning's n must be > 0 and < 1", "Input Error",
                        MessageBoxButton.OK, MessageBoxImage.Error)
                    reachn.Focus()
                    Exit Sub
                End If

                ' The minimum bottom width is 5 times SIFeetFactor, and the message shows that
                ' same product with UnitFeet. The check applies only to Modified Att-Kin.
                If Val(reachBWid.Text) < 5 * SIFeetFactor And _
                        ReachType(HNo) <> "Circular" And ReachMethod(HNo) = "Modified Att-Kin" Then
                    MessageBox.Show("Channel bottom width must be >= " & (5 * SIFeetFactor).ToString & " " & UnitFeet, "Input Error",
                        MessageBoxButton.OK, MessageBoxImage.Error)
                    reachBWid.Focus()
                    Exit Sub
                End If

                ' Muskingum-Cunge only needs a positive width. Max depth is checked for Att-Kin
                ' alone because it feeds only m, and m is overridden to 5/3 for any other method.
                If Val(reachBWid.Text) <= 0.0 And ReachMethod(HNo) = "Muskingum-Cunge" Then
                    MessageBox.Show("Channel bottom width must be > 0", "Input Error",
                        MessageBoxButton.OK, MessageBoxImage.Error)
                    reachBWid.Focus()
                    Exit Sub
                End If

                If Val(reachMxD.Text) <= 0.0 And ReachMethod(HNo) = "Modified Att-Kin" Then
                    MessageBox.Show("Channel depth must be > 0", "Input Error",
                        MessageBoxButton.OK, MessageBoxImage.Error)
                    reachMxD.Focus()
                    Exit Sub
                End If

            ' A triangle has no bottom width. Max depth becomes "n/a", which Val stores as 0 in
            ' AR.
            Case Is = "Triangular"
                reachcx.Text = Nothing
                reachcm.Text = Nothing
                reachBWid.Text = "0"
                reachMxD.Text = "n/a"

                If Val(reachSl.Text) <= 0.0 Then
                    MessageBox.Show("Channel slope must be > 0", "Input Error",
                        MessageBoxButton.OK, MessageBoxImage.Error)
                    reachSl.Focus()
                    Exit Sub
                End If

                If Val(reachn.Text) <= 0.0 Or Val(reachn.Text) >= 1.0 Then
                    MessageBox.Show("Manning's n must be > 0 and < 1", "Input Error",
                        MessageBoxButton.OK, MessageBoxImage.Error)
                    reachn.Focus()
                    Exit Sub
                End If

                ' The check rejects zero because the triangular x formula divides by the side
                ' slope raised to 0.333.
                If Val(reachSSl.Text) <= 0.0 Then
                    MessageBox.Show("Side slope must be >= 0", "Input Error",
                        MessageBoxButton.OK, MessageBoxImage.Error)
                    reachSSl.Focus()
                    Exit Sub
                End If

            ' A circular section is rejected outright unless the method is Modified Att-Kin. The
            ' side slope and depth boxes become "n/a" and are stored as 0.
            Case Is = "Circular"
                reachcx.Text = Nothing
                reachcm.Text = Nothing
                reachMxD.Text = "n/a"
                reachSSl.Text = "n/a"

                If ReachMethod(HNo) <> "Modified Att-Kin" Then
                    MessageBox.Show("Circular section is not applicable to Muskingum-Cunge method", "Input Error",
                        MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If

                If Val(reachn.Text) <= 0.0 Or Val(reachn.Text) >= 1.0 Then
                    MessageBox.Show("Manning's n must be > 0 and < 1", "Input Error",
                        MessageBoxButton.OK, MessageBoxImage.Error)
                    reachn.Focus()
                    Exit Sub
                End If

                If Val(reachSl.Text) <= 0.0 Then
                    MessageBox.Show("Pipe slope must be > 0", "Input Error",
                        MessageBoxButton.OK, MessageBoxImage.Error)
                    reachSl.Focus()
                    Exit Sub
                End If

                ' For pipes, reachBWid holds the diameter, with a minimum of 1 times SIFeetFactor.
                ' It is stored in Hyl and used in the circular x formula.
                If Val(reachBWid.Text) < 1 * SIFeetFactor Then
                    MessageBox.Show("Pipe diameter must be >= " & (1 * SIFeetFactor).ToString & " " & UnitFeet, "Input Error",
                        MessageBoxButton.OK, MessageBoxImage.Error)
                    reachBWid.Focus()
                    Exit Sub
                End If

            ' Known x/m bypasses geometry, so the geometry boxes are cleared and stored as 0. x
            ' and m are then taken directly from reachcx and reachcm.
            Case Is = "Known x/m"
                reachSl.Text = Nothing
                reachBWid.Text = Nothing
                reachSSl.Text = Nothing
                reachMxD.Text = Nothing

                If ReachMethod(HNo) <> "Modified Att-Kin" Then
                    MessageBox.Show("Known x /m is not applicable to Muskingum-Cunge method", "Input Error",
                        MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If

                If Val(reachcx.Text) <= 0.0 Then
                    MessageBox.Show("CoeffB x must be > 0", "Input Error",
                        MessageBoxButton.OK, MessageBoxImage.Error)
                    reachcx.Focus()
                    Exit Sub
                End If

                If Val(reachcm.Text) <= 0.0 Then
                    MessageBox.Show("Exponent m must be > 0", "Input Error",
                        MessageBoxButton.OK, MessageBoxImage.Error)
                    reachcm.Focus()
                    Exit Sub
                End If

            ' Any other section text skips validation. It reaches the Case Else at the x/m step,
            ' so x and m come from the manual boxes.
            Case Else

        End Select

        ' InflowA stores the one-based position of the chosen inflow hydrograph. With no
        ' selection, SelectedIndex is -1 and the stored value is 0.
        InflowA(HNo) = InflowHyd.SelectedIndex + 1
        ' The boxes map onto the general per-hydrograph arrays: length to Cl, max depth to AR,
        ' Manning's n to CN, slope to BS, width or diameter to Hyl, and side slope to Cv. Slope is
        ' entered in percent and divided by 100 in the x formulas.
        Cl(HNo) = Val(reachLn.Text)
        AR(HNo) = Val(reachMxD.Text)
        CN(HNo) = Val(reachn.Text)
        BS(HNo) = Val(reachSl.Text)
        Hyl(HNo) = Val(reachBWid.Text)
        Cv(HNo) = Val(reachSSl.Text)

        ' The time-of-concentration fields are cleared for this index, so values left from an
        ' earlier use of the slot are not kept with the reach record.
        TcMethod(HNo) = Nothing
        Tc(HNo) = Nothing
        RLF(HNo) = Nothing
        ALF(HNo) = Nothing

        Select Case ReachType(HNo)

            Case Is = "Trapezoidal", "Rectangular"
                ' x = 1.49/n times the square root of S/100, divided by B^0.667. For example, n
                ' 0.03, slope 1 and B 10 give 49.67 × 0.1 / 4.645 ≈ 1.07.
                ReachX(HNo) = 1.49 / CN(HNo) * ((BS(HNo) / 100) ^ 0.5 / Hyl(HNo) ^ 0.667)
                Dim J As Single
                ' m comes from the flow area and the width-to-perimeter ratio at max depth: J =
                ' (B/P)^0.667 with P/B = 1 + 2·d/B·√(1+z²), T = B·d + z·d², m =
                ' ln(T^1.667·J)/ln(T). Example: B 10, d 2, z 2 gives J ≈ 0.653, T = 28, m ≈ 1.54.
                J = 1 + 2 * AR(HNo) / Hyl(HNo) * (1.0 + Cv(HNo) ^ 2) ^ 0.5
                J = (1 / J) ^ 0.667
                Dim T As Single
                T = Hyl(HNo) * AR(HNo) + Cv(HNo) * AR(HNo) ^ 2
                J = Math.Log(T ^ 1.667 * J) / Math.Log(T)
                ReachM(HNo) = J
                ' m falls back to 5/3 when the log ratio comes out non-positive. It also does so
                ' for any method other than Modified Att-Kin, so Muskingum-Cunge never uses the
                ' depth-based m.
                If ReachM(HNo) <= 0.0 Or ReachMethod(HNo) <> "Modified Att-Kin" Then _
                    ReachM(HNo) = 5 / 3
            Case Is = "Triangular"
                ' Triangular x = 0.94/n times the square root of S/100, divided by z^0.333, with m
                ' fixed at 4/3. For example, n 0.04, slope 0.5 and z 3 give 23.5 × 0.0707 / 1.442
                ' ≈ 1.15.
                ReachX(HNo) = 0.94 / CN(HNo) * ((BS(HNo) / 100) ^ 0.5 / Cv(HNo) ^ 0.333)
                ReachM(HNo) = 4 / 3
            Case Is = "Circular"
                ' Circular x = 0.804/n times the square root of S/100 times D^0.1667, with m fixed
                ' at 1.25. For example, n 0.013, slope 1 and D 2 give 61.85 × 0.1 × 1.122 ≈ 6.94.
                ReachX(HNo) = 0.804 / CN(HNo) * ((BS(HNo) / 100) ^ 0.5 * Hyl(HNo) ^ 0.1667)
                ReachM(HNo) = 1.25
            Case Else
                ReachX(HNo) = Val(reachcx.Text)
                ReachM(HNo) = Val(reachcm.Text)
        End Select

        ' For Att-Kin, PreReach fills Rcf for this hydrograph across all Idf frequencies before
        ' ComputeReach runs. A coefficient of 1 or more triggers a warning. Choosing Cancel exits
        ' with the inputs already stored but no routing computed, and OK carries on. The
        ' Muskingum-Cunge path runs its own pre-step and compute with no such check.
        Select Case ReachMethod(HNo)

            Case "Modified Att-Kin"
                PreReach()
                For I As Integer = 1 To Idf
                    If Rcf(HNo, I) >= 1.0 Then
                        Msg = "Routing coefficient for " & GetReturnPeriod(I) &
                            "-yr frequency is outside useful range." & vbCr &
                            "This occurs when the routing time is less than than the Time Interval." & vbCr &
                            "Increase the Reach Length or use a smaller Time Interval." & vbCr &
                            "A channel routing procedure may not be required in this case."

                        ' Choice is typed as Object, and comparing it with MessageBoxResult relies
                        ' on late binding.
                        Dim Choice As Object = MessageBox.Show(Msg, "Channel Reach", MessageBoxButton.OKCancel,
                            MessageBoxImage.Information)
                        If Choice = MessageBoxResult.Cancel Then Exit Sub
                    End If
                Next
                ComputeReach()

            Case Else
                PreReachMC()
                ComputeReachMC()

        End Select

        ' The loop adds 0.1 per pass and hands each value to SetValue through Dispatcher.Invoke at
        ' Background priority. This lets pending rendering run between steps, so the bar visibly
        ' fills. RangeBase coerces Value to Maximum once X goes past 100, which is what ends the
        ' loop after about 1000 passes.
        ReachBar.Visibility = Windows.Visibility.Visible
        ReachBar.Minimum = 0
        ReachBar.Maximum = 100
        ReachBar.Value = 0
        Dim X As Double = 0
        Dim UpdatePBarDelegate As New UpdateProgressBarDelegate(AddressOf ReachBar.SetValue)
        Do While ReachBar.Value <> ReachBar.Maximum
            X += 0.1
            Dispatcher.Invoke(UpdatePBarDelegate,
                System.Windows.Threading.DispatcherPriority.Background,
                New Object() {Primitives.RangeBase.ValueProperty, X})
        Loop

        ReachBar.Visibility = Windows.Visibility.Hidden

        ' After routing, the views that depend on this hydrograph are rebuilt: centroid,
        ' connection lines, plan labels, table grid, hydrograph plot and chart list. The project
        ' is then marked unsaved and the reach form is reset through SetupReachInput.
        CalcCenterOfMass(HNo)
        DrawConnections()
        DrawPlanLabels(HNo)
        SetUpTableGrid()
        PlotHyd()
        SetupChartList()
        INeedSaved.ProjectFile = True
        SetupReachInput()

    End Sub

    ''' <summary>
    ''' The GotFocus handlers in this region select all existing text, so typing replaces the old
    ''' value. SelectAll is called late-bound, because sender is declared as Object.
    ''' </summary>
    Private Sub reachhydname_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles reachhydname.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub routehydname_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles routehydname.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub reachBWid_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles reachBWid.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub reachcm_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles reachcm.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub reachcx_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles reachcx.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub reachLn_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles reachLn.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub reachSl_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles reachSl.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub reachSSl_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles reachSSl.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub reachMxD_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles reachMxD.GotFocus
        sender.SelectAll()
    End Sub

    ''' <summary>
    ''' Only the routing method's effect on the x, m and max-depth boxes is applied here. Any other
    ''' text in the combo leaves their enabled state unchanged.
    ''' </summary>
    Private Sub ReachRouteMethod_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReachRouteMethod.DropDownClosed

        Select Case ReachRouteMethod.Text
            Case Is = "Modified Att-Kin"
                reachcx.IsEnabled = True
                reachcm.IsEnabled = True
                reachMxD.IsEnabled = True
            Case Is = "Muskingum-Cunge"
                reachcx.IsEnabled = False
                reachcm.IsEnabled = False
                reachMxD.IsEnabled = False
        End Select

    End Sub

    ''' <summary>
    ''' An empty section text is treated as Trapezoidal. Rectangular writes "0.00" into the
    ''' side-slope box and locks it. Circular blanks the side-slope and depth boxes and relabels the
    ''' width box as pipe diameter.
    ''' </summary>
    Private Sub ReachSecType_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReachSecType.DropDownClosed

        Select Case ReachSecType.Text
            Case Is = "", "Trapezoidal"
                reachcx.IsEnabled = False
                reachcm.IsEnabled = False
                reachSSl.IsEnabled = True
                reachMxD.IsEnabled = True
                reachSl.IsEnabled = True
                reachn.IsEnabled = True
                reachBWid.IsEnabled = True
                bottomwidth.Content = "Bottom Width (" & UnitFeet & ") "

            Case Is = "Rectangular"
                reachcx.IsEnabled = False
                reachcm.IsEnabled = False
                reachSSl.Text = "0.00"
                reachSSl.IsEnabled = False
                reachMxD.IsEnabled = True
                reachSl.IsEnabled = True
                reachn.IsEnabled = True
                reachBWid.IsEnabled = True
                bottomwidth.Content = "Bottom Width (" & UnitFeet & ") "

            Case Is = "Triangular"
                reachcx.IsEnabled = False
                reachcm.IsEnabled = False
                reachSSl.IsEnabled = True
                reachMxD.IsEnabled = False
                reachSl.IsEnabled = True
                reachn.IsEnabled = True
                reachBWid.IsEnabled = False
                bottomwidth.Content = "Bottom Width (" & UnitFeet & ") "

            Case Is = "Circular"
                reachcx.IsEnabled = False
                reachcm.IsEnabled = False
                reachSSl.Text = ""
                reachSSl.IsEnabled = False
                reachMxD.Text = ""
                reachMxD.IsEnabled = False
                reachSl.IsEnabled = True
                reachn.IsEnabled = True
                reachBWid.IsEnabled = True
                bottomwidth.Content = "Pipe Dia. (" & UnitFeet & ") "

            Case Is = "Known x/m"
                reachcx.IsEnabled = True
                reachcm.IsEnabled = True
                reachSl.IsEnabled = False
                reachn.IsEnabled = False
                reachBWid.IsEnabled = False
                reachSSl.IsEnabled = False
                reachMxD.IsEnabled = False
                bottomwidth.Content = "Bottom Width (" & UnitFeet & ") "

            Case Else

        End Select

        ' The method is reapplied after the section, so the method decides the final state of cx,
        ' cm and max depth. For example, Known x/m with Muskingum-Cunge ends with cx and cm
        ' disabled, while Trapezoidal with Att-Kin ends with them enabled even though x and m are
        ' derived there.
        Select Case ReachRouteMethod.Text
            Case Is = "Modified Att-Kin"
                reachcx.IsEnabled = True
                reachcm.IsEnabled = True
                reachMxD.IsEnabled = True
            Case Is = "Muskingum-Cunge"
                reachcx.IsEnabled = False
                reachcm.IsEnabled = False
                reachMxD.IsEnabled = False
        End Select

    End Sub

#End Region

#Region "Divert input"

    ''' <summary>
    ''' Each radio button maps to a fixed code for DiversionOptions: CQ is 1, FR is 2, FF is 3 and
    ''' PS is 4.
    ''' </summary>
    Private Sub divertOptCQ_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles divertOptCQ.Checked
        DiversionOptions(1)
    End Sub

    Private Sub divertOptFF_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles divertOptFF.Checked
        DiversionOptions(3)
    End Sub

    Private Sub divertOptFR_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles divertOptFR.Checked
        ' Only this option is guarded by IsLoaded, so a Checked event raised before the button has
        ' loaded does not call DiversionOptions.
        If divertOptFR.IsLoaded Then DiversionOptions(2)
    End Sub

    Private Sub divertOptPS_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles divertOptPS.Checked
        DiversionOptions(4)
    End Sub

    ''' <summary>
    ''' As in the reach region, these handlers select the box's text on focus so new input replaces
    ''' the current value.
    ''' </summary>
    Private Sub divert1hydname_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles divert1hydname.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub divert2hydname_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles divert2hydname.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub divertCQ_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles divertCQ.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub divertFF_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles divertFF.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub divertFR_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles divertFR.GotFocus
        sender.SelectAll()
    End Sub

#End Region

End Class
