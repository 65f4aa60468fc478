' Builds and checks the input panels for three kinds of hydrograph on the main window: an SCS
' panel, a rational panel with an optional Mod Rational table, and a junction panel that combines
' earlier hydrographs. Each Setup method copies the values stored for the current index HNo from
' shared arrays into the controls. Each OK handler reads the controls back, shows a message box
' and stops at the first bad entry, and otherwise writes the arrays. It then fills a progress bar,
' runs the matching compute routine, refreshes the plan, table and plot, marks the project as
' needing a save, and calls its own Setup method again so the panel redisplays what was stored.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Fills RatModTable with one row per active entry X in 1..Idf, holding MRQT and MRSDF for the
    ''' current HNo; ratButOk_Click reads the same cells back in the same row order.
    ''' </summary>
    Public Sub SetupRatModTable()
        With RatModTable
            With .RowHeaders
                .Columns(0).Width = New GridLength(45)
                CType(.Columns(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = HorizontalAlignment.Right
            End With
            For X = 0 To 1
                .Columns(X).Width = New GridLength(50)
                CType(.Columns(X), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = HorizontalAlignment.Center
            Next
            .Rows.Clear()
            ' Rows are compacted: if only X=2 and X=4 are active, the grid gets two rows, indexes
            ' 0 and 1, and every later loop must skip inactive X the same way to stay aligned.
            For X = 1 To Idf
                If ActiveP(X) = True Then
                    .Rows.Add(New C1.WPF.FlexGrid.Row)
                End If
            Next X
            With .ColumnHeaders
                .Rows(0).Height = "35"
                CType(.Rows(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = HorizontalAlignment.Center
                CType(RatModTable.Columns(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = HorizontalAlignment.Center
                CType(RatModTable.Columns(1), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = HorizontalAlignment.Center
                ' vbCr splits the header into two lines, which is why the header row height is
                ' raised to 35.
                .[Item](0, 0) = "Qtarget" & vbCr & "(" & UnitQ & ")"
                .[Item](0, 1) = "SDF"
            End With
            Y = 0
            For X = 1 To Idf
                If ActiveP(X) = True Then
                    Y += 1
                    ' Y-1 is the compacted row index, so the row label names the return period of
                    ' the X it shows rather than the row position.
                    .RowHeaders.[Item](Y - 1, 0) = GetReturnPeriod(X) & "-yr"
                    .Rows(Y - 1).Height = "24"
                End If
            Next X
            Y = 0
            For X = 1 To Idf
                If ActiveP(X) = True Then
                    Y += 1
                    ' Out-of-range values are written back into the arrays, not just displayed:
                    ' MRQT is floored at 0 and MRSDF at 1.
                    If MRQT(HNo, X) < 0 Then MRQT(HNo, X) = 0
                    RatModTable.Item(Y - 1, 0) = Format(MRQT(HNo, X), UnitFormat)
                    If MRSDF(HNo, X) < 1 Then MRSDF(HNo, X) = 1
                    RatModTable.Item(Y - 1, 1) = Format(MRSDF(HNo, X), "0.00")
                End If
            Next X
        End With
        ' Auto-sizing runs first, then both data columns are switched to equal star widths so they
        ' split the remaining width evenly; column 0 copies column 1's GridLength.
        RatModTable.AutoSizeColumns(0, RatModTable.Columns.Count - 1, 0)

        RatModTable.Columns(1).MinWidth = 20
        RatModTable.Columns(1).Width = New GridLength(1, GridUnitType.Star)
        RatModTable.Columns(0).Width = RatModTable.Columns(1).Width

    End Sub

    Public Sub SetupSCSInput()
        scshydno.Content = HNo.ToString
        SCSArLab.Content = "Runoff Area (" & UnitAcre & ") "
        ' In Visual Basic a string compared with Nothing is treated as an empty string, so this is
        ' the same test as <> "" used in the other Setup methods.
        If HydName(HNo) <> Nothing Then
            scshydname.Text = HydName(HNo)
        Else
            scshydname.Text = "<name>"
        End If
        ScsDrainageArea.Text = Format(AR(HNo), UnitFormat)
        ScsCurveNumber.Text = Format(CN(HNo), "0")
        ScsDrainageArea.IsEnabled = True
        ScsCurveNumber.IsEnabled = True
        'check for composites
        For X = 1 To MaxComposite
            If CompA(HNo, X) > 0 And CompCN(HNo, X) > 0 Then
                ScsDrainageArea.IsEnabled = False
                ScsCurveNumber.IsEnabled = False
            End If
        Next X
        ' The case strings must match the combo item texts, because scsButOk_Click stores the
        ' selected item's text into TcMethod; an empty method is shown as "User".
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

    ''' <summary>
    ''' Each GotFocus handler selects the whole text so typing replaces the old value; SelectAll is
    ''' called late-bound on the Object sender.
    ''' </summary>
    Private Sub scsda_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ScsDrainageArea.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub scscn_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ScsCurveNumber.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub scstc_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ScsTc.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub scshydname_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles scshydname.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub scstcmethod_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles scstcmethod.DropDownClosed
        ' Only "User" allows typing into the Tc box; every other method disables the box and
        ' enables the calculation button.
        Select Case CType(scstcmethod.SelectedItem, ComboBoxItem).Content.ToString
            Case "User"
                scsbuttc.IsEnabled = False
                ScsTc.IsEnabled = True
            Case Else
                scsbuttc.IsEnabled = True
                ScsTc.IsEnabled = False
        End Select

    End Sub

    Private Sub scsButOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles scsButOk.Click
        If scshydname.Text = "" Then
            MessageBox.Show("Please enter a name for this hydrograph", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            scshydname.Focus()
            Exit Sub
        Else
            HydName(HNo) = scshydname.Text
        End If
        ' Val returns 0 for text with no leading number, so empty or non-numeric input fails the >
        ' 0 test.
        If Val(ScsDrainageArea.Text) <= 0 Then
            MessageBox.Show("Runoff Area must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            ScsDrainageArea.Focus()
            Exit Sub
        Else
            AR(HNo) = Val(ScsDrainageArea.Text)
        End If
        ' The accepted range is greater than 0 up to and including 100.
        If Val(ScsCurveNumber.Text) <= 0 Or Val(ScsCurveNumber.Text) > 100 Then
            MessageBox.Show("Curve Number must be between 0 and 100", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            ScsCurveNumber.Focus()
            Exit Sub
        Else
            CN(HNo) = Val(ScsCurveNumber.Text)
        End If
        TcMethod(HNo) = CType(scstcmethod.SelectedItem, ComboBoxItem).Content.ToString
        'Tc
        TPU = 0
        ' "User" and "TR55" need no extra checks here; "Lag" and "Kirpich" require the stored BS
        ' and Hyl values for this HNo to be positive, since they are not entered on this panel.
        Select Case TcMethod(HNo)
            Case "User"

            Case "TR55"

            Case "Lag", "Kirpich"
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
        End Select

        ' Tc is assigned before its check, so a non-positive entry is kept in Tc(HNo) even when
        ' the click then stops.
        Tc(HNo) = Val(ScsTc.Text)
        If Val(ScsTc.Text) <= 0 Then
            MessageBox.Show("Time of concentration must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            ScsTc.Focus()
            Exit Sub

        End If
        ' Any ShapeFactor outside (0, 1000] is replaced with 484 before the computation.
        If ShapeFactor <= 0 Or ShapeFactor > 1000 Then
            ShapeFactor = 484
        End If
        'look for the first active storm
        StormIndex = 0
        ' StormIndex ends as the lowest active storm number, or stays 0 when none is active, which
        ' aborts the run.
        For X = 1 To NoStorms
            If ActiveStorm(X) = True Then
                StormIndex = X
                Exit For
            End If
        Next
        If StormIndex = 0 Then
            MessageBox.Show("There are no activated storms.", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End If
        SCSBar.Visibility = Windows.Visibility.Visible
        SCSBar.Minimum = 0
        SCSBar.Maximum = 100
        SCSBar.Value = 0
        Dim HydProgress As Double = 0
        Dim Hydupdater As UpdateProgressBarDelegate = New UpdateProgressBarDelegate(AddressOf SCSBar.SetValue)
        ' RangeBase coerces Value to Maximum, so the loop ends once HydProgress passes 100, about
        ' 1000 steps of 0.1; each Invoke at Background priority waits until pending
        ' higher-priority work such as rendering has run, letting the bar visibly advance.
        While SCSBar.Value <> SCSBar.Maximum
            HydProgress += 0.1
            Me.Dispatcher.Invoke(Hydupdater, Windows.Threading.DispatcherPriority.Background, New Object() {Primitives.RangeBase.ValueProperty, HydProgress})
        End While
        SCSBar.Visibility = Windows.Visibility.Hidden
        ' The computation runs only after the bar has filled and been hidden; the refresh calls
        ' follow it, and SetupSCSInput redisplays the stored values.
        ComputeSCSHyd()
        CalcCenterOfMass(HNo)
        DrawPlanLabels(HNo)
        SetUpTableGrid()
        PlotHyd()

        SetupChartList()
        INeedSaved.ProjectFile = True
        SetupSCSInput()


    End Sub

    Private Sub ratButOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ratButOk.Click

        If rathydname.Text = "" Then
            MessageBox.Show("Please enter a name for this hydrograph", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            rathydname.Focus()
            Exit Sub
        Else
            HydName(HNo) = rathydname.Text
        End If
        If Val(ratda.Text) <= 0 Then
            MessageBox.Show("Runoff Area must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            ratda.Focus()
            Exit Sub
        Else
            AR(HNo) = Val(ratda.Text)
        End If
        If Val(RationalRunoffCoefficient.Text) <= 0 Or Val(RationalRunoffCoefficient.Text) > 1 Then
            MessageBox.Show("Runoff Coefficient must be between 0 and 1", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            RationalRunoffCoefficient.Focus()
            Exit Sub
        Else
            ' The runoff coefficient is stored in the same CN array the SCS panel uses, so its
            ' accepted range here is (0, 1].
            CN(HNo) = Val(RationalRunoffCoefficient.Text)
        End If
        TcMethod(HNo) = CType(rattcmethod.SelectedItem, ComboBoxItem).Content.ToString
        If Val(rattc.Text) <= 0 Then
            MessageBox.Show("Time of concentration must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            If TcMethod(HNo) = "User" Then
                rattc.Focus()
            Else
                ratbuttc.Focus()
            End If
            Exit Sub

        End If
        ' Tc is rounded to a whole number of Dur steps with banker's rounding in CInt: with Dur =
        ' 5, an entry of 17 gives 3.4, then 3, then Tc = 15, and 12.5 gives 2.5, then 2, then 10.
        Tc(HNo) = CInt(Val(rattc.Text) / Dur) * Dur
        ' A Tc below half a step rounds to 0 and is raised to one full Dur, for example 2 with Dur
        ' = 5 gives 5.
        If Tc(HNo) = 0 Then Tc(HNo) = Dur

        'Calc and check peak rate factor values and rainfall depths
        'get peak rate factors
        Select Case ratcalcmethod.SelectedIndex
            Case 0
                HydType(HNo) = "Rational"
                ALF(HNo) = Val(ratasclimb.Text)
                If ALF(HNo) <= 0 Then ALF(HNo) = 1
                RLF(HNo) = Val(ratreclimb.Text)
                If RLF(HNo) <= 0 Then RLF(HNo) = 1
                ' The rising and receding factors times Tc must fit within Pts - 1; with ALF = 1,
                ' RLF = 2 and Tc = 15 the product 45 is compared against Pts - 1.
                If (RLF(HNo) + ALF(HNo)) * Tc(HNo) > Pts - 1 Then
                    MessageBox.Show("Receding Limb Factor and/or Tc are too large", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    ratreclimb.Focus()
                    Exit Sub
                End If

            Case 1
                HydType(HNo) = "Mod Rational"
                Y = 0
                ' Rows are read back using the same compacted Y-1 index that SetupRatModTable used
                ' to write them, so the active set must not change in between.
                For X = 1 To Idf
                    If ActiveP(X) = True Then
                        Y += 1
                        MRQT(HNo, X) = Val(RatModTable.Item(Y - 1, 0))
                        If MRQT(HNo, X) < 0 Then MRQT(HNo, X) = 0
                        MRSDF(HNo, X) = Val(RatModTable.Item(Y - 1, 1))
                        If MRSDF(HNo, X) < 1 Then MRSDF(HNo, X) = 1
                        ' MRSDF is adjusted so Tc times MRSDF is a whole number of Dur steps: Tc =
                        ' 15, Dur = 5 and MRSDF = 1.6 give 24/5 = 4.8, rounded to 5, then 25/15 ≈
                        ' 1.667.
                        MRSDF(HNo, X) = CInt(Tc(HNo) * MRSDF(HNo, X) / Dur) * Dur / Tc(HNo)
                    End If
                Next X
        End Select

        RatBar.Visibility = Windows.Visibility.Visible
        RatBar.Minimum = 0
        RatBar.Maximum = 100
        RatBar.Value = 0
        Dim HydProgress As Double = 0
        Dim Hydupdater As UpdateProgressBarDelegate = New UpdateProgressBarDelegate(AddressOf RatBar.SetValue)
        While RatBar.Value <> RatBar.Maximum
            ' The step is 0.2 here, so the bar fills in about 500 steps instead of 1000.
            HydProgress += 0.2
            Me.Dispatcher.Invoke(Hydupdater, Windows.Threading.DispatcherPriority.Background, New Object() {Primitives.RangeBase.ValueProperty, HydProgress})
        End While
        RatBar.Visibility = Windows.Visibility.Hidden

        Select Case HydType(HNo)
            Case "Rational"
                ComputeRatHyd()
            Case "Mod Rational"
                ' For Mod Rational, PreModRat runs before ComputeModRatHyd.
                PreModRat()
                ComputeModRatHyd()
        End Select
        CalcCenterOfMass(HNo)
        DrawPlanLabels(HNo)
        SetUpTableGrid()
        PlotHyd()

        SetupChartList()

        Dim img As Image
        ' The canvas image whose name ends in three characters that Val reads as HNo gets the icon
        ' for this hydrograph; only the first match is updated.
        For Each img In Canvas1.Children.OfType(Of Image)
            Dim name As String = Convert.ToString(img.Name)
            If Val(Right(name, 3)) = HNo Then
                img.Source = IconImage(HNo)
                Exit For
            End If
        Next img

        INeedSaved.ProjectFile = True
        SetupRatInput()

    End Sub

    Public Sub SetupRatInput()
        rathydno.Content = HNo.ToString
        If HydName(HNo) <> "" Then
            rathydname.Text = HydName(HNo)
        Else
            rathydname.Text = "<name>"
        End If
        RatArLab.Content = "Runoff Area (" & UnitAcre & ") "
        ratda.Text = Format(AR(HNo), UnitFormat)
        RationalRunoffCoefficient.Text = Format(CN(HNo), "0.00")
        ratda.IsEnabled = True
        RationalRunoffCoefficient.IsEnabled = True
        'check for composites
        For X = 1 To MaxComposite
            If CompA(HNo, X) > 0 And CompCN(HNo, X) > 0 Then
                ratda.IsEnabled = False
                RationalRunoffCoefficient.IsEnabled = False
            End If
        Next X
        ' This panel offers only "User" and "TR55"; any other stored method leaves the combo
        ' selection unchanged.
        Select Case TcMethod(HNo)
            Case "", "User"
                rattcmethod.SelectedIndex = 0
                ratbuttc.IsEnabled = False
                rattc.IsEnabled = True

            Case "TR55"
                rattcmethod.SelectedIndex = 1
                ratbuttc.IsEnabled = True
                rattc.IsEnabled = False
        End Select
        ' Tc is shown with no decimals, since ratButOk_Click stores it as a whole multiple of Dur.
        rattc.Text = Format(Tc(HNo), "0")
        Select Case HydType(HNo)
            Case "Rational"
                ' The OK button and progress bar move to rows 11 and 13 here, and to rows 16 and
                ' 18 in Mod Rational, so they sit below the table when it is visible.
                Grid.SetRow(ratButOk, 11)
                Grid.SetRow(RatBar, 13)
                ratreclimb.IsEnabled = True
                ratasclimb.IsEnabled = True
                RatTableBorder.Visibility = Windows.Visibility.Hidden
                ratcalcmethod.SelectedIndex = 0
                If ALF(HNo) <= 0 Then ALF(HNo) = 1
                ratasclimb.Text = Format(ALF(HNo), UnitFormat)
                xTc1.Visibility = Windows.Visibility.Visible
                If RLF(HNo) <= 0 Then RLF(HNo) = 1
                ratreclimb.Text = Format(RLF(HNo), UnitFormat)
                xTc2.Visibility = Windows.Visibility.Visible
            Case "Mod Rational"
                Grid.SetRow(ratButOk, 16)
                Grid.SetRow(RatBar, 18)
                ratreclimb.IsEnabled = False
                ratasclimb.IsEnabled = False
                xTc1.Visibility = Windows.Visibility.Hidden
                xTc2.Visibility = Windows.Visibility.Hidden
                SetupRatModTable()

                RatTableBorder.Visibility = Windows.Visibility.Visible
                SetupRatModTable()
                ratcalcmethod.SelectedIndex = 1

        End Select
        rathydname.Focus()
    End Sub

    Public Sub SetupJunctInput()
        juncthydno.Content = HNo.ToString
        If HydName(HNo) <> "" Then
            Juncthydname.Text = HydName(HNo)
        Else
            Juncthydname.Text = "<name>"
        End If
        JunctList.Items.Clear()
        Dim typ As String = ""
        ' Only hydrographs numbered below HNo are listed, so a junction can combine only
        ' lower-numbered ones.
        For X = 1 To HNo - 1
            ' An empty or "<name>" name is replaced by the hydrograph type in the list text.
            If HydName(X) = "" Or HydName(X) = "<name>" Then
                typ = HydType(X)
            Else
                typ = HydName(X)
            End If
            JunctList.Items.Add(Format(X, "00") & " - " & typ)
            ' Items already marked in ComboSel are preselected by adding the identical formatted
            ' string, so it must match the text added to Items on the previous line.
            If ComboSel(HNo, X) = True Then JunctList.SelectedItems.Add(Format(X, "00") & " - " & typ)
        Next X
        Juncthydname.Focus()
    End Sub

    Private Sub junctButOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles junctButOk.Click
        If Juncthydname.Text = "" Then
            MessageBox.Show("Please enter a name for this hydrograph", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            Juncthydname.Focus()
            Exit Sub
        Else
            HydName(HNo) = Juncthydname.Text
        End If

        ' All ComboSel flags for this HNo up to MaxHyd are cleared before the current list
        ' selection is written back.
        For X = 1 To MaxHyd
            ComboSel(HNo, X) = False
        Next X

        Dim n As String
        Y = 0
        For X = 0 To JunctList.SelectedItems.Count - 1
            n = JunctList.SelectedItems(X).ToString
            ' Each item text starts with the two-digit number and a space, so Val of its first
            ' three characters gives the hydrograph number, for example "07 - Rational" gives 7;
            ' selections beyond MaxSelections are ignored.
            If Val(Microsoft.VisualBasic.Strings.Left(n, 3)) < HNo And Y < MaxSelections Then
                ComboSel(HNo, Val(Microsoft.VisualBasic.Strings.Left(n, 3))) = True
                Y += 1
            End If

        Next X
        ' Y counts only the selections accepted above, so at least two of them are needed before
        ' combining.
        If Y < 2 Then
            MessageBox.Show("Must have at least two existing inflow hydrographs selected.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
            Exit Sub
        End If

        JunctBar.Visibility = Windows.Visibility.Visible
        JunctBar.Minimum = 0
        JunctBar.Maximum = 100
        JunctBar.Value = 0
        Dim HydProgress As Double = 0
        Dim Hydupdater As UpdateProgressBarDelegate = New UpdateProgressBarDelegate(AddressOf JunctBar.SetValue)
        While JunctBar.Value <> JunctBar.Maximum
            HydProgress += 0.1
            Me.Dispatcher.Invoke(Hydupdater, Windows.Threading.DispatcherPriority.Background, New Object() {Primitives.RangeBase.ValueProperty, HydProgress})
        End While
        JunctBar.Visibility = Windows.Visibility.Hidden

        AddHydrographs()
        CalcCenterOfMass(HNo)
        DrawConnections()
        DrawPlanLabels(HNo)
        SetUpTableGrid()
        PlotHyd()

        SetupChartList()
        INeedSaved.ProjectFile = True
        SetupJunctInput()

    End Sub

End Class
