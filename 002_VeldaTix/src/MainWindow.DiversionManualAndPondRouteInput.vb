' Handles three input panels on the main window: a diversion panel that splits one existing
' hydrograph into two adjacent hydrograph slots, a manual entry panel that fills a hydrograph from
' a grid or a text file, and a pond routing panel whose lists are built from stored hydrograph and
' pond data. Each OK handler checks the fields, writes into shared arrays indexed by hydrograph
' number (HnoTemp or HNo) and frequency index (MIndex), then redraws the plan, table and chart and
' marks the project as needing a save. The setup routines read the same arrays back into the
' controls. In the manual grid, row X stands for time step X, at Dur minutes per step.
Imports System.ComponentModel
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives
Imports Microsoft.Win32
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits Window

    ' ****************************** Diversion stuff *******************************
    Private Sub divertButOk_Click(sender As Object, e As RoutedEventArgs) Handles divertButOk.Click

        ' Both names are required. Slot HnoTemp gets the first name and HnoTemp+1 the second, so
        ' the two diversion outputs always sit in adjacent slots. If the second name is missing,
        ' the first one has already been stored when the handler returns.
        If divert1hydname.Text = "" Then
            MessageBox.Show("Please enter a name for Diversion-1 hydrograph", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            divert1hydname.Focus()
            Return
        Else
            HydName(HnoTemp) = divert1hydname.Text
        End If

        If divert2hydname.Text = "" Then
            MessageBox.Show("Please enter a name for Diversion-2 hydrograph", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            divert2hydname.Focus()
            Return
        Else
            HydName(HnoTemp + 1) = divert2hydname.Text
        End If

        ' The combo index starts at 0 and hydrograph numbers start at 1, so item 0 means
        ' hydrograph 1. Both outputs take the same source.
        InflowA(HnoTemp) = DivertInflowHyd.SelectedIndex + 1
        InflowA(HnoTemp + 1) = DivertInflowHyd.SelectedIndex + 1

        ' find downstream node of inflow
        Dim Dn As Integer = 0
        ' Dn stays 0 unless the source is a pond route. In that case it takes LowerRn when
        ' PondConnect is set, and Rn otherwise. The outlet checks below look things up by Dn.
        If HydType(InflowA(HnoTemp)) = "Pond Route" Then
            If PondConnect(InflowA(HnoTemp)) = True Then
                Dn = LowerRn(InflowA(HnoTemp))
            Else
                Dn = Rn(InflowA(HnoTemp))
            End If
        End If

        ' get diversion method
        If divertOptCQ.IsChecked Then
            ' Method codes 1 to 4 follow the CQ, FR, FF and PS options in order. If no option is
            ' checked, the Else branch falls back to code 2.
            DivertMethod(HnoTemp) = 1
            DivertMethod(HnoTemp + 1) = 1
        ElseIf divertOptFR.IsChecked Then
            DivertMethod(HnoTemp) = 2
            DivertMethod(HnoTemp + 1) = 2
        ElseIf divertOptFF.IsChecked Then
            DivertMethod(HnoTemp) = 3
            DivertMethod(HnoTemp + 1) = 3
            ' check that fixed volume is not larger than ending volume of inflow hydrograph
            For X = Idf To 1 Step -1
                ' Walks the frequencies from Idf down to 1 and rejects on the first active one
                ' whose inflow volume is not larger than the entry. An equal value also fails:
                ' entering 5000 against an inflow volume of 5000 is rejected.
                If ActiveP(X) = True And Val(divertFF.Text) >= Vol(InflowA(HnoTemp), X) Then
                    Msg = "Volume cannot exceed inflow volume of " + Format(Vol(InflowA(HnoTemp), X), FormatVol(Vol(InflowA(HnoTemp), X))) + " " + UnitVol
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

        ' All four parameters are stored on both slots whatever the method. DivertStruct keeps the
        ' raw combo index, which the Select below reads.
        DivertQ(HnoTemp) = Val(divertCQ.Text)
        DivertRatio(HnoTemp) = Val(divertFR.Text)
        DivertVol(HnoTemp) = Val(divertFF.Text)
        DivertStruct(HnoTemp) = divertPS.SelectedIndex
        DivertQ(HnoTemp + 1) = Val(divertCQ.Text)
        DivertRatio(HnoTemp + 1) = Val(divertFR.Text)
        DivertVol(HnoTemp + 1) = Val(divertFF.Text)
        DivertStruct(HnoTemp + 1) = divertPS.SelectedIndex

        ' check outlets
        Dim S As Integer = DivertStruct(HnoTemp)
        If DivertMethod(HnoTemp) = 4 Then
            ' Structure indexes 2 to 4 go straight to CSM. Indexes 5 to 7 are shifted down by 3
            ' for WSM, so index 5 checks WSM(2, Dn). Index 8 has no check. Index 9 needs a nonzero
            ' ExfilRate and ExtractExfilOutflow not yet set. Index 10 checks CSM at MaxOutlets.
            ' Indexes 0 and 1 pass with no check.
            Select Case S
                Case 2 To 4 ' culvert
                    If CSM(S, Dn) Then
                        Msg = "Cannot divert multi-stage structures. Use Culvert."
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        divertPS.Focus()
                        Return
                    End If
                Case 5 To 7 ' weir
                    If WSM(S - 3, Dn) Then
                        Msg = "Cannot divert multi-stage structures. Use Culvert."
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        divertPS.Focus()
                        Return
                    End If
                Case 8 ' street
                Case 9
                    If ExfilRate(Dn) = 0 Then
                        Msg = "This pond does not have an exfiltration component."
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        divertPS.Focus()
                        Return
                    ElseIf ExtractExfilOutflow(Dn) = True Then
                        Msg = "Exfiltration has already been removed from this hydrograph."
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        divertPS.Focus()
                        Return
                    End If
                Case 10
                    If CSM(MaxOutlets, Dn) Then
                        Msg = "Cannot divert multi-stage structures. Use Culvert"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        divertPS.Focus()
                        Return
                    End If
            End Select
        End If

        ' zero out shape parameters
        Cl(HnoTemp) = 0
        ' Both diversion slots get their flows from ComputeDivert below, so shape values left in
        ' these slot numbers are reset to zero first.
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
        ' initialize progress bar
        DivertBar.Minimum = 0
        DivertBar.Maximum = 100
        DivertBar.Value = 0
        ' update GUI asynchronously
        Dim Increment As Double = 0
        Dim updater As New UpdateProgressBarDelegate(AddressOf DivertBar.SetValue)
        ' Each pass raises the target by 0.1 and dispatches at background priority so the bar
        ' repaints. RangeBase coerces Value to Maximum once the target passes 100, and that ends
        ' the loop.
        Do While DivertBar.Value <> DivertBar.Maximum
            Increment += 0.1
            Dispatcher.Invoke(updater, DispatcherPriority.Background, {RangeBase.ValueProperty, Increment})
        Loop
        DivertBar.Visibility = Windows.Visibility.Hidden


        ' ComputeDivert must fill both slots before the center-of-mass, drawing, table and chart
        ' routines read them.
        Call ComputeDivert(HnoTemp)
        Call CalcCenterOfMass(HnoTemp)
        Call CalcCenterOfMass(HnoTemp + 1)

        Call DrawConnections()

        Call DrawPlanLabels(HnoTemp)
        Call DrawPlanLabels(HnoTemp + 1)

        Call SetUpTableGrid()
        Call PlotHyd()
        Call SetupChartList()

        ' the model has changed, so we will need to save before closing
        INeedSaved.ProjectFile = True

        ' Reloads the diversion panel so it shows the stored values.
        SetupDivertInput()

    End Sub


    ' ****************************** Manual hydrograph entry ******************************

    Sub SetupManualInput()
        ' Fills the manual panel from the arrays for the current HNo. An empty name is shown as
        ' the "<name>" placeholder.
        manualhydno.Content = HNo.ToString
        If HydName(HNo) <> "" Then
            manualhydname.Text = HydName(HNo)
        Else
            manualhydname.Text = "<name>"
        End If

        ' set up the grid
        ' Note : hydrograph data is stored in HydroGrid - point object

        If MIndex = 0 Or MIndex > Idf Then
            ' When MIndex is 0 or above Idf, it moves to the lowest active frequency. If no
            ' frequency is active, it keeps its old value.
            For X = 1 To Idf
                If ActiveP(X) = True Then
                    MIndex = X
                    Exit For
                End If
            Next
        End If

        ' The frequency combo is zero based, so frequency MIndex is item MIndex-1.
        manualRetPd.SelectedIndex = MIndex - 1

        Call SetupManualTable()

        manualhydname.Focus()

    End Sub

    Private Sub manualButOk_Click(sender As Object, e As RoutedEventArgs) Handles manualButOk.Click

        If manualhydname.Text = "" Then
            MessageBox.Show("Please enter a name for this hydrograph", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            manualhydname.Focus()
            Return
        Else
            HydName(HNo) = manualhydname.Text
        End If
        ' Reads the frequency from the combo so the grid values go to the frequency that is shown.
        MIndex = manualRetPd.SelectedIndex + 1

        ManBar.Visibility = Windows.Visibility.Visible
        ' initialize progress bar
        ManBar.Minimum = 0
        ManBar.Maximum = 100
        ManBar.Value = 0
        ' update GUI asynchronously
        Dim Increment As Double = 0
        Dim updater As New UpdateProgressBarDelegate(AddressOf ManBar.SetValue)
        Do While ManBar.Value <> ManBar.Maximum
            Increment += 0.1
            Dispatcher.Invoke(updater, DispatcherPriority.Background, {RangeBase.ValueProperty, Increment})
        Loop
        ManBar.Visibility = Windows.Visibility.Hidden

        ' zero out the manual hydrograph
        For X = 0 To Pts
            ' Points 0 to Pts are zeroed first, so any point beyond the grid's rows ends up as
            ' zero rather than an old value.
            Hyd(X, HNo, MIndex) = 0
        Next

        ' update hydrograph 
        ' Note : hydrograph data is stored in Hydrogrid - point object
        Dim Rows As Integer = manualTable.Rows.Count - 1
        ' Grid row X maps to Hyd point X. Row 0 is read-only and skipped, so point 0 stays 0. Rows
        ' beyond Pts are dropped.
        For X = 1 To Rows
            If X > Pts Then Exit For
            Hyd(X, HNo, MIndex) = Val(manualTable(X, 1))
        Next

        ' update volume and peak 
        Vol(HNo, MIndex) = 0
        Qpk(HNo, MIndex) = 0
        Tpk(HNo, MIndex) = 0
        ' Volume adds flow times Dur*60 seconds for points 0 to Pts-1. For example, with Dur 5, a
        ' flow of 2 at one step adds 600. The peak keeps the first strict maximum, and Tpk is
        ' X*Dur minutes: a peak at step 12 with Dur 5 gives 60. An all-zero hydrograph leaves Qpk
        ' and Tpk at 0.
        For X = 0 To Pts - 1
            Vol(HNo, MIndex) = Vol(HNo, MIndex) + Hyd(X, HNo, MIndex) * Dur * 60
            If Hyd(X, HNo, MIndex) > Qpk(HNo, MIndex) Then
                Qpk(HNo, MIndex) = Hyd(X, HNo, MIndex)
                Tpk(HNo, MIndex) = X * Dur
            End If
        Next

        Call CalcCenterOfMass(HNo)
        Call DrawConnections()
        Call DrawPlanLabels(HNo)
        Call SetUpTableGrid()
        Call PlotHyd()
        Call SetupChartList()

        ' the model has changed, so we will need to save before closing
        INeedSaved.ProjectFile = True

        ' set up next hydrograph
        SetupManualInput()

    End Sub

    Private Sub manualhydname_GotFocus(sender As Object, e As RoutedEventArgs) Handles manualhydname.GotFocus
        ' The sender is used late bound to select all the text on focus, so typing replaces the
        ' placeholder or old name.
        sender.SelectAll()
    End Sub

    Public Sub SetupManualTable()


        ' Unbinds and clears the grid so it can be rebuilt from Hyd for the current HNo and
        ' MIndex.
        manualTable.ItemsSource = Nothing

        ' wipe out all rows, columns and data
        manualTable.RowHeaders.Rows.Clear()
        manualTable.ColumnHeaders.Columns.Clear()
        manualTable.Rows.Clear()
        manualTable.Columns.Clear()

        ' Two columns hold time and outflow. One row is added here, and the loop below adds Rows+1
        ' more.
        manualTable.Columns.Add(New Column())
        manualTable.Columns.Add(New Column())
        manualTable.Rows.Add(New Row())

        With manualTable.RowHeaders
            .Columns(0).Width = New GridLength(40)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With
        manualTable.ColumnHeaders.Rows(0).Height = "40"
        manualTable.ColumnHeaders.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Center
        manualTable.ColumnHeaders.Columns(1).HeaderHorizontalAlignment = HorizontalAlignment.Center

        manualTable.Columns(0).Width = New GridLength(40)
        manualTable.Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        manualTable.Columns(1).Width = New GridLength(50)
        manualTable.Columns(1).HorizontalAlignment = HorizontalAlignment.Center

        manualTable.ColumnHeaders(0, 0) = "Time" & vbCr & "(min)"
        manualTable.ColumnHeaders(0, 1) = "Outflow" & vbCr & "(" & UnitQ & ")"

        ' add rows to table
        Dim Rows As Integer = 2880 / Dur
        For X = 0 To Rows
            manualTable.Rows.Add(New Row())
            manualTable.RowHeaders(X, 0) = Format(X, "0")
            ' Column 0 shows the time Dur*X. Column 1 shows Hyd point X, so Hyd needs at least
            ' Rows+1 points in its first dimension.
            manualTable(X, 0) = Format(Dur * X, "0")

            ' update the table
            manualTable(X, 1) = Format(Hyd(X, HNo, MIndex), UnitFormat)
        Next

        ' The time column and row 0 are locked. Only outflow can be edited, which matches the OK
        ' handler reading from row 1.
        manualTable.Columns(0).IsReadOnly = True
        manualTable.Rows(0).IsReadOnly = True
        manualTable.Columns(1).IsReadOnly = False

        manualTable.Select(1, 1)
        manualTable.ShowMarquee = True
        ' Columns are auto-sized, then switched to star width. Column 0 copies column 1's width so
        ' the two share the space equally.
        manualTable.AutoSizeColumns(0, manualTable.Columns.Count - 1, 0)
        manualTable.Columns(1).MinWidth = 20
        manualTable.Columns(1).Width = New GridLength(1, GridUnitType.Star)
        manualTable.Columns(0).Width = manualTable.Columns(1).Width
    End Sub

    Private Sub manualRetPd_DropDownClosed(sender As Object, e As EventArgs) Handles manualRetPd.DropDownClosed

        ' Changing the frequency rebuilds the grid from Hyd for the new MIndex. Edits not yet
        ' applied with OK are replaced by the stored values.
        MIndex = manualRetPd.SelectedIndex + 1
        Call SetupManualTable()

    End Sub


    Private Sub manualButClear_Click(sender As Object, e As RoutedEventArgs) Handles manualButClear.Click

        ' note frequency index is stored in FIndex

        Msg = "Clear table for " + GetReturnPeriod(MIndex) + "-yr frequency?"
        ' Cancel leaves the grid and Hyd unchanged. OK zeros both for the current frequency only.
        Dim Reply = MessageBox.Show(Msg, "Clear Manual Table", MessageBoxButton.OKCancel, MessageBoxImage.Information)
        If Reply = MessageBoxResult.Cancel Then Exit Sub
        Dim Rows As Integer = manualTable.Rows.Count - 1
        For X = 0 To Rows
            manualTable(X, 1) = "0"
        Next

        ' This local Pts covers every point of Hyd and hides the class-level Pts, so the reload
        ' of the grid from Hyd in SetupManualInput keeps the zeros written above.
        Dim Pts As Integer = Hyd.GetUpperBound(0)
        For X = 0 To Pts
            Hyd(X, HNo, MIndex) = 0
        Next
        SetupManualInput()
    End Sub

    ' https://msdn.microsoft.com/en-us/library/microsoft.win32.filedialog(v=vs.110).aspx
    Private Sub manualButImport_Click(sender As Object, e As RoutedEventArgs) Handles manualButImport.Click

        ' The file dialog offers .txt and .csv. Both are read the same way, one value per line.
        Dim dlg As New OpenFileDialog()
        dlg.DefaultExt = "txt"
        dlg.Filter = "Text documents (.txt)|*.txt|Comma separated files(.csv)|*.csv"

        Dim _
            result As Nullable(Of Boolean) = dlg.ShowDialog()

        Dim filename As String
        Dim ff As Integer

        If result = True Then
            Try
                ' open file
                filename = dlg.FileName
                ff = FreeFile()
                FileOpen(ff, filename, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)

                Dim H(Pts) As Single
                Dim Line As String
                Dim DT As Integer

                ' The first line gives the file's time interval in minutes. Each later line is one
                ' flow value, read into points 0 to Pts at most. Extra lines are ignored, points
                ' with no line stay 0, and text that does not start with a number reads as 0.
                Line = LineInput(ff)
                DT = Val(Line)

                X = -1
                Do Until EOF(ff)
                    If X < Pts Then
                        Line = LineInput(ff)
                        X += 1
                        H(X) = Val(Line)
                    Else
                        Exit Do
                    End If
                Loop

                FileClose(ff)

                ' load the hydrograph into C array
                Dim Prev(Pts) As Double
                ' The previous values are kept so that Cancel at the interval prompt can restore
                ' them.
                For X = 0 To Pts
                    Prev(X) = Hyd(X, HNo, MIndex)
                    Hyd(X, HNo, MIndex) = H(X)
                Next

                ' check time interval
                If Not Dur = DT Then
                    ' When the intervals differ, Yes converts the imported data with
                    ' ConvertHydTimeInterval. No keeps the values as read, on the project
                    ' interval. Cancel restores the old values and leaves without reloading the
                    ' grid. The Finally block runs in every case.
                    Msg = "Imported hydrograph time interval of " + DT.ToString + " min does not match the project time interval." + vbCr + "Ok to convert?"
                    Dim Reply4 = MessageBox.Show(Msg, "Import Manual Hydrograph", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
                    If Reply4 = MessageBoxResult.Yes Then
                        ConvertHydTimeInterval(DT, MIndex)
                    ElseIf Reply4 = MessageBoxResult.Cancel Then
                        For X = 0 To Pts
                            Hyd(X, HNo, MIndex) = Prev(X)
                        Next
                        Exit Sub
                    End If
                End If

                ' load the hydrograph into grid
                SetupManualTable()
                manualButOk.Focus()

                ' the model has changed, so we will need to save before closing
                INeedSaved.ProjectFile = True

            Catch ex As Exception
                ' Any read error is shown as a message box. Hyd is only replaced after the file
                ' has been read in full.
                MsgBox(ex.Message)
            Finally
                FileClose(ff)
            End Try

        End If
    End Sub


    ' ******************************* pond routing *********************************

    ' ************************* SetupPondRouteInput *************************
    Sub SetupPondRouteInput()

        Dim Flg As Boolean = True

        ' set up the grid
        routehydno.Content = HNo.ToString

        ' In Visual Basic, comparing a String with Nothing by <> treats Nothing as an empty
        ' string, so an empty name also shows "<name>".
        If HydName(HNo) <> Nothing Then
            routehydname.Text = HydName(HNo)
        Else
            routehydname.Text = "<name>"
        End If

        Dim PondLabel As String = ""
        RouteInflowHyd.Items.Clear()
        ' Only hydrographs numbered below HNo are offered as inflow. Unnamed ones are labelled by
        ' their type. List item i stands for hydrograph i+1.
        For X = 1 To HNo - 1
            Select Case HydName(X)
                Case "", "<name>"
                    PondLabel = HydType(X)
                Case Else
                    PondLabel = HydName(X)
            End Select
            RouteInflowHyd.Items.Add(Format(X, "##0") + " - " + PondLabel)
        Next
        ' An unset inflow defaults to hydrograph 1 so the combo always has a valid selection to
        ' show.
        If InflowA(HNo) = 0 Then InflowA(HNo) = 1
        RouteInflowHyd.SelectedIndex = InflowA(HNo) - 1

        Dim Pname As String
        RoutePondName.Items.Clear()
        ' Lists every pond slot up to MaxPonds, whether or not it is used. A slot with no Rv name
        ' is labelled "Unused".
        For X = 1 To MaxPonds
            Pname = Format(X, "#0")
            If Rv(X) <> Nothing Then
                Pname = Pname + " - " + Rv(X)
            Else
                Pname = Pname + " - Unused"
            End If
            RoutePondName.Items.Add(Pname)
        Next
        If Rn(HNo) = 0 Then Rn(HNo) = 1
        ' Rno is set to this hydrograph's pond, and the wet elevation list below reads from Rno.
        Rno = Rn(HNo)
        RoutePondName.SelectedIndex = Rn(HNo) - 1

        Dim Lname As String
        RouteLowPondName.Items.Clear()
        For X = 1 To MaxPonds
            Lname = Format(X, "#0")
            If Rv(X) <> Nothing Then
                Lname = Lname + " - " + Rv(X)
            Else
                Lname = Lname + " - Unused"
            End If
            RouteLowPondName.Items.Add(Lname)
        Next
        If Rn(HNo) = 0 Then Rn(HNo) = 1
        RoutePondName.SelectedIndex = Rn(HNo) - 1

        ' When LowerRn is 0 (not set), the lower pond list shows its first entry.
        If LowerRn(HNo) = 0 Then
            RouteLowPondName.SelectedIndex = 0
        Else
            RouteLowPondName.SelectedIndex = LowerRn(HNo) - 1
        End If

        PondLowCheck.IsChecked = PondConnect(HNo)
        ' When PondConnect is set, the second list offers an optional extra inflow from
        ' hydrographs after InflowA and before HNo. The stored InflowB is found by matching its
        ' label, and IndexOf returns -1 if there is no match, leaving nothing selected. When
        ' PondConnect is not set, the list shows "Dry pond" followed by each positive elevation of
        ' pond Rno with its discharge, and StartElev is the index into that list.
        Select Case PondConnect(HNo)
            Case True
                WetPondLabel.Content = "Additional Inflow "
                RouteWetElev.Items.Clear()
                RouteWetElev.Items.Add("Optional")
                For X = InflowA(HNo) + 1 To HNo - 1
                    RouteWetElev.Items.Add(Format(X, "##0") + " - " + HydType(X))
                Next
                If InflowB(HNo) = 0 Then
                    RouteWetElev.SelectedIndex = 0
                Else
                    RouteWetElev.SelectedIndex = RouteWetElev.Items.IndexOf(Format(InflowB(HNo), "##0") + " - " + HydType(InflowB(HNo)))
                End If
                RouteLowPondName.IsEnabled = True
                PondIntEditBut.IsEnabled = True
            Case False
                WetPondLabel.Content = "Wet Pond Elev "
                RouteWetElev.Items.Clear()
                RouteWetElev.Items.Add("Dry pond")
                For X = 1 To PondPts
                    If Ele(X, Rno) > 0 Then
                        RouteWetElev.Items.Add(Format(Ele(X, Rno), UnitFormat) + " Qo = " + Format(Dis(X, Rno), UnitFormat) + " " + UnitQ)
                    End If
                Next
                RouteWetElev.SelectedIndex = StartElev(HNo)
                RouteLowPondName.IsEnabled = False
                PondIntEditBut.IsEnabled = False
        End Select

        routehydname.Focus()

    End Sub

End Class
