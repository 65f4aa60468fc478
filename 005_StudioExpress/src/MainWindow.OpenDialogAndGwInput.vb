' Loads a project file, either from a slot in the recent-projects menu or from an open-file
' dialog, and then rebuilds every input page (Ch, Wr, Or, In, Hy and Gw) so that each one shows
' its first item. Both load paths set STXFilePath and STXFilename, call Startup, OpenProjectFile
' and BuildStormArrays, and pick the first active storm. They then run the same per-page sequence:
' set up the grids, select item 1, reset the view toggles, fill the input grid and plot. The file
' also holds world-to-canvas coordinate mappings for each page's drawing canvas, and it builds and
' fills the Gw pond input grid from the per-pond arrays indexed by GwNo.
Imports System
Imports System.Xaml
Imports System.IO
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Controls
Imports System.Windows.Media.Effects
Imports System.Windows.Input
Imports Microsoft.Win32
Imports Microsoft.Windows.Controls.Ribbon
Imports RibbonControlsLibrary
Imports C1.WPF.FlexGrid
Imports System.Windows.Threading
Imports System.Windows

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' A click count other than 1 only closes the menu and clears the selection, so a project loads
    ''' only on a single click. Slots 0–4 map to the settings MrfFilePath0 to MrfFilePath4.
    ''' </summary>
    Private Sub RecentProjList_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If e.ClickCount <> 1 Then
            CType(Ribbon.ApplicationMenu, RibbonMenuButton).IsDropDownOpen = False
            RecentProjList.SelectedIndex = -1
            Exit Sub
        End If

        CType(Ribbon.ApplicationMenu, RibbonMenuButton).IsDropDownOpen = False

        ' The save prompt runs before STXFilePath is overwritten, so it acts on the project that
        ' is still open.
        SaveProjectDialog()

        ' The current path and name are kept so that a blank recent slot can put them back
        ' unchanged.
        Dim PrevFilePath As String = STXFilePath
        Dim PrevFilename As String = STXFilename

        ' SelectedIndex is -1 when nothing is selected. That value, and any index above 4, falls
        ' to Case Else and loads nothing.
        Select Case RecentProjList.SelectedIndex
            Case 0
                STXFilePath = My.Settings.MrfFilePath0
                STXFilename = System.IO.Path.GetFileName(My.Settings.MrfFilePath0.ToString)
            Case 1
                STXFilePath = My.Settings.MrfFilePath1
                STXFilename = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
            Case 2
                STXFilePath = My.Settings.MrfFilePath2
                STXFilename = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
            Case 3
                STXFilePath = My.Settings.MrfFilePath3
                STXFilename = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
            Case 4
                STXFilePath = My.Settings.MrfFilePath4
                STXFilename = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
            Case Else
                RecentProjList.SelectedIndex = -1
                Exit Sub
        End Select

        ' A blank slot loads nothing and keeps the current project.
        If String.IsNullOrEmpty(STXFilePath) Then
            STXFilePath = PrevFilePath
            STXFilename = PrevFilename
            RecentProjList.SelectedIndex = -1
            Exit Sub
        End If

        ' The wait cursor covers only the load steps. It is cleared before the grids are rebuilt.
        Mouse.OverrideCursor = Cursors.Wait

        RecentProjList.SelectedIndex = -1
        ' OpenProjectFile is called only after STXFilePath has been set from the chosen slot.
        ' BuildStormArrays runs before the ActiveStorm scan below, which reads its arrays.
        Call Startup()
        Call OpenProjectFile()
        Call BuildStormArrays()
        ' StormIndex becomes the first storm in 1..NoStorms whose ActiveStorm flag is True. It
        ' stays 0 if none is active or NoStorms is 0. Example: NoStorms = 3 with flags False,
        ' True, True gives StormIndex = 2.
        StormIndex = 0
        For SharedIndex = 1 To NoStorms
            If ActiveStorm(SharedIndex) = True Then
                StormIndex = SharedIndex
                Exit For
            End If
        Next SharedIndex

        Mouse.OverrideCursor = Nothing


        ' Each page follows the same order: its Setup calls create the grid rows, the item number
        ' is set to 1, the toggles are reset to the section view, and then the Update call writes
        ' values into the rows that Setup made before the plot is drawn.
        SetupChannelInputGrid()
        SetupChOutputGrid()
        ChNo = 1
        Me.BtnChSection.IsChecked = True
        Me.BtnChRating.IsChecked = False

        UpdateChInputGrid()
        Call PlotDirectorCh()

        SetupWeirInputGrid()
        SetupWeirOutputGrid()
        WrNo = 1
        WeirView = 0
        Me.BtnWeirSection.IsChecked = True
        Me.BtnWeirRating.IsChecked = False

        UpdateWrInputGrid()
        Call PlotDirectorWr()

        SetupOrifInputGrid()
        SetupOrifOutputGrid()
        OrNo = 1
        OrView = 0
        BtnOrSection.IsChecked = True
        BtnOrRating.IsChecked = False
        UpdateOrifInputGrid()
        Call PlotDirectorOr()

        SetupInInputGrid()
        SetupInOutputGrid()
        InNo = 1
        ' InletView is a flag and is set True, while the three inlet sub-view selectors go back to
        ' 0.
        InletView = True
        InletCurbView = 0
        InletDropCurbView = 0
        InletDropGrateView = 0
        BtnInSection.IsChecked = True
        BtnInRating.IsChecked = False
        UpdateInInputGrid()
        Call PlotDirectorIn()

        SetupHyInputGrid()
        SetupHyOutputGrid()
        HyNo = 1
        UpdateHyInputGrid()
        Call PlotHy()
        ' Only the Hy page also refreshes its output grid after plotting.
        UpdateHyOutputGrid()

        SetupGWInputGrid()
        SetupGwOutputGrid()
        GwNo = 1
        Me.BtnGwSection.IsChecked = True
        Me.BtnGwFxFy.IsChecked = False
        Me.BtnGwStageStor.IsChecked = False

        ' SetupGWInputGrid already ends by filling the grid, but it does so with GwNo as it stood
        ' before it was set to 1. This call makes the grid show pond 1.
        UpdateGwInputGrid()
        Call PlotRetPondDiagram()

    End Sub


    ''' <summary>
    ''' Removes one entry from the recent list. Every later slot shifts up by one, slot 4 is
    ''' blanked, and only the list items from the removed index onward are rewritten. Example: with
    ''' paths A, B, C, D, E, removing index 1 leaves A, C, D, E and a blank. The index is read
    ''' before the selection is cleared, and any other index, such as -1, changes nothing.
    ''' </summary>
    Private Sub MenuRecentProjList_Click(sender As Object, e As RoutedEventArgs)
        Dim SelIndex As Integer = RecentProjList.SelectedIndex
        RecentProjList.SelectedIndex = -1

        Select Case SelIndex
            Case 0
                My.Settings.MrfFilePath0 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = ""
                ' GetFileName of an empty string is empty, so the last row shows as a blank entry.
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = System.IO.Path.GetFileName(My.Settings.MrfFilePath0.ToString)
            Case 1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = ""
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
            Case 2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = ""
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
            Case 3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = ""
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
            Case 4
                My.Settings.MrfFilePath4 = ""
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
        End Select

    End Sub

    ''' <summary>
    ''' The save prompt appears only when IsReg is True. Otherwise the open dialog is shown
    ''' directly.
    ''' </summary>
    Private Sub MenuOpen_Click(sender As Object, e As RoutedEventArgs)
        If My.Settings.IsReg = True Then
            Call SaveProjectDialog()
        End If

        Call OpenSTXDialog()

    End Sub

    ''' <summary>
    ''' ShowDialog returns a Nullable(Of Boolean), and only True, meaning the user confirmed a file,
    ''' goes on to load. Cancelling leaves the open project and all page state untouched. Unlike the
    ''' recent-list path, this one sets no wait cursor and has no blank-path check.
    ''' </summary>
    Public Sub OpenSTXDialog()
        Dim Dlg As New Microsoft.Win32.OpenFileDialog
        Dim result As Nullable(Of Boolean)

        Dlg.DefaultExt = ".stx" ' Default file extension
        Dlg.Filter = "Studio Express file (.stx)|*.stx" ' Filter files by extension

        result = Dlg.ShowDialog

        If result = True Then

            Dim FilePath As String = Dlg.FileName
            ' The name and the full path are both set before Startup and OpenProjectFile run.
            STXFilename = System.IO.Path.GetFileName(Dlg.FileName)
            STXFilePath = Dlg.FileName

            ' ******* Startup Routine *********
            Call Startup()
            Call OpenProjectFile()
            Call BuildStormArrays()
            ' This is the same first-active-storm scan as the recent-list handler. StormIndex
            ' stays 0 when no storm is active.
            StormIndex = 0
            For SharedIndex = 1 To NoStorms
                If ActiveStorm(SharedIndex) = True Then
                    StormIndex = SharedIndex
                    Exit For
                End If
            Next SharedIndex

            ' This page reset repeats the recent-list handler step for step, so a change to one
            ' belongs in both.
            SetupChannelInputGrid()
            SetupChOutputGrid()
            ChNo = 1
            Me.BtnChSection.IsChecked = True
            Me.BtnChRating.IsChecked = False

            UpdateChInputGrid()
            Call PlotDirectorCh()

            SetupWeirInputGrid()
            SetupWeirOutputGrid()
            WrNo = 1
            WeirView = 0
            Me.BtnWeirSection.IsChecked = True
            Me.BtnWeirRating.IsChecked = False

            UpdateWrInputGrid()
            Call PlotDirectorWr()

            SetupOrifInputGrid()
            SetupOrifOutputGrid()
            OrNo = 1
            OrView = 0
            BtnOrSection.IsChecked = True
            BtnOrRating.IsChecked = False
            UpdateOrifInputGrid()
            Call PlotDirectorOr()

            SetupInInputGrid()
            SetupInOutputGrid()
            InNo = 1
            InletView = True
            InletCurbView = 0
            InletDropCurbView = 0
            InletDropGrateView = 0
            BtnInSection.IsChecked = True
            BtnInRating.IsChecked = False
            UpdateInInputGrid()
            Call PlotDirectorIn()

            SetupHyInputGrid()
            SetupHyOutputGrid()
            HyNo = 1
            UpdateHyInputGrid()
            Call PlotHy()
            UpdateHyOutputGrid()

            SetupGWInputGrid()
            SetupGwOutputGrid()
            GwNo = 1
            Me.BtnGwSection.IsChecked = True
            Me.BtnGwFxFy.IsChecked = False
            Me.BtnGwStageStor.IsChecked = False

            UpdateGwInputGrid()
            Call PlotRetPondDiagram()
        End If

    End Sub
    ''' <summary>
    ''' This is a linear map from world x in [xMin, xMax] to canvas x in 0..Width. Example: xMin =
    ''' 0, xMax = 100, Width = 400 and X = 25 give 100. The Ch, Wr, Or, Hy and Gw mappings all share
    ''' xMin, xMax, yMin and yMax, so those bounds must hold the current page's values before
    ''' drawing. Equal bounds give Infinity or NaN rather than an exception, because the arithmetic
    ''' is floating point.
    ''' </summary>
    Private Function XCanvasCh(ByVal X As Single) As Double
        Return (X - xMin) * CanvasCh.Width / (xMax - xMin)
    End Function
    ''' <summary>
    ''' Canvas y grows downward, so yMin maps to Height and yMax maps to 0. Example: yMin = 0, yMax
    ''' = 10, Height = 200 and Y = 2.5 give 200 − 50 = 150.
    ''' </summary>
    Private Function YCanvasCh(ByVal Y As Single) As Double
        Return CanvasCh.Height - (Y - yMin) * CanvasCh.Height / (yMax - yMin)
    End Function
    Private Function XCanvasWr(ByVal X As Single) As Double
        Return (X - xMin) * CanvasWr.Width / (xMax - xMin)
    End Function
    Private Function YCanvasWr(ByVal Y As Single) As Double
        Return CanvasWr.Height - (Y - yMin) * CanvasWr.Height / (yMax - yMin)
    End Function
    ''' <summary>
    ''' The In canvas uses its own bounds, xMin3, xMax3, yMin3 and yMax3, so it can be scaled apart
    ''' from the other pages.
    ''' </summary>
    Private Function XCanvasIn(ByVal X As Single) As Double
        Return (X - xMin3) * CanvasIn.Width / (xMax3 - xMin3)
    End Function
    Private Function YCanvasIn(ByVal Y As Single) As Double
        Return CanvasIn.Height - (Y - yMin3) * CanvasIn.Height / (yMax3 - yMin3)
    End Function
    ''' <summary>
    ''' This is the inverse of XCanvasIn, turning a canvas position back into a world x. Example:
    ''' canvas 100 with xMin3 = 0, xMax3 = 100 and Width = 400 gives 25. No return type is declared,
    ''' so the result is typed Object.
    ''' </summary>
    Function XWorld3(ByVal X As Single)
        Return X * (xMax3 - xMin3) / CanvasIn.Width + xMin3
    End Function
    ''' <summary>
    ''' This is the inverse of YCanvasIn and undoes the flip. Example: Y = 150 with yMin3 = 0, yMax3
    ''' = 10 and Height = 200 gives 0 − (150 − 200) × 10 / 200 = 2.5.
    ''' </summary>
    Function YWorld3(ByVal Y As Single)
        Return yMin3 - (Y - CanvasIn.Height) * (yMax3 - yMin3) / CanvasIn.Height
    End Function
    Private Function XCanvasOr(ByVal X As Single) As Double
        Return (X - xMin) * CanvasOr.Width / (xMax - xMin)
    End Function
    Private Function YCanvasOr(ByVal Y As Single) As Double
        Return CanvasOr.Height - (Y - yMin) * CanvasOr.Height / (yMax - yMin)
    End Function
    Private Function XCanvasHy(ByVal X As Single) As Double
        Return (X - xMin) * CanvasHy.Width / (xMax - xMin)
    End Function
    Private Function YCanvasHy(ByVal Y As Single) As Double
        Return CanvasHy.Height - (Y - yMin) * CanvasHy.Height / (yMax - yMin)
    End Function
    Private Function XCanvasGw(ByVal X As Single) As Double
        Return (X - xMin) * CanvasGw.Width / (xMax - xMin)
    End Function
    Private Function YCanvasGw(ByVal Y As Single) As Double
        Return CanvasGw.Height - (Y - yMin) * CanvasGw.Height / (yMax - yMin)
    End Function
    ''' <summary>
    ''' Builds 19 rows with indices 0 to 18. Rows 1, 8, 12, 15 and 17 are read-only group rows. The
    ''' row-header indices here must match the indices UpdateGwInputGrid writes to, so inserting a
    ''' row means shifting both methods.
    ''' </summary>
    Sub SetupGWInputGrid()

        ' validate the pond number
        If GwNo <= 0 Or GwNo > Max Then GwNo = 1

        With GwInputGrid.RowHeaders
            ' make first (left) column narrower:
            .Columns(0).Width = New GridLength(155)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With
        GwInputGrid.Columns(0).Width = New GridLength(165)
        GwInputGrid.Columns(0).HorizontalAlignment = HorizontalAlignment.Left

        GwInputGrid.Marquee.StrokeThickness = 1

        With GwInputGrid.ColumnHeaders
            ' Adjust row #0 (Column Headers)
            .Rows(0).Height = 25
            .Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Rows(0).FontFamily = New FontFamily("Arial Bold")

            ' The single column header shows the pond number. The top-left cell labels it.
            .Item(0, 0) = Format(GwNo, "#0")

            ' Row 1: RowHeader for the column header (in row 0)
            GwInputGrid.TopLeftCells(0, 0) = "Pond Number "
            GwInputGrid.TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Right
            GwInputGrid.TopLeftCells.Columns(0).HeaderFontFamily = New FontFamily("Arial Bold")
        End With

        ' ---------- create row centers and rows ----------:
        GwInputGrid.Rows.Clear()

        GwInputGrid.Visibility = Visibility.Visible
        GwInputGrid.CellFactory = New MyCellFactory

        With GwInputGrid
            .Rows.Add(New Row())
            .Rows.Add(New GroupRow()) ' Retention Pond
            .Rows.Add(New Row())
            .Rows.Add(New Row())
            .Rows.Add(New Row())
            .Rows.Add(New Row())
            .Rows.Add(New Row())
            .Rows.Add(New Row())
            .Rows.Add(New GroupRow()) ' Groundwater
            .Rows.Add(New Row())
            .Rows.Add(New Row())
            .Rows.Add(New Row())
            .Rows.Add(New GroupRow()) ' Unsaturated
            .Rows.Add(New Row())
            .Rows.Add(New Row())
            .Rows.Add(New GroupRow()) ' Saturated
            .Rows.Add(New Row())
            .Rows.Add(New GroupRow()) ' Volume
            .Rows.Add(New Row())
        End With


        ' ---------- RowHeader names in Column Zero ----------
        ' Take care that GridPanel and C1FlexGrid are handled differently
        ' GridPanel requires indization Cells[,] of Items[,]
        With GwInputGrid

            .Columns(0).HorizontalAlignment = HorizontalAlignment.Left
            .Columns(0).IsReadOnly = False

            ' Row #0
            .RowHeaders(0, 0) = "Name "
            .RowHeaders(2, 0) = "Bottom Elevation (" & UnitFeet & ") "
            .RowHeaders(3, 0) = "Bottom Length, L (" & UnitFeet & ") "
            .RowHeaders(4, 0) = "Bottom Width, W (" & UnitFeet & ") "
            .RowHeaders(5, 0) = "Total Depth (" & UnitFeet & ") "
            .RowHeaders(6, 0) = "Side Slopes, h:1 "
            .RowHeaders(7, 0) = "Voids (%) "
            .RowHeaders(9, 0) = "Seasonal High GW Elev (" & UnitFeet & ") "
            .RowHeaders(10, 0) = "Impervious Layer Elev (" & UnitFeet & ") "
            .RowHeaders(11, 0) = "Fillable Soil Porosity, f "
            .RowHeaders(13, 0) = "Vert Conduct, Kvs (" & UnitFeet & "/day) "
            .RowHeaders(14, 0) = "Factor of Safety, FS "
            .RowHeaders(16, 0) = "Horiz Conduct, Kh (" & UnitFeet & "/day) "
            .RowHeaders(18, 0) = "Treatment Volume (" & UnitVol & ") "

        End With

        ' Set read only status
        GwInputGrid(1, 0) = "Retention Pond" ' RowGroup Header (0-based)
        GwInputGrid.Rows(1).IsReadOnly = True
        GwInputGrid(8, 0) = "Groundwater" ' RowGroup Header
        GwInputGrid.Rows(8).IsReadOnly = True
        GwInputGrid(12, 0) = "Unsaturated" ' RowGroup Header
        GwInputGrid.Rows(12).IsReadOnly = True
        GwInputGrid(15, 0) = "Saturated" ' RowGroup Header
        GwInputGrid.Rows(15).IsReadOnly = True
        GwInputGrid(17, 0) = "Volume" ' RowGroup Header
        GwInputGrid.Rows(17).IsReadOnly = True

        ' row 11 is a combobox for the fillable soil porosity
        Gwfcmb = New ComboBox
        Gwfcmb.Margin = New Thickness(-2, 1.5, -2, 1.5)
        Gwfcmb.Padding = New Thickness(5, 2, 0, 0)
        Gwfcmb.IsTabStop = False
        Gwfcmb.Background = GwInputGrid.Background

        Gwfcmb.Items.Add("Please choose...")
        Gwfcmb.Items.Add("0.10")
        Gwfcmb.Items.Add("0.20")
        Gwfcmb.Items.Add("0.30")
        Gwfcmb.Items.Add("0.40")

        Gwfcmb.SelectedIndex = 0

        GwInputGrid(11, 0) = Gwfcmb
        GwInputGrid.Rows(11).IsReadOnly = True

        ' The last column gets a star width, so it fills whatever width remains. A minimum of 1
        ' keeps it from collapsing to zero.
        GwInputGrid.Columns(GwInputGrid.Columns.Count - 1).MinWidth = 1
        GwInputGrid.Columns(GwInputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

        ' The values are filled after all rows and the combobox exist, and then the focus moves to
        ' the name cell.
        Call UpdateGwInputGrid()

        GwInputGrid.Select(0, 0, False)

    End Sub
    ''' <summary>
    ''' A zero or negative stored value is shown as a blank cell, with a few exceptions. Voids show
    ''' "100" and FS shows "2.0" as defaults. The elevations test &lt;&gt; 0, so a negative
    ''' elevation is shown but exactly 0 reads as blank. Side slope tests &gt;= 0, so a slope of 0
    ''' is shown as "0.0".
    ''' </summary>
    Sub UpdateGwInputGrid()
        ' Row #0
        GwInputGrid.ColumnHeaders.Item(0, 0) = Format(GwNo, "#0")
        GwInputGrid.Item(0, 0) = GwId(GwNo)

        ' Every group row is expanded on each refresh, so all of the pond's inputs are visible.
        For Each row As C1.WPF.FlexGrid.GroupRow In GwInputGrid.Rows.OfType(Of C1.WPF.FlexGrid.GroupRow)()
            row.IsCollapsed = False
        Next

        If GwBtmElev(GwNo) <> 0 Then
            GwInputGrid.Item(2, 0) = Format(GwBtmElev(GwNo), UnitFormat)
        Else
            GwInputGrid.Item(2, 0) = ""
        End If

        If GwBtmLen(GwNo) > 0 Then
            GwInputGrid.Item(3, 0) = Format(GwBtmLen(GwNo), UnitFormat)
        Else
            GwInputGrid.Item(3, 0) = ""
        End If
        If GwBtmWid(GwNo) > 0 Then
            GwInputGrid.Item(4, 0) = Format(GwBtmWid(GwNo), UnitFormat)
        Else
            GwInputGrid.Item(4, 0) = ""
        End If
        If GwPondDepth(GwNo) > 0 Then
            GwInputGrid.Item(5, 0) = Format(GwPondDepth(GwNo), UnitFormat)
        Else
            GwInputGrid.Item(5, 0) = ""
        End If
        If GwSideSlope(GwNo) >= 0 Then
            GwInputGrid.Item(6, 0) = Format(GwSideSlope(GwNo), "0.0#")
        Else
            GwInputGrid.Item(6, 0) = ""
        End If
        If GwPondVoids(GwNo) > 0 Then
            GwInputGrid.Item(7, 0) = Format(GwPondVoids(GwNo), "0.00")
        Else
            GwInputGrid.Item(7, 0) = "100"
        End If


        If GwSHGWElev(GwNo) <> 0 Then
            GwInputGrid.Item(9, 0) = Format(GwSHGWElev(GwNo), UnitFormat)
        Else
            GwInputGrid.Item(9, 0) = ""
        End If
        If GwImpElev(GwNo) <> 0 Then
            GwInputGrid.Item(10, 0) = Format(GwImpElev(GwNo), UnitFormat)
        Else
            GwInputGrid.Item(10, 0) = ""
        End If

        ' The porosity maps back to a combobox index through the ×10 relation set up in
        ' SetupGWInputGrid. For example, 0.30 gives index 3, which is "0.30", and 0 gives index 0,
        ' the placeholder. CInt rounds to the nearest integer, so 0.25 gives 2.
        Gwfcmb.SelectedIndex = CInt(Gwf(GwNo) * 10)

        If GwKvs(GwNo) > 0 Then
            GwInputGrid.Item(13, 0) = Format(GwKvs(GwNo), UnitFormat)
        Else
            GwInputGrid.Item(13, 0) = ""
        End If
        If GwFS(GwNo) > 0 Then
            GwInputGrid.Item(14, 0) = Format(GwFS(GwNo), "0.0#")
        Else
            GwInputGrid.Item(14, 0) = "2.0"
        End If
        If GwKh(GwNo) > 0 Then
            GwInputGrid.Item(16, 0) = Format(GwKh(GwNo), UnitFormat)
        Else
            GwInputGrid.Item(16, 0) = ""
        End If
        If GwTreatVol(GwNo) > 0 Then
            ' The treatment volume is shown as a whole number, unlike the other values, which use
            ' UnitFormat.
            GwInputGrid.Item(18, 0) = Format(GwTreatVol(GwNo), "0")
        Else
            GwInputGrid.Item(18, 0) = ""
        End If


        GwInputGrid.Select(0, 0, False)

        ' The list is refreshed before its selection is set, so the entry exists. GwNo counts from
        ' 1 and the list counts from 0, hence GwNo − 1.
        Call UpdateGwList()

        GwList.SelectedIndex = GwNo - 1


    End Sub
End Class
