' Handles mouse and menu events for the inlet, channel, weir, orifice and Hy pages of the main
' window, and also zooms the inlet section plot and copies, exports, saves or reports inlet
' results. Every type picker follows one pattern. Hover handlers paint a border in LineColor and
' restore it to the page canvas background. A MouseDown handler hit-tests the canvas under the
' pointer and maps the clicked image's Name to a type for the item indexed by InNo, ChNo, WrNo or
' OrNo. Only when the type really changes does it clear the calculated state and point count,
' rebuild the grids, replot and move the input-grid selection. These handlers share window-level
' fields such as MousePoint, result and the per-item type arrays, so the current index fields must
' already point at the item being edited.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Zooms the inlet section view by moving the four bounds xMin3, xMax3, yMin3 and yMax3
    ''' symmetrically, then redraws through PlotInSec. The wheel acts only while BtnInSection is
    ''' checked. Each notch moves each bound by 10% of the current extent, so the visible span grows
    ''' or shrinks by 20% per notch.
    ''' </summary>
    Private Sub CanvasIn_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles CanvasIn.MouseWheel
        If BtnInSection.IsChecked Then
            ' Set before any early exit, so even a refused zoom-in leaves this flag True.
            IsEditingSurface = True

            ' The extents are taken from the bounds before they change, so all four edges move by
            ' amounts based on the same pre-zoom span.
            Dx = xMax3 - xMin3
            Dy = yMax3 - yMin3

            ' A negative Delta widens the view. With xMin3 = 0 and xMax3 = 10 the extent is 10,
            ' the bounds become -1 and 11, and the next notch works from an extent of 12. A Delta
            ' of zero changes no bound but still replots.
            If e.Delta < 0 Then
                'Zoom out
                xMin3 = xMin3 - 0.1 * Dx
                xMax3 = xMax3 + 0.1 * Dx
                yMin3 = yMin3 - 0.1 * Dy
                yMax3 = yMax3 + 0.1 * Dy

            ElseIf e.Delta > 0 Then
                'zoom in
                If Dx <= 1 Or Dy <= 1 Then
                    ' Zooming in stops once either extent is 1 or less, which keeps repeated 20%
                    ' shrinking from collapsing the bounds. The beep is the only feedback and
                    ' nothing is redrawn.
                    Beep()
                    Exit Sub
                End If
                ' Zoom in: bounds of 0 and 10 become 1 and 9.
                xMin3 = xMin3 + 0.1 * Dx
                xMax3 = xMax3 - 0.1 * Dx
                yMin3 = yMin3 + 0.1 * Dy
                yMax3 = yMax3 - 0.1 * Dy
            End If

            PlotInSec()
        End If

    End Sub


    ''' <summary>
    ''' ExportGrid receives the grid's name as text rather than the control itself, so this string
    ''' has to match the control's name.
    ''' </summary>
    Private Sub MenuExportInGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportInGrid.Click
        ExportGrid("InOutputGrid")

    End Sub

    Private Sub MenuSaveInPlot_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveInPlot.Click
        ' Saving is skipped entirely when CheckTrial returns False.
        If CheckTrial() = False Then
            Exit Sub
        End If
        SaveChart("Inlet")
    End Sub

    Private Sub MenuCopyInGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyInGrid.Click
        ' The grid normally runs in CellRange mode. It is switched to Cell mode only for this
        ' programmatic whole-table selection and put back after the copy.
        InOutputGrid.SelectionMode = C1.WPF.FlexGrid.SelectionMode.Cell
        ' Selects from the first cell through the last row and the second-to-last column (Count -
        ' 2 is that column's index), so the final column is left out of the copied block.
        InOutputGrid.Select(0, 0, InOutputGrid.Rows.Count - 1, InOutputGrid.Columns.Count - 2, False)
        InOutputGrid.Copy()
        InOutputGrid.SelectionMode = C1.WPF.FlexGrid.SelectionMode.CellRange
        Msg = "Inlet Output Grid has been copied to the Windows Clipboard"
        MessageBox.Show(Msg, "Copy Output Table", MessageBoxButton.OK)

    End Sub

    ''' <summary>
    ''' Hover feedback for the picker images. Entering paints the surrounding border in LineColor;
    ''' leaving repaints it with the canvas background so it blends in. Every enter/leave pair below
    ''' follows this pattern.
    ''' </summary>
    Private Sub InImageCurb_MouseEnter(sender As Object, e As MouseEventArgs) Handles InImageCurb.MouseEnter
        InCurbBorder.BorderBrush = LineColor
    End Sub

    Private Sub InImageCurb_MouseLeave(sender As Object, e As MouseEventArgs) Handles InImageCurb.MouseLeave
        InCurbBorder.BorderBrush = CanvasIn.Background
    End Sub

    Private Sub InImageGrate_MouseEnter(sender As Object, e As MouseEventArgs) Handles InImageGrate.MouseEnter
        InGrateBorder.BorderBrush = LineColor

    End Sub

    Private Sub InImageGrate_MouseLeave(sender As Object, e As MouseEventArgs) Handles InImageGrate.MouseLeave
        InGrateBorder.BorderBrush = CanvasIn.Background
    End Sub

    Private Sub InImageCombo_MouseEnter(sender As Object, e As MouseEventArgs) Handles InImageCombo.MouseEnter
        InComboBorder.BorderBrush = LineColor

    End Sub

    Private Sub InImageCombo_MouseLeave(sender As Object, e As MouseEventArgs) Handles InImageCombo.MouseLeave
        InComboBorder.BorderBrush = CanvasIn.Background
    End Sub

    Private Sub InImageDropCurb_MouseEnter(sender As Object, e As MouseEventArgs) Handles InImageDropCurb.MouseEnter
        InDropCurbBorder.BorderBrush = LineColor

    End Sub

    Private Sub InImageDropCurb_MouseLeave(sender As Object, e As MouseEventArgs) Handles InImageDropCurb.MouseLeave
        InDropCurbBorder.BorderBrush = CanvasIn.Background
    End Sub

    Private Sub InImageDropGrate_MouseEnter(sender As Object, e As MouseEventArgs) Handles InImageDropGrate.MouseEnter
        InDropGrateBorder.BorderBrush = LineColor

    End Sub

    Private Sub InImageDropGrate_MouseLeave(sender As Object, e As MouseEventArgs) Handles InImageDropGrate.MouseLeave
        InDropGrateBorder.BorderBrush = CanvasIn.Background
    End Sub


    ''' <summary>
    ''' Builds a snapshot of the inlet canvas for the report viewer. Nothing happens while the
    ''' current inlet's type is still 0.
    ''' </summary>
    Private Sub btnReportIn_Click(sender As Object, e As RoutedEventArgs) Handles btnReportIn.Click
        If Inltype(InNo) = 0 Then
            Exit Sub
        End If
        InletImage = New Image

        ' The canvas is rendered at 96 DPI, the WPF device-independent unit, so one bitmap pixel
        ' matches one layout unit and an image sized to ActualWidth and ActualHeight shows it at
        ' on-screen size. CInt rounds any fractional size.
        Dim renderbitmap = New RenderTargetBitmap(CInt(CanvasIn.ActualWidth), CInt(CanvasIn.ActualHeight), 96D, 96D, PixelFormats.Pbgra32)
        renderbitmap.Render(CanvasIn)
        InletImage.Height = CanvasIn.ActualHeight
        InletImage.Width = CanvasIn.ActualWidth

        InletImage.Source = renderbitmap
        ' Report.Inlet is True only while the modal viewer is open. ShowDialog blocks until the
        ' window closes, and the flag is cleared right after.
        Report.Inlet = True

        Dim inwin As New ReportViewerWindow
        inwin.ShowDialog()
        Report.Inlet = False
    End Sub

    ''' <summary>
    ''' Type picker for the current inlet. The pointer is located relative to CanvasIn, and
    ''' hit-testing that canvas returns the topmost visual there. Only an Image counts, and its Name
    ''' selects the new Intyp value.
    ''' </summary>
    Private Sub InStackPanel_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles InStackPanel.MouseDown
        MousePoint = Mouse.GetPosition(CanvasIn)
        result = VisualTreeHelper.HitTest(CanvasIn, MousePoint)
        Dim tag As String = ""
        If result.VisualHit.GetType Is GetType(Image) Then
            tag = CStr(result.VisualHit.GetValue(NameProperty))
            Select Case tag
                Case "InImageCurb"
                    ' Clicking the type already in use exits here, so the reset below runs only on
                    ' a real change and leaves the existing inputs alone otherwise.
                    If Inltype(InNo) = Intyp.Curb Then
                        Exit Sub
                    Else
                        Inltype(InNo) = Intyp.Curb
                    End If
                Case "InImageGrate"
                    If Inltype(InNo) = Intyp.Grate Then
                        Exit Sub
                    Else
                        Inltype(InNo) = Intyp.Grate
                    End If
                Case "InImageCombo"
                    If Inltype(InNo) = Intyp.Combo Then
                        Exit Sub
                    Else
                        Inltype(InNo) = Intyp.Combo
                    End If

                Case "InImageDropCurb"
                    If Inltype(InNo) = Intyp.SlDrop Then
                        Exit Sub
                    Else
                        Inltype(InNo) = Intyp.SlDrop
                    End If
                Case "InImageDropGrate"
                    If Inltype(InNo) = Intyp.GrDrop Then
                        Exit Sub
                    Else
                        Inltype(InNo) = Intyp.GrDrop
                    End If
            End Select

            ' A type change invalidates earlier results. The calculated flag and point count are
            ' cleared, then the group rows, input grid, output grid, plot and list are rebuilt in
            ' this order. NPointsIn is zeroed before UpdateInOutputGrid, so that refresh sees no
            ' computed points.
            InCurrentCalc(InNo) = False
            SetupInletGroupRows()
            UpdateInInputGrid()
            NPointsIn(InNo) = 0
            UpdateInOutputGrid()
            ' Clears the flag that the wheel zoom sets, before PlotDirectorIn redraws.
            IsEditingSurface = False
            PlotDirectorIn()
            UpdateInList()

            ' Moves the input-grid selection to a starting row that depends on the type: row 4 for
            ' SlDrop and row 2 for every other type.
            If Inltype(InNo) = Intyp.SlDrop Then
                InInputGrid.Select(4, 0, False)
            Else
                InInputGrid.Select(2, 0, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Channel picker hover handlers. The first two are attached to the images and the rest to the
    ''' borders themselves, but each one recolors the matching border against CanvasCh's background.
    ''' </summary>
    Private Sub ChImagePar_MouseEnter(sender As Object, e As MouseEventArgs) Handles ChImagePar.MouseEnter
        ChParBorder.BorderBrush = LineColor

    End Sub

    Private Sub ChImagePar_MouseLeave(sender As Object, e As MouseEventArgs) Handles ChImagePar.MouseLeave
        ChParBorder.BorderBrush = CanvasCh.Background
    End Sub

    Private Sub ChImageTrap_MouseEnter(sender As Object, e As MouseEventArgs) Handles ChImageTrap.MouseEnter
        ChTrapBorder.BorderBrush = LineColor

    End Sub

    Private Sub ChImageTrap_MouseLeave(sender As Object, e As MouseEventArgs) Handles ChImageTrap.MouseLeave
        ChTrapBorder.BorderBrush = CanvasCh.Background
    End Sub


    Private Sub ChRectBorder_MouseEnter(sender As Object, e As MouseEventArgs) Handles ChRectBorder.MouseEnter
        ChRectBorder.BorderBrush = LineColor

    End Sub

    Private Sub ChRectBorder_MouseLeave(sender As Object, e As MouseEventArgs) Handles ChRectBorder.MouseLeave
        ChRectBorder.BorderBrush = CanvasCh.Background
    End Sub

    Private Sub ChTriangBorder_MouseEnter(sender As Object, e As MouseEventArgs) Handles ChTriangBorder.MouseEnter
        ChTriangBorder.BorderBrush = LineColor

    End Sub

    Private Sub ChTriangBorder_MouseLeave(sender As Object, e As MouseEventArgs) Handles ChTriangBorder.MouseLeave
        ChTriangBorder.BorderBrush = CanvasCh.Background
    End Sub


    Private Sub ChUserDefBorder_MouseEnter(sender As Object, e As MouseEventArgs) Handles ChUserDefBorder.MouseEnter
        ChUserDefBorder.BorderBrush = LineColor

    End Sub

    Private Sub ChUserDefBorder_MouseLeave(sender As Object, e As MouseEventArgs) Handles ChUserDefBorder.MouseLeave
        ChUserDefBorder.BorderBrush = CanvasCh.Background
    End Sub

    Private Sub ChCirPBorder_MouseEnter(sender As Object, e As MouseEventArgs) Handles ChCirPBorder.MouseEnter
        ChCirPBorder.BorderBrush = LineColor

    End Sub

    Private Sub ChCirPBorder_MouseLeave(sender As Object, e As MouseEventArgs) Handles ChCirPBorder.MouseLeave
        ChCirPBorder.BorderBrush = CanvasCh.Background
    End Sub

    Private Sub ChRectPBorder_MouseEnter(sender As Object, e As MouseEventArgs) Handles ChRectPBorder.MouseEnter
        ChRectPBorder.BorderBrush = LineColor

    End Sub

    Private Sub ChRectPBorder_MouseLeave(sender As Object, e As MouseEventArgs) Handles ChRectPBorder.MouseLeave
        ChRectPBorder.BorderBrush = CanvasCh.Background
    End Sub

    Private Sub ChEllipPBorder_MouseEnter(sender As Object, e As MouseEventArgs) Handles ChEllipPBorder.MouseEnter
        ChEllipPBorder.BorderBrush = LineColor

    End Sub

    Private Sub ChEllipPBorder_MouseLeave(sender As Object, e As MouseEventArgs) Handles ChEllipPBorder.MouseLeave
        ChEllipPBorder.BorderBrush = CanvasCh.Background
    End Sub

    Private Sub ChArchPBorder_MouseEnter(sender As Object, e As MouseEventArgs) Handles ChArchPBorder.MouseEnter
        ChArchPBorder.BorderBrush = LineColor

    End Sub

    Private Sub ChArchPBorder_MouseLeave(sender As Object, e As MouseEventArgs) Handles ChArchPBorder.MouseLeave
        ChArchPBorder.BorderBrush = CanvasCh.Background
    End Sub

    ''' <summary>
    ''' Channel type picker. It works like the inlet picker: the clicked image's Name is mapped to a
    ''' ChannelType for ChNo, and the handler leaves early when that type is already set.
    ''' </summary>
    Private Sub ChStackPanel_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles ChStackPanel.MouseDown
        MousePoint = Mouse.GetPosition(CanvasCh)
        result = VisualTreeHelper.HitTest(CanvasCh, MousePoint)
        Dim tag As String = ""
        If result.VisualHit.GetType Is GetType(Image) Then
            tag = CStr(result.VisualHit.GetValue(NameProperty))

            Select Case tag

                Case "ChImageRect"
                    If ChType(ChNo) = ChannelType.Rectangular Then
                        Exit Sub
                    Else
                        ChType(ChNo) = ChannelType.Rectangular
                    End If

                Case "ChImageTrap"
                    If ChType(ChNo) = ChannelType.Trapez Then
                        Exit Sub
                    Else
                        ChType(ChNo) = ChannelType.Trapez
                    End If

                Case "ChImageTriang"
                    If ChType(ChNo) = ChannelType.Triang Then
                        Exit Sub
                    Else
                        ChType(ChNo) = ChannelType.Triang
                    End If

                Case "ChImageUserDef"
                    If ChType(ChNo) = ChannelType.UserDef Then
                        Exit Sub
                    Else
                        ChType(ChNo) = ChannelType.UserDef
                    End If

                Case "ChImagePar"
                    If ChType(ChNo) = ChannelType.Parabolic Then
                        Exit Sub
                    Else
                        ChType(ChNo) = ChannelType.Parabolic
                    End If

                Case "ChImageCirP"
                    If ChType(ChNo) = ChannelType.CircleP Then
                        Exit Sub
                    Else
                        ChType(ChNo) = ChannelType.CircleP
                    End If

                Case "ChImageRectP"
                    If ChType(ChNo) = ChannelType.RectP Then
                        Exit Sub
                    Else
                        ChType(ChNo) = ChannelType.RectP
                    End If

                Case "ChImageElliptP"
                    If ChType(ChNo) = ChannelType.EllipseP Then
                        Exit Sub
                    Else
                        ChType(ChNo) = ChannelType.EllipseP
                    End If

                Case "ChImageArchP"
                    If ChType(ChNo) = ChannelType.ArchP Then
                        Exit Sub
                    Else
                        ChType(ChNo) = ChannelType.ArchP
                    End If

            End Select

            ' On a change, the calculated flag is cleared and NPointsCh is zeroed between the
            ' input and output grid refreshes, so the output refresh sees no computed points.
            ChCurrentCalc(ChNo) = False
            UpdateChInputGrid()
            NPointsCh(ChNo) = 0
            UpdateChOutputGrid()

            ' Zeroes both columns of StaEl for entries 1 through MaxUserPts of the current
            ' channel, so the new type starts from zeroed entries; entry 0 is not touched.
            ' SharedIndex is not declared here, and after the loop it holds MaxUserPts + 1 for any
            ' other code that reads it.
            For SharedIndex = 1 To MaxUserPts
                StaEl(SharedIndex, 0, ChNo) = 0.0!
                StaEl(SharedIndex, 1, ChNo) = 0.0!
            Next

            PlotDirectorCh()
            UpdateChList()

            ' Chooses the input-grid row to focus from the numeric type value: row 3 for types 1,
            ' 2, 4, 5, 7, 8 and 9, row 4 for type 3, and row 6 for type 6. Any other value leaves
            ' the selection where it is.
            Select Case ChType(ChNo)
                Case 1, 5
                    ChInputGrid.Select(3, 0, False)
                Case 2
                    ChInputGrid.Select(3, 0, False)
                Case 3
                    ChInputGrid.Select(4, 0, False)
                Case 4
                    ChInputGrid.Select(3, 0, False)
                Case 6
                    ChInputGrid.Select(6, 0, False)
                Case 7, 8, 9
                    ChInputGrid.Select(3, 0, False)
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Weir type picker. It hit-tests CanvasWr the same way and maps the clicked image's Name to a
    ''' WeirType for WrNo, leaving early when nothing changes.
    ''' </summary>
    Private Sub WrWrapPanel_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles WrWrapPanel.MouseDown
        MousePoint = Mouse.GetPosition(CanvasWr)
        result = VisualTreeHelper.HitTest(CanvasWr, MousePoint)
        Dim tag As String = ""
        If result.VisualHit.GetType Is GetType(Image) Then
            tag = CStr(result.VisualHit.GetValue(NameProperty))
            Select Case tag
                Case "WrImageRectSh"
                    If WrType(WrNo) = WeirType.RectSharp Then
                        Exit Sub
                    Else
                        WrType(WrNo) = WeirType.RectSharp
                    End If
                Case "WrImageRectBr"
                    If WrType(WrNo) = WeirType.RectBroad Then
                        Exit Sub
                    Else
                        WrType(WrNo) = WeirType.RectBroad
                    End If
                Case "WrImageTrap"
                    If WrType(WrNo) = WeirType.Trapez Then
                        Exit Sub
                    Else
                        WrType(WrNo) = WeirType.Trapez
                    End If


                Case "WrImageVn"
                    If WrType(WrNo) = WeirType.VnCrest Then
                        Exit Sub
                    Else
                        WrType(WrNo) = WeirType.VnCrest
                    End If

                Case "WrImageCpnd"
                    If WrType(WrNo) = WeirType.Compound Then
                        Exit Sub
                    Else
                        WrType(WrNo) = WeirType.Compound
                    End If

            End Select

            ' Applies defaults for the newly chosen weir type; matching clicks have already exited
            ' above. A Trapez with a zero side slope gets slope 0.25 and coefficient Ccip, while a
            ' Trapez whose slope is already nonzero gets SharpCrestedWeirCoeff. VnCrest only
            ' zeroes the crest length and keeps whatever coefficient was there.
            Select Case WrType(WrNo)
                Case WeirType.RectSharp
                    WrCoeff(WrNo) = SharpCrestedWeirCoeff
                Case WeirType.RectBroad
                    WrCoeff(WrNo) = BroadCrestedWeirCoeff
                Case WeirType.Trapez
                    If WrSideSlope(WrNo) = 0.0 Then
                        WrSideSlope(WrNo) = 0.25!
                        WrCoeff(WrNo) = Ccip
                    Else
                        WrCoeff(WrNo) = SharpCrestedWeirCoeff
                    End If
                Case WeirType.VnCrest
                    WrCrestLen(WrNo) = 0.0!
                Case WeirType.Compound
                    WrCoeff(WrNo) = SharpCrestedWeirCoeff

            End Select

            ' Same reset order as the other pickers: the calculated flag is cleared, and NPointsWr
            ' is zeroed before the output grid refresh and the replot.
            WrCurrentCalc(WrNo) = False
            UpdateWrInputGrid()
            NPointsWr(WrNo) = 0
            UpdateWrOutputGrid()
            PlotDirectorWr()
            UpdateWrList()
            ' Focus goes to input row 4 for VnCrest and to row 3 for every other weir type.
            Select Case WrType(WrNo)
                Case WeirType.RectSharp, WeirType.RectBroad
                    WrInputGrid.Select(3, 0, False)
                Case WeirType.Trapez
                    WrInputGrid.Select(3, 0, False)
                Case WeirType.VnCrest
                    WrInputGrid.Select(4, 0, False)
                Case WeirType.Compound
                    WrInputGrid.Select(3, 0, False)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Weir and orifice picker borders use the same hover pattern, each restoring to its own page
    ''' canvas background.
    ''' </summary>
    Private Sub WrBorderCpnd_MouseEnter(sender As Object, e As MouseEventArgs) Handles WrBorderCpnd.MouseEnter
        WrBorderCpnd.BorderBrush = LineColor

    End Sub

    Private Sub WrBorderCpnd_MouseLeave(sender As Object, e As MouseEventArgs) Handles WrBorderCpnd.MouseLeave
        WrBorderCpnd.BorderBrush = CanvasWr.Background
    End Sub


    Private Sub WrBorderRectSh_MouseEnter(sender As Object, e As MouseEventArgs) Handles WrBorderRectSh.MouseEnter
        WrBorderRectSh.BorderBrush = LineColor

    End Sub

    Private Sub WrBorderRectSh_MouseLeave(sender As Object, e As MouseEventArgs) Handles WrBorderRectSh.MouseLeave
        WrBorderRectSh.BorderBrush = CanvasWr.Background
    End Sub

    Private Sub WrBorderRectBr_MouseEnter(sender As Object, e As MouseEventArgs) Handles WrBorderRectBr.MouseEnter
        WrBorderRectBr.BorderBrush = LineColor

    End Sub

    Private Sub WrBorderRectBr_MouseLeave(sender As Object, e As MouseEventArgs) Handles WrBorderRectBr.MouseLeave
        WrBorderRectBr.BorderBrush = CanvasWr.Background
    End Sub


    Private Sub WrBorderTrap_MouseEnter(sender As Object, e As MouseEventArgs) Handles WrBorderTrap.MouseEnter
        WrBorderTrap.BorderBrush = LineColor

    End Sub

    Private Sub WrBorderTrap_MouseLeave(sender As Object, e As MouseEventArgs) Handles WrBorderTrap.MouseLeave
        WrBorderTrap.BorderBrush = CanvasWr.Background
    End Sub

    Private Sub WrBorderVn_MouseEnter(sender As Object, e As MouseEventArgs) Handles WrBorderVn.MouseEnter
        WrBorderVn.BorderBrush = LineColor

    End Sub

    Private Sub WrBorderVn_MouseLeave(sender As Object, e As MouseEventArgs) Handles WrBorderVn.MouseLeave
        WrBorderVn.BorderBrush = CanvasWr.Background
    End Sub

    Private Sub OrBorderCir_MouseEnter(sender As Object, e As MouseEventArgs) Handles OrBorderCir.MouseEnter
        OrBorderCir.BorderBrush = LineColor

    End Sub

    Private Sub OrBorderCir_MouseLeave(sender As Object, e As MouseEventArgs) Handles OrBorderCir.MouseLeave
        OrBorderCir.BorderBrush = CanvasOr.Background
    End Sub

    Private Sub OrBorderRect_MouseEnter(sender As Object, e As MouseEventArgs) Handles OrBorderRect.MouseEnter
        OrBorderRect.BorderBrush = LineColor

    End Sub

    Private Sub OrBorderRect_MouseLeave(sender As Object, e As MouseEventArgs) Handles OrBorderRect.MouseLeave
        OrBorderRect.BorderBrush = CanvasOr.Background
    End Sub

    Private Sub OrBorderPlate_MouseEnter(sender As Object, e As MouseEventArgs) Handles OrBorderPlate.MouseEnter
        OrBorderPlate.BorderBrush = LineColor

    End Sub

    Private Sub OrBorderPlate_MouseLeave(sender As Object, e As MouseEventArgs) Handles OrBorderPlate.MouseLeave
        OrBorderPlate.BorderBrush = CanvasOr.Background
    End Sub

    ''' <summary>
    ''' Orifice type picker. Besides the usual reset it zeroes OryMinAdjust for the current orifice
    ''' before replotting, and it focuses input row 3 for every type.
    ''' </summary>
    Private Sub OrWrapPanel_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles OrWrapPanel.MouseDown
        MousePoint = Mouse.GetPosition(CanvasOr)
        result = VisualTreeHelper.HitTest(CanvasOr, MousePoint)
        Dim tag As String = ""
        If result.VisualHit.GetType Is GetType(Image) Then
            tag = CStr(result.VisualHit.GetValue(NameProperty))
            Select Case tag
                Case "OrImageCir"
                    If OrType(OrNo) = OrifType.Circular Then
                        Exit Sub
                    Else
                        OrType(OrNo) = OrifType.Circular
                    End If
                Case "OrImageRect"
                    If OrType(OrNo) = OrifType.Rectangular Then
                        Exit Sub
                    Else
                        OrType(OrNo) = OrifType.Rectangular
                    End If

                Case "OrImagePlate"
                    If OrType(OrNo) = OrifType.PlateEd Then
                        Exit Sub
                    Else
                        OrType(OrNo) = OrifType.PlateEd
                    End If

            End Select

            OrCurrentCalc(OrNo) = False
            UpdateOrifInputGrid()
            NPointsOr(OrNo) = 0
            UpdateOrifOutputGrid()
            OryMinAdjust(OrNo) = 0.0!
            PlotDirectorOr()
            UpdateOrList()
            OrInputGrid.Select(3, 0, False)
        End If

    End Sub

    ''' <summary>
    ''' Opens WindowIDF modally. The input grid, plot and output grid are refreshed only after the
    ''' dialog closes, so they show the state as it stands then.
    ''' </summary>
    Private Sub btnPrecipHy_Click(sender As Object, e As RoutedEventArgs) Handles btnPrecipHy.Click

        Dim idfwin As New WindowIDF
        idfwin.ShowDialog()
        UpdateHyInputGrid()
        PlotHy()
        UpdateHyOutputGrid()

    End Sub


    ''' <summary>
    ''' Keeps the selection off rows 2, 7, 9 and 11 of HyInputGrid. LastRow, saved by
    ''' SelectionChanging before the move, gives the direction. Moving down from row 1 onto row 2
    ''' gives 2 &gt; 1, so row 3 is selected; moving up from row 3 onto row 2 selects row 1. No row
    ''' next to a skipped row is itself skipped, so one step always lands on an allowed row.
    ''' </summary>
    Private Sub HyInputGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles HyInputGrid.SelectionChanged
        Dim row As Integer = HyInputGrid.Selection.TopRow
        If row = 2 _
            Or row = 7 _
            Or row = 9 _
            Or row = 11 Then
            Select Case row
                Case Is > LastRow
                    HyInputGrid.Select(row + 1, 0)
                    row = row + 1
                Case Else
                    HyInputGrid.Select(row - 1, 0)
                    row = row - 1
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Records the top row before the selection moves, for the direction test in SelectionChanged.
    ''' </summary>
    Private Sub HyInputGrid_SelectionChanging(sender As Object, e As CellRangeEventArgs) Handles HyInputGrid.SelectionChanging
        LastRow = HyInputGrid.Selection.TopRow

    End Sub

    ''' <summary>
    ''' Switches the Hy page to the item picked in HydList and refreshes both grids and the plot for
    ''' it.
    ''' </summary>
    Private Sub HydList_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles HydList.SelectionChanged
        ' Selection events that arrive before the window has loaded are ignored, so the grid and
        ' plot updates never run on a half-built window.
        If Me.IsLoaded = False Then
            Exit Sub
        End If

        ' SelectedIndex is -1 when nothing is selected, which would give HyNo = 0, so that case is
        ' skipped.
        If HydList.SelectedIndex < 0 Then
            Exit Sub
        End If

        ' The list index is zero-based and HyNo is one-based: index 0 selects item 1.
        HyNo = HydList.SelectedIndex + 1
        UpdateHyInputGrid()
        UpdateHyOutputGrid()
        PlotHy()
    End Sub
End Class
