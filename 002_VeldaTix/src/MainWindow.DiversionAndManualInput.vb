' Handles the reach section form, the diversion form and the manual hydrograph form of the main
' window. Reach section type and routing method only toggle which inputs can be edited. The
' diversion OK handler validates input, writes the same settings into the pair of hydrograph slots
' HnoTemp and HnoTemp + 1, calls ComputeDivert, then redraws the plan, tables and charts. Manual
' input shows the Hyd ordinates of hydrograph HNo for return period MIndex in a two-column grid;
' its OK handler reads the grid back into Hyd and recomputes volume, peak and peak time. Both OK
' handlers end by calling their form's setup method, so the form reloads from the stored arrays.
Imports System.Windows.Threading
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Partial Public Class MainWindow
    Inherits Window


    ''' <summary>
    ''' Section type sets the geometry inputs first. An empty choice is handled the same as
    ''' Trapezoidal.
    ''' </summary>
    Private Sub ReachSecType_DropDownClosed(sender As Object, e As EventArgs) Handles ReachSecType.DropDownClosed
        Select Case ReachSecType.Text
            Case "", "Trapezoidal"
                reachcx.IsEnabled = False
                reachcm.IsEnabled = False
                reachSSl.IsEnabled = True
                reachMxD.IsEnabled = True
                reachSl.IsEnabled = True
                reachn.IsEnabled = True
                reachBWid.IsEnabled = True
                bottomwidth.Content = "Bottom Width (" & UnitFeet & ") "
            Case "Rectangular"
                reachcx.IsEnabled = False
                reachcm.IsEnabled = False
                reachSSl.Text = "0.00"
                reachSSl.IsEnabled = False
                reachMxD.IsEnabled = True
                reachSl.IsEnabled = True
                reachn.IsEnabled = True
                reachBWid.IsEnabled = True
                bottomwidth.Content = "Bottom Width (" & UnitFeet & ") "
            Case "Triangular"
                reachcx.IsEnabled = False
                reachcm.IsEnabled = False
                reachSSl.IsEnabled = True
                reachMxD.IsEnabled = False
                reachSl.IsEnabled = True
                reachn.IsEnabled = True
                reachBWid.IsEnabled = False
                bottomwidth.Content = "Bottom Width (" & UnitFeet & ") "
            Case "Circular"
                reachcx.IsEnabled = False
                reachcm.IsEnabled = False
                ' Circular clears and locks reachSSl and reachMxD, and the width label is renamed
                ' so that reachBWid holds the pipe diameter.
                reachSSl.Text = ""
                reachSSl.IsEnabled = False
                reachMxD.Text = ""
                reachMxD.IsEnabled = False
                reachSl.IsEnabled = True
                reachn.IsEnabled = True
                reachBWid.IsEnabled = True
                bottomwidth.Content = "Pipe Dia. (" & UnitFeet & ") "
            ' Known x/m enables only reachcx and reachcm here, though the routing method check
            ' below can still change them.
            Case "Known x/m"
                reachcx.IsEnabled = True
                reachcm.IsEnabled = True
                reachSl.IsEnabled = False
                reachn.IsEnabled = False
                reachBWid.IsEnabled = False
                reachSSl.IsEnabled = False
                reachMxD.IsEnabled = False
                bottomwidth.Content = "Bottom Width (" & UnitFeet & ") "
        End Select

        ' Runs after the section-type switch, so the routing method has the last word on reachcx,
        ' reachcm and reachMxD. For example, Triangular under Modified Att-Kin ends with reachMxD
        ' enabled. Any other method text leaves the section-type settings as they are.
        Select Case ReachRouteMethod.Text
            Case "Modified Att-Kin"
                reachcx.IsEnabled = True
                reachcm.IsEnabled = True
                reachMxD.IsEnabled = True
            Case "Muskingum-Cunge"
                reachcx.IsEnabled = False
                reachcm.IsEnabled = False
                reachMxD.IsEnabled = False
        End Select
    End Sub

    ''' <summary>
    ''' Each option passes its method code to DiversionOptions. The codes match the DivertMethod
    ''' values stored on OK: 1 CQ, 2 FR, 3 FF, 4 PS.
    ''' </summary>
    Private Sub divertOptCQ_Checked(sender As Object, e As RoutedEventArgs) Handles divertOptCQ.Checked
        DiversionOptions(1)
    End Sub

    Private Sub divertOptFF_Checked(sender As Object, e As RoutedEventArgs) Handles divertOptFF.Checked
        DiversionOptions(3)
    End Sub

    Private Sub divertOptFR_Checked(sender As Object, e As RoutedEventArgs) Handles divertOptFR.Checked
        ' The IsLoaded check skips any Checked event raised before this button has finished
        ' loading.
        If divertOptFR.IsLoaded Then DiversionOptions(2)
    End Sub

    Private Sub divertOptPS_Checked(sender As Object, e As RoutedEventArgs) Handles divertOptPS.Checked
        DiversionOptions(4)
    End Sub

    Private Sub divert1hydname_GotFocus(sender As Object, e As RoutedEventArgs) Handles divert1hydname.GotFocus
        ' sender is late bound, so SelectAll is resolved at run time on the focused box. Selecting
        ' all lets typing replace the old value.
        sender.SelectAll()
    End Sub

    Private Sub divert2hydname_GotFocus(sender As Object, e As RoutedEventArgs) Handles divert2hydname.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub divertCQ_GotFocus(sender As Object, e As RoutedEventArgs) Handles divertCQ.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub divertFF_GotFocus(sender As Object, e As RoutedEventArgs) Handles divertFF.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub divertFR_GotFocus(sender As Object, e As RoutedEventArgs) Handles divertFR.GotFocus
        sender.SelectAll()
    End Sub

    ''' <summary>
    ''' Both diversion hydrographs share one inflow and one parameter set. Nothing is computed until
    ''' every check passes, and each failed check shows a message, focuses the offending input and
    ''' returns.
    ''' </summary>
    Private Sub divertButOk_Click(sender As Object, e As RoutedEventArgs) Handles divertButOk.Click
        Dim MaxInflowVol As Double
        Dim PType As Integer
        Dim UsePpd As Integer
        Dim CD As Double
        If divert1hydname.Text = "" Then
            MessageBox.Show("Please enter a name for Diversion-1 hydrograph", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            divert1hydname.Focus()
            Return
        End If

        ' Both slots of the pair always get the same name prefix.
        If RadDivNone.IsChecked Then
            HydNamePrefix(HnoTemp) = 0
            HydNamePrefix(HnoTemp + 1) = 0
        ElseIf RadDivPre.IsChecked Then
            HydNamePrefix(HnoTemp) = 1
            HydNamePrefix(HnoTemp + 1) = 1
        ElseIf RadDivPost.IsChecked Then
            HydNamePrefix(HnoTemp) = 2
            HydNamePrefix(HnoTemp + 1) = 2
        End If
        HydName(HnoTemp) = divert1hydname.Text
        If divert2hydname.Text = "" Then
            MessageBox.Show("Please enter a name for Diversion-2 hydrograph", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            divert2hydname.Focus()
            Return
        End If
        HydName(HnoTemp + 1) = divert2hydname.Text
        ' The combo index is zero based and hydrograph numbers are one based, so index 0 selects
        ' hydrograph 1.
        InflowA(HnoTemp) = DivertInflowHyd.SelectedIndex + 1
        InflowA(HnoTemp + 1) = DivertInflowHyd.SelectedIndex + 1

        ' UsePpd stays 0 unless the inflow is a pond route. In that case the pond number comes
        ' from LowerRn when PondConnect is set, otherwise from Rn. The structure checks below use
        ' it.
        UsePpd = 0
        If HydType(InflowA(HnoTemp)) = "Pond Route" Then
            If PondConnect(InflowA(HnoTemp)) Then UsePpd = LowerRn(InflowA(HnoTemp)) Else UsePpd = Rn(InflowA(HnoTemp))
        End If

        If divertOptCQ.IsChecked Then
            DivertMethod(HnoTemp) = 1
            DivertMethod(HnoTemp + 1) = 1
        ElseIf divertOptFR.IsChecked Then
            DivertMethod(HnoTemp) = 2
            DivertMethod(HnoTemp + 1) = 2
        ElseIf divertOptFF.IsChecked Then
            DivertMethod(HnoTemp) = 3
            DivertMethod(HnoTemp + 1) = 3
            ' The fixed volume must be strictly below the inflow volume of every active return
            ' period. Periods are scanned from Idf down, so the message quotes the
            ' highest-numbered active period that fails.
            For X = Idf To 1 Step -1
                If ActiveP(X) And Val(divertFF.Text) >= Vol(InflowA(HnoTemp), X) Then
                    Msg = "Volume cannot exceed inflow volume of " & Format(Vol(InflowA(HnoTemp), X), FormatVol(Vol(InflowA(HnoTemp), X))) & " " & UnitVol
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    divertFF.Focus()
                    Return
                End If
            Next
        ElseIf divertOptPS.IsChecked Then
            DivertMethod(HnoTemp) = 4
            DivertMethod(HnoTemp + 1) = 4
        Else
            DivertMethod(HnoTemp) = 2
            DivertMethod(HnoTemp + 1) = 2
        End If
        ' All four parameters are stored in both slots, whatever method was chosen.
        DivertQ(HnoTemp) = Val(divertCQ.Text)
        DivertRatio(HnoTemp) = Val(divertFR.Text)
        DivertVol(HnoTemp) = Val(divertFF.Text)
        DivertStruct(HnoTemp) = divertPS.SelectedIndex
        DivertQ(HnoTemp + 1) = Val(divertCQ.Text)
        DivertRatio(HnoTemp + 1) = Val(divertFR.Text)
        DivertVol(HnoTemp + 1) = Val(divertFF.Text)
        DivertStruct(HnoTemp + 1) = divertPS.SelectedIndex

        ' PType is the zero-based structure index from divertPS. Index 8 needs no check, and
        ' indices 0, 1 or above 10 match no case and pass unchecked.
        PType = DivertStruct(HnoTemp)
        If DivertMethod(HnoTemp) = 4 Then
            Select Case PType
                Case 2 To 4
                    If CSM(PType, UsePpd) Then
                        Msg = "Cannot divert multi-stage structures. Use Culvert."
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        divertPS.Focus()
                        Return
                    End If
                ' Indices 5 to 7 shift down by 3 before the WSM lookup, so index 6 checks WSM(3,
                ' UsePpd).
                Case 5 To 7
                    If WSM(PType - 3, UsePpd) Then
                        Msg = "Cannot divert multi-stage structures. Use Culvert."
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        divertPS.Focus()
                        Return
                    End If
                Case 8
                    'Nothing to do here
                Case 9
                    ' Index 9 requires the pond to have a nonzero ExfilRate, and
                    ' ExtractExfilOutflow must not already be set for it.
                    If ExfilRate(UsePpd) = 0 Then
                        Msg = "This pond does not have an exfiltration component."
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        divertPS.Focus()
                        Return
                    ElseIf ExtractExfilOutflow(UsePpd) Then
                        Msg = "Exfiltration has already been removed from this hydrograph."
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        divertPS.Focus()
                        Return
                    End If
                Case 10
                    ' Index 10 checks CSM at MaxOutlets rather than at its own index.
                    If CSM(MaxOutlets, UsePpd) Then
                        Msg = "Cannot divert multi-stage structures. Use Culvert"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        divertPS.Focus()
                        Return
                    End If
            End Select
        End If


        Cl(HnoTemp) = 0 'make sure that landuse-soil description is cleared for diversion hydrographs
        AR(HnoTemp) = 0
        CN(HnoTemp) = 0
        BS(HnoTemp) = 0
        Hyl(HnoTemp) = 0
        Cv(HnoTemp) = 0
        TcMethod(HnoTemp) = Nothing
        Tc(HnoTemp) = 0
        RLF(HnoTemp) = 0
        ALF(HnoTemp) = 0

        Cl(HnoTemp + 1) = 0
        AR(HnoTemp + 1) = 0
        CN(HnoTemp + 1) = 0
        BS(HnoTemp + 1) = 0
        Hyl(HnoTemp + 1) = 0
        Cv(HnoTemp + 1) = 0
        TcMethod(HnoTemp + 1) = Nothing
        Tc(HnoTemp + 1) = 0
        RLF(HnoTemp + 1) = 0
        ALF(HnoTemp + 1) = 0

        DivertBar.Visibility = Windows.Visibility.Visible
        DivertBar.Minimum = 0
        DivertBar.Maximum = 100
        DivertBar.Value = 0
        Dim i As Double = 0
        Dim progress As New UpdateProgressBarDelegate(AddressOf DivertBar.SetValue)
        ' Each Invoke runs SetValue synchronously at Background priority, so pending rendering can
        ' run between steps and the bar visibly fills. A RangeBase coerces any value above Maximum
        ' down to 100, so the loop ends even if the 0.2 steps never sum to exactly 100. That takes
        ' about 500 calls.
        While DivertBar.Value <> DivertBar.Maximum
            i += 0.2
            Dispatcher.Invoke(progress, DispatcherPriority.Background, RangeBase.ValueProperty, i)
        End While
        DivertBar.Visibility = Windows.Visibility.Hidden

        ' Only the first slot number is passed to ComputeDivert.
        ComputeDivert(HnoTemp)

        CalcCenterOfMass(HnoTemp)
        CalcCenterOfMass(HnoTemp + 1)

        DrawConnections()

        DrawPlanLabels(HnoTemp)
        DrawPlanLabels(HnoTemp + 1)

        SetUpTableGrid()
        UpdateQuickResultsGrid(HNo)
        PlotHyd()

        SetupChartList()

        INeedSaved.ProjectFile = True

        ' Reloads the diversion form so it shows the stored result.
        SetupDivertInput()
    End Sub

    Sub SetupManualInput()
        manualhydno.Content = HNo.ToString
        ' Any prefix value outside 0 to 2 is shown as None and written back as 0.
        Select Case HydNamePrefix(HNo)
            Case 0
                RadManNone.IsChecked = True
            Case 1
                RadManPre.IsChecked = True
            Case 2
                RadManPost.IsChecked = True
            Case Else
                RadManNone.IsChecked = True
                HydNamePrefix(HNo) = 0
        End Select
        ' An empty stored name shows the placeholder text.
        If HydName(HNo) <> "" Then manualhydname.Text = HydName(HNo) Else manualhydname.Text = "<name>"

        ' When MIndex is 0 or beyond Idf, it becomes the first active return period. If no period
        ' is active, it keeps its value.
        If MIndex = 0 Or MIndex > Idf Then
            For X = 1 To Idf
                If ActiveP(X) Then
                    MIndex = X
                    Exit For
                End If
            Next
        End If

        ' The return-period list is zero based while MIndex is one based.
        manualRetPd.SelectedIndex = MIndex - 1

        SetupManualTable()
        manualhydname.Focus()
    End Sub

    Private Sub manualButOk_Click(sender As Object, e As RoutedEventArgs) Handles manualButOk.Click
        If manualhydname.Text = "" Then
            MessageBox.Show("Please enter a name for this hydrograph", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            manualhydname.Focus()
            Return
        End If
        If RadManNone.IsChecked Then
            HydNamePrefix(HNo) = 0
        ElseIf RadManPre.IsChecked Then
            HydNamePrefix(HNo) = 1
        ElseIf RadManPost.IsChecked Then
            HydNamePrefix(HNo) = 2
        End If

        HydName(HNo) = manualhydname.Text
        MIndex = manualRetPd.SelectedIndex + 1

        ManBar.Visibility = Windows.Visibility.Visible
        ManBar.Minimum = 0
        ManBar.Maximum = 100
        ManBar.Value = 0
        Dim i As Double = 0
        Dim progress As New UpdateProgressBarDelegate(AddressOf ManBar.SetValue)
        While ManBar.Value <> ManBar.Maximum
            i += 0.2
            Dispatcher.Invoke(progress, DispatcherPriority.Background, RangeBase.ValueProperty, i)
        End While
        ManBar.Visibility = Windows.Visibility.Hidden

        ' The whole range is zeroed first, so ordinates past the last grid row end up at zero.
        For X = 0 To Pts
            Hyd(X, HNo, MIndex) = 0
        Next

        ' The copy starts at row 1, so ordinate 0 keeps the zero set above. This matches row 0
        ' being read only. Rows past Pts are ignored.
        For X = 1 To manualTable.Rows.Count - 1
            If X > Pts Then Exit For
            Hyd(X, HNo, MIndex) = Val(manualTable(X, 1))
        Next

        Vol(HNo, MIndex) = 0
        Qpk(HNo, MIndex) = 0
        Tpk(HNo, MIndex) = 0

        ' Ordinate Pts is left out of the sums. Dur is in minutes, so Dur * 60 turns each ordinate
        ' into a volume over one step. With Dur = 5 and ordinates 0, 10, 20, 10, Vol = 40 * 300 =
        ' 12000. The strict comparison keeps the earliest of equal peaks: the peak of 20 is at X =
        ' 2, so Tpk = 10 min. If every ordinate is zero, Qpk and Tpk stay 0.
        For X = 0 To Pts - 1
            Vol(HNo, MIndex) = Vol(HNo, MIndex) + Hyd(X, HNo, MIndex) * Dur * 60
            If Hyd(X, HNo, MIndex) > Qpk(HNo, MIndex) Then
                Qpk(HNo, MIndex) = Hyd(X, HNo, MIndex)
                Tpk(HNo, MIndex) = X * Dur
            End If
        Next

        CalcCenterOfMass(HNo)

        DrawConnections()

        DrawPlanLabels(HNo)

        SetUpTableGrid()
        UpdateQuickResultsGrid(HNo)
        PlotHyd()

        SetupChartList()

        INeedSaved.ProjectFile = True

        ' Reloading the form rebuilds the grid from the Hyd values just stored.
        SetupManualInput()
    End Sub

    Private Sub manualhydname_GotFocus(sender As Object, e As RoutedEventArgs) Handles manualhydname.GotFocus
        sender.SelectAll()
    End Sub

    Sub SetupManualTable()
        Dim NRows As Integer
        ' Everything is cleared before the rebuild, so repeated calls don't stack extra rows or
        ' columns.
        manualTable.ItemsSource = Nothing
        manualTable.RowHeaders.Rows.Clear()
        manualTable.ColumnHeaders.Columns.Clear()
        manualTable.Rows.Clear()
        manualTable.Columns.Clear()

        manualTable.Columns.Add(New Column)
        manualTable.Columns.Add(New Column)

        ' This row is added ahead of the loop, so the grid ends with NRows + 2 rows and the last
        ' one is never filled.
        manualTable.Rows.Add(New Row)

        With manualTable.RowHeaders
            .Columns(0).Width = New GridLength(40)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With

        With manualTable.ColumnHeaders
            .Rows(0).Height = "40"
            .Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Center
            .Columns(1).HeaderHorizontalAlignment = HorizontalAlignment.Center
        End With

        manualTable.Columns(0).Width = New GridLength(40)
        manualTable.Columns(0).HorizontalAlignment = HorizontalAlignment.Center

        manualTable.Columns(1).Width = New GridLength(50)
        manualTable.Columns(1).HorizontalAlignment = HorizontalAlignment.Center

        ' vbCr splits each header onto two lines, which is why the header row is 40 high.
        manualTable.ColumnHeaders(0, 0) = "Time" & vbCr & "(min)"
        manualTable.ColumnHeaders(0, 1) = "Outflow" & vbCr & "(" & UnitQ & ")"

        ' The table spans 2880 minutes. With Dur = 5, NRows = 576, giving rows 0 to 576 for times
        ' 0 to 2880. When Dur does not divide evenly, the Double result is rounded on assignment
        ' to the Integer.
        NRows = 2880 / Dur
        For X = 0 To NRows
            manualTable.Rows.Add(New Row)
            manualTable.RowHeaders(X, 0) = Format(X, "0")
            manualTable(X, 0) = Format(Dur * X, "0")
            manualTable(X, 1) = Format(Hyd(X, HNo, MIndex), UnitFormat)
        Next

        ' Only the outflow column is editable, and row 0 is locked, so the time-zero ordinate
        ' cannot be typed in.
        manualTable.Columns(0).IsReadOnly = True
        manualTable.Rows(0).IsReadOnly = True
        manualTable.Columns(1).IsReadOnly = False

        ' The cursor starts on the first editable cell.
        manualTable.Select(1, 1)
        manualTable.ShowMarquee = True

        ' After the autosize, both columns get the same star width, so they split the grid evenly.
        manualTable.AutoSizeColumns(0, manualTable.Columns.Count - 1, 0)
        manualTable.Columns(1).MinWidth = 20
        manualTable.Columns(1).Width = New GridLength(1, GridUnitType.Star)
        manualTable.Columns(0).Width = manualTable.Columns(1).Width
    End Sub

    Private Sub manualButClear_Click(sender As Object, e As RoutedEventArgs) Handles manualButClear.Click
        ' Hides the shared Pts. Here it spans the table's 2880 / Dur steps, so Dur = 5 zeroes
        ' ordinates 0 to 576.
        Dim Pts As Integer
        Msg = "Clear table for " & GetReturnPeriod(MIndex) & "-yr frequency?"
        Dim response As Object = MessageBox.Show(Msg, "Clear Manual Table", MessageBoxButton.OKCancel, MessageBoxImage.Information)
        ' Cancel leaves both the grid and Hyd unchanged.
        If response = MessageBoxResult.Cancel Then Return

        For X = 0 To manualTable.Rows.Count - 1
            manualTable(X, 1) = "0"
        Next

        Pts = 2880 / Dur
        For X = 0 To Pts
            ' Zeroing Hyd matters because SetupManualInput rebuilds the grid from Hyd, which
            ' replaces the zeros just typed into the cells.
            Hyd(X, HNo, MIndex) = 0
        Next

        SetupManualInput()
    End Sub

    Private Sub manualRetPd_DropDownClosed(sender As Object, e As EventArgs) Handles manualRetPd.DropDownClosed
        ' The grid is rebuilt from the stored Hyd for the new period, so grid edits not yet
        ' applied with OK are replaced.
        MIndex = manualRetPd.SelectedIndex + 1
        SetupManualTable()
    End Sub
End Class
