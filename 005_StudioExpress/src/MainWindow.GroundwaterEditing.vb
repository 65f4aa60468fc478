Imports Microsoft.Win32
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Groundwater page"

    ' The per-pond arrays, all indexed by pond number, that Clear and Paste act on.
    Private Function GwArrays() As Array()
        Return {NPointsGw, GwId, GwCurrentCalc, GwBtmElev, GwBtmLen, GwBtmWid, GwSideSlope, GwPondDepth, GwPondVoids,
            GwSHGWElev, GwImpElev, GwKvs, Gwf, GwFS, GwKh, GwTreatVol, GwTimeTotal, GwTimeUnsat, GwTimeSat,
            GwVolPond, GwVolSat, GwVolUnSat, GwElevTreat, GwElevUnsat, GwFx, GwFy, GwFx1, GwFx2, GwMaxRad,
            GwEqArea, GwEqDepth, GwEqPerim, GwEqL, GwEqW}
    End Function

    ''' <summary>
    ''' Refreshes the page after its inputs changed: results become stale and the grids, list and
    ''' plot are redrawn.
    ''' </summary>
    Private Sub GwInputsChanged()
        ' Clearing the calculated flag and the point count marks the pond's results as stale; both
        ' happen before the grids, list and plot are redrawn so they show the stale state.
        GwCurrentCalc(GwNo) = False
        NPointsGw(GwNo) = 0
        INeedSaved = True
        UpdateGwInputGrid()
        UpdateGwOutputGrid()
        UpdateGwList()
        PlotDirectorGw()
    End Sub

    Sub ClearGroundwater()
        ' Only arrays returned by GwArrays are reset here and copied by paste, so any new per-pond
        ' array must be added to that list.
        For Each A As Array In GwArrays()
            ' Array.Clear sets the single element at the pond's index to its type's default: 0 for
            ' numbers, False for flags and Nothing for strings.
            Array.Clear(A, GwNo, 1)
        Next
        ' This runs after the clearing loop because Array.Clear leaves the id as Nothing; swapping
        ' the two steps would undo it.
        GwId(GwNo) = ""
        GwInputsChanged()
    End Sub

    Private Sub ButGwClr_Click(sender As Object, e As RoutedEventArgs) Handles ButGwClr.Click
        ' The "#0" format shows the pond number with at least one digit, so pond 3 reads "Clear
        ' data for Pond 3?".
        Msg = "Clear data for Pond " + Format(GwNo, "#0") + "?"
        If MessageBox.Show(Msg, "Delete Pond", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
            ClearGroundwater()
        End If
    End Sub

    Private Sub MenuClearGwList_Click(sender As Object, e As RoutedEventArgs) Handles MenuClearGwList.Click
        ' Unlike the Clear button, the list's context menu clears without asking for confirmation.
        ClearGroundwater()
    End Sub

    Private Sub MenuCopyGwList_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyGwList.Click
        ' Ignores clicks that arrive before the window has finished loading.
        If Me.IsLoaded = False Then Exit Sub
        ' Only the source pond number is kept, and values are read at paste time, so edits made to
        ' the source between Copy and Paste are carried over.
        CopyGwNo = GwNo
        MenuPasteGwList.IsEnabled = True
    End Sub

    Private Sub MenuPasteGwList_Click(sender As Object, e As RoutedEventArgs) Handles MenuPasteGwList.Click
        ' Nothing copied yet, or pasting onto the copied pond, changes nothing.
        If CopyGwNo < 1 Or CopyGwNo > Max Or CopyGwNo = GwNo Then Exit Sub
        ' Every array is copied, including GwCurrentCalc and the result arrays. The target
        ' therefore takes on the source's results and calculated state, which is why
        ' GwInputsChanged is not called here.
        For Each A As Array In GwArrays()
            A.SetValue(A.GetValue(CopyGwNo), GwNo)
        Next
        INeedSaved = True
        UpdateGwInputGrid()
        UpdateGwOutputGrid()
        UpdateGwList()
        PlotDirectorGw()
    End Sub

    Private Sub GwList_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles GwList.SelectionChanged
        If Me.IsLoaded = False Then Exit Sub
        ' SelectedIndex is -1 when the list has no selection, for example while it is being
        ' refilled.
        If GwList.SelectedIndex < 0 Then Exit Sub
        ' List positions start at 0 and pond numbers at 1.
        GwNo = GwList.SelectedIndex + 1
        UpdateGwInputGrid()
        UpdateGwOutputGrid()
        PlotDirectorGw()
    End Sub

    Private Sub Gwfcmb_DropDownClosed(sender As Object, e As EventArgs) Handles Gwfcmb.DropDownClosed
        ' The item index is the fillable porosity times 10; "Please choose..." gives 0.
        If Gwfcmb.SelectedIndex < 0 Or Gwf(GwNo) = CSng(Gwfcmb.SelectedIndex / 10) Then Exit Sub
        ' Item 3 gives 0.3. The equality test above skips a reselection of the current value, so
        ' the results are not marked stale needlessly.
        Gwf(GwNo) = CSng(Gwfcmb.SelectedIndex / 10)
        GwInputsChanged()
    End Sub

    Private Sub ButGwEqLW_Click(sender As Object, e As RoutedEventArgs) Handles ButGwEqLW.Click
        ' The dialog can copy its equivalent length, width and depth into the pond.
        Dim MyDialog As New EquivalentLW
        ' ShowDialog blocks until the dialog closes, and the pond is then refreshed and marked
        ' stale whether or not anything was copied.
        MyDialog.ShowDialog()
        GwInputsChanged()
    End Sub

    ' The three views are exclusive; clicking the checked one keeps it checked.
    Private Sub BtnGwSection_Click(sender As Object, e As RoutedEventArgs) Handles BtnGwSection.Click
        ShowGwView(BtnGwSection)
    End Sub

    Private Sub BtnGwStageStor_Click(sender As Object, e As RoutedEventArgs) Handles BtnGwStageStor.Click
        ShowGwView(BtnGwStageStor)
    End Sub

    Private Sub BtnGwFxFy_Click(sender As Object, e As RoutedEventArgs) Handles BtnGwFxFy.Click
        ShowGwView(BtnGwFxFy)
    End Sub

    Private Sub ShowGwView(View As Primitives.ToggleButton)
        ' Each button's IsChecked is assigned, so exactly one stays checked, overriding the
        ' toggle's own uncheck when the active view is clicked again.
        BtnGwSection.IsChecked = View Is BtnGwSection
        BtnGwStageStor.IsChecked = View Is BtnGwStageStor
        BtnGwFxFy.IsChecked = View Is BtnGwFxFy
        PlotDirectorGw()
    End Sub

    ''' <summary>The Fx/Fy view: the lateral saturated flow diagram.</summary>
    Private Sub PlotGwFxFy()
        PlotGwFxFyDiagram()
    End Sub

    ''' <summary>
    ''' Stage-storage sketch shown when the pond has no stage-storage curve yet, drawn as the
    ''' rating sketches of the other pages.
    ''' </summary>
    Private Sub PlotGwSSDiagram()
        ' The canvas takes its size from CanvasCh's rendered size, not from its own.
        CanvasGw.Width = CanvasCh.ActualWidth
        CanvasGw.Height = CanvasCh.ActualHeight
        CanvasGw.Children.Clear()
        ' The sketch uses fixed units, 0 to 100 across and 0 to 65 up, which are set before any
        ' XCanvasGw or YCanvasGw call.
        yMax = 65 : yMin = 0
        xMax = 100 : xMin = 0

        Dim Axes As New Path With {.Stroke = Brushes.DimGray, .StrokeThickness = 3}
        ' InvariantCulture keeps the decimal point a '.', as Geometry.Parse needs; a culture that
        ' writes a comma would split one number into two coordinates. The vertical axis runs from
        ' 60 down to 13 at x 10.
        sData = " M " & Convert.ToString(XCanvasGw(10), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(60), CultureInfo.InvariantCulture) & " L " & Convert.ToString(XCanvasGw(10), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(13), CultureInfo.InvariantCulture)
        DrawLineArrow(CSng(XCanvasGw(10)), CSng(XCanvasGw(10)), CSng(YCanvasGw(60)), CSng(YCanvasGw(13)))
        ' The horizontal axis at y 15 starts at x 9, so it crosses the vertical axis slightly, and
        ' it ends at x 90.
        sData &= " M " & Convert.ToString(XCanvasGw(9), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(15), CultureInfo.InvariantCulture) & " L " & Convert.ToString(XCanvasGw(90), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(15), CultureInfo.InvariantCulture)
        DrawLineArrow(CSng(XCanvasGw(90)), CSng(XCanvasGw(9)), CSng(YCanvasGw(15)), CSng(YCanvasGw(15)))
        Axes.Data = Geometry.Parse(sData)
        CanvasGw.Children.Add(Axes)

        ' Storage grows faster than stage as the side slopes widen the pond.
        Dim Curve As New Path With {.Stroke = HGLBrush, .StrokeThickness = 3}
        ' This is a cubic Bézier from (11,16) with control points (30,40) and (50,50), ending at
        ' (85,55).
        Curve.Data = Geometry.Parse(" M " & Convert.ToString(XCanvasGw(11), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(16), CultureInfo.InvariantCulture) &
            " C " & Convert.ToString(XCanvasGw(30), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(40), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasGw(50), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(50), CultureInfo.InvariantCulture) &
            "," & Convert.ToString(XCanvasGw(85), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(55), CultureInfo.InvariantCulture))
        CanvasGw.Children.Add(Curve)

        ' Dx and Dy shift each label by fractions of its own size. For "Stage", Dx -1 puts its
        ' right edge at x 9 and Dy -0.5 centres it vertically on y 60; -0.5 alone centres a label
        ' horizontally.
        For Each T In {New With {.Text = "Stage", .X = 9.0F, .Y = 60.0F, .Dx = -1.0, .Dy = -0.5},
                       New With {.Text = "Storage", .X = 90.0F, .Y = 14.0F, .Dx = -0.5, .Dy = 0.0},
                       New With {.Text = "Stage-Storage", .X = 50.0F, .Y = 64.0F, .Dx = -0.5, .Dy = 0.0}}
            Dim Lbl As New Label With {.Content = T.Text, .Foreground = Brushes.DimGray, .FontFamily = New FontFamily("Arial"), .FontSize = 14}
            ' Measuring against unlimited space gives DesiredSize a value before the label is laid
            ' out, so it can be used for the offsets.
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Canvas.SetLeft(Lbl, XCanvasGw(T.X) + T.Dx * Lbl.DesiredSize.Width)
            Canvas.SetTop(Lbl, YCanvasGw(T.Y) + T.Dy * Lbl.DesiredSize.Height)
            CanvasGw.Children.Add(Lbl)
        Next
    End Sub

    Private Sub MenuSaveGwPlot_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveGwPlot.Click
        SaveChart("Groundwater")
    End Sub

    Private Sub MenuExportGwGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportGwGrid.Click
        ExportGrid("GwOutputGrid")
    End Sub

    Private Sub MenuCopyGwGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyGwGrid.Click
        ' Row selection mode cannot select the whole table, so the grid switches to cell-range
        ' mode for the copy and is put back to Row afterwards.
        GwOutputGrid.SelectionMode = C1.WPF.FlexGrid.SelectionMode.CellRange
        GwOutputGrid.Select(0, 0, GwOutputGrid.Rows.Count - 1, GwOutputGrid.Columns.Count - 1, False)
        GwOutputGrid.Copy()
        GwOutputGrid.SelectionMode = C1.WPF.FlexGrid.SelectionMode.Row
        Msg = "Groundwater Output Grid has been copied to the Windows Clipboard"
        MessageBox.Show(Msg, "Copy Output Table", MessageBoxButton.OK)
    End Sub

#End Region

End Class
