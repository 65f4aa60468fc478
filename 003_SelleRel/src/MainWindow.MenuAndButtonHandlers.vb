' Handles the main window's menu and button clicks. These cover pasting one channel's inputs into
' another, exporting output grids and plot canvases to files, opening the station-elevation,
' user-flow, IDF, help and report dialogs, and copying output grids to the clipboard. Handlers
' that change inputs follow one order. They clear the channel's or culvert's calculated flag, zero
' its point count, refresh the input and output grids, and then redraw through the plot director.
' State is shared through arrays indexed by ChannelNumber or CulvNo and through flags such as
' INeedSaved and the Report fields.
Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports C1.WPF.FlexGrid
Imports Microsoft.Win32

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Pasting needs a source from the earlier copy in the range 1 to Max that differs from the
    ''' current channel. After a paste CopyChNo is reset to 0, which fails the first test, so a
    ''' second paste does nothing until another copy is made.
    ''' </summary>
    Private Sub MenuPasteChList_Click(sender As Object, e As RoutedEventArgs) Handles MenuPasteChList.Click
        If CopyChNo >= 1 And CopyChNo <= Max And CopyChNo <> ChannelNumber Then

            ChannelId(ChannelNumber) = ChannelId(CopyChNo)
            ChType(ChannelNumber) = ChType(CopyChNo)
            ChBWidth(ChannelNumber) = ChBWidth(CopyChNo)
            SideSlopeL(ChannelNumber) = SideSlopeL(CopyChNo)
            SideSlopeR(ChannelNumber) = SideSlopeR(CopyChNo)
            ChDepthDia(ChannelNumber) = ChDepthDia(CopyChNo)
            ChSlinv(ChannelNumber) = ChSlinv(CopyChNo)
            ChannelManningN(ChannelNumber) = ChannelManningN(CopyChNo)
            ChMethod(ChannelNumber) = ChMethod(CopyChNo)
            ChQMin(ChannelNumber) = ChQMin(CopyChNo)
            ChQMax(ChannelNumber) = ChQMax(CopyChNo)
            ChQIncr(ChannelNumber) = ChQIncr(CopyChNo)
            DAreaCh(ChannelNumber) = DAreaCh(CopyChNo)
            ChannelRunoffCoefficient(ChannelNumber) = ChannelRunoffCoefficient(CopyChNo)
            ChannelTimeOfConcentration(ChannelNumber) = ChannelTimeOfConcentration(CopyChNo)
            ChKnownD(ChannelNumber) = ChKnownD(CopyChNo)
            ' User flows are stored from index 1, but station-elevation points start at index 0.
            ' Both columns of each point (second index 0 and 1) are copied along with that point's
            ' own Manning value.
            For ItemIndex = 1 To MaxUserQs
                ChUserQsID(ItemIndex, ChannelNumber) = ChUserQsID(ItemIndex, CopyChNo)
                ChUserQs(ItemIndex, ChannelNumber) = ChUserQs(ItemIndex, CopyChNo)
            Next
            For ItemIndex = 0 To MaxUserPts
                StationElevation(ItemIndex, 0, ChannelNumber) = StationElevation(ItemIndex, 0, CopyChNo)
                StationElevation(ItemIndex, 1, ChannelNumber) = StationElevation(ItemIndex, 1, CopyChNo)
                ChannelUserManningN(ItemIndex, ChannelNumber) = ChannelUserManningN(ItemIndex, CopyChNo)
            Next
            ChInvEl(ChannelNumber) = ChInvEl(CopyChNo)

            ' Computed results are cleared rather than copied, so the target shows no stale
            ' output. With NPointsCh at 0 and ChCurrentCalc False, the channel reads as
            ' uncalculated until it is run again.
            ChCurrentCalc(ChannelNumber) = False
            NPointsCh(ChannelNumber) = 0
            For ItemIndex = 0 To MaxPts
                ChannelFlowTable(ChannelNumber, ItemIndex) = 0
                ChDepth(ChannelNumber, ItemIndex) = 0
                ChArea(ChannelNumber, ItemIndex) = 0
                ChannelVelocityTable(ChannelNumber, ItemIndex) = 0
                ChannelWettedPerimeterTable(ChannelNumber, ItemIndex) = 0
                ChannelCriticalDepthTable(ChannelNumber, ItemIndex) = 0
                ChTopWid(ChannelNumber, ItemIndex) = 0
                ChannelEglTable(ChannelNumber, ItemIndex) = 0
                ChannelCompositeNTable(ChannelNumber, ItemIndex) = 0
            Next

            UpdateChInputGrid()
            UpdateChOutputGrid()
            UpdateChList()
            PlotDirectorCh()
            ' The menu is disabled and the source is forgotten, so each copy supports a single
            ' paste.
            MenuPasteChList.IsEnabled = False
            CopyChNo = 0
            INeedSaved = True
        End If
    End Sub

    ''' <summary>
    ''' The grid's rows are 0-based, and one is added before passing the bottom row on. Selecting
    ''' the first output row (0) passes 1, and the plot is then redrawn for that row.
    ''' </summary>
    Private Sub ChOutputGrid_SelectionChanged(ByVal sender As Object, ByVal e As CellRangeEventArgs) Handles ChOutputGrid.SelectionChanged
        Dim RowIndex As Integer
        RowIndex = ChOutputGrid.Selection.BottomRow + 1
        UpdateChPlotData(RowIndex)
        PlotDirectorCh()
    End Sub

    ''' <summary>
    ''' After loading, any resize returns the ribbon and the main tab to their first pages. Both
    ''' canvases are then sized from CulvPlotgd, so the channel canvas follows the culvert plot
    ''' area's size.
    ''' </summary>
    Private Sub MainWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged

        If Me.IsLoaded Then
            Ribbon.SelectedIndex = 0
            MainTab.SelectedIndex = 0
        End If

        CanvasCu.Height = CulvPlotgd.ActualHeight
        CanvasCu.Width = CulvPlotgd.ActualWidth
        CanvasCh.Height = CulvPlotgd.ActualHeight
        CanvasCh.Width = CulvPlotgd.ActualWidth
    End Sub

    Private Sub CheckEGLCh_Click(sender As Object, e As RoutedEventArgs) Handles CheckEGLCh.Click
        PlotDirectorCh()
    End Sub

    Private Sub CheckChCulv_Click(sender As Object, e As RoutedEventArgs) Handles CheckChCulv.Click
        PlotDirectorCulv()
    End Sub

    ''' <summary>
    ''' The station-elevation dialog is modal, and the results are invalidated whenever it closes,
    ''' whatever the user did in it. Row 8, column 0 of the input grid is then selected.
    ''' </summary>
    Private Sub ChStaEl_Click(sender As Object, e As RoutedEventArgs) Handles ChStaEl.Click
        Dim DefineChDialog As New DefineChannel
        DefineChDialog.ShowDialog()
        ChCurrentCalc(ChannelNumber) = False
        NPointsCh(ChannelNumber) = 0
        UpdateChInputGrid()
        UpdateChOutputGrid()
        PlotDirectorCh()
        ChInputGrid.Select(8, 0, False)
    End Sub

    ''' <summary>
    ''' Looks the grid up by name under PrimaryGrid, so the names passed in must match grid names
    ''' declared in the window.
    ''' </summary>
    Sub ExportGrid(Gridname As String)
        Dim FlexGridName As C1FlexGrid = PrimaryGrid.FindName(Gridname)
        ' configure save file dialog box
        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.Filter =
        "Csv files (*.csv)|*.csv|Txt files (*.txt)|*.txt|Html files (*.html)|*.html"
        ' ShowDialog returns a nullable Boolean, and the test below is true only for an explicit
        ' OK. Cancel or Nothing writes nothing.
        Dim result? As Boolean = dlg.ShowDialog()
        ' save the file
        If result = True Then
            ' The Using block closes the stream the dialog opened, even if saving throws.
            Using writeto As Object = dlg.OpenFile()
                ' The format follows the file name's ending, in any case. Any name not ending in
                ' ".csv" or ".txt" is written as HTML.
                If dlg.SafeFileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                    FlexGridName.Save(writeto, FileFormat.Csv)
                ElseIf dlg.SafeFileName.EndsWith(".txt", StringComparison.OrdinalIgnoreCase) Then
                    FlexGridName.Save(writeto, FileFormat.Text)
                Else
                    FlexGridName.Save(writeto, FileFormat.Html)
                End If
            End Using
        End If
    End Sub

    Private Sub MenuExportCulvGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportCulvGrid.Click
        ExportGrid("CulvOutputGrid")
    End Sub
    Private Sub MenuExportChGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportChGrid.Click
        ExportGrid("ChOutputGrid")
    End Sub

    ''' <summary>
    ''' The save dialog opens before the chart kind is checked, so Cancel simply leaves both
    ''' branches without writing.
    ''' </summary>
    Sub SaveChart(Chartname As String)
        ' configure save file dialog box
        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.Filter =
        "Jpeg files (*.jpg)|*.jpg|Bmp files (*.bmp)|*.bmp|Png files (*.png)|*.png"
        Dim result? As Boolean = dlg.ShowDialog()
        Select Case Chartname
            Case "Culvert"
                ' save the file
                If result = True Then
                    ' The canvas is rendered at 96 dpi, using its layout size converted to whole
                    ' pixels. CType rounds, so a 640.4-wide canvas gives a 640-pixel image.
                    Dim rtb As RenderTargetBitmap = New RenderTargetBitmap(CType(CanvasCu.ActualWidth, Integer), CType(CanvasCu.ActualHeight, Integer), 96, 96, PixelFormats.Pbgra32)
                    rtb.Render(CanvasCu)

                    ' Create a file stream for saving image
                    Dim stream As New FileStream(dlg.FileName, FileMode.Create)
                    ' BMP is the default encoder. Only a lower-cased ".jpg" or ".png" ending
                    ' replaces it, so ".bmp", ".jpeg" or any other ending is written as BMP.
                    Dim encoder As BitmapEncoder = New BmpBitmapEncoder()
                    If LCase(dlg.FileName).EndsWith(".jpg") Then encoder = New JpegBitmapEncoder()
                    If LCase(dlg.FileName).EndsWith(".png") Then encoder = New PngBitmapEncoder()

                    ' Push the rendered bitmap to it
                    encoder.Frames.Add(BitmapFrame.Create(rtb))
                    encoder.Save(stream)
                    stream.Close()
                End If
            Case "Channel"
                ' save the file
                If result = True Then
                    ' Works the same as the culvert branch, but renders CanvasCh.
                    Dim rtb As RenderTargetBitmap = New RenderTargetBitmap(CType(CanvasCh.ActualWidth, Integer), CType(CanvasCh.ActualHeight, Integer), 96, 96, PixelFormats.Pbgra32)
                    rtb.Render(CanvasCh)
                    ' Create a file stream for saving image
                    Dim stream As New FileStream(dlg.FileName, FileMode.Create)
                    Dim encoder As BitmapEncoder = New BmpBitmapEncoder()
                    If LCase(dlg.FileName).EndsWith(".jpg") Then encoder = New JpegBitmapEncoder()
                    If LCase(dlg.FileName).EndsWith(".png") Then encoder = New PngBitmapEncoder()

                    ' Push the rendered bitmap to it
                    encoder.Frames.Add(BitmapFrame.Create(rtb))
                    encoder.Save(stream)
                    stream.Close()
                End If
        End Select
    End Sub

    Private Sub MenuSaveCulvPlot_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveCulvPlot.Click
        SaveChart("Culvert")
    End Sub

    Private Sub MenuSaveChPlot_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveChPlot.Click
        SaveChart("Channel")
    End Sub

    ''' <summary>
    ''' The UserDefQs dialog serves both culvert and channel flows. The origin string is set before
    ''' the dialog opens.
    ''' </summary>
    Private Sub CulvUserDefQ_Click(sender As Object, e As RoutedEventArgs) Handles CulvUserDefQ.Click
        UserDefQOrigin = "Culvert"

        Dim DefineCulvDialog As New UserDefQs
        DefineCulvDialog.ShowDialog()

        ' The culvert's results are invalidated and the file is marked as needing a save, whether
        ' or not the dialog changed anything. Row 22 of the input grid is selected afterwards.
        CuCurrentCalc(CulvNo) = False
        INeedSaved = True
        NPoints(CulvNo) = 0
        UpdateCulvInputGrid()
        UpdateCulvOutputGrid()
        PlotDirectorCulv()
        CulvInputGrid.Select(22, 0, False)
    End Sub

    Private Sub CheckHGLCulv_Click(sender As Object, e As RoutedEventArgs) Handles CheckHGLCulv.Click
        PlotDirectorCulv()
    End Sub

    Private Sub CheckCDLCulv_Click(sender As Object, e As RoutedEventArgs) Handles CheckCDLCulv.Click
        PlotDirectorCulv()
    End Sub

    Private Sub ChUserDefQ_Click(sender As Object, e As RoutedEventArgs) Handles ChUserDefQ.Click
        ' Same sequence as the culvert version, applied to the current channel, except that no
        ' input grid row is selected afterwards.
        UserDefQOrigin = "Channel"

        Dim DefineCChDialog As New UserDefQs
        DefineCChDialog.ShowDialog()

        ChCurrentCalc(ChannelNumber) = False
        INeedSaved = True
        NPointsCh(ChannelNumber) = 0
        UpdateChInputGrid()
        UpdateChOutputGrid()
        PlotDirectorCh()
    End Sub

    ''' <summary>
    ''' The IDF dialog opens the same way from the channel and culvert pages, and its result is not
    ''' read here.
    ''' </summary>
    Private Sub btnPrecipCh_Click(sender As Object, e As RoutedEventArgs) Handles btnPrecipCh.Click
        Dim IDFDialog As New WindowIDF
        IDFDialog.ShowDialog()
    End Sub

    Private Sub btnPrecipCulv_Click(sender As Object, e As RoutedEventArgs) Handles btnPrecipCulv.Click
        Dim IDFDialog As New WindowIDF
        IDFDialog.ShowDialog()
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As RoutedEventArgs) Handles btnHelp.Click
        GetHelp()
    End Sub

    Private Sub btnHelpCh_Click(sender As Object, e As RoutedEventArgs) Handles btnHelpCh.Click
        GetHelp()
    End Sub

    Private Sub btnReportCulv_Click(sender As Object, e As RoutedEventArgs) Handles btnReportCulv.Click
        'Create culvert image
        CulvertImage = New Image
        ' Captures the culvert plot as it is currently drawn and stores it in CulvertImage at the
        ' canvas's size, before the report window opens.
        Dim rtb As RenderTargetBitmap = New RenderTargetBitmap(CType(CanvasCu.ActualWidth, Integer), CType(CanvasCu.ActualHeight, Integer), 96, 96, PixelFormats.Pbgra32)
        rtb.Render(CanvasCu)
        CulvertImage.Height = CanvasCu.ActualHeight
        CulvertImage.Width = CanvasCu.ActualWidth
        CulvertImage.Source = rtb

        ' The apron and scour flags are set only when their radio buttons are checked. All three
        ' flags are cleared after the modal report closes, so a later report does not inherit
        ' them.
        Report.Culvert = True
        If RadButCulvApron.IsChecked Then
            Report.ApronReport = True
        End If
        If RadButCulvScour.IsChecked Then
            Report.ScourReport = True
        End If

        Dim CalcReport As New ReportWindow
        CalcReport.ShowDialog()
        Report.Culvert = False
        Report.ApronReport = False
        Report.ScourReport = False

    End Sub

    Private Sub btnReportCh_Click(sender As Object, e As RoutedEventArgs) Handles btnReportCh.Click
        'Create channel image
        ChannelImage = New Image
        Dim rtb As RenderTargetBitmap = New RenderTargetBitmap(CType(CanvasCh.ActualWidth, Integer), CType(CanvasCh.ActualHeight, Integer), 96, 96, PixelFormats.Pbgra32)
        rtb.Render(CanvasCh)
        ChannelImage.Height = CanvasCh.ActualHeight
        ChannelImage.Width = CanvasCh.ActualWidth
        ChannelImage.Source = rtb

        ' Report.Channel stays True only while the modal report window is open.
        Report.Channel = True

        Dim CalcReport As New ReportWindow
        CalcReport.ShowDialog()
        Report.Channel = False

    End Sub


    Private Sub MenuCopyCulvGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyCulvGrid.Click
        ' The grid switches to Cell mode for the copy and goes back to CellRange afterwards. The
        ' selection runs from row 0 to the last row, and from column 0 to Columns.Count - 2, which
        ' leaves out the last column. With 6 columns, columns 0 to 4 are copied.
        CulvOutputGrid.SelectionMode = SelectionMode.Cell
        CulvOutputGrid.Select(0, 0, CulvOutputGrid.Rows.Count - 1, CulvOutputGrid.Columns.Count - 2, False)
        CulvOutputGrid.Copy()
        CulvOutputGrid.SelectionMode = SelectionMode.CellRange
    End Sub

    Private Sub MenuCopyChGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyChGrid.Click
        ' Same copy procedure as the culvert grid, applied to the channel output grid.
        ChOutputGrid.SelectionMode = SelectionMode.Cell
        ChOutputGrid.Select(0, 0, ChOutputGrid.Rows.Count - 1, ChOutputGrid.Columns.Count - 2, False)
        ChOutputGrid.Copy()
        ChOutputGrid.SelectionMode = SelectionMode.CellRange
    End Sub
End Class
