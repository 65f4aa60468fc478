Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes

''' <summary>
''' Background maps of the model and plan views: DXF and LandXML line work, and raster images.
''' </summary>
Partial Public Class MainWindow
    Inherits Window

#Region "Background Maps"

    ''' <summary>
    ''' BackX and BackY send a world coordinate through the plan-view transform (XCanvasPl,
    ''' YCanvasPl) or the model-view transform (XCanvas, YCanvas), so both draw routines can share
    ''' one loop for either canvas.
    ''' </summary>
    Private Function BackX(X As Double, OnPlan As Boolean) As Double
        If OnPlan Then Return XCanvasPl(X)
        Return XCanvas(X)
    End Function

    Private Function BackY(Y As Double, OnPlan As Boolean) As Double
        If OnPlan Then Return YCanvasPl(Y)
        Return YCanvas(Y)
    End Function

    ''' <summary>
    ''' Draws the DXF background's lines and arcs on the model view (Canvas1) or the plan view.
    ''' </summary>
    Private Sub DrawDXFBack(Cnv As Canvas, OnPlan As Boolean)
        Dim sg As New StreamGeometry
        ' Scl is canvas units per world unit along x. For example, a 1000 wide canvas over an x
        ' span of 500 gives 2. Arc radii are multiplied by it because ArcTo takes its radius size
        ' in canvas units.
        Dim Scl As Double = If(OnPlan, CanvasPl.Width / (xMaxP - xMinP), Canvas1.Width / (xMax - xMin))
        ' Every element goes into one StreamGeometry as an open, unfilled figure, so the whole
        ' background becomes a single Path rather than one shape per element.
        Using ctx = sg.Open
            ' DXFL rows 0 and 1 hold the start x and y, and rows 2 and 3 the end x and y. Columns
            ' start at 1, so after ClearBackground (upper bound 0, count 0) the loop draws
            ' nothing.
            For K As Integer = 1 To DXFLineCount
                ctx.BeginFigure(New Point(BackX(DXFL(0, K), OnPlan), BackY(DXFL(1, K), OnPlan)), False, False)
                ctx.LineTo(New Point(BackX(DXFL(2, K), OnPlan), BackY(DXFL(3, K), OnPlan)), True, False)
            Next
            For K As Integer = 1 To DXFArcCount
                Dim R As Double = DXFA(2, K)
                ' DXFA rows 0 and 1 hold the centre, row 2 the radius, and rows 3 and 4 the start
                ' and end angles in degrees.
                Dim A0 As Double = DXFA(3, K) * Math.PI / 180, A9 As Double = DXFA(4, K) * Math.PI / 180
                Dim Sweep As Double = A9 - A0
                ' Sweep is the counterclockwise angle from start to end, wrapped into (0, 2π]. For
                ' example, a start of 350° and an end of 10° gives -340°, plus 360° = 20°. Equal
                ' angles give a full 360°, which is treated as a circle.
                If Sweep <= 0 Then Sweep += 2 * Math.PI
                ' A single ArcTo can't draw a closed circle because its start and end points
                ' coincide. So the end is moved half way round, and the second half is added after
                ' the first.
                If Sweep >= 2 * Math.PI - 0.000001 Then A9 = A0 + Math.PI     'a circle: two half arcs
                Dim Pa As New Point(BackX(DXFA(0, K) + R * Math.Cos(A0), OnPlan), BackY(DXFA(1, K) + R * Math.Sin(A0), OnPlan))
                Dim Pb As New Point(BackX(DXFA(0, K) + R * Math.Cos(A9), OnPlan), BackY(DXFA(1, K) + R * Math.Sin(A9), OnPlan))
                Dim Rs As New Size(R * Scl, R * Scl)
                ' World y is flipped on screen, so a counterclockwise arc is drawn clockwise.
                ctx.BeginFigure(Pa, False, False)
                ' The large-arc flag is set only for sweeps over 180° that are not full circles. A
                ' circle goes in as two 180° halves with the flag off.
                ctx.ArcTo(Pb, Rs, 0, Sweep > Math.PI And Sweep < 2 * Math.PI - 0.000001, SweepDirection.Clockwise, True, False)
                ' For a circle, the second half runs from the opposite point back to Pa.
                If Sweep >= 2 * Math.PI - 0.000001 Then ctx.ArcTo(Pa, Rs, 0, False, SweepDirection.Clockwise, True, False)
            Next
        End Using
        ' Freezing makes the finished geometry unmodifiable, which lets WPF render it more
        ' cheaply.
        sg.Freeze()
        DXFPath = New Path
        DXFPath.Name = "DXFBackground"
        DXFPath.Stroke = Brushes.DarkGray
        DXFPath.StrokeThickness = 1
        ' With hit testing off, the background never takes mouse clicks from the shapes drawn over
        ' it.
        DXFPath.IsHitTestVisible = False
        DXFPath.Data = sg
        Cnv.Children.Add(DXFPath)
    End Sub

    ''' <summary>
    ''' Draws the LandXML background's lines (XMLL) and curves (XMLC) on the model or plan view.
    ''' </summary>
    Private Sub DrawXMLBack(Cnv As Canvas, OnPlan As Boolean)
        Dim sg As New StreamGeometry
        Dim Scl As Double = If(OnPlan, CanvasPl.Width / (xMaxP - xMinP), Canvas1.Width / (xMax - xMin))
        Using ctx = sg.Open
            ' XMLL rows 1 and 2 hold the start and end points, each with X and Y members.
            If XMLL IsNot Nothing Then
                For K As Integer = 1 To UBound(XMLL, 2)
                    ctx.BeginFigure(New Point(BackX(XMLL(1, K).X, OnPlan), BackY(XMLL(1, K).Y, OnPlan)), False, False)
                    ctx.LineTo(New Point(BackX(XMLL(2, K).X, OnPlan), BackY(XMLL(2, K).Y, OnPlan)), True, False)
                Next
            End If
            ' XMLC rows: 1, 2 start x, y; 3, 4 end x, y; 5 radius; 6 sweep in degrees; 7 is 1 for cw.
            For K As Integer = 1 To UBound(XMLC, 2)
                ' Curves with a zero or negative radius are skipped, because ArcTo needs a
                ' positive size.
                If XMLC(5, K) <= 0 Then Continue For
                Dim Rs As New Size(XMLC(5, K) * Scl, XMLC(5, K) * Scl)
                ' A 1 in row 7 marks clockwise in world coordinates. Because y is flipped on
                ' screen, it is drawn counterclockwise, as with the DXF arcs.
                Dim Dir As SweepDirection = If(XMLC(7, K) = 1, SweepDirection.Counterclockwise, SweepDirection.Clockwise)
                ctx.BeginFigure(New Point(BackX(XMLC(1, K), OnPlan), BackY(XMLC(2, K), OnPlan)), False, False)
                ' The large-arc flag comes from the absolute sweep, so a sweep of -200° also
                ' counts as large.
                ctx.ArcTo(New Point(BackX(XMLC(3, K), OnPlan), BackY(XMLC(4, K), OnPlan)), Rs, 0, Math.Abs(XMLC(6, K)) > 180, Dir, True, False)
            Next
        End Using
        sg.Freeze()
        Dim XPath As New Path
        XPath.Name = "XMLBackground"
        XPath.Stroke = Brushes.DarkGray
        XPath.StrokeThickness = 1
        XPath.IsHitTestVisible = False
        XPath.Data = sg
        Cnv.Children.Add(XPath)
    End Sub

    ''' <summary>
    ''' Plan-view wrappers that fix the canvas and the transform choice for callers.
    ''' </summary>
    Private Sub DrawDXFBackPlan()
        DrawDXFBack(CanvasPl, True)
    End Sub

    Private Sub DrawXMLBackPlan()
        DrawXMLBack(CanvasPl, True)
    End Sub

    Private Sub ButBackGrnd_Click(sender As Object, e As RoutedEventArgs) Handles ButBackGrnd.Click
        ' Control points georeference a raster map only, and only a loaded map can be cleared.
        MenuAddControlPt.IsEnabled = BackMapOn And Not DXFBackOn And Not XMLBackOn
        ' Both control-point items share one enabled state.
        MenuAddControlPt2.IsEnabled = MenuAddControlPt.IsEnabled
        MenuBackClear.IsEnabled = BackMapOn Or DXFBackOn Or XMLBackOn
        ' The context menu is opened from code, so a left click on the button shows it.
        ButBackGrnd.ContextMenu.IsEnabled = True
        ButBackGrnd.ContextMenu.IsOpen = True
    End Sub

    ''' <summary>
    ''' Loads a background map: a DXF drawing, LandXML line work (through the ImportLandXML window),
    ''' or an image that is then georeferenced with two control points.
    ''' </summary>
    Private Sub MenuBackIn_Click(sender As Object, e As RoutedEventArgs) Handles MenuBackIn.Click
        Dim dlg As New Microsoft.Win32.OpenFileDialog()
        dlg.Filter = "Background Maps (*.dxf;*.xml;*.jpg;*.jpeg;*.png;*.bmp;*.tif;*.tiff)|*.dxf;*.xml;*.jpg;*.jpeg;*.png;*.bmp;*.tif;*.tiff|DXF Drawings (*.dxf)|*.dxf|LandXML Files (*.xml)|*.xml|Images (*.jpg;*.jpeg;*.png;*.bmp;*.tif;*.tiff)|*.jpg;*.jpeg;*.png;*.bmp;*.tif;*.tiff"
        If dlg.ShowDialog() <> True Then Exit Sub
        ' Clearing happens only after a file is chosen, so cancelling keeps the current
        ' background. Any older background of any kind is removed, so only one is active at a
        ' time.
        ClearBackground()
        ' The extension is lowercased, so ".DXF" also matches. Every extension other than dxf and
        ' xml is tried as an image.
        Select Case System.IO.Path.GetExtension(dlg.FileName).ToLower
            Case ".dxf"
                DXFFilename = System.IO.Path.GetFileName(dlg.FileName)
                DXFFilePath = dlg.FileName
                Mouse.OverrideCursor = Cursors.Wait
                PreDXFBack()
                Mouse.OverrideCursor = Nothing
                ' If DXFBackOn is still false after reading, no line or arc was found. The names
                ' are reset and nothing is redrawn.
                If Not DXFBackOn Then
                    MessageBox.Show("No lines or arcs were found in " & DXFFilename & ".", "Load Background Map", MessageBoxButton.OK)
                    DXFFilename = "" : DXFFilePath = ""
                    Exit Sub
                End If
                BackMapOn = True
                StatusBarBGImageName.Text = "Background: " & DXFFilename
            Case ".xml"
                LandXMLFilename = System.IO.Path.GetFileName(dlg.FileName)
                LandXMLFilePath = dlg.FileName
                ' The import window is modal. XMLBackOn after it closes decides whether the load
                ' goes on.
                Dim LX As New ImportLandXML
                LX.ShowDialog()
                If Not XMLBackOn Then Exit Sub
                BackMapOn = True
                StatusBarBGImageName.Text = "Background: " & LandXMLFilename
            Case Else
                Try
                    ' A file WPF can't decode throws here, and the handler returns before any name
                    ' or canvas is set. The older background was already cleared above.
                    ib = New ImageBrush(New BitmapImage(New Uri(dlg.FileName, UriKind.Absolute)))
                Catch ex As Exception
                    MessageBox.Show("Could not open " & dlg.FileName, "Load Background Map", MessageBoxButton.OK)
                    Exit Sub
                End Try
                BGImageFilename = System.IO.Path.GetFileName(dlg.FileName)
                BGImageFilePath = dlg.FileName
                ' Uniform stretch keeps the aspect ratio, and the alignment pins the image's lower
                ' left corner to the canvas's lower left.
                ib.Stretch = Stretch.Uniform
                ib.AlignmentX = AlignmentX.Left
                ib.AlignmentY = AlignmentY.Bottom
                Canvas1.Background = ib
                ' The plan canvas gets its own brush over the same ImageSource, so each view's
                ' brush can be scaled and moved separately (ibScaleFactor and ibpScaleFactor).
                ibp = New ImageBrush(ib.ImageSource)
                ibp.Stretch = Stretch.Uniform
                ibp.AlignmentX = AlignmentX.Left
                ibp.AlignmentY = AlignmentY.Bottom
                CanvasPl.Background = ibp
                ' The image spans the current view until it is georeferenced.
                MapxMin = xMin : MapxMax = xMax : MapyMin = yMin : MapyMax = yMax
                ' The plan extents start equal to the map extents, so both views show the whole
                ' image.
                xMinP = MapxMin : xMaxP = MapxMax : yMinP = MapyMin : yMaxP = MapyMax
                ' Georeferencing restarts from the first control point.
                ControlPtIndex = 0
                BackMapOn = True
                StatusBarBGImageName.Text = "Background: " & BGImageFilename
                MessageBox.Show("Add Control Points 1 and 2 (Background menu) to georeference the map.", "Load Background Map", MessageBoxButton.OK)
        End Select
        ' Only successful loads reach this point; every failure branch exits before marking the
        ' project unsaved.
        INeedSaved = True
        DrawingExtentsBackground()
        RefreshPlan()
    End Sub

    Private Sub MenuBackClear_Click(sender As Object, e As RoutedEventArgs) Handles MenuBackClear.Click
        ' With nothing loaded, the menu item does nothing and asks no question.
        If Not (BackMapOn Or DXFBackOn Or XMLBackOn) Then Exit Sub
        If MessageBox.Show("Remove the background map?", "Clear Background Map", MessageBoxButton.YesNo) <> MessageBoxResult.Yes Then Exit Sub
        ClearBackground()
        INeedSaved = True
        ' Extents come from DrawingExtents, not DrawingExtentsBackground, since no background
        ' remains.
        DrawingExtents()
        RefreshPlan()
        ' The plan is redrawn at once only when its tab is showing.
        If TabPlan.IsSelected Then PlotPlanNew()
    End Sub

    ''' <summary>
    ''' Turns every background off: image, DXF and LandXML, with their files and control points.
    ''' </summary>
    Private Sub ClearBackground()
        BackMapOn = False
        DXFBackOn = False
        XMLBackOn = False
        DXFFilename = "" : DXFFilePath = ""
        LandXMLFilename = "" : LandXMLFilePath = ""
        BGImageFilename = "" : BGImageFilePath = ""
        ' Each array is resized to an upper bound of 0 rather than emptied, so UBound works and
        ' every draw loop from 1 runs zero times.
        ReDim DXFL(3, 0) : ReDim DXFA(4, 0)
        DXFLineCount = 0 : DXFArcCount = 0
        ReDim XMLL(2, 0) : ReDim XMLC(7, 0)
        Canvas1.Background = Brushes.White
        CanvasPl.Background = Brushes.White
        ' Fresh empty brushes replace the old ones instead of Nothing, so later code that sets
        ' their properties still has an object.
        ib = New ImageBrush
        ibp = New ImageBrush
        ibScaleFactor = 1 : ibpScaleFactor = 1
        ' The pan totals and the scale and move transforms of both views return to identity, so a
        ' new map starts unshifted.
        TotMoveX = 0 : TotMoveY = 0 : TotMoveXp = 0 : TotMoveYp = 0
        scale.ScaleX = 1 : scale.ScaleY = 1 : move.X = 0 : move.Y = 0
        scalep.ScaleX = 1 : scalep.ScaleY = 1 : movep.X = 0 : movep.Y = 0
        ControlPtIndex = 0
        ' Control points use indices 1 and 2; index 0 is not reset.
        For K As Integer = 1 To 2
            ControlPtX(K) = 0 : ControlPtY(K) = 0 : MousePtX(K) = 0 : MousePtY(K) = 0
        Next
        StatusBarBGImageName.Text = ""
    End Sub

#End Region

End Class
