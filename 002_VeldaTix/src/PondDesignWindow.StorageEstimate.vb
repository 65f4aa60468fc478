' Estimates the detention storage each active return period needs to cut an inflow hydrograph's
' peak down to a target outflow, and handles two view toggles for the pond charts. The storage
' button checks the grid's target flows and builds a storage-limited outflow hydrograph in HyStor,
' shaped according to the inflow hydrograph's type. It sums the inflow excess over that outflow
' into ReqStor, writes the rounded result to grid column 4 and replots. Hyd, Qpk, Vol, Tpk,
' QTarget and ReqStor are shared tables indexed by frequency and by the inflow chosen in
' EstStorInflow(Rno).
Imports System.Data
Imports System.Windows
Imports System.Windows.Media.Media3D
Imports C1.WPF
Imports C1.WPF.FlexGrid


Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Private Sub EstStorBut_Click(sender As Object, e As RoutedEventArgs) Handles EstStorBut.Click

        Dim y0 As Single, yi As Single, y1 As Single
        Dim i As Integer, X2 As Integer
        Dim y3 As Single
        Dim X4 As Integer
        Dim hydtype1 As String
        Dim Qstor As Single
        Dim sumt As Integer, tc1 As Integer, Pt1 As Single, Pt2 As Double
        Dim Qstor1 As Single, dQ As Double, da As Double, db As Double
        Dim sT As Single, Tpk1 As Single, Angle As Double
        Dim Qratio As Single, m As Integer


        ' ReDim without Preserve clears HyStor, so it is rebuilt on every click with one column
        ' per frequency and Pts+1 steps.
        ReDim HyStor(Pts, Idf)

        ' Clearing slot 0 of the hydrograph tables along with this pond's targets and storages
        ' keeps results from an earlier click from carrying over.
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

        For X = 1 To Idf
            If Qpk(EstStorInflow(Rno), X) <= 0 And ActiveP(X) = True Then
                MessageBox.Show("The inflow hydrograph for the " & GetReturnPeriod(X).ToString & "-yr return period has a zero peak Q." & vbCr &
                                "Consider deactivating unused frequencies.", "We're sorry. There seems to be an Input Error.", MessageBoxButton.OK, MessageBoxImage.Error)
                EstStorInflowcmb.Focus()
                Exit Sub
            End If
        Next

        For X = 1 To Idf
            ' Grid row X - 1 holds frequency X, and column 3 is the target outflow. Inactive rows
            ' are still copied into QTarget.
            If Val(EstStorGrid(X - 1, 3)) >= Qpk(EstStorInflow(Rno), X) And ActiveP(X) = True Then
                MessageBox.Show("Target Q must be < Qp In", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                EstStorGrid.Select(X - 1, 3, True)
                Exit Sub
            End If
            QTarget(X, Rno) = Val(EstStorGrid(X - 1, 3))
        Next

        'Check if QTarget Increases with RP
        Qstor1 = 0
        ' Qstor1 holds the previous row's target here and is updated for inactive rows too, so an
        ' inactive row's value still takes part in the next active comparison. The >= test also
        ' rejects equal targets.
        For X = 1 To Idf
            If Qstor1 >= QTarget(X, Rno) And ActiveP(X) = True Then
                MessageBox.Show("Target Q must increase with return period", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                EstStorGrid.Select(X - 1, 3, True)
                Exit Sub
            End If
            Qstor1 = QTarget(X, Rno)
        Next

        ' A zero target means nothing may leave the pond, so the full inflow volume is required.
        For i = 1 To Idf
            If QTarget(i, Rno) <= 0 And ActiveP(i) = True Then
                ReqStor(i, Rno) = Vol(EstStorInflow(Rno), i)
                QTarget(i, Rno) = 0
                EstStorGrid(i, 4) = Format(ReqStor(i, Rno), FormatVol(ReqStor(i, Rno)))
            End If
        Next


        For i = 1 To Idf
            X2 = i
            If ActiveP(i) = True And QTarget(i, Rno) > 0 And Qpk(EstStorInflow(Rno), i) > QTarget(i, Rno) Then

                ' Walks forward to the first step at or after the inflow peak time where inflow
                ' has fallen to the target. That falling-limb crossing fixes when the
                ' storage-limited outflow peaks.
                For X = 0 To Pts - 1
                    sumt = X * Dur
                    If Hyd(X, EstStorInflow(Rno), X2) <= QTarget(i, Rno) And sumt >= Tpk(EstStorInflow(Rno), X2) Then Exit For
                Next


                y0 = Math.Abs(QTarget(i, Rno) - Hyd(X, EstStorInflow(Rno), X2))
                yi = Math.Abs(QTarget(i, Rno) - Hyd(X - 1, EstStorInflow(Rno), X2))

                ' Snaps to whichever of the two neighbouring steps lies nearer the target. For
                ' example, target 5 with inflow 4.6 here and 5.8 one step earlier keeps this step,
                ' because 0.4 < 0.8.
                If y0 > yi Then
                    X = X - 1
                    sumt = X * Dur
                End If


                For X = 0 To Pts
                    HyStor(X, X2) = 0
                Next


                hydtype1 = HydType(EstStorInflow(Rno))

                Select Case hydtype1
                    ' Outflow rises in a straight line from zero to the target at the crossing
                    ' step. Storage is the inflow volume less a triangle whose base runs to the
                    ' step where inflow first returns to zero. For example, end step 10, Dur 5 and
                    ' target 2 remove 10*5*60*2*0.5 = 3000 from Vol.
                    Case "Rational", "Mod Rational"
                        'CALC Tpk and Qpk STORAGE-LIMITED hydrograph (like rational)
                        Qstor = sumt / Dur
                        For X = 0 To sumt / Dur
                            HyStor(X, X2) = QTarget(X2, Rno) / Qstor * X
                        Next

                        For X = Tpk(EstStorInflow(Rno), X2) / Dur To Pts
                            If Hyd(X, EstStorInflow(Rno), X2) = 0 Then
                                Exit For
                            End If
                        Next

                        ReqStor(i, Rno) = ((X * Dur * 60) * QTarget(X2, Rno)) * 0.5
                        ReqStor(i, Rno) = Vol(EstStorInflow(Rno), X2) - ReqStor(i, Rno)


                    Case "Manual"
                        'CALC Tpk and Qpk STORAGE-LIMITED hydrograph (keeps line to Tpk of orig hyd)
                        For X = 1 To Tpk(EstStorInflow(Rno), X2) / Dur
                            dQ = (Hyd(X, EstStorInflow(Rno), X2) - Hyd(X - 1, EstStorInflow(Rno), X2))
                            Angle = Math.Atan(dQ / Dur)
                            ' π/8 rad is 22.5°, so this stops at the first rising step whose rise
                            ' per Dur is at least about 0.41, and the outflow line starts one step
                            ' earlier. If no step qualifies, X4 and y3 keep their values from the
                            ' previous frequency, or zero on the first pass.
                            If Angle >= Math.PI / 8 Then
                                X4 = X - 1
                                y3 = Hyd(X4, EstStorInflow(Rno), X2)
                                Exit For
                            End If
                        Next

                        dQ = (QTarget(X2, Rno) - y3)
                        Tpk1 = sumt / Dur - X4

                        For X = X4 To X4 + Tpk1
                            y1 = dQ / Tpk1 * (X - X4)
                            HyStor(X, X2) = y3 + y1
                        Next

                        ' Clipping the line to the inflow keeps the outflow from exceeding the
                        ' inflow at any step.
                        For X = 0 To sumt / Dur
                            If HyStor(X, X2) > Hyd(X, EstStorInflow(Rno), X2) Then
                                HyStor(X, X2) = Hyd(X, EstStorInflow(Rno), X2)
                            End If
                        Next

                        'Calculate reqstor protection volume
                        ReqStor(i, Rno) = 0
                        ' Storage is the inflow excess over outflow summed step by step, each
                        ' difference times Dur*60.
                        For X = 0 To sumt / Dur
                            If Hyd(X, EstStorInflow(Rno), X2) > HyStor(X, X2) Then ReqStor(i, Rno) = ReqStor(i, Rno) + (Hyd(X, EstStorInflow(Rno), X2) - HyStor(X, X2)) * Dur * 60
                        Next


                    Case "EvensomethingElse"
                        'CALC Tpk and Qpk STORAGE-LIMITED hydrograph (approximation of Rational)
                        Qstor1 = 0

                        ' Tries each rising-limb step above 0.01*SIQFactor as the start of the
                        ' outflow line and keeps the largest storage. The search stops at the
                        ' first start whose storage falls below the best so far, and storage stays
                        ' zero if no step passes the threshold.
                        For Y = 1 To Tpk(EstStorInflow(Rno), X2) / Dur
                            Pt1 = Hyd(Y, EstStorInflow(Rno), X2)

                            If Pt1 > 0.01 * SIQFactor Then
                                tc1 = Y
                                Pt1 = Hyd(tc1, EstStorInflow(Rno), X2)


                                For X = 0 To Pts
                                    HyStor(X, X2) = 0
                                Next

                                Pt2 = QTarget(X2, Rno) - Pt1

                                ' sT is the number of steps from the chosen start to the crossing
                                ' step, over which the line climbs from Pt1 to the target.
                                sT = (sumt / Dur) - tc1  '(subtract intersection time index)

                                For X = tc1 To tc1 + sT
                                    y1 = Pt2 / sT * (X - tc1)
                                    HyStor(X, X2) = Pt1 + y1
                                Next

                                For X = tc1 To sumt / Dur
                                    If HyStor(X, X2) > Hyd(X, EstStorInflow(Rno), X2) Then HyStor(X, X2) = Hyd(X, EstStorInflow(Rno), X2)
                                Next

                                'Calculate protection volume
                                ReqStor(i, Rno) = 0
                                For X = tc1 To sumt / Dur
                                    If Hyd(X, EstStorInflow(Rno), X2) > HyStor(X, X2) Then ReqStor(i, Rno) = ReqStor(i, Rno) + (Hyd(X, EstStorInflow(Rno), X2) - HyStor(X, X2)) * Dur * 60
                                Next

                                If ReqStor(i, Rno) > Qstor1 Then
                                    Qstor1 = ReqStor(i, Rno)
                                ElseIf Qstor1 > ReqStor(i, Rno) Then
                                    Exit For
                                End If

                            End If
                        Next
                        ReqStor(i, Rno) = Qstor1


                    Case Else
                        ' The inflow hydrograph is shifted later by m steps, the lag from its peak
                        ' to the crossing. It is then damped by a factor that falls linearly from
                        ' 1 at step 0 to Qratio at the crossing step and holds there. For example,
                        ' Qratio 0.4 over 10 steps gives db 0.06, so the factors run 1, 0.94 …
                        ' 0.4.
                        Qratio = QTarget(i, Rno) / Qpk(EstStorInflow(Rno), X2)
                        m = (sumt - Tpk(EstStorInflow(Rno), X2)) / Dur

                        For X = 0 To Pts - m
                            ' The first m entries keep the zeros set above, so the shifted
                            ' hydrograph starts from rest.
                            HyStor(X + m, X2) = Hyd(X, EstStorInflow(Rno), X2)
                        Next
                        da = 1
                        db = (1 - Qratio) / (sumt / Dur)
                        ' Adding db first lets the decrement at the top of the loop yield exactly
                        ' 1 at step 0.
                        da = da + db
                        For X = 0 To Pts - m
                            da = da - db
                            If da < Qratio Then da = Qratio
                            HyStor(X, X2) = HyStor(X, X2) * da
                        Next

                        'Calculate Reservoir Protection Volume
                        ReqStor(i, Rno) = 0
                        For X = 0 To sumt / Dur
                            If Hyd(X, EstStorInflow(Rno), X2) > HyStor(X, X2) Then ReqStor(i, Rno) = ReqStor(i, Rno) + ((Hyd(X, EstStorInflow(Rno), X2) - HyStor(X, X2)) * Dur * 60)
                        Next
                        ' Only this case reduces the summed excess, keeping 90% of it.
                        ReqStor(i, Rno) = ReqStor(i, Rno) * 0.9
                End Select

            End If

            'Show Rounded ReqStor
            For X = 1 To Idf
                ' This refresh runs inside the frequency loop, so the whole column is rewritten
                ' after each frequency, and zero or negative storages show blank.
                If ReqStor(X, Rno) > 0 Then
                    EstStorGrid(X - 1, 4) = Format(ReqStor(X, Rno), FormatVol(ReqStor(X, Rno)))
                Else
                    EstStorGrid(X - 1, 4) = ""
                End If
            Next

        Next i

        ' Replots once all frequencies are computed, then clears any grid selection left by a
        ' validation message.
        PlotEstStorHyd()

        EstStorGrid.Select(-1, -1, False)

    End Sub


    ''' <summary>
    ''' Switches to the 3D chart tab, hides the underground-layout axis labels and redraws the
    ''' surface.
    ''' </summary>
    Private Sub PondChart3DRadBut_Checked(sender As Object, e As RoutedEventArgs) Handles PondChart3DRadBut.Checked
        PondTab.SelectedIndex = 2
        UgXAxisLabel.Visibility = System.Windows.Visibility.Collapsed
        UgYAxisLabel.Visibility = System.Windows.Visibility.Collapsed

        Call Plot3DSurface()
    End Sub


    ''' <summary>
    ''' Switches to the underground layout tab and redraws it as a section, a manufacturer layout or
    ''' a generic layout.
    ''' </summary>
    Private Sub PondUGLayRadBut_Checked(sender As Object, e As RoutedEventArgs) Handles PondUGLayRadBut.Checked

        PondTab.SelectedIndex = 4

        ' FORCE A RE-SIZE OF CONTROL!
        '-----------------------------------
        CanvasUGL.Height = UGLGrid.ActualHeight
        CanvasUGL.Width = UGLGrid.ActualWidth
        ' UpdateLayout forces a measure pass after the tab switch. The size is then set again from
        ' the refreshed ActualHeight and ActualWidth so the drawing below uses current dimensions.
        CanvasUGL.UpdateLayout()

        CanvasUGL.Height = UGLGrid.ActualHeight
        CanvasUGL.Width = UGLGrid.ActualWidth

        UgXAxisLabel.Visibility = System.Windows.Visibility.Visible
        UgYAxisLabel.Visibility = System.Windows.Visibility.Visible


        ' Section view takes precedence. Otherwise UGByManuf for the current pond picks between
        ' the manufacturer and generic layouts.
        If SectionView = True Then
            Call DrawUGSection()
        Else
            If UGByManuf(Rno) = True Then
                Call DrawUGLayout()
            Else
                Call DrawUGGenericLayout()
            End If
        End If

    End Sub
End Class
