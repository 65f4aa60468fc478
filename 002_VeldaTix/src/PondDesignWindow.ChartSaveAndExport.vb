' Saves a chart or drawing canvas as an image file, routes three grid-export menu items to
' ExportGrid, and keeps the drawing canvases sized to their host grids. A paste handler copies
' every per-pond array entry from pond RnoCopy into the current pond Rno. It then re-selects the
' storage-type radio button from the copied flags and rebuilds the pond tab through SetupPondTab.
' The canvas sizes set on resize are the sizes SaveChart later renders at.
Imports C1.WPF.FlexGrid
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Xaml
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports System.IO


Partial Public Class PondDesignWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Chartname picks the source. Four fixed names render a window canvas through a BitmapEncoder,
    ''' and any other name is looked up as a C1Chart. Cancelling the dialog writes nothing.
    ''' </summary>
    Sub SaveChart(ByVal Chartname As String)
        Dim dlg As New SaveFileDialog
        dlg.Filter = "Jpeg files (*.jpg)|*.jpg|Bmp files (*.bmp)|*.bmp|Png files (*.png)|*.png"

        ' ShowDialog returns a nullable Boolean, so OK = True holds only after the user confirms;
        ' a False or Nothing result skips the save.
        Dim OK As Boolean? = dlg.ShowDialog()
        If OK = True Then
            ' The canvases are written in the format the chosen file name ends with, BMP otherwise.
            Dim encoder1 As BitmapEncoder = New BmpBitmapEncoder
            If dlg.SafeFileName.EndsWith(".jpg", StringComparison.OrdinalIgnoreCase) Then encoder1 = New JpegBitmapEncoder
            If dlg.SafeFileName.EndsWith(".png", StringComparison.OrdinalIgnoreCase) Then encoder1 = New PngBitmapEncoder
            Select Case Chartname
                Case "Schematic"
                    ' At 96 DPI one bitmap pixel equals one device-independent unit. The Double
                    ' sizes are narrowed to whole pixels, so a diagram 640.4 wide yields a
                    ' 640-pixel image.
                    Dim bmp As New RenderTargetBitmap(Me.SchematicDiagram.ActualWidth, SchematicDiagram.ActualHeight, 96, 96, PixelFormats.Pbgra32)
                    bmp.Render(Me.SchematicDiagram)

                    ' FileMode.Create replaces any existing file of that name rather than
                    ' appending to it.
                    Dim stream1 As New FileStream(dlg.FileName, FileMode.Create)
                    ' The encoder is created fresh for each call, so the saved image holds just
                    ' this single frame.
                    encoder1.Frames.Add(BitmapFrame.Create(bmp))
                    encoder1.Save(stream1)
                    stream1.Close()


                Case "ChambersChart"
                    ' CanvasUGL is kept the same size as UGLGrid by PondWindow_SizeChanged, so the
                    ' image matches the visible area.
                    Dim bmp As New RenderTargetBitmap(Me.CanvasUGL.ActualWidth, CanvasUGL.ActualHeight, 96, 96, PixelFormats.Pbgra32)
                    bmp.Render(Me.CanvasUGL)

                    Dim stream1 As New FileStream(dlg.FileName, FileMode.Create)
                    encoder1.Frames.Add(BitmapFrame.Create(bmp))
                    encoder1.Save(stream1)
                    stream1.Close()


                Case "PondPlanChart"
                    ' CanvasSch is sized to GridSch by the resize handler, like the other
                    ' canvases.
                    Dim bmp As New RenderTargetBitmap(Me.CanvasSch.ActualWidth, CanvasSch.ActualHeight, 96, 96, PixelFormats.Pbgra32)
                    bmp.Render(Me.CanvasSch)

                    Dim stream1 As New FileStream(dlg.FileName, FileMode.Create)
                    encoder1.Frames.Add(BitmapFrame.Create(bmp))
                    encoder1.Save(stream1)
                    stream1.Close()
                Case "PondPlPrChart"
                    ' CanvasPlPr is not resized in PondWindow_SizeChanged, so it renders at
                    ' whatever size layout gave it.
                    Dim bmp As New RenderTargetBitmap(Me.CanvasPlPr.ActualWidth, CanvasPlPr.ActualHeight, 96, 96, PixelFormats.Pbgra32)
                    bmp.Render(Me.CanvasPlPr)

                    Dim stream1 As New FileStream(dlg.FileName, FileMode.Create)
                    encoder1.Frames.Add(BitmapFrame.Create(bmp))
                    encoder1.Save(stream1)
                    stream1.Close()

                Case Else
                    ' Any other name is looked up as a C1Chart inside MainGrid. The format comes
                    ' from the chosen file name's ending, so any ending other than ".jpg" or
                    ' ".bmp" saves as PNG.
                    Dim chart1 As C1Chart = MainGrid.FindName(Chartname)
                    ' The Using block disposes the dialog's stream after SaveImage, even when
                    ' SaveImage throws.
                    Using fs As System.IO.Stream = dlg.OpenFile()
                        If dlg.SafeFileName.EndsWith(".jpg", StringComparison.OrdinalIgnoreCase) Then
                            chart1.SaveImage(fs, C1.WPF.C1Chart.Extended.ImageFormat.Jpeg)
                        ElseIf dlg.SafeFileName.EndsWith(".bmp", StringComparison.OrdinalIgnoreCase) Then
                            chart1.SaveImage(fs, C1.WPF.C1Chart.Extended.ImageFormat.Bmp)
                        Else
                            chart1.SaveImage(fs, C1.WPF.C1Chart.Extended.ImageFormat.Png)
                        End If
                    End Using
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Each of these three menu handlers only passes a fixed grid name string to ExportGrid.
    ''' </summary>
    Private Sub MenuExportTrialGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportTrialGrid.Click
        ExportGrid("ExpTrialGrid")
    End Sub
    Private Sub MenuExportStgVQGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportStgVQGrid.Click
        ExportGrid("OutletsOutputGrid")
    End Sub
    Private Sub MenuExportPondGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportPondGrid.Click
        ExportGrid("PondContoursGrid")
    End Sub

    ''' <summary>
    ''' The canvases are resized whenever the window resizes. For example, DetailGrid at 600 high
    ''' with Expander1 at 30 gives SchematicDiagram 600 - 2*30 = 540.
    ''' </summary>
    Private Sub PondWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        SchematicDiagram.Height = DetailGrid.ActualHeight - 2 * Expander1.ActualHeight
        SchematicDiagram.Width = DetailGrid.ActualWidth
        CanvasUGL.Height = UGLGrid.ActualHeight
        CanvasUGL.Width = UGLGrid.ActualWidth
        CanvasSch.Height = GridSch.ActualHeight
        CanvasSch.Width = GridSch.ActualWidth
    End Sub

    ''' <summary>
    ''' Any edit to the pond name disables NextStep3But; this handler never re-enables it.
    ''' </summary>
    Private Sub PondName_TextChanged(sender As Object, e As TextChangedEventArgs) Handles PondName.TextChanged
        NextStep3But.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Pasting onto the source pond itself, or with no copy source set, does nothing.
    ''' </summary>
    Private Sub PondPasteBut_Click(sender As Object, e As RoutedEventArgs) Handles PondPasteBut.Click
        If Rno = RnoCopy Or RnoCopy = Nothing Then Exit Sub
        ' The copy is renamed, e.g. "North Pond" becomes "North Pond Copy". The combo is reloaded
        ' so the new name appears before the data arrays are copied.
        Rv(Rno) = Rv(RnoCopy) & " Copy"
        Call ReloadPondCombo()

        ' These per-index targets run from 1 to Idf, not from 0.
        For X = 1 To Idf
            ReqStor(X, Rno) = ReqStor(X, RnoCopy)
            StageTarget(X, Rno) = StageTarget(X, RnoCopy)
            QTarget(X, Rno) = QTarget(X, RnoCopy)
        Next X
        EstStorInflow(Rno) = EstStorInflow(RnoCopy)
        EstStorTarget(Rno) = EstStorTarget(RnoCopy)
        '
        For X = 0 To 3
            StorageType(X, Rno) = StorageType(X, RnoCopy)
            Elev(X, 0, Rno) = Elev(X, 0, RnoCopy)
        Next X
        CBtmElev(Rno) = CBtmElev(RnoCopy)
        CVoids(Rno) = CVoids(RnoCopy)
        BtmBtmElev(Rno) = BtmBtmElev(RnoCopy)
        BtmLength(Rno) = BtmLength(RnoCopy)
        BtmWidth(Rno) = BtmWidth(RnoCopy)
        BtmSS(Rno) = BtmSS(RnoCopy)
        BtmDepth(Rno) = BtmDepth(RnoCopy)
        BtmVoids(Rno) = BtmVoids(RnoCopy)
        UGInv(Rno) = UGInv(RnoCopy)
        UGRise(Rno) = UGRise(RnoCopy)
        UGSpan(Rno) = UGSpan(RnoCopy)
        UGLength(Rno) = UGLength(RnoCopy)
        Nb(Rno) = Nb(RnoCopy)
        UGSlope(Rno) = UGSlope(RnoCopy)
        Header(Rno) = Header(RnoCopy)
        UGEncasement(Rno) = UGEncasement(RnoCopy)
        UGEncElev(Rno) = UGEncElev(RnoCopy)
        UGEncWidth(Rno) = UGEncWidth(RnoCopy)
        UGEncHt(Rno) = UGEncHt(RnoCopy)
        UGVoids(Rno) = UGVoids(RnoCopy)
        UGRows(Rno) = UGRows(RnoCopy)
        UGModel(Rno) = UGModel(RnoCopy)
        UGSpacing(Rno) = UGSpacing(RnoCopy)
        UGAbove(Rno) = UGAbove(RnoCopy)
        UGBelow(Rno) = UGBelow(RnoCopy)
        UGSides(Rno) = UGSides(RnoCopy)
        UGEnds(Rno) = UGEnds(RnoCopy)
        UGChStor(Rno) = UGChStor(RnoCopy)
        UGByManuf(Rno) = UGByManuf(RnoCopy)
        ' For a manufacturer-defined chamber, GetChamberSpecs is called again for the copied
        ' model.
        If UGByManuf(Rno) = True Then
            GetChamberSpecs(UGModel(Rno))
        End If
        MBtmElev(Rno) = MBtmElev(RnoCopy)
        ' PondScaleIncr is reset to 0 for each row rather than copied from the source.
        For X = 0 To Grows
            PondScaleIncr(X) = 0
            For Y = 0 To 3
                Stg(Y, X, Rno) = Stg(Y, X, RnoCopy)
                Elev(Y, X, Rno) = Elev(Y, X, RnoCopy)
                Cnt(Y, X, Rno) = Cnt(Y, X, RnoCopy)
                Ins(Y, X, Rno) = Ins(Y, X, RnoCopy)
                Ts(Y, X, Rno) = Ts(Y, X, RnoCopy)
            Next Y
        Next X
        ' The stage-point arrays run from 0 to PondPts inclusive.
        For X = 0 To PondPts
            Ele(X, Rno) = Ele(X, RnoCopy)
            Cta(X, Rno) = Cta(X, RnoCopy)
            Inst(X, Rno) = Inst(X, RnoCopy)
            Acst(X, Rno) = Acst(X, RnoCopy)
            Stag(X, Rno) = Stag(X, RnoCopy)
        Next X
        CurrentTopOfPond(Rno) = CurrentTopOfPond(RnoCopy)
        ' Outlet structures are indexed 1 to MaxOutlets.
        For X = 1 To MaxOutlets
            CSR(X, Rno) = CSR(X, RnoCopy)
            CSS(X, Rno) = CSS(X, RnoCopy)
            CSN(X, Rno) = CSN(X, RnoCopy)
            CSI(X, Rno) = CSI(X, RnoCopy)
            CSRPType(X, Rno) = CSRPType(X, RnoCopy)
            CSRP(X, Rno) = CSRP(X, RnoCopy)
            CSRPDia(X, Rno) = CSRPDia(X, RnoCopy)
            RL(X, Rno) = RL(X, RnoCopy)
            SINV(X, Rno) = SINV(X, RnoCopy)
            NV(X, Rno) = NV(X, RnoCopy)
            CSC(X, Rno) = CSC(X, RnoCopy)
            ActiveCulv(X, Rno) = ActiveCulv(X, RnoCopy)
            CSM(X, Rno) = CSM(X, RnoCopy)
            CulvType(X, Rno) = CulvType(X, RnoCopy)
            WType(X, Rno) = WType(X, RnoCopy)
            RiserShape(Rno) = RiserShape(RnoCopy)
            WSEL(X, Rno) = WSEL(X, RnoCopy)
            WSEX(X, Rno) = WSEX(X, RnoCopy)
            WSELUp(X, Rno) = WSELUp(X, RnoCopy)
            WSL(X, Rno) = WSL(X, RnoCopy)
            WSC(X, Rno) = WSC(X, RnoCopy)

            WSM(X, Rno) = WSM(X, RnoCopy)
            ActiveWeir(X, Rno) = ActiveWeir(X, RnoCopy)
            WType(X, Rno) = WType(X, RnoCopy)
            CulvShape(X, Rno) = CulvShape(X, RnoCopy)
        Next X
        ExfilRate(Rno) = ExfilRate(RnoCopy)
        ExtractExfilOutflow(Rno) = ExtractExfilOutflow(RnoCopy)
        ' Discharge and known-flow tables share the PondPts range with the stage arrays above.
        For X = 0 To PondPts
            Dis(X, Rno) = Dis(X, RnoCopy)
            KnownQ(X, Rno) = KnownQ(X, RnoCopy)
        Next X


        ' The first storage type flagged True wins, and its radio button is checked. The contours
        ' type also turns ImScaling off.
        StorageIndex = -1
        For X = 0 To 3
            If StorageType(X, Rno) = True Then
                StorageIndex = X
                Select Case X
                    Case 0
                        PondContoursBut.IsChecked = True
                        ImScaling = False
                    Case 1
                        PondTrapezoidBut.IsChecked = True
                    Case 2
                        PondChambersBut.IsChecked = True
                    Case 3
                        PondManualBut.IsChecked = True
                End Select
                Exit For
            End If
        Next X
        ' If the copied pond has no storage type flagged, it defaults to contours and its
        ' top-of-pond value is reset to 0.
        If StorageIndex = -1 Then
            ImScaling = False
            StorageIndex = 0
            CurrentTopOfPond(Rno) = 0
            PondChambersBut.IsChecked = False
            PondManualBut.IsChecked = False
            PondTrapezoidBut.IsChecked = False
            PondContoursBut.IsChecked = True
            StorageIndex = 0
        End If


        ' SetupPondTab runs only after all arrays and radio buttons are set, so the tab is rebuilt
        ' from the copied data.
        Call SetupPondTab()

        INeedSaved.ProjectFile = True

        ' Clearing RnoCopy makes a second paste exit at the guard until a new copy source is set.
        RnoCopy = Nothing
    End Sub


End Class
