Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Dim HydraulicGradeLineOn As Boolean

    Private Property ShapeCombo As ComboBox

#Region " Pond Control Tab Handlers "

    ''' <summary>
    ''' Validates the grid for the selected storage type, stores it for pond Rno, recalculates
    ''' storage and refreshes the views. Any failed check exits early, but the resets and pond name
    ''' set above it stay applied.
    ''' </summary>
    Private Sub PondApplyBut_Click(sender As Object, e As RoutedEventArgs) Handles PondApplyBut.Click

        Dim I As Integer

        'When user modifies Pond data, zero the basinflow, pool volume, and evaporaiton from storage 
        For I = 1 To Idf
            ' These resets run for every active entry up to Idf before any input check, so they
            ' happen even when validation later rejects the input.
            If ActiveP(I) = True Then
                Qpk(0, I) = 0
                Mstor(0, I) = 0
                Mel(0, I) = 0
            End If
        Next I

        ' Combo index is 0-based and pond numbers are 1-based, so index 0 is pond 1.
        Rno = PondNocmb.SelectedIndex + 1

        'Check to see it Basin Name is not Null
        If PondName.Text = "" Then
            MessageBox.Show("Please enter a Name for this pond", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            PondName.Focus()
            Exit Sub
        Else
            Rv(Rno) = PondName.Text.ToString
            ' ReloadPondCombo clears the items, which drops the selection, so the index is set
            ' again right after.
            ReloadPondCombo()
            PondNocmb.SelectedIndex = Rno - 1
            Me.Title = "Pond No. " + Rno.ToString
            If Rv(Rno) <> "" Then
                Me.Title = Me.Title + " : " + Rv(Rno)
            End If
        End If

        'Check UI input and save to global variables 
        Select Case StorageIndex
            Case 0 'Contours Tab 
                PondGrid(0, 0) = "Contours"
                ' Val returns 0 for blank or non-numeric text, so an empty cell fails this check.
                If Val(PondGrid(1, 0)) <= 0 Then
                    MessageBox.Show("Pond Bottom Elevation must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    PondGrid.Focus()
                    PondGrid.Select(1, 0)
                    Exit Sub
                End If
                CBtmElev(Rno) = Val(PondGrid(1, 0))
                CVoids(Rno) = Val(PondGrid(2, 0))
                ' A voids value outside 1 to 100 (e.g. blank, 0 or 150) falls back to 100, meaning
                ' no reduction of volume.
                If CVoids(Rno) <= 0 Or CVoids(Rno) > 100 Then CVoids(Rno) = 100
                CVolumeBy(Rno) = ShapeCombo.SelectedItem
                PondInputRadBut.IsChecked = True
                StorageType(StorageIndex, Rno) = True
                ' The first elevation row of this storage type starts at the entered bottom.
                Elev(StorageIndex, 0, Rno) = CBtmElev(Rno)

            Case 1 'Trapezoid Tab 
                PondGrid(0, 0) = "Trapezoid"
                If Val(PondGrid(1, 0)) <= 0 Then
                    MessageBox.Show("Pond Bottom Elevation must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    PondGrid.Focus()
                    PondGrid.Select(1, 0)
                    Exit Sub
                End If
                BtmBtmElev(Rno) = Val(PondGrid(1, 0))

                If Val(PondGrid(2, 0)) <= 0 Then
                    MessageBox.Show("Pond Bottom Length must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    PondGrid.Focus()
                    PondGrid.Select(2, 0)
                    Exit Sub
                End If
                BtmLength(Rno) = Val(PondGrid(2, 0))

                If Val(PondGrid(3, 0)) <= 0 Then
                    MessageBox.Show("Pond Bottom Width must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    PondGrid.Focus()
                    PondGrid.Select(3, 0)
                    Exit Sub
                End If
                BtmWidth(Rno) = Val(PondGrid(3, 0))

                If Val(PondGrid(4, 0)) < 0 Then
                    MessageBox.Show("Side Slope must be >= 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    PondGrid.Focus()
                    PondGrid.Select(4, 0)
                    Exit Sub
                End If
                BtmSS(Rno) = Val(PondGrid(4, 0))

                If Val(PondGrid(5, 0)) <= 0 Then
                    MessageBox.Show("Pond Depth must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    PondGrid.Focus()
                    PondGrid.Select(5, 0)
                    Exit Sub
                End If
                BtmDepth(Rno) = Val(PondGrid(5, 0))

                BtmVoids(Rno) = Val(PondGrid(6, 0))
                If BtmVoids(Rno) <= 0 Or BtmVoids(Rno) > 100 Then BtmVoids(Rno) = 100
                StorageType(StorageIndex, Rno) = True
                Elev(StorageIndex, 0, Rno) = BtmBtmElev(Rno)
                ' Storage is built from the values just saved, then ComputeIntermediate runs on
                ' it.
                CalcBBSSStorage()
                ComputeIntermediate()

            Case 2 'Underground Chambers Tab 
                IsEditingUGLay = False
                If UGByManuf(Rno) Then 'Underground Chamber by Manufacturer
                    ' A chamber count outside 1 to 50000 is not rejected; it silently becomes 1.
                    If Val(PondGrid(5, 0)) <= 0 Or Val(PondGrid(5, 0)) > 50000 Then
                        Nb(Rno) = 1
                    Else
                        Nb(Rno) = Val(PondGrid(5, 0))
                    End If
                    ' Rows are checked against Nb, so Nb must be set first. For example, 10
                    ' chambers with 12 rows gives 1 row.
                    If Val(PondGrid(7, 0)) <= 0 Or Val(PondGrid(7, 0)) > Nb(Rno) Then
                        UGRows(Rno) = 1
                    Else
                        UGRows(Rno) = Val(PondGrid(7, 0))
                    End If
                    If Val(PondGrid(8, 0)) < 0 Then
                        MessageBox.Show("Chamber spacing must be >= 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(8, 0)
                        Exit Sub
                    End If
                    UGSpacing(Rno) = Val(PondGrid(8, 0))

                    If Val(PondGrid(9, 0)) < 0 Then
                        MessageBox.Show("Stone Over Chamber must be >= 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(9, 0)
                        Exit Sub
                    End If
                    UGAbove(Rno) = Val(PondGrid(9, 0))

                    If Val(PondGrid(10, 0)) < 0 Then
                        MessageBox.Show("Stone Under Chamber must be >= 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(10, 0)
                        Exit Sub
                    End If
                    UGBelow(Rno) = Val(PondGrid(10, 0))

                    If Val(PondGrid(11, 0)) < 0 Then
                        MessageBox.Show("Stone Sides must be >= 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(11, 0)
                        Exit Sub
                    End If
                    UGSides(Rno) = Val(PondGrid(11, 0))

                    If Val(PondGrid(12, 0)) < 0 Then
                        MessageBox.Show("Stone Ends must be >= 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(12, 0)
                        Exit Sub
                    End If
                    UGEnds(Rno) = Val(PondGrid(12, 0))

                    UGVoids(Rno) = Val(PondGrid(13, 0))     '( "Voids %")
                    ' Stone voids outside 1 to 100 default to 40, not the 100 used for open
                    ' basins.
                    If UGVoids(Rno) <= 0 Or UGVoids(Rno) > 100 Then UGVoids(Rno) = 40

                    If Val(PondGrid(14, 0)) <= 0 Then
                        MessageBox.Show("Stone bottom elevation must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(14, 0)
                        Exit Sub
                    End If
                    UGEncElev(Rno) = Val(PondGrid(14, 0))

                    ' Stone and rise are entered in inches and stored heights are in feet. For
                    ' example, 6 + 30 + 12 = 48 in, and 48 / 12 = 4 ft.
                    UGEncHt(Rno) = (UGBelow(Rno) + UGRise(Rno) + UGAbove(Rno)) / InchesPerFt
                    ' The invert sits above the stone bottom by the stone-under depth, e.g. 100.00
                    ' + 6/12 = 100.50.
                    UGInv(Rno) = UGEncElev(Rno) + (UGBelow(Rno)) / InchesPerFt

                    StorageType(StorageIndex, Rno) = True
                    ' For manufacturer chambers, stage storage starts at the stone bottom, not the
                    ' chamber invert.
                    Elev(StorageIndex, 0, Rno) = UGEncElev(Rno)

                    CalcUGStorManuf()
                    ComputeIntermediate()

                Else 'Custom Underground Chamber 

                    PondGrid(0, 0) = "UG Chambers"

                    If Val(PondGrid(1, 0)) <= 0 Then
                        MessageBox.Show("Invert Elevation must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(1, 0)
                        Exit Sub
                    End If
                    UGInv(Rno) = Val(PondGrid(1, 0))

                    If Val(PondGrid(2, 0)) <= 0 Then
                        MessageBox.Show("Rise must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(2, 0)
                        Exit Sub
                    End If
                    UGRise(Rno) = Val(PondGrid(2, 0))

                    UGShape(Rno) = ShapeCombo.SelectedItem

                    ' Only a circular shape may leave the span blank.
                    If Val(PondGrid(4, 0)) <= 0 And UGShape(Rno) <> "Circular" Then
                        MessageBox.Show("Span must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(4, 0)
                        Exit Sub
                    End If
                    If Val(PondGrid(4, 0)) <= 0 And UGShape(Rno) = "Circular" Then
                        ' A blank span on a circular barrel takes the rise, so span equals
                        ' diameter.
                        UGSpan(Rno) = UGRise(Rno)
                    Else
                        UGSpan(Rno) = Val(PondGrid(4, 0))
                    End If

                    If Val(PondGrid(5, 0)) <= 0 Then
                        MessageBox.Show("Length must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(5, 0)
                        Exit Sub
                    End If
                    UGLength(Rno) = Val(PondGrid(5, 0))

                    ' The accepted barrel count is 1 to 500.
                    If Val(PondGrid(6, 0)) <= 0 Or Val(PondGrid(6, 0)) > 500 Then
                        MessageBox.Show("Number of Barrels must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(6, 0)
                        Exit Sub
                    End If
                    Nb(Rno) = Val(PondGrid(6, 0))

                    ' Slope is clamped to the range 0 to 99 instead of being rejected.
                    If Val(PondGrid(7, 0)) < 0 Then
                        UGSlope(Rno) = 0
                    ElseIf Val(PondGrid(7, 0)) > 99 Then
                        UGSlope(Rno) = 99
                    Else
                        UGSlope(Rno) = Val(PondGrid(7, 0))
                    End If

                    ' A single barrel never gets a header, whatever the grid checkbox says.
                    If Nb(Rno) <= 1 Then
                        Header(Rno) = False
                    Else
                        Header(Rno) = PondGrid(8, 0)
                    End If

                    UGEncasement(Rno) = PondGrid(9, 0)

                    ' The encasement checks apply only when encasement is on. Otherwise these
                    ' cells are stored without checks.
                    If Val(PondGrid(10, 0)) > UGInv(Rno) And UGEncasement(Rno) = True Then
                        MessageBox.Show("Encasement bottom elevation must be <= " + Format(UGInv(Rno), UnitFormat) + UnitFeet, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(10, 0)
                        Exit Sub
                    End If
                    UGEncElev(Rno) = Val(PondGrid(10, 0))

                    If Val(PondGrid(11, 0)) < UGSpan(Rno) And UGEncasement(Rno) = True Then
                        MessageBox.Show("Encasement Width must be >= Span", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(11, 0)
                        Exit Sub
                    End If
                    UGEncWidth(Rno) = Val(PondGrid(11, 0))

                    ' The top of the encasement is its bottom plus its height, and it must reach
                    ' the chamber crown. For example, 99.5 + 3 = 102.5 is below 100 + 3 = 103, so
                    ' it is rejected.
                    If Val(PondGrid(12, 0)) + UGEncElev(Rno) < UGInv(Rno) + UGRise(Rno) And UGEncasement(Rno) = True Then
                        MessageBox.Show("Top of Encasement is below top of chamber(s)", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        PondGrid.Focus()
                        PondGrid.Select(12, 0)
                        Exit Sub
                    End If
                    UGEncHt(Rno) = Val(PondGrid(12, 0))

                    UGVoids(Rno) = Val(PondGrid(13, 0))
                    If UGVoids(Rno) <= 0 Or UGVoids(Rno) > 100 Then UGVoids(Rno) = 40
                    StorageType(StorageIndex, Rno) = True
                    ' Stage storage starts at the encasement bottom when encased, otherwise at the
                    ' chamber invert.
                    If UGEncasement(Rno) Then
                        Elev(StorageIndex, 0, Rno) = UGEncElev(Rno)
                    Else
                        Elev(StorageIndex, 0, Rno) = UGInv(Rno)
                    End If

                    ChamberColor.Color = Colors.DarkSlateGray
                    CalcUGStorage()
                    ComputeIntermediate()

                End If 'If UGByManuf(Rno)

            Case 3 'Manual Input
                PondInputRadBut.IsChecked = True
                PondGrid(0, 0) = "Manual"
                ' Unlike the other storage types, a bottom elevation of 0 is accepted here.
                If Val(PondGrid(1, 0)) < 0 Then
                    MessageBox.Show("Pond Bottom Elevation must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    PondGrid.Focus()
                    PondGrid.Select(1, 0)
                    Exit Sub
                End If
                MBtmElev(Rno) = Val(PondGrid(1, 0))
                StorageType(StorageIndex, Rno) = True
                Elev(StorageIndex, 0, Rno) = MBtmElev(Rno)
        End Select

        'If preview mode is open, update the 3D Surface 
        If PondTab.SelectedIndex = 2 And (StorageIndex = 1 Or StorageIndex = 2) Then Plot3DSurface()

        ' Only trapezoid and chamber storage enable the next step.
        If StorageIndex <> 0 And StorageIndex <> 3 Then
            NextStep3But.IsEnabled = True
        Else
            NextStep3But.IsEnabled = False
        End If

        ' The layout tab shows either a plan or a section, following the SectionView toggle.
        If StorageIndex = 2 And PondTab.SelectedIndex = 4 Then 'UG chamber tab, layout tab
            If UGByManuf(Rno) Then 'Underground Chamber by Manufacturer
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

        ' Marks the project as changed.
        INeedSaved.ProjectFile = True
        HighlightPondButs()

        SetupPondInput()
        SetupPondTable()
        PlotStageStorage()
        ' Clears the grid selection left over from any error focus above.
        PondGrid.Select(-1, -1, False)
        HydraulicGradeLineOn = False

    End Sub

    ''' <summary>
    ''' Switching ponds reloads the name, resets the storage type to Contours and rebuilds the tab
    ''' for pond Rno.
    ''' </summary>
    Private Sub PondNocmb_DropDownClosed(sender As Object, e As EventArgs) Handles PondNocmb.DropDownClosed
        ' Events raised before the window has loaded are ignored.
        If Not Me.IsLoaded Then Exit Sub

        Rno = PondNocmb.SelectedIndex + 1

        NextStep3But.IsEnabled = False
        PondName.Text = Rv(Rno)

        ReloadPondCombo()

        ' The new pond's top of pond is reset to 0 and the storage type starts on Contours.
        CurrentTopOfPond(Rno) = 0
        StorageIndex = 0

        PondContoursBut.IsChecked = True
        PondChambersBut.IsChecked = False
        PondManualBut.IsChecked = False
        PondTrapezoidBut.IsChecked = False

        SetupPondTab()

        ' The 3D preview is redrawn only when it is the visible tab.
        If PondTab.SelectedIndex = 2 Then Plot3DSurface() 'If user is in Preview Tab, plot it up

        PondName.Focus()

        Me.Title = "Pond No. " + Rno.ToString
        If Rv(Rno) <> "" Then Me.Title = Me.Title + " : " + Rv(Rno)

    End Sub

    ''' <summary>
    ''' Lists ponds 1 to MaxPonds in order, so combo index i is pond i + 1. An empty name shows as
    ''' "Unused", e.g. "3 - Unused".
    ''' </summary>
    Public Sub ReloadPondCombo()
        PondNocmb.Items.Clear()
        For X = 1 To MaxPonds
            Dim RText As String
            RText = Format(X, "#0")
            ' For strings, comparing with Nothing also matches "", so a blank name counts as
            ' unused.
            If Rv(X) <> Nothing Then RText = RText + " - " + Rv(X) Else RText = RText + " - Unused"
            PondNocmb.Items.Add(RText)
        Next
    End Sub

#End Region



End Class
