Imports C1.WPF.FlexGrid
Imports System.Windows.Controls
Imports System.Windows
Imports System.Deployment.Application
Imports C1.WPF.C1Chart
Imports C1.WPF

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Private Sub PondClearBut_Click(sender As Object, e As RoutedEventArgs) Handles PondClearBut.Click
        Dim resp
        Dim DesignKind As String = ""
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
        ' If StorageIndex is outside 0 to 3, the prompt shows no design name.
        resp = MessageBox.Show("Clear " & DesignKind & " Data?", "Clear Inputs", MessageBoxButton.YesNo, MessageBoxImage.Question)
        ' MessageBoxResult.No and vbNo both equal 7, so this comparison holds.
        If resp = vbNo Then Exit Sub
        MenuPasteContours.IsEnabled = False
        MenuInsertContours.IsEnabled = False
        MenuDeleteContours.IsEnabled = False
        'Clear Input for this design alternative
        Select Case StorageIndex
            Case 0  'contours
                CBtmElev(Rno) = 0
                CVoids(Rno) = 100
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
                If UGByManuf(Rno) Then
                    GetChamberSpecs(UGModel(Rno))
                End If
            Case 3  'manual input
                MBtmElev(Rno) = 0
                StorageType(StorageIndex, Rno) = False
                Elev(StorageIndex, 0, Rno) = MBtmElev(Rno)
        End Select
        For X = 0 To Grows
            PondScaleIncr(X) = 0
            Stg(StorageIndex, X, Rno) = 0
            ' These rows are indexed by StorageIndex, so this loop must finish before StorageIndex
            ' is reassigned below. Otherwise it would wipe the table of the layout being switched
            ' to.
            Elev(StorageIndex, X, Rno) = 0
            Cnt(StorageIndex, X, Rno) = 0
            Ins(StorageIndex, X, Rno) = 0
            Ts(StorageIndex, X, Rno) = 0
        Next
        StorageIndex = -1
        ' Switches the view to the first layout that still holds a design, checked in the order
        ' contours, trapezoid, chambers, manual. If none is flagged, StorageIndex stays -1.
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
        ' Nothing is left, so the editor falls back to an empty contours layout.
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

    Public Function GetElevatTargetQ(ByVal Q As Single) As Single
        'determine the stage target for the given Q
        Dim dQ As Single, dEl As Single
        ' A flow of zero or less returns 0 without reading the table.
        If Q > 0 Then
            For X = 1 To PondPts
                ' After this loop, X is the first point whose discharge exceeds Q. If no point
                ' does, the loop ends with X = PondPts + 1.
                If Dis(X, Rno) > Q Then Exit For
            Next
            ' Past the last point, X is clamped so the last segment is extended linearly.
            If X > PondPts Then X = PondPts
            dQ = Dis(X, Rno) - Dis(X - 1, Rno)
            dEl = Ele(X, Rno) - Ele(X - 1, Rno)
            If dQ > 0 Then
                ' Linear interpolation between points X-1 and X. With Dis 0 and 10 and Ele 100 and
                ' 102, Q = 5 gives 101.
                GetElevatTargetQ = (dEl * (Q - Dis(X - 1, Rno)) / dQ) + Ele(X - 1, Rno)
            Else
                ' A flat segment would divide by zero, so the upper point's elevation is used.
                GetElevatTargetQ = Ele(X, Rno)
            End If
        Else
            GetElevatTargetQ = 0
        End If
    End Function

    Public Sub ComputeStageTarget()
        'determine the stage target for the given Storage
        Dim dVol As Single, dEl As Single, ReqMax As Single
        ' Every period is reset first, so inactive periods or periods with no required storage
        ' keep a target of 0.
        For X = 1 To Idf
            StageTarget(X, Rno) = 0
        Next
        ReqMax = 0
        ShowStageTargets = False
        StorageWarning.Visibility = Visibility.Hidden
        StorageWarning2.Visibility = Visibility.Hidden
        For Y = 1 To Idf
            If ReqStor(Y, Rno) > ReqMax Then ReqMax = ReqStor(Y, Rno)
        Next
        For Y = 1 To Idf
            If ReqStor(Y, Rno) > 0 And ActiveP(Y) Then
                For X = 1 To PondPts
                    ' Same search as in GetElevatTargetQ, run over the cumulative storage table
                    ' instead of discharge.
                    If Acst(X, Rno) > ReqStor(Y, Rno) Then Exit For
                Next
                If X > PondPts Then X = PondPts
                dVol = Acst(X, Rno) - Acst(X - 1, Rno)
                dEl = Ele(X, Rno) - Ele(X - 1, Rno)
                If dVol > 0 Then
                    StageTarget(Y, Rno) = (dEl * (ReqStor(Y, Rno) - Acst(X - 1, Rno)) / dVol) + Ele(X - 1, Rno)
                Else
                    StageTarget(Y, Rno) = Ele(X, Rno)
                End If
                ' Turns the elevation into a depth above the first table point. With Ele(0) = 100
                ' and an interpolated 103.5, the target is 3.5.
                StageTarget(Y, Rno) = StageTarget(Y, Rno) - Ele(0, Rno)
                ShowStageTargets = True
                ' A depth equal to -Ele(0) means the interpolated elevation was 0. This case gets
                ' the same warning as a target above the top of the pond.
                If StageTarget(Y, Rno) > CurrentTopOfPond(Rno) Or StageTarget(Y, Rno) = -Ele(0, Rno) Then
                    ' The message always quotes the largest required storage, and a later period
                    ' overwrites an earlier one's message.
                    StorageWarning.Content = "Below estimated required storage of " & Format(ReqMax, "#,##0") & " (" & UnitVol & ")"
                    StorageWarning.Visibility = Visibility.Visible
                    StorageWarning2.Content = "Below estimated required storage of " & Format(ReqMax, "#,##0") & " (" & UnitVol & ")"
                    StorageWarning2.Visibility = Visibility.Visible
                ElseIf ReqMax >= ReqStor(Y, Rno) Then
                    StorageWarning.Content = "Exceeds estimated required storage of " & Format(ReqMax, "#,##0") & " (" & UnitVol & ")"
                    StorageWarning.Visibility = Visibility.Visible
                    StorageWarning2.Content = "Exceeds estimated required storage of " & Format(ReqMax, "#,##0") & " (" & UnitVol & ")"
                    StorageWarning2.Visibility = Visibility.Visible
                End If
            End If
        Next
    End Sub

    Private Sub EstStorClearBut_Click(sender As Object, e As RoutedEventArgs) Handles EstStorClearBut.Click
        Dim resp
        resp = MessageBox.Show("Clear Target Qs?", "Clear Inputs", MessageBoxButton.YesNo, MessageBoxImage.Question)
        If resp = vbNo Then Exit Sub
        For X = 1 To Idf
            StageTarget(X, Rno) = 0
            ReqStor(X, Rno) = 0
            QTarget(X, Rno) = 0
            Qpk(0, X) = 0
            Mel(0, X) = 0
            Vol(0, X) = 0
            Mstor(0, X) = 0
            For Y = 0 To Pts
                Hyd(Y, 0, X) = 0
            Next
        Next
        ShowStageTargets = False
        For r As Integer = 1 To Idf
            ' Grid rows are zero-based, so period r is shown on row r - 1.
            EstStorGrid(r - 1, 3) = ""
            EstStorGrid(r - 1, 4) = ""
        Next
        EstStorTargetcmb.SelectedIndex = 0
        EstStorTarget(Rno) = 0
        SetupEstStorTable()
        ' The combo index is zero-based and EstStorInflow is one-based.
        EstStorInflow(Rno) = EstStorInflowcmb.SelectedIndex + 1
        PlotEstStorHyd()
        PlotStageStorage()
    End Sub

End Class
