' Validates the inputs of the current channel, runs a hydraulic rating for it and refreshes its
' input grid, output grid and plot. It also handles window resizing, copying and exporting result
' grids, saving plot canvases as image files, and reopening the channel definition dialog. The
' channel run reads and writes form-wide arrays indexed by ChNo. It relies on ComputeChCoords and
' ComputeChannel raising the shared ErrorCalcStop flag when they fail. ComputeChannel leaves each
' result in slot 0 of the result arrays, and the run copies it into rows 1 to Jcnt, so the
' geometry must be built by ComputeChCoords before any ComputeChannel call.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Partial Public Class MainWindow
    Inherits Window

#Region "Channel Events"

    ''' <summary>
    ''' Runs the channel ChNo when OK is clicked. A failed input check shows a message and leaves
    ''' before any result row is cleared, so the earlier rows stay, but ChCurrentCalc has already
    ''' been set to False by then.
    ''' </summary>
    Private Sub ButChOk_Click(sender As Object, e As RoutedEventArgs) Handles ButChOk.Click
        Dim Qnow As Single
        Dim Dnow As Single
        Dim Inow As Single
        ' Results are marked stale first, and only a successful ComputeChannel step below sets
        ' this flag again.
        ChCurrentCalc(ChNo) = False
        If ChId(ChNo) = "" Then
            ChId(ChNo) = "Channel " & ChNo.ToString
            UpdateChInputGrid()
        End If
        ' The width check is skipped for the Known Q method (ChMethod 1) and for types 3, 4 and 6.
        ' Every other case needs ChBWidth above zero.
        If ChMethod(ChNo) = 1 Or ChType(ChNo) = 3 Or ChType(ChNo) = 4 Or ChType(ChNo) = 6 Then
        Else
            If ChBWidth(ChNo) <= 0 Then
                Msg = "Width or Span must be > 0"
                Msg += ControlChars.Cr & ControlChars.Cr & "Tip: Choose Known Q Discharge Method to design this."
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
        End If

        ' Types 2 and 3 take side slopes: negative slopes are raised to zero, and at least one
        ' slope must then be positive. For every other type both slopes are forced to zero, so
        ' values left from another type cannot reach the geometry.
        If ChType(ChNo) = 2 Or ChType(ChNo) = 3 Then
            If SideSlopeL(ChNo) < 0 Then SideSlopeL(ChNo) = 0
            If SideSlopeR(ChNo) < 0 Then SideSlopeR(ChNo) = 0
            If SideSlopeL(ChNo) <= 0 And SideSlopeR(ChNo) <= 0 Then
                Msg = "At least one Side Slope must be >= 0"
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
        Else
            SideSlopeL(ChNo) = 0
            SideSlopeR(ChNo) = 0
        End If

        ' Type 6 needs a positive diameter unless it is being sized by the Known Q method.
        If ChMethod(ChNo) <> 1 And ChType(ChNo) = 6 Then
            If ChDepthDia(ChNo) <= 0 Then
                Msg = "Diameter must be > 0"
                Msg += ControlChars.Cr & ControlChars.Cr & "Tip: Choose Known Q Discharge Method to design this."
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
        End If

        ' With the Known Q method a type 6 channel may have no diameter. Every other case goes
        ' through the rise and depth checks below.
        If ChMethod(ChNo) = 1 And ChType(ChNo) = 6 And ChDepthDia(ChNo) <= 0 Then
        Else
            If ChDepthDia(ChNo) <= 0 And ChType(ChNo) > 6 Then
                Msg = "Rise must be > 0"
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            ' Type 4 is the only type that may have no positive depth.
            If ChDepthDia(ChNo) <= 0 And ChType(ChNo) <> 4 Then
                Msg = "Depth must be > 0"
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
        End If


        ' The invert is rejected when it is zero or beyond plus or minus 10000.
        If Math.Abs(ChInvEl(ChNo)) > 10000 Or ChInvEl(ChNo) = 0 Then
            Msg = "Invalid invert elevation"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        ' When the IsReg setting is False, the entered slope is replaced by a fixed value before
        ' the slope check runs.
        If My.Settings.IsReg = False Then ChSlinv(ChNo) = 0.45
        If ChSlinv(ChNo) <= 0 Then
            Msg = "Slope must be > 0"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        ' The n-value must lie strictly between 0 and 1, except for type 4, which is not checked.
        If (ChNvc(ChNo) <= 0 Or ChNvc(ChNo) >= 1.0) And ChType(ChNo) <> 4 Then
            Msg = "Invalid n-value"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        Select Case ChMethod(ChNo)
            Case 0 ' compute Q and D incrementally
                ' The step count is clamped to MaxPts, and a count below 1 falls back to 10 steps.
                If ChQIncr(ChNo) > MaxPts Then ChQIncr(ChNo) = MaxPts
                If ChQIncr(ChNo) < 1 Then ChQIncr(ChNo) = 10
                NPointsCh(ChNo) = ChQIncr(ChNo)
            Case 1
                ' The single Known Q point runs at ChQMin. The value is copied into ChQMax because
                ' the run below reads ChQMax.
                ChQMax(ChNo) = ChQMin(ChNo) ' kluge here. Let Qmax = Qmin
                NPointsCh(ChNo) = 1
            Case 2 ' known depth given
                NPointsCh(ChNo) = 1
                ' Known depth is compared in feet. Types 1 to 5 hold ChDepthDia in feet and types
                ' 6 to 9 hold it in inches, hence the division by InchesPerFt. An excess depth is
                ' clamped in both ranges, but only types 1 to 5 stop the run.
                Select Case ChType(ChNo)
                    Case 1 To 5
                        If ChKnownD(ChNo) > ChDepthDia(ChNo) Then
                            Msg = "Known Depth exceeds Total Depth"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            ChKnownD(ChNo) = ChDepthDia(ChNo)
                            Exit Sub
                        End If
                    Case 6 To 9
                        If ChKnownD(ChNo) > ChDepthDia(ChNo) / InchesPerFt Then
                            Msg = "Known Depth exceeds Rise or Diameter"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            ChKnownD(ChNo) = ChDepthDia(ChNo) / InchesPerFt
                        End If
                End Select
            Case 3 ' user supplied Qs
                ChQMax(ChNo) = 0 ' get upper Q from user table 
                ' 100000 is a starting bound, so any positive entry below it becomes the minimum,
                ' and entries at or below zero never do. For example, a table of 0, 5, 12, 0 gives
                ' ChQMin 5 and ChQMax 12.
                ChQMin(ChNo) = 100000
                For SharedIndex = 1 To MaxUserQs
                    If ChUserQs(SharedIndex, ChNo) > ChQMax(ChNo) Then ChQMax(ChNo) = ChUserQs(SharedIndex, ChNo)
                    If ChUserQs(SharedIndex, ChNo) < ChQMin(ChNo) And ChUserQs(SharedIndex, ChNo) > 0 Then ChQMin(ChNo) = ChUserQs(SharedIndex, ChNo)
                Next
                ' A maximum of zero means the table holds no positive Q. The range and increment
                ' are then zeroed, so no range from an earlier run remains.
                If ChQMax(ChNo) <= 0 Then 'kluge to test if any Qs are user supplied
                    ChQMax(ChNo) = 0
                    ChQMin(ChNo) = 0
                    ChQIncr(ChNo) = 0
                    Msg = "Undefined Qs" & ControlChars.Cr & "Please check Discharge Table"
                    MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
                    Exit Sub
                End If
        End Select

        ' This runs after the method switch, so a known depth that was clamped for types 6 to 9 is
        ' still tested here.
        If ChMethod(ChNo) = 2 And ChKnownD(ChNo) <= 0 Then
            Msg = "Invalid Known Depth"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        ' ComputeChCoords builds the channel geometry. If it raises ErrorCalcStop, the run ends
        ' before the old result rows are cleared.
        Me.Cursor = Cursors.Wait
        ErrorCalcStop = False
        ComputeChCoords()
        If ErrorCalcStop Then
            Me.Cursor = Cursors.Arrow
            Exit Sub
        End If

        ' Rows 1 to MaxPts are zeroed so that a shorter run leaves no rows from an earlier one.
        For SharedIndex = 1 To MaxPts
            ChQ(ChNo, SharedIndex) = 0
            ChDepth(ChNo, SharedIndex) = 0
            ChArea(ChNo, SharedIndex) = 0
            ChVel(ChNo, SharedIndex) = 0
            ChWp(ChNo, SharedIndex) = 0
            ChYc(ChNo, SharedIndex) = 0
            ChTopWid(ChNo, SharedIndex) = 0
            ChEGL(ChNo, SharedIndex) = 0
            Shear(ChNo, SharedIndex) = 0
            ChCNV(ChNo, SharedIndex) = 0
        Next

        ErrorCalcStop = False
        ChCurrentCalc(ChNo) = False
        Dim Jcnt As Integer = 0
        Dim DMax As Single = 0
        Select Case ChMethod(ChNo)
            Case 0
                Jcnt = 0
                Select Case ChType(ChNo)
                    Case 1 To 5
                        DMax = ChDepthDia(ChNo)
                    Case 6 To 9
                        DMax = ChDepthDia(ChNo) / InchesPerFt
                End Select
                ' The depth step is Dnow = DMax / ChQIncr. For example, DMax 3 and ChQIncr 10 give
                ' depths 0.3, 0.6 and so on up to 3.0. The 0.001 allowance keeps the last step
                ' from being lost to Single rounding. For types 6 to 9, DMax is the depth figure
                ' converted from inches.
                Dnow = DMax / ChQIncr(ChNo)
                For Inow = Dnow To DMax + 0.001 Step Dnow
                    If Inow > 0 Then
                        ComputeChannel(Inow)
                        If Not ErrorCalcStop Then
                            ChCurrentCalc(ChNo) = True
                            Jcnt += 1
                            ' ComputeChannel leaves its result in slot 0. Each successful step
                            ' copies that result to the next row, so the rows stay packed from 1.
                            ChCNV(ChNo, Jcnt) = ChCNV(ChNo, 0)
                            ChQ(ChNo, Jcnt) = ChQ(ChNo, 0)
                            ChDepth(ChNo, Jcnt) = ChDepth(ChNo, 0)
                            ChArea(ChNo, Jcnt) = ChArea(ChNo, 0)
                            ChVel(ChNo, Jcnt) = ChVel(ChNo, 0)
                            ChWp(ChNo, Jcnt) = ChWp(ChNo, 0)
                            ChYc(ChNo, Jcnt) = ChYc(ChNo, 0)
                            ChTopWid(ChNo, Jcnt) = ChTopWid(ChNo, 0)
                            ChEGL(ChNo, Jcnt) = ChEGL(ChNo, 0)
                            Shear(ChNo, Jcnt) = Shear(ChNo, 0)
                        Else
                            ' A failed step adds no row. The sweep then stops and keeps the rows
                            ' already computed.
                            ErrorCalcStop = False
                            ChCurrentCalc(ChNo) = True
                            NPointsCh(ChNo) = Jcnt
                            Exit For
                        End If
                    End If
                Next
                ' The Q range is taken from the first and last computed rows. Math.Max keeps the
                ' index at 1 when no row was computed, and that row then holds the cleared zero.
                ChQMin(ChNo) = ChQ(ChNo, 1)
                ChQMax(ChNo) = ChQ(ChNo, Math.Max(Jcnt, 1))
            Case 1
                ' The discharge is placed in slot 0 and the depth argument is 0, so only Q is
                ' given to ComputeChannel.
                ChQ(ChNo, 0) = ChQMax(ChNo)
                Inow = 0
                Jcnt = 1
                ComputeChannel(Inow)
                If Not ErrorCalcStop Then
                    ChCurrentCalc(ChNo) = True
                    ChCNV(ChNo, Jcnt) = ChCNV(ChNo, 0)
                    ChQ(ChNo, Jcnt) = ChQ(ChNo, 0)
                    ChDepth(ChNo, Jcnt) = ChDepth(ChNo, 0)
                    ChArea(ChNo, Jcnt) = ChArea(ChNo, 0)
                    ChVel(ChNo, Jcnt) = ChVel(ChNo, 0)
                    ChWp(ChNo, Jcnt) = ChWp(ChNo, 0)
                    ChYc(ChNo, Jcnt) = ChYc(ChNo, 0)
                    ChTopWid(ChNo, Jcnt) = ChTopWid(ChNo, 0)
                    ChEGL(ChNo, Jcnt) = ChEGL(ChNo, 0)
                    Shear(ChNo, Jcnt) = Shear(ChNo, 0)
                Else
                    ' A failure here still leaves Jcnt at 1, so NPointsCh becomes 1 while
                    ' ChCurrentCalc is False.
                    ErrorCalcStop = False
                    ChCurrentCalc(ChNo) = False
                End If
                ChQMin(ChNo) = ChQMax(ChNo)
                ChQIncr(ChNo) = 0
            Case 2
                ' Slot 0 Q is zeroed and the known depth is passed instead, so the discharge
                ' copied into row 1 comes from ComputeChannel.
                ChQ(ChNo, 0) = 0
                Inow = ChKnownD(ChNo)
                Jcnt = 1
                ComputeChannel(Inow)
                If Not ErrorCalcStop Then
                    ChCurrentCalc(ChNo) = True
                    ChCNV(ChNo, Jcnt) = ChCNV(ChNo, 0)
                    ChQ(ChNo, Jcnt) = ChQ(ChNo, 0)
                    ChDepth(ChNo, Jcnt) = ChDepth(ChNo, 0)
                    ChArea(ChNo, Jcnt) = ChArea(ChNo, 0)
                    ChVel(ChNo, Jcnt) = ChVel(ChNo, 0)
                    ChWp(ChNo, Jcnt) = ChWp(ChNo, 0)
                    ChYc(ChNo, Jcnt) = ChYc(ChNo, 0)
                    ChTopWid(ChNo, Jcnt) = ChTopWid(ChNo, 0)
                    ChEGL(ChNo, Jcnt) = ChEGL(ChNo, 0)
                    Shear(ChNo, Jcnt) = Shear(ChNo, 0)
                Else
                    ErrorCalcStop = False
                    ChCurrentCalc(ChNo) = False
                End If
                ' The Q range collapses to the single computed discharge. After a failure, row 1
                ' still holds the cleared zero.
                ChQMin(ChNo) = ChQ(ChNo, 1)
                ChQMax(ChNo) = ChQ(ChNo, 1)
                ChQIncr(ChNo) = 0
            Case 3
                Dim UserIdx As Integer = 0
                Jcnt = 0
                Inow = 0
                ' The table is walked in order from 1 to MaxUserQs. Entries at or below zero add
                ' no row, so a table of 10, 0, 25 gives rows 1 and 2 for Q 10 and 25. The first
                ' failing Q stops the walk and keeps the earlier rows.
                While UserIdx < MaxUserQs
                    Qnow = ChUserQs(UserIdx + 1, ChNo) : UserIdx += 1
                    If Qnow > 0 Then
                        ChQ(ChNo, 0) = Qnow
                        ComputeChannel(Inow)
                        If Not ErrorCalcStop Then
                            ChCurrentCalc(ChNo) = True
                            Jcnt += 1
                            ChCNV(ChNo, Jcnt) = ChCNV(ChNo, 0)
                            ChQ(ChNo, Jcnt) = ChQ(ChNo, 0)
                            ChDepth(ChNo, Jcnt) = ChDepth(ChNo, 0)
                            ChArea(ChNo, Jcnt) = ChArea(ChNo, 0)
                            ChVel(ChNo, Jcnt) = ChVel(ChNo, 0)
                            ChWp(ChNo, Jcnt) = ChWp(ChNo, 0)
                            ChYc(ChNo, Jcnt) = ChYc(ChNo, 0)
                            ChTopWid(ChNo, Jcnt) = ChTopWid(ChNo, 0)
                            ChEGL(ChNo, Jcnt) = ChEGL(ChNo, 0)
                            Shear(ChNo, Jcnt) = Shear(ChNo, 0)
                        Else
                            ErrorCalcStop = False
                            ChCurrentCalc(ChNo) = True
                            NPointsCh(ChNo) = Jcnt
                            Exit While
                        End If
                    End If
                End While
        End Select
        ' Jcnt is the final row count for every method. The cap keeps later reads inside the
        ' MaxPts range.
        NPointsCh(ChNo) = Jcnt
        If NPointsCh(ChNo) > MaxPts Then NPointsCh(ChNo) = MaxPts
        Me.Cursor = Cursors.Arrow
        UpdateChInputGrid()
        UpdateChOutputGrid()
        ' The plot starts on the first result row.
        UpdateChPlotData(1)
        PlotDirectorCh()
    End Sub

    Private Sub ChOutputGrid_SelectionChanged(sender As Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles ChOutputGrid.SelectionChanged
        ' Grid selection rows count from zero while result rows start at 1, so the bottom selected
        ' row plus one picks the result row to plot.
        Dim Row = ChOutputGrid.Selection.BottomRow + 1
        UpdateChPlotData(Row)
        PlotDirectorCh()
    End Sub

#End Region


#Region "MainTab Routines"
    Private Sub MainWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        ' Once the window has loaded, any resize returns the ribbon and the main tab to their
        ' first pages. Each plot canvas is then sized to its host grid, while the hydrology canvas
        ' copies the channel canvas size.
        If Me.IsLoaded Then Ribbon.SelectedIndex = 0 : MainTab.SelectedIndex = 0
        CanvasCh.Height = ChPlotgd.ActualHeight
        CanvasCh.Width = ChPlotgd.ActualWidth
        CanvasWr.Height = WrPlotgd.ActualHeight
        CanvasWr.Width = WrPlotgd.ActualWidth
        CanvasOr.Height = OrPlotgd.ActualHeight
        CanvasOr.Width = OrPlotgd.ActualWidth
        CanvasIn.Height = InPlotgd.ActualHeight
        CanvasIn.Width = InPlotgd.ActualWidth
        CanvasHy.Height = CanvasCh.Height
        CanvasHy.Width = CanvasCh.Width
    End Sub
#End Region

#Region "Channel Menu"

    ''' <summary>
    ''' Toggling the EGL check box redraws the channel plot.
    ''' </summary>
    Private Sub CheckEGLCh_Click(sender As Object, e As RoutedEventArgs) Handles CheckEGLCh.Click
        PlotDirectorCh()
    End Sub

    Private Sub MenuExportChGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportChGrid.Click
        ExportGrid("ChOutputGrid")
    End Sub

    Private Sub MenuCopyChGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyChGrid.Click
        ' Switches to single-cell mode, selects every row and every column except the last, copies
        ' the selection, and then restores range selection.
        ChOutputGrid.SelectionMode = C1.WPF.FlexGrid.SelectionMode.Cell
        ChOutputGrid.Select(0, 0, ChOutputGrid.Rows.Count - 1, ChOutputGrid.Columns.Count - 2, False)
        ChOutputGrid.Copy()
        ChOutputGrid.SelectionMode = C1.WPF.FlexGrid.SelectionMode.CellRange
        Msg = "Channel Output Grid has been copied to the Windows Clipboard"
        MessageBox.Show(Msg, "Copy Output Table", MessageBoxButton.OK)
    End Sub

    Private Sub MenuSaveChPlot_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveChPlot.Click
        SaveChart("Channel")
    End Sub

    Public Sub SaveChart(Chartname As String)
        ' When CheckTrial returns False, no dialog opens and nothing is written.
        If Not CheckTrial() Then Exit Sub
        Dim dlg As New Microsoft.Win32.SaveFileDialog
        dlg.Filter = "Jpeg files (*.jpg)|*.jpg|Bmp files (*.bmp)|*.bmp|Png files (*.png)|*.png"
        If dlg.ShowDialog() = True Then
            ' The image is written in the format of the file name's extension.
            Dim encoder As BitmapEncoder = New BmpBitmapEncoder()
            ' The .jpeg extension also selects JPEG. Any other extension, including .bmp, keeps
            ' the BMP encoder.
            If LCase(dlg.FileName).EndsWith(".jpg") Or LCase(dlg.FileName).EndsWith(".jpeg") Then encoder = New JpegBitmapEncoder()
            If LCase(dlg.FileName).EndsWith(".png") Then encoder = New PngBitmapEncoder()
            Select Case Chartname
                Case "Channel"
                    ' Each case renders its canvas at its current on-screen size, at 96 DPI in
                    ' premultiplied 32-bit color. It writes through a new FileStream that replaces
                    ' any existing file. An unknown chart name leaves after the dialog without
                    ' writing anything.
                    Dim bmp As New RenderTargetBitmap(CanvasCh.ActualWidth, CanvasCh.ActualHeight, 96, 96, PixelFormats.Pbgra32)
                    bmp.Render(CanvasCh)
                    Dim fs As New FileStream(dlg.FileName, FileMode.Create)
                    encoder.Frames.Add(BitmapFrame.Create(bmp))
                    encoder.Save(fs)
                    fs.Close()
                Case "Weir"
                    Dim bmp As New RenderTargetBitmap(CanvasWr.ActualWidth, CanvasWr.ActualHeight, 96, 96, PixelFormats.Pbgra32)
                    bmp.Render(CanvasWr)
                    Dim fs As New FileStream(dlg.FileName, FileMode.Create)
                    encoder.Frames.Add(BitmapFrame.Create(bmp))
                    encoder.Save(fs)
                    fs.Close()
                Case "Orifice"
                    Dim bmp As New RenderTargetBitmap(CanvasOr.ActualWidth, CanvasOr.ActualHeight, 96, 96, PixelFormats.Pbgra32)
                    bmp.Render(CanvasOr)
                    Dim fs As New FileStream(dlg.FileName, FileMode.Create)
                    encoder.Frames.Add(BitmapFrame.Create(bmp))
                    encoder.Save(fs)
                    fs.Close()
                Case "Inlet"
                    Dim bmp As New RenderTargetBitmap(CanvasIn.ActualWidth, CanvasIn.ActualHeight, 96, 96, PixelFormats.Pbgra32)
                    bmp.Render(CanvasIn)
                    Dim fs As New FileStream(dlg.FileName, FileMode.Create)
                    encoder.Frames.Add(BitmapFrame.Create(bmp))
                    encoder.Save(fs)
                    fs.Close()
                Case "Hydrology"
                    Dim bmp As New RenderTargetBitmap(CanvasHy.ActualWidth, CanvasHy.ActualHeight, 96, 96, PixelFormats.Pbgra32)
                    bmp.Render(CanvasHy)
                    Dim fs As New FileStream(dlg.FileName, FileMode.Create)
                    encoder.Frames.Add(BitmapFrame.Create(bmp))
                    encoder.Save(fs)
                    fs.Close()
                Case "Groundwater"
                    Dim bmp As New RenderTargetBitmap(CanvasGw.ActualWidth, CanvasGw.ActualHeight, 96, 96, PixelFormats.Pbgra32)
                    bmp.Render(CanvasGw)
                    Dim fs As New FileStream(dlg.FileName, FileMode.Create)
                    encoder.Frames.Add(BitmapFrame.Create(bmp))
                    encoder.Save(fs)
                    fs.Close()
                Case Else
                    Exit Sub
            End Select
        End If
    End Sub
