#Region "Imports"

Imports System.Runtime.CompilerServices
Imports System.Data
Imports C1.WPF.C1Chart
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports Microsoft.Win32

#End Region

Partial Public Class PondDesignWindow
    Inherits Window

#Region "Form Variables ---------------------------------------------------------------------------------------------------------------------"

    'Pond
    Dim ImScaling As Boolean

#End Region

    '''<summary>
    '''PondX control.
    '''</summary>
    Friend WithEvents PondX As Global.System.Windows.Controls.Label
    
    '''<summary>
    '''PondY control.
    '''</summary>
    Friend WithEvents PondY As Global.System.Windows.Controls.Label
    
    '''<summary>
    '''UGX control.
    '''</summary>
    Friend WithEvents UGX As Global.System.Windows.Controls.Label
    
    '''<summary>
    '''UGY control.
    '''</summary>
    Friend WithEvents UGY As Global.System.Windows.Controls.Label
    
    '''<summary>
    '''ShowExtDetCheck control.
    '''</summary>
    Friend WithEvents ShowExtDetCheck As Global.System.Windows.Controls.CheckBox
    
    '''<summary>
    '''ShowTargetsCheck control.
    '''</summary>
    Friend WithEvents ShowTargetsCheck As Global.System.Windows.Controls.CheckBox
    
    '''<summary>
    '''ButScalePondUp control.
    '''</summary>
    Friend WithEvents ButScalePondUp As Global.System.Windows.Controls.Button
    
    '''<summary>
    '''ButScalePondDn control.
    '''</summary>
    Friend WithEvents ButScalePondDn As Global.System.Windows.Controls.Button
    
