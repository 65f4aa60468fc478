' Handles the Apply button of the pond design window. It reads the pond number, name and storage
' inputs from PondGrid and writes them into the per-pond arrays indexed by Rno. StorageIndex picks
' one of four input layouts: contours, trapezoid, chambers and manual. The first invalid cell
' selects itself and ends the handler, so any values already read stay stored. A good pass marks
' the storage type, sets the base elevation, runs the storage calculations for trapezoid and
' chambers, and then refreshes the buttons, tables, plots and combo.
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Private Sub PondApplyBut_Click(sender As Object, e As RoutedEventArgs) Handles PondApplyBut.Click

        Dim I As Integer

        ' Clears entry 0 of Qpk, Mstor and Mel for every active item from 1 to Idf. This runs
        ' before any validation, so it still happens when the handler exits early on bad input.
        For I = 1 To Idf
            If ActiveP(I) Then
                Qpk(0, I) = 0
                Mstor(0, I) = 0
                Mel(0, I) = 0
            End If
        Next I

        ' The contour menus start disabled here and are re-enabled only by the contour and manual
        ' cases, so they stay off for other storage types and after a failed validation.
        MenuPasteContours.IsEnabled = False
        MenuInsertContours.IsEnabled = False
        MenuDeleteContours.IsEnabled = False

        ' The combo is zero-based and the pond arrays are one-based, so the first entry maps to
        ' pond 1.
        Rno = PondNocmb.SelectedIndex + 1

        ' A name is required before anything is stored for the pond. The exit here comes after the
        ' reset loop and after the menus were disabled.
        If PondName.Text = "" Then
            MessageBox.Show("Please enter a Name for this pond", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            PondName.Focus()
            Exit Sub
        End If

        Rv(Rno) = PondName.Text
        ' ReloadPondCombo clears and rebuilds the items, which drops the current selection, so the
        ' pond is selected again right after.
        ReloadPondCombo()
        PondNocmb.SelectedIndex = Rno - 1
        Me.Title = "Pond No. " + Rno.ToString()
        If Rv(Rno) <> "" Then Me.Title = Me.Title + " : " + Rv(Rno)

        Select Case StorageIndex

            Case 0 'contours
                PondGrid(0, 0) = "Contours"
                ' Val turns blank or non-numeric text into 0, so an empty bottom elevation cell
                ' fails this check.
                If Val(PondGrid(1, 0)) <= 0 Then
                    MessageBox.Show("Pond Bottom Elevation must be > 0.", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    PondGrid.Focus()
                    PondGrid.Select(1, 0, True)

                    Exit Sub
                End If
                CBtmElev(Rno) = Val(PondGrid(1, 0))
                CVoids(Rno) = Val(PondGrid(2, 0))
                ' Voids outside the range (0, 100] fall back to 100. For example, 0 becomes 100,
                ' 150 becomes 100 and 35 stays 35.
                If CVoids(Rno) <= 0 Or CVoids(Rno) > 100 Then CVoids(Rno) = 100
                CVolumeBy(Rno) = CStr(OutletTypeCombo.SelectedItem)
                PondInputRadBut.IsChecked = True
                StorageType(StorageIndex, Rno) = True
                ' Slot 0 of Elev for this storage type and pond holds the bottom elevation that
                ' the stage table starts from.
                Elev(StorageIndex, 0, Rno) = CBtmElev(Rno)
                MenuPasteContours.IsEnabled = True
                MenuInsertContours.IsEnabled = True
                MenuDeleteContours.IsEnabled = True
                ' Scaling is turned off and the scale buttons are hidden for contour input. The
                ' manual case does the same.
                ImScaling = False
                ButScalePondUp.Visibility = Windows.Visibility.Hidden
                ButScalePondDn.Visibility = Windows.Visibility.Hidden
            Case 1 'trapezoid
                PondGrid(0, 0) = "Trapezoid"

                ' Each trapezoid field is checked and stored in grid row order, so a failure in a
                ' later row leaves the earlier rows already saved.
                If Val(PondGrid(1, 0)) <= 0 Then
                    MessageBox.Show("Pond Bottom Elevation must be > 0.", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    PondGrid.Focus()
                    PondGrid.Select(1, 0, True)

                    Exit Sub
                End If
                BtmBtmElev(Rno) = Val(PondGrid(1, 0))

                If Val(PondGrid(2, 0)) <= 0 Then
                    MessageBox.Show("Pond Bottom Length must be > 0.", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    PondGrid.Focus()
                    PondGrid.Select(2, 0, True)
                    Exit Sub
                End If
                BtmLength(Rno) = Val(PondGrid(2, 0))

                If Val(PondGrid(3, 0)) <= 0 Then
                    MessageBox.Show("Pond Bottom Width must be > 0.", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    PondGrid.Focus()
                    PondGrid.Select(3, 0, True)
                    Exit Sub
                End If
                BtmWidth(Rno) = Val(PondGrid(3, 0))

                ' Unlike the other dimensions, a side slope of 0 is accepted.
                If Val(PondGrid(4, 0)) < 0 Then
                    MessageBox.Show("Side Slope must be >= 0.", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    PondGrid.Focus()
                    PondGrid.Select(4, 0, True)
                    Exit Sub
                End If
                BtmSS(Rno) = Val(PondGrid(4, 0))

                If Val(PondGrid(5, 0)) <= 0 Then
                    MessageBox.Show("Pond Depth must be > 0.", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    PondGrid.Focus()
                    PondGrid.Select(5, 0, True)
                    Exit Sub
                End If
                BtmDepth(Rno) = Val(PondGrid(5, 0))


                BtmVoids(Rno) = Val(PondGrid(6, 0))
                If BtmVoids(Rno) <= 0 Or BtmVoids(Rno) > 100 Then BtmVoids(Rno) = 100
                StorageType(StorageIndex, Rno) = True
                Elev(StorageIndex, 0, Rno) = BtmBtmElev(Rno)
                ' CalcBBSSStorage runs only after all trapezoid dimensions and the base elevation
                ' are set. ComputeIntermediate then follows.
                CalcBBSSStorage()
                ComputeIntermediate()
            Case 2 'chambers
                IsEditingUGLay = False
                If UGByManuf(Rno) Then
                    ' The chamber count falls back to 1 when it is not in (0, 50000]. No message
                    ' is shown.
                    If Val(PondGrid(5, 0)) <= 0 Or Val(PondGrid(5, 0)) > 50000 Then
                        Nb(Rno) = 1

                    Else
                        Nb(Rno) = Val(PondGrid(5, 0))

                    End If
                    ' The row count falls back to 1 when it is 0 or less, or more than the chamber
                    ' count. For example, with Nb = 10 and 12 rows entered, UGRows becomes 1.
                    If Val(PondGrid(7, 0)) <= 0 Or Val(PondGrid(7, 0)) > Nb(Rno) Then
                        UGRows(Rno) = 1

                    Else
                        UGRows(Rno) = CInt(Val(PondGrid(7, 0)))

                    End If

                    If Val(PondGrid(8, 0)) < 0 Then
                        MessageBox.Show("Chamber spacing must be >= 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(8, 0, True)
                        Exit Sub
                    End If

                    UGSpacing(Rno) = Val(PondGrid(8, 0))

                    If Val(PondGrid(9, 0)) < 0 Then
                        MessageBox.Show("Stone Over Chamber must be >= 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(9, 0, True)

                        Exit Sub
                    Else
                        UGAbove(Rno) = Val(PondGrid(9, 0))

                    End If

                    If Val(PondGrid(10, 0)) < 0 Then
                        MessageBox.Show("Stone Under Chamber must be >= 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(10, 0, True)

                        Exit Sub
                    Else
                        UGBelow(Rno) = Val(PondGrid(10, 0))

                    End If

                    If Val(PondGrid(11, 0)) < 0 Then
                        MessageBox.Show("Stone Sides must be >= 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(11, 0, True)
                        Exit Sub
                    Else
                        UGSides(Rno) = Val(PondGrid(11, 0))

                    End If

                    If Val(PondGrid(12, 0)) < 0 Then
                        MessageBox.Show("Stone Ends must be >= 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(12, 0, True)
                        Exit Sub
                    Else
                        UGEnds(Rno) = Val(PondGrid(12, 0))

                    End If

                    UGVoids(Rno) = Val(PondGrid(13, 0))
                    ' In this branch a voids value of 0 is kept. Only values below 0 or above 100
                    ' fall back to 40.
                    If UGVoids(Rno) < 0 Or UGVoids(Rno) > 100 Then UGVoids(Rno) = 40


                    If Val(PondGrid(14, 0)) <= 0 Then
                        MessageBox.Show("Stone bottom elevation must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(14, 0, True)
                        Exit Sub
                    End If
                    UGEncElev(Rno) = Val(PondGrid(14, 0))
                    ' UGRise is not read from the grid in this branch, so the value already stored
                    ' for the pond is used. The stone height is the stone below, the rise and the
                    ' stone above, divided by InchesPerFt. If InchesPerFt is 12, then 6 + 30 + 6
                    ' gives 42 / 12 = 3.5.
                    UGEncHt(Rno) = (UGBelow(Rno) + UGRise(Rno) + UGAbove(Rno)) / InchesPerFt
                    ' The invert sits above the stone bottom by the stone below, converted the
                    ' same way. For example, 100 + 6 / 12 = 100.5.
                    UGInv(Rno) = UGEncElev(Rno) + UGBelow(Rno) / InchesPerFt

                    StorageType(StorageIndex, Rno) = True

                    ' For manufacturer chambers the stage table starts at the stone bottom, not at
                    ' the chamber invert.
                    Elev(StorageIndex, 0, Rno) = UGEncElev(Rno)

                    CalcUGStorManuf()
                    ComputeIntermediate()
                Else
                    PondGrid(0, 0) = "UG Chambers"

                    If Val(PondGrid(1, 0)) <= 0 Then
                        MessageBox.Show("Invert Elevation must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(1, 0, True)
                        Exit Sub
                    End If
                    UGInv(Rno) = Val(PondGrid(1, 0))

                    If Val(PondGrid(2, 0)) <= 0 Then
                        MessageBox.Show("Rise must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(2, 0, True)
                        Exit Sub
                    End If
                    UGRise(Rno) = Val(PondGrid(2, 0))

                    UGShape(Rno) = CType(cmbShape.SelectedItem, String)

                    ' A non-circular shape needs a positive span. A circular shape with a blank
                    ' span uses the rise as its span, so a 3 ft rise gives a 3 ft span.
                    If Val(PondGrid(4, 0)) <= 0 And UGShape(Rno) <> "Circular" Then
                        MessageBox.Show("Span must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(4, 0, True)
                        Exit Sub
                    Else
                        If Val(PondGrid(4, 0)) <= 0 And UGShape(Rno) = "Circular" Then
                            UGSpan(Rno) = UGRise(Rno)
                        Else
                            UGSpan(Rno) = Val(PondGrid(4, 0))
                        End If

                    End If

                    If Val(PondGrid(5, 0)) <= 0 Then
                        MessageBox.Show("Length must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(5, 0, True)
                        Exit Sub
                    End If
                    UGLength(Rno) = Val(PondGrid(5, 0))


                    ' The barrel count must be in (0, 500]. A value above 500 also shows this
                    ' message.
                    If Val(PondGrid(6, 0)) <= 0 Or Val(PondGrid(6, 0)) > 500 Then
                        MessageBox.Show("Number of Barrels must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(6, 0, True)
                        Exit Sub
                    End If
                    Nb(Rno) = Val(PondGrid(6, 0))

                    ' The slope is clamped to the range 0 to 99 instead of being rejected. For
                    ' example, -2 becomes 0 and 150 becomes 99.
                    If Val(PondGrid(7, 0)) < 0 Then
                        UGSlope(Rno) = 0
                    ElseIf Val(PondGrid(7, 0)) > 99 Then
                        UGSlope(Rno) = 99
                    Else
                        UGSlope(Rno) = Val(PondGrid(7, 0))
                    End If

                    ' The header flag is forced off for a single barrel. Otherwise it is read from
                    ' the grid cell with CBool.
                    If Nb(Rno) <= 1 Then
                        Header(Rno) = False
                    Else
                        Header(Rno) = CBool(PondGrid(8, 0))
                    End If


                    UGEncasement(Rno) = CBool(PondGrid(9, 0))

                    ' The three encasement checks apply only when encasement is on. The bottom
                    ' elevation, width and height are stored either way.
                    If Val(PondGrid(10, 0)) > UGInv(Rno) And UGEncasement(Rno) Then
                        MessageBox.Show("Encasement bottom elevation must be <= " + Format(UGInv(Rno), UnitFormat) + UnitFeet, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(10, 0, True)
                        Exit Sub
                    End If
                    UGEncElev(Rno) = Val(PondGrid(10, 0))

                    If Val(PondGrid(11, 0)) < UGSpan(Rno) And UGEncasement(Rno) Then
                        MessageBox.Show("Encasement Width must be >= Span", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(11, 0, True)
                        Exit Sub
                    End If
                    UGEncWidth(Rno) = Val(PondGrid(11, 0))

                    ' The encasement bottom plus its height must reach the chamber top, which is
                    ' the invert plus the rise. For example, 99 + 4 = 103 passes against 100 + 3 =
                    ' 103.
                    If Val(PondGrid(12, 0)) + UGEncElev(Rno) < UGInv(Rno) + UGRise(Rno) And UGEncasement(Rno) Then
                        MessageBox.Show("Top of Encasement is below top of chamber(s)", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(12, 0, True)
                        Exit Sub
                    End If

                    UGEncHt(Rno) = Val(PondGrid(12, 0))

                    UGVoids(Rno) = Val(PondGrid(13, 0))
                    If UGVoids(Rno) <= 0 Or UGVoids(Rno) > 100 Then UGVoids(Rno) = 40

                    StorageType(StorageIndex, Rno) = True
                    ' The stage table starts at the encasement bottom when encasement is on, and
                    ' at the chamber invert when it is off.
                    If UGEncasement(Rno) Then
                        Elev(StorageIndex, 0, Rno) = UGEncElev(Rno)
                    Else
                        Elev(StorageIndex, 0, Rno) = UGInv(Rno)
                    End If

                    ChamberColor.Color = Colors.DarkSlateGray
                    CalcUGStorage()
                    ComputeIntermediate()
                End If
            Case 3 'Manual
                PondInputRadBut.IsChecked = True
                PondGrid(0, 0) = "Manual"

                ' Only negative values are rejected here, so a manual bottom elevation of 0 is
                ' accepted.
                If Val(PondGrid(1, 0)) < 0 Then
                    MessageBox.Show("Pond Bottom Elevation must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    PondGrid.Focus()
                    PondGrid.Select(1, 0, True)

                    Exit Sub
                End If
                MBtmElev(Rno) = Val(PondGrid(1, 0))
                StorageType(StorageIndex, Rno) = True
                Elev(StorageIndex, 0, Rno) = MBtmElev(Rno)
                MenuPasteContours.IsEnabled = True
                MenuInsertContours.IsEnabled = True
                MenuDeleteContours.IsEnabled = True
                ImScaling = False
                ButScalePondUp.Visibility = Windows.Visibility.Hidden
                ButScalePondDn.Visibility = Windows.Visibility.Hidden
        End Select
        ' The schematic plan is redrawn only for trapezoid storage while tab 2 is showing.
        If PondTab.SelectedIndex = 2 And StorageIndex = 1 Then PlotPondSchematicPlan()

        'enable for trapezoid also
        If StorageIndex <> 0 And StorageIndex <> 3 Then
            NextStep3But.IsEnabled = True
        Else
            NextStep3But.IsEnabled = False
        End If

        ' Chamber drawings are refreshed only while tab 4 is showing. SectionView chooses between
        ' the section and the plan layout, and UGByManuf chooses between the manufacturer and
        ' generic layouts.
        If StorageIndex = 2 And PondTab.SelectedIndex = 4 Then
            If UGByManuf(Rno) Then
                If Not SectionView Then
                    DrawUGLayout()
                Else
                    DrawUGSection()
                End If
            Else
                If Not SectionView Then
                    DrawUGGenericLayout()
                Else
                    DrawUGSection()
                End If
            End If
        End If

        ' Flags the project as changed so it can be saved.
        INeedSaved.ProjectFile = True

        ' These refreshes run only after a pond is applied without errors, since every failed
        ' check exits before this point.
        HighlightPondButs()
        SetupPondInput()
        SetupPondTable()
        PlotStageStorage()
        ' Select(-1, -1) clears the grid selection left by the checks above.
        PondGrid.Select(-1, -1, False)

        HGLOn = False


    End Sub


    ''' <summary>
    ''' Rebuilds the pond combo with one entry per pond from 1 to MaxPonds, so entry index X - 1
    ''' matches pond X. Callers must set the selection again afterwards.
    ''' </summary>
    Sub ReloadPondCombo()

        Dim iStr As String


        PondNocmb.Items.Clear()

        For X = 1 To MaxPonds

            iStr = Format(X, "#0")
            ' In Visual Basic a string compared with Nothing is treated as empty, so both an unset
            ' name and an empty name are listed as "Unused".
            If Rv(X) <> Nothing Then
                iStr = iStr + " - " + Rv(X)
            Else
                iStr = iStr + " - " + "Unused"
            End If

            PondNocmb.Items.Add(iStr)
        Next X


    End Sub

End Class
