' Handles the hydrograph editing page of the main window and several neighbouring pages, all
' working on shared per-hydrograph arrays indexed by the current slot HyNo. Edits such as
' clearing, pasting, picking a hydrograph type or a Tc method write those arrays and reset the
' slot's computed results. Each edit then redraws the page by calling UpdateHyInputGrid,
' UpdateHydList, PlotHy and UpdateHyOutputGrid. Dialogs take their inputs and return their results
' through shared fields such as TotalA, Comp, MyOrigin and the Report flags, so those fields must
' be set before ShowDialog and read or reset after it.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Windows.Input
Imports System.Windows.Interop
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Controls.Primitives
Imports Microsoft.Win32
Imports C1.WPF
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Hydrology"

    '********  Clear Hydrology
    Public Sub ClearHydrology()
        'Clear current hydrograph

        HyId(HyNo) = ""
        ' Resets inputs and computed results for slot HyNo only; other slots and the copy source
        ' CopyHyNo are left alone.
        HyCurrentCalc(HyNo) = False

        DArea(HyNo) = 0
        RunoffCoefficients(HyNo) = 0
        TimeOfConcentration(HyNo) = 0
        RtnPd(HyNo) = 0
        QT(HyNo) = 0
        MRSDF(HyNo) = 0
        TcMethod(HyNo) = 0
        BasinStorage(HyNo) = 0
        HydrographLength(HyNo) = 0
        NPointsHy(HyNo) = 0
        MRStor(HyNo) = 0
        Intens(HyNo) = 0
        Qpk(HyNo) = 0
        Tpk(HyNo) = 0
        Vol(HyNo) = 0

        ' Clears every stored time step from 0 through Pts, not just the first NPointsHy entries,
        ' so no leftover flows reappear if the point count grows later.
        For SecondaryIndex = 0 To Pts
            HydrographFlows(SecondaryIndex, HyNo) = 0
            HyStor(SecondaryIndex, HyNo) = 0
        Next SecondaryIndex
        ' For this numeric array Nothing means 0, which btnReportHy_Click treats as "no
        ' hydrograph".
        HydType(HyNo) = Nothing

        ' Index 0 of the composite arrays is cleared too, although ButCompC_Click only tests
        ' indexes 1 to MaxComposite.
        For SharedIndex = 0 To MaxComposite
            CompA(HyNo, SharedIndex) = 0
            CompC(HyNo, SharedIndex) = 0
            CompDesc(HyNo, SharedIndex) = ""
        Next SharedIndex

        ' SharedIndex is reused as the slot index for the three flow segments stored in columns 1
        ' to 3.
        SharedIndex = HyNo
        For SecondaryIndex = 1 To 3
            SheetDescr(SharedIndex, SecondaryIndex) = ""
            SheetNv(SharedIndex, SecondaryIndex) = 0
            SheetFl(SharedIndex, SecondaryIndex) = 0
            SheetPrecip(SharedIndex, SecondaryIndex) = 0
            SheetSlope(SharedIndex, SecondaryIndex) = 0
            ShallowFl(SharedIndex, SecondaryIndex) = 0
            ShallowSlope(SharedIndex, SecondaryIndex) = 0
            ShallowSurface(SharedIndex, SecondaryIndex) = ""
            ChannelArea(SharedIndex, SecondaryIndex) = 0
            ChannelWp(SharedIndex, SecondaryIndex) = 0
            ChannelSlope(SharedIndex, SecondaryIndex) = 0
            ChannelNv(SharedIndex, SecondaryIndex) = 0
            ChannelFl(SharedIndex, SecondaryIndex) = 0
        Next SecondaryIndex

        ' The refresh calls run after all arrays are reset, so each view reads the cleared state.
        INeedSaved = True 'set flag to "ask to save before exiting"
        UpdateHyInputGrid()
        UpdateHydList()
        PlotHy()
        UpdateHyOutputGrid()
    End Sub

    '******  Clear Current Hydrograph
    Private Sub ButHyClr_Click(sender As Object, e As RoutedEventArgs) Handles ButHyClr.Click
        ' Asks for confirmation before wiping the slot; No leaves everything untouched.
        Msg = "Clear data for Hydrograph " & Format(HyNo, "#0") & "?"
        Dim Response As Object = MessageBox.Show(Msg, "Delete Hydrograph", MessageBoxButton.YesNo, MessageBoxImage.Question)
        ' With Option Strict Off the Object result can be compared directly, and Yes and No have
        ' the same numeric values in MessageBoxResult and MsgBoxResult.
        Select Case Response
            Case MsgBoxResult.No : Exit Sub
            Case MsgBoxResult.Yes : ClearHydrology()
        End Select

    End Sub

    ''' <summary>
    ''' Shows a border around a type image while the pointer is over it.
    ''' </summary>
    Private Sub HyImageRat_MouseEnter(sender As Object, e As MouseEventArgs) Handles HyImageRat.MouseEnter
        HyRatBorder.BorderBrush = LineColor
    End Sub

    Private Sub HyImageRat_MouseLeave(sender As Object, e As MouseEventArgs) Handles HyImageRat.MouseLeave
        ' Hides the border by painting it the same colour as the canvas background rather than
        ' removing it.
        HyRatBorder.BorderBrush = CanvasHy.Background
    End Sub

    Private Sub HyImageModRat_MouseEnter(sender As Object, e As MouseEventArgs) Handles HyImageModRat.MouseEnter
        HyModRatBorder.BorderBrush = LineColor
    End Sub

    Private Sub HyImageModRat_MouseLeave(sender As Object, e As MouseEventArgs) Handles HyImageModRat.MouseLeave
        HyModRatBorder.BorderBrush = CanvasHy.Background
    End Sub

    Private Sub HyImageNRCS_MouseEnter(sender As Object, e As MouseEventArgs) Handles HyImageNRCS.MouseEnter
        HyNRCSBorder.BorderBrush = LineColor
    End Sub

    Private Sub HyImageNRCS_MouseLeave(sender As Object, e As MouseEventArgs) Handles HyImageNRCS.MouseLeave
        HyNRCSBorder.BorderBrush = CanvasHy.Background
    End Sub

    Private Sub HyWrapPanel_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles HyWrapPanel.MouseDown
        ' Hit-tests in CanvasHy coordinates to find which named type image was clicked inside the
        ' wrap panel.
        MousePoint = Mouse.GetPosition(CanvasHy)
        result = VisualTreeHelper.HitTest(CanvasHy, MousePoint)

        Dim MyControl As String = ""
        If result.VisualHit.GetType() Is GetType(Image) Then
            MyControl = CStr(result.VisualHit.GetValue(FrameworkElement.NameProperty))
            Select Case MyControl
                ' Types are coded 1 Rational, 2 Modified Rational and 3 NRCS; choosing the type
                ' already set returns before anything is reset.
                Case "HyImageRat"
                    If HydType(HyNo) = 1 Then Exit Sub
                    HydType(HyNo) = 1
                Case "HyImageModRat"
                    If HydType(HyNo) = 2 Then Exit Sub
                    HydType(HyNo) = 2
                Case "HyImageNRCS"
                    If HydType(HyNo) = 3 Then Exit Sub
                    HydType(HyNo) = 3
                Case Else
            End Select
            ' Any clicked image falls through to here, including one with an unlisted name, so the
            ' computed results are discarded even though the type did not change.
            HyCurrentCalc(HyNo) = False
            UpdateHyInputGrid()
            ' NPointsHy is zeroed after the input grid refresh but before the output grid and
            ' plot, so both show an empty hydrograph.
            NPointsHy(HyNo) = 0
            UpdateHyOutputGrid()
            PlotHy()
            UpdateHydList()
            ' Moves the cursor to row 3, the first input row to fill after a type change.
            HyInputGrid.Select(3, 0, False)
        End If

    End Sub

    Private Sub MenuCopyHydList_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyHydList.Click
        ' Copy only remembers the source slot number; the data is read when Paste runs, so edits
        ' to the source made in between are carried over.
        If IsLoaded = False Then Exit Sub
        CopyHyNo = HyNo
        MenuPasteHydList.IsEnabled = True
    End Sub

    Private Sub MenuPasteHydList_Click(sender As Object, e As RoutedEventArgs) Handles MenuPasteHydList.Click
        ' Rejects an unset copy slot (0) or one outside 1 to Max, and ignores pasting a slot onto
        ' itself.
        If CopyHyNo < 1 Or CopyHyNo > Max Then Exit Sub
        If CopyHyNo = HyNo Then Exit Sub
        'Paste list item
        HyId(HyNo) = HyId(CopyHyNo)
        HyCurrentCalc(HyNo) = False

        ' Only inputs are copied; the results below are zeroed, so the target must be
        ' recalculated.
        HydType(HyNo) = HydType(CopyHyNo)
        DArea(HyNo) = DArea(CopyHyNo)
        RunoffCoefficients(HyNo) = RunoffCoefficients(CopyHyNo)
        TimeOfConcentration(HyNo) = TimeOfConcentration(CopyHyNo)
        RtnPd(HyNo) = RtnPd(CopyHyNo)
        QT(HyNo) = QT(CopyHyNo)
        MRSDF(HyNo) = MRSDF(CopyHyNo)
        TcMethod(HyNo) = TcMethod(CopyHyNo)
        BasinStorage(HyNo) = BasinStorage(CopyHyNo)
        HydrographLength(HyNo) = HydrographLength(CopyHyNo)
        HydType(HyNo) = HydType(CopyHyNo)

        For SharedIndex = 0 To MaxComposite
            CompA(HyNo, SharedIndex) = CompA(CopyHyNo, SharedIndex)
            CompC(HyNo, SharedIndex) = CompC(CopyHyNo, SharedIndex)
            CompDesc(HyNo, SharedIndex) = CompDesc(CopyHyNo, SharedIndex)
        Next SharedIndex

        SharedIndex = HyNo
        For SecondaryIndex = 1 To 3
            SheetDescr(SharedIndex, SecondaryIndex) = SheetDescr(CopyHyNo, SecondaryIndex)
            SheetNv(SharedIndex, SecondaryIndex) = SheetNv(CopyHyNo, SecondaryIndex)
            SheetFl(SharedIndex, SecondaryIndex) = SheetFl(CopyHyNo, SecondaryIndex)
            SheetPrecip(SharedIndex, SecondaryIndex) = SheetPrecip(CopyHyNo, SecondaryIndex)
            SheetSlope(SharedIndex, SecondaryIndex) = SheetSlope(CopyHyNo, SecondaryIndex)
            ShallowFl(SharedIndex, SecondaryIndex) = ShallowFl(CopyHyNo, SecondaryIndex)
            ShallowSlope(SharedIndex, SecondaryIndex) = ShallowSlope(CopyHyNo, SecondaryIndex)
            ShallowSurface(SharedIndex, SecondaryIndex) = ShallowSurface(CopyHyNo, SecondaryIndex)
            ChannelArea(SharedIndex, SecondaryIndex) = ChannelArea(CopyHyNo, SecondaryIndex)
            ChannelWp(SharedIndex, SecondaryIndex) = ChannelWp(CopyHyNo, SecondaryIndex)
            ChannelSlope(SharedIndex, SecondaryIndex) = ChannelSlope(CopyHyNo, SecondaryIndex)
            ChannelNv(SharedIndex, SecondaryIndex) = ChannelNv(CopyHyNo, SecondaryIndex)
            ChannelFl(SharedIndex, SecondaryIndex) = ChannelFl(CopyHyNo, SecondaryIndex)
        Next SecondaryIndex

        NPointsHy(HyNo) = 0
        MRStor(HyNo) = 0
        Intens(HyNo) = 0
        Qpk(HyNo) = 0
        Tpk(HyNo) = 0
        Vol(HyNo) = 0
        For SecondaryIndex = 0 To Pts
            HydrographFlows(SecondaryIndex, HyNo) = 0
            HyStor(SecondaryIndex, HyNo) = 0
        Next SecondaryIndex
        UpdateHyInputGrid()
        UpdateHydList()
        PlotHy()
        UpdateHyOutputGrid()

        ' Paste is enabled once per copy: the menu is disabled and CopyHyNo reset to 0, which the
        ' range check above then rejects.
        MenuPasteHydList.IsEnabled = False
        CopyHyNo = 0
        INeedSaved = True

    End Sub

    Private Sub btnSettingsHy_Click(sender As Object, e As RoutedEventArgs) Handles btnSettingsHy.Click
        ' Records the unit system before the settings dialog so a change between metric and US
        ' units can be detected afterwards.
        Dim Go As Boolean = GoMetric
        Dim Settings As New ProjectSettings
        Settings.ShowDialog()

        If GoMetric <> Go Then 'Create New Project 
            ' After a unit change the stored IDF and precipitation file paths are cleared and a
            ' new project is started, so values in the old units are never mixed with the new
            ' ones.
            My.Settings.IDFFilePathSetting = ""
            IDFFilePath = ""
            IdfFilename = ""
            My.Settings.PrecipFilePathSetting = ""
            PrecipFilePath = ""
            PrecipFilename = ""
            NewProject()
            Msg = "Default IDF Curves have been loaded."
            MessageBox.Show(Msg, "Startup", MessageBoxButton.OK, MessageBoxImage.Information)
        Else
            ' Without a unit change every slot from 1 to Max is marked uncalculated, since any
            ' changed setting may affect all results.
            For SharedIndex = 1 To Max
                NPointsHy(SharedIndex) = 0
                HyCurrentCalc(SharedIndex) = False
            Next SharedIndex
            UpdateHyInputGrid()
            PlotHy()
            UpdateHyOutputGrid()
            SetWindowTitle()
        End If

    End Sub

    '******  Compute Weighted C
    Private Sub ButCompC_Click(sender As Object, e As RoutedEventArgs) Handles ButCompC.Click

        ' TotalA and Comp are the shared fields CompositeDialog reads as its starting values and
        ' writes back as the weighted area and coefficient.
        TotalA = DArea(HyNo)
        Comp = RunoffCoefficients(HyNo)
        ' MyOrigin tells the dialog which coefficient it weights: a C value for the two Rational
        ' types or a curve number for NRCS. It is cleared after the dialog closes.
        Select Case HydType(HyNo)
            Case 1, 2
                MyOrigin = "Rational"
            Case 3
                MyOrigin = "SCS"
        End Select

        '******  Compute Weighted C
        Dim MyDialog As New CompositeDialog
        MyDialog.ShowDialog()
        MyOrigin = ""

        ' Example: TotalA 12.5 shows as "12.5" and Comp 0.45 as "0.45" for Rational; for NRCS a
        ' Comp of 78 shows as "78".
        HyInputGrid(3, 0) = Format(TotalA, "0.0##")

        Select Case HydType(HyNo)
            Case 1, 2
                HyInputGrid.RowHeaders(4, 0) = "Runoff Coeff (C) "
                HyInputGrid(4, 0) = Format(Comp, "0.00")
            Case 3
                HyInputGrid.RowHeaders(4, 0) = "Curve Number (CN) "
                HyInputGrid(4, 0) = Format(Comp, "0")
        End Select

        ' Area and coefficient rows stay editable unless some composite row 1 to MaxComposite has
        ' both area and coefficient above zero; then both rows are locked because their values
        ' come from the composite table.
        HyInputGrid.Rows(3).IsReadOnly = False
        HyInputGrid.Rows(4).IsReadOnly = False
        For SharedIndex = 1 To MaxComposite
            If CompA(HyNo, SharedIndex) > 0 And CompC(HyNo, SharedIndex) > 0 Then
                HyInputGrid.Rows(3).IsReadOnly = True
                HyInputGrid.Rows(4).IsReadOnly = True
                Exit For
            End If
        Next SharedIndex

        ' The cursor goes to the first missing value: area (row 3), then coefficient (row 4),
        ' otherwise row 5.
        If TotalA = 0 Then
            HyInputGrid.Select(3, 0)
        ElseIf Comp = 0 Then
            HyInputGrid.Select(4, 0)
        Else
            HyInputGrid.Select(5, 0)
        End If
    End Sub

    Private Sub Tccmb_DropDownClosed(sender As Object, e As EventArgs) Handles Tccmb.DropDownClosed
        ' Reselecting the current method does nothing.
        If Tccmb.SelectedIndex = TcMethod(HyNo) Then Exit Sub
        ' Methods 2 and above need an NRCS hydrograph (type 3); for other types the combo falls
        ' back to method 0 before it is stored.
        If HydType(HyNo) < 3 And Tccmb.SelectedIndex >= 2 Then
            MessageBox.Show("This method requires NRCS Hydrograph Type", "Input Error", MessageBoxButton.OK, MessageBoxImage.Hand)
            Tccmb.SelectedIndex = 0
        End If
        TcMethod(HyNo) = Tccmb.SelectedIndex
        HyCurrentCalc(HyNo) = False
        INeedSaved = True
        UpdateHyInputGrid()
        NPointsHy(HyNo) = 0
        UpdateHyOutputGrid()
        PlotHy()

        ' Method 0 means Tc is typed straight into row 6. Any other method computes Tc through
        ' ButLagTR55, so row 6 becomes read-only exactly when that button is enabled.
        If Tccmb.SelectedIndex = 0 Then
            HyInputGrid.Select(6, 0, False)
            ButLagTR55.IsEnabled = False
        Else
            HyInputGrid.Select(5, 1, False)
            ButLagTR55.IsEnabled = True
        End If
        HyInputGrid.Rows(6).IsReadOnly = ButLagTR55.IsEnabled


    End Sub

    Private Sub ButLagTR55_Click(sender As Object, e As RoutedEventArgs) Handles ButLagTR55.Click
        ' Dispatches on the chosen Tc method: 1 opens the flow-segment dialog, and 2 and 3 both
        ' open LagTc, which tells them apart by MyOrigin.
        Select Case Tccmb.SelectedIndex
            Case 1
                'TR-55 Flow Segments
                If HydType(HyNo) = 3 Then MyOrigin = "NRCS" Else MyOrigin = "Rational"

                Dim MyDialog As New TR55
                MyDialog.ShowDialog()
                MyOrigin = ""

            Case 2
                'Use TR55 Lag Equation for Tcr
                If HydType(HyNo) <> 3 Then
                    MessageBox.Show("This method requires NRCS Hydrograph Type", "Input Error", MessageBoxButton.OK, MessageBoxImage.Hand)
                    Exit Sub
                End If
                ' For NRCS hydrographs RunoffCoefficients holds the curve number, which must lie
                ' in the range above 0 up to 100 before the lag equation is used.
                If RunoffCoefficients(HyNo) <= 0 Or RunoffCoefficients(HyNo) > 100 Then
                    MessageBox.Show("Please enter a valid Curve Number", "Input Error", MessageBoxButton.OK, MessageBoxImage.Hand)
                    Exit Sub
                End If
                MyOrigin = "Lag"
                Dim MyDialog As New LagTc
                MyDialog.ShowDialog()
                MyOrigin = ""

            Case 3
                'Use TR-55 Kirpich for Tcr
                If HydType(HyNo) <> 3 Then
                    MessageBox.Show("This method requires NRCS Hydrograph Type", "Input Error", MessageBoxButton.OK, MessageBoxImage.Hand)
                    Exit Sub
                End If
                MyOrigin = "Kirpich"
                Dim MyDialog As New LagTc
                MyDialog.ShowDialog()
                MyOrigin = ""
            Case Else
                Exit Sub
        End Select

        ' Shows the computed Tc rounded to a whole number, e.g. 14.6 shows as "15".
        HyInputGrid(6, 0) = Format(TimeOfConcentration(HyNo), "0")

        ' If the dialog left Tc at zero the cursor returns to row 5; otherwise it moves on to row
        ' 8.
        If TimeOfConcentration(HyNo) = 0 Then
            HyInputGrid.Select(5, 0, False)
        Else
            HyInputGrid.Select(8, 0, False)
        End If

    End Sub

    '**** Report
    Private Sub btnReportHy_Click(sender As Object, e As RoutedEventArgs) Handles btnReportHy.Click
        ' Slots with no hydrograph type have nothing to report.
        If HydType(HyNo) = Nothing Then Exit Sub
        ' The report window reads these shared flags to decide which sections to build.
        Report.Hydrology = True
        Report.Graphic = True
        Report.Numeric = True
        Dim MyDialog As New ReportViewerWindow
        MyDialog.ShowDialog()
        Report.Hydrology = False
        Report.Numeric = False
    End Sub

    Private Sub btnHelpCh_Click(sender As Object, e As RoutedEventArgs)
        GetHelp()
    End Sub

    Private Sub btnHelpHy_Click(sender As Object, e As RoutedEventArgs) Handles btnHelpHy.Click
        GetHelp()
    End Sub

#End Region

#Region "Culvert, Inlet, Orifice, Weir"

    Private Sub btnHelpIn_Click(sender As Object, e As RoutedEventArgs) Handles btnHelpIn.Click
        GetHelp()
    End Sub

    Private Sub btnHelpOr_Click(sender As Object, e As RoutedEventArgs) Handles btnHelpOr.Click
        GetHelp()
    End Sub

    Private Sub btnHelpWr_Click(sender As Object, e As RoutedEventArgs) Handles WeirHelpButton.Click
        GetHelp()
    End Sub

    Public Function CheckTrial() As Boolean
        ' Returns the registration flag unchanged, so callers stop when it is False; the notice is
        ' shown only in that case.
        Dim rtn As Boolean = My.Settings.IsReg
        If My.Settings.IsReg = False Then
            Msg = "This feature is not available in the Trial Version."
            MessageBox.Show(Msg, "Trial Version Limitation", MessageBoxButton.OK, MessageBoxImage.Information)
        End If
        Return rtn
    End Function

#End Region

#Region "Report"

    Private Sub btnHelpGw_Click(sender As Object, e As RoutedEventArgs) Handles GroundwaterHelpButton.Click
        GetHelp()
    End Sub

    Private Sub btnSettingsGw_Click(sender As Object, e As RoutedEventArgs) Handles btnSettingsGw.Click
        ' Same unit-change handling as btnSettingsHy_Click, but without a unit change only the
        ' groundwater input grid and the title are refreshed.
        Dim Go As Boolean = GoMetric
        Dim Settings As New ProjectSettings
        Settings.ShowDialog()

        If GoMetric <> Go Then 'Create New Project 
            My.Settings.IDFFilePathSetting = ""
            IDFFilePath = ""
            IdfFilename = ""
            My.Settings.PrecipFilePathSetting = ""
            PrecipFilePath = ""
            PrecipFilename = ""
            NewProject()
            Msg = "Default IDF Curves have been loaded."
            MessageBox.Show(Msg, "Startup", MessageBoxButton.OK, MessageBoxImage.Information)
        Else
            UpdateGwInputGrid()
            SetWindowTitle()
        End If
    End Sub

    Private Sub btnReportGw_Click(sender As Object, e As RoutedEventArgs) Handles btnReportGw.Click

        GroundwaterImage = New Image
        ' Captures the groundwater canvas at its current on-screen size; 96 DPI makes one
        ' device-independent unit equal one pixel.
        Dim ImageBounds As New RenderTargetBitmap(CInt(CanvasGw.ActualWidth), CInt(CanvasGw.ActualHeight),
            96, 96, PixelFormats.Pbgra32)
        ImageBounds.Render(CanvasGw)
        GroundwaterImage.Height = CanvasGw.ActualHeight
        GroundwaterImage.Width = CanvasGw.ActualWidth
        GroundwaterImage.Source = ImageBounds

        ' GroundwaterImage is held in a shared field for the report window to embed; its Source is
        ' cleared afterwards to drop the bitmap.
        Report.Groundwater = True
        Dim MyDialog As New ReportViewerWindow
        MyDialog.ShowDialog()
        Report.Groundwater = False
        GroundwaterImage.Source = Nothing
    End Sub

#End Region

#Region "Grid Events"

    Private Sub GwInputGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles GwInputGrid.SelectionChanged
        'Prevent selection of the readonly rows 1, 8, 12, 15, and 17
        Dim Row As Integer = GwInputGrid.Selection.TopRow
        ' Rows 1, 8, 12, 15 and 17 cannot be selected. A selection landing on one moves one row
        ' further in the direction of travel, using LastRow saved by SelectionChanging: moving
        ' down from 7 onto 8 lands on 9, and moving up from 9 onto 8 lands on 7.
        If Row = 1 Or Row = 8 Or Row = 12 Or Row = 15 Or Row = 17 Then
            Select Case Row
                Case Is > LastRow
                    GwInputGrid.Select(Row + 1, 0)
                    Row = Row + 1
                Case Else
                    GwInputGrid.Select(Row - 1, 0)
                    Row = Row - 1
            End Select
        End If
    End Sub

    Private Sub GwInputGrid_SelectionChanging(sender As Object, e As CellRangeEventArgs) Handles GwInputGrid.SelectionChanging
        ' Runs before each selection change and records the row being left, which SelectionChanged
        ' compares against.
        LastRow = GwInputGrid.Selection.TopRow
    End Sub

#End Region

End Class
