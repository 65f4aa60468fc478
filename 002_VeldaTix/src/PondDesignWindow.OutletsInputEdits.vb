' Drives the outlet-device input grid of the pond design window and removes outlet devices. When
' the grid selection changes, the step buttons are enabled or disabled by outlet type and row, and
' blank cells get default values. After a cell edit on a user-defined rating, neighbouring KnownQ
' entries at index Rno are zeroed. Clearing resets the arrays for the current device at index Rno,
' then recomputes discharge and drawdown, rebuilds the output grid and plots, flags the project
' for saving and reloads the input grid.
Imports Microsoft.Win32
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Only for a "User" outlet: PT is the selected row minus 1, and X = PT * 10. The nine KnownQ
    ''' entries below X are zeroed, and so are the nine above X unless this is the last row. For
    ''' example, Selection.Row 3 gives PT 2 and X 20, which clears 11–19 and, if not last, 21–29.
    ''' Entry 20 itself is left alone.
    ''' </summary>
    Private Sub OutletsInputGrid_CellEditEnded(sender As Object, e As CellEditEventArgs) Handles OutletsInputGrid.CellEditEnded
        If OutletType = "User" Then
            Dim PT As Integer = OutletsInputGrid.Selection.Row - 1
            ' Selecting row 0 or 1 makes PT zero or negative, so nothing is cleared.
            If PT > 0 Then
                X = PT * 10
                For Y = X - 9 To X - 1
                    KnownQ(Y, Rno) = 0
                Next
                ' This compares against Rows.Count - 2, so the last data row skips the upper block
                ' and never writes KnownQ past its final ten-step band.
                If PT < OutletsInputGrid.Rows.Count - 2 Then
                    For Y = X + 1 To X + 9
                        KnownQ(Y, Rno) = 0
                    Next
                End If
            End If
        End If
    End Sub

    Private Sub OutletsInputGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles OutletsInputGrid.SelectionChanged
        ' Selection events can fire while the window is still building its controls, so nothing is
        ' touched until it has loaded.
        If Not IsLoaded Then Exit Sub
        Dim Row As Integer = OutletsInputGrid.Selection.Row
        Dim pt As Integer = 0
        Select Case OutletType
            Case "Culvert"
                ButIncrease.IsEnabled = False
                ButDecrease.IsEnabled = False
                ' For culverts, rows 2, 3, 5, 11 and 12 accept stepping with
                ' ButIncrease/ButDecrease. Rows 3, 4, 5, 6 and 9 are seeded with a default when
                ' they read as zero.
                Select Case Row
                    Case 2
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 3
                        ' Val returns 0 for blank or non-numeric text, so an empty cell also gets
                        ' a default. Here row 3 copies the value already in row 2.
                        If Val(OutletsInputGrid(Row, 0)) = 0 _
                        Then OutletsInputGrid(Row, 0) = OutletsInputGrid(2, 0)
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 4
                        If Val(OutletsInputGrid(Row, 0)) = 0 _
                        Then OutletsInputGrid(Row, 0) = "1"
                    Case 5
                        If Val(OutletsInputGrid(Row, 0)) = 0 _
                        Then OutletsInputGrid(Row, 0) = Format(Ele(0, Rno), UnitFormat)
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 6
                        If Val(OutletsInputGrid(Row, 0)) = 0 _
                        Then OutletsInputGrid(Row, 0) = Format(DefaultOrificeCoeff, "0.0#")
                    Case 9
                        If Val(OutletsInputGrid(Row, 0)) = 0 _
                        Then OutletsInputGrid(Row, 0) = Format(DefaultnValue, "0.000")
                    Case 11, 12
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                End Select
            Case "Riser"
                ButIncrease.IsEnabled = False
                ButDecrease.IsEnabled = False
                ' Riser stepping depends on RiserShape(Rno): Circular and Box allow rows 2–3,
                ' Sloped allows rows 2–5. Any other row exits with both buttons still disabled.
                Select Case RiserShape(Rno)
                    Case "Circular", "Box"
                        If Row <> 2 AndAlso Row <> 3 _
                        Then Exit Sub
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case "Sloped"
                        If Row <> 2 AndAlso _
                        Row <> 3 AndAlso _
                        Row <> 4 AndAlso _
                        Row <> 5 Then Exit Sub
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                End Select

            Case "Orifice"
                ButIncrease.IsEnabled = False
                ButDecrease.IsEnabled = False
                Select Case Row
                    Case 2
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 3
                        If Val(OutletsInputGrid(Row, 0)) = 0 _
                        Then OutletsInputGrid(Row, 0) = OutletsInputGrid(2, 0)
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 4
                        If Val(OutletsInputGrid(Row, 0)) = 0 _
                        Then OutletsInputGrid(Row, 0) = "1"
                    Case 5
                        If Val(OutletsInputGrid(Row, 0)) = 0 _
                        Then OutletsInputGrid(Row, 0) = Format(Ele(0, Rno) + 0.01 * SIFeetFactor, UnitFormat)
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 6
                        If Val(OutletsInputGrid(Row, 0)) = 0 _
                        Then OutletsInputGrid(Row, 0) = Format(DefaultOrificeCoeff, "0.0#")
                End Select

            Case "Weir"
                ButIncrease.IsEnabled = False
                ButDecrease.IsEnabled = False
                ' A Compound weir allows stepping on rows 2–5 with no default filling. Other weir
                ' types are handled row by row below.
                If OutletTypeCombo.SelectedItem = "Compound" Then
                    If Row >= 2 AndAlso Row <= 5 Then
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    End If
                Else
                    Select Case Row
                        Case 2
                            ButIncrease.IsEnabled = True
                            ButDecrease.IsEnabled = True
                        Case 3
                            ' Only the literal text "0" is replaced by "90". A blank cell is not
                            ' replaced here, because this check compares strings rather than using
                            ' Val.
                            If OutletTypeCombo.SelectedItem = "V-notch" _
                            And OutletsInputGrid(Row, 0) = "0" _
                            Then OutletsInputGrid(Row, 0) = "90"
                            ButIncrease.IsEnabled = True
                            ButDecrease.IsEnabled = True
                        Case 4
                            If OutletTypeCombo.SelectedItem = "V-notch" Then
                                Dim thetha As Double = Val(OutletsInputGrid(3, 0))
                                ' Row 4 is overwritten on every selection with 2.54 * tan(half the
                                ' row-3 angle, in radians). For example, 90 gives tan(45°) = 1 and
                                ' shows "2.54", while 60 gives 2.54 * 0.577 and shows "1.47".
                                thetha = 2.54 * System.Math.Tan(thetha * 0.5 * System.Math.PI / 180)
                                OutletsInputGrid(Row, 0) = Format(thetha, "0.00")
                            Else
                                ' In a single-line If, statements joined by a colon all belong to
                                ' Then, so both buttons are enabled only for Broad Crested.
                                If OutletTypeCombo.SelectedItem = "Broad Crested" _
                                Then ButIncrease.IsEnabled = True : ButDecrease.IsEnabled = True
                            End If
                    End Select
                End If

            Case "Perf"
                ButIncrease.IsEnabled = False
                ButDecrease.IsEnabled = False
                ' Perforated outlets use rows one lower than culverts: rows 1–4 step, and rows 2,
                ' 3 and 5 get defaults of 1, Ele(0, Rno) and DefaultOrificeCoeff.
                Select Case Row
                    Case 1
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 2
                        If Val(OutletsInputGrid(Row, 0)) = 0 _
                        Then OutletsInputGrid(Row, 0) = "1"
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 3
                        If Val(OutletsInputGrid(Row, 0)) = 0 _
                        Then OutletsInputGrid(Row, 0) = Format(Ele(0, Rno), UnitFormat)
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 4
                        ButIncrease.IsEnabled = True
                        ButDecrease.IsEnabled = True
                    Case 5
                        If Val(OutletsInputGrid(Row, 0)) = 0 _
                        Then OutletsInputGrid(Row, 0) = Format(DefaultOrificeCoeff, "0.0#")
                End Select
            ' User, Exfil and any unlisted type never allow stepping.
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
        ' Any pending drag or resize state is dropped before the modal confirmation box opens.
        If Resize = True Then IsDragging = False : Resize = False
        Dim Resp As Object = MessageBox.Show("Remove this " & OutletType & "?", _
        "Clear Outlet Device", MessageBoxButton.YesNo, MessageBoxImage.Question)
        ' Answering No leaves every array, grid and plot unchanged.
        If Resp = MessageBoxResult.No Then Exit Sub

        Select Case OutletType
            Case "Culvert"
                ' Only the device at CI = 1 triggers this check. If any index up to MaxOutlets has
                ' CSM or WSM set, the user is asked once more, and Exit For keeps it to a single
                ' prompt.
                If CI = 1 Then
                    For X = 1 To MaxOutlets
                        If CSM(X, Rno) = True _
                        Or WSM(X, Rno) = True _
                        Then
                            Resp = MessageBox.Show("Existing multi-stage outlets route thru this Culvert. " & _
                            "Removing will affect their output. Are you sure you want to remove?", _
                            "Clear Culvert", MessageBoxButton.YesNo, MessageBoxImage.Question)
                            If Resp = MessageBoxResult.No Then Exit Sub
                            Exit For
                        End If
                    Next
                End If
        End Select

        Select Case OutletType
            ' Culvert, Perf and Orifice share the culvert arrays at slot CI. The slot is zeroed
            ' but left flagged active, and for CI 2–4 the matching orifice menu header returns to
            ' its default label.
            Case "Culvert", "Perf", "Orifice"
                CulvShape(CI, Rno) = 0
                CSR(CI, Rno) = 0
                CSS(CI, Rno) = 0.0
                CSN(CI, Rno) = 0
                CSI(CI, Rno) = 0.0
                RL(CI, Rno) = 0
                SINV(CI, Rno) = 0
                NV(CI, Rno) = 0
                CSC(CI, Rno) = 0
                CSRPType(CI, Rno) = 0
                ActiveCulv(CI, Rno) = True
                CSM(CI, Rno) = False
                CulvType(CI, Rno) = Nothing
                Select Case CI
                    Case 2 : MenuOrif1.Header = "Orifice 1"
                    Case 3 : MenuOrif2.Header = "Orifice 2"
                    Case 4 : MenuOrif3.Header = "Orifice 3"
                End Select
            ' Riser and Weir share the WI slot of the weir arrays. Only Riser resets WSELUp, and
            ' only Weir restores a menu header, for WI 2–4.
            Case "Riser"
                WType(WI, Rno) = Nothing
                WSEL(WI, Rno) = 0.0
                WSELUp(WI, Rno) = 0
                WSL(WI, Rno) = 0.0
                WSEX(WI, Rno) = 0.0
                WSC(WI, Rno) = 0.0
                WSM(WI, Rno) = False
                ActiveWeir(WI, Rno) = True
                WType(WI, Rno) = Nothing
            Case "Weir"
                WType(WI, Rno) = Nothing
                WSEL(WI, Rno) = 0.0
                WSL(WI, Rno) = 0.0
                WSC(WI, Rno) = 0.0
                WSEX(WI, Rno) = 0.0
                WSM(WI, Rno) = False
                ActiveWeir(WI, Rno) = True
                WType(WI, Rno) = Nothing
                Select Case WI
                    Case 2 : MenuWeir1.Header = "Weir 1"
                    Case 3 : MenuWeir2.Header = "Weir 2"
                    Case 4 : MenuWeir3.Header = "Weir 3"
                End Select
            Case "Exfil"
                ExfilRate(Rno) = 0.0
                ExtractExfilOutflow(Rno) = True
            Case "User"
                ' The whole user rating is zeroed from index 0 through PondPts, inclusive.
                For X = 0 To PondPts
                    KnownQ(X, Rno) = 0
                Next
            Case "Tailwater"
                Tail(Rno) = 0
        End Select
        ' Discharge is recomputed with 0 first and drawdown is recomputed next. A tailwater pass
        ' follows only when Tail(Rno) is positive, so after clearing Tailwater only the zero pass
        ' runs.
        ComputeDischarge(Rno, 0)
        ComputeDrawDown(Rno)
        If Tail(Rno) > 0 Then
            ComputeDischarge(Rno, Tail(Rno))
        End If

        ' The output grid is rebuilt before plotting, so the plots and grid reflect the recomputed
        ' values.
        SetupOutletsOutputGrid()

        PlotStageDischarge()
        PlotNewSchematic()
        ' Only the plot whose radio button is checked is redrawn.
        If OutletTrialRadBut.IsChecked = True Then PlotTrialHyd()
        If OutletDrainTimeRadBut.IsChecked = True Then PlotDrainTime()

        ' After highlighting, every device toggle button is unchecked, so none stays selected for
        ' the removed device.
        HighlightOutletsButs()
        OutletsCulvBut.IsChecked = False
        OutletsRiserBut.IsChecked = False
        OutletsExfilBut.IsChecked = False
        OutletsPerfBut.IsChecked = False
        OutletsUserBut.IsChecked = False

        ' Marks the project as changed so it will be offered for saving.
        INeedSaved.ProjectFile = True
        ' This runs before SetupOutletsInput, so the input grid is rebuilt after the search for a
        ' remaining outlet.
        FindFirstExistingOutlet()
        SetupOutletsInput()
    End Sub

End Class
