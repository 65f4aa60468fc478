' Draws a fixed schematic of a weir rating curve on CanvasWr, captures the channel or weir canvas
' as an image for a modal report window, responds to the project settings dialog, and builds the
' weir input grid. PlotWrRatingDiagram and DrawLineArrow share the sData string: line commands and
' arrowhead triangles are appended to it in turn, and the result is parsed into one Path only
' after the last arrowhead is added. The settings handlers compare GoMetric before and after the
' dialog. A change of unit system clears the stored file paths and restarts the project; otherwise
' the existing grids are refreshed. SetupWeirInputGrid rebuilds rows, captions and combo boxes,
' then hands off to UpdateWrInputGrid.
Imports C1.WPF.FlexGrid
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports C1.WPF
Imports C1.WPF.C1Chart
Imports System
Imports System.Math
Imports System.IO
Imports System.Windows.FrameworkElement
Imports System.Windows.Media.TransformGroup
Imports System.Windows.Window
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Builds the diagram from fixed positions only: two arrowed axes, the Depth and Flow labels,
    ''' one Bezier curve and a title. No weir data is read, so every call produces the same picture.
    ''' </summary>
    Private Sub PlotWrRatingDiagram()

        Dim P As System.Windows.Controls.Label
        Dim Dims As Size
        Dim Ht As Double = 12
        Dim Ptth As New System.Windows.Shapes.Path

        ' Clearing first keeps repeated calls from stacking duplicate shapes on the canvas.
        CanvasWr.Children.Clear()

        ' All coordinates passed to XCanvasWr and YCanvasWr below fall within these extents: x
        ' from 9 to 90, y from 2 to 60.
        yMax = 65
        yMin = 0
        xMax = 100
        xMin = 0

        'axes
        Ptth = New System.Windows.Shapes.Path
        sData = ""
        Ptth.Stroke = System.Windows.Media.Brushes.DimGray
        Ptth.StrokeThickness = 3

        ' Vertical axis, from y 60 to y 13. Its arrowhead goes at y 60, because DrawLineArrow puts
        ' the tip at the first coordinate pair it is given.
        SpanStartX = XCanvasWr(10) : SpanStartY = YCanvasWr(60)
        SpanEndX = SpanStartX : SpanEndY = YCanvasWr(13)

        ' Invariant culture keeps the decimal separator a dot. Under a comma-decimal culture,
        ' "1,5" would be read by Geometry.Parse as two separate numbers.
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' The arrowhead is appended to the same sData, so it becomes part of the axis Path and
        ' uses the same stroke.
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        ' Horizontal axis at y 15, from x 9 to x 90. It starts one unit left of the vertical axis,
        ' and the vertical axis runs two units past it. The end point is passed first, so the tip
        ' lands at x 90.
        SpanStartX = XCanvasWr(9) : SpanStartY = YCanvasWr(15)
        SpanEndX = XCanvasWr(90) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        ' Parsing happens only after both arrowheads have been appended; a call to DrawLineArrow
        ' after this point would not show.
        Ptth.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(Ptth)

        'annotation
        P = New System.Windows.Controls.Label
        P.Content = "Depth"
        P.Foreground = System.Windows.Media.Brushes.DimGray
        P.FontFamily = New System.Windows.Media.FontFamily("Arial")
        P.FontSize = 14
        ' An unplaced label has no size yet. Measuring with unlimited space fills DesiredSize,
        ' which the offsets below use to align the text.
        P.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dims = P.DesiredSize
        SpanStartX = XCanvasWr(9) : SpanStartY = YCanvasWr(60)
        ' The label's right edge sits at x 9 and it is centred vertically on y 60, beside the tip
        ' of the depth axis.
        Canvas.SetLeft(P, SpanStartX - 1 * Dims.Width)
        Canvas.SetTop(P, SpanStartY - 0.5 * Dims.Height)
        CanvasWr.Children.Add(P)

        'annotation
        P = New System.Windows.Controls.Label
        P.Content = "Flow"
        P.Foreground = System.Windows.Media.Brushes.DimGray
        P.FontFamily = New System.Windows.Media.FontFamily("Arial")
        P.FontSize = 14
        P.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dims = P.DesiredSize
        SpanStartX = XCanvasWr(90) : SpanStartY = YCanvasWr(14)
        ' Centred horizontally on x 90, with its top edge at y 14, just under the flow-axis tip.
        Canvas.SetLeft(P, SpanStartX - 0.5 * Dims.Width)
        Canvas.SetTop(P, SpanStartY - 0 * Dims.Height)
        CanvasWr.Children.Add(P)

        'rating curve
        Ptth = New System.Windows.Shapes.Path
        sData = ""
        Ptth.Stroke = HGLBrush
        Ptth.StrokeThickness = 3
        SpanStartX = XCanvasWr(11) : SpanStartY = YCanvasWr(16)
        SpanEndX = XCanvasWr(80) : SpanEndY = YCanvasWr(53)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        ' Single variables take the Double results of XCanvasWr and YCanvasWr through implicit
        ' narrowing.
        Dim Cx1, Cy1, Cx2, Cy2 As Single
        Cx1 = XCanvasWr(50) : Cy1 = SpanEndY
        Cx2 = XCanvasWr(45) : Cy2 = YCanvasWr(50)
        ' The C command lists control point 1, control point 2, then the end point. The first
        ' control point shares the end's y (53), which flattens the curve as it approaches (80,
        ' 53).
        sData = sData & " C " & Convert.ToString(Cx1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Cy1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Cx2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Cy2, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        Ptth.Data = Geometry.Parse(sData)
        CanvasWr.Children.Add(Ptth)

        'annotation
        P = New System.Windows.Controls.Label
        P.Content = "Weir Rating Curve"
        P.Foreground = System.Windows.Media.Brushes.DimGray
        P.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        P.FontSize = 24
        P.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dims = P.DesiredSize
        ' Centred on x 50, with the label's bottom edge at y 2.
        SpanStartX = XCanvasWr(50) : SpanStartY = YCanvasWr(2)
        Canvas.SetLeft(P, SpanStartX - 0.5 * Dims.Width)
        Canvas.SetTop(P, SpanStartY - 1 * Dims.Height)
        CanvasWr.Children.Add(P)

    End Sub

    ''' <summary>
    ''' Appends a closed triangular arrowhead to sData, with its tip at (DnXcrd, DnYcrd), pointing
    ''' along the direction from the Up point to the Dn point. Example: Up (0,0), Dn (10,0) gives
    ''' angle 0. The wings sit at ±45°, at 10−5·cos45° ≈ 6.46 and y ∓3.54, so the head is 90° wide
    ''' with 5-unit sides.
    ''' </summary>
    Private Sub DrawLineArrow(DnXcrd As Single, UpXcrd As Single, DnYcrd As Single, UpYcrd As Single)

        Dim Size, Delx, Dely As Single
        Dim Aang, Rad1, Rad2 As Double
        Dim Y1l, Y1r, X1l, X1r As Single
        Size = 5
        Delx = DnXcrd - UpXcrd
        Dely = DnYcrd - UpYcrd
        ' Atan only covers −90° to 90°. Adding π when Delx is negative gives the full-circle
        ' direction that Atan2 would give.
        If Delx <> 0 Then
            Aang = Math.Atan(Dely / Delx)
            If Delx < 0 Then
                Aang = Aang + Math.PI
            End If
        Else
            ' A vertical segment is handled directly to avoid dividing by zero. A zero-length
            ' segment falls to 0.5π.
            If Dely < 0 Then
                Aang = 1.5 * Math.PI
            Else
                Aang = 0.5 * Math.PI
            End If
        End If
        ' Keeps the angle between 0 and 2π.
        If Aang < 0 Then
            Aang = Aang + 2 * Math.PI
        End If
        Rad1 = Aang + 0.25 * Math.PI
        Rad2 = Aang - 0.25 * Math.PI
        ' Subtracting moves back from the tip, against the direction of travel, so the wings trail
        ' behind the point.
        Y1l = DnYcrd - Size * Math.Sin(Rad1)
        Y1r = DnYcrd - Size * Math.Sin(Rad2)
        X1l = DnXcrd - Size * Math.Cos(Rad1)
        X1r = DnXcrd - Size * Math.Cos(Rad2)
        sData = sData & " M " & Convert.ToString(X1l, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1l, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(DnXcrd, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnYcrd, CultureInfo.InvariantCulture)
        ' Z closes the triangle. Because the Path has only a Stroke and no Fill, the head is drawn
        ' as an outline.
        sData = sData & " L " & Convert.ToString(X1r, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1r, CultureInfo.InvariantCulture) & " Z"

    End Sub

    ''' <summary>
    ''' Does nothing until the current channel has a nonzero type. Otherwise it snapshots CanvasCh
    ''' into ChannelImage and opens the report viewer.
    ''' </summary>
    Private Sub btnReportCh_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If ChType(ChNo) = 0 Then Exit Sub
        ChannelImage = New Image
        ' At 96 DPI, one pixel equals one device-independent unit, so the bitmap matches the
        ' canvas's on-screen size.
        Dim RenderTargetBitmap As New RenderTargetBitmap(CanvasCh.ActualWidth, CanvasCh.ActualHeight, 96, 96, Windows.Media.PixelFormats.Pbgra32)
        RenderTargetBitmap.Render(CanvasCh)
        ChannelImage.Height = CanvasCh.ActualHeight
        ChannelImage.Width = CanvasCh.ActualWidth
        ChannelImage.Source = RenderTargetBitmap
        ' ShowDialog blocks, so Report.Channel is true only while the report window is open and is
        ' reset when it closes.
        Report.Channel = True
        Dim ReportWindow = New ReportViewerWindow
        ReportWindow.ShowDialog()
        Report.Channel = False
    End Sub

    ''' <summary>
    ''' Same sequence as the channel report, using CanvasWr, WeirImage and the Report.Weir flag. It
    ''' is skipped when the current weir's type is 0.
    ''' </summary>
    Private Sub btnReportWr_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If WrType(WrNo) = 0 Then Exit Sub
        WeirImage = New Image
        Dim RenderTargetBitmap As New RenderTargetBitmap(CanvasWr.ActualWidth, CanvasWr.ActualHeight, 96, 96, Windows.Media.PixelFormats.Pbgra32)
        RenderTargetBitmap.Render(CanvasWr)
        WeirImage.Height = CanvasWr.ActualHeight
        WeirImage.Width = CanvasWr.ActualWidth
        WeirImage.Source = RenderTargetBitmap
        Report.Weir = True
        Dim ReportWindow = New ReportViewerWindow
        ReportWindow.ShowDialog()
        Report.Weir = False
    End Sub

    ''' <summary>
    ''' GoMetric is saved before the modal dialog so that a change to the unit system can be
    ''' detected once the dialog closes.
    ''' </summary>
    Private Sub btnSettingsCh_Click(sender As Object, e As RoutedEventArgs)
        Dim Metric As Boolean
        Metric = GoMetric
        Dim ProjectSettings As New ProjectSettings
        ProjectSettings.ShowDialog()
        If GoMetric <> Metric Then
            ' On a unit change, the stored IDF and precipitation paths are blanked in both
            ' My.Settings and the working fields before NewProject runs.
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
            ' With units unchanged, only the channel grid and window title are refreshed, so unit
            ' labels and any other setting changes appear.
            UpdateChInputGrid()
            SetWindowTitle()
        End If
    End Sub

    Private Sub btnSettingsWr_Click(sender As Object, e As RoutedEventArgs)
        Dim Metric As Boolean
        Metric = GoMetric
        Dim ProjectSettings As New ProjectSettings
        ProjectSettings.ShowDialog()
        If GoMetric <> Metric Then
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
            ' For every weir from 1 to Max, the point count is set to zero and the calculated flag
            ' to false before the grids and plot are redrawn. Index 0 is not touched. SharedIndex
            ' is a shared field, so its previous value is overwritten.
            For SharedIndex = 1 To Max
                NPointsWr(SharedIndex) = 0
                WrCurrentCalc(SharedIndex) = False
            Next
            UpdateWrInputGrid()
            UpdateWrOutputGrid()
            PlotDirectorWr()
            SetWindowTitle()
        End If

    End Sub

    Public Sub SetupWeirInputGrid()

        ' WrNo is raised to at least 1 so that the column header and the data that follows refer
        ' to a valid weir.
        If WrNo <= 0 Then
            WrNo = 1
        End If
        Dim RowPanel As GridPanel = WrInputGrid.RowHeaders
        RowPanel.Columns(0).Width = New System.Windows.GridLength(140)
        RowPanel.Columns(0).HorizontalAlignment = System.Windows.HorizontalAlignment.Right
        WrInputGrid.Columns(0).Width = New System.Windows.GridLength(180)
        WrInputGrid.Columns(0).HorizontalAlignment = System.Windows.HorizontalAlignment.Left
        WrInputGrid.Marquee.StrokeThickness = 1

        'Text for column header
        Dim ColPanel As GridPanel = WrInputGrid.ColumnHeaders
        ColPanel.Rows(0).Height = 25.0
        ColPanel.Rows(0).HorizontalAlignment = System.Windows.HorizontalAlignment.Center
        ColPanel.Rows(0).FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        ColPanel(0, 0) = Format(WrNo, "#0")

        'Text for upper left corner
        WrInputGrid.TopLeftCells(0, 0) = "Weir Number "
        WrInputGrid.TopLeftCells.Columns(0).HeaderHorizontalAlignment = System.Windows.HorizontalAlignment.Right
        WrInputGrid.TopLeftCells.Columns(0).HeaderFontFamily = New System.Windows.Media.FontFamily("Arial Bold")

        ' Rows are cleared first so that calling setup again rebuilds the 14 rows instead of
        ' adding to them.
        WrInputGrid.Rows.Clear()
        WrInputGrid.Visibility = Visibility.Visible
        WrInputGrid.CellFactory = New MyCellFactory()
        ' Layout by index: 0 is Name; group rows 1, 9 and 12 are section captions; 2 to 8 are weir
        ' geometry; 10 and 11 are discharge settings; 13 is tailwater. The row header text and
        ' combo boxes below depend on this order.
        WrInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
        WrInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow())
        WrInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
        WrInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
        WrInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
        WrInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
        WrInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
        WrInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
        WrInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
        WrInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow())
        WrInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
        WrInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
        WrInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow())
        WrInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())

        With WrInputGrid
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Left
            .Columns(0).IsReadOnly = False
            .RowHeaders(0, 0) = "Name "
            .RowHeaders(2, 0) = "Weir Type "
            .RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") "
            .RowHeaders(4, 0) = "Side Slope, z:1 "
            .RowHeaders(5, 0) = "Total Depth (" & UnitFeet & ") "
            .RowHeaders(6, 0) = "Crest Elevation (" & UnitFeet & ") "
            .RowHeaders(7, 0) = "Upper Weir Depth (" & UnitFeet & ") "
            .RowHeaders(8, 0) = "Weir Coefficient, Cw "
            .RowHeaders(10, 0) = "Discharge Method "
            .RowHeaders(11, 0) = "No. Increments "
            .RowHeaders(13, 0) = "Tailwater Elev (" & UnitFeet & ") "
        End With

        ' The group rows hold the section captions and are made read-only so the captions cannot
        ' be edited.
        WrInputGrid(1, 0) = "Weir"
        WrInputGrid.Rows(1).IsReadOnly = True
        WrInputGrid(9, 0) = "Discharge"
        WrInputGrid.Rows(9).IsReadOnly = True
        WrInputGrid(12, 0) = "Tailwater"
        WrInputGrid.Rows(12).IsReadOnly = True

        '''''''''''Shape combobox requires special treatment.  ''''''''''
        WrShapecmb = New System.Windows.Controls.ComboBox
        WrShapecmb.Margin = New Thickness(-2, 1.5, -2, 1.5)
        WrShapecmb.Padding = New Thickness(5, 2, 0, 0)
        WrShapecmb.IsTabStop = False
        WrShapecmb.Background = WrInputGrid.Background
        ' Item 0 is a placeholder prompt and is the initial selection. The weir shapes occupy
        ' indexes 1 to 5.
        WrShapecmb.Items.Add("Show choices...")
        WrShapecmb.Items.Add("Rectangular-Sharp")
        WrShapecmb.Items.Add("Rectangular-Broad")
        WrShapecmb.Items.Add("Trapezoidal")
        WrShapecmb.Items.Add("V-notch")
        WrShapecmb.Items.Add("Compound")
        WrShapecmb.SelectedIndex = 0
        WrInputGrid(2, 0) = WrShapecmb
        WrInputGrid.Rows(2).IsReadOnly = True

        WrMethodcmb = New System.Windows.Controls.ComboBox
        WrMethodcmb.Margin = New Thickness(-2, 1.5, -2, 1.5)
        WrMethodcmb.Padding = New Thickness(5, 2, 0, 0)
        WrMethodcmb.IsTabStop = False
        WrMethodcmb.Background = WrInputGrid.Background
        ' The discharge method items occupy indexes 0 to 3. The first, Q vs Depth, is the initial
        ' selection.
        WrMethodcmb.Items.Add("Q vs Depth")
        WrMethodcmb.Items.Add("Known Q")
        WrMethodcmb.Items.Add("Known Depth")
        WrMethodcmb.Items.Add("User-defined")
        WrMethodcmb.SelectedIndex = 0
        WrInputGrid(10, 0) = WrMethodcmb
        WrInputGrid.Rows(10).IsReadOnly = True

        '--------------Need this code to resolve problem of Cell Combobox
        '                   selection bug. This works fine.
        WrInputGrid.Columns(WrInputGrid.Columns.Count - 1).MinWidth = 1
        WrInputGrid.Columns(WrInputGrid.Columns.Count - 1).Width = New System.Windows.GridLength(1, GridUnitType.Star)
        '-----------------------------------------------------------

        UpdateWrInputGrid()
        ' UpdateWrInputGrid is called only after all rows and both combo boxes are in place. The
        ' cursor then starts on the Name cell.
        WrInputGrid.Select(0, 0, False)

    End Sub

End Class
