' Handles the input panels for the hydrograph currently selected by HNo. These are the rational
' and modified rational panel, the SCS panel and the setup of the Malcom panel. Setup routines
' copy the per-hydrograph arrays (AR, CN, Tc, TcMethod, HydName, HydNamePrefix) into the controls,
' and each OK handler copies them back. The OK handlers check their fields one at a time, nested.
' On a failure they show a message, focus the control at fault and stop before the later arrays
' are written, though values accepted earlier stay stored. After a successful computation, both OK
' handlers refresh center of mass, plan labels, tables, results, plots and chart list, in that
' order. They then mark the project unsaved and re-run the setup routine so the panel shows the
' stored values.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading

Imports VeldaTix.MainMod

Imports C1.WPF
Imports C1.WPF.C1Chart

Partial Public Class MainWindow
    Inherits Window


    '++++++++++++++++++++++++++++++++++++++++++++++
    '*** BEGIN RATIONAL HYDROGRAPH ***
    '++++++++++++++++++++++++++++++++++++++++++++++

#Region "Rational Method Hydrograph Module"


    ''' <summary>
    ''' Index 0 is the plain rational hydrograph, which enables the limb factor boxes and hides the
    ''' table. Index 1 is the modified rational hydrograph, which disables the limb factors, builds
    ''' and shows the table, and moves the OK button and progress bar down to rows 17 and 19 to make
    ''' room. Other indices change nothing.
    ''' </summary>
    Private Sub ratcalcmethod_DropDownClosed(sender As Object, e As EventArgs) Handles ratcalcmethod.DropDownClosed
        Select Case ratcalcmethod.SelectedIndex
            Case 0
                Grid.SetRow(ratButOk, 12)
                Grid.SetRow(RatBar, 14)
                ratreclimb.IsEnabled = True
                ratasclimb.IsEnabled = True
                xTc1.Visibility = Windows.Visibility.Visible
                xTc2.Visibility = Windows.Visibility.Visible
                RatTableBorder.Visibility = Windows.Visibility.Collapsed
                ratasclimb.Focus()
            Case 1
                Grid.SetRow(ratButOk, 17)
                Grid.SetRow(RatBar, 19)
                ratreclimb.IsEnabled = False
                ratasclimb.IsEnabled = False
                xTc1.Visibility = Windows.Visibility.Hidden
                xTc2.Visibility = Windows.Visibility.Hidden
                SetupRatModTable()
                RatTableBorder.Visibility = Windows.Visibility.Visible
                RatModTable.Focus()
                RatModTable.Select(0, 0)
        End Select
    End Sub


    ''' <summary>
    ''' Builds one grid row per active return period, so grid row Y-1 holds the Y-th X from 1 to Idf
    ''' with ActiveP(X) true. For example, if only periods 2 and 5 are active, rows 0 and 1 map to
    ''' X=2 and X=5. ratButOk_Click reads the table back with the same counting, so both loops must
    ''' keep the same order.
    ''' </summary>
    Public Sub SetupRatModTable()
        With RatModTable.RowHeaders
            .Columns(0).Width = New GridLength(50)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        End With
        For X = 0 To 1
            RatModTable.Columns(X).HorizontalAlignment = HorizontalAlignment.Center
        Next
        ' Clearing first keeps repeated calls from adding rows on top of the previous ones.
        RatModTable.Rows.Clear()
        For X = 1 To Idf
            If ActiveP(X) Then RatModTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next
        With RatModTable
            .ColumnHeaders.Rows(0).Height = "40"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(1).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "Qtarget" & vbCr & "(" & UnitQ & ")"
            .ColumnHeaders(0, 1) = "SDF"
            .TopLeftCells(0, 0) = "Ret Pd" & vbCr & "(yrs)"
            .TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Center
            .TopLeftCells.Columns(0).HeaderFontFamily = New Media.FontFamily("Arial Bold")
            Y = 0
            For X = 1 To Idf
                If ActiveP(X) Then
                    Y += 1
                    .RowHeaders(Y - 1, 0) = GetReturnPeriod(X)
                    .Rows(Y - 1).Height = "24"
                End If
            Next
        End With
        Y = 0
        For X = 1 To Idf
            If ActiveP(X) Then
                Y += 1
                ' Stored values are clamped in the arrays themselves before display: a negative
                ' target flow becomes 0 and an SDF below 1 becomes 1.
                If MRQT(HNo, X) < 0 Then MRQT(HNo, X) = 0
                RatModTable(Y - 1, 0) = Format(MRQT(HNo, X), UnitFormat)
                If MRSDF(HNo, X) < 1 Then MRSDF(HNo, X) = 1
                RatModTable(Y - 1, 1) = Format(MRSDF(HNo, X), "0.00")
            End If
        Next

        ' The columns are auto-sized first. Column 0 is then given column 1's star width, so the
        ' two value columns split the remaining space equally, with column 1 never narrower than
        ' 20.
        RatModTable.AutoSizeColumns(0, RatModTable.Columns.Count - 1, 0)
        RatModTable.Columns(1).MinWidth = 20
        RatModTable.Columns(1).Width = New GridLength(1, GridUnitType.Star)
        RatModTable.Columns(0).Width = RatModTable.Columns(1).Width
        RatModTable.Marquee.StrokeThickness = 1
    End Sub

    ''' <summary>
    ''' Each of these GotFocus handlers calls SelectAll on an Object-typed sender, which relies on
    ''' late binding, so the text is selected whole for overtyping.
    ''' </summary>
    Private Sub scsda_GotFocus(sender As Object, e As RoutedEventArgs) Handles ScsDrainageArea.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub scscn_GotFocus(sender As Object, e As RoutedEventArgs) Handles ScsCurveNumber.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub scstc_GotFocus(sender As Object, e As RoutedEventArgs) Handles ScsTc.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub scshydname_GotFocus(sender As Object, e As RoutedEventArgs) Handles scshydname.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub scstcmethod_DropDownClosed(sender As Object, e As EventArgs) Handles scstcmethod.DropDownClosed

        ' The choice is made on the item's displayed text. "User" lets the Tc be typed directly,
        ' and any other method locks the box and enables the button that supplies Tc instead.
        Select Case CType(scstcmethod.SelectedItem, ComboBoxItem).Content.ToString

            Case "User"
                scsbuttc.IsEnabled = False
                ScsTc.IsEnabled = True
            Case Else
                scsbuttc.IsEnabled = True
                ScsTc.IsEnabled = False
        End Select
    End Sub

    ''' <summary>
    ''' Fills the Malcom panel from the same per-hydrograph arrays as the other panels. A prefix
    ''' outside 0–2 is reset to 0 in the array as well as on screen.
    ''' </summary>
    Private Sub SetupMalcomInput()
        malcomhydno.Content = HNo.ToString
        MalcomArLab.Content = "Runoff Area (" & UnitAcre & ") "
        Select Case HydNamePrefix(HNo)
            Case 0
                RadMalcomNone.IsChecked = True
            Case 1
                RadMalcomPre.IsChecked = True
            Case 2
                RadMalcomPost.IsChecked = True
            Case Else
                RadMalcomNone.IsChecked = True
                HydNamePrefix(HNo) = 0
        End Select
        ' In Visual Basic a string compared with Nothing is treated as empty, so both a null and
        ' an empty name show the "<name>" placeholder.
        If HydName(HNo) <> Nothing Then
            malcomhydname.Text = HydName(HNo)
        Else
            malcomhydname.Text = "<name>"
        End If

        malcomda.Text = Format(AR(HNo), "0.0##")
        malcomc.Text = Format(CN(HNo), "0.00")
        malcomda.IsEnabled = True
        malcomc.IsEnabled = True

        ' If any composite entry has both a positive area and a positive CN, the area and
        ' coefficient boxes are locked, leaving the stored AR and CN values shown but not
        ' editable.
        For X = 1 To MaxComposite
            If CompA(HNo, X) > 0 And CompCN(HNo, X) > 0 Then
                malcomda.IsEnabled = False
                malcomc.IsEnabled = False
            End If
        Next

        ' An empty method is treated the same as "User". Any unlisted method leaves the combo box
        ' and the enabled states as they were.
        Select Case TcMethod(HNo)
            Case "", "User"
                malcomtcmethod.SelectedIndex = 0
                malcombuttc.IsEnabled = False
                malcomtc.IsEnabled = True
            Case "TR55"
                malcomtcmethod.SelectedIndex = 1
                malcombuttc.IsEnabled = True
                malcomtc.IsEnabled = False
            Case Else

        End Select
        malcomtc.Text = Format(Tc(HNo), "0.0#")
        malcomcnum.Text = Format(MalcomCN(HNo), "0.00")

        malcomhydname.Focus()
    End Sub

    Private Sub malcomda_GotFocus(sender As Object, e As RoutedEventArgs) Handles malcomda.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub malcomc_GotFocus(sender As Object, e As RoutedEventArgs) Handles malcomc.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub malcomcnum_GotFocus(sender As Object, e As RoutedEventArgs) Handles malcomcnum.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub malcomtc_GotFocus(sender As Object, e As RoutedEventArgs) Handles malcomtc.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub malcomhydname_GotFocus(sender As Object, e As RoutedEventArgs) Handles malcomhydname.GotFocus
        sender.SelectAll()
    End Sub

    ''' <summary>
    ''' Uses the same rule as the SCS Tc method box, with the choice made on the item text.
    ''' </summary>
    Private Sub malcomtcmethod_DropDownClosed(sender As Object, e As EventArgs) Handles malcomtcmethod.DropDownClosed

        Select Case CType(malcomtcmethod.SelectedItem, ComboBoxItem).Content.ToString

            Case "User"
                malcombuttc.IsEnabled = False
                malcomtc.IsEnabled = True
            Case Else
                malcombuttc.IsEnabled = True
                malcomtc.IsEnabled = False
        End Select
    End Sub

    Private Sub ratButOk_Click(sender As Object, e As RoutedEventArgs) Handles ratButOk.Click
        ' This is only a warning: any time interval is still accepted and the calculation goes on.
        If Dur <> 1 Then
            Msg = "Rational method hydrographs should use a 1-minute Time Interval for maximum accuracy."
            Msg &= vbCr & vbCr & "Please reset the Time Interval to 1 minute for this project in Settings."
            MessageBox.Show(Msg, "Time Interval Warning", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If

        ' IsChecked is a nullable Boolean, and if no radio button is checked the stored prefix is
        ' left unchanged.
        If RadRatNone.IsChecked Then
            HydNamePrefix(HNo) = 0
        ElseIf RadRatPre.IsChecked Then
            HydNamePrefix(HNo) = 1
        ElseIf RadRatPost.IsChecked Then
            HydNamePrefix(HNo) = 2
        End If

        If rathydname.Text = "" Then
            MessageBox.Show("Please enter a name for this hydrograph", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            rathydname.Focus()
        Else
            HydName(HNo) = rathydname.Text
            ' Val reads only the leading number, so text such as "abc" gives 0 and is rejected
            ' here.
            If Val(ratda.Text) <= 0 Then
                MessageBox.Show("Runoff Area must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                ratda.Focus()
            Else
                AR(HNo) = CSng(Val(ratda.Text))
                ' The rational coefficient must lie in (0, 1] and is stored in the CN array, the
                ' same slot the SCS panel uses for curve numbers.
                If Val(RationalCoefficient.Text) <= 0 Or Val(RationalCoefficient.Text) > 1 Then
                    MessageBox.Show("Runoff Coefficient must be between 0 and 1", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    RationalCoefficient.Focus()
                Else
                    CN(HNo) = CSng(Val(RationalCoefficient.Text))
                    ' The Tc method is stored before Tc is checked, so that a rejected Tc can send
                    ' focus to the text box for "User" or to the Tc button otherwise.
                    TcMethod(HNo) = CType(rattcmethod.SelectedItem, ComboBoxItem).Content.ToString
                    If Val(rattc.Text) <= 0 Then
                        MessageBox.Show("Time of concentration must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        Select Case TcMethod(HNo)
                            Case "User"
                                rattc.Focus()
                            Case Else
                                ratbuttc.Focus()
                        End Select
                        Exit Sub
                    Else
                        ' Tc is snapped to the nearest multiple of the time interval. With Dur=5,
                        ' an entry of 12 gives 12/5=2.4, which CInt rounds to 2, so Tc becomes 10.
                        ' CInt rounds halves to even, so 12.5 also gives 10.
                        Tc(HNo) = CInt(Val(rattc.Text) / Dur) * Dur
                        ' Entries under half an interval round to 0, so with Dur=5 an entry of 2
                        ' becomes 5 here instead.
                        If Tc(HNo) = 0 Then Tc(HNo) = Dur
                        Select Case ratcalcmethod.SelectedIndex
                            Case 0  '*** Rational Method Hydrograph ***
                                HydType(HNo) = "Rational"
                                ' A limb factor that is non-positive or not numeric defaults to 1.
                                ALF(HNo) = CSng(Val(ratasclimb.Text))
                                If ALF(HNo) <= 0 Then ALF(HNo) = 1
                                RLF(HNo) = CSng(Val(ratreclimb.Text))
                                If RLF(HNo) <= 0 Then RLF(HNo) = 1
                                ' The ascending plus receding duration must fit in Pts-1 steps.
                                ' For example, ALF=1, RLF=2 and Tc=60 need 180, so Pts must be at
                                ' least 181.
                                If ((RLF(HNo) + ALF(HNo)) * Tc(HNo)) > Pts - 1 Then
                                    MessageBox.Show("Receding Limb Factor and/or Tc are too large", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                    ratreclimb.Focus()
                                    Exit Sub
                                End If
                            Case 1  '*** Modified Rational Method Hydrograph ***
                                HydType(HNo) = "Mod Rational"
                                ModRatRow = 0
                                Y = 0
                                For X = 1 To Idf
                                    If ActiveP(X) Then
                                        Y += 1
                                        ' Reads the grid back using the same active-period
                                        ' counting as SetupRatModTable, applying the same clamps
                                        ' to 0 and 1.
                                        MRQT(HNo, X) = CSng(Val(RatModTable(Y - 1, 0)))
                                        If MRQT(HNo, X) < 0 Then MRQT(HNo, X) = 0

                                        MRSDF(HNo, X) = CSng(Val(RatModTable(Y - 1, 1)))
                                        If MRSDF(HNo, X) < 1 Then MRSDF(HNo, X) = 1

                                        ' The storm duration factor is snapped so that Tc times
                                        ' SDF is a multiple of Dur, then stored back as a ratio.
                                        ' With Tc=10, Dur=5 and SDF=1.3: 13/5=2.6 rounds to 3,
                                        ' giving 15, and 15/10 gives SDF=1.5.
                                        MRSDF(HNo, X) = (CInt((Tc(HNo) * MRSDF(HNo, X)) / Dur) * Dur) / Tc(HNo)
                                    End If

                                Next
                        End Select


                        ' The bar is animated in steps of 0.2 through Dispatcher.Invoke at
                        ' Background priority, so the window repaints between steps. RangeBase
                        ' clamps Value to Maximum, so the loop ends once prog reaches 100. The bar
                        ' is visual only and is hidden before the computation starts.
                        RatBar.Visibility = Windows.Visibility.Visible
                        RatBar.Minimum = 0
                        RatBar.Maximum = 100
                        RatBar.Value = 0
                        Dim prog As Double = 0
                        Dim updateProgress As New UpdateProgressBarDelegate(AddressOf RatBar.SetValue)
                        Do While RatBar.Value <> RatBar.Maximum
                            prog += 0.2
                            Me.Dispatcher.Invoke(DispatcherPriority.Background, updateProgress, RangeBase.ValueProperty, prog)
                        Loop
                        RatBar.Visibility = Windows.Visibility.Hidden

                        ' For the modified method, BatchRun is set before PreModRat and tested
                        ' after it. ComputeModRatHyd runs only if BatchRun is still True, and the
                        ' flag is cleared afterward in either case.
                        Select Case HydType(HNo)
                            Case "Rational"
                                ComputeRatHyd()
                            Case "Mod Rational"
                                BatchRun = True
                                PreModRat()
                                If BatchRun Then ComputeModRatHyd()
                                BatchRun = False
                        End Select

                        '*** Center of Mass ***
                        CalcCenterOfMass(HNo)
                        ' Plan labels, tables, quick results and plots are refreshed in this
                        ' order, after the center of mass is computed.
                        DrawPlanLabels(HNo)
                        SetUpTableGrid()
                        UpdateQuickResultsGrid(HNo)

                        PlotHyd()
                        SetupChartList()

                        ' Finds the plan icon whose name ends in three digits equal to HNo (for
                        ' example "…007" for hydrograph 7) and swaps in its current image. Only
                        ' the first match is changed.
                        For Each rtb As Image In Me.Canvas1.Children.OfType(Of Image)
                            Dim strName As String = Convert.ToString(rtb.Name)
                            If Val(Right(strName, 3)) = HNo Then
                                rtb.Source = IconImage(HNo)
                                Exit For
                            End If
                        Next

                        INeedSaved.ProjectFile = True

                        ' Reloading the panel shows the stored values, including the snapped Tc.
                        SetupRatInput()
                    End If
                End If
            End If
        End If
    End Sub


#End Region

    '++++++++++++++++++++++++++++++++++++++++++++++
    '*** END RATIONAL HYDROGRAPH ***
    '++++++++++++++++++++++++++++++++++++++++++++++

    '++++++++++++++++++++++++++++++++++++++++++++++
    '*** BEGIN SCS HYDROGRAPH ***
    '++++++++++++++++++++++++++++++++++++++++++++++

#Region "SCS Type Hydrograph Module"

    ''' <summary>
    ''' Fills the SCS panel in the same way as the Malcom setup. The Tc methods User, Lag, Kirpich
    ''' and TR55 map to combo indices 0–3, and an empty method counts as "User".
    ''' </summary>
    Public Sub SetupSCSInput()
        scshydno.Content = HNo.ToString
        SCSArLab.Content = "Runoff Area (" & UnitAcre & ") "
        Select Case HydNamePrefix(HNo)
            Case 0
                RadSCSNone.IsChecked = True
            Case 1
                RadSCSPre.IsChecked = True
            Case 2
                RadSCSPost.IsChecked = True
            Case Else
                RadSCSNone.IsChecked = True
                HydNamePrefix(HNo) = 0
        End Select
        If HydName(HNo) <> Nothing Then
            scshydname.Text = HydName(HNo)
        Else
            scshydname.Text = "<name>"
        End If

        ScsDrainageArea.Text = Format(AR(HNo), "0.0##")
        ScsCurveNumber.Text = Format(CN(HNo), "0.00")
        ScsDrainageArea.IsEnabled = True
        ScsCurveNumber.IsEnabled = True

        For X = 1 To MaxComposite
            If CompA(HNo, X) > 0 And CompCN(HNo, X) > 0 Then
                ScsDrainageArea.IsEnabled = False
                ScsCurveNumber.IsEnabled = False
            End If
        Next

        Select Case TcMethod(HNo)
            Case "", "User"
                scstcmethod.SelectedIndex = 0
                scsbuttc.IsEnabled = False
                ScsTc.IsEnabled = True
            Case "Lag"
                scstcmethod.SelectedIndex = 1
                scsbuttc.IsEnabled = True
                ScsTc.IsEnabled = False
            Case "Kirpich"
                scstcmethod.SelectedIndex = 2
                scsbuttc.IsEnabled = True
                ScsTc.IsEnabled = False
            Case "TR55"
                scstcmethod.SelectedIndex = 3
                scsbuttc.IsEnabled = True
                ScsTc.IsEnabled = False
        End Select

        ScsTc.Text = Format(Tc(HNo), "0.0#")
        scshydname.Focus()
    End Sub

    Private Sub scsButOk_Click(sender As Object, e As RoutedEventArgs) Handles scsButOk.Click
        If RadSCSNone.IsChecked Then
            HydNamePrefix(HNo) = 0
        ElseIf RadSCSPre.IsChecked Then
            HydNamePrefix(HNo) = 1
        ElseIf RadSCSPost.IsChecked Then
            HydNamePrefix(HNo) = 2
        End If

        If scshydname.Text = "" Then
            MessageBox.Show("Please enter a name for this hydrograph", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            scshydname.Focus()
        Else
            HydName(HNo) = scshydname.Text
            If Val(ScsDrainageArea.Text) <= 0 Then
                MessageBox.Show("Runoff Area must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                ScsDrainageArea.Focus()
            Else
                AR(HNo) = CSng(Val(ScsDrainageArea.Text))
                ' The curve number must lie in (0, 100] and shares the CN array with the rational
                ' coefficient.
                If Val(ScsCurveNumber.Text) <= 0 Or Val(ScsCurveNumber.Text) > 100 Then
                    MessageBox.Show("Curve Number must be between 0 and 100", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    ScsCurveNumber.Focus()
                Else
                    CN(HNo) = CSng(Val(ScsCurveNumber.Text))
                    TcMethod(HNo) = CType(scstcmethod.SelectedItem, ComboBoxItem).Content.ToString
                    ' TPU is reset to 0 before every SCS computation.
                    TPU = 0
                    Select Case TcMethod(HNo)
                        Case "User", "TR55"
                            'okay
                        Case "Lag", "Kirpich"
                            ' Lag and Kirpich need a stored basin slope and hydraulic length
                            ' greater than 0. Neither has a box on this panel, so focus goes to
                            ' the Tc box.
                            If BS(HNo) <= 0 Then
                                MessageBox.Show("Basin Slope must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                ScsTc.Focus()
                                Exit Sub
                            End If
                            If Hyl(HNo) <= 0 Then
                                MessageBox.Show("Hydraulic Length must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                ScsTc.Focus()
                                Exit Sub
                            End If
                        Case Else
                    End Select
                    ' Unlike the rational panel, Tc is stored as entered and not snapped to a
                    ' multiple of Dur.
                    Tc(HNo) = CSng(Val(ScsTc.Text))
                    If Val(ScsTc.Text) <= 0 Then
                        MessageBox.Show("Time of concentration must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        ScsTc.Focus()
                        Exit Sub
                    End If

                    '*** Shape Factor (Projects previously made in Beta.3 or before lack
                    '*** a Shape Factor value, because it wasn't being saved prior to Beta.3
                    If ShapeFactor <= 0 Or ShapeFactor > 1000 Then
                        ' A shape factor outside (0, 1000] is replaced with 484.
                        ShapeFactor = 484.0!
                    End If

                    '*** get storm index - they have to pick a storm in the dropdown
                    StormIndex = 0
                    ' The first active storm in index order is used. If none is active, StormIndex
                    ' stays 0 and nothing is computed.
                    For x = 1 To NoStorms
                        If ActiveStorm(x) Then
                            StormIndex = x
                            Exit For
                        End If
                    Next
                    If StormIndex = 0 Then
                        MessageBox.Show("There are no activated storms.", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Sub
                    End If

                    '*** Compute the SCS Hydrograph here ***
                    SCSBar.Visibility = Windows.Visibility.Visible
                    ' Uses the same visual-only progress animation as the rational panel,
                    ' finishing before ComputeSCSHyd runs.
                    SCSBar.Minimum = 0
                    SCSBar.Maximum = 100
                    SCSBar.Value = 0
                    Dim prog As Double = 0
                    Dim updateProgress As New UpdateProgressBarDelegate(AddressOf SCSBar.SetValue)
                    Do While SCSBar.Value <> SCSBar.Maximum
                        prog += 0.2
                        Me.Dispatcher.Invoke(DispatcherPriority.Background, updateProgress, RangeBase.ValueProperty, prog)
                    Loop
                    SCSBar.Visibility = Windows.Visibility.Hidden

                    '*** Compute the Hydrograph ***
                    ComputeSCSHyd()
                    ' Runs the same refresh sequence as the rational OK handler.
                    CalcCenterOfMass(HNo)
                    DrawPlanLabels(HNo)
                    SetUpTableGrid()
                    UpdateQuickResultsGrid(HNo)
                    PlotHyd()
                    SetupChartList()

                    INeedSaved.ProjectFile = True

                    '*** refresh the SCS input ***
                    SetupSCSInput()

                End If
            End If
        End If
    End Sub

#End Region

    '++++++++++++++++++++++++++++++++++++++++++++++
    '*** END SCS HYDROGRAPH ***
    '++++++++++++++++++++++++++++++++++++++++++++++

End Class
