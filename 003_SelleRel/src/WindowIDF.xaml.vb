' Runs a tabbed wizard that builds rainfall intensity-duration-frequency curves, one per
' return-period column, and shows them as a chart and a table. Each input route fills the shared
' Min5/Min15/Min30/Min60 and CoeffB/CoeffD/CoeffE/CoeffF arrays, which this class does not
' declare. The routes are 2- and 100-year Hydro35 totals, NOAA Atlas 2 6- and 24-hour values with
' a region, existing 5/15/30/60-minute intensities, or typed coefficients. The three data routes
' end in ComputeBDECoeffs, which fits I = B/(Tc + D)^E for each period. PlotIDF and SetupIDFTable
' only redraw from those arrays, so they run after every compute, apply or open. INeedSavedIDF
' tracks unsaved work, and SaveIDFCurves and the Closing handler act on it.
Imports C1.WPF.C1Chart
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

''' <summary>
''' Compute, plot, and display (I,T) intensity-duration-frequency
''' </summary>
Partial Public Class WindowIDF

    ''' <summary>
    ''' Built in code rather than markup; SetupNOAATable fills its region list and places it in the
    ''' merged row 2 of NOAATable, and its selection becomes HrState when the western curves are
    ''' computed.
    ''' </summary>
    Private WithEvents cmb As New ComboBox
    Private WithEvents textbox As New TextBox
    ''' <summary>
    ''' Set True by the Hydro35 and NOAA Finish buttons before computing. ComputeBDECoeffs clears it
    ''' when the fit succeeds, so a value still True after the compute call tells the caller that
    ''' validation stopped early.
    ''' </summary>
    Private FinishMe As Boolean = False
    ''' <summary>
    ''' Hr601 and Hr606 are written by GetNOAA2Coeffs and become the 60-minute values for the 2-year
    ''' (index 2) and 100-year (index 8) columns in ComputeWesternIDFCurves.
    ''' </summary>
    Private Hr601 As Single
    Private Hr606 As Single
    ''' <summary>
    ''' Y2A through Y100Z hold the regression terms of the selected NOAA region: a constant, a slope
    ''' on the scaled 6-hour value, and an elevation term per hundred units of HrElev.
    ''' </summary>
    Private Y2A As Single
    Private Y2B As Single
    Private Y100A As Single
    Private Y100B As Single
    Private Y2Z As Single
    Private Y100Z As Single
    ''' <summary>
    ''' Reset at the start of each ComputeBDECoeffs run; once True, every later return period in
    ''' that run takes the pure power form B/Tc^E with D = 0.
    ''' </summary>
    Private PowerEq As Boolean = False      'compute FHA coefficients
    ''' <summary>
    ''' Reset at the start of each ComputeBDECoeffs run; once True, ComputeAltBDECoeff returns at
    ''' once for every later period, so the first period that reaches the 15-minute check decides
    ''' the equation form for all of them.
    ''' </summary>
    Private FHAEq As Boolean = False        'relaxed fit, "no significant difference"

    Public Sub New()
        InitializeComponent()

        Dim MyScreenHeight As Double = System.Windows.SystemParameters.WorkArea.Height
        Dim MyScreenWidth As Double = System.Windows.SystemParameters.WorkArea.Width
        Try
            ' A stored rectangle with any positive size is treated as a saved layout; reading the
            ' setting can throw, and the Catch branch then sizes from the work area instead.
            Dim MyPosition As Rect = My.Settings.IDFWindowPosition
            If MyPosition.Width > 0 Or MyPosition.Height > 0 Then
                Me.Top = MyPosition.Top
                Me.Left = MyPosition.Left
                ' Width and height are restored only when the window is not sized to its content,
                ' otherwise the saved size would override the automatic layout.
                If Me.SizeToContent = SizeToContent.Manual Then
                    Me.Width = MyPosition.Width
                    Me.Height = MyPosition.Height
                End If
            Else
                Me.Width = 900
                Me.Height = 605
                ' Centred horizontally, and placed at 40% of the spare height so the window sits
                ' slightly above centre; a screen smaller than 900 by 605 gives negative offsets,
                ' which are clamped to 5.
                Me.Left = (MyScreenWidth - Me.Width) * 0.5
                Me.Top = (MyScreenHeight - Me.Height) * 0.4
                If Me.Top < 0 Then Me.Top = 5
                If Me.Left < 0 Then Me.Left = 5
            End If
        Catch ex As Exception
            Me.Height = MyScreenHeight * 0.85
            ' Width keeps the screen's aspect ratio at 90%; for a 1920 by 1040 work area the
            ' height is 884 and the width is 884 × 1920 × 0.9 / 1040 ≈ 1469.
            Me.Width = (Me.Height * MyScreenWidth) * 0.9 / MyScreenHeight
            Me.Left = (MyScreenWidth - Me.Width) * 0.5
            Me.Top = (MyScreenHeight - Me.Height) * 0.4
            If Me.Top < 0 Then Me.Top = 5
            If Me.Left < 0 Then Me.Left = 5
        End Try
    End Sub

    Private Sub RibbonRain_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles RibbonRain.MouseUp
        Dim TabGroup As Integer = RibbonRain.SelectedIndex
        ' Only the first ribbon tab (index 0, the results view) triggers a redraw; the chart and
        ' table are rebuilt from the shared arrays and the results tab is shown.
        Select Case TabGroup
            Case 0
                PlotIDF()
                SetupIDFTable()
                MainTab.SelectedIndex = 0
                Me.Title = "Rainfall IDF Wizard - " & IdfFilename
        End Select
    End Sub

    Private Sub WindowIDF_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        ' With auto-save on, the file is written to IDFFilePath without asking; otherwise Yes, No
        ' and Cancel decide whether the close goes ahead.
        If MainMod.INeedSavedIDF = True Then
            If AutoSaveIDF = False Then
                Dim response = MessageBox.Show("Save changes to IDF File?", "VeldaTix", MessageBoxButton.YesNoCancel)
                Select Case response
                    Case vbCancel
                        e.Cancel = True
                        Exit Sub
                    Case vbNo
                        '--- discard changes
                    Case vbYes
                        ' If this file dialog is cancelled, the window stays open with the changes
                        ' unsaved.
                        Call SaveIDFDialog()
                        ' SaveIDFCurves clears INeedSavedIDF only after a successful write, so a
                        ' still-set flag means the dialog was cancelled or the write failed, and
                        ' the close is stopped to keep the edits.
                        If MainMod.INeedSavedIDF = True Then
                            e.Cancel = True
                            Exit Sub
                        End If
                End Select
            Else
                SaveIDFCurves()
            End If
        End If
        ' RestoreBounds holds the normal-state rectangle even when the window is maximised or
        ' minimised, so the next constructor run restores a usable size.
        My.Settings.IDFWindowPosition = Me.RestoreBounds
        My.Settings.Save()
    End Sub

    Public Sub SaveIDFDialog()
        Dim saveDialog = New Microsoft.Win32.SaveFileDialog
        saveDialog.DefaultExt = ".idf"
        saveDialog.Filter = "Rainfall file (.idf)|*.idf"
        saveDialog.FileName = MainMod.IdfFilename
        Dim result As Boolean? = saveDialog.ShowDialog()
        If result = True Then
            Dim myFile As String = saveDialog.FileName
            ' The bare file name goes to the window title and the full path to SaveIDFCurves,
            ' which writes to IDFFilePath; both are set before the write.
            MainMod.IdfFilename = System.IO.Path.GetFileName(saveDialog.FileName)
            MainMod.IDFFilePath = saveDialog.FileName
            SaveIDFCurves()
        End If
    End Sub

    Private Sub WindowIDF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        '--- hide ribbon bar to create symmetric padding
        Dim myRoot As Grid = VisualTreeHelper.GetChild(RibbonRain, 0)
        If Not myRoot Is DBNull.Value Then
            myRoot.RowDefinitions(0).Height = New GridLength(0)
        End If

        FinishMe = False

        '--- setup IDFTable grid
        IDFTable.ItemsSource = Nothing
        IDFTable.RowHeaders.Rows.Clear()
        IDFTable.ColumnHeaders.Columns.Clear()
        IDFTable.Rows.Clear()
        IDFTable.Columns.Clear()
        ' The grids get fixed shapes here, and the Setup methods only write into existing cells.
        ' IDFTable has one column per return period and 25 rows (the Cf row plus 24 durations from
        ' 5 to 120 minutes). The Setup methods write eight column headers, so IdfCount must be at
        ' least 8.
        For ItemIndex = 1 To IdfCount
            IDFTable.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next
        For ItemIndex = 1 To 25
            IDFTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next
        SetupIDFTable()

        '--- setup Hydro35 grid
        Hydro35Table.ItemsSource = Nothing
        Hydro35Table.RowHeaders.Rows.Clear()
        Hydro35Table.ColumnHeaders.Columns.Clear()
        Hydro35Table.Rows.Clear()
        Hydro35Table.Columns.Clear()
        For ItemIndex = 1 To 3
            Hydro35Table.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next
        For ItemIndex = 1 To 2
            Hydro35Table.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next
        SetupHydro35Table()

        '--- setup NOAA2 grid
        NOAATable.ItemsSource = Nothing
        NOAATable.RowHeaders.Rows.Clear()
        NOAATable.ColumnHeaders.Columns.Clear()
        NOAATable.Rows.Clear()
        NOAATable.Columns.Clear()
        For ItemIndex = 1 To 2
            NOAATable.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next
        For ItemIndex = 1 To 4
            NOAATable.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next
        ' SetupNOAATable fills the region combo box and is called only here, so its items are
        ' added once per window.
        SetupNOAATable()

        '--- setup existing IdfGrid
        ExistingIDFTable.ItemsSource = Nothing
        ExistingIDFTable.RowHeaders.Rows.Clear()
        ExistingIDFTable.ColumnHeaders.Columns.Clear()
        ExistingIDFTable.Rows.Clear()
        ExistingIDFTable.Columns.Clear()
        For ItemIndex = 1 To IdfCount
            ExistingIDFTable.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next
        For ItemIndex = 1 To 4
            ExistingIDFTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next
        SetupExistingTable()

        '--- setup coefficients grid
        CoeffTable.ItemsSource = Nothing
        CoeffTable.RowHeaders.Rows.Clear()
        CoeffTable.ColumnHeaders.Columns.Clear()
        CoeffTable.Rows.Clear()
        CoeffTable.Columns.Clear()
        For ItemIndex = 1 To IdfCount
            CoeffTable.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next
        For ItemIndex = 1 To 5
            CoeffTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next
        SetupCoeffTable()

        '--- setup Idf chart
        PlotIDF()
        Me.Title = "Rainfall IDF Wizard - " & IdfFilename
        ChartTitle.Text = IDFChartTitle
    End Sub

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs) Handles btnNew.Click
        ' Tab 1 is the method-choice page of the wizard. The previous IDFDevMethod preselects the
        ' matching option: 1 to 3 pick existing points, 4 picks B/D/E coefficients, and 5 picks
        ' polynomial coefficients.
        MainTab.SelectedIndex = 1
        FinishMe = False
        Select Case MainMod.IDFDevMethod    'default options - selected IDFDevMethod
            Case 1, 2, 3
                OptionExistingPts.IsChecked = True
            Case 4
                OptionCoeff.IsChecked = True
                OptionCoeffBDE.IsChecked = True
            Case 5
                OptionCoeff.IsChecked = True
                OptionCoeffPoly.IsChecked = True
        End Select
        ' Sub-options are enabled only while their parent option is checked; the three option
        ' Click handlers below repeat these four lines so the enabled state follows every change.
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub

    Private Sub OptionMapData_Click(sender As Object, e As RoutedEventArgs) Handles OptionMapData.Click
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub
    Private Sub OptionCoeff_Click(sender As Object, e As RoutedEventArgs) Handles OptionCoeff.Click
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub
    Private Sub OptionExistingPts_Click(sender As Object, e As RoutedEventArgs) Handles OptionExistingPts.Click
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub

    Private Sub Btn1Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn1Next.Click
        ' Tab order is 2 Hydro35, 3 NOAA, 4 existing intensities, 5 coefficients. The existing and
        ' coefficient tables are refreshed first because their labels, read-only state and row
        ' headings depend on the options just chosen.
        If OptionMapData.IsChecked Then
            If OptionHydro35.IsChecked Then
                MainTab.SelectedIndex = 2
                '--- Hydro35
            ElseIf OptionNOAA.IsChecked Then
                MainTab.SelectedIndex = 3
                '--- Western NOAA2
            End If
        ElseIf OptionExistingPts.IsChecked Then
            SetupExistingTable()
            MainTab.SelectedIndex = 4
            '--- Existing Idf table
        ElseIf OptionCoeff.IsChecked Then
            SetupCoeffTable()
            MainTab.SelectedIndex = 5
            '--- Coefficient table
        End If
    End Sub

    Private Sub Btn2Back_Click(sender As Object, e As RoutedEventArgs) Handles Btn2Back.Click
        MainTab.SelectedIndex = 1
    End Sub

    ''' <summary>
    ''' Shows the stored 2-year (index 2) and 100-year (index 8) values for the 5-, 15- and
    ''' 60-minute durations; the two rows are what ComputeIDFHydro35 reads back.
    ''' </summary>
    Public Sub SetupHydro35Table()
        '--- setup Hydro35Table
        With Hydro35Table
            .RowHeaders.Columns(0).Width = New GridLength(100)
            .RowHeaders.Columns(0).HorizontalAlignment = HorizontalAlignment.Right
            For ItemIndex = 1 To 3   'columns
                .Columns(ItemIndex - 1).Width = New GridLength(80)
                .Columns(ItemIndex - 1).HorizontalAlignment = HorizontalAlignment.Center
            Next
            .ColumnHeaders.Rows(0).Height = "35"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "5-min"
            .ColumnHeaders(0, 1) = "15-min"
            .ColumnHeaders(0, 2) = "60-min"
            '--- row headers
            .RowHeaders(0, 0) = "2-year (" & UnitIn & ")"
            .RowHeaders(1, 0) = "100-year (" & UnitIn & ")"
        End With
        For X As Integer = 0 To 1   'rows
            Hydro35Table.Rows(X).Height = "28"
        Next
        ' Min5(2) and Min5(8) are printed as they stand in the shared arrays, and GetFormat
        ' chooses the number format from each value.
        Hydro35Table(0, 0) = Format(Min5(2), GetFormat(Min5(2)))
        Hydro35Table(0, 1) = Format(Min15(2), GetFormat(Min15(2)))
        Hydro35Table(0, 2) = Format(Min60(2), GetFormat(Min60(2)))

        Hydro35Table(1, 0) = Format(Min5(8), GetFormat(Min5(8)))
        Hydro35Table(1, 1) = Format(Min15(8), GetFormat(Min15(8)))
        Hydro35Table(1, 2) = Format(Min60(8), GetFormat(Min60(8)))
        Hydro35Label3.Content = "Note: Enter rainfall amounts in total " & UnitIn & "."
    End Sub

    Private Sub Btn3Back_Click(sender As Object, e As RoutedEventArgs) Handles Btn3Back.Click
        MainTab.SelectedIndex = 1
    End Sub

    Public Sub SetupNOAATable()
        '--- setup NOAATable
        With (NOAATable)
            .RowHeaders.Columns(0).Width = New GridLength(102)
            .RowHeaders.Columns(0).HorizontalAlignment = HorizontalAlignment.Right
            For ItemIndex = 1 To 2   'columns
                .Columns(ItemIndex - 1).Width = New GridLength(79)
            Next
            .ColumnHeaders.Rows(0).Height = "35"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "6-hour"
            .ColumnHeaders(0, 1) = "24-hour"
            .RowHeaders(0, 0) = "2-year (" & UnitIn & ")"
            .RowHeaders(1, 0) = "100-year (" & UnitIn & ")"
            .RowHeaders(3, 0) = "Ave. elevation (" & UnitFeet & ")"
            .RowHeaders(2, 0) = "State-Region"
        End With
        For X As Integer = 0 To 3   'rows
            NOAATable.Rows(X).Height = "28"
        Next
        NOAATable.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        NOAATable.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
        NOAATable.Rows(2).HorizontalAlignment = HorizontalAlignment.Center
        NOAATable.Rows(3).HorizontalAlignment = HorizontalAlignment.Left

        ' The index is set before any items exist; the real selection is made at the end of the
        ' method.
        cmb.SelectedIndex = 0
        cmb.Margin = New Thickness(0, 3, 0, 3)
        cmb.Items.Add("Please choose...")
        cmb.Items.Add("Colorado-1")
        cmb.Items.Add("Colorado-2")
        cmb.Items.Add("Colorado-3")
        cmb.Items.Add("Colorado-4")
        cmb.Items.Add("Wyoming-1")
        cmb.Items.Add("Wyoming-2")
        cmb.Items.Add("Wyoming-3")
        cmb.Items.Add("Montana-1")
        cmb.Items.Add("Montana-2")
        cmb.Items.Add("Montana-3")
        cmb.Items.Add("Montana-4")
        cmb.Items.Add("Idaho-1")
        cmb.Items.Add("Idaho-2")
        cmb.Items.Add("Idaho-3")
        cmb.Items.Add("Oregon-1")
        cmb.Items.Add("Oregon-2")
        cmb.Items.Add("Oregon-3")
        cmb.Items.Add("Oregon-4")
        cmb.Items.Add("Oregon-5")
        cmb.Items.Add("Washington-1")
        cmb.Items.Add("Washington-2")
        cmb.Items.Add("Washington-3")
        cmb.Items.Add("Washington-4")
        ToolTipService.SetToolTip(cmb, "Select State and Region. See NOAA Atlas 2.")

        ' The same combo box object is put in both cells of row 2, and merging makes it span the
        ' row.
        NOAATable(2, 0) = cmb
        NOAATable(2, 1) = cmb
        NOAATable.Rows(2).AllowMerging = True

        '--- Set the IGridCellFactory
        NOAATable.CellFactory = New MyCellFactory()
        NOAATable(0, 0) = Format(Hour1Value, GetFormat(Hour1Value))
        NOAATable(1, 0) = Format(Hour2Value, GetFormat(Hour2Value))
        NOAATable(0, 1) = Format(Hour3Value, GetFormat(Hour3Value))
        NOAATable(1, 1) = Format(Hour4Value, GetFormat(Hour4Value))
        ' Both cells of row 3 get the elevation so the merged row shows one value;
        ' ComputeWesternIDFCurves reads only cell (3,0).
        NOAATable(3, 0) = Format(HrElev, GetFormat(HrElev))
        NOAATable(3, 1) = Format(HrElev, GetFormat(HrElev))
        NOAATable.Rows(3).AllowMerging = True
        ' IndexOf returns -1 when HrState is not in the list, so Math.Max falls back to the
        ' "Please choose..." entry.
        cmb.SelectedIndex = Math.Max(0, cmb.Items.IndexOf(HrState))
        NOAALabel3.Content = "Note: Enter rainfall amounts in total " & UnitIn & "."
    End Sub

    Private Sub Btn4Back_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Back.Click
        ' Returns to the data page that produced the computed intensities; for existing points it
        ' goes back to the method page.
        If OptionMapData.IsChecked Then
            If OptionHydro35.IsChecked Then
                MainTab.SelectedIndex = 2
            ElseIf OptionNOAA.IsChecked Then
                MainTab.SelectedIndex = 3
            End If
        ElseIf OptionExistingPts.IsChecked Then
            MainTab.SelectedIndex = 1
        End If
    End Sub

    Public Sub SetupIDFTable()
        '--- setup IDFTable
        With IDFTable
            .RowHeaders.Columns(0).Width = New GridLength(123)
            .RowHeaders.Columns(0).HorizontalAlignment = HorizontalAlignment.Right
            ' Each column's width and alignment are set for all IdfCount columns before the eight
            ' fixed return-period headers are written.
            For ItemIndex = 1 To IdfCount
                .Columns(ItemIndex - 1).Width = New GridLength(70)
                .Columns(ItemIndex - 1).HorizontalAlignment = HorizontalAlignment.Center
            Next
            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "1-yr"
            .ColumnHeaders(0, 1) = "2-yr"
            .ColumnHeaders(0, 2) = "3-yr"
            .ColumnHeaders(0, 3) = "5-yr"
            .ColumnHeaders(0, 4) = "10-yr"
            .ColumnHeaders(0, 5) = "25-yr"
            .ColumnHeaders(0, 6) = "50-yr"
            .ColumnHeaders(0, 7) = "100-yr"
            .RowHeaders(0, 0) = "Correction Factor, Cf"
            ' Row headers 1 to 24 read 5-min to 120-min (ItemIndex × 5), matching the QIndex loop
            ' below.
            For ItemIndex = 1 To 24
                .RowHeaders(ItemIndex, 0) = (ItemIndex * 5).ToString & "-min"
            Next
        End With
        For ItemIndex = 0 To 24
            IDFTable.Rows(ItemIndex).Height = "26"
        Next

        Dim Intens As Single
        Dim rowX As Integer
        '--- Fill table with the computed intensities
        For ItemIndex = 1 To IdfCount
            IDFTable(0, ItemIndex - 1) = Format(IdfScaleFactor(ItemIndex), "0.00")
            rowX = 0
            ' rowX climbs with QIndex, so row 1 is 5 minutes and row 24 is 120 minutes; Intensity
            ' gives the value for the return period and duration.
            For QIndex = 5 To 120 Step 5
                rowX = rowX + 1
                Intens = Intensity(ItemIndex, QIndex)
                IDFTable(rowX, ItemIndex - 1) = Format(Intens, GetFormat(Intens))
            Next
        Next
        '--- show equation formula
        Select Case IdfType
            Case "FHA"
                TableLabel.Content = "I = B/(Tc + D) ^ E"
            Case "Poly"
                TableLabel.Content = "I = A + BX + CX^2 + DX^3"
        End Select
        SmallTableLabel.Content = "Note: Rainfall intensities in " & UnitIn & "/hr."
    End Sub

    Public Sub SetupExistingTable()
        With ExistingIDFTable
            .RowHeaders.Columns(0).Width = New GridLength(96)
            .RowHeaders.Columns(0).HorizontalAlignment = HorizontalAlignment.Right
            For ItemIndex = 1 To IdfCount
                .Columns(ItemIndex - 1).Width = New GridLength(70)
                .Columns(ItemIndex - 1).HorizontalAlignment = HorizontalAlignment.Center
            Next
            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "1-yr"
            .ColumnHeaders(0, 1) = "2-yr"
            .ColumnHeaders(0, 2) = "3-yr"
            .ColumnHeaders(0, 3) = "5-yr"
            .ColumnHeaders(0, 4) = "10-yr"
            .ColumnHeaders(0, 5) = "25-yr"
            .ColumnHeaders(0, 6) = "50-yr"
            .ColumnHeaders(0, 7) = "100-yr"
            .RowHeaders(0, 0) = "5-min"
            .RowHeaders(1, 0) = "15-min"
            .RowHeaders(2, 0) = "30-min"
            .RowHeaders(3, 0) = "60-min"
        End With
        For ItemIndex = 0 To 3
            ExistingIDFTable.Rows(ItemIndex).Height = "26"
        Next
        ' The four rows hold the 5-, 15-, 30- and 60-minute intensities that Btn4Apply_Click reads
        ' back into Min5, Min15, Min30 and Min60 by the same row numbers.
        For ItemIndex = 1 To IdfCount
            ExistingIDFTable(0, ItemIndex - 1) = Format(Intensity(ItemIndex, 5), GetFormat(Intensity(ItemIndex, 5)))
            ExistingIDFTable(1, ItemIndex - 1) = Format(Intensity(ItemIndex, 15), GetFormat(Intensity(ItemIndex, 15)))
            ExistingIDFTable(2, ItemIndex - 1) = Format(Intensity(ItemIndex, 30), GetFormat(Intensity(ItemIndex, 30)))
            ExistingIDFTable(3, ItemIndex - 1) = Format(Intensity(ItemIndex, 60), GetFormat(Intensity(ItemIndex, 60)))
        Next
        ' The table can be edited only on the existing-points route; after a Hydro35 or NOAA
        ' compute it shows the derived values read-only, and Clear is disabled to match.
        If OptionExistingPts.IsChecked Then
            ExistingLabel.Content = "Enter Intensities from Existing IDF Curves or NOAA Atlas 14"
            ExistingIDFLabel.Content = "Note: Enter rainfall intensities in " & UnitIn & "/hr."
            ExistingIDFTable.IsReadOnly = False
            Btn4Clear.IsEnabled = True
            '--- open for table editing
            ExistingIDFTable.ShowMarquee = True
        Else
            ExistingIDFTable.IsReadOnly = True
            Btn4Clear.IsEnabled = False
            '--- prevent table editing
            ExistingIDFTable.ShowMarquee = False
            ExistingIDFLabel.Content = "Note: Rainfall intensities in " & UnitIn & "/hr."
            If OptionHydro35.IsChecked Then
                ExistingLabel.Content = "Computed Intermediate Intensity Values"
            ElseIf OptionNOAA.IsChecked Then
                ExistingLabel.Content = "Computed Intermediate Intensity Values"
            End If
        End If
        ' Apply stays disabled until a cell edit or an import enables it, so ComputeBDECoeffs runs
        ' only on changed data.
        Btn4Apply.IsEnabled = False
    End Sub

    Public Sub SetupCoeffTable()
        With CoeffTable
            .RowHeaders.Columns(0).Width = New GridLength(80)
            .RowHeaders.Columns(0).HorizontalAlignment = HorizontalAlignment.Right
            For ItemIndex = 1 To IdfCount
                .Columns(ItemIndex - 1).Width = New GridLength(72)
                .Columns(ItemIndex - 1).HorizontalAlignment = HorizontalAlignment.Center
            Next
            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "1-yr"
            .ColumnHeaders(0, 1) = "2-yr"
            .ColumnHeaders(0, 2) = "3-yr"
            .ColumnHeaders(0, 3) = "5-yr"
            .ColumnHeaders(0, 4) = "10-yr"
            .ColumnHeaders(0, 5) = "25-yr"
            .ColumnHeaders(0, 6) = "50-yr"
            .ColumnHeaders(0, 7) = "100-yr"
            ' Row meanings follow the equation: for the polynomial, rows 1 to 4 are A, B, C and D;
            ' for B/(Tc + D)^E, rows 1 to 3 are B, D and E and row 4 is unused.
            If OptionCoeff.IsChecked = True And OptionCoeffPoly.IsChecked = True Then
                .RowHeaders(0, 0) = "Cf"
                .RowHeaders(1, 0) = "A"
                .RowHeaders(2, 0) = "B"
                .RowHeaders(3, 0) = "C"
                .RowHeaders(4, 0) = "D"
            Else
                .RowHeaders(0, 0) = "Cf"
                .RowHeaders(1, 0) = "B"
                .RowHeaders(2, 0) = "D"
                .RowHeaders(3, 0) = "E"
                .RowHeaders(4, 0) = ""
            End If
        End With
        For ItemIndex = 0 To 4
            CoeffTable.Rows(ItemIndex).Height = "26"
        Next

        ' Rows map to arrays by position, not by letter: polynomial A sits in CoeffB, B in CoeffD,
        ' C in CoeffE and D in CoeffF. BtnCoeffApply_Click reads them back the same way.
        For ItemIndex = 1 To IdfCount
            CoeffTable(0, ItemIndex - 1) = Format(IdfScaleFactor(ItemIndex), "0.00")
            CoeffTable(1, ItemIndex - 1) = Format(CoeffB(ItemIndex), "0.0000")
            CoeffTable(2, ItemIndex - 1) = Format(CoeffD(ItemIndex), "0.0000")
            CoeffTable(3, ItemIndex - 1) = Format(CoeffE(ItemIndex), "0.0000")
            If OptionCoeff.IsChecked = True And OptionCoeffPoly.IsChecked = True Then
                CoeffTable(4, ItemIndex - 1) = Format(CoeffF(ItemIndex), "0.0000")
            Else
                ' A "-" cell is later read by Val as 0, so applying in B/D/E mode stores CoeffF =
                ' 0.
                CoeffTable(4, ItemIndex - 1) = "-"
            End If
        Next
        If OptionCoeff.IsChecked Then
            '--- User should manually enter best coefficients.  Values computed form combining IDF eqs.
            If OptionCoeffBDE.IsChecked Then
                CoeffLabel.Content = "Enter Known Equation Coefficients, I = B/(Tc + D)^E"
            Else    '--- OptionCoeffPoly.IsChecked
                CoeffLabel.Content = "Enter Known Equation Coefficients, I = (A + BX + CX^2 + DX^3)"
            End If
        Else
            CoeffLabel.Content = "Computed IDF Equation Coefficients, I = B/(Tc + D)^E"
        End If
        '--- disable toolbar buttons until user commits changes
        BtnCoeffApply.IsEnabled = False
        BtnCoeffFinish.IsEnabled = True
        BtnCoeffNext.IsEnabled = False
    End Sub

    Public Sub ComputeIDFHydro35()
        ' Val reads the leading number of each cell and gives 0 for text, so a blank or
        ' non-numeric cell fails the positive-value check below.
        Min5(2) = Val(Hydro35Table(0, 0))
        Min15(2) = Val(Hydro35Table(0, 1))
        Min60(2) = Val(Hydro35Table(0, 2))
        Min5(8) = Val(Hydro35Table(1, 0))
        Min15(8) = Val(Hydro35Table(1, 1))
        Min60(8) = Val(Hydro35Table(1, 2))
        '--- check for data errors
        For ItemIndex = 2 To 8 Step 6
            If Min5(ItemIndex) <= 0 Or Min15(ItemIndex) <= 0 Or Min60(ItemIndex) <= 0 Then
                MainMod.Msg = "Precipitation value(s) out of realistic range."
                MsgBox(MainMod.Msg, MsgBoxStyle.Exclamation, "Data Error")
                Exit Sub
            End If
        Next
        For ItemIndex = 2 To 8 Step 6
            ' Totals must grow with duration. If 5-minute > 15-minute > 60-minute, for example 0.9
            ' > 0.6 > 0.4, the values look like intensities and are rejected.
            If Min5(ItemIndex) > Min15(ItemIndex) And Min15(ItemIndex) > Min60(ItemIndex) Then
                MainMod.Msg = "Data values appear to be intensity rather than total " & UnitIn & "."
                MsgBox(MainMod.Msg, MsgBoxStyle.Exclamation, "Data Error")
                Exit Sub
            End If
        Next
        '--- enter values into matrix
        Min5(1) = 0
        Min15(1) = 0
        Min60(1) = 0
        Min5(3) = 0
        Min15(3) = 0
        Min60(3) = 0
        ' Array.Clear(Min30, 0, IdfCount) clears elements 0 to IdfCount − 1. Array.Clear(Min5, 4,
        ' 4) clears elements 4 to 7, the slots filled next.
        Array.Clear(Min30, 0, IdfCount)
        Array.Clear(Min5, 4, 4)
        Array.Clear(Min15, 4, 4)
        Array.Clear(Min60, 4, 4)
        ' Periods 4 to 7 are weighted blends of the 100-year and 2-year totals. For example,
        ' Min5(8) = 0.9 and Min5(2) = 0.4 give Min5(4) = 0.278 × 0.9 + 0.674 × 0.4 ≈ 0.520.
        Min5(4) = (0.278 * Min5(8) + 0.674 * Min5(2))
        Min5(5) = (0.449 * Min5(8) + 0.496 * Min5(2))
        Min5(6) = (0.669 * Min5(8) + 0.293 * Min5(2))
        Min5(7) = (0.835 * Min5(8) + 0.146 * Min5(2))
        Min15(4) = (0.278 * Min15(8) + 0.674 * Min15(2))
        Min15(5) = (0.449 * Min15(8) + 0.496 * Min15(2))
        Min15(6) = (0.669 * Min15(8) + 0.293 * Min15(2))
        Min15(7) = (0.835 * Min15(8) + 0.146 * Min15(2))
        Min60(4) = (0.278 * Min60(8) + 0.674 * Min60(2))
        Min60(5) = (0.449 * Min60(8) + 0.496 * Min60(2))
        Min60(6) = (0.669 * Min60(8) + 0.293 * Min60(2))
        Min60(7) = (0.835 * Min60(8) + 0.146 * Min60(2))

        For ItemIndex = 1 To IdfCount
            Select Case ItemIndex
                Case 2, 4, 5, 6, 7, 8
                    ' The 30-minute total is not entered, so it is blended from the 60- and
                    ' 15-minute totals with weights summing to 1.
                    Min30(ItemIndex) = 0.49 * Min60(ItemIndex) + 0.51 * Min15(ItemIndex)
            End Select
        Next
        For ItemIndex = 1 To IdfCount
            Select Case ItemIndex
                Case 2, 4, 5, 6, 7, 8
                    ' Totals become intensities per hour by scaling to 60 minutes: ×12 for 5
                    ' minutes, ×4 for 15 and ×2 for 30. The 60-minute total already equals its
                    ' hourly intensity. For example, 0.520 over 5 minutes becomes 6.24 per hour.
                    Min5(ItemIndex) = Min5(ItemIndex) * 12
                    Min15(ItemIndex) = Min15(ItemIndex) * 4
                    Min30(ItemIndex) = Min30(ItemIndex) * 2
            End Select
        Next

        ' The fit also refreshes the existing table and moves to its tab. When FinishMe is set, it
        ' moves to the results tab instead.
        ComputeBDECoeffs()  'FHA equations
    End Sub

    Public Sub ComputeWesternIDFCurves()
        '--- compute western IDF curves using Rodwell Jones, et al.
        Hour1Value = Val(NOAATable(0, 0))
        Hour2Value = Val(NOAATable(1, 0))
        Hour3Value = Val(NOAATable(0, 1))
        Hour4Value = Val(NOAATable(1, 1))
        HrElev = Val(NOAATable(3, 0))
        '--- NOAATable(3,0) = (3,1) when merged, always returns 0 at (3,1)
        Dim Tc As Single
        HrState = cmb.SelectedItem
        ' The check that all four values are positive also keeps the Hour3Value, Hour4Value and
        ' Hour1Value divisors in GetNOAA2Coeffs from being zero.
        If Hour1Value <= 0 Or Hour2Value <= 0 Or Hour3Value <= 0 Or Hour4Value <= 0 Then
            MainMod.Msg = "Value(s) out of realistic range."
            MsgBox(MainMod.Msg, MsgBoxStyle.Exclamation, "Data Error")
            Exit Sub
        End If
        '--- apply NOAA 3-polygon method
        If Val(Right(HrState, 1)) = 0 Then
            MainMod.Msg = "Please select a State"
            MsgBox(MainMod.Msg, MsgBoxStyle.Exclamation, "Data Error")
            Exit Sub
        End If
        Select Case HrState
            ' These regions need no elevation, matching the "Not required" list in
            ' cmb_DropDownClosed. When elevation shows that text, Val gives HrElev = 0, which
            ' passes here.
            Case "Colorado-2", "Idaho-1", "Idaho-3", "Oregon-2", "Oregon-3", "Oregon-4", "Oregon-5", "Washington-2", "Washington-3", "Washington-4"
                'do nothing for now
            Case Else
                If HrElev <= 0 Then
                    MainMod.Msg = "Please enter Average Elevation."
                    MsgBox(MainMod.Msg, MsgBoxStyle.Exclamation, "Data Error")
                    Exit Sub
                End If
        End Select

        Min5(1) = 0
        Min15(1) = 0
        Min60(1) = 0
        Min5(3) = 0
        Min15(3) = 0
        Min60(3) = 0
        Array.Clear(Min30, 0, IdfCount)
        Array.Clear(Min5, 4, 4)
        Array.Clear(Min15, 4, 4)
        Array.Clear(Min60, 4, 4)

        GetNOAA2Coeffs(HrState)
        Min60(2) = Hr601
        ' Here Tc is a step size, not a duration. The 100-year value lies 4.9 steps above the
        ' 2-year value. For example, Hr601 = 1.0 and Hr606 = 2.47 give Tc = 0.3, so Min60(4) =
        ' 1.366, (5) = 1.645, (6) = 1.96 and (7) = 2.23.
        Tc = (Hr606 - Hr601) / 4.9
        Min60(4) = Min60(2) + 1.22 * Tc
        Min60(5) = Min60(2) + 2.15 * Tc
        Min60(6) = Min60(2) + 3.2 * Tc
        Min60(7) = Min60(2) + 4.1 * Tc
        Min60(8) = Hr606
        For ItemIndex = 1 To 8
            Select Case ItemIndex
                Case 2, 4, 5, 6, 7, 8
                    ' Shorter durations are fixed fractions of the 60-minute depth (0.29, 0.57 and
                    ' 0.79), scaled to hourly intensity. For example, a 60-minute value of 1.0
                    ' gives 5-, 15- and 30-minute intensities of 3.48, 2.28 and 1.58.
                    Min5(ItemIndex) = Min60(ItemIndex) * 0.29 * 12
                    Min30(ItemIndex) = Min60(ItemIndex) * 0.79 * 2
                    Min15(ItemIndex) = Min60(ItemIndex) * 0.57 * 4
            End Select
        Next
        ComputeBDECoeffs()  'FHA equations
    End Sub

    Public Sub GetNOAA2Coeffs(ByVal State As String)
        ' Each region group sets its terms and then two results. Hr601 is the constant plus the
        ' slope times Hour1Value × (Hour1Value / Hour3Value). Hr606 is the constant plus the slope
        ' times Hour2Value × (Hour2Value / Hour4Value), plus an elevation term where the region
        ' has one.
        Select Case State
            Case "Colorado-1", "Wyoming-3"
                Y2A = 0.218 : Y2B = 0.709 : Y2Z = 0.000
                Y100A = 1.897 : Y100B = 0.439 : Y100Z = -0.008
                Hr601 = Y2A + Y2B * Hour1Value * (Hour1Value / Hour3Value)
                ' HrElev is divided by 100, so the elevation coefficient applies per hundred
                ' units. For example, 6000 with Y100Z = -0.008 lowers Hr606 by 0.48.
                Hr606 = Y100A + Y100B * Hour2Value * (Hour2Value / Hour4Value) + Y100Z * (HrElev / 100)     'NOAA 601 and 606
            Case "Colorado-2"
                Y2A = -0.011 : Y2B = 0.942 : Y2Z = 0.000
                Y100A = 0.494 : Y100B = 0.755 : Y100Z = 0.000
                Hr601 = Y2A + Y2B * Hour1Value * (Hour1Value / Hour3Value)
                Hr606 = Y100A + Y100B * Hour2Value * (Hour2Value / Hour4Value)
            Case "Colorado-3", "Wyoming-2", "Montana-2"
                Y2A = 0.019 : Y2B = 0.711 : Y2Z = 0.000
                Y100A = 0.338 : Y100B = 0.67 : Y100Z = 0.001
                Hr601 = Y2A + Y2B * Hour1Value * (Hour1Value / Hour3Value)
                Hr606 = Y100A + Y100B * Hour2Value * (Hour2Value / Hour4Value) + Y100Z * (HrElev / 100)     'NOAA 601 and 606
            Case "Colorado-4", "Wyoming-1", "Montana-1"
                Y2A = 0.028 : Y2B = 0.89 : Y2Z = 0.000
                Y100A = 0.671 : Y100B = 0.757 : Y100Z = -0.003
                Hr601 = Y2A + Y2B * Hour1Value * (Hour1Value / Hour3Value)
                Hr606 = Y100A + Y100B * Hour2Value * (Hour2Value / Hour4Value) + Y100Z * (HrElev / 100)     'NOAA 601 and 606
            Case "Idaho-1", "Oregon-2", "Washington-2"
                Y2A = 0.077 : Y2B = 0.715 : Y2Z = 0.000
                Y100A = 0.187 : Y100B = 0.833 : Y100Z = 0.000
                Hr601 = Y2A + Y2B * Hour1Value * (Hour1Value / Hour3Value) - 0.00012944571359865337
                Hr606 = Y100A + Y100B * Hour2Value * (Hour2Value / Hour4Value)
            Case "Idaho-2", "Oregon-1", "Washington-1"
                Y2A = 0.019 : Y2B = 0.711 : Y2Z = 0.001
                Y100A = 0.338 : Y100B = 0.67 : Y100Z = 0.001
                Hr601 = Y2A + Y2B * Hour1Value * (Hour1Value / Hour3Value) + Y2Z * (HrElev / 100)
                Hr606 = Y100A + Y100B * Hour2Value * (Hour2Value / Hour4Value) + Y100Z * (HrElev / 100)     'NOAA 601 and 606
            Case "Idaho-3"
                Y2A = 0.005 : Y2B = 0.852 : Y2Z = 0.000
                Y100A = 0.322 : Y100B = 0.789 : Y100Z = 0.000
                Hr601 = Y2A + Y2B * Hour1Value * (Hour1Value / Hour3Value)
                Hr606 = Y100A + Y100B * Hour2Value * (Hour2Value / Hour4Value)
            Case "Oregon-3", "Washington-3"
                Y2A = 0.157 : Y2B = 0.513 : Y2Z = 0.000
                Y100A = 0.324 : Y100B = 0.752 : Y100Z = 0.000
                Hr601 = Y2A + Y2B * Hour1Value * (Hour1Value / Hour3Value)
                ' In this group the 100-year value is built from the computed Hr601 scaled by the
                ' ratio of 100-year to 2-year 6-hour depths, not from the 24-hour ratio.
                Hr606 = Y100A + Y100B * Hr601 * (Hour2Value / Hour1Value)
            Case "Oregon-4"
                Y2A = 0.16 : Y2B = 0.52 : Y2Z = 0.000
                Y100A = 0.177 : Y100B = 0.965 : Y100Z = 0.000
                Hr601 = Y2A + Y2B * Hour1Value * (Hour1Value / Hour3Value)
                Hr606 = Y100A + Y100B * Hr601 * (Hour2Value / Hour1Value)
            Case "Oregon-5", "Washington-4"
                Y2A = 0.005 : Y2B = 0.852 : Y2Z = 0.000
                Y100A = 0.322 : Y100B = 0.789 : Y100Z = 0.000
                Hr601 = Y2A + Y2B * Hour1Value * (Hour1Value / Hour3Value)
                Hr606 = Y100A + Y100B * Hour2Value * (Hour2Value / Hour4Value)
        End Select
    End Sub

    Public Sub ComputeBDECoeffs()
        ' Both flags are cleared so that the first period that reaches ComputeAltBDECoeff chooses
        ' the equation form for this whole run.
        PowerEq = False
        FHAEq = False
        Dim Tc, LnB, Lambda, I60, P60, PH6, Dur, LnSlope, CurveSlope, SlopeE, ITc, BCoeff As Single
        For ItemIndex = 1 To IdfCount
            ' Only the 5-, 30- and 60-min values enter the fit; the 15-min value is the check in
            ' ComputeAltBDECoeff. A period lacking any of 5, 15, 30 or 60 min gets B = D = E = 0.
            If Min5(ItemIndex) > 0 And Min15(ItemIndex) > 0 And Min30(ItemIndex) > 0 And Min60(ItemIndex) > 0 Then
                Tc = 0.1
                Do   'solve for durations when curves are parallel
                    If Tc > 1000 Then
                        MainMod.Msg = "No Solution: Values may be non-uniform or unrealistic." & vbCr & "Values should increase with return period."
                        MsgBox(MainMod.Msg, MsgBoxStyle.Exclamation, "Data Error")
                        ' This exit skips the IdfType, INeedSavedIDF and tab updates below and
                        ' leaves FinishMe set, so the Finish handlers stop without plotting.
                        Exit Sub
                    End If
                    LnB = Math.Log(5 + Tc)      '5 minute duration
                    I60 = Math.Log(Min5(ItemIndex))     '5-minute intensity
                    Lambda = Math.Log(30 + Tc)    '30 minute duration
                    P60 = Math.Log(Min30(ItemIndex))      'intensity at 30 minutes
                    PH6 = Math.Log(60 + Tc)    'hour duration
                    Dur = Math.Log(Min60(ItemIndex))      '60-minute intensity
                    '--- slope of FHA curves will be the same in section I-D
                    LnSlope = (I60 - P60) / (Lambda - LnB)
                    CurveSlope = (P60 - Dur) / (PH6 - Lambda)
                    SlopeE = (P60 - Dur) / (PH6 - Lambda)

                    If LnSlope >= CurveSlope Then
                        Exit Do
                    End If
                    Tc = Tc + 0.1F
                Loop Until Tc > 1001

                '--- compute BDE coefficients; compute actual (B, D, E) coefficients.
                ITc = SlopeE * PH6 + Dur
                BCoeff = Math.Exp(ITc)
            Else
                Tc = 0
                SlopeE = 0
                ITc = 0
                BCoeff = 0
            End If
            CoeffB(ItemIndex) = BCoeff
            CoeffD(ItemIndex) = Tc
            CoeffE(ItemIndex) = SlopeE
            ' Runs for every period, after its B, D and E are stored; it may replace them with a
            ' power fit using D = 0.
            ComputeAltBDECoeff(ItemIndex)
        Next
        IdfType = "FHA"
        INeedSavedIDF = True

        ' Refreshing the existing table also disables Apply, so Finish and Next are re-enabled
        ' here to allow moving on.
        SetupExistingTable()    'refresh values and clear table
        Btn4Apply.IsEnabled = False
        Btn4Finish.IsEnabled = True
        Btn4Next.IsEnabled = True

        ' The Finish path goes straight to the results; the Next path shows the computed
        ' intermediate intensities first.
        If FinishMe Then
            FinishMe = False
            MainTab.SelectedIndex = 0   'IDF tab
            PlotIDF()
            SetupIDFTable()
        Else
            MainTab.SelectedIndex = 4   'ExistingPts tab
        End If
    End Sub

    Private Sub ComputeAltBDECoeff(ByVal RetPd As Integer)
        'method to compute BDE from published 15/30 from Bedient Ch 4 p 127
        'I15 = B/(15 + D)^E, I30 = B / (30 + D) ^ E, I60 = B/(60 + D)^E
        If Min5(RetPd) = 0 Or Min15(RetPd) = 0 Or Min30(RetPd) = 0 Then Exit Sub
        ' Once any period has accepted the B/(Tc + D)^E form, later periods keep their own fitted
        ' values without the check.
        If FHAEq = True Then
            Exit Sub
        End If
        '15-min intensity from the fitted equation
        Dim CorrectDur As Single = CoeffB(RetPd) / Math.Pow(15 + CoeffD(RetPd), CoeffE(RetPd))
        ' Tolerance is the 15-minute error of the fitted curve; an error within 3% of the
        ' 15-minute value accepts that form.
        Dim Tolerance As Single = Math.Abs(CorrectDur - Min15(RetPd))
        If Tolerance <= 0.03 * Min15(RetPd) And PowerEq = False Then
            FHAEq = True
            Exit Sub
        End If
        '--- beyond tolerance, compute power equation from published 5/30
        Dim CorrectB As Single = 0
        Dim CorrectE As Single = 0
        ' The pure power fit I = B' × t^E' goes through the 5- and 30-minute points, so E' =
        ' ln(I30 / I5) / ln 6. For example, I5 = 6 and I30 = 2.4 give E' ≈ -0.511, B' ≈ 13.67, and
        ' a predicted 15-minute value of ≈ 3.42.
        CorrectE = (Math.Log(Min30(RetPd) / Min5(RetPd)))
        CorrectE = CorrectE / Math.Log(6)
        CorrectB = Min5(RetPd) / (Math.Pow(5, CorrectE))
        Dim CorrectD As Single = CorrectB * Math.Pow(15, CorrectE)
        Dim Check15 As Single = Math.Abs(CorrectD - Min15(RetPd))
        ' The power form wins when its 15-minute error is smaller, and after one win it is forced
        ' for all later periods. The sign of E is flipped so the stored coefficients keep the
        ' B/(Tc + D)^E form with D = 0.
        If Check15 < Tolerance Or PowerEq = True Then
            CoeffB(RetPd) = CorrectB
            CoeffD(RetPd) = 0
            CoeffE(RetPd) = CorrectE * -1
            PowerEq = True
        Else
            FHAEq = True
        End If
    End Sub

    Private Sub Btn2Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn2Next.Click
        ComputeIDFHydro35()
    End Sub

    Private Sub Btn3Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn3Next.Click
        ComputeWesternIDFCurves()
    End Sub

    Private Sub Btn4Apply_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Apply.Click
        ' Cells are read by Val, so blank or text cells become 0 and that period drops out of the
        ' fit.
        For ItemIndex = 1 To IdfCount
            Min5(ItemIndex) = Val(ExistingIDFTable(0, ItemIndex - 1))
            Min15(ItemIndex) = Val(ExistingIDFTable(1, ItemIndex - 1))
            Min30(ItemIndex) = Val(ExistingIDFTable(2, ItemIndex - 1))
            Min60(ItemIndex) = Val(ExistingIDFTable(3, ItemIndex - 1))
        Next
        ComputeBDECoeffs()
    End Sub

    Private Sub ExistingIDFTable_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles ExistingIDFTable.CellEditEnded
        ' Any edit enables Apply, which must be pressed to push the values into the arrays and
        ' refit.
        Btn4Apply.IsEnabled = True
    End Sub

    Private Sub Btn4Clear_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Clear.Click
        MainMod.Msg = "Clear this table?"
        Beep()
        Dim Response = MsgBox(MainMod.Msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Clear Intensities")
        If Response = vbYes Then
            ' Clears all four duration rows across every return-period column to "0". Applying
            ' afterwards leaves every period with zero coefficients.
            For X As Integer = 1 To 4
                Dim iX As Integer = X - 1
                For Y As Integer = 1 To IdfCount
                    ExistingIDFTable(iX, Y - 1) = "0"
                Next
            Next
            ' Puts the selection back on the first cell so typing can start at 5 minutes of the
            ' first column.
            ExistingIDFTable.Select(0, 0, True)
        End If
    End Sub

    Private Sub Btn4Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Next.Click
        SetupCoeffTable()
        MainTab.SelectedIndex = 5
    End Sub

    Private Sub BtnCoeffBack_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffBack.Click
        ' On the coefficient-entry route this page came straight from the method page; on the data
        ' routes it came from the existing-intensities page.
        If OptionCoeff.IsChecked Then
            MainTab.SelectedIndex = 1
        Else
            MainTab.SelectedIndex = 4
        End If
    End Sub

    Private Sub BtnCoeffApply_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffApply.Click
        For ItemIndex = 1 To IdfCount
            ' Every row is read back, including Cf in row 0; a "-" or blank cell reads as 0.
            IdfScaleFactor(ItemIndex) = Val(CoeffTable(0, ItemIndex - 1))
            CoeffB(ItemIndex) = Val(CoeffTable(1, ItemIndex - 1))
            CoeffD(ItemIndex) = Val(CoeffTable(2, ItemIndex - 1))
            CoeffE(ItemIndex) = Val(CoeffTable(3, ItemIndex - 1))
            CoeffF(ItemIndex) = Val(CoeffTable(4, ItemIndex - 1))
        Next
        INeedSavedIDF = True
        ' Redrawing from the arrays disables Apply and enables Finish again.
        SetupCoeffTable()
        ' IdfType changes only on the coefficient-entry route; computed coefficients keep the
        ' "FHA" type set by ComputeBDECoeffs.
        If OptionCoeff.IsChecked Then
            If OptionCoeffBDE.IsChecked Then
                IdfType = "FHA"
            Else    'OptionCoeffPoly.IsChecked
                IdfType = "Poly"
            End If
        End If
    End Sub

    Private Sub CoeffTable_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles CoeffTable.CellEditEnded
        ' Editing blocks Finish and Next until Apply commits the new coefficients.
        BtnCoeffApply.IsEnabled = True
        BtnCoeffFinish.IsEnabled = False
        BtnCoeffNext.IsEnabled = False
        BtnCoeffApply.Focus()
    End Sub

    Private Sub BtnCoeffClear_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffClear.Click
        MainMod.Msg = "Clear coefficients (Cf preserved)?"
        Beep()
        Dim Response = MsgBox(MainMod.Msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Clear Coefficients")
        If Response = vbYes Then
            ' Rows 1 to 4 (X − 1) are zeroed and row 0, the Cf scale factor, is kept.
            For X As Integer = 2 To 5
                Dim iX As Integer = X - 1
                For Y As Integer = 1 To MainMod.IdfCount
                    CoeffTable(iX, Y - 1) = "0"
                Next
            Next
            CoeffTable.Select(1, 0, True)
        End If
    End Sub

    Private Sub Btn2Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn2Finish.Click
        FinishMe = True
        '--- temporarily flag to finish after compute
        ComputeIDFHydro35()
        ' ComputeBDECoeffs clears FinishMe only after a successful fit and has already moved to
        ' the results tab, so a still-set flag means the compute stopped with an error.
        If FinishMe Then
            FinishMe = False
            Exit Sub
        End If
        IDFMethod()
    End Sub

    Private Sub Btn3Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn3Finish.Click
        FinishMe = True
        ComputeWesternIDFCurves()
        '--- temporarily flag to finish after compute
        If FinishMe Then
            FinishMe = False
            Exit Sub
        End If
        IDFMethod()
    End Sub

    Private Sub Btn4Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Finish.Click
        ' Does not refit: it relies on Apply having already updated the arrays, and an import
        ' disables this button until Apply runs.
        FinishMe = False
        IDFMethod()
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub

    Private Sub BtnCoeffFinish_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffFinish.Click
        FinishMe = False
        IDFMethod()
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub

    ''' <summary>
    ''' Records which route produced the current curves, so btnNew_Click can preselect the same
    ''' route next time and SaveIDFCurves writes it to the file.
    ''' </summary>
    Public Sub IDFMethod()
        '--- set IDF development method
        ' = 1 Hydro35 5,15,60-min
        ' = 2 NOAA Atlas 2 6,24-hour
        ' = 3 Existing IDF 5,15,30,60-min
        ' = 4 IDF coefficients (I=B/(D+Tc)^E)
        ' = 5 IDF coefficients (I = A + BX + CX^2 + DX^3)
        If OptionMapData.IsChecked Then
            If OptionHydro35.IsChecked Then
                IDFDevMethod = 1
            Else    'OptionNOAA.IsChecked
                IDFDevMethod = 2
            End If
        ElseIf OptionExistingPts.IsChecked Then
            IDFDevMethod = 3
        ElseIf OptionCoeff.IsChecked Then
            If OptionCoeffBDE.IsChecked Then
                IDFDevMethod = 4
            Else    'OptionCoeffPoly.IsChecked
                IDFDevMethod = 5
            End If
        End If
    End Sub

    Private Sub Btn1WizCancel_Click(sender As Object, e As RoutedEventArgs) Handles Btn1WizCancel.Click
        ' Each cancel handler returns to the results tab and redraws; values already applied or
        ' computed stay in the shared arrays.
        FinishMe = False
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub

    Private Sub Btn2WizCancel_Click(sender As Object, e As RoutedEventArgs) Handles Btn2WizCancel.Click
        FinishMe = False
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub

    Private Sub Btn3WizCancel_Click(sender As Object, e As RoutedEventArgs) Handles Btn3WizCancel.Click
        FinishMe = False
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub

    Private Sub Btn4WizCancel_Click(sender As Object, e As RoutedEventArgs) Handles Btn4WizCancel.Click
        FinishMe = False
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub

    Private Sub BtnCoeffCancel_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffCancel.Click
        FinishMe = False
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub

    Public Sub PlotIDF()
        Dim MyChart As C1.WPF.C1Chart.C1Chart = IDFChart
        Dim MyLongest As Integer = 60
        Dim MaxY As Single
        Dim YP(), XP() As Single
        MyChart.Reset(True)
        MyChart.BeginUpdate()
        ' Curves are added from the highest return-period column down to the first.
        For ItemIndex = IdfCount To 1 Step -1       'For each column/return period/curve
            YP = New Single(MyLongest) {}
            XP = New Single(MyLongest) {}
            MaxY = 0.0
            ' Samples 61 points, one per minute from 0 to 60, of each period's intensity.
            For Y As Single = 0 To MyLongest Step 1
                XP(CInt(Y)) = Y
                YP(CInt(Y)) = Intensity(ItemIndex, Y)
                If YP(CInt(Y)) > MaxY Then MaxY = YP(CInt(Y))
            Next
            ' Periods whose intensities are never positive, such as columns with zero
            ' coefficients, are left off the chart.
            If MaxY > 0 Then
                ' Declared As Object, so the series properties are set through late binding.
                Dim dx As Object = New XYDataSeries
                dx.XValuesSource = XP
                dx.ValuesSource = YP
                dx.Label = GetReturnPeriod(ItemIndex) & "yr"
                dx.ConnectionStrokeThickness = 3
                dx.ConnectionStroke = (IDFColors(ItemIndex))
                MyChart.Data.Children.Add(dx)
            End If
        Next
        ' With MyLongest = 60, the X axis gets minor units of 1 minute and major units of 5
        ' minutes.
        MyChart.View.AxisX.MinorUnit = MyLongest / 60.0       '60
        MyChart.View.AxisX.MajorUnit = MyLongest / 12.0    '15
        MyChart.View.AxisX.MinorGridStroke = New Media.SolidColorBrush(Media.Colors.LightGray)
        MyChart.View.AxisX.MinorGridStrokeThickness = 0.5
        MyChart.View.AxisX.MajorGridStroke = New Media.SolidColorBrush(Media.Colors.DarkGray)
        MyChart.View.AxisX.MajorGridStrokeDashes = Nothing
        MyChart.View.AxisY.MajorGridStroke = New Media.SolidColorBrush(Media.Colors.DarkGray)
        MyChart.View.AxisY.MajorGridStrokeDashes = Nothing
        MyChart.View.AxisX.MajorTickHeight = 6
        MyChart.View.AxisX.MinorTickHeight = 4
        MyChart.View.AxisY.MajorTickHeight = 6
        MyChart.View.AxisY.MinorTickHeight = 4
        MyChart.View.AxisX.Title = "Time (min)"
        MyChart.View.AxisY.Title = "Intensity (" & UnitIn & "/hr)"
        C1.WPF.C1Chart.LineAreaOptions.SetOptimizationRadius(MyChart, 1)
        ' NaN for LogBase keeps the Y axis linear.
        MyChart.View.AxisY.LogBase = Double.NaN
        MyChart.ChartType = ChartType.XYPlot
        MyChart.EndUpdate()
    End Sub

    Private Sub btnNOAA_Click(sender As Object, e As RoutedEventArgs) Handles btnNOAA.Click
        ' Opens the NOAA precipitation frequency web page in the system's default handler.
        System.Diagnostics.Process.Start("https://hdsc.nws.noaa.gov/hdsc/pfds/index.html")
    End Sub

    Private Sub Btn4Import_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Import.Click
        Dim openDialog = New Microsoft.Win32.OpenFileDialog
        openDialog.DefaultExt = "csv"
        openDialog.Filter = "Comma separated files (.csv)|*.csv|Text documents (.txt)|*.txt"
        Dim result As Boolean? = openDialog.ShowDialog()
        If result = True Then
            Dim myFile As String = openDialog.FileName
            '--- NOAA stores by duration, Hydro expects return period by column
            '    5--Return Period --
            '    5 Y 2 Y 5 Y 10 Y 25 Y 50 Y 100 Y 200Y 500 Y 1000 Y
            ' 9.06 0.362 0.448 0.508 0.633 0.704 0.822 0.919 1.03 1.13 1.50 
            Dim j As Integer
            ' Uses the Visual Basic file-number API; FreeFile gives an unused number that is
            ' closed in Finally.
            Dim MyReadFile As Integer
            Try
                MyReadFile = FreeFile()
                FileOpen(MyReadFile, myFile, OpenMode.Input)
                Dim RP() As String = {""}
                While EOF(MyReadFile) <> True
                    Dim readline As String = LineInput(MyReadFile)
                    ' A NOAA export is recognised by its header text. Lines are then read up to
                    ' the "PRECIPITATION FREQUENCY ESTIMATES" marker, collecting the location
                    ' title and rejecting depth exports. After one skipped line, the return-period
                    ' header row is read.
                    If LCase(readline).Contains(LCase("Point precipitation frequency estimates")) Then
                        While readline <> "PRECIPITATION FREQUENCY ESTIMATES"
                            readline = LineInput(MyReadFile)
                            If readline = "Data type: Precipitation depth" Then
                                MainMod.Msg = "This file is in the wrong format." & vbCr _
                                    & "Please re-export NOAA Data type as Precipitation intensity and try again."
                                MsgBox(MainMod.Msg, MsgBoxStyle.Exclamation, "Import Error")
                                FileClose(MyReadFile)
                                Exit Sub
                            ElseIf readline.StartsWith("Location name") Then
                                Dim words As String() = readline.Split(New Char() {","c})
                                ' The location line is split on commas, and its second and third
                                ' fields form the chart title.
                                IDFChartTitle = words(1) & ", " & words(2)
                            End If
                        End While
                        readline = LineInput(MyReadFile)        'skip one line
                        RP = readline.Split(New Char() {","c})  'RP(1)=5
                        Exit While
                    Else
                        ' Without the NOAA header, the first line itself is taken as the
                        ' return-period header and must start with a non-zero number.
                        RP = readline.Split(New Char() {","c})  'RP(0)=DT
                        If Val(RP(0)) = 0 Then
                            MainMod.Msg = "This file is in the wrong format."
                            MsgBox(MainMod.Msg, MsgBoxStyle.Exclamation, "Import Error")
                            FileClose(MyReadFile)
                            Exit Sub
                        Else
                            Exit While
                        End If
                    End If
                End While
                While EOF(MyReadFile) <> True
                    Dim readline As String = LineInput(MyReadFile)
                    ' The first two characters identify the duration row: "5-min" gives Val("5-")
                    ' = 5, and "15", "30" and "60" give their numbers. Rows such as "10-min" or
                    ' "2-hr" fall to Case Else.
                    Select Case Val(Strings.Left(readline, 2))
                        Case 5
                            Dim words As String() = readline.Split(New Char() {","c})     '5 Y 2 Y 5 Y ...
                            For ItemIndex = 1 To IdfCount
                                ' RP holds the return period of each data column.
                                ' GetReturnPeriodIndex turns it into a grid column number, so the
                                ' file's column order need not match the grid.
                                j = GetReturnPeriodIndex(Val(RP(ItemIndex)))
                                ExistingIDFTable(0, j - 1) = words(ItemIndex)
                                ' Copying stops at the column whose index equals IdfCount, so file
                                ' columns after it are ignored.
                                If j = IdfCount Then Exit For
                            Next
                        Case 15
                            Dim words As String() = readline.Split(New Char() {","c})    '5 Y 2 Y 5 Y ...
                            For ItemIndex = 1 To IdfCount
                                j = GetReturnPeriodIndex(Val(RP(ItemIndex)))
                                ExistingIDFTable(1, j - 1) = words(ItemIndex)
                                If j = IdfCount Then Exit For
                            Next
                        Case 30
                            Dim words As String() = readline.Split(New Char() {","c})    '5 Y 2 Y 5 Y ...
                            For ItemIndex = 1 To IdfCount
                                j = GetReturnPeriodIndex(Val(RP(ItemIndex)))
                                ExistingIDFTable(2, j - 1) = words(ItemIndex)
                                If j = IdfCount Then Exit For
                            Next
                        Case 60
                            Dim words As String() = readline.Split(New Char() {","c})
                            For ItemIndex = 1 To IdfCount     '5 Y 2 Y 5 Y ...
                                j = GetReturnPeriodIndex(Val(RP(ItemIndex)))
                                ExistingIDFTable(3, j - 1) = words(ItemIndex)
                                If j = IdfCount Then Exit For
                            Next
                            ' The 60-minute row is the last one needed, so reading stops there.
                            Exit While
                        Case Else
                            '--- do nothing
                    End Select
                End While
                FileClose(MyReadFile)
                MainMod.Msg = "Import was successful." & vbCr & vbCr & "Please click [Apply] to accept."
                MessageBox.Show(MainMod.Msg, IDFChartTitle & " Imported", MessageBoxButton.OK)
                ChartTitle.Text = IDFChartTitle
                ' Imported values sit only in the grid until Apply runs, so Finish and Next are
                ' disabled until then.
                Btn4Apply.IsEnabled = True
                Btn4Finish.IsEnabled = False
                Btn4Next.IsEnabled = False
                Btn4Apply.Focus()
            Catch ex As Exception
                MsgBox(ex.Message) 'read data from file
            Finally
                FileClose(MyReadFile)
            End Try
        End If
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs) Handles btnSave.Click
        Call SaveIDFDialog()
    End Sub

    Public Sub SaveIDFCurves()
        Dim OutFile As Integer
        Try
            OutFile = FreeFile()        'find a file handle that is available
            ' Opened for output, which replaces any existing file at IDFFilePath.
            FileOpen(OutFile, IDFFilePath, OpenMode.Output)
            PrintLine(OutFile, "Culvert Studio IDF File")
            PrintLine(OutFile, MainMod.GoMetric)                          '--- import and export metric variable
            PrintLine(OutFile, MainMod.IDFDevMethod)
            PrintLine(OutFile, MainMod.IdfType)
            PrintLine(OutFile, ChartTitle.Text)
            ' An IdfType other than "FHA" or "Poly" writes no equation lines.
            Select Case IdfType
                Case "FHA"
                    PrintLine(OutFile, "I = B/(Tc + D)^E)")
                    PrintLine(OutFile, "Equation Coefficients = B, D, E, n/a")
                Case "Poly"
                    PrintLine(OutFile, "I = A + BX + CX^2 + DX^3")
                    PrintLine(OutFile, "Equation Coefficients = A, B, C, D")
            End Select
            ' Writes one comma-delimited line per return period with Cf, CoeffB, CoeffD, CoeffE
            ' and CoeffF, followed by one line per period with the 5-, 15-, 30- and 60-minute
            ' intensities.
            For ItemIndex = 1 To IdfCount
                WriteLine(OutFile, IdfScaleFactor(ItemIndex), CoeffB(ItemIndex), CoeffD(ItemIndex), CoeffE(ItemIndex), CoeffF(ItemIndex))
            Next
            PrintLine(OutFile, "Intermediate Intensity Values = 5-min, 15-min, 30-min, 60-min")
            For ItemIndex = 1 To IdfCount
                WriteLine(OutFile, Min5(ItemIndex), Min15(ItemIndex), Min30(ItemIndex), Min60(ItemIndex))
            Next
            FileClose(OutFile)
            Me.Title = "Rainfall Wizard - " & IdfFilename
            IDFChartTitle = ChartTitle.Text
            ' The unsaved flag is cleared only after every line has been written; an exception
            ' skips this, so the Closing handler sees the save as failed.
            INeedSavedIDF = False
            My.Settings.IDFFilePathSetting = MainMod.IDFFilePath
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            FileClose(OutFile)
        End Try
    End Sub

    Private Sub btnOpen_Click(sender As Object, e As RoutedEventArgs) Handles btnOpen.Click
        Dim dlg = New Microsoft.Win32.OpenFileDialog
        dlg.DefaultExt = ".idf"
        dlg.Filter = "Rainfall file (.idf)|*.idf"
        Dim result As Boolean? = dlg.ShowDialog()
        If result = True Then
            ' After the file is read, the title, chart and table are rebuilt from the newly loaded
            ' arrays and IDFChartTitle.
            Call OpenIDFFile(dlg.FileName)
            IdfFilename = IO.Path.GetFileName(dlg.FileName)
            IDFFilePath = dlg.FileName
            PlotIDF()
            SetupIDFTable()
            Me.Title = "Rainfall Wizard - " & IdfFilename
            ChartTitle.Text = IDFChartTitle
            My.Settings.IDFFilePathSetting = MainMod.IDFFilePath
        End If
    End Sub

    Private Sub cmb_DropDownClosed(sender As Object, e As EventArgs) Handles cmb.DropDownClosed
        ' Regions without an elevation term show "Not required", which Val later reads as 0. Other
        ' regions show the stored HrElev again.
        Select Case CStr(cmb.SelectedItem)
            Case "Colorado-2", "Idaho-1", "Idaho-3", "Oregon-2", "Oregon-3", "Oregon-4", "Oregon-5", "Washington-2", "Washington-3", "Washington-4"
                NOAATable(3, 0) = "Not required"
                NOAATable(3, 1) = "Not required"
            Case Else
                NOAATable(3, 0) = Format(HrElev, GetFormat(HrElev))
                NOAATable(3, 1) = Format(HrElev, GetFormat(HrElev))
        End Select
    End Sub

    Private Sub MenuExit_Click(sender As Object, e As RoutedEventArgs) Handles MenuExit.Click
        Me.Close()
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As RoutedEventArgs) Handles btnPrint.Click
        '--- report options
        MainMod.Report.IDF = True
        Dim PrintWindow As New ReportWindow
        PrintWindow.ShowDialog()
        '--- reset
        MainMod.Report.IDF = False
    End Sub

    Private Sub MenuSaveIDF_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveIDF.Click
        Dim saveFileDialog = New Microsoft.Win32.SaveFileDialog
        saveFileDialog.Filter = "Jpeg files (*.jpg)|*.jpg|Bmp files (*.bmp)|*.bmp|Png files (*.png)|*.png"
        Dim result As Boolean? = saveFileDialog.ShowDialog()
        If result = True Then
            Using fs As Stream = saveFileDialog.OpenFile()
                ' Any ending other than .jpg or .bmp, in any case, writes PNG.
                If saveFileDialog.SafeFileName.EndsWith(".jpg", StringComparison.OrdinalIgnoreCase) Then
                    C1.WPF.C1Chart.Extended.Export.SaveImage(IDFChart, fs, C1.WPF.C1Chart.Extended.ImageFormat.Jpg)
                ElseIf saveFileDialog.SafeFileName.EndsWith(".bmp", StringComparison.OrdinalIgnoreCase) Then
                    C1.WPF.C1Chart.Extended.Export.SaveImage(IDFChart, fs, C1.WPF.C1Chart.Extended.ImageFormat.Bmp)
                Else
                    C1.WPF.C1Chart.Extended.Export.SaveImage(IDFChart, fs, C1.WPF.C1Chart.Extended.ImageFormat.Png)
                End If
            End Using
        End If
    End Sub

    Public Sub ExportGrid(ByVal Gridname As String)
        ' Looks up a named FlexGrid in the window's layout so one routine can export any table.
        Dim myGrid As C1.WPF.FlexGrid.C1FlexGrid = CType(MainGrid.FindName(Gridname), C1.WPF.FlexGrid.C1FlexGrid)
        Dim saveFileDialog = New Microsoft.Win32.SaveFileDialog
        saveFileDialog.Filter = "Csv files (*.csv)|*.csv|Txt files (*.txt)|*.txt|Html files (*.html)|*.html"
        Dim result As Boolean? = saveFileDialog.ShowDialog()
        If result = True Then
            Using fs As Stream = saveFileDialog.OpenFile()
                ' The export format follows the file extension; any ending other than .csv or .txt
                ' writes HTML.
                If saveFileDialog.SafeFileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                    myGrid.[Save](fs, C1.WPF.FlexGrid.FileFormat.Csv)
                ElseIf saveFileDialog.SafeFileName.EndsWith(".txt", StringComparison.OrdinalIgnoreCase) Then
                    myGrid.[Save](fs, C1.WPF.FlexGrid.FileFormat.Text)
                Else
                    myGrid.[Save](fs, C1.WPF.FlexGrid.FileFormat.Html)
                End If
            End Using
        End If
    End Sub

    Private Sub MenuExportIDFGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportIDFGrid.Click
        ExportGrid("IDFTable")
    End Sub

    Private Sub btnHelpIDF_Click(sender As Object, e As RoutedEventArgs) Handles btnHelpIDF.Click
        GetHelp()
    End Sub

    Private Sub btnRainMaps_Click(sender As Object, e As RoutedEventArgs) Handles btnRainMaps.Click
        ' Opens the rainfall maps web page in the system's default handler.
        System.Diagnostics.Process.Start("https://www.rainfall-tools.example/rainfall/")
    End Sub


End Class
