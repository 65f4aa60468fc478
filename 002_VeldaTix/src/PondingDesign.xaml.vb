Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.IO

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Private RnoCopy As Integer

    Friend WithEvents MainGrid As System.Windows.Controls.Grid

    Public Sub SaveChart(Chartname As String)
        Dim dlg As New SaveFileDialog()
        dlg.Filter = "Jpeg files (*.jpg)|*.jpg|Bmp files (*.bmp)|*.bmp|Png files (*.png)|*.png"
        If dlg.ShowDialog() = True Then
            Select Case Chartname
                Case "Schematic"
                    ' 96 DPI makes one bitmap pixel per device-independent unit. The Double sizes
                    ' are rounded to whole pixels, so the image matches the canvas's current
                    ' on-screen size.
                    Dim bmp As New RenderTargetBitmap(SchematicDiagram.ActualWidth, SchematicDiagram.ActualHeight, 96, 96, PixelFormats.Pbgra32)
                    bmp.Render(SchematicDiagram)
                    Dim fs As New FileStream(dlg.FileName, FileMode.Create)
                    Dim enc As New BmpBitmapEncoder
                    enc.Frames.Add(BitmapFrame.Create(bmp))
                    enc.Save(fs)
                    fs.Close()

                Case "ChambersChart"
                    Dim bmp As New RenderTargetBitmap(CanvasUGL.ActualWidth, CanvasUGL.ActualHeight, 96, 96, PixelFormats.Pbgra32)
                    bmp.Render(CanvasUGL)
                    Dim fs As New FileStream(dlg.FileName, FileMode.Create)
                    Dim enc As New BmpBitmapEncoder
                    enc.Frames.Add(BitmapFrame.Create(bmp))
                    enc.Save(fs)
                    fs.Close()

                Case Else
                    ' Chartname must be the x:Name of a C1Chart inside MainGrid's name scope.
                    ' DirectCast fails if the named element is another type.
                    Dim chart As C1.WPF.C1Chart.C1Chart = DirectCast(MainGrid.FindName(Chartname), C1.WPF.C1Chart.C1Chart)
                    Using stream = dlg.OpenFile()
                        ' EndsWith is case-sensitive. A name that does not end exactly in ".jpg"
                        ' or ".bmp" is saved as PNG.
                        If dlg.SafeFileName.EndsWith(".jpg") Then
                            C1.WPF.C1Chart.Extended.Export.SaveImage(chart, stream, C1.WPF.C1Chart.Extended.ImageFormat.Jpg)
                        ElseIf dlg.SafeFileName.EndsWith(".bmp") Then
                            C1.WPF.C1Chart.Extended.Export.SaveImage(chart, stream, C1.WPF.C1Chart.Extended.ImageFormat.Bmp)
                        Else
                            C1.WPF.C1Chart.Extended.Export.SaveImage(chart, stream, C1.WPF.C1Chart.Extended.ImageFormat.Png)
                        End If
                    End Using
            End Select

        End If
    End Sub
    Public Sub ExportGrid(Gridname As String)
        ' Gridname must be the x:Name of a C1FlexGrid inside MainGrid's name scope.
        Dim grid As C1.WPF.FlexGrid.C1FlexGrid = DirectCast(MainGrid.FindName(Gridname), C1.WPF.FlexGrid.C1FlexGrid)
        Dim dlg As New SaveFileDialog
        dlg.Filter = "Csv files (*.csv)|*.csv|Txt files (*.txt)|*.txt|Html files (*.html)|*.html"

        If dlg.ShowDialog = True Then

            Using stream = dlg.OpenFile()
                ' The match is case-sensitive here too, and any other ending is saved as HTML.
                If (dlg.SafeFileName.EndsWith(".csv")) Then
                    grid.Save(stream, C1.WPF.FlexGrid.FileFormat.Csv)
                ElseIf (dlg.SafeFileName.EndsWith(".txt")) Then
                    grid.Save(stream, C1.WPF.FlexGrid.FileFormat.Text)
                Else
                    grid.Save(stream, C1.WPF.FlexGrid.FileFormat.Html)
                End If
            End Using
        End If
    End Sub

    Private Sub MenuExportStgVQGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportStgVQGrid.Click
        ExportGrid("OutletsOutputGrid")
    End Sub

    Private Sub MenuExportPondGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportPondGrid.Click
        ExportGrid("PondContoursGrid")
    End Sub
    Private Sub EstStorGrid_SelectionChanged(sender As Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles EstStorGrid.SelectionChanged
        Dim C As Integer
        Dim R As Integer

        C = EstStorGrid.Selection.Column
        R = EstStorGrid.Selection.TopRow
        ' Only column 2 of EstStorGrid can take the selection. A click in column 0, 1 or 3 moves
        ' it to column 2 of the same top row. The re-selection raises this event again, but it
        ' then stops because the column is 2.
        If C = 0 Or C = 1 Or C = 3 Then
            C = 2
            EstStorGrid.Select(R, C)
        End If

    End Sub

    Private Sub LabelOrificeWeirDropDowns()
        ' Headers are reset first so labels from a previously shown pond do not remain when a slot
        ' is empty.
        MenuOrif1.Header = "Orifice 1"
        MenuOrif2.Header = "Orifice 2"
        MenuOrif3.Header = "Orifice 3"
        ' Outlet slots 2 to 4 map to Orifice 1 to 3, and other slots do not change a label. "0.#"
        ' drops a trailing zero: 24 shows as "24" and 24.56 as "24.6".
        For CI = 2 To MaxOutlets - 1
            Dim X As String = ""
            If CSR(CI, Rno) > 0 And CulvType(CI, Rno) <> Nothing Then
                X = Format((CSR(CI, Rno)), "0.#") & "-" & UnitIn & " "
                Select Case CI
                    Case 2
                        MenuOrif1.Header = X & (CulvType(CI, Rno))
                    Case 3
                        MenuOrif2.Header = X & (CulvType(CI, Rno))
                    Case 4
                        MenuOrif3.Header = X & (CulvType(CI, Rno))
                End Select
            End If
        Next
        CI = 2
        MenuWeir1.Header = "Weir 1"
        MenuWeir2.Header = "Weir 2"
        MenuWeir3.Header = "Weir 3"
        ' Weir slots 2 to 4 map to Weir 1 to 3.
        For WI = 2 To MaxOutlets
            If WType(WI, Rno) <> Nothing Then

                Select Case WI
                    Case 2
                        MenuWeir1.Header = (WType(WI, Rno))
                    Case 3
                        MenuWeir2.Header = (WType(WI, Rno))
                    Case 4
                        MenuWeir3.Header = (WType(WI, Rno))
                End Select
            End If
        Next

        WI = 2

    End Sub

    Private Sub PondWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        ' The canvases are sized to their hosts so a saved image covers the full visible area.
        SchematicDiagram.Height = SchematicHost.ActualHeight
        SchematicDiagram.Width = SchematicHost.ActualWidth

        CanvasUGL.Height = UGLGrid.ActualHeight
        CanvasUGL.Width = UGLGrid.ActualWidth
    End Sub
    Private Sub PondGrid_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles PondGrid.CellEditEnded
        ' Any edit makes the next step unavailable until the pond is set up again.
        NextStep3But.IsEnabled = False
        ' Only manufacturer chamber storage (StorageIndex 2) recalculates here, and only for an
        ' edit to row 5, the chamber count.
        If UGByManuf(Rno) And StorageIndex = 2 Then
            Dim R As Integer
            R = PondGrid.Selection.Row
            If R <> 5 Then
                Exit Sub
            End If
            ' Val returns 0 for text with no leading number, so such text is reset to 1 chamber.
            ' For example, 40 chambers with UGChStor 45.9 gives storage 1836 in row 6.
            Nb(Rno) = Val(PondGrid(5, 0))
            If Nb(Rno) <= 0 Or Nb(Rno) > 100000 Then
                Nb(Rno) = 1
                ' "0.##" shows up to two decimals.
                PondGrid(5, 0) = Format((Nb(Rno)), "0.##")
            End If
            PondGrid(6, 0) = Format((Nb(Rno) * UGChStor(Rno)), FormatVol((Nb(Rno) * UGChStor(Rno))))
            ' Selection moves to the recalculated storage cell.
            PondGrid.Select(6, 0, True)
        End If


    End Sub

    Private Sub PondName_TextChanged(sender As Object, e As TextChangedEventArgs) Handles PondName.TextChanged
        NextStep3But.IsEnabled = False
    End Sub

    Private Sub PondCopyBut_Click(sender As Object, e As RoutedEventArgs) Handles PondCopyBut.Click
        ' Only the source pond's index is kept. Its data is read at paste time, so edits made to
        ' the source between Copy and Paste are included.
        RnoCopy = Rno

    End Sub

    Private Sub PondPasteBut_Click(sender As Object, e As RoutedEventArgs) Handles PondPasteBut.Click
        ' RnoCopy = Nothing is the same as RnoCopy = 0 for an Integer. Pond 0 therefore can never
        ' act as a copy source, and pasting a pond onto itself is ignored.
        If Rno = RnoCopy Or RnoCopy = Nothing Then
            Exit Sub
        End If
        ' The pond combo is reloaded right after the rename so the new name shows. This happens
        ' before the remaining data is copied.
        Rv(Rno) = Rv(RnoCopy) & " Copy"
        ReloadPondCombo()

        For X = 1 To Idf
            StageTarget(X, Rno) = StageTarget(X, RnoCopy)
            ReqStor(X, Rno) = ReqStor(X, RnoCopy)
            QTarget(X, Rno) = QTarget(X, RnoCopy)
        Next
        EstStorInflow(Rno) = EstStorInflow(RnoCopy)
        EstStorTarget(Rno) = EstStorTarget(RnoCopy)
        For X = 0 To 3
            StorageType(X, Rno) = StorageType(X, RnoCopy)
            Elev(X, 0, Rno) = Elev(X, 0, RnoCopy)
        Next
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
        ' Chamber specs are reloaded only after UGModel has been copied, because they are looked
        ' up by that model.
        If UGByManuf(Rno) Then
            GetChamberSpecs(UGModel(Rno))
        End If

        MBtmElev(Rno) = MBtmElev(RnoCopy)

        For X = 0 To Grows
            For Y = 0 To 3
                Stg(Y, X, Rno) = Stg(Y, X, RnoCopy)
                Elev(Y, X, Rno) = Elev(Y, X, RnoCopy)
                Cnt(Y, X, Rno) = Cnt(Y, X, RnoCopy)
                Ins(Y, X, Rno) = Ins(Y, X, RnoCopy)
                Ts(Y, X, Rno) = Ts(Y, X, RnoCopy)
            Next
        Next
        For X = 0 To PondPts
            Stag(X, Rno) = Stag(X, RnoCopy)
            Ele(X, Rno) = Ele(X, RnoCopy)
            Cta(X, Rno) = Cta(X, RnoCopy)
            Inst(X, Rno) = Inst(X, RnoCopy)
            Acst(X, Rno) = Acst(X, RnoCopy)
        Next
        CurrentTopOfPond(Rno) = CurrentTopOfPond(RnoCopy)
        For X = 1 To MaxOutlets
            CSR(X, Rno) = CSR(X, RnoCopy)
            CSS(X, Rno) = CSS(X, RnoCopy)
            CSN(X, Rno) = CSN(X, RnoCopy)
            CSI(X, Rno) = CSI(X, RnoCopy)
            CSRP(X, Rno) = CSRP(X, RnoCopy)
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
        Next
        ExfilRate(Rno) = ExfilRate(RnoCopy)
        ExtractExfilOutflow(Rno) = ExtractExfilOutflow(RnoCopy)
        For X = 0 To PondPts
            KnownQ(X, Rno) = KnownQ(X, RnoCopy)
            Dis(X, Rno) = Dis(X, RnoCopy)
        Next

        StorageIndex = -1
        ' The first selected storage type wins, checked in the order contours, trapezoid,
        ' chambers, manual.
        For X = 0 To 3

            If StorageType(X, Rno) Then
                StorageIndex = X
                Select Case X
                    Case 0
                        PondContoursBut.IsChecked = True
                    Case 1
                        PondTrapezoidBut.IsChecked = True
                    Case 2
                        PondChambersBut.IsChecked = True
                    Case 3
                        PondManualBut.IsChecked = True
                End Select
                Exit For
            End If
        Next
        ' With no storage type selected, the pond falls back to contours and its top of pond is
        ' cleared.
        If StorageIndex = -1 Then
            StorageIndex = 0
            CurrentTopOfPond(Rno) = 0
            PondChambersBut.IsChecked = False
            PondManualBut.IsChecked = False : PondTrapezoidBut.IsChecked = False : PondContoursBut.IsChecked = True
            StorageIndex = 0
        End If
        SetupPondTab()

        ' Marks the project as changed so the pasted pond is saved.
        INeedSaved.ProjectFile = True
        ' Clearing the source means each Copy allows a single Paste.
        RnoCopy = 0

    End Sub
End Class
