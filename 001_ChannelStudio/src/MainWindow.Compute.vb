' Runs the compute for one of three flow profiles and handles the ineffective-flow-area checkbox,
' sharing state through module-level arrays indexed by section 1 to TotSec. The compute path reads
' the radio buttons, checks the selected profile's flows, calls ComputeProfile, computes centroids
' and overbank reach lengths, and optionally repeats the run with the automatic reach lengths.
' Both handlers finish by redrawing only the view whose tab is selected.
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports Microsoft.Win32
Imports System.Windows.Threading
Imports ChannelStudio.MainMod

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub btnCompute_Click(sender As Object, e As RoutedEventArgs) Handles btnCompute.Click

        Dim Pno As Integer

        ' Profile 1 stays the default when no profile radio button is checked; FrSlMethod below
        ' keeps its previous value when no method button is checked.
        Pno = 1  ' EG/WS Profile number

        If RadProf1.IsChecked Then
            Pno = 1
        ElseIf RadProf2.IsChecked Then
            Pno = 2
        ElseIf RadProf3.IsChecked Then
            Pno = 3
        End If

        If RadACEq.IsChecked = True Then
            FrSlMethod = 0
        ElseIf RadAFSEq.IsChecked = True Then
            FrSlMethod = 1
        ElseIf RadGMEq.IsChecked = True Then
            FrSlMethod = 2
        End If

        ' Ineffective areas are recomputed before ComputeProfile runs, so the profile run uses the
        ' updated areas.
        If CheckIneff.IsChecked = True Then
            Call ComputeIneffAreas()
        End If

        If Pno = 1 Then
            ProfileName = ProfName(1)
            If ProfileName = "" Then ProfileName = RadProf1.Label.Trim
            ' Any section with zero flow in the selected profile aborts the whole compute before
            ' anything is changed; with TotSec = 5 and ChFlow(1, 3) = 0 the message names Section
            ' 3 and the sub exits.
            For X = 1 To TotSec
                If ChFlow(1, X) = 0.0 Then
                    Msg = "Incomplete flow data at Section " & X.ToString
                    MessageBox.Show(Msg, "Flow Data Check", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
            Next X
            KnownElev = KnownEl(1)
        ElseIf Pno = 2 Then
            ProfileName = ProfName(2)
            If ProfileName = "" Then ProfileName = RadProf2.Label.Trim
            For X = 1 To TotSec
                If ChFlow(2, X) = 0.0 Then
                    Msg = "Incomplete flow data at Section " & X.ToString
                    MessageBox.Show(Msg, "Flow Data Check", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
            Next
            KnownElev = KnownEl(2)
        Else
            ProfileName = ProfName(3)
            If ProfileName = "" Then ProfileName = RadProf3.Label.Trim
            For X = 1 To TotSec
                If ChFlow(3, X) = 0.0 Then
                    Msg = "Incomplete flow data at Section " & X.ToString
                    MessageBox.Show(Msg, "Flow Data Check", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
            Next
            KnownElev = KnownEl(3)
        End If
        ' Gives the same value as the branch above, KnownEl indexed by the chosen profile.
        KnownElev = KnownEl(Pno)

        Call ComputeProfile(Pno, CheckSuperCrit.IsChecked)
        For I As Integer = 1 To TotSec
            ' Bridge centroids use the mean of the downstream and upstream grade values, e.g.
            ' 100.2 and 100.6 give 100.4; culvert sections get no centroid call.
            Select Case SectionType(I)
                Case "Channel", "Weir"
                    Call ComputeCentroids(ChHGL(I), I)
                Case "Bridge"
                    Call ComputeCentroids((HgDn(I) + HgUp(I)) * 0.5, I)
            End Select
        Next

        ReDim LOBCent(MaxSec), ChCent(MaxSec), ROBCent(MaxSec), AutoRlROB(MaxSec), AutoRlLOB(MaxSec)

        ' Reach lengths are computed per section after the centroid pass; the automatic left and
        ' right values are read from AutoRlLOB and AutoRlROB below.
        For I As Integer = 1 To TotSec
            Call ComputeOverBankReachLengths(I)
        Next I

        ' The undo point is recorded before RlLOB and RlROB are overwritten, so the manual reach
        ' lengths can be restored.
        If CheckAutoOverbank.IsChecked = True And TotSec > 0 Then
            Call SetUndoRedo("Compute " & ProfileName, True)
            For X = 1 To TotSec
                RlLOB(X) = AutoRlLOB(X)
                RlROB(X) = AutoRlROB(X)
            Next X
            KnownElev = KnownEl(Pno)
            ' The second run uses the automatic reach lengths just copied in, and centroids are
            ' recomputed to match it.
            Call ComputeProfile(Pno, CheckSuperCrit.IsChecked)
            For I As Integer = 1 To TotSec
                Select Case SectionType(I)
                    Case "Channel", "Weir"
                        Call ComputeCentroids(ChHGL(I), I)
                    Case "Bridge"
                        Call ComputeCentroids((HgDn(I) + HgUp(I)) * 0.5, I)
                End Select
            Next

            ' The input grid for the current section SecNo is refreshed because its reach lengths
            ' may have changed.
            Select Case SectionType(SecNo)
                Case "Channel"
                    UpdateSecInputGrid()
                Case "Bridge"
                    UpdateBridgeInputGrid()
                Case "Culvert"
                    UpdateCulvInputGrid()
                Case "Weir"
                    UpdateWeirInputGrid()
            End Select
        End If
        Call RefreshPlan()
        ' Only the view on the selected tab is redrawn; the quick results grid below is rebuilt in
        ' every case.
        If TabXSections.IsSelected Then PlotChSec() Else If TabPlan.IsSelected Then PlotPlanNew() Else If TabProfile.IsSelected Then PlotProf() _
                                   Else If Tab3D.IsSelected Then PlotChannel3D() Else If TabResults.IsSelected Then UpdateResultsGrids()
        Call SetupQuickResultsGrid()

    End Sub

    Private Sub CheckEGLCh_Click(sender As Object, e As RoutedEventArgs) Handles CheckEGLCh.Click
        ' IsLoaded keeps checkbox events raised during window setup from plotting before the
        ' window exists.
        If Me.IsLoaded Then Call PlotChSec()
    End Sub

    Private Sub CheckIneff_Click(sender As Object, e As RoutedEventArgs) Handles CheckIneff.Click
        Dim Response As Object

        If Me.IsLoaded Then
            If CheckIneff.IsChecked = True Then
                Call ComputeIneffAreas()
                ' Checking the box only recomputes areas and marks results stale; the profile
                ' itself is not rerun here.
                ResultsAreCurrent = False
            ElseIf TotSec > 0 Then ' remove ineffective areas from bridge and culvert sections
                Msg = "Remove any existing ineffective flow areas adjacent To bridge And culvert sections?"
                Response = MessageBox.Show(Msg, "Remove Ineffective Flow Areas", MessageBoxButton.YesNo, MessageBoxImage.Question)
                Select Case Response
                    Case MessageBoxResult.No
                    Case MessageBoxResult.Yes
                        ' The loop runs from 2 to TotSec - 1 so X - 1 and X + 1 stay within 1 to
                        ' TotSec; with TotSec of 2 or less it does nothing, and indices 0 and 1 of
                        ' the neighbours' left and right stations are cleared.
                        For X = 2 To TotSec - 1
                            If SectionType(X) = "Bridge" Or SectionType(X) = "Culvert" Then

                                StaInEffL(0, X - 1) = 0.0
                                StaInEffL(1, X - 1) = 0.0
                                StaInEffR(0, X - 1) = 0.0
                                StaInEffR(1, X - 1) = 0.0

                                StaInEffL(0, X + 1) = 0.0
                                StaInEffL(1, X + 1) = 0.0
                                StaInEffR(0, X + 1) = 0.0
                                StaInEffR(1, X + 1) = 0.0

                            End If

                        Next X
                        ' Results are marked stale only when the user answers Yes; No leaves the
                        ' areas and results unchanged.
                        ResultsAreCurrent = False

                End Select
            End If
            If TabXSections.IsSelected Then PlotChSec() Else If TabPlan.IsSelected Then PlotPlanNew() Else If TabProfile.IsSelected Then PlotProf() _
                Else If TabResults.IsSelected Then UpdateResultsGrids()
        End If
    End Sub

End Class