#Region "Form Methods -----------------------------------------------------------------------------------------------------------------------"

    ''' <summary>
    ''' Estimates the storage for each active return period of pond Rno from the selected inflow
    ''' hydrograph and the target peak outflows in column 3 of EstStorGrid, then writes the volumes
    ''' to column 4. Grid row X - 1 holds return period X.
    ''' </summary>
    Private Sub EstStorBut_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles EstStorBut.Click

        Dim i1, i2, tvol5, tvol1, tvol6, tsteps As Single
        Dim tind2, tind1 As Integer
        Dim tback As Integer
        Dim tdur As Integer
        Dim ct, st, mdur, sf As Double
        Dim FreqIdx As Integer


        ' ReDim discards the storage hydrographs of any earlier run. They are indexed by time step
        ' 0 to Pts and by return period 1 to Idf.
        ReDim HyStor(Pts, Idf)

        Dim TVol As Single


        ' Targets and storages for this pond, and slot 0 of the hydrograph arrays, are zeroed
        ' first. A run that stops on an input error therefore leaves zeros behind, not stale
        ' results.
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


        ' Only active return periods must have a positive inflow peak.
        For X = 1 To Idf
            If Qpk(EstStorInflow(Rno), X) <= 0 And ActiveP(X) = True Then
                MessageBox.Show("The inflow hydrograph for the " & GetReturnPeriod(X).ToString & "-yr return period has a zero peak Q." & Chr(13) & "Consider deactivating unused frequencies.", "We're sorry. There seems to be an Input Error.", MessageBoxButton.OK, MessageBoxImage.Error)
                EstStorInflowcmb.Focus()
                Exit Sub
            End If
        Next


        ' Each active target must be below the inflow peak. The target is stored even for inactive
        ' periods.
        For X = 1 To Idf
            If Val(EstStorGrid(X - 1, 3)) >= Qpk(EstStorInflow(Rno), X) And ActiveP(X) = True Then
                MessageBox.Show("Target Q must be < Qp Post", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                EstStorGrid.Select(X - 1, 3, True)
                Exit Sub
            End If
            QTarget(X, Rno) = Val(EstStorGrid(X - 1, 3))
        Next

        ' TVol holds the previous target here. Inactive periods still set the floor, and an active
        ' first target of zero fails because 0 >= 0.
        TVol = 0
        For X = 1 To Idf
            If TVol >= QTarget(X, Rno) And ActiveP(X) = True Then
                MessageBox.Show("Target Q must increase with return period", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                EstStorGrid.Select(X - 1, 3, True)
                Exit Sub
            End If
            TVol = QTarget(X, Rno)
        Next

        For FreqIdx = 1 To Idf
            If QTarget(FreqIdx, Rno) <= 0 And ActiveP(FreqIdx) = True Then
                ReqStor(FreqIdx, Rno) = Vol(EstStorInflow(Rno), FreqIdx)
                QTarget(FreqIdx, Rno) = 0
                EstStorGrid(FreqIdx, 4) = Format(ReqStor(FreqIdx, Rno), FormatVol(ReqStor(FreqIdx, Rno)))
            End If
        Next

        For FreqIdx = 1 To Idf
            Dim Freq As Integer = FreqIdx
            If ActiveP(FreqIdx) = True And QTarget(FreqIdx, Rno) > 0 And Qpk(EstStorInflow(Rno), FreqIdx) > QTarget(FreqIdx, Rno) Then
                ' Finds the first step at or after the peak time where the inflow has fallen to
                ' the target. tback is that step times Dur.
                For X = 0 To Pts - 1
                    tback = X * Dur
                    If Hyd(X, EstStorInflow(Rno), Freq) <= QTarget(FreqIdx, Rno) And tback >= Tpk(EstStorInflow(Rno), Freq) Then Exit For
                Next X
                i1 = Math.Abs(QTarget(FreqIdx, Rno) - Hyd(X, EstStorInflow(Rno), Freq))
                i2 = Math.Abs(QTarget(FreqIdx, Rno) - Hyd(X - 1, EstStorInflow(Rno), Freq))
                ' Steps back one if the previous step's inflow is closer to the target.
                If i1 > i2 Then
                    X = X - 1
                    tback = X * Dur
                End If

                For X = 0 To Pts
                    HyStor(X, Freq) = 0
                Next

                Select Case HydType(EstStorInflow(Rno))
                    ' Outflow rises linearly from zero to the target at tback. For example, tback
                    ' = 60 and Dur = 5 give 12 steps, so step 6 carries half the target.
                    Case "Rational", "Mod Rational"
                        tsteps = tback / Dur
                        For X = 0 To tback / Dur
                            HyStor(X, Freq) = QTarget(Freq, Rno) / tsteps * X
                        Next X
                        For X = Tpk(EstStorInflow(Rno), Freq) To Pts
                            If Hyd(X, EstStorInflow(Rno), Freq) = 0 Then Exit For
                        Next X
                        ' Triangle area of 0.5 times base times height, with the base taken to the
                        ' first zero inflow. Storage is the inflow volume minus this outflow
                        ' volume.
                        ReqStor(FreqIdx, Rno) = (X * Dur * 60) * QTarget(Freq, Rno) * 0.5
                        ReqStor(FreqIdx, Rno) = Vol(EstStorInflow(Rno), Freq) - ReqStor(FreqIdx, Rno)
                    Case "Manual"
                        ' Scans the rising limb for the first step whose slope angle, Atan(dQ /
                        ' Dur), reaches pi/8. The outflow line starts at the inflow one step
                        ' earlier.
                        tind1 = Tpk(EstStorInflow(Rno), Freq) / Dur
                        For X = 1 To tind1
                            ct = Hyd(X, EstStorInflow(Rno), Freq) - Hyd(X - 1, EstStorInflow(Rno), Freq)
                            st = Math.Atan(ct / Dur)
                            If st >= 0.39269908169872414 Then
                                tind2 = X - 1
                                tvol5 = Hyd(tind2, EstStorInflow(Rno), Freq)
                                Exit For
                            End If
                        Next X
                        ' Outflow runs linearly from that start inflow up to the target at step
                        ' tback / Dur.
                        ct = QTarget(Freq, Rno) - tvol5
                        tvol1 = tback / Dur - tind2
                        For X = tind2 To tind2 + tvol1
                            tvol6 = ct / tvol1 * (X - tind2)
                            HyStor(X, Freq) = tvol5 + tvol6
                        Next X
                        ' Outflow is capped at the inflow, so storage never counts negative
                        ' excess.
                        For X = 0 To tback / Dur
                            If HyStor(X, Freq) > Hyd(X, EstStorInflow(Rno), Freq) Then HyStor(X, Freq) = Hyd(X, EstStorInflow(Rno), Freq)
                        Next X
                        ReqStor(FreqIdx, Rno) = 0
                        ' Storage is the sum of inflow above outflow, with each step weighted by
                        ' Dur * 60.
                        For X = 0 To tback / Dur
                            If Hyd(X, EstStorInflow(Rno), Freq) > HyStor(X, Freq) Then ReqStor(FreqIdx, Rno) = ReqStor(FreqIdx, Rno) + (Hyd(X, EstStorInflow(Rno), Freq) - HyStor(X, Freq)) * Dur * 60
                        Next X
                    Case "EvensomethingElse"
                        Dim ReqMaxStor, Increment As Single
                        ReqMaxStor = 0.0
                        ' Tries each step before the peak with inflow above 0.01 * SIQFactor as
                        ' the start of the outflow line. It keeps the largest storage found.
                        For Y = 1 To Tpk(EstStorInflow(Rno), Freq) / Dur
                            Increment = Hyd(Y, EstStorInflow(Rno), Freq)
                            If Increment > 0.01 * SIQFactor Then
                                tind2 = Y
                                Increment = Hyd(tind2, EstStorInflow(Rno), Freq)
                                For X = 0 To Pts
                                    HyStor(X, Freq) = 0
                                Next
                                ct = QTarget(Freq, Rno) - Increment
                                tvol1 = tback / Dur - tind2
                                For X = tind2 To tind2 + tvol1
                                    tvol6 = ct / tvol1 * (X - tind2)
                                    HyStor(X, Freq) = Increment + tvol6
                                Next X
                                For X = tind2 To tback / Dur
                                    If HyStor(X, Freq) > Hyd(X, EstStorInflow(Rno), Freq) Then HyStor(X, Freq) = Hyd(X, EstStorInflow(Rno), Freq)
                                Next X
                                ReqStor(FreqIdx, Rno) = 0
                                For X = tind2 To tback / Dur
                                    If Hyd(X, EstStorInflow(Rno), Freq) > HyStor(X, Freq) Then ReqStor(FreqIdx, Rno) = ReqStor(FreqIdx, Rno) + (Hyd(X, EstStorInflow(Rno), Freq) - HyStor(X, Freq)) * Dur * 60
                                Next X
                                If ReqStor(FreqIdx, Rno) > ReqMaxStor Then
                                    ReqMaxStor = ReqStor(FreqIdx, Rno)
                                Else
                                    ' The scan stops at the first start step whose storage falls
                                    ' below the best so far.
                                    If ReqMaxStor > ReqStor(FreqIdx, Rno) Then Exit For
                                End If
                            End If
                        Next
                        ReqStor(FreqIdx, Rno) = ReqMaxStor
                    Case Else
                        ' i1 is the ratio of target to peak. tdur is the number of steps from the
                        ' inflow peak to tback.
                        i1 = QTarget(FreqIdx, Rno) / Qpk(EstStorInflow(Rno), Freq)
                        tdur = (tback - Tpk(EstStorInflow(Rno), Freq)) / Dur
                        ' Shifts the inflow hydrograph tdur steps later, so its peak lands on
                        ' tback.
                        For X = 0 To Pts - tdur
                            HyStor(X + tdur, Freq) = Hyd(X, EstStorInflow(Rno), Freq)
                        Next X
                        ' Adding mdur once here makes the first pass of the loop scale step 0 by
                        ' exactly 1.
                        sf = 1
                        mdur = (1 - i1) / (tback / Dur)
                        sf = sf + mdur
                        ' The scale factor falls linearly from 1 at step 0 to i1 at step tback /
                        ' Dur, and holds at i1 after that. The shifted peak becomes Qpk * i1,
                        ' which is the target. For example, i1 = 0.4 over 12 steps gives mdur =
                        ' 0.05.
                        For X = 0 To Pts - tdur
                            sf = sf - mdur
                            If sf < i1 Then sf = i1
                            HyStor(X, Freq) = HyStor(X, Freq) * sf
                        Next X
                        ReqStor(FreqIdx, Rno) = 0
                        For X = 0 To tback / Dur
                            If Hyd(X, EstStorInflow(Rno), Freq) > HyStor(X, Freq) Then ReqStor(FreqIdx, Rno) = ReqStor(FreqIdx, Rno) + (Hyd(X, EstStorInflow(Rno), Freq) - HyStor(X, Freq)) * Dur * 60
                        Next X
                        ReqStor(FreqIdx, Rno) = ReqStor(FreqIdx, Rno) * 0.9
                End Select
            End If

            ' Rewrites the whole volume column on every pass. A zero storage shows as an empty
            ' cell.
            For X = 1 To Idf
                If ReqStor(X, Rno) > 0 Then EstStorGrid(X - 1, 4) = Format(ReqStor(X, Rno), FormatVol(ReqStor(X, Rno))) Else EstStorGrid(X - 1, 4) = ""
            Next

        Next FreqIdx
        PlotEstStorHyd()
        EstStorGrid.Select(-1, -1, False)
    End Sub

    ''' <summary>
    ''' Checked can fire while the window is still being built. The IsLoaded guard skips that first
    ''' call.
    ''' </summary>
    Private Sub PondInputRadBut_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PondInputRadBut.Checked
        If Me.IsLoaded Then
            ' PondTab indexes are 0 input, 1 chart, 2 layout, 3 help and 4 underground layout. The
            ' radio handlers depend on this order.
            PondTab.SelectedIndex = 0
            UGX.Visibility = Visibility.Collapsed
            UGY.Visibility = Visibility.Collapsed
            ShowTargetsCheck.Visibility = Visibility.Collapsed
            ShowExtDetCheck.Visibility = Visibility.Collapsed
            PondX.Visibility = Visibility.Collapsed
            PondY.Visibility = Visibility.Collapsed
        End If
    End Sub

    Private Sub PondChart2DRadBut_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PondChart2DRadBut.Checked
        PondTab.SelectedIndex = 1
        UGX.Visibility = Visibility.Collapsed
        UGY.Visibility = Visibility.Collapsed
        ShowTargetsCheck.Visibility = Visibility.Visible
        ShowExtDetCheck.Visibility = Visibility.Visible
        PondX.Visibility = Visibility.Collapsed
        PondY.Visibility = Visibility.Collapsed
    End Sub

    Private Sub PondLayoutRadBut_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PondLayoutRadBut.Checked
        PondTab.SelectedIndex = 2
        UGX.Visibility = Visibility.Collapsed
        UGY.Visibility = Visibility.Collapsed
        ShowTargetsCheck.Visibility = Visibility.Visible
        ShowExtDetCheck.Visibility = Visibility.Visible
        PondX.Visibility = Visibility.Visible
        PondY.Visibility = Visibility.Visible
        PlotPondSchematicPlan()
    End Sub

    Private Sub PondHelpRadBut_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PondHelpRadBut.Checked
        PondTab.SelectedIndex = 3
        SetPondDiagramImage()
        UGX.Visibility = Visibility.Collapsed
        UGY.Visibility = Visibility.Collapsed
        ShowTargetsCheck.Visibility = Visibility.Collapsed
        ShowExtDetCheck.Visibility = Visibility.Collapsed
        PondX.Visibility = Visibility.Collapsed
        PondY.Visibility = Visibility.Collapsed
    End Sub

    Private Sub PondUGLayRadBut_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PondUGLayRadBut.Checked
        PondTab.SelectedIndex = 4
        ' ActualHeight and ActualWidth of the newly shown tab may be stale until a layout pass.
        ' UpdateLayout forces that pass, and the size is then applied again from the measured
        ' grid.
        CanvasUGL.Height = UGLGrid.ActualHeight
        CanvasUGL.Width = UGLGrid.ActualWidth
        CanvasUGL.UpdateLayout()
        CanvasUGL.Height = UGLGrid.ActualHeight
        CanvasUGL.Width = UGLGrid.ActualWidth
        UGX.Visibility = Visibility.Visible
        UGY.Visibility = Visibility.Visible
        ShowTargetsCheck.Visibility = Visibility.Collapsed
        ShowExtDetCheck.Visibility = Visibility.Collapsed
        PondX.Visibility = Visibility.Collapsed
        PondY.Visibility = Visibility.Collapsed
        ' Section view takes precedence over both plan layouts.
        If SectionView Then
            DrawUGSection()
        ElseIf UGByManuf(Rno) Then
            DrawUGLayout()
        Else
            DrawUGGenericLayout()
        End If
    End Sub

#End Region

#Region "Form Functions ---------------------------------------------------------------------------------------------------------------------"

    ''' <summary>
    ''' Loads the controls of the pond tab for the current pond Rno. Rno is 1-based, so the combo
    ''' index is Rno - 1.
    ''' </summary>
    Public Sub SetupPondTab()
        PondNocmb.SelectedIndex = Rno - 1
        PondName.Text = Rv(Rno)
        HighlightPondButs()
        ' The first storage type flagged true wins: 0 contours, 1 trapezoid, 2 chambers, 3 manual.
        ' If none is flagged, StorageIndex keeps its previous value and no button is checked.
        For i As Integer = 0 To 3
            If StorageType(i, Rno) Then
                StorageIndex = i
                Select Case i
                    Case 0
                        PondContoursBut.IsChecked = True
                        Exit For
                    Case 1
                        PondTrapezoidBut.IsChecked = True
                        Exit For
                    Case 2
                        PondChambersBut.IsChecked = True
                        Exit For
                    Case 3
                        PondManualBut.IsChecked = True
                        Exit For
                End Select
            End If
        Next
        ' Each time the tab is set up, the storage warnings are hidden and image scaling is
        ' switched off along with its buttons.
        StorageWarning.Visibility = Visibility.Hidden
        StorageWarning2.Visibility = Visibility.Hidden
        ImScaling = False
        ButScalePondUp.Visibility = Visibility.Hidden
        ButScalePondDn.Visibility = Visibility.Hidden
        SetupPondInput()
        SetupPondTable()
        PlotStageStorage()
    End Sub

#End Region

End Class
