' Drives a rainfall intensity-duration-frequency wizard: it collects rainfall from one of several
' sources, turns it into 5-, 15-, 30- and 60-minute intensities for each return period, fits
' equation coefficients, and then shows, saves, prints or exports the result. Input reaches shared
' arrays (Min5, Min15, Min30, Min60, Coefficients, CoeffB, CoeffD, CoeffE, CoeffF) from one of
' four places: the Hydro-35 table, the NOAA table, the existing-points table (typed or imported
' from CSV) or the coefficient table. ComputeBDECoeffs then fits each return period and refreshes
' the tables. Pages are switched by MainTab index: 0 results, 1 method choice, 2 Hydro-35, 3 NOAA,
' 4 existing points, 5 coefficients. The grids must be sized in the Loaded handler before any
' Setup method writes to their cells, and INeedSaved.IDFFile marks unsaved edits until
' SaveIDFCurves succeeds.
Option Explicit On
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.ComponentModel
Imports System.IO
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports C1.WPF.FlexGrid
Imports System.Windows.Controls

Public Class WindowIDF

    ''' <summary>
    ''' Region selector that SetupNOAATable places in the NOAA table; its DropDownClosed handler
    ''' switches the elevation row between "Not required" and the stored elevation.
    ''' </summary>
    Dim WithEvents cmb As New ComboBox
    Dim WithEvents textbox As New TextBox
    ''' <summary>
    ''' Set True by the Finish buttons on the Hydro-35 and NOAA pages before computing.
    ''' ComputeBDECoeffs clears it only when it runs to its end, so a value still True after the
    ''' call tells the caller that the computation stopped on bad input.
    ''' </summary>
    Dim FinishMe As Boolean = False
    ''' <summary>
    ''' The 2-year and 100-year 60-minute values written by GetNOAA2Coeffs and read by
    ''' ComputeWesternIDFCurves as the two ends of its 60-minute interpolation.
    ''' </summary>
    Dim Hr601, Hr606 As Single
    ''' <summary>
    ''' Per-region constant, slope and elevation terms, assigned and used only inside
    ''' GetNOAA2Coeffs.
    ''' </summary>
    Dim Y2A, Y2B, Y100A, Y100B, Y2Z, Y100Z As Single ' elevation factor
    ''' <summary>
    ''' Reset at the start of each ComputeBDECoeffs run and carried from one return period to the
    ''' next by ComputeAltBDECoeff, so the first period that gets evaluated fixes the equation form
    ''' for all later periods.
    ''' </summary>
    Dim PowerEq As Boolean = False
    Dim FHAEq As Boolean = False

    ''' <summary>
    ''' Restores the saved window bounds, or falls back to a default size and position when no
    ''' usable bounds exist.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Dim ScreenHeight As Double = SystemParameters.WorkArea.Height
        Dim ScreenWidth As Double = SystemParameters.WorkArea.Width
        Try
            Dim WinPos As Rect = My.Settings.IDFWindowPosition
            ' A saved rectangle with zero width and zero height goes to the 900 by 605 default,
            ' centred horizontally and placed 40 percent of the way down the spare screen height.
            If WinPos.Width > 0 Or WinPos.Height > 0 Then
                Top = WinPos.Top
                Left = WinPos.Left
                ' Width and height are restored only when SizeToContent is Manual; in any other
                ' mode the content decides the size and only the position is restored.
                If SizeToContent = SizeToContent.Manual Then
                    Me.Width = WinPos.Width
                    Me.Height = WinPos.Height
                End If
            Else
                Me.Width = 900
                Me.Height = 605
                Left = (ScreenWidth - Me.Width) * 0.5
                Top = (ScreenHeight - Me.Height) * 0.4
                If Top < 0 Then Top = 5
                If Left < 0 Then Left = 5
            End If
        Catch ex As Exception
            ' Example for a 1920 by 1040 work area: height 884, width 884 × 1920 × 0.9 / 1040 =
            ' 1468.8, left (1920 − 1468.8) / 2 = 225.6, top (1040 − 884) × 0.4 = 62.4.
            Me.Height = ScreenHeight * 0.85
            Me.Width = Me.Height * ScreenWidth * 0.9 / ScreenHeight
            Left = (ScreenWidth - Me.Width) * 0.5
            Top = (ScreenHeight - Me.Height) * 0.4
            If Top < 0 Then Top = 5
            If Left < 0 Then Left = 5
        End Try
    End Sub

    ''' <summary>
    ''' Only ribbon tab 0 reacts. It redraws the chart and the results table from the current arrays
    ''' and returns MainTab to the results page.
    ''' </summary>
    Private Sub RibbonRain_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles RibbonRain.MouseUp
        Dim i As Integer
        i = RibbonRain.SelectedIndex
        Select Case i
            Case 0 ' Home
                PlotIDF()
                SetupIDFTable()
                MainTab.SelectedIndex = 0
                Me.Title = "Rainfall IDF Wizard - " & IdfFilename
            Case Else    ' do nothing
        End Select
    End Sub
    ''' <summary>
    ''' Runs for every close, including MenuExit, so unsaved IDF edits are handled here in one
    ''' place.
    ''' </summary>
    Private Sub WindowIDF_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' use this window to check for unsaved changes
        If INeedSaved.IDFFile = True Then ' file has been edited and not saved
            ' With AutoSaveIDF set, the file is written to the current IDFFilePath without a
            ' prompt.
            If AutoSaveIDF = False Then
                Dim res As Object = MessageBox.Show("Save changes to IDF File?", "VeldaTix", MessageBoxButton.YesNoCancel)
                Select Case res
                    Case MessageBoxResult.Cancel
                        e.Cancel = True
                        Exit Sub
                    ' 7 and 6 are the numeric values of MessageBoxResult.No and
                    ' MessageBoxResult.Yes.
                    Case 7 ' do nothing, just close
                    Case 6 ' save first
                        SaveIDFDialog()
                        ' SaveIDFDialog leaves the flag set when the user cancels the dialog or
                        ' when the write fails, so in either case the close is cancelled and the
                        ' edits are kept.
                        If INeedSaved.IDFFile = True Then
                            e.Cancel = True
                            Exit Sub
                        End If
                End Select
            Else
                SaveIDFCurves()
            End If

        End If

        ' RestoreBounds holds the normal-state bounds even while the window is maximized or
        ' minimized, so the constructor gets a usable rectangle the next time.
        My.Settings.IDFWindowPosition = Me.RestoreBounds ' current width, height, top, left
        My.Settings.Save()
    End Sub
    ''' <summary>
    ''' Suggests the current file name. Only when the user accepts does it update IdfFilename (name
    ''' only) and IDFFilePath (full path); SaveIDFCurves then writes to IDFFilePath. A cancelled
    ''' dialog changes nothing and leaves INeedSaved set.
    ''' </summary>
    Sub SaveIDFDialog()
        Dim dlg As New SaveFileDialog()
        dlg.DefaultExt = ".idf" ' Default file extension
        dlg.Filter = "Rainfall file (.idf)|*.idf" ' Filter files by extension
        ' Show save file dialog box
        dlg.FileName = IdfFilename
        ' ShowDialog returns a nullable Boolean, so only an explicit True continues; False and
        ' Nothing both skip the save.
        Dim result? As Boolean = dlg.ShowDialog()

        ' Process save file dialog box results
        If result = True Then
            ' Save document
            Dim FileName As String = dlg.FileName
            IdfFilename = Path.GetFileName(dlg.FileName)
            IDFFilePath = dlg.FileName
            SaveIDFCurves()
        End If


    End Sub
    ''' <summary>
    ''' Hides the ribbon's top row, then creates the rows and columns of every grid. The Setup
    ''' methods only write to existing cells and add none, so the counts here must cover what they
    ''' address: IDFTable has CurveCount by 25 (Cf row plus 24 five-minute rows), Hydro35Table 3 by
    ''' 2, NOAATable 2 by 4, ExistingIDFTable CurveCount by 4, CoeffTable CurveCount by 5.
    ''' </summary>
    Private Sub WindowIDF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Needs to replace the existing minimize/restore/close on the ribbon
        ' This code will need to be in every wizard opening on the ribbon.
        Dim vGrid As Grid = VisualTreeHelper.GetChild(RibbonRain, 0)
        If Not vGrid Is DBNull.Value Then
            ' A height of zero on the first row of the ribbon template's root Grid collapses
            ' whatever that row holds.
            vGrid.RowDefinitions(0).Height = New GridLength(0)
        End If

        ' Cleared so that a leftover True cannot send ComputeBDECoeffs down its Finish branch.
        FinishMe = False
        ' setup the initial IDF table
        IDFTable.ItemsSource = Nothing
        IDFTable.RowHeaders.Rows.Clear()
        IDFTable.ColumnHeaders.Columns.Clear()
        IDFTable.Rows.Clear()
        IDFTable.Columns.Clear()
        ' The Setup methods write eight column headers (indexes 0 to 7), so CurveCount must be at
        ' least 8 for those writes to land in existing columns.
        For CursorX = 1 To CurveCount
            IDFTable.Columns.Add(New Column) ' setup number of columns
        Next
        For CursorX = 1 To 25
            IDFTable.Rows.Add(New Row) 'setup number of rows = 25 (indexes 0 - 24)
        Next
        SetupIDFTable()

        ' setup the Manual/Hydro-35 Table
        Hydro35Table.ItemsSource = Nothing
        Hydro35Table.RowHeaders.Rows.Clear()
        Hydro35Table.ColumnHeaders.Columns.Clear()
        Hydro35Table.Rows.Clear()
        Hydro35Table.Columns.Clear()
        For CursorX = 1 To 3
            Hydro35Table.Columns.Add(New Column) ' setup number of columns
        Next
        For CursorX = 1 To 2
            Hydro35Table.Rows.Add(New Row) 'setup number of rows
        Next
        SetupHydro35Table()

        ' setup the Western 1/NOAA Table for NOAA
        NOAATable.ItemsSource = Nothing
        NOAATable.RowHeaders.Rows.Clear()
        NOAATable.ColumnHeaders.Columns.Clear()
        NOAATable.Rows.Clear()
        NOAATable.Columns.Clear()
        For CursorX = 1 To 2
            NOAATable.Columns.Add(New Column) ' setup number of columns
        Next
        For CursorX = 1 To 4
            NOAATable.Rows.Add(New Row) 'setup number of rows
        Next
        SetupNOAATable()

        ' setup the Existing Lookup Table
        ExistingIDFTable.ItemsSource = Nothing
        ExistingIDFTable.RowHeaders.Rows.Clear()
        ExistingIDFTable.ColumnHeaders.Columns.Clear()
        ExistingIDFTable.Rows.Clear()
        ExistingIDFTable.Columns.Clear()
        For CursorX = 1 To CurveCount
            ExistingIDFTable.Columns.Add(New Column) ' setup number of columns
        Next
        For CursorX = 1 To 4
            ExistingIDFTable.Rows.Add(New Row) 'setup number of rows
        Next
        SetupExistingTable()

        ' setup the existing  coeffs table
        CoeffTable.ItemsSource = Nothing
        CoeffTable.RowHeaders.Rows.Clear()
        CoeffTable.ColumnHeaders.Columns.Clear()
        CoeffTable.Rows.Clear()
        CoeffTable.Columns.Clear()
        For CursorX = 1 To CurveCount
            CoeffTable.Columns.Add(New Column) ' setup number of columns
        Next
        For CursorX = 1 To 5
            CoeffTable.Rows.Add(New Row) 'setup number of rows
        Next
        SetupCoeffTable()
        PlotIDF()
        Me.Title = "Rainfall IDF Wizard - " & IdfFilename
        ChartTitle.Text = IDFChartTitle
    End Sub

    ''' <summary>
    ''' Opens the method-choice page with the radio buttons preset from the stored IDFDevMethod.
    ''' Codes 1, 2 and 3 all preselect existing points, code 4 preselects the B/D/E coefficient form
    ''' and code 5 the polynomial form. Any other code leaves the buttons as they were.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs) Handles btnNew.Click
        MainTab.SelectedIndex = 1
        FinishMe = False
        ResultsAreCurrent = False

        Select Case IDFDevMethod
            Case 1, 2, 3
                OptionExistingPts.IsChecked = True
            Case 4
                OptionCoeff.IsChecked = True
                OptionCoeffBDE.IsChecked = True
            Case 5
                OptionCoeff.IsChecked = True
                OptionCoeffPoly.IsChecked = True
        End Select

        ' Sub-options are enabled only under their checked parent option; the same four lines are
        ' repeated in each option's Click handler to keep this in step.
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub
    ''' <summary>
    ''' Handles a click on the map-data parent option.
    ''' </summary>
    Private Sub OptionMapData_Click(sender As Object, e As RoutedEventArgs) Handles OptionMapData.Click
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub

    ''' <summary>
    ''' Handles a click on the coefficient parent option.
    ''' </summary>
    Private Sub OptionCoeff_Click(sender As Object, e As RoutedEventArgs) Handles OptionCoeff.Click
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub

    ''' <summary>
    ''' Handles a click on the existing-points parent option.
    ''' </summary>
    Private Sub OptionExistingPts_Click(sender As Object, e As RoutedEventArgs) Handles OptionExistingPts.Click
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub

    ''' <summary>
    ''' Chooses the next page from the selected method. Map data with neither Hydro-35 nor NOAA
    ''' checked leaves the page unchanged. The existing-points and coefficient pages are refilled
    ''' just before they are shown, so their labels and read-only state follow the current options.
    ''' </summary>
    Private Sub Btn1Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn1Next.Click
        If OptionMapData.IsChecked Then
            If OptionHydro35.IsChecked Then
                ' move to the hydro-35 tab
                MainTab.SelectedIndex = 2
            ElseIf OptionNOAA.IsChecked Then
                ' move to the western 1 tab
                MainTab.SelectedIndex = 3
            End If
        ElseIf OptionExistingPts.IsChecked Then
            SetupExistingTable()
            MainTab.SelectedIndex = 4
        ElseIf OptionCoeff.IsChecked Then
            SetupCoeffTable()
            MainTab.SelectedIndex = 5
        End If
    End Sub
    Private Sub Btn2Back_Click(sender As Object, e As RoutedEventArgs) Handles Btn2Back.Click
        MainTab.SelectedIndex = 1
    End Sub
    ' ============================== Manual Input Methods ============================== 
    Sub SetupHydro35Table()
        ' these settings are created only once

        ' Left Column Settings
        With Hydro35Table.RowHeaders
            ' Called only from the Loaded handler; sets the row-header width and the header text
            ' for a 3-by-2 grid of 5-, 15- and 60-minute values.
            .Columns(0).Width = New GridLength(100)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With
        ' Data Column Settings
        For CursorX = 1 To 3
            Hydro35Table.Columns(CursorX - 1).Width = New GridLength(80)
            Hydro35Table.Columns(CursorX - 1).HorizontalAlignment = HorizontalAlignment.Center
        Next
        With Hydro35Table
            .ColumnHeaders.Rows(0).Height = "35"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "5-min"
            .ColumnHeaders(0, 1) = "15-min"
            .ColumnHeaders(0, 2) = "60-min"
            .RowHeaders(0, 0) = "2-year (" & UnitIn & ")"
            .RowHeaders(1, 0) = "100-year (" & UnitIn & ")"
        End With
        ' set row heights to accommodate text
        Hydro35Table.Rows(0).Height = "28"
        Hydro35Table.Rows(1).Height = "28"

        ' set data values
        Hydro35Table(0, 0) = Format(Min5(2), GetFormat(Min5(2)))
        ' Row 0 holds return-period index 2 (2-year) and row 1 holds index 8 (100-year).
        ' ComputeIDFHydro35 reads these same six cells back into those same array slots.
        Hydro35Table(0, 1) = Format(Min15(2), GetFormat(Min15(2)))
        Hydro35Table(0, 2) = Format(Min60(2), GetFormat(Min60(2)))
        Hydro35Table(1, 0) = Format(Min5(8), GetFormat(Min5(8)))
        Hydro35Table(1, 1) = Format(Min15(8), GetFormat(Min15(8)))
        Hydro35Table(1, 2) = Format(Min60(8), GetFormat(Min60(8)))

        ' set form specific label
        Hydro35Label3.Content = "Note: Enter rainfall amounts in total " & UnitIn & "."
    End Sub

    Private Sub Btn3Back_Click(sender As Object, e As RoutedEventArgs) Handles Btn3Back.Click
        MainTab.SelectedIndex = 1
    End Sub
    Sub SetupNOAATable()
        ' these settings are created only once

        ' Left Column Settings
        NOAATable.RowHeaders.Columns(0).Width = New GridLength(102)
        ' Called only from the Loaded handler, so the combobox items below are added once.
        NOAATable.RowHeaders.Columns(0).HorizontalAlignment = HorizontalAlignment.Right

        ' Data Column Settings
        For CursorX = 1 To 2
            NOAATable.Columns(CursorX - 1).Width = New GridLength(79)
        Next

        ' Layout: columns are 6-hour and 24-hour; rows 0 and 1 are 2-year and 100-year; row 2 is
        ' the region selector; row 3 is the average elevation. ComputeWesternIDFCurves reads the
        ' cells in this same layout.
        With NOAATable
            .ColumnHeaders.Rows(0).Height = "35"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "6-hour"
            .ColumnHeaders(0, 1) = "24-hour"
            .RowHeaders(0, 0) = "2-year (" & UnitIn & ")"
            .RowHeaders(1, 0) = "100-year (" & UnitIn & ")"
            .RowHeaders(3, 0) = "Ave. elevation (" & UnitFeet & ")"
            .RowHeaders(2, 0) = "State-Region"

        End With
        ' set row heights to accommodate text
        NOAATable.Rows(0).Height = "28"
        NOAATable.Rows(1).Height = "28"
        NOAATable.Rows(2).Height = "28"
        NOAATable.Rows(3).Height = "28"
        ' alignment
        NOAATable.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        NOAATable.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
        NOAATable.Rows(2).HorizontalAlignment = HorizontalAlignment.Center
        NOAATable.Rows(3).HorizontalAlignment = HorizontalAlignment.Left


        ' SPECIAL handling for region selector
        ' Set up combobox
        cmb.SelectedIndex = 0
        ' The first item is a placeholder whose last character is not a digit;
        ' ComputeWesternIDFCurves rejects it by that test. Every region name ends in a digit from
        ' 1 to 5.
        cmb.Margin = New Thickness(0.0, 3.0, 0.0, 3.0)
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

        ' The same combobox goes into both cells of row 2, and merging is allowed, so the row
        ' shows as one selector across both columns.
        NOAATable(2, 0) = cmb
        NOAATable(2, 1) = cmb
        NOAATable.Rows(2).AllowMerging = True ' actually spans across all columns
        NOAATable.CellFactory = New MyCellFactory


        ' set data values
        NOAATable(0, 0) = Format(Hr1, GetFormat(Hr1))
        ' Hr1 is 2-year 6-hour, Hr2 100-year 6-hour, Hr3 2-year 24-hour and Hr4 100-year 24-hour.
        ' The elevation is written into both cells of row 3 so that the merged row shows a single
        ' value.
        NOAATable(1, 0) = Format(Hr2, GetFormat(Hr2))
        NOAATable(0, 1) = Format(Hr3, GetFormat(Hr3))
        NOAATable(1, 1) = Format(Hr4, GetFormat(Hr4))
        NOAATable(3, 0) = Format(HrElev, GetFormat(HrElev))
        NOAATable(3, 1) = Format(HrElev, GetFormat(HrElev))
        NOAATable.Rows(3).AllowMerging = True ' actually spans across all columns
        ' select the correct state combobox
        cmb.SelectedIndex = cmb.Items.IndexOf(HrState)
        ' IndexOf returns −1 when HrState is not in the list (for example when empty), so the
        ' selector falls back to the placeholder item.
        If cmb.SelectedIndex < 0 Then cmb.SelectedIndex = 0


        ' set form specific label
        NOAALabel3.Content = "Note: Enter rainfall amounts in total " & UnitIn & "."

    End Sub

    ''' <summary>
    ''' Returns to the page the data came from. With the coefficient option checked, no branch
    ''' matches and the page stays where it is.
    ''' </summary>
    Private Sub Btn4Back_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Back.Click
        If OptionMapData.IsChecked Then
            If OptionHydro35.IsChecked = True Then
                MainTab.SelectedIndex = 2
            ElseIf OptionNOAA.IsChecked = True Then
                MainTab.SelectedIndex = 3
            End If
        ElseIf OptionExistingPts.IsChecked = True Then
            MainTab.SelectedIndex = 1
        End If
    End Sub
    ''' <summary>
    ''' Public and called after every Finish, Cancel, Open, Home and settings refresh. Each call
    ''' rewrites headers, row heights, values and labels into the 25 rows made in Loaded. Row 0
    ''' holds the correction factor Cf; rows 1 to 24 hold intensities at 5-minute steps up to 120
    ''' minutes.
    ''' </summary>
    Public Sub SetupIDFTable()
        ' these settings are created only once

        ' Row Header Settings (the Row Header is actually the Left Column Header)
        IDFTable.RowHeaders.Columns(0).Width = New GridLength(123)
        IDFTable.RowHeaders.Columns(0).HorizontalAlignment = HorizontalAlignment.Right

        ' Data Column Settings
        For CursorX = 1 To CurveCount
            IDFTable.Columns(CursorX - 1).Width = New GridLength(70) ' this includes the header
            IDFTable.Columns(CursorX - 1).HorizontalAlignment = HorizontalAlignment.Center
        Next

        With IDFTable
            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center

            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "1-yr"
            .ColumnHeaders(0, 1) = "2-yr"
            .ColumnHeaders(0, 2) = "3-yr"
            .ColumnHeaders(0, 3) = "5-yr"
            .ColumnHeaders(0, 4) = "10-yr"
            .ColumnHeaders(0, 5) = IDFIndex6.ToString & "-yr"
            .ColumnHeaders(0, 6) = "50-yr"
            .ColumnHeaders(0, 7) = IDFIndex8.ToString & "-yr"
            .RowHeaders(0, 0) = "Correction Factor, Cf"


            ' set row headers
            For CursorX = 1 To 24
                ' Row n is labelled n × 5 minutes: row 1 is "5-min" and row 24 is "120-min".
                .RowHeaders(CursorX, 0) = (CursorX * 5).ToString & "-min"
            Next

        End With
        ' set row heights to accomodate the text
        For CursorX = 0 To 24
            IDFTable.Rows(CursorX).Height = "26"
        Next

        ' set data values
        Dim Volumes As Single
        Dim Copied As Integer
        Dim Col1 As Integer = CurveCount
        For CursorX = 1 To Col1
            ' Row 0 of each column holds that period's Coefficients entry to two decimals. Copied
            ' counts the rows, so ColumnIndex 5 fills row 1, 10 fills row 2, and 120 fills row 24;
            ' each value comes from Intensity at that many minutes.
            IDFTable(0, CursorX - 1) = Format(Coefficients(CursorX), "0.00")
            Copied = 0
            For ColumnIndex = 5 To 120 Step 5 ' get intensity not total
                Copied = Copied + 1
                Volumes = Intensity(CursorX, ColumnIndex)
                IDFTable(Copied, CursorX - 1) = Format(Volumes, GetFormat(Volumes))
            Next
        Next

        ' set label below the table
        Select Case IdfType
            ' Only "FHA" and "Poly" set the label; any other IdfType leaves the previous text in
            ' place.
            Case "FHA"
                TableLabel.Content = "I = B/(Tc + D) ^ E"
            Case "Poly"
                TableLabel.Content = "I = A + BX + CX^2 + DX^3"

        End Select
        SmallTableLabel.Content = "Note: Rainfall intensities in " & UnitIn & "/hr."
    End Sub
    ''' <summary>
    ''' Shows each period's intensity at 5, 15, 30 and 60 minutes. The table is editable only under
    ''' the existing-points option; under the map-data methods it is a read-only view of the
    ''' intermediate values those methods computed.
    ''' </summary>
    Sub SetupExistingTable()
        ' these settings are created only once

        ' Left Column Settings
        ExistingIDFTable.RowHeaders.Columns(0).Width = New GridLength(96)
        ExistingIDFTable.RowHeaders.Columns(0).HorizontalAlignment = HorizontalAlignment.Right

        ' Data Column Settings
        For CursorX = 1 To CurveCount
            ExistingIDFTable.Columns(CursorX - 1).Width = New GridLength(70)
            ExistingIDFTable.Columns(CursorX - 1).HorizontalAlignment = HorizontalAlignment.Center
        Next

        With ExistingIDFTable
            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "1-yr"
            .ColumnHeaders(0, 1) = "2-yr"
            .ColumnHeaders(0, 2) = "3-yr"
            .ColumnHeaders(0, 3) = "5-yr"
            .ColumnHeaders(0, 4) = "10-yr"
            .ColumnHeaders(0, 5) = IDFIndex6.ToString & "-yr"
            .ColumnHeaders(0, 6) = "50-yr"
            .ColumnHeaders(0, 7) = IDFIndex8.ToString & "-yr"
            .RowHeaders(0, 0) = "5-min"
            .RowHeaders(1, 0) = "15-min"
            .RowHeaders(2, 0) = "30-min"
            .RowHeaders(3, 0) = "60-min"
        End With

        ' set row heights
        For CursorX = 0 To 3
            ExistingIDFTable.Rows(CursorX).Height = "26"
        Next

        ' set data values
        Dim Col1 As Integer = CurveCount
        For CursorX = 1 To Col1
            ExistingIDFTable(0, CursorX - 1) = Format(Intensity(CursorX, 5), GetFormat(Intensity(CursorX, 5)))
            ExistingIDFTable(1, CursorX - 1) = Format(Intensity(CursorX, 15), GetFormat(Intensity(CursorX, 15)))
            ExistingIDFTable(2, CursorX - 1) = Format(Intensity(CursorX, 30), GetFormat(Intensity(CursorX, 30)))
            ExistingIDFTable(3, CursorX - 1) = Format(Intensity(CursorX, 60), GetFormat(Intensity(CursorX, 60)))
        Next

        ' set form specific labels
        If OptionExistingPts.IsChecked Then
            ExistingLabel.Content = "Enter Intensities from Existing IDF Curves or NOAA Atlas 14"
            ExistingIDFLabel.Content = "Note: Enter rainfall intensities in " & UnitIn & "/hr."
            ExistingIDFTable.IsReadOnly = False
            Btn4Clear.IsEnabled = True
            ExistingIDFTable.ShowMarquee = True
        Else
            ExistingIDFTable.IsReadOnly = True
            Btn4Clear.IsEnabled = False
            ExistingIDFTable.ShowMarquee = False
            ExistingIDFLabel.Content = "Note: Rainfall intensities in " & UnitIn & "/hr."
            If OptionHydro35.IsChecked Then
                ExistingLabel.Content = "Computed Intermediate Intensity Values"
            ElseIf OptionNOAA.IsChecked Then
                ExistingLabel.Content = "Computed Intermediate Intensity Values"
            End If
        End If

        ' Apply starts disabled after every refresh; a finished cell edit or a successful import
        ' enables it again.
        Btn4Apply.IsEnabled = False
    End Sub
    ''' <summary>
    ''' The meaning of the rows depends on the form. For B/D/E, rows 1 to 3 are B, D and E. For the
    ''' polynomial, rows 1 to 4 are A, B, C and D, stored in the same CoeffB, CoeffD, CoeffE and
    ''' CoeffF arrays. So those arrays hold different coefficients depending on IdfType.
    ''' </summary>
    Sub SetupCoeffTable()
        ' these settings are created only once

        ' Left Column Settings
        ' set column width and text alignment
        CoeffTable.RowHeaders.Columns(0).Width = New GridLength(80)
        CoeffTable.RowHeaders.Columns(0).HorizontalAlignment = HorizontalAlignment.Right

        ' Data Column Settings
        ' set column width and text alignment

        For CursorX = 1 To CurveCount
            CoeffTable.Columns(CursorX - 1).Width = New GridLength(72)
            CoeffTable.Columns(CursorX - 1).HorizontalAlignment = HorizontalAlignment.Center
        Next

        ' set column headers
        With CoeffTable

            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "1-yr"
            .ColumnHeaders(0, 1) = "2-yr"
            .ColumnHeaders(0, 2) = "3-yr"
            .ColumnHeaders(0, 3) = "5-yr"
            .ColumnHeaders(0, 4) = "10-yr"
            .ColumnHeaders(0, 5) = IDFIndex6.ToString & "-yr"
            .ColumnHeaders(0, 6) = "50-yr"
            .ColumnHeaders(0, 7) = IDFIndex8.ToString & "-yr"
            If OptionCoeff.IsChecked And OptionCoeffPoly.IsChecked Then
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
        ' set row heights
        For CursorX = 0 To 4
            CoeffTable.Rows(CursorX).Height = "26"
        Next

        ' set data values
        Dim Col1 As Integer
        Col1 = CurveCount
        For CursorX = 1 To Col1
            CoeffTable(0, CursorX - 1) = Format(Coefficients(CursorX), "0.00")
            CoeffTable(1, CursorX - 1) = Format(CoeffB(CursorX), "0.0000")
            CoeffTable(2, CursorX - 1) = Format(CoeffD(CursorX), "0.0000")
            CoeffTable(3, CursorX - 1) = Format(CoeffE(CursorX), "0.0000")
            ' Under the B/D/E form row 4 shows "-". Val("-") is 0, so BtnCoeffApply stores 0 in
            ' CoeffF for that form.
            If OptionCoeff.IsChecked And OptionCoeffPoly.IsChecked Then
                CoeffTable(4, CursorX - 1) = Format(CoeffF(CursorX), "0.0000")
            Else
                CoeffTable(4, CursorX - 1) = "-"
            End If
        Next
        ' set form specific label
        If OptionCoeff.IsChecked Then
            If OptionCoeffBDE.IsChecked Then
                CoeffLabel.Content = "Enter Known Equation Coefficients, I = B/(Tc + D)^E"
            Else
                CoeffLabel.Content = "Enter Known Equation Coefficients, I = (A + BX + CX^2 + DX^3)"
            End If
        Else
            CoeffLabel.Content = "Computed IDF Equation Coefficients, I = B/(Tc + D)^E"
        End If
        ' After a refresh, Finish is allowed and Apply is not. CoeffTable_CellEditEnded reverses
        ' this, so edited values must be applied before finishing.
        BtnCoeffApply.IsEnabled = False
        BtnCoeffFinish.IsEnabled = True
        BtnCoeffNext.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Reads 2-year and 100-year depths for 5, 15 and 60 minutes and checks them. It derives
    ''' periods 4 to 7 as weighted blends of the two, builds the 30-minute values, converts the
    ''' depths to hourly rates and hands everything to ComputeBDECoeffs. Any failed check exits
    ''' before the arrays change beyond the six values just read.
    ''' </summary>
    Sub ComputeIDFHydro35()
        Min5(2) = Val(Hydro35Table(0, 0)) ' 2-year
        Min15(2) = Val(Hydro35Table(0, 1))
        Min60(2) = Val(Hydro35Table(0, 2))
        Min5(8) = Val(Hydro35Table(1, 0)) ' 100-year
        Min15(8) = Val(Hydro35Table(1, 1))
        Min60(8) = Val(Hydro35Table(1, 2))

        ' check input
        For CursorX = 2 To 8 Step 6
            If Min5(CursorX) <= 0 Or Min15(CursorX) <= 0 Or Min60(CursorX) <= 0 Then
                Msg = "Precipitation value(s) out of realistic range."
                MsgBox(Msg, 48, "Data Error")
                Exit Sub
            End If
        Next
        For CursorX = 2 To 8 Step 6
            ' Depths should grow with duration. A strictly falling sequence such as 4.8, 3.2, 1.5
            ' is rejected as intensities, while 0.4, 0.8, 1.5 passes.
            If Min5(CursorX) > Min15(CursorX) And Min15(CursorX) > Min60(CursorX) Then
                Msg = "Data values appear to be intensity rather than total " & UnitIn & "."
                MsgBox(Msg, 48, "Data Error")
                Exit Sub
            End If
        Next

        ' Clear the point 1, 3, and Min30() array
        Min5(1) = 0 ' clear 1-year
        ' Periods 1 and 3 have no source here. They are zeroed so that the greater-than-zero test
        ' in ComputeBDECoeffs skips them and they get zero coefficients and no plotted curve.
        Min15(1) = 0
        Min60(1) = 0
        Min5(3) = 0 ' clear 3-year
        Min15(3) = 0
        Min60(3) = 0


        ' Clears Min30 at indexes 0 to CurveCount − 1, and indexes 4 to 7 of the other three
        ' arrays, before those slots are rewritten below.
        Array.Clear(Min30, 0, CurveCount)
        Array.Clear(Min5, 4, 4)
        Array.Clear(Min15, 4, 4)
        Array.Clear(Min60, 4, 4)

        ' do interpolation for indexes 4-7
        Min5(4) = 0.278 * Min5(8) + 0.674 * Min5(2)
        ' Each intermediate period is a fixed blend of the 100-year and 2-year values. With
        ' Min5(2) = 0.3 and Min5(8) = 0.8, indexes 4 to 7 come out as 0.4246, 0.508, 0.6231 and
        ' 0.7118, rising toward the 100-year value.
        Min5(5) = 0.449 * Min5(8) + 0.496 * Min5(2)
        Min5(6) = 0.669 * Min5(8) + 0.293 * Min5(2)
        Min5(7) = 0.835 * Min5(8) + 0.146 * Min5(2)

        Min15(4) = 0.278 * Min15(8) + 0.674 * Min15(2)
        Min15(5) = 0.449 * Min15(8) + 0.496 * Min15(2)
        Min15(6) = 0.669 * Min15(8) + 0.293 * Min15(2)
        Min15(7) = 0.835 * Min15(8) + 0.146 * Min15(2)

        Min60(4) = 0.278 * Min60(8) + 0.674 * Min60(2)
        Min60(5) = 0.449 * Min60(8) + 0.496 * Min60(2)
        Min60(6) = 0.669 * Min60(8) + 0.293 * Min60(2)
        Min60(7) = 0.835 * Min60(8) + 0.146 * Min60(2)

        ' interpolate values for min30()
        For CursorX = 1 To CurveCount
            ' The 30-minute value is built only for periods that have data. Example: Min60 = 1.5
            ' and Min15 = 0.8 give 0.49 × 1.5 + 0.51 × 0.8 = 1.143.
            Select Case CursorX
                Case 2, 4, 5, 6, 7, 8
                    Min30(CursorX) = 0.49 * Min60(CursorX) + 0.51 * Min15(CursorX)
                Case Else
            End Select
        Next
        ' convert back to total 5, 15, 30 minutes
        For CursorX = 1 To CurveCount
            ' Multiplying by 60 divided by the duration turns a depth into an hourly rate: a 0.4
            ' five-minute depth becomes 4.8 per hour. The 60-minute value is left as it is because
            ' its depth already equals its hourly rate.
            Select Case CursorX
                Case 2, 4, 5, 6, 7, 8
                    Min5(CursorX) = Min5(CursorX) * 12
                    Min15(CursorX) = Min15(CursorX) * 4
                    Min30(CursorX) = Min30(CursorX) * 2
                Case Else
            End Select
        Next
        ComputeBDECoeffs()
    End Sub
    ''' <summary>
    ''' Reads the four NOAA depths, the elevation and the region, and checks them. GetNOAA2Coeffs
    ''' then turns them into 2-year and 100-year 60-minute values. The method interpolates the
    ''' periods in between and derives the 5-, 15- and 30-minute rates from fixed ratios before
    ''' fitting.
    ''' </summary>
    Sub ComputeWesternIDFCurves()
        Hr1 = Val(NOAATable(0, 0)) ' 2-year 6-hour
        Hr2 = Val(NOAATable(1, 0)) ' 100-year 6-hour
        Hr3 = Val(NOAATable(0, 1)) ' 2-year 24-hour
        Hr4 = Val(NOAATable(1, 1)) '100-year 24-hour
        HrElev = Val(NOAATable(3, 0))
        ' HrState is stored before validation, so a rejected run still keeps the chosen region for
        ' the next time the table is filled.
        HrState = cmb.SelectedItem
        ' check input
        If Hr1 <= 0 Or Hr2 <= 0 Or Hr3 <= 0 Or Hr4 <= 0 Then
            Msg = "Value(s) out of realistic range."
            MsgBox(Msg, 48, "Data Error")
            Exit Sub
        End If

        ' Takes the value of the last character: "Oregon-3" gives 3 and passes, while "Please
        ' choose..." ends in "." and gives 0.
        If Val(Right(HrState, 1)) = 0 Then
            Msg = "Please select a State"
            MsgBox(Msg, 48, "Data Error")
            Exit Sub
        Else
            ' The regions listed in the first two cases have no elevation term in GetNOAA2Coeffs,
            ' so they skip the elevation check. Their elevation cell may hold "Not required",
            ' which Val reads as 0.
            Select Case HrState
                Case "Colorado-2", "Idaho-1", "Idaho-3", "Oregon-2", "Oregon-3", "Oregon-4", "Oregon-5"
                    ' eliminates a factor
                Case "Washington-2", "Washington-3", "Washington-4"
                    ' eliminates a factor that reduces the 3-hour
                Case Else
                    ' All other State/Regions
                    If HrElev <= 0 Then
                        Msg = "Please enter Average Elevation."
                        MsgBox(Msg, 48, "Data Error")
                        Exit Sub
                    End If
            End Select
        End If

        ' Clear the point 1, 3, and Min30() array
        Min5(1) = 0 ' clear 1-year
        Min15(1) = 0
        Min60(1) = 0
        Min5(3) = 0 ' clear 3-year
        Min15(3) = 0
        Min60(3) = 0


        ' Same clearing as in ComputeIDFHydro35: periods 1 and 3 stay zero and indexes 4 to 7 are
        ' rebuilt below.
        Array.Clear(Min30, 0, CurveCount)
        Array.Clear(Min5, 4, 4)
        Array.Clear(Min15, 4, 4)
        Array.Clear(Min60, 4, 4)

        ' initialize Hr601, Hr606, Y2A, Y2B, Y100A, Y100B, Y2Z, Y100Z
        GetNOAA2Coeffs(HrState)

        Min60(2) = Hr601
        Dim B As Single
        ' Spreads the 2-year to 100-year difference over 4.9 steps; the factors 1.22, 2.15, 3.2
        ' and 4.1 place periods 4 to 7 along it. Example: Hr601 = 0.5 and Hr606 = 1.48 give B =
        ' 0.2, so the values are 0.744, 0.93, 1.14, 1.32 and then 1.48.
        B = (Hr606 - Hr601) / 4.9
        Min60(4) = Min60(2) + 1.22 * B
        Min60(5) = Min60(2) + 2.15 * B
        Min60(6) = Min60(2) + 3.2 * B
        Min60(7) = Min60(2) + 4.1 * B
        Min60(8) = Hr606

        For CursorX = 1 To 8
            Select Case CursorX
                Case 2, 4, 5, 6, 7, 8
                    ' Each short duration is a fixed fraction of the 60-minute depth, then scaled
                    ' to an hourly rate. Example: Min60(2) = 0.5 gives Min5 = 1.74, Min30 = 0.79
                    ' and Min15 = 1.14.
                    Min5(CursorX) = Min60(CursorX) * 0.29 * 12 ' in fractional inches
                    Min30(CursorX) = Min60(CursorX) * 0.79 * 2 ' in fractional inches
                    Min15(CursorX) = Min60(CursorX) * 0.57 * 4 ' in fractional inches
                Case Else
            End Select
        Next

        ComputeBDECoeffs()
    End Sub
    ''' <summary>
    ''' Sets Hr601 from the 2-year 6- and 24-hour depths, as Y2A + Y2B × Hr1 × (Hr1 / Hr3), plus an
    ''' elevation term in hundreds for regions that have one. Hr606 is built the same way from Hr2
    ''' and Hr4. Example for Colorado-1 with Hr1 1.2, Hr3 2.0, Hr2 2.8, Hr4 4.0 and elevation 6000:
    ''' Hr601 ≈ 0.728 and Hr606 ≈ 1.897 + 0.860 − 0.48 ≈ 2.277.
    ''' </summary>
    Sub GetNOAA2Coeffs(State As String)
        Select Case State
            Case "Colorado-1", "Wyoming-3"
                Y2A = 0.218 : Y2B = 0.709 : Y2Z = 0
                Y100A = 1.897 : Y100B = 0.439 : Y100Z = -0.008
                Hr601 = Y2A + Y2B * Hr1 * (Hr1 / Hr3)
                Hr606 = Y100A + Y100B * Hr2 * (Hr2 / Hr4) + Y100Z * (HrElev / 100.0!)
            Case "Colorado-2"
                Y2A = -0.011 : Y2B = 0.942 : Y2Z = 0
                Y100A = 0.494 : Y100B = 0.755 : Y100Z = 0
                Hr601 = Y2A + Y2B * Hr1 * (Hr1 / Hr3)
                Hr606 = Y100A + Y100B * Hr2 * (Hr2 / Hr4)
            Case "Colorado-3", "Wyoming-2", "Montana-2"
                Y2A = 0.019 : Y2B = 0.711 : Y2Z = 0
                Y100A = 0.338 : Y100B = 0.67 : Y100Z = 0.001
                Hr601 = Y2A + Y2B * Hr1 * (Hr1 / Hr3)
                Hr606 = Y100A + Y100B * Hr2 * (Hr2 / Hr4) + Y100Z * (HrElev / 100.0!)
            Case "Colorado-4", "Wyoming-1", "Montana-1"
                Y2A = 0.028 : Y2B = 0.89 : Y2Z = 0
                Y100A = 0.671 : Y100B = 0.757 : Y100Z = -0.003
                Hr601 = Y2A + Y2B * Hr1 * (Hr1 / Hr3)
                Hr606 = Y100A + Y100B * Hr2 * (Hr2 / Hr4) + Y100Z * (HrElev / 100.0!)
            Case "Idaho-1", "Oregon-2", "Washington-2"
                Y2A = 0.077 : Y2B = 0.715 : Y2Z = 0
                Y100A = 0.187 : Y100B = 0.833 : Y100Z = 0
                Hr601 = Y2A + Y2B * Hr1 * (Hr1 / Hr3) - 0.00012944571359865337
                Hr606 = Y100A + Y100B * Hr2 * (Hr2 / Hr4)
            Case "Idaho-2", "Oregon-1", "Washington-1"
                Y2A = 0.019 : Y2B = 0.711 : Y2Z = 0.001
                Y100A = 0.338 : Y100B = 0.67 : Y100Z = 0.001
                Hr601 = Y2A + Y2B * Hr1 * (Hr1 / Hr3) + Y2Z * (HrElev / 100.0!)
                Hr606 = Y100A + Y100B * Hr2 * (Hr2 / Hr4) + Y100Z * (HrElev / 100.0!)
            Case "Idaho-3"
                Y2A = 0.005 : Y2B = 0.852 : Y2Z = 0
                Y100A = 0.322 : Y100B = 0.789 : Y100Z = 0
                Hr601 = Y2A + Y2B * Hr1 * (Hr1 / Hr3)
                Hr606 = Y100A + Y100B * Hr2 * (Hr2 / Hr4)
            Case "Oregon-3", "Washington-3"
                Y2A = 0.157 : Y2B = 0.513 : Y2Z = 0
                Y100A = 0.324 : Y100B = 0.752 : Y100Z = 0
                Hr601 = Y2A + Y2B * Hr1 * (Hr1 / Hr3)
                ' For these regions the 100-year value is scaled from the computed 2-year value by
                ' Hr2 / Hr1 rather than from Hr2 × Hr2 / Hr4.
                Hr606 = Y100A + Y100B * Hr601 * (Hr2 / Hr1)
            Case "Oregon-4"
                Y2A = 0.16 : Y2B = 0.52 : Y2Z = 0
                Y100A = 0.177 : Y100B = 0.965 : Y100Z = 0
                Hr601 = Y2A + Y2B * Hr1 * (Hr1 / Hr3)
                Hr606 = Y100A + Y100B * Hr601 * (Hr2 / Hr1)
            Case "Oregon-5", "Washington-4"
                Y2A = 0.005 : Y2B = 0.852 : Y2Z = 0
                Y100A = 0.322 : Y100B = 0.789 : Y100Z = 0
                Hr601 = Y2A + Y2B * Hr1 * (Hr1 / Hr3)
                Hr606 = Y100A + Y100B * Hr2 * (Hr2 / Hr4)
            Case Else
        End Select
    End Sub
    Sub ComputeBDECoeffs() ' used by FHA Chart/Table and Coeff Equation Options
        'Using Min5, Min30, and Min60 compute the "Best Fit" Coeff for every return period
        ' Try D = 0.1 to 1000 every 0.1 and compare slopes.
        ' Accept first fit.
        PowerEq = False
        FHAEq = False
        Dim D, F1, F2, F3, Y1, Y2, Y3, m12, m23, Lnm23, Cx, CoeffBF As Single

        For CursorX = 1 To CurveCount
            ' Periods whose 5-, 15-, 30- or 60-min value is zero or negative get B, D and E of 0 and
            ' are not fitted.
            If Min5(CursorX) > 0 And Min15(CursorX) > 0 And Min30(CursorX) > 0 And Min60(CursorX) > 0 Then
                ' Search from D = 0.1 upward in steps of 0.1. Raising D shrinks ln((30+D)/(5+D))
                ' faster than ln((60+D)/(30+D)), which raises m12 relative to m23 until the test
                ' below passes. Example: with 6, 3 and 2 at D = 0.1, m12 ≈ 0.39 and m23 ≈ 0.59, so
                ' D keeps rising.
                D = 0.1
                Do
                    ' Leaving here ends the whole method. Later periods keep their old
                    ' coefficients, the IdfType, saved-flag, table refresh and page change are
                    ' skipped, and FinishMe stays as the caller set it.
                    If D > 1000 Then
                        Msg = "No Solution: Values may be non-uniform or unrealistic." _
                            & CR & "Values should increase with return period."
                        MsgBox(Msg, 48, "Data Error")
                        Exit Sub
                    End If
                    F1 = Math.Log(5 + D)
                    Y1 = Math.Log(Min5(CursorX))
                    F2 = Math.Log(30 + D)
                    Y2 = Math.Log(Min30(CursorX))
                    F3 = Math.Log(60 + D)
                    Y3 = Math.Log(Min60(CursorX))
                    ' m12 is the falling log-log slope between 5 and 30 minutes, and m23 the slope
                    ' between 30 and 60 minutes; Min15 plays no part in this fit.
                    m12 = (Y1 - Y2) / (F2 - F1)
                    m23 = (Y2 - Y3) / (F3 - F2)
                    Lnm23 = (Y2 - Y3) / (F3 - F2)
                    If m12 >= m23 Then Exit Do ' Accept this D value.
                    D = D + 0.1
                Loop Until D > 1001 ' bail
                ' Cx = E × ln(60 + D) + ln(Min60), so B = Min60 × (60 + D)^E and the fitted curve
                ' passes exactly through the 60-minute value. Example: D = 10, E = 0.7, Min60 = 2
                ' give B ≈ 2 × 19.57 ≈ 39.1.
                Cx = Lnm23 * F3 + Y3
                CoeffBF = Math.Exp(Cx)

            Else
                ' Periods with any zero or negative input get zero B, D and E; ComputeAltBDECoeff
                ' still runs for them.
                D = 0
                Lnm23 = 0
                Cx = 0
                CoeffBF = 0
            End If
            CoeffB(CursorX) = CoeffBF
            CoeffD(CursorX) = D
            CoeffE(CursorX) = Lnm23

            ' see if there is a better fit for the FHA equation
            ComputeAltBDECoeff(CursorX)

        Next CursorX
        ' "FHA" is set even when the power form was picked, because that form is stored as D = 0
        ' and E = −N, which the same B/(Tc+D)^E formula expresses.
        IdfType = "FHA"
        INeedSaved.IDFFile = True
        SetupExistingTable()
        Btn4Apply.IsEnabled = False
        Btn4Finish.IsEnabled = True
        Btn4Next.IsEnabled = True


        ' After a Finish button the results page is shown directly and FinishMe is cleared, which
        ' tells the caller that the computation finished; otherwise the existing-points page shows
        ' the intermediate values.
        If FinishMe = True Then
            FinishMe = False
            MainTab.SelectedIndex = 0
            PlotIDF()
            SetupIDFTable()
        Else
            MainTab.SelectedIndex = 4
        End If
    End Sub
    ''' <summary>
    ''' Compares the fitted curve's 15-minute value with the input. Within 3 percent the B/D/E fit
    ''' stands. Otherwise a power law through the 5- and 30-minute points is tried, and whichever
    ''' lies closer to the 15-minute input is kept. The shared flags then hold that choice for every
    ''' later period.
    ''' </summary>
    Private Sub ComputeAltBDECoeff(RetPd As Integer)
        ' The primary method has preference.
        ' Only if the others are still out-of-bounds, then can this be set to true.
        ' This should only be run if the B, D, E factors were successfully computed.

        If Min5(RetPd) = 0 Or Min15(RetPd) = 0 Or Min30(RetPd) = 0 Or FHAEq Then Exit Sub
        Dim X As Single
        ' X is the B/D/E prediction at 15 minutes. Example: B 39.1, D 10, E 0.7 give 39.1 / 25^0.7
        ' ≈ 4.11. Against Min15 = 4.0 the gap 0.11 is within 0.12 (3 percent), so FHAEq is set.
        X = CoeffB(RetPd) / (15 + CoeffD(RetPd)) ^ CoeffE(RetPd)
        Dim DiffB As Single = Math.Abs(X - Min15(RetPd))
        If DiffB <= 0.03 * Min15(RetPd) And PowerEq = False Then 'Within 3%, good enough for 15-min
            FHAEq = True
        Else
            Dim K As Single = 0
            Dim N As Single = 0
            ' Because 30 / 5 = 6, N = ln(Min30 / Min5) / ln 6 and K = Min5 / 5^N make K × T^N hit
            ' both points. Example: Min5 = 6 and Min30 = 3 give N ≈ −0.387, K ≈ 11.19 and a
            ' 15-minute value of about 3.92.
            N = Math.Log(Min30(RetPd) / Min5(RetPd))
            N = N / Math.Log(6)
            K = Min5(RetPd) / (5 ^ N)
            Dim PowerVal As Single = K * 15 ^ N
            ' Once PowerEq is set, later periods take the power form even where it fits worse, so
            ' all periods share one form.
            If Math.Abs(PowerVal - Min15(RetPd)) < DiffB Or PowerEq = True Then
                CoeffB(RetPd) = K
                CoeffD(RetPd) = 0
                ' Storing D = 0 and E = −N makes B / (Tc + 0)^E equal K × Tc^N.
                CoeffE(RetPd) = N * -1
                PowerEq = True
            Else
                FHAEq = True
            End If ' (k*15^N) - min15
        End If ' X-min15
    End Sub
    '==============================Importing from Existing IDF File ===============================

    ' ============================== Hydro-35 Tab Button Clicks ============================== 
    Private Sub Btn2Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn2Next.Click
        ' Both map-data inputs give 2-year and 100-year values placed at indexes 2 and 8, so the
        ' headers for columns 6 and 8 are fixed at 25 and 100.
        IDFIndex6 = 25
        IDFIndex8 = 100
        ComputeIDFHydro35() ' test for only the 5 factors. Adjust the Hydro_35 data
    End Sub
    Private Sub Btn3Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn3Next.Click
        ' Check for input values
        IDFIndex6 = 25
        IDFIndex8 = 100
        ComputeWesternIDFCurves()
    End Sub
    ''' <summary>
    ''' Cells are read with Val, so a blank or non-numeric cell becomes 0 and that period is left
    ''' unfitted with zero coefficients.
    ''' </summary>
    Private Sub Btn4Apply_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Apply.Click
        ' Fill in the inputs and set Min30() array
        For CursorX = 1 To CurveCount
            Min5(CursorX) = Val(ExistingIDFTable(0, CursorX - 1))
            Min15(CursorX) = Val(ExistingIDFTable(1, CursorX - 1))
            Min30(CursorX) = Val(ExistingIDFTable(2, CursorX - 1))
            Min60(CursorX) = Val(ExistingIDFTable(3, CursorX - 1))
        Next CursorX

        ComputeBDECoeffs()
    End Sub
    Private Sub ExistingIDFTable_CellEditEnded(sender As Object, e As CellEditEventArgs) Handles ExistingIDFTable.CellEditEnded
        Btn4Apply.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Sets every cell of rows 0 to 3 to "0" after confirmation; the arrays themselves are
    ''' unchanged until Apply is clicked.
    ''' </summary>
    Private Sub Btn4Clear_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Clear.Click
        ' fill the Existing Table with rainfall intensities if desired.
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Msg = "Clear this table?"
        Beep()
        If MsgBox(Msg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Clear Intensities") = vbYes Then
            For I = 1 To 4
                J = I - 1
                For K = 1 To CurveCount
                    ExistingIDFTable(J, K - 1) = "0"
                Next K
            Next I
            ' Returns the selection to the first cell, ready for new entries.
            ExistingIDFTable.Select(0, 0, True)
        End If
    End Sub

    ''' <summary>
    ''' Shows the coefficients fitted by the last ComputeBDECoeffs run.
    ''' </summary>
    Private Sub Btn4Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Next.Click
        SetupCoeffTable()
        MainTab.SelectedIndex = 5
    End Sub
    ' ============================== Coeff Tab Button Click ============================== 

    Private Sub BtnCoeffBack_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffBack.Click
        ' The coefficient page was reached from the method page under the coefficient option and
        ' from the existing-points page otherwise; Back follows the same route in reverse.
        If OptionCoeff.IsChecked Then
            MainTab.SelectedIndex = 1
        Else
            MainTab.SelectedIndex = 4
        End If
    End Sub

    ''' <summary>
    ''' Reads all five rows into the coefficient arrays by Val and marks the file as unsaved. It
    ''' then redraws the table, which disables Apply and enables Finish. The equation type changes
    ''' only under the coefficient option.
    ''' </summary>
    Private Sub BtnCoeffApply_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffApply.Click
        For CursorX = 1 To CurveCount
            Coefficients(CursorX) = Val(CoeffTable(0, CursorX - 1))
            CoeffB(CursorX) = Val(CoeffTable(1, CursorX - 1))
            CoeffD(CursorX) = Val(CoeffTable(2, CursorX - 1))
            CoeffE(CursorX) = Val(CoeffTable(3, CursorX - 1))
            CoeffF(CursorX) = Val(CoeffTable(4, CursorX - 1))
        Next CursorX
        INeedSaved.IDFFile = True
        SetupCoeffTable()

        If OptionCoeff.IsChecked Then
            If OptionCoeffBDE.IsChecked Then
                IdfType = "FHA"
            Else
                IdfType = "Poly"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any edit disables Finish and Next until Apply is clicked, so unapplied values cannot reach
    ''' the results.
    ''' </summary>
    Private Sub CoeffTable_CellEditEnded(sender As Object, e As CellEditEventArgs) Handles CoeffTable.CellEditEnded
        BtnCoeffApply.IsEnabled = True
        BtnCoeffFinish.IsEnabled = False
        BtnCoeffNext.IsEnabled = False
        BtnCoeffApply.Focus()
    End Sub

    Private Sub BtnCoeffClear_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffClear.Click
        ' clear the coefficient table if desired.
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Msg = "Clear coefficients (Cf preserved)?"
        Beep()
        If MsgBox(Msg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Clear Coefficients") = vbYes Then
            For I = 2 To 5 ' keep Cf
                J = I - 1
                For K = 1 To CurveCount
                    CoeffTable(J, K - 1) = "0"
                Next K
            Next I
            CoeffTable.Select(1, 0, True)
        End If
    End Sub
    ''' <summary>
    ''' FinishMe still True after the call means the compute method returned early on bad input; the
    ''' flag is reset and IDFMethod is skipped. Otherwise ComputeBDECoeffs has already shown the
    ''' results page.
    ''' </summary>
    Private Sub Btn2Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn2Finish.Click
        FinishMe = True
        ComputeIDFHydro35()
        If FinishMe Then
            FinishMe = False
            Exit Sub
        End If
        IDFMethod()
    End Sub
    Private Sub Btn3Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn3Finish.Click
        FinishMe = True
        ComputeWesternIDFCurves()
        If FinishMe Then
            FinishMe = False
            Exit Sub
        End If
        IDFMethod()
    End Sub

    ''' <summary>
    ''' No recomputation: the results use whatever the arrays hold from the last Apply. After an
    ''' import, Finish stays disabled until Apply.
    ''' </summary>
    Private Sub Btn4Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Finish.Click
        FinishMe = False
        IDFMethod()
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub
    Private Sub BtnCoeffFinish_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffFinish.Click
        FinishMe = False
        IDFMethod()
        ' The values entered are already stored.
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub
    ''' <summary>
    ''' Records the method code used by btnNew: 1 Hydro-35, 2 NOAA, 3 existing points, 4 B/D/E
    ''' coefficients, 5 polynomial. Map-data methods also fix the column 6 and 8 return periods at
    ''' 25 and 100.
    ''' </summary>
    Sub IDFMethod()
        If OptionMapData.IsChecked Then
            If OptionHydro35.IsChecked Then
                IDFDevMethod = 1 ' Hydro-35 Method
            Else
                IDFDevMethod = 2 ' Western Region #1/#10 NOAA Atlas 2
            End If
            IDFIndex6 = 25
            IDFIndex8 = 100
        ElseIf OptionExistingPts.IsChecked Then
            IDFDevMethod = 3
        ElseIf OptionCoeff.IsChecked Then
            If OptionCoeffBDE.IsChecked Then
                IDFDevMethod = 4
            Else
                IDFDevMethod = 5
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each Cancel button returns to the results page redrawn from the current arrays; values
    ''' already applied or computed are not rolled back.
    ''' </summary>
    Private Sub Btn1WizCancel_Click(sender As Object, e As RoutedEventArgs) Handles Btn1WizCancel.Click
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
    ''' <summary>
    ''' Draws one line per return period from Intensity sampled every minute from 0 to 60. Periods
    ''' whose samples are never positive are left out, so uncomputed periods such as 1- and 3-year
    ''' after a map-data method do not appear.
    ''' </summary>
    Sub PlotIDF()

        IDFChart.Reset(True)
        IDFChart.BeginUpdate()
        Dim Dur As Single
        Dim MaxY As Single
        Dim NumX As Integer
        Dim k As Integer
        ' loop through each IDF curve in the file 1, 2, 3, 5, 10, 25, 50, 100
        NumX = 60 ' 60 min limit

        ' Periods are added from the highest index down, so the last period's series goes into the
        ' chart first.
        For CursorX = CurveCount To 1 Step -1
            ' Create 2 data arrays for the next IDF curve
            Dim Yvals(NumX) As Single
            Dim Xvals(NumX) As Single
            MaxY = 0
            ' Dur runs 0 to 60 in whole steps, giving 61 samples; k converts it to the array
            ' index.
            For Dur = 0 To NumX
                k = CInt(Dur)
                Xvals(k) = Dur
                Yvals(k) = Intensity(CursorX, Dur)
                If Yvals(k) > MaxY Then MaxY = Yvals(k)
            Next

            ' Plot each IDF curve if the data has been computed
            If MaxY > 0 Then
                Dim ySeries As Object = New XYDataSeries()
                With ySeries
                    .XValuesSource = Xvals
                    .ValuesSource = Yvals
                    .Label = GetReturnPeriod(CursorX) & "yr"
                    .ConnectionStrokeThickness = 3
                    .ConnectionStroke = IDFColors(CursorX)
                End With
                IDFChart.Data.Children.Add(ySeries)
            End If
        Next

        ' chart options include the following ' create the "Rainfall" chart
        IDFChart.View.AxisX.MinorUnit = NumX / 60
        IDFChart.View.AxisX.MajorUnit = NumX / 12
        IDFChart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        IDFChart.View.AxisX.MinorGridStrokeThickness = 0.5
        IDFChart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        IDFChart.View.AxisX.MajorGridStrokeDashes = Nothing
        IDFChart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        IDFChart.View.AxisY.MajorGridStrokeDashes = Nothing
        IDFChart.View.AxisX.MajorTickHeight = 6
        IDFChart.View.AxisX.MinorTickHeight = 4
        IDFChart.View.AxisY.MajorTickHeight = 6
        IDFChart.View.AxisY.MinorTickHeight = 4
        IDFChart.View.AxisX.Title = "Time (min)"
        IDFChart.View.AxisY.Title = "Intensity (" & UnitIn & "/hr)"
        LineAreaOptions.SetOptimizationRadius(IDFChart, 1)
        ' A LogBase of NaN keeps the Y axis linear.
        IDFChart.View.AxisY.LogBase = Double.NaN
        IDFChart.ChartType = ChartType.XYPlot
        IDFChart.EndUpdate()
    End Sub
    ''' <summary>
    ''' Opens a fixed web page in the default browser through the shell.
    ''' </summary>
    Private Sub btnNOAA_Click(sender As Object, e As RoutedEventArgs) Handles btnNOAA.Click
        System.Diagnostics.Process.Start("https://hdsc.nws.noaa.gov/hdsc/pfds/index.html")

    End Sub
    ''' <summary>
    ''' Fills ExistingIDFTable from a CSV or text export of intensities. A header row of return
    ''' periods is found first; the 5-, 15-, 30- and 60-minute rows are then copied into the
    ''' matching columns. The arrays change only when the user clicks Apply afterwards.
    ''' </summary>
    Private Sub Btn4Import_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Import.Click
        Dim RetPdIndex As Integer
        Dim Sequence As Double
        Dim FileName As String
        Dim FNum As Integer
        Dim ArrayLine() As String ' array of strings, zero based
        Dim InputLine As String

        Dim dlg As New OpenFileDialog() ' open existing file
        dlg.DefaultExt = "csv" ' Default file extension
        dlg.Filter = "Comma separated files (.csv)|*.csv|Text documents (.txt)|*.txt" ' Filter files by extension
        ' Show open file dialog box
        Dim result? As Boolean = dlg.ShowDialog()

        ' Process open file dialog box results
        If result = True Then
            Try
                ' Open file dialog box results
                FileName = dlg.FileName
                FNum = FreeFile()
                FileOpen(FNum, FileName, OpenMode.Input)

                ' Read first few lines, search for key phrase, eliminate header
                ArrayLine = {""}
                Do While Not EOF(FNum) ' get the first 2-year line
                    InputLine = LineInput(FNum)
                    ' The search for the heading ignores case. After it, lines are skipped until
                    ' the exact heading line. A depth-type file is rejected, because the table
                    ' expects intensities.
                    If LCase(InputLine).Contains(LCase("Point precipitation frequency estimates")) Then
                        Do Until InputLine = "PRECIPITATION FREQUENCY ESTIMATES"
                            InputLine = LineInput(FNum)
                            If InputLine = "Data type: Precipitation depth" Then
                                ' change data to IDF and re-export
                                Msg = "This file is in the wrong format." & CR _
                                    & "Please re-export NOAA Data type as Precipitation intensity and try again."
                                MsgBox(Msg, 2 + 4, "Import Error")
                                FileClose(FNum)
                                Exit Sub
                            End If
                        Loop
                        ' The line after the heading is taken as the return-period header.
                        ' ArrayLine keeps it for every data row, to map each column to a period.
                        InputLine = LineInput(FNum) ' now there should be a line of data
                        ArrayLine = InputLine.Split(",")
                        Exit Do
                    Else
                        ' Without the heading, the first line itself is the header, and it is
                        ' rejected unless its first field reads as a nonzero number.
                        ArrayLine = InputLine.Split(",")
                        If Val(ArrayLine(0)) = 0 Then
                            Msg = "This file is in the wrong format."
                            MsgBox(Msg, 2 + 4, "Import Error")
                            FileClose(FNum)
                            Exit Sub
                        End If
                        Exit Do
                    End If
                Loop

                ' Now read the data
                Do While Not EOF(FNum)
                    InputLine = LineInput(FNum)
                    ' Val of the first two characters picks the row: "5-min" gives 5, "15-min"
                    ' gives 15, "10-min" gives 10 and "120-min" gives 12. Only 5, 15, 30 and 60
                    ' are used.
                    Sequence = Val(Strings.Left(InputLine, 2))

                    Select Case Sequence ' get the data
                        Case 5 ' first sequence
                            Dim SeqVals() As String
                            SeqVals = InputLine.Split(",")
                            For CursorX = 1 To UBound(SeqVals)
                                ' Column 0 is the duration label, so columns start at 1.
                                ' GetReturnPeriodIndex maps the header value to a period index,
                                ' and only a positive result writes a cell.
                                RetPdIndex = GetReturnPeriodIndex(Val(ArrayLine(CursorX)))
                                If RetPdIndex > 0 Then
                                    ExistingIDFTable(0, RetPdIndex - 1) = SeqVals(CursorX)
                                ElseIf RetPdIndex = CurveCount Then
                                    Exit For ' skip the unnecessary
                                End If
                            Next
                        Case 15 ' second sequence
                            Dim SeqVals() As String
                            SeqVals = InputLine.Split(",")
                            For CursorX = 1 To UBound(SeqVals)
                                RetPdIndex = GetReturnPeriodIndex(Val(ArrayLine(CursorX)))
                                If RetPdIndex > 0 Then
                                    ExistingIDFTable(1, RetPdIndex - 1) = SeqVals(CursorX)
                                ElseIf RetPdIndex = CurveCount Then
                                    Exit For ' skip the unnecessary
                                End If
                            Next
                        Case 30 ' third sequence
                            Dim SeqVals() As String
                            SeqVals = InputLine.Split(",")
                            For CursorX = 1 To UBound(SeqVals)
                                RetPdIndex = GetReturnPeriodIndex(Val(ArrayLine(CursorX)))
                                If RetPdIndex > 0 Then
                                    ExistingIDFTable(2, RetPdIndex - 1) = SeqVals(CursorX)
                                ElseIf RetPdIndex = CurveCount Then
                                    Exit For ' skip the unnecessary
                                End If
                            Next
                        Case 60 ' fourth sequence
                            Dim SeqVals() As String
                            SeqVals = InputLine.Split(",")
                            For CursorX = 1 To UBound(SeqVals)
                                RetPdIndex = GetReturnPeriodIndex(Val(ArrayLine(CursorX)))
                                If RetPdIndex > 0 Then
                                    ExistingIDFTable(3, RetPdIndex - 1) = SeqVals(CursorX)
                                ElseIf RetPdIndex = CurveCount Then
                                    Exit For ' skip the unnecessary
                                End If
                            Next
                            ' Reading stops after the 60-minute row; any later lines are ignored.
                            Exit Do
                        Case Else
                    End Select
                Loop

                FileClose(FNum)
                Msg = "Import was successful." & CR _
                    & "Click [Apply] to accept."
                MessageBox.Show(Msg, "Import IDF Data", MessageBoxButton.OK)
                ' Apply is the only way forward: Finish and Next stay disabled until the imported
                ' values are applied.
                Btn4Apply.IsEnabled = True
                Btn4Finish.IsEnabled = False
                Btn4Next.IsEnabled = False
                Btn4Apply.Focus()
            Catch ex As Exception
                MsgBox(ex.Message)
            Finally
                ' Closes the file number on every path, including exceptions raised while parsing.
                FileClose(FNum)
            End Try
        Else
            Exit Sub
        End If

    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs) Handles btnSave.Click
        SaveIDFDialog()
    End Sub
    ''' <summary>
    ''' Writes the file line by line: a heading, GoMetric, IDFDevMethod, IdfType, the chart title,
    ''' two equation lines for "FHA" or "Poly", one line of five coefficients per period, a label
    ''' line, one line of four intermediate intensities per period, then IDFIndex6 and IDFIndex8.
    ''' </summary>
    Sub SaveIDFCurves()
        Dim I As Integer
        Try
            ' save current idf data
            I = FreeFile()
            FileOpen(I, IDFFilePath, OpenMode.Output)
            PrintLine(I, "Stormwater Studio IDF File")
            PrintLine(I, GoMetric)
            PrintLine(I, IDFDevMethod)
            PrintLine(I, IdfType)
            PrintLine(I, ChartTitle.Text)
            Select Case IdfType
                Case "FHA"
                    PrintLine(I, "I = B/(Tc + D)^E)")
                    PrintLine(I, "Equation Coefficients = B, D, E, n/a")
                Case "Poly"
                    PrintLine(I, "I = A + BX + CX^2 + DX^3")
                    PrintLine(I, "Equation Coefficients = A, B, C, D")
            End Select

            For CursorX = 1 To CurveCount
                ' WriteLine writes comma-separated fields in the order Cf, B, D, E, F for each
                ' period.
                WriteLine(I, Coefficients(CursorX), CoeffB(CursorX), CoeffD(CursorX), CoeffE(CursorX), CoeffF(CursorX))
            Next CursorX
            PrintLine(I, "Intermediate Intensity Values = 5-min, 15-min, 30-min, 60-min")
            For CursorX = 1 To CurveCount
                WriteLine(I, Min5(CursorX), Min15(CursorX), Min30(CursorX), Min60(CursorX))
            Next CursorX
            WriteLine(I, IDFIndex6)
            WriteLine(I, IDFIndex8)
            FileClose(I)
            Me.Title = "Rainfall Wizard - " & IdfFilename
            IDFChartTitle = ChartTitle.Text
            ' The unsaved flag is cleared and the path stored only after the file is closed
            ' without error; an exception skips both, which the Closing handler relies on.
            INeedSaved.IDFFile = False
            My.Settings.IDFFilePathSetting = IDFFilePath
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            FileClose(I)
        End Try

    End Sub

    Private Sub btnOpen_Click(sender As Object, e As RoutedEventArgs) Handles btnOpen.Click
        Dim dlg As New OpenFileDialog() ' open existing file
        dlg.DefaultExt = ".idf" ' Default file extension
        dlg.Filter = "Rainfall file (.idf)|*.idf" ' Filter files by extension
        ' Show open file dialog box
        Dim result? As Boolean = dlg.ShowDialog()
        ' Process open file dialog box results
        If result = True Then
            ' OpenIDFFile runs before IdfFilename and IDFFilePath are updated. The chart, table,
            ' title and chart title are then refreshed from what it loaded.
            OpenIDFFile(dlg.FileName)
            IdfFilename = Path.GetFileName(dlg.FileName)
            IDFFilePath = dlg.FileName
            MainTab.SelectedIndex = 0
            PlotIDF()
            SetupIDFTable()
            Me.Title = "Rainfall Wizard - " & IdfFilename
            ChartTitle.Text = IDFChartTitle
            My.Settings.IDFFilePathSetting = IDFFilePath
        End If
    End Sub

    Private Sub cmb_DropDownClosed(sender As Object, e As EventArgs) Handles cmb.DropDownClosed
        ' this catches the user if they jump ahead in case the elevation is needed.
        ' or is because the selection box is the only slot available

        Select Case cmb.SelectedItem
            Case "Colorado-2", "Idaho-1", "Idaho-3", "Oregon-2", "Oregon-3", "Oregon-4", "Oregon-5"
                ' eliminates a factor
                NOAATable(3, 0) = "Not required"
                NOAATable(3, 1) = "Not required"
            Case "Washington-2", "Washington-3", "Washington-4"
                ' eliminates a factor that reduces the 3-hour
                NOAATable(3, 0) = "Not required"
                NOAATable(3, 1) = "Not required"
            ' Other regions restore the stored HrElev, which changes only when
            ' ComputeWesternIDFCurves reads the table.
            Case Else

                ' All other State/Regions
                NOAATable(3, 0) = Format(HrElev, GetFormat(HrElev))
                NOAATable(3, 1) = Format(HrElev, GetFormat(HrElev))

        End Select
    End Sub

    Private Sub MenuExit_Click(sender As Object, e As RoutedEventArgs) Handles MenuExit.Click
        ' Close raises the Closing handler, so unsaved changes are handled there.
        Me.Close()
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As RoutedEventArgs) Handles btnPrint.Click
        ' Report.IDF is True only while the modal report window is open, because ShowDialog blocks
        ' until it closes.
        Report.IDF = True
        Dim win As New CompositeReportWindow
        win.ShowDialog()
        Report.IDF = False
    End Sub

    Private Sub MenuSaveIDF_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveIDF.Click
        Dim dlg As New SaveFileDialog()
        dlg.Filter = "Jpeg files (*.jpg)|*.jpg|Bmp files (*.bmp)|*.bmp|Png files (*.png)|*.png"
        Dim result? As Boolean = dlg.ShowDialog()
        If result = True Then
            ' The chart is written to the stream returned by OpenFile, and Using disposes that
            ' stream afterwards.
            Using s = dlg.OpenFile()
                ' The extension test ignores case, and anything other than .jpg or .bmp is
                ' saved as PNG.
                If dlg.SafeFileName.EndsWith(".jpg", StringComparison.OrdinalIgnoreCase) Then
                    Export.SaveImage(IDFChart, s, ImageFormat.Jpeg)
                ElseIf dlg.SafeFileName.EndsWith(".bmp", StringComparison.OrdinalIgnoreCase) Then
                    Export.SaveImage(IDFChart, s, ImageFormat.Bmp)
                Else
                    Export.SaveImage(IDFChart, s, ImageFormat.Png)
                End If
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Looks up a grid by name under MainGrid and saves it in a format chosen by extension,
    ''' ignoring case. Any extension other than .csv or .txt is saved as HTML.
    ''' </summary>
    Sub ExportGrid(Gridname As String)
        Dim SelectedGrid As C1FlexGrid
        SelectedGrid = MainGrid.FindName(Gridname)


        Dim dlg As New SaveFileDialog()
        dlg.Filter = "Csv files (*.csv)|*.csv|Txt files (*.txt)|*.txt|Html files (*.html)|*.html"
        Dim result? As Boolean = dlg.ShowDialog()
        If result = True Then
            Using s = dlg.OpenFile()
                If dlg.SafeFileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                    SelectedGrid.Save(s, FileFormat.Csv)
                ElseIf dlg.SafeFileName.EndsWith(".txt", StringComparison.OrdinalIgnoreCase) Then
                    SelectedGrid.Save(s, FileFormat.Text)
                Else
                    SelectedGrid.Save(s, FileFormat.Html)
                End If
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Exports only the results table.
    ''' </summary>
    Private Sub MenuExportIDFGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportIDFGrid.Click
        ExportGrid("IDFTable")
    End Sub

    Private Sub btnHelpIDF_Click(sender As Object, e As RoutedEventArgs) Handles btnHelpIDF.Click
        GetHelp()
    End Sub

    ''' <summary>
    ''' After the settings dialog closes, redraws whatever the current page shows so the new
    ''' settings take effect. Map-data methods keep the column 6 and 8 return periods at 25 and 100
    ''' whatever the settings chose.
    ''' </summary>
    Private Sub btnSettings_Click(sender As Object, e As RoutedEventArgs) Handles btnSettings.Click
        Dim log As New IDFSettings
        log.ShowDialog()
        ' after the user makes a change, it affects all the charts/grids
        ' Sets canvas/grid range max for 6 and 8 if Map Data is chosen
        If OptionMapData.IsChecked Then
            IDFIndex6 = 25
            IDFIndex8 = 100
        End If

        Select Case MainTab.SelectedIndex
            Case 0
                PlotIDF()
                SetupIDFTable()
            Case 4
                SetupExistingTable()
            Case 5
                SetupCoeffTable()
        End Select
    End Sub

    Private Sub btnRainMaps_Click(sender As Object, e As RoutedEventArgs) Handles btnRainMaps.Click
        ' Opens a fixed rainfall maps web page in the default browser.
        System.Diagnostics.Process.Start("https://www.stormwater-tools.example/rainfall/")
    End Sub
End Class
