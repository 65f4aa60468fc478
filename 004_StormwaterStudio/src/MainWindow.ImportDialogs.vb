Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Interop
Imports C1.WPF.C1Chart
Imports Microsoft.Win32
Imports Microsoft.Windows.Controls.Ribbon
Partial Public Class MainWindow
    Inherits Window

#Region "Background Map"

    ' Chooses the background: a DXF drawing, a LandXML file or an image.
    Private Sub OpenBgDialog()
        Dim Dlg As New OpenFileDialog()
        Dlg.Title = "Load Background"
        Dlg.Filter = "DXF drawing (*.dxf)|*.dxf|LandXML file (*.xml)|*.xml|Image (*.jpg;*.png;*.bmp)|*.jpg;*.jpeg;*.png;*.bmp"
        If Dlg.ShowDialog() <> True Then Exit Sub
        ' The extension picks the branch. Any extension other than .dxf or .xml, including .jpeg,
        ' is loaded as an image.
        Select Case IO.Path.GetExtension(Dlg.FileName).ToLower
            Case ".dxf"
                ' Each branch clears first, so only one kind of background is ever active and the
                ' arrays of the previous one are emptied.
                ClearBackground()
                DXFFilename = IO.Path.GetFileName(Dlg.FileName)
                DXFFilePath = Dlg.FileName
                PreDXFBack()
                ' BackMapOn copies DXFBackOn as it stands after PreDXFBack returns, so a load that
                ' leaves that flag False leaves the map off.
                BackMapOn = DXFBackOn
            Case ".xml"
                ClearBackground()
                LandXMLFilename = IO.Path.GetFileName(Dlg.FileName)
                LandXMLFilePath = Dlg.FileName
                Dim XmlIn As New ImportLandXML
                XmlIn.ShowDialog()
                ' XMLBackOn is read only after the import dialog closes. If the dialog leaves it
                ' False, no background is shown.
                BackMapOn = XMLBackOn
            Case Else
                ClearBackground()
                Try
                    BGImageFilePath = Dlg.FileName
                    ' A relative or malformed path makes the Uri or BitmapImage throw, which lands
                    ' in the Catch with the canvas still white from ClearBackground.
                    BackMapBrush = New ImageBrush(New BitmapImage(New Uri(BGImageFilePath, UriKind.Absolute)))
                    BackMapBrush.Stretch = Stretch.UniformToFill
                    BackMapBrush.AlignmentX = AlignmentX.Left
                    BackMapBrush.AlignmentY = AlignmentY.Bottom
                    ' The image is tied to the drawing extents at load time, so later changes to
                    ' xMin through yMax do not move it.
                    MapxMin = xMin
                    MapxMax = xMax
                    MapyMin = yMin
                    MapyMax = yMax
                    Canvas1.Background = BackMapBrush
                    BackMapOn = True
                Catch ex As Exception
                    BGImageFilePath = ""
                    MsgBox(ex.Message)
                End Try
        End Select
        ' Extents are recomputed only for vector backgrounds. An image keeps the extents it was
        ' pinned to above.
        If DXFBackOn Or XMLBackOn Then DrawingExtentsBackground()
        ' This is reached for every chosen file, including an image that failed to load.
        INeedSaved.ProjectFile = True
        RefreshPlan()
    End Sub

    ''' <summary>
    ''' Resets every background kind at once. Calling it with nothing loaded is harmless.
    ''' </summary>
    Private Sub ClearBackground()
        DXFBackOn = False
        XMLBackOn = False
        BackMapOn = False
        ' ReDim leaves each array with only column 0. The drawing loops start at column 1, so an
        ' empty background draws nothing.
        ReDim DXFL(4, 0)
        ReDim DXFA(5, 0)
        ReDim XMLL(2, 0)
        ReDim XMLC(7, 0)
        DXFFilename = Nothing
        DXFFilePath = Nothing
        LandXMLFilename = ""
        LandXMLFilePath = ""
        BGImageFilePath = ""
        BackMapBrush = New ImageBrush
        Canvas1.Background = Brushes.White
        ControlPtIndex = 0
    End Sub

    ' The LandXML background: XMLL holds line start and end points, XMLC arcs (rows 1-4 the end
    ' points, 5 the radius, 6 the sweep in degrees, 7 the clockwise flag).
    Private Sub DrawXMLBackground()
        Dim XMLPath As New System.Windows.Shapes.Path
        XMLPath.Name = "XMLPath"
        XMLPath.Stroke = Brushes.Gray
        XMLPath.StrokeThickness = 1
        Dim geometry As New StreamGeometry()
        Using ctx As StreamGeometryContext = geometry.Open()
            ' Column 0 of XMLL and XMLC is never drawn, which matches the single empty column that
            ' ClearBackground leaves.
            For X As Integer = 1 To UBound(XMLL, 2)
                ctx.BeginFigure(New Point(XCanvas(XMLL(1, X).X), YCanvas(XMLL(1, X).Y)), False, False)
                ctx.LineTo(New Point(XCanvas(XMLL(2, X).X), YCanvas(XMLL(2, X).Y)), True, True)
            Next
            For A As Integer = 1 To UBound(XMLC, 2)
                ' The radius is taken to canvas units by mapping a point shifted by the radius
                ' along X and measuring the gap. If XCanvas doubles distances, a radius of 10
                ' gives Rad = 20.
                Dim Rad As Double = Math.Abs(XCanvas(XMLC(1, A) + XMLC(5, A)) - XCanvas(XMLC(1, A)))
                ' The canvas turns the Y axis over, so a clockwise arc on the map runs counterclockwise here.
                ctx.BeginFigure(New Point(XCanvas(XMLC(1, A)), YCanvas(XMLC(2, A))), False, False)
                ' The large-arc flag follows the stored sweep. A sweep of 200 or -200 degrees sets
                ' it, while 90 does not, and exactly 180 counts as large.
                ctx.ArcTo(New Point(XCanvas(XMLC(3, A)), YCanvas(XMLC(4, A))), New Size(Rad, Rad), 0, Math.Abs(XMLC(6, A)) >= 180,
                          If(XMLC(7, A) <> 0, SweepDirection.Counterclockwise, SweepDirection.Clockwise), True, False)
            Next
        End Using
        ' Freezing makes the finished geometry read-only before the Path takes it.
        geometry.Freeze()
        XMLPath.Data = geometry
        ' Each call adds another path to the canvas.
        Canvas1.Children.Add(XMLPath)
    End Sub

#End Region

#Region "TIN Surfaces"

    ''' <summary>
    ''' Returns an empty string on cancel. Both TIN importers test for "" to stop before any import
    ''' state changes.
    ''' </summary>
    Private Function GetTINFile(Title As String) As String
        Dim Dlg As New OpenFileDialog()
        Dlg.Title = Title
        Dlg.Filter = "LandXML surface (*.xml)|*.xml"
        If Dlg.ShowDialog() = True Then Return Dlg.FileName
        Return ""
    End Function

    Private Sub OpenTINPropDialog()
        TINSurfaceFilePath = GetTINFile("Proposed TIN Surface")
        If TINSurfaceFilePath = "" Then TINCancel = True : Exit Sub
        TINSurfaceFilename = IO.Path.GetFileName(TINSurfaceFilePath)
        ' This flag is set before the dialog opens. It is True here and False in
        ' OpenTINExistDialog, the only difference in how the two imports are started.
        ImportPropTIN = True
        Dim TinIn As New ImportTIN
        TinIn.ShowDialog()
        ' The import counts as abandoned if the dialog set TINCancel or left SurfaceON off. Either
        ' way TINCancel ends True and the panels stay as they were.
        If TINCancel Or Not SurfaceON Then TINCancel = True : Exit Sub
        TINColorP = GetTINColorP()
        TINVisibility.IsChecked = True
        TINSurfaceOptions.Visibility = Visibility.Visible
        ZText.Visibility = Visibility.Visible
        TINSurfaceName.Visibility = Visibility.Visible
        TINSurfaceName.Text = "TIN Surface Prop: " & SurfName
        INeedSaved.ProjectFile = True
        DrawingExtentsTIN()
        RefreshPlan()
    End Sub

    Private Sub OpenTINExistDialog()
        TINSurfaceFilePathEx = GetTINFile("Existing TIN Surface")
        If TINSurfaceFilePathEx = "" Then TINCancelEx = True : Exit Sub
        TINSurfaceFilenameEx = IO.Path.GetFileName(TINSurfaceFilePathEx)
        ImportPropTIN = False
        Dim TinIn As New ImportTIN
        TinIn.ShowDialog()
        ' The same rule as the proposed surface, using the Ex flags, so the two surfaces never
        ' share cancel or on state.
        If TINCancelEx Or Not SurfaceONEx Then TINCancelEx = True : Exit Sub
        TINColorEx = GetTINColorEx()
        TINVisibilityEx.IsChecked = True
        TINSurfaceOptionsEx.Visibility = Visibility.Visible
        ZTextEx.Visibility = Visibility.Visible
        TINSurfaceNameEx.Visibility = Visibility.Visible
        TINSurfaceNameEx.Text = "TIN Surface Exist: " & SurfNameEx
        INeedSaved.ProjectFile = True
        DrawingExtentsTIN()
        RefreshPlan()
    End Sub

#End Region

#Region "Import and Export"

    ' Redraws every view after lines came in from a file.
    Private Sub ShowImportedLines()
        ' LineNo is set back to 0 before Initialize, so the grids and views start again from the
        ' first line.
        ResultsAreCurrent = False
        LineNo = 0
        Initialize()
        DrawingExtents()
        RefreshPlan()
        UpdateLinesInputGrid()
    End Sub

    Private Sub MenuLandxmlIn_Click(sender As Object, e As RoutedEventArgs) Handles MenuLandxmlIn.Click
        Dim Dlg As New OpenFileDialog()
        Dlg.Title = "Import LandXML Pipe Network"
        Dlg.Filter = "LandXML file (*.xml)|*.xml"
        If Dlg.ShowDialog() <> True Then Exit Sub
        XMLFilePath = Dlg.FileName
        ' The undo snapshot is taken before OpenLandXML changes the network, so Undo restores the
        ' network as it was before the import.
        SaveUndo()
        ButUndo.IsEnabled = True
        OpenLandXML()
        INeedSaved.ProjectFile = True
        ShowImportedLines()
    End Sub

    ' Updates the LandXML file the network came from, or writes a new one.
    Private Sub MenuLandxmlOut_Click(sender As Object, e As RoutedEventArgs) Handles MenuLandxmlOut.Click
        ' LandXML numbers are written with a decimal point whatever the user's culture, as the
        ' import reads them.
        Dim SavedCulture As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' The invariant culture is set before any branch. The Finally restores the user's culture
        ' on every way out, including each Exit Sub inside the Try.
        System.Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Try
            ' An update is offered only when the last LandXML path still exists on disk. Otherwise
            ' this goes straight to the save dialog.
            If XMLFilePath <> "" AndAlso IO.File.Exists(XMLFilePath) Then
                Msg = "Update " & IO.Path.GetFileName(XMLFilePath) & " with the designed inverts and rims?" & vbCr & vbCr & "Choose No to write a new LandXML file."
                Select Case MessageBox.Show(Msg, "Export LandXML", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
                    Case MessageBoxResult.Yes
                        ExportUpdate()
                        Exit Sub
                    Case MessageBoxResult.Cancel
                        Exit Sub
                End Select
            End If
            Dim Dlg As New SaveFileDialog()
            Dlg.Title = "Export LandXML Pipe Network"
            Dlg.Filter = "LandXML file (*.xml)|*.xml"
            Dlg.DefaultExt = ".xml"
            If Dlg.ShowDialog() <> True Then Exit Sub
            ' The new file replaces XMLFilePath, so the next export offers to update this file.
            XMLFilePath = Dlg.FileName
            ExportNew()
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = SavedCulture
        End Try
    End Sub

    Private Sub MenuDXFLinesIn_Click(sender As Object, e As RoutedEventArgs) Handles MenuDXFLinesIn.Click
        Dim Dlg As New OpenFileDialog()
        Dlg.Title = "Import Lines from DXF"
        Dlg.Filter = "DXF drawing (*.dxf)|*.dxf"
        If Dlg.ShowDialog() <> True Then Exit Sub
        DXFLineInFilePath = Dlg.FileName
        DXFLineInFileName = IO.Path.GetFileName(Dlg.FileName)
        ' As with LandXML, the snapshot comes before the import window can change the lines.
        SaveUndo()
        ButUndo.IsEnabled = True
        Dim DxfIn As New DxfImportWindow
        DxfIn.ShowDialog()
        ' The views are rebuilt however the import window was closed, including when it was
        ' cancelled.
        ShowImportedLines()
    End Sub

    Private Sub MenuDXFLinesOut_Click(sender As Object, e As RoutedEventArgs) Handles MenuDXFLinesOut.Click
        Dim Dlg As New SaveFileDialog()
        Dlg.Title = "Export Plan to DXF"
        Dlg.Filter = "Drawing Exchange Format file (.dxf)|*.dxf"
        Dlg.DefaultExt = ".dxf"
        ' The save dialog starts on the last exported file name, if there was one.
        Dlg.FileName = DXFPlanFilename
        If Dlg.ShowDialog() <> True Then Exit Sub
        DXFPlanFilename = IO.Path.GetFileName(Dlg.FileName)
        DXFPlanPath = Dlg.FileName
        SaveDXFPlan()
    End Sub

    ' The menu buttons open their drop-down menu on a click.
    Private Sub ButMenu_Click(sender As Object, e As RoutedEventArgs) Handles ButDXF.Click, ButBackGrnd.Click
        Dim B As Button = CType(sender, Button)
        ' Setting PlacementTarget opens the menu at the clicked button, since one handler serves
        ' both buttons.
        B.ContextMenu.PlacementTarget = B
        B.ContextMenu.IsOpen = True
    End Sub

    Private Sub MenuLicenseMgr_Click(sender As Object, e As RoutedEventArgs) Handles MenuLicenseMgr.Click
        Dim fRegister As New Register
        fRegister.ShowDialog()
        ' The title is refreshed after the register window closes, so it reflects whatever that
        ' window changed.
        SetWindowTitle()
    End Sub

#End Region

End Class
