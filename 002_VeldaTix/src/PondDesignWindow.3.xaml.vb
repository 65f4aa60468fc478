Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Private Sub OutletsInputGrid_BeginningEdit(sender As Object, e As CellEditEventArgs) Handles OutletsInputGrid.BeginningEdit
        ' Cells holding a control or a Boolean are not opened for text editing.
        Dim C As Control = TryCast(OutletsInputGrid(e.Row, e.Column), Control)
        If Not IsNothing(C) Then e.Cancel = True
        Dim Value As Object = OutletsInputGrid(e.Row, e.Column)
        If TypeOf Value Is Boolean Then
            e.Cancel = True
        End If
    End Sub
    Private Sub OutletsInputGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles OutletsInputGrid.SelectionChanged
        ' Selection can change before the window has loaded. Defaults are written into the grid
        ' only after it has.
        If Not IsLoaded Then Exit Sub
        Dim J As Integer = OutletsInputGrid.Selection.Row
        ' Every value is read from and written to column 0 of the selected row.
        Dim I As Integer = 0

        Select Case OutletType
            Case "Culvert"
                ButIncrease.IsEnabled = False
                ButDecrease.IsEnabled = False
                Select Case J
                    Case 1
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 2
                        ' Val returns 0 for empty or non-numeric text, so any such cell is treated
                        ' as unset and gets its default. Row 2 starts as a copy of row 1.
                        If Val(OutletsInputGrid(J, I)) = 0 Then OutletsInputGrid(J, I) = OutletsInputGrid(1, I)
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 3
                        If Val(OutletsInputGrid(J, I)) = 0 Then OutletsInputGrid(J, I) = "1"
                    Case 4
                        If Val(OutletsInputGrid(J, I)) = 0 Then OutletsInputGrid(J, I) = Format(Ele(0, Rno), UnitFormat)
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 5
                        ' Val("(Optional)") is 0, so this placeholder is written again on every
                        ' visit until a number replaces it.
                        If Val(OutletsInputGrid(J, I)) = 0 Then OutletsInputGrid(J, I) = "(Optional)"
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 6
                        If Val(OutletsInputGrid(J, I)) = 0 Then OutletsInputGrid(J, I) = Format(DefaultOrificeCoeff, "0.0#")
                    Case 9
                        If Val(OutletsInputGrid(J, I)) = 0 Then OutletsInputGrid(J, I) = Format(DefaultnValue, "0.000")
                End Select
            Case "Riser"
                ButIncrease.IsEnabled = False
                ButDecrease.IsEnabled = False
                ' For a riser, which rows allow stepping depends on RiserShape(Rno): rows 2 to 3
                ' for circular and box, rows 2 to 5 for sloped.
                Select Case RiserShape(Rno)
                    Case "Circular", "Box"
                        Select Case J
                            Case 2, 3
                                ButIncrease.IsEnabled = True
                                ButDecrease.IsEnabled = True
                        End Select
                    Case "Sloped"
                        Select Case J
                            Case 2, 3, 4, 5
                                ButIncrease.IsEnabled = True
                                ButDecrease.IsEnabled = True
                        End Select
                End Select

            Case "Orifice"
                ButIncrease.IsEnabled = False
                ButDecrease.IsEnabled = False
                Select Case J
                    Case 1
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 2
                        If Val(OutletsInputGrid(J, I)) = 0 Then OutletsInputGrid(J, I) = OutletsInputGrid(1, I)
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 3
                        If Val(OutletsInputGrid(J, I)) = 0 Then OutletsInputGrid(J, I) = "1"
                    Case 4
                        ' An orifice defaults to 0.01 × SIFeetFactor above Ele(0, Rno). With
                        ' Ele(0, Rno) = 100 and SIFeetFactor = 1, that is 100.01.
                        If Val(OutletsInputGrid(J, I)) = 0 Then OutletsInputGrid(J, I) = Format(Ele(0, Rno) + 0.01 * SIFeetFactor, UnitFormat)
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 5
                        If Val(OutletsInputGrid(J, I)) = 0 Then OutletsInputGrid(J, I) = Format(DefaultOrificeCoeff, "0.0#")
                End Select
            Case "Weir"
                ButIncrease.IsEnabled = False
                ButDecrease.IsEnabled = False
                Select Case J
                    Case 2
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 3
                        ' The angle defaults to 90 only when the cell text is exactly "0"; an
                        ' empty cell is left alone here.
                        If ShapeCombo.SelectedItem = "V-notch" And OutletsInputGrid(J, I) = "0" Then OutletsInputGrid(J, I) = "90"
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 4
                        If ShapeCombo.SelectedItem = "V-notch" Then
                            Dim d As Double
                            d = Val(OutletsInputGrid(3, I))
                            ' The V-notch value in row 4 is derived from the angle in row 3 as
                            ' 2.54 × tan(angle / 2), so a 90° notch gives 2.54 and a 60° notch
                            ' gives 1.47. It is rewritten every time row 4 is selected, and its
                            ' step buttons stay disabled.
                            d = 2.54 * Math.Tan(d * 0.5 * Math.PI / 180.0)
                            OutletsInputGrid(J, I) = Format(d, "0.00")
                        ElseIf ShapeCombo.SelectedItem = "Broad Crested" Then
                            ButIncrease.IsEnabled = True
                            ButDecrease.IsEnabled = True
                        End If
                End Select
            Case "Perf"
                ButIncrease.IsEnabled = False
                ButDecrease.IsEnabled = False
                Select Case J
                    Case 1
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 2
                        If Val(OutletsInputGrid(J, I)) = 0 Then OutletsInputGrid(J, I) = OutletsInputGrid(1, I)
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 3
                        If Val(OutletsInputGrid(J, I)) = 0 Then OutletsInputGrid(J, I) = "1"
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 4
                        If Val(OutletsInputGrid(J, I)) = 0 Then OutletsInputGrid(J, I) = Format(Ele(0, Rno), UnitFormat)
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 5
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 6
                        If Val(OutletsInputGrid(J, I)) = 0 Then OutletsInputGrid(J, I) = Format(DefaultOrificeCoeff, "0.0#")
                End Select
            Case "User"
                ButIncrease.IsEnabled = False
                ButDecrease.IsEnabled = False
            Case "Exfil"
                ButIncrease.IsEnabled = False
                ButDecrease.IsEnabled = False
            Case Else
                ButIncrease.IsEnabled = False
                ButDecrease.IsEnabled = False
        End Select
    End Sub

    Private Sub OutletsClearBut_Click(sender As Object, e As RoutedEventArgs) Handles OutletsClearBut.Click
        ' A resize still in progress is ended before the confirmation box takes focus.
        If Resize Then
            IsDragging = False
            Resize = False
        End If
        If OutletSchematicRadBut.IsChecked Then PlotNewSchematic()

        Dim Message As Object = MessageBox.Show("Remove this " & OutletType & "?", "Clear Outlet Device", MessageBoxButton.YesNo, MessageBoxImage.Question)
        If Message = MessageBoxResult.No Then Exit Sub

        Select Case OutletType
            Case "Culvert"
                If CI = 1 Then
                    ' This prompt repeats for every X where either flag is set. A single No
                    ' cancels the whole removal, and nothing has been cleared at that point.
                    For X = 1 To MaxOutlets
                        If CSM(X, Rno) Or WSM(X, Rno) Then
                            Message = MessageBox.Show("Existing multi-stage outlets route thru this culvert. Removing will affect their output. Are you sure you want to remove?", "Clear Outlet Device", MessageBoxButton.YesNo, MessageBoxImage.Question)
                            If Message = MessageBoxResult.No Then Exit Sub
                        End If
                    Next X
                End If
        End Select

        Select Case OutletType
            Case "Culvert", "Orifice", "Perf"
                CSR(CI, Rno) = 0
                CSS(CI, Rno) = 0
                CSN(CI, Rno) = 0
                CSI(CI, Rno) = 0
                RL(CI, Rno) = 0
                SINV(CI, Rno) = 0
                NV(CI, Rno) = 0
                CSC(CI, Rno) = 0
                ' After clearing, the slot is set back to active with no multi-stage flag, so only
                ' the stored values are reset.
                ActiveCulv(CI, Rno) = True
                CSM(CI, Rno) = False
                CulvType(CI, Rno) = Nothing

                ' CI 2 to 4 are the three orifice slots. Their menu headers go back to the plain
                ' names once the slot is emptied.
                Select Case CI
                    Case 2
                        MenuOrif1.Header = "Orifice 1"
                    Case 3
                        MenuOrif2.Header = "Orifice 2"
                    Case 4
                        MenuOrif3.Header = "Orifice 3"
                End Select
            Case "Riser"
                WType(WI, Rno) = Nothing
                WSEL(WI, Rno) = 0
                ' Only the riser clears WSELUp; the weir branch leaves it as it is.
                WSELUp(WI, Rno) = 0
                WSL(WI, Rno) = 0
                WSEX(WI, Rno) = 0
                WSC(WI, Rno) = 0
                WSM(WI, Rno) = False
                ActiveWeir(WI, Rno) = True
                WType(WI, Rno) = Nothing
            Case "Weir"
                WType(WI, Rno) = Nothing
                WSEL(WI, Rno) = 0
                WSL(WI, Rno) = 0
                WSC(WI, Rno) = 0
                WSEX(WI, Rno) = 0
                WSM(WI, Rno) = False
                ActiveWeir(WI, Rno) = True
                WType(WI, Rno) = Nothing
                ' WI 2 to 4 are the three weir slots. Their menu headers are reset the same way as
                ' the orifices.
                Select Case WI
                    Case 2
                        MenuWeir1.Header = "Weir 1"
                    Case 3
                        MenuWeir2.Header = "Weir 2"
                    Case 4
                        MenuWeir3.Header = "Weir 3"
                End Select
            Case "Exfil"
                ExfilRate(Rno) = 0
                ' With the rate at 0, ExtractExfilOutflow is set back to True.
                ExtractExfilOutflow(Rno) = True
            Case "User"
                ' The bound is inclusive, so PondPts + 1 entries are zeroed, starting at 0.
                For X = 0 To PondPts
                    KnownQ(X, Rno) = 0
                Next X
            Case "Tailwater"
                Tail(Rno) = 0
        End Select

        ' Recomputing runs only after all of the arrays above are cleared, so the grids and plots
        ' show the pond without this device.
        ComputeDischarge()
        ComputeDrawDown()
        SetupOutletsOutputGrid()
        PlotStageDischarge()
        PlotNewSchematic()
        If OutletTrialRadBut.IsChecked Then PlotTrialHyd()
        If OutletDrainTimeRadBut.IsChecked Then PlotDrainTime()
        HighlightOutletsButs()
        OutletsCulvBut.IsChecked = False
        OutletsRiserBut.IsChecked = False
        OutletsExfilBut.IsChecked = False
        OutletsPerfBut.IsChecked = False
        OutletsUserBut.IsChecked = False

        ' Marks the project as changed, so it needs saving.
        INeedSaved.ProjectFile = True
        FindFirstExistingOutlet()
        SetupOutletsInput()

    End Sub

End Class
