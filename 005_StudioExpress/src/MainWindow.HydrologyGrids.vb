' Builds and refreshes the two FlexGrid panels for the hydrograph selected by HyNo: an input grid
' of basin, Tc, storm and target-flow parameters, and a read-only table of time, flow and
' cumulative volume. SetupHyInputGrid lays out thirteen fixed rows (four of them group rows),
' embeds combo boxes and buttons in cells, then calls UpdateHyInputGrid to load values from the
' per-hydrograph arrays indexed by HyNo. Both input methods address rows by the same fixed numbers
' 0 to 12, so adding or reordering a row must be mirrored in both. SetupHyOutputGrid sets headers
' and column widths, and UpdateHyOutputGrid rebuilds the rows from HydrographFlows only when the
' hydrograph is marked as calculated.
Imports System.Windows.Markup
Imports C1.WPF.FlexGrid
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Microsoft.Win32
Imports C1.WPF

Partial Public Class MainWindow
    Inherits Window

#Region "Functions"

    'Set grid formatting 
    Sub SetupHyInputGrid()

        Dim gp As GridPanel

        'Safety
        If HyNo <= 0 Then HyNo = 1

        ' ******* INPUT GRID *********
        'Format the column (row header) properly
        gp = HyInputGrid.RowHeaders
        gp.Columns(0).Width = New GridLength(140)
        gp.Columns(0).HorizontalAlignment = HorizontalAlignment.Right

        'Format the 1st input column
        HyInputGrid.Columns(0).Width = New GridLength(110)
        HyInputGrid.Columns(0).HorizontalAlignment = HorizontalAlignment.Left

        'Format the 2nd input column
        HyInputGrid.Columns(1).Width = New GridLength(50)
        HyInputGrid.Columns(1).HorizontalAlignment = HorizontalAlignment.Center

        'Adjust thickness of the current cell marquee;
        HyInputGrid.Marquee.StrokeThickness = 1

        'Format the column header
        gp = HyInputGrid.ColumnHeaders
        gp.Rows(0).Height = 25
        gp.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        gp.Rows(0).FontFamily = New FontFamily("Arial Bold")
        ' The single column header shows the hydrograph number as an integer, e.g. 7 becomes "7".
        gp(0, 0) = Format(HyNo, "#0")

        'Format the row header 
        HyInputGrid.TopLeftCells(0, 0) = "Hydrograph Number "
        HyInputGrid.TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Right
        HyInputGrid.TopLeftCells.Columns(0).HeaderFontFamily = New FontFamily("Arial Bold")

        'Rows ===============
        ' Clear all row and set up the new set of rows
        HyInputGrid.Rows.Clear()
        HyInputGrid.CellFactory = New MyCellFactory
        ' The trailing numbers are the row indexes used everywhere below; group rows at 2, 7, 9
        ' and 11 head the sections that UpdateHyInputGrid collapses when no hydrograph type is
        ' set.
        HyInputGrid.Rows.Add(New Row) '0
        HyInputGrid.Rows.Add(New Row) '1
        HyInputGrid.Rows.Add(New GroupRow) '2
        HyInputGrid.Rows.Add(New Row) '3
        HyInputGrid.Rows.Add(New Row) '4
        HyInputGrid.Rows.Add(New Row) '5
        HyInputGrid.Rows.Add(New Row) '6
        HyInputGrid.Rows.Add(New GroupRow) '7
        HyInputGrid.Rows.Add(New Row) '8
        HyInputGrid.Rows.Add(New GroupRow) '9
        HyInputGrid.Rows.Add(New Row) '10
        HyInputGrid.Rows.Add(New GroupRow) '11
        HyInputGrid.Rows.Add(New Row) '12

        'Format all columns and row headers
        With HyInputGrid
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Left
            .Columns(0).IsReadOnly = False
            ' Column 1 holds only the two "..." buttons in rows 4 and 5, so it is never edited as
            ' text.
            .Columns(1).IsReadOnly = True
            .RowHeaders(0, 0) = "Name "
            .RowHeaders(1, 0) = "Hydrograph Type "
            .RowHeaders(3, 0) = "Drainage Area ( " & UnitAcre & ") "
            .RowHeaders(4, 0) = "Runoff Coeff (C) "
            .RowHeaders(5, 0) = "Tc Method "
            .RowHeaders(6, 0) = "Tc (min) "
            .RowHeaders(8, 0) = "Return Period (yrs) "
            .RowHeaders(10, 0) = "Target Q (" & UnitQ & ") "
            .RowHeaders(12, 0) = "Storm Duration Factor"
        End With

        HyInputGrid(2, 0) = "Drainage Basin" 'Group row
        HyInputGrid.Rows(2).IsReadOnly = True
        ' Row 7 starts with the storm name, but UpdateHyInputGrid replaces it according to the
        ' hydrograph type.
        HyInputGrid(7, 0) = DistName(StormIndex) 'Storm name
        HyInputGrid.Rows(7).IsReadOnly = True
        HyInputGrid(9, 0) = "Estimate Storage"  'Group row
        HyInputGrid.Rows(9).IsReadOnly = True
        HyInputGrid(11, 0) = "Modified Rational"  'Group row
        HyInputGrid.Rows(11).IsReadOnly = True

        'Hydrograph type choice
        HyTypecmb = New ComboBox
        HyTypecmb.Margin = New Thickness(-2, 1.5, -2, 1.5)
        HyTypecmb.Padding = New Thickness(5, 2, 0, 0)
        HyTypecmb.IsTabStop = False
        HyTypecmb.Background = HyInputGrid.Background
        ' UpdateHyInputGrid sets SelectedIndex straight from HydType, so these item positions must
        ' match the type codes, with 0 being the prompt shown when no type is chosen.
        HyTypecmb.Items.Add("Show choices...")
        HyTypecmb.Items.Add("Rational")
        HyTypecmb.Items.Add("Mod. Rational")
        HyTypecmb.Items.Add("NRCS")

        HyTypecmb.SelectedIndex = 0
        HyInputGrid(1, 0) = HyTypecmb
        ' The row is locked so the cell keeps the combo box instead of being edited as text.
        HyInputGrid.Rows(1).IsReadOnly = True

        'Button for compositing C
        ButCompC = New Button
        ButCompC.Content = "..."
        ButCompC.Margin = New Thickness(-3, 1, -2, 1)
        ButCompC.ToolTip = "Composite C/CN"
        HyInputGrid(4, 1) = ButCompC

        'Hydrograph Tc choice
        Tccmb = New ComboBox
        Tccmb.Margin = New Thickness(-2, 1.5, -2, 1.5)
        Tccmb.Padding = New Thickness(5, 2, 0, 0)
        Tccmb.Background = HyInputGrid.Background
        ' SelectedIndex is later set directly from TcMethod(HyNo), so the order of these four
        ' methods must match those codes.
        Tccmb.Items.Add("User")
        Tccmb.Items.Add("TR55")
        Tccmb.Items.Add("Lag")
        Tccmb.Items.Add("Kirpich")
        Tccmb.SelectedIndex = 0
        HyInputGrid(5, 0) = Tccmb

        'Button for computing Tc
        ButLagTR55 = New Button
        ButLagTR55.Content = "..."
        ButLagTR55.Margin = New Thickness(-3, 1, -2, 1)
        ButLagTR55.ToolTip = "Compute Tc"
        HyInputGrid(5, 1) = ButLagTR55
        ' Row 5 holds only the combo and button; whether the Tc value in row 6 is editable is
        ' decided per method in UpdateHyInputGrid.
        HyInputGrid.Rows(5).IsReadOnly = True

        'Return period frequency choice
        HyFrequencycmb = New ComboBox
        HyFrequencycmb.Margin = New Thickness(-2, 1.5, -2, 1.5)
        HyFrequencycmb.Padding = New Thickness(5, 2, 0, 0)
        HyFrequencycmb.IsTabStop = False
        HyFrequencycmb.Background = HyInputGrid.Background
        HyFrequencycmb.Items.Add("Please choose...")
        ' SharedIndex is not a local, so this loop leaves it changed for any other code that uses
        ' it. Item 0 is the prompt and items 1 to Idf are return periods, which lets RtnPd(HyNo)
        ' be used directly as the index.
        For SharedIndex = 1 To Idf
            HyFrequencycmb.Items.Add(GetReturnPeriod(SharedIndex).ToString)
        Next
        ' Defaults to the first return period until UpdateHyInputGrid applies RtnPd.
        HyFrequencycmb.SelectedIndex = 1
        HyInputGrid(8, 0) = HyFrequencycmb
        HyInputGrid.Rows(8).IsReadOnly = True

        ' Mimic "real" width settings
        HyInputGrid.Columns(HyInputGrid.Columns.Count - 1).MinWidth = 1
        ' The last column is star-sized so it fills whatever width the fixed columns leave.
        HyInputGrid.Columns(HyInputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
        UpdateHyInputGrid()
        HyInputGrid.Select(0, 0, False)
    End Sub

    'Update hydrograph data
    Sub UpdateHyInputGrid()
        'Ensure original hydrograph number is in view instead of sorted hydrograph
        HyInputGrid.ColumnHeaders(0, 0) = Format(HyNo, "#0")
        HyInputGrid(0, 0) = HyId(HyNo)
        HyTypecmb.SelectedIndex = HydType(HyNo)

        'March 30, 2016 added entire IF
        If HydType(HyNo) = 0 Then
            'Collapse all group rows
            Dim AllRows As IEnumerable(Of GroupRow)
            AllRows = HyInputGrid.Rows.OfType(Of GroupRow)()
            For Each grow As GroupRow In AllRows
                grow.IsCollapsed = True
            Next
        Else
            'Uncollapse all
            Dim AllRows As IEnumerable(Of GroupRow)
            AllRows = HyInputGrid.Rows.OfType(Of GroupRow)()
            For Each grow As GroupRow In AllRows
                grow.IsCollapsed = False
            Next
        End If

        HyInputGrid(3, 0) = Format(DArea(HyNo), UnitFormat) 'in acres (metric hectare)
        HyLabel.Visibility = Visibility.Hidden
        'Check for registration
        If My.Settings.IsReg = False Then
            Select Case HydType(HyNo)
                Case All.Rational, All.ModRational
                    If GoMetric = True Then
                        DArea(HyNo) = 3
                    Else
                        DArea(HyNo) = 5
                    End If
                Case All.NRCS
                    If GoMetric = True Then
                        DArea(HyNo) = 4
                    Else
                        DArea(HyNo) = 10
                    End If
            End Select
            HyLabel.Visibility = Visibility.Visible
            HyInputGrid(3, 0) = Format(DArea(HyNo), UnitFormat) & "*"
        End If

        'June 3, 2017 changed "0.00" to "0.0"
        If HydType(HyNo) <= All.ModRational Then
            HyInputGrid(6, 0) = Format(TimeOfConcentration(HyNo), "0")
        Else
            HyInputGrid(6, 0) = Format(TimeOfConcentration(HyNo), "0.0")
        End If

        Tccmb.SelectedIndex = TcMethod(HyNo)
        ' With the User method the Tc cell is typed in and the compute button is off; any other
        ' method locks the cell and enables the button.
        Select Case TcMethod(HyNo)
            Case All.TcUser
                ButLagTR55.IsEnabled = False
                HyInputGrid.Rows(6).IsReadOnly = False
            Case Else
                ButLagTR55.IsEnabled = True
                HyInputGrid.Rows(6).IsReadOnly = True
        End Select

        ' Area and C start editable and are locked once any composite slot from 1 to MaxComposite
        ' has both a positive area and a positive coefficient; ButCompC stays enabled either way.
        HyInputGrid.Rows(3).IsReadOnly = False   ' Basin Data 
        HyInputGrid.Rows(4).IsReadOnly = False   ' Basin Data 
        For SharedIndex = 1 To MaxComposite
            If CompA(HyNo, SharedIndex) > 0 And CompC(HyNo, SharedIndex) > 0 Then
                HyInputGrid.Rows(3).IsReadOnly = True   ' Basin Data 
                HyInputGrid.Rows(4).IsReadOnly = True   ' Basin Data 
                Exit For
            End If
        Next

        ButCompC.IsEnabled = True

        Select Case HydType(HyNo)
            Case 0
                HyInputGrid(7, 0) = "Rainfall"

            Case All.Rational, All.ModRational
                HyInputGrid(7, 0) = Path.GetFileNameWithoutExtension(IdfFilename)

            Case All.NRCS    '(arbitrary dimensionless hyeto)
                ' Storm indexes above All.Type4 get their duration appended, e.g. a 24 in StmDur
                ' gives the name followed by " (24 hr)".
                If StormIndex > All.Type4 Then
                    HyInputGrid(7, 0) = DistName(StormIndex) & " (" & StmDur(StormIndex).ToString & " hr)"
                Else
                    HyInputGrid(7, 0) = DistName(StormIndex)
                End If
        End Select

        HyFrequencycmb.SelectedIndex = RtnPd(HyNo)
        ' A negative target flow is clamped to 0 in the array, and 0 is displayed as "Optional"
        ' rather than a number.
        If QT(HyNo) < 0 Then QT(HyNo) = 0
        If QT(HyNo) > 0 Then
            HyInputGrid(10, 0) = Format(QT(HyNo), UnitFormat)
        Else
            HyInputGrid(10, 0) = "Optional"
        End If

        ' The storm duration factor is stored with a floor of 1, e.g. 0.5 is saved as 1 and shown
        ' as "1.00".
        If MRSDF(HyNo) < 1 Then MRSDF(HyNo) = 1
        HyInputGrid(12, 0) = Format(MRSDF(HyNo), "0.00") 'Added June 1, 2015

        ' Rows 11 and 12 are shown only for Modified Rational; for NRCS row 4 is relabelled as a
        ' curve number and formatted without decimals.
        Select Case HydType(HyNo)
            Case 0, All.Rational
                HyInputGrid.RowHeaders(4, 0) = "Runoff Coeff (C) "
                HyInputGrid(4, 0) = Format(RunoffCoefficients(HyNo), "0.00")
                HyInputGrid.Rows(11).Visible = False   ' Modified Rational
                HyInputGrid.Rows(12).Visible = False   ' SDF
            Case All.ModRational
                HyInputGrid.RowHeaders(4, 0) = "Runoff Coeff (C) "
                HyInputGrid(4, 0) = Format(RunoffCoefficients(HyNo), "0.00")
                HyInputGrid.Rows(11).Visible = True   ' Modified Rational
                HyInputGrid.Rows(12).Visible = True  ' SDF
            Case All.NRCS
                HyInputGrid.RowHeaders(4, 0) = "Curve Number (CN) "
                HyInputGrid(4, 0) = Format(RunoffCoefficients(HyNo), "0")
                HyInputGrid.Rows(11).Visible = False   ' Modified Rational
                HyInputGrid.Rows(12).Visible = False   ' SDF
        End Select

        HyInputGrid.Select(0, 0, False)
        UpdateHydList()
        ' HydList is zero-based while HyNo starts at 1.
        HydList.SelectedIndex = HyNo - 1
    End Sub

    Sub SetupHyOutputGrid()
        Dim NPoints As Integer = 0

        ' NPoints stays at 0 when the stored count is zero or negative, so the row loop below
        ' never runs backwards.
        If NPointsHy(HyNo) > NPoints Then NPoints = NPointsHy(HyNo)

        ' Clear all rows and set up the new set of rows
        HyOutputGrid.Rows.Clear()
        ' NPoints + 1 rows cover points 0 through NPoints; UpdateHyOutputGrid rebuilds them with
        ' its own stride.
        For SharedIndex = 1 To NPoints + 1
            HyOutputGrid.Rows.Add(New Row)
        Next
        HyOutputGrid.ColumnHeaders.Rows(0).AllowMerging = True

        'Adjust thickness of the current cell marquee
        HyOutputGrid.Marquee.StrokeThickness = 1

        ' Disable editing
        HyOutputGrid.IsReadOnly = True

        With HyOutputGrid
            .ColumnHeaders.Rows(0).Height = "22"
            .ColumnHeaders.Rows(0).AllowMerging = True
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "Time"
            .ColumnHeaders(0, 1) = "Q"
            .ColumnHeaders(0, 2) = "Volume"

            .ColumnHeaders.Rows(1).Height = "22"
            .ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(1, 0) = "(min)"
            .ColumnHeaders(1, 1) = "(" & UnitQ & ")"
            .ColumnHeaders(1, 2) = "(" & UnitVol & ")"

            'Center all columns
            For SharedIndex = 0 To .Columns.Count - 1
                .Columns(SharedIndex).HorizontalAlignment = HorizontalAlignment.Center
                .Columns(SharedIndex).Width = New GridLength(100)
            Next
        End With

        ' Mimic "real" width settings
        HyOutputGrid.Columns(HyOutputGrid.Columns.Count - 1).MinWidth = 10
        HyOutputGrid.Columns(HyOutputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
    End Sub

    Sub UpdateHyOutputGrid()
        Dim VolCum As Single = 0
        Dim TimeFactor As Integer = 1
        Dim NPoints As Integer = 0

        If NPointsHy(HyNo) > NPoints Then NPoints = NPointsHy(HyNo)

        ' The table is emptied when there are no points or the hydrograph is not marked as
        ' calculated, so stale results are not shown.
        If NPoints <= 0 Or HyCurrentCalc(HyNo) = False Then

            HyOutputGrid.Rows.Clear()

        Else

            ' hydrograph duration (minutes) to hours here
            Dim TimeDisplayFormat As String
            ' NPoints * Dur is the hydrograph length in minutes. Up to MinTrigger every point is
            ' listed in minutes; beyond it only every sixth point is listed and time is shown in
            ' hours, e.g. Dur 5 at point 12 gives 12 * 5 / 60 = "1.00". TimeUnits is a field, so
            ' this choice outlives the call.
            If NPoints * Dur <= MinTrigger Then
                TimeUnits = 1
                HyOutputGrid.ColumnHeaders(1, 0) = "(min)"
                TimeDisplayFormat = "0"
                TimeFactor = 1
            Else
                TimeUnits = 60
                HyOutputGrid.ColumnHeaders(1, 0) = "(hrs)"
                TimeDisplayFormat = "0.00"
                TimeFactor = 6
            End If

            ' Clear all rows and set up the new set of rows
            HyOutputGrid.Rows.Clear()
            ' Rows are counted with the same stride as the fill loop, e.g. NPoints 100 with stride
            ' 6 gives points 0, 6, ... 96, which is 17 rows.
            For SharedIndex = 0 To NPoints Step TimeFactor
                HyOutputGrid.Rows.Add(New Row)
            Next

            Dim r As Integer = -1   'Go zero-based
            For SharedIndex = 0 To NPoints Step TimeFactor
                r = r + 1

                'Load hydrograph values
                HyOutputGrid(r, 0) = Format((SharedIndex * Dur / TimeUnits), TimeDisplayFormat)

                HyOutputGrid(r, 1) = Format(HydrographFlows(SharedIndex, HyNo), UnitFormat)
                ' Volume adds each listed flow times the step length in seconds times the stride,
                ' so with stride 6 one sample stands for six steps, e.g. Q 2, Dur 1 adds 2 * 1 * 6
                ' * 60 = 720; FormatVol picks the display format from the running total.
                VolCum = VolCum + HydrographFlows(SharedIndex, HyNo) * Dur * TimeFactor * 60
                HyOutputGrid(r, 2) = Format(VolCum, FormatVol(VolCum))
            Next SharedIndex
            HyOutputGrid.Select(0, 0)
        End If
    End Sub

#End Region 'Functions

End Class
