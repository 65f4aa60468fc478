' Builds the two storage-estimate tables on the pond design window and reacts to the inflow and
' target combo boxes that drive them. SetupEstStorTable fills EstStorGrid with one row per active
' frequency and, at its end, sets IsEligible from the critical time window and the target
' hydrograph. SetupExpTrialGrid reads IsEligible to decide whether only the critical window and
' the net-volume columns are shown, so it relies on the value last set by SetupEstStorTable. Both
' combo handlers store the new choice for the current Rno, clear HyStor and ReqStor, then rebuild
' the table and redraw the plot.
Imports C1.WPF
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class PondDesignWindow
    Inherits Window

#Region "Variables"

#End Region

#Region "  Performance Standard Design Procedures"
    ''' <summary>
    ''' Rebuilds ExpTrialGrid from scratch as a step-by-step table of the inflow, trial outflow
    ''' (hydrograph index 0) and, optionally, the pre-developed hydrograph for the frequency
    ''' IdfIndex, with running volumes beside each flow.
    ''' </summary>
    Sub SetupExpTrialGrid(ByVal rows As Integer, ByVal TimeUnits As Integer, ByVal InHyd As Integer, ByVal PreHyd As Integer)
        ' Input - rows in table, units of time column
        '       - InHyd is pointer to inflow hydrograph
        '       - PreHyd is pointer to predev hydrograph
        '       - timeunits = 1 for minute column, = 60 for hours
        Dim ExpPre As Boolean = False
        ' A PreHyd of zero or less means no pre-developed hydrograph, which drops the Pre-Dev and
        ' net-volume columns.
        If PreHyd > 0 Then ExpPre = True

        ' Any bound source and the previous rows, columns and headers are removed so a rebuild
        ' does not stack on the last table.
        ExpTrialGrid.ItemsSource = Nothing

        ExpTrialGrid.RowHeaders.Rows.Clear()
        ExpTrialGrid.ColumnHeaders.Columns.Clear()

        ExpTrialGrid.Rows.Clear()
        ExpTrialGrid.Columns.Clear()

        ExpTrialGrid.Marquee.StrokeThickness = 1

        Dim iStart As Integer = 0
        Dim iEnd As Integer = rows

        ' Three header rows hold the caption, the quantity and the unit for each column.
        ExpTrialGrid.ColumnHeaders.Rows.Clear()
        ExpTrialGrid.ColumnHeaders.Rows.Add(New C1.WPF.FlexGrid.Row)
        ExpTrialGrid.ColumnHeaders.Rows.Add(New C1.WPF.FlexGrid.Row)
        ExpTrialGrid.ColumnHeaders.Rows.Add(New C1.WPF.FlexGrid.Row)
        ExpTrialGrid.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        ExpTrialGrid.ColumnHeaders.Rows(0).FontFamily = New FontFamily("Arial Bold")
        ExpTrialGrid.ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
        ExpTrialGrid.ColumnHeaders.Rows(1).FontFamily = New FontFamily("Arial Bold")
        ExpTrialGrid.RowHeaders.Rows.Clear()
        ExpTrialGrid.ColumnHeaders.Columns.Clear()

        If IsEligible = True Then
            ' When the target is eligible, only the critical window is listed. The row index is
            ' time in hours times 60 over Dur, rounded to an Integer. For example, CriticalTimeFrom
            ' 2 and Dur 5 give row 24.
            iStart = CriticalTimeFrom * 60 / Dur
            iEnd = CriticalTimeTo * 60 / Dur
        End If

        ' insert number of rows
        For X = iStart To iEnd + 1
            ExpTrialGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next

        ' With a pre-developed hydrograph there are 7 data columns, or 9 when eligible for the
        ' net-volume pair; without one there are 5.
        If ExpPre = True Then
            For X = 0 To 6
                ExpTrialGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
                ExpTrialGrid.Columns(X).Width = New GridLength(75)
                ExpTrialGrid.Columns(X).HorizontalAlignment = HorizontalAlignment.Center
            Next
            If IsEligible = True Then
                ExpTrialGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
                ExpTrialGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
                ExpTrialGrid.Columns(7).Width = New GridLength(75)
                ExpTrialGrid.Columns(7).HorizontalAlignment = HorizontalAlignment.Center

                ExpTrialGrid.Columns(8).Width = New GridLength(75)
                ExpTrialGrid.Columns(8).HorizontalAlignment = HorizontalAlignment.Center
            End If
        Else
            For X = 0 To 4
                ExpTrialGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
                ExpTrialGrid.Columns(X).Width = New GridLength(75)
                ExpTrialGrid.Columns(X).HorizontalAlignment = HorizontalAlignment.Center
            Next

        End If
        Dim name As String = ""

        With ExpTrialGrid
            .ColumnHeaders.Rows(0).Height = "22"
            .ColumnHeaders.Rows(0).AllowMerging = True
            .ColumnHeaders.Rows(1).AllowMerging = True
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = GetReturnPeriod(IdfIndex) & "-Yr"

            ' Each caption is written into both cells of its flow/volume pair so that AllowMerging
            ' on the header row shows one caption spanning the pair.
            name = HydName(InHyd)
            If name <> "" Then
                If HydNamePrefix(InHyd) > 0 Then            ' determine if prefix attribute is used, insert into name if not zero
                    name = GetHydNamePrefix(HydNamePrefix(InHyd)) & " " & name
                End If
                .ColumnHeaders(0, 1) = name
                .ColumnHeaders(0, 2) = name
            Else
                .ColumnHeaders(0, 1) = "Hyd. No. " & InHyd.ToString
                .ColumnHeaders(0, 2) = .ColumnHeaders(0, 1)
            End If

            .ColumnHeaders(0, 3) = "Trial Outflow"
            .ColumnHeaders(0, 4) = "Trial Outflow"
            If ExpPre = True Then
                .ColumnHeaders(0, 5) = "Pre-Dev"
                .ColumnHeaders(0, 6) = "Pre-Dev"
                If IsEligible = True Then
                    .ColumnHeaders(0, 7) = "Net Vol (Trial - Pre)"
                    .ColumnHeaders(0, 8) = .ColumnHeaders(0, 7)
                End If
            End If

            .ColumnHeaders.Rows(1).Height = "22"
            .ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(1, 0) = "Time"
            .ColumnHeaders(1, 1) = "Flow"
            .ColumnHeaders(1, 2) = "Volume"
            .ColumnHeaders(1, 3) = "Flow"
            .ColumnHeaders(1, 4) = "Volume"
            If ExpPre = True Then
                .ColumnHeaders(1, 5) = "Flow"
                .ColumnHeaders(1, 6) = "Volume"
                If IsEligible = True Then
                    .ColumnHeaders(1, 7) = "Hrs " & CriticalTimeFrom.ToString & " to " & CriticalTimeTo.ToString
                    .ColumnHeaders(1, 8) = "Hrs " & CriticalTimeFrom.ToString & " to " & CriticalTimeTo.ToString
                End If
            End If

            .ColumnHeaders.Rows(2).Height = "22"
            .ColumnHeaders.Rows(2).HorizontalAlignment = HorizontalAlignment.Center
            ' Only 1 and 60 get a unit label; any other TimeUnits leaves the cell blank, as it
            ' also does for the time column below.
            Select Case TimeUnits
                Case 1
                    .ColumnHeaders(2, 0) = "(min)"
                Case 60
                    .ColumnHeaders(2, 0) = "(hrs)"
            End Select
            .ColumnHeaders(2, 1) = "(" & UnitQ & ")"
            .ColumnHeaders(2, 2) = "(" & UnitVol & ")"
            .ColumnHeaders(2, 3) = "(" & UnitQ & ")"
            .ColumnHeaders(2, 4) = "(" & UnitVol & ")"
            If ExpPre = True Then
                .ColumnHeaders(2, 5) = "(" & UnitQ & ")"
                .ColumnHeaders(2, 6) = "(" & UnitVol & ")"
                If IsEligible = True Then
                    .ColumnHeaders(2, 7) = "(" & UnitVol & ")"
                    .ColumnHeaders(2, 8) = "(% of Pre)"
                End If
            End If
        End With

        Dim TotIn As Single = 0
        Dim TotOut As Single = 0
        Dim TotPre As Single = 0
        Dim InVol As Single = 0
        Dim OutVol As Single = 0
        Dim NetVol As Single = 0
        Dim PercentDif As Single


        Dim YY As Integer = 0

        ' YY is the grid row and X the hydrograph step, so in the critical window the first listed
        ' step lands in grid row 0.
        For X = iStart To iEnd
            '       Time
            YY = X - iStart
            Select Case TimeUnits
                Case 1
                    ' Step X at Dur minutes per step is X * Dur minutes; for example, X = 24 and
                    ' Dur = 5 show "120" in minutes or "2.00" in hours.
                    ExpTrialGrid(YY, 0) = Format((X * Dur), "0")
                Case 60
                    ExpTrialGrid(YY, 0) = Format((X * Dur) / TimeUnits, "0.00")
            End Select
            'flow
            ExpTrialGrid(YY, 1) = Format(Hyd(X, InHyd, IdfIndex), FormatQ(Hyd(X, InHyd, IdfIndex)))
            ' Flow times Dur * 60 seconds gives the volume of one step. The sums start at iStart,
            ' so in the critical window the volumes cover only that window and not the time from
            ' zero.
            InVol += Hyd(X, InHyd, IdfIndex) * Dur * 60
            ExpTrialGrid(YY, 2) = Format(InVol, AcreFormat)

            'flow
            ExpTrialGrid(YY, 3) = Format(Hyd(X, 0, IdfIndex), FormatQ(Hyd(X, 0, IdfIndex)))
            OutVol += Hyd(X, 0, IdfIndex) * Dur * 60
            ExpTrialGrid(YY, 4) = Format(OutVol, AcreFormat)
            'Pre Hydrograph
            If ExpPre = True Then
                TotPre += Hyd(X, PreHyd, IdfIndex) * Dur * 60
                ' NetVol compares the cumulative trial outflow volume with the cumulative
                ' pre-developed volume at the same step.
                NetVol = OutVol - TotPre

                'flow
                ExpTrialGrid(YY, 5) = Format(Hyd(X, PreHyd, IdfIndex), FormatQ(Hyd(X, PreHyd, IdfIndex)))
                ExpTrialGrid(YY, 6) = Format(TotPre, AcreFormat)
                If IsEligible = True Then       'if hydrograph could be eligible for target hydrograph (sample hydrograph may not have critical duration values up until critical duration
                    ExpTrialGrid(YY, 7) = Format(NetVol, AcreFormat)
                    ' Percent is NetVol over TotPre; for example, 300 over 4000 gives 7.5 and
                    ' shows "7.5", and 5000 over 4000 gives 125 and shows ">100". Values of 10 or
                    ' more in size lose the decimal.
                    If TotPre <> 0 Then
                        PercentDif = NetVol / TotPre * 100
                        If PercentDif > 100 Then
                            ExpTrialGrid(YY, 8) = ">100"
                        Else
                            If PercentDif < -100 Then
                                ExpTrialGrid(YY, 8) = "<-100"
                            Else
                                If Math.Abs(PercentDif) >= 10 Then
                                    ExpTrialGrid(YY, 8) = Format(PercentDif, "0")
                                Else
                                    ExpTrialGrid(YY, 8) = Format(PercentDif, "0.0")
                                End If
                            End If
                        End If
                    Else
                        ' With no pre-developed volume yet, "0" is shown instead of dividing by
                        ' zero.
                        ExpTrialGrid(YY, 8) = "0"
                    End If
                End If
            End If
        Next

        ' The inflow columns are hidden by setting their width to zero rather than removing them,
        ' so the column indices used above stay valid.
        If ShowPostHyd.IsChecked = False Then
            ExpTrialGrid.Columns(1).Width = New GridLength(0)
            ExpTrialGrid.Columns(2).Width = New GridLength(0)
        End If

        ' add a blank column "spring/strut" to adjust the column widths
        ExpTrialGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        ' The trailing star-width column absorbs leftover width so the fixed 75-wide columns keep
        ' their size.
        ExpTrialGrid.Columns(ExpTrialGrid.Columns.Count - 1).MinWidth = 50
        ExpTrialGrid.Columns(ExpTrialGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

    End Sub

    ''' <summary>
    ''' Fills EstStorGrid with volumes, peak flows, target flows and required storage per frequency,
    ''' then decides IsEligible for the trial grid.
    ''' </summary>
    Sub SetupEstStorTable()
        'Set the grid size for Analysis grid and fill table
        EstStorGrid.TopLeftCells(0, 0) = "Freq" & vbCr & "(Yr)"
        With EstStorGrid.RowHeaders
            .Columns(0).Width = New GridLength(40)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        End With

        ' The first five columns are assumed to exist already; only the rows are cleared and
        ' rebuilt here.
        EstStorGrid.Columns(0).Width = New GridLength(58)
        EstStorGrid.Columns(1).Width = New GridLength(58)
        EstStorGrid.Columns(2).Width = New GridLength(50)
        EstStorGrid.Columns(3).Width = New GridLength(50)
        For X = 0 To 4
            EstStorGrid.Columns(X).HorizontalAlignment = HorizontalAlignment.Center
        Next

        EstStorGrid.Rows.Clear()
        ' Idf + 1 rows are added, but only the first Idf get a return-period header and height,
        ' leaving the last row unlabelled.
        For X = 1 To Idf + 1
            EstStorGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next

        With EstStorGrid
            .TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Center

            .ColumnHeaders.Rows(0).Height = "37"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(1).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(2).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(3).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(4).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).IsReadOnly = True
            .Columns(1).IsReadOnly = True
            .Columns(2).IsReadOnly = True
            .Columns(3).IsReadOnly = False
            .Columns(4).IsReadOnly = True

            .TopLeftCells(0, 0) = "Freq" & vbCr & "(Yr)"
            .ColumnHeaders(0, 0) = "Vol Pre" & vbCr & "(" & UnitVol & ")"
            .ColumnHeaders(0, 1) = "Vol Post" & vbCr & "(" & UnitVol & ")"
            .ColumnHeaders(0, 2) = "Qp Post" & vbCr & "(" & UnitQ & ")"

            .ColumnHeaders(0, 3) = "Q Targ" & vbCr & "(" & UnitQ & ")"

            .ColumnHeaders(0, 4) = "Req Stor" & vbCr & "(" & UnitVol & ")"

            Y = 0
            For X = 1 To Idf
                .RowHeaders(X - 1, 0) = GetReturnPeriod(X)
                .Rows(X - 1).Height = "24"
            Next

        End With

        'If EstStorInflow() = 0 then set it to 1
        If EstStorInflow(Rno) = 0 Then EstStorInflow(Rno) = 1
        ' EstStorInflow is 1-based while the combo index is 0-based, hence the minus one; the
        ' default of 1 above keeps the index from being -1.
        EstStorInflowcmb.SelectedIndex = EstStorInflow(Rno) - 1

        'Set effective storage table
        Y = 0
        For X = 1 To Idf
            With EstStorGrid
                ' Rows for inactive frequencies are left empty.
                If ActiveP(X) = True Then
                    .Item(X - 1, 1) = Format(Vol(EstStorInflow(Rno), X), FormatVol(Vol(EstStorInflow(Rno), X)))
                    .Item(X - 1, 2) = Format(Qpk(EstStorInflow(Rno), X), UnitFormat)
                    ' With no target hydrograph, Vol Pre shows "n/a" and Q Targ comes from
                    ' QTarget; with a target, Vol Pre and Q Targ come from that hydrograph's
                    ' volume and peak.
                    Select Case EstStorTarget(Rno)
                        Case 0      'not selected
                            .Item(X - 1, 0) = "n/a"
                            .Item(X - 1, 3) = Format(QTarget(X, Rno), UnitFormat)
                            .Item(X - 1, 4) = Format(ReqStor(X, Rno), FormatVol(ReqStor(X, Rno)))
                        Case Else
                            .Item(X - 1, 0) = Format(Vol(EstStorTarget(Rno), X), FormatVol(Vol(EstStorTarget(Rno), X)))
                            ' A target with no positive peak for this frequency leaves Q Targ and
                            ' Req Stor blank.
                            If Qpk(EstStorTarget(Rno), X) > 0 Then
                                .Item(X - 1, 3) = Format(Qpk(EstStorTarget(Rno), X), UnitFormat)
                                .Item(X - 1, 4) = Format(ReqStor(X, Rno), FormatVol(ReqStor(X, Rno)))
                            Else
                                .Item(X - 1, 3) = ""
                                .Item(X - 1, 4) = ""
                            End If
                    End Select
                End If


            End With
        Next
        ' Column 4 is sized to its content, then set to star width so it fills the rest of the
        ' grid.
        EstStorGrid.AutoSizeColumns(4, EstStorGrid.Columns.Count - 1, 0)
        EstStorGrid.Columns(4).MinWidth = 20
        EstStorGrid.Columns(4).Width = New GridLength(1, GridUnitType.Star)

        ' Without a target, Q Targ is the one editable column, so the cursor is put on the first
        ' active frequency's Q Targ cell.
        If EstStorTarget(Rno) = 0 Then      'target not selected
            For X = 1 To Idf
                If ActiveP(X) = True Then
                    EstStorGrid.Select(X - 1, 3, True)
                    Exit For
                End If
            Next
        End If

        ' Eligibility needs a non-negative window that ends after it starts, plus a selected
        ' target hydrograph.
        Dim TargetEndTime As Integer = 0
        IsEligible = False
        If CriticalTimeFrom >= 0 And CriticalTimeTo > CriticalTimeFrom Then
            Select Case EstStorTarget(Rno)
                Case 0      'no selected target hydrograph
                    IsEligible = False
                Case Else
                    For X = 1 To Idf
                        If ActiveP(X) = True Then
                            ' The scan runs backward from Pts to find the last step with positive
                            ' flow; Y * Dur / 60 gives its time in hours, rounded to an Integer.
                            ' For example, Y = 144 and Dur = 5 give 12, which makes a window
                            ' ending at hour 10 eligible but not one ending at 12.
                            For Y = Pts To 1 Step -1
                                If Hyd(Y, EstStorTarget(Rno), X) > 0 Then
                                    TargetEndTime = Y * Dur / 60

                                    If TargetEndTime > CriticalTimeTo Then  'if critical time is greater then time in hours where inflow = 0 then it is eligible for target qout adjustments
                                        IsEligible = True
                                    End If
                                    Exit For
                                End If
                            Next
                            ' Only the first active frequency is checked; a target hydrograph with
                            ' no positive flow leaves IsEligible False.
                            Exit For
                        End If
                    Next
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Stores the 1-based inflow choice for the current Rno and drops all earlier storage results
    ''' before rebuilding.
    ''' </summary>
    Private Sub EstStorInflowcmb_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles EstStorInflowcmb.DropDownClosed
        EstStorInflow(Rno) = EstStorInflowcmb.SelectedIndex + 1
        ' Resizing HyStor clears the stored storage hydrographs, and zeroing ReqStor clears
        ' required storage for every frequency, so neither survives a change of inflow.
        ReDim HyStor(Pts, Idf)
        For X = 1 To Idf
            ReqStor(X, Rno) = 0
        Next

        SetupEstStorTable()
        PlotEstStorHyd()

    End Sub

    Private Sub EstStorTargetcmb_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles EstStorTargetcmb.DropDownClosed
        ' The target index is kept 0-based so that index 0 means no target, matching Case 0 in
        ' SetupEstStorTable.
        EstStorTarget(Rno) = EstStorTargetcmb.SelectedIndex
        ReDim HyStor(Pts, Idf)
        For X = 1 To Idf
            ReqStor(X, Rno) = 0
        Next

        SetupEstStorTable()
        PlotEstStorHyd()
        ' Focus is moved to EstStorBut after the rebuild.
        EstStorBut.Focus()

    End Sub
#End Region

End Class
