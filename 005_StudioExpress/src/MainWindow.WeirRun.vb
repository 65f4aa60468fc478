' Validates the selected weir's inputs, computes its hydraulic results, and drives the weir tab's
' grids and plots. WrNo picks the weir in every per-weir array. The OK handler checks inputs and
' fills in default coefficients, then runs one of four methods: a depth sweep, one known Q, one
' known depth, or a list of user discharges. After each ComputeWeir call it reads the results from
' index 0 and copies them into rows 1 to N, with ErrorCalcStop marking a failed point. The other
' handlers choose which result row is plotted, switch between section and rating views, and shift
' the plot datum through WryMinAdjust.
Option Strict Off
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports Microsoft.Win32
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Markup

Partial Public Class MainWindow
    Inherits System.Windows.Window

    '                                                       WEIR

    Private Sub ButWrOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButWrOk.Click

        ' Cleared first so that any early exit on bad input leaves this weir marked as not
        ' computed.
        WrCurrentCalc(WrNo) = False

        ' An unnamed weir gets a default label such as "Weir 3", and the input grid is redrawn to
        ' show it.
        If WrId(WrNo) = "" Then
            WrId(WrNo) = "Weir " & WrNo.ToString
            UpdateWrInputGrid()
        End If

        'Check Crest Len, width
        If WrType(WrNo) = 5 Then
            ' Type 5 has both a total and a lower crest length, so the total must be positive and
            ' strictly larger than the lower one.
            If WrCrestLen(WrNo) <= 0 Then
                Msg = "Total Crest Length must be > 0"
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            If WrCrestLen(WrNo) <= WrLenX(WrNo) Then
                Msg = "Total Crest Length must be > Lower Crest Length"
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
        Else
            ' For the other types only those numbered below 4 need a crest length; type 4 skips
            ' this check.
            If WrCrestLen(WrNo) <= 0 And WrType(WrNo) < 4 Then
                Msg = "Crest Length must be > 0"
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
        End If

        'Secondary checks
        Select Case WrType(WrNo)
            Case 1, 2
            Case 3
                ' A non-positive side slope is replaced by 0.25 with coefficient Ccip; the
                ' default-coefficient branch below tests for exactly 0.25 to choose Ccip again.
                If WrSideSlope(WrNo) <= 0 Then
                    WrSideSlope(WrNo) = 0.25
                    WrCoeff(WrNo) = Ccip
                End If
            Case 4
                ' An out-of-range angle shows a message but does not stop the run; the angle is
                ' reset to 90 and the calculation continues.
                If WrAngle(WrNo) < 10 Or WrAngle(WrNo) > 120 Then
                    Msg = "Angle must be >= 10 and <= 120"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    WrAngle(WrNo) = 90
                End If
                ' The coefficient follows from half the angle, e.g. 90 degrees gives tan(45°) = 1,
                ' so 2.54, formatted with UnitFormat before being stored.
                WrCoeff(WrNo) = Format(2.54 * Math.Tan(WrAngle(WrNo) * 0.5 * Math.PI / 180), UnitFormat)
            Case 5
                ' Repeats the lower-crest rule for type 5: positive and not above the total crest
                ' length.
                If WrLenX(WrNo) <= 0 Or WrLenX(WrNo) > WrCrestLen(WrNo) Then
                    Msg = "Lower Crest Length must be > 0 and Less than Total Crest Length"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
        End Select

        'Check depth input
        Select Case WrType(WrNo)
            Case 1, 2, 3, 4
                If WrDepthDia(WrNo) <= 0 Then
                    Msg = "Total Depth must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
            Case 5
                ' Type 5 checks the upper crest elevation here; the later depth check still
                ' applies to it as well.
                If WrCrestElUp(WrNo) <= 0 Then
                    Msg = "Crest Elevation Up must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
        End Select

        'Check crest elev input
        If WrType(WrNo) = 5 Then
            ' For type 5 the lower (downstream) crest must sit strictly below the upper one, and
            ' both must be positive.
            If WrCrestEl(WrNo) >= WrCrestElUp(WrNo) Then
                Msg = "Crest Elevation must be below Crest Elevation Up"
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            If WrCrestEl(WrNo) <= 0 Then
                Msg = "Crest Elevation Dn must be > 0"
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
        Else
            If WrCrestEl(WrNo) <= 0 Then
                Msg = "Crest Elevation must be > 0"
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
        End If

        ' This depth check applies to every type, so type 5 also needs a positive depth above its
        ' upper crest.
        If WrDepthDia(WrNo) <= 0 Then
            Msg = "Upper Weir Depth must be > 0"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        If WrType(WrNo) = 4 Then
            ' A cleared type 4 coefficient is rebuilt from the angle with the same formula as
            ' above.
            If WrCoeff(WrNo) <= 0 Then 'could have been cleared in input table
                WrCoeff(WrNo) = Format(2.54 * Math.Tan(WrAngle(WrNo) * 0.5 * Math.PI / 180), UnitFormat)
            End If
        Else
            ' For the other types a cleared coefficient falls back to a constant chosen by type;
            ' type 3 uses Ccip only when its side slope is exactly 0.25.
            If WrCoeff(WrNo) <= 0 Then 'could have been cleared in input table
                Select Case WrType(WrNo)
                    Case 1, 5
                        WrCoeff(WrNo) = SharpCrestedWeirCoeff
                    Case 2
                        WrCoeff(WrNo) = BroadCrestedWeirCoeff
                    Case 3
                        If WrSideSlope(WrNo) = 0.25 Then
                            WrCoeff(WrNo) = Ccip
                        Else
                            WrCoeff(WrNo) = SharpCrestedWeirCoeff
                        End If
                End Select
            End If
        End If

        'Check Q input 
        Select Case WrMethod(WrNo)
            Case 0
                ' Depth-sweep method: the increment count is clamped to MaxPts, and a count below
                ' 1 becomes 10.
                If WrQIncr(WrNo) > MaxPts Then WrQIncr(WrNo) = MaxPts
                If WrQIncr(WrNo) < 1 Then WrQIncr(WrNo) = 10
                NPointsWr(WrNo) = WrQIncr(WrNo)

            Case 1
                ' Known-Q method: the single discharge is entered in WrQMin and copied to WrQMax,
                ' which the compute step reads.
                WrQMax(WrNo) = WrQMin(WrNo)
                If WrQMax(WrNo) <= 0 Then
                    Msg = "Known Q must > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
                NPointsWr(WrNo) = 1

            Case 2
                NPointsWr(WrNo) = 1
                Select Case WrType(WrNo)
                    Case 1, 2, 3, 4
                        ' Known-depth method: the depth may not exceed the weir depth. For type 5
                        ' the limit also adds the rise between the lower and upper crests.
                        If WrKnownD(WrNo) > WrDepthDia(WrNo) Then
                            Msg = "Known Depth must be <= Total Depth"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            Exit Sub
                        End If
                    Case 5
                        If WrKnownD(WrNo) > WrDepthDia(WrNo) + (WrCrestElUp(WrNo) - WrCrestEl(WrNo)) Then
                            Msg = "Known Depth must be <= Total Depth"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            Exit Sub
                        End If
                End Select
                If WrKnownD(WrNo) <= 0 Then
                    Msg = "Invalid Known Depth"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If

            Case 3
                ' List method: scans the user table for the largest Q and the smallest positive Q,
                ' starting from 100000 as the minimum. If no positive Q is found, the range is
                ' zeroed and the run stops.
                WrQMax(WrNo) = 0 : WrQMin(WrNo) = 100000
                For SharedIndex = 1 To MaxUserQs
                    If WrUserQs(SharedIndex, WrNo) > WrQMax(WrNo) Then WrQMax(WrNo) = WrUserQs(SharedIndex, WrNo)
                    If WrUserQs(SharedIndex, WrNo) < WrQMin(WrNo) And WrUserQs(SharedIndex, WrNo) > 0 Then WrQMin(WrNo) = WrUserQs(SharedIndex, WrNo)
                Next
                If WrQMax(WrNo) <= 0 Then
                    WrQMax(WrNo) = 0
                    WrQMin(WrNo) = 0
                    WrQIncr(WrNo) = 0
                    Msg = "Undefined Qs" & Chr(13) & "Please check Discharge Table"
                    MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
                    Exit Sub
                End If
        End Select

        'Check elevations methods
        Select Case WrType(WrNo)
            Case 1, 2, 3, 4
                ' Tailwater must be below the top of the weir (crest plus depth); type 5 measures
                ' from the upper crest.
                If WrTw(WrNo) >= WrCrestEl(WrNo) + WrDepthDia(WrNo) Then
                    Msg = "Crest Elevation must be below Weir Depth "
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
            Case 5
                If WrTw(WrNo) >= WrCrestElUp(WrNo) + WrDepthDia(WrNo) Then
                    Msg = "Crest Elevation must be below Weir Depth "
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
        End Select

        ' Shows the wait cursor for the run and starts with no pending compute error.
        Me.Cursor = Cursors.Wait : ErrorCalcStop = False
        ' Clears result rows 1 to MaxPts so rows left over from a longer earlier run do not show
        ' up in the grid or plots.
        For SharedIndex = 1 To MaxPts
            WrQ(WrNo, SharedIndex) = 0 : WrDepth(WrNo, SharedIndex) = 0 : WrArea(WrNo, SharedIndex) = 0 : WrVel(WrNo, SharedIndex) = 0 : WrTopWid(WrNo, SharedIndex) = 0 : WrEGL(WrNo, SharedIndex) = 0 : WrYc(WrNo, SharedIndex) = 0
        Next

        'Compute
        ErrorCalcStop = False : WrCurrentCalc(WrNo) = False
        ' Nidx counts the rows filled so far and becomes the weir's point count.
        Dim Nidx As Integer = 0
        Dim DMax As Single = 0
        Select Case WrMethod(WrNo)
            Case 0
                Nidx = 0
                If WrType(WrNo) = 5 Then
                    ' Type 5 sweeps up to the weir depth plus the crest rise, e.g. depth 1 with
                    ' crests 103 and 105 gives DMax 3.
                    DMax = WrDepthDia(WrNo) + (WrCrestElUp(WrNo) - WrCrestEl(WrNo))
                Else
                    DMax = WrDepthDia(WrNo)
                End If

                ' Sweep step, e.g. DMax 2 and 10 increments give 0.2, so depths 0.2, 0.4 … 2.0.
                ' The 0.001 margin keeps the last depth in the loop despite Single rounding.
                Dim DxIncr As Single = DMax / WrQIncr(WrNo)
                For Depth As Single = DxIncr To DMax + 0.001 Step DxIncr
                    If Depth > 0 Then
                        ComputeWeir(Depth)
                        If ErrorCalcStop = False Then
                            WrCurrentCalc(WrNo) = True
                            Nidx += 1
                            ' Each successful point is copied from index 0, where the results are
                            ' read after ComputeWeir, into the next row.
                            WrQ(WrNo, Nidx) = WrQ(WrNo, 0)
                            WrDepth(WrNo, Nidx) = WrDepth(WrNo, 0)
                            WrArea(WrNo, Nidx) = WrArea(WrNo, 0)
                            WrVel(WrNo, Nidx) = WrVel(WrNo, 0)
                            WrTopWid(WrNo, Nidx) = WrTopWid(WrNo, 0)
                            WrEGL(WrNo, Nidx) = WrEGL(WrNo, 0)
                            WrYc(WrNo, Nidx) = WrYc(WrNo, 0)
                        Else
                            ' A failed point ends the sweep. The flag is reset, points already
                            ' stored are kept, and the weir counts as computed only if at least
                            ' one point succeeded.
                            ErrorCalcStop = False
                            WrCurrentCalc(WrNo) = Nidx > 0
                            NPointsWr(WrNo) = Nidx
                            Exit For
                        End If
                    End If
                Next
                ' The Q range comes from the first and last stored rows of the sweep.
                WrQMin(WrNo) = WrQ(WrNo, 1)
                WrQMax(WrNo) = WrQ(WrNo, Nidx)

            Case 1 'known Q 
                ' The known Q is placed at index 0 as input and depth 0 is passed, so depth is the
                ' unknown.
                WrQ(WrNo, 0) = WrQMax(WrNo)
                Dim Depth As Single = 0
                Nidx = 1
                ComputeWeir(Depth)
                If ErrorCalcStop = False Then
                    WrCurrentCalc(WrNo) = True
                    WrQ(WrNo, Nidx) = WrQ(WrNo, 0)
                    WrDepth(WrNo, Nidx) = WrDepth(WrNo, 0)
                    WrArea(WrNo, Nidx) = WrArea(WrNo, 0)
                    WrVel(WrNo, Nidx) = WrVel(WrNo, 0)
                    WrTopWid(WrNo, Nidx) = WrTopWid(WrNo, 0)
                    WrEGL(WrNo, Nidx) = WrEGL(WrNo, 0)
                    WrYc(WrNo, Nidx) = WrYc(WrNo, 0)
                Else
                    ErrorCalcStop = False
                    WrCurrentCalc(WrNo) = False
                End If
                WrQMin(WrNo) = WrQMax(WrNo)
                WrQIncr(WrNo) = 0

            Case 2 'known Depth
                ' Q at index 0 is zeroed and the known depth is passed, so discharge is the
                ' unknown.
                WrQ(WrNo, 0) = 0
                Dim Depth As Single = WrKnownD(WrNo)
                Nidx = 1
                ComputeWeir(Depth)
                If ErrorCalcStop = False Then
                    WrCurrentCalc(WrNo) = True
                    WrQ(WrNo, Nidx) = WrQ(WrNo, 0)
                    WrDepth(WrNo, Nidx) = WrDepth(WrNo, 0)
                    WrArea(WrNo, Nidx) = WrArea(WrNo, 0)
                    WrVel(WrNo, Nidx) = WrVel(WrNo, 0)
                    WrTopWid(WrNo, Nidx) = WrTopWid(WrNo, 0)
                    WrEGL(WrNo, Nidx) = WrEGL(WrNo, 0)
                    WrYc(WrNo, Nidx) = WrYc(WrNo, 0)
                Else
                    ErrorCalcStop = False
                    WrCurrentCalc(WrNo) = False
                End If
                ' Min and max both come from the single row; if the point failed, that row keeps
                ' the zero set by the clearing loop.
                WrQMin(WrNo) = WrQ(WrNo, 1)
                WrQMax(WrNo) = WrQ(WrNo, 1)
                WrQIncr(WrNo) = 0

            Case 3 'q list method
                Dim nid As Integer = 0
                Nidx = 0
                Dim Depth As Single = 0
                Dim Q As Single
                ' Walks the user table from 1 to MaxUserQs and skips non-positive entries, so the
                ' stored rows are packed. For example, entries 5, 0, 8 give rows 1 and 2. The
                ' first failure stops the loop and keeps the earlier rows.
                While nid < MaxUserQs
                    Q = WrUserQs(nid + 1, WrNo)
                    nid = nid + 1
                    If Q > 0 Then
                        WrQ(WrNo, 0) = Q
                        ComputeWeir(Depth)
                        If ErrorCalcStop = False Then
                            WrCurrentCalc(WrNo) = True
                            Nidx += 1
                            WrQ(WrNo, Nidx) = WrQ(WrNo, 0)
                            WrDepth(WrNo, Nidx) = WrDepth(WrNo, 0)
                            WrArea(WrNo, Nidx) = WrArea(WrNo, 0)
                            WrVel(WrNo, Nidx) = WrVel(WrNo, 0)
                            WrTopWid(WrNo, Nidx) = WrTopWid(WrNo, 0)
                            WrEGL(WrNo, Nidx) = WrEGL(WrNo, 0)
                            WrYc(WrNo, Nidx) = WrYc(WrNo, 0)
                        Else
                            ErrorCalcStop = False
                            WrCurrentCalc(WrNo) = Nidx > 0
                            NPointsWr(WrNo) = Nidx
                            Exit While
                        End If
                    End If
                End While
        End Select

        ' The final count is capped at MaxPts, the number of rows cleared above.
        NPointsWr(WrNo) = Nidx
        If NPointsWr(WrNo) > MaxPts Then NPointsWr(WrNo) = MaxPts

        Me.Cursor = Cursors.Arrow
        UpdateWrInputGrid()
        UpdateWrOutputGrid()
        ' After a run the plot starts from result row 1.
        UpdateWrPlotData(1)
        PlotDirectorWr()

    End Sub

    Private Sub WrOutputGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles WrOutputGrid.SelectionChanged
        ' The grid's bottom selected row is zero-based, so 1 is added to match result rows, which
        ' start at 1.
        Dim rng As Integer = WrOutputGrid.Selection.BottomRow + 1
        UpdateWrPlotData(rng)
        PlotDirectorWr()
    End Sub

    Private Sub CheckEGLWr_Click(sender As Object, e As RoutedEventArgs) Handles CheckEGLWr.Click
        PlotDirectorWr()
    End Sub

    Private Sub MenuCopyWrGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyWrGrid.Click
        ' Cell mode is used while selecting every row and all columns but the last, then copying
        ' to the clipboard. Range selection is restored afterwards.
        WrOutputGrid.SelectionMode = C1.WPF.FlexGrid.SelectionMode.Cell
        WrOutputGrid.Select(0, 0, WrOutputGrid.Rows.Count - 1,
            WrOutputGrid.Columns.Count - 2, False)
        WrOutputGrid.Copy()
        WrOutputGrid.SelectionMode = C1.WPF.FlexGrid.SelectionMode.CellRange
        Msg = "Weir Output Grid has been copied to the Windows Clipboard"
        MessageBox.Show(Msg, "Copy Output Table", MessageBoxButton.OK)
    End Sub

    Private Sub MenuExportWrGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportWrGrid.Click
        ExportGrid("WrOutputGrid")
    End Sub

    Private Sub MenuSaveWrPlot_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveWrPlot.Click
        SaveChart("Weir")
    End Sub

    Private Sub CanvasWr_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles CanvasWr.MouseDown

        ' Hit-tests the click point. Clicking one of the three named labels sets WeirView to 0, 1
        ' or 2 and redraws the section.
        MousePoint = Mouse.GetPosition(CanvasWr)
        result = VisualTreeHelper.HitTest(CanvasWr, MousePoint)

        Try
            If result.VisualHit.[GetType]() = GetType(TextBlock) Then
                Select Case CStr(result.VisualHit.GetValue(TextBlock.NameProperty))
                    Case "WrSection"
                        WeirView = 0
                        PlotWrSec()
                    Case "WrProfile"
                        WeirView = 1
                        PlotWrSec()
                    Case "WrPlan"
                        WeirView = 2
                        PlotWrSec()
                End Select
            End If

        Catch ex As Exception
            ' A click on empty canvas gives no hit, so reading VisualHit throws; the handler just
            ' clears the result.
            result = Nothing
        End Try

    End Sub

    Private Sub BtnWeirSection_Click(sender As Object, e As RoutedEventArgs) Handles BtnWeirSection.Click
        ' The two view buttons act as a pair: clicking the active one rechecks it. Otherwise the
        ' rating button is cleared, the EGL and datum controls are shown, and the section is
        ' drawn.
        If Not BtnWeirSection.IsChecked = True Then
            BtnWeirSection.IsChecked = True
        Else
            BtnWeirRating.IsChecked = False
            CheckEGLWr.Visibility = Visibility.Visible
            ButWrDatumDn.Visibility = Visibility.Visible
            WrDataumLab.Visibility = Visibility.Visible
            ButWrDatumUp.Visibility = Visibility.Visible
            PlotWrSec()
        End If
    End Sub

    Private Sub BtnWeirRating_Click(sender As Object, e As RoutedEventArgs) Handles BtnWeirRating.Click
        ' Rating view hides the EGL and datum controls, which only affect the section plot, then
        ' draws the rating curve.
        If Not BtnWeirRating.IsChecked = True Then
            BtnWeirRating.IsChecked = True
        Else
            BtnWeirSection.IsChecked = False
            CheckEGLWr.Visibility = Visibility.Collapsed
            ButWrDatumDn.Visibility = Visibility.Collapsed
            WrDataumLab.Visibility = Visibility.Collapsed
            ButWrDatumUp.Visibility = Visibility.Collapsed
            PlotWrRating()
        End If
    End Sub

    Private Sub BtnWeirRefresh_Click(sender As Object, e As RoutedEventArgs) Handles BtnWeirRefresh.Click
        ' Refresh puts the datum offset back to 0, redraws, and marks the project as needing a
        ' save.
        WryMinAdjust(WrNo) = 0 : PlotDirectorWr() : INeedSaved = True
    End Sub

    Private Sub ButWrDatumDn_Click(sender As Object, e As RoutedEventArgs) Handles ButWrDatumDn.Click
        ' Lowering the datum has no lower bound.
        WryMinAdjust(WrNo) -= 1 : INeedSaved = True : PlotWrSec()
    End Sub

    Private Sub ButWrDatumUp_Click(sender As Object, e As RoutedEventArgs) Handles ButWrDatumUp.Click
        ' Raising the datum is capped at the weir depth. For example, with depth 2.5 an offset of
        ' 2 would become 3, so it is set back to 2 and a beep sounds.
        WryMinAdjust(WrNo) += 1
        If WryMinAdjust(WrNo) > WrDepthDia(WrNo) Then
            WryMinAdjust(WrNo) -= 1 : Beep()
        Else
            INeedSaved = True : PlotWrSec()
        End If
    End Sub

End Class
