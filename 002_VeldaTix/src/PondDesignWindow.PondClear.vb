' Clears the currently selected pond storage design for record Rno once the user confirms. It
' resets that design's own inputs, zeroes its shared stage arrays and clears its StorageType flag.
' It then selects the lowest-numbered design still flagged. If no design remains, it rebuilds an
' empty contours setup with its table and plots. Intermediate results are then recomputed and the
' project is marked as needing a save.
Imports C1.WPF.FlexGrid
Imports System.Windows.Controls
Imports System.Windows
Imports System.Deployment.Application
Imports C1.WPF.C1Chart
Imports C1.WPF

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Private Sub PondClearBut_Click(sender As Object, e As RoutedEventArgs) Handles PondClearBut.Click
        ' Holds the MessageBox result untyped; the check against vbNo works because both use the
        ' same value for No.
        Dim resp
        Dim DesignKind As String = ""
        ' DesignKind only labels the prompt; an index outside 0 to 3 leaves it blank.
        Select Case StorageIndex
            Case 0
                DesignKind = "Contours"
            Case 1
                DesignKind = "Trapezoid"
            Case 2
                DesignKind = "Underground Chambers"
            Case 3
                DesignKind = "Manual Pond"
        End Select
        resp = MessageBox.Show("Clear " & DesignKind & " Data?", "Clear Inputs", MessageBoxButton.YesNo, MessageBoxImage.Question)
        If resp = vbNo Then Exit Sub
        ' The contour grid's paste, insert and delete menus are turned off because the grid is
        ' being cleared.
        MenuPasteContours.IsEnabled = False
        MenuInsertContours.IsEnabled = False
        MenuDeleteContours.IsEnabled = False
        'Clear Input for this design alternative
        Select Case StorageIndex
            Case 0  'contours
                CBtmElev(Rno) = 0
                ' Voids go back to 100, not 0, as the starting value for a new contour design.
                CVoids(Rno) = 100
                ' Clearing the StorageType flag is what lets the search below skip this design.
                StorageType(StorageIndex, Rno) = False
                Elev(StorageIndex, 0, Rno) = CBtmElev(Rno)
            Case 1  'trapezoid
                BtmBtmElev(Rno) = 0
                BtmLength(Rno) = 0
                BtmWidth(Rno) = 0
                BtmSS(Rno) = 0
                BtmDepth(Rno) = 0
                BtmVoids(Rno) = 100
                StorageType(StorageIndex, Rno) = False
                Elev(StorageIndex, 0, Rno) = BtmBtmElev(Rno)
            Case 2  'undergound pipe
                UGInv(Rno) = 0
                UGRise(Rno) = 0
                UGSpan(Rno) = 0
                UGLength(Rno) = 0
                Nb(Rno) = 0
                UGSlope(Rno) = 0
                Header(Rno) = False
                UGEncasement(Rno) = False
                UGEncElev(Rno) = 0
                UGEncWidth(Rno) = 0
                UGEncHt(Rno) = 0
                ' Chambers restart with voids of 40, unlike the 100 used by the other designs.
                UGVoids(Rno) = 40
                StorageType(StorageIndex, Rno) = False
                Elev(StorageIndex, 0, Rno) = 0
                UGRows(Rno) = 0
                UGModel(Rno) = 0
                UGSpacing(Rno) = 0
                UGAbove(Rno) = 0
                UGBelow(Rno) = 0
                UGSides(Rno) = 0
                UGEnds(Rno) = 0
                UGChStor(Rno) = 0
                ' Specs are reloaded for model 0 only when the chamber comes from a manufacturer.
                If UGByManuf(Rno) Then
                    GetChamberSpecs(UGModel(Rno))
                End If
            Case 3  'manual input
                MBtmElev(Rno) = 0
                StorageType(StorageIndex, Rno) = False
                Elev(StorageIndex, 0, Rno) = MBtmElev(Rno)
        End Select
        ' Clears rows 0 to Grows of the stage tables for the cleared design. PondScaleIncr has no
        ' design index, so it is zeroed too.
        For X = 0 To Grows
            PondScaleIncr(X) = 0
            Stg(StorageIndex, X, Rno) = 0
            Elev(StorageIndex, X, Rno) = 0
            Cnt(StorageIndex, X, Rno) = 0
            Ins(StorageIndex, X, Rno) = 0
            Ts(StorageIndex, X, Rno) = 0
        Next
        ' -1 marks no design found. For example, if trapezoid and chambers are still flagged, the
        ' loop stops at 1 and checks the trapezoid button.
        StorageIndex = -1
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
        HighlightPondButs()
        ' With every design cleared, the window falls back to a blank contours entry, hides the
        ' scaling buttons and shows the apply button.
        If StorageIndex = -1 Then
            'no designs
            StorageIndex = 0
            CurrentTopOfPond(Rno) = 0
            'reset contours radio button
            PondChambersBut.IsChecked = False
            PondManualBut.IsChecked = False
            PondTrapezoidBut.IsChecked = False
            PondContoursBut.IsChecked = True
            StorageIndex = 0
            SetupPondInput()
            SetupPondTable()
            PlotStageStorage()
            PlotPondSchematicPlan()
            DoneBut.Visibility = Visibility.Visible
            DoneBut.Content = "Apply Contours"
            ImScaling = False
            ButScalePondUp.Visibility = Visibility.Hidden
            ButScalePondDn.Visibility = Visibility.Hidden
        End If
        ComputeIntermediate()
        INeedSaved.ProjectFile = True
    End Sub


End Class