#End Region

#Region "Export Grids"
    Public Sub ExportGrid(Gridname As String)
        If Not CheckTrial() Then Exit Sub
        ' The grid is found by name under PrimaryGrid, so Gridname must match a named element
        ' there. This lookup happens only after CheckTrial passes.
        Dim grd As C1.WPF.FlexGrid.C1FlexGrid = PrimaryGrid.FindName(Gridname)
        Dim dlg As New Microsoft.Win32.SaveFileDialog
        dlg.Filter = "Csv files (*.csv)|*.csv|Txt files (*.txt)|*.txt|Html files (*.html)|*.html"
        If dlg.ShowDialog() = True Then
            ' OpenFile creates the chosen file, and the Using block closes the stream even if Save
            ' throws.
            Using outStream As Stream = dlg.OpenFile()
                ' The format is chosen from the file extension, in any case. Any name that does
                ' not end in ".csv" or ".txt" is saved as Html.
                If dlg.SafeFileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                    grd.Save(outStream, C1.WPF.FlexGrid.FileFormat.Csv)
                ElseIf dlg.SafeFileName.EndsWith(".txt", StringComparison.OrdinalIgnoreCase) Then
                    grd.Save(outStream, C1.WPF.FlexGrid.FileFormat.Text)
                Else
                    grd.Save(outStream, C1.WPF.FlexGrid.FileFormat.Html)
                End If
            End Using
        End If
    End Sub
#End Region

#Region "Channel Definition"

    Private Sub ChStaEl_Click(sender As Object, e As RoutedEventArgs) Handles StationElevButton.Click
        ' The definition dialog is modal. After it closes, the results are marked stale and the
        ' point count is set to zero, so the channel must be run again with OK before the grids
        ' and plot hold computed rows. The input grid then has row 8, column 0 selected.
        Dim DefChl As New DefineChannel
        DefChl.ShowDialog()
        ChCurrentCalc(ChNo) = False
        NPointsCh(ChNo) = 0
        UpdateChInputGrid()
        UpdateChOutputGrid()
        PlotDirectorCh()
        ChInputGrid.Select(8, 0, False)
    End Sub

#End Region

End Class
