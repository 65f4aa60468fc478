' Rebuilds the stage-storage table for the pond selected by Rno when Done is clicked, working on
' the shared arrays Stg, Elev, Cnt, Ins and Ts. For StorageIndex 0 it derives storage from contour
' areas; for StorageIndex 3 it derives storage from entered total storage. The table is then cut
' off at its first incomplete row. After that, ComputeIntermediate, FillPondTable and
' PlotStageStorage run in that order, and the scale-button step sizes are reset from the new
' values.
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

#Region "Populate Underground Storage Tables"

    Private Sub DoneBut_Click(sender As Object, e As RoutedEventArgs) Handles DoneBut.Click

        Dim lastrow As Integer
        Dim VolSum As Single
        Dim VolumeMet As String

        Select Case StorageIndex
            Case 0
                ' While scaling is active, the scaled contours, including row 0, replace the grid
                ' values before any volume is computed.
                If ImScaling = True Then
                    For X = 0 To Grows
                        Cnt(StorageIndex, X, Rno) = NewContour(X)
                    Next
                End If
                For X = 1 To Grows
                    If Stg(StorageIndex, X, Rno) > 0! And Cnt(StorageIndex, X, Rno) > 0! Then
                        ' VolSum is the stage difference between this row and the one below, i.e.
                        ' the depth of the slice.
                        VolSum = Stg(StorageIndex, X, Rno) - Stg(StorageIndex, X - 1, Rno)
                        VolumeMet = CVolumeBy(Rno)
                        Select Case VolumeMet
                            Case "Conic"
                                ' Conic method: (A1 + A2 + √(A1·A2)) · depth / 3. With A1=100,
                                ' A2=400 and depth 2, this gives √40000=200, a sum of 700, and
                                ' 700·0.3333·2 ≈ 466.6.
                                Ins(StorageIndex, X, Rno) = (Cnt(StorageIndex, X - 1, Rno) * Cnt(StorageIndex, X, Rno)) ^ 0.5
                                Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) + Cnt(StorageIndex, X - 1, Rno) + Cnt(StorageIndex, X, Rno)
                                Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) * 0.3333 * VolSum
                            Case Else
                                ' Average end area: (A1 + A2) / 2 · depth, so the same rows give
                                ' (100+400)/2·2 = 500.
                                Ins(StorageIndex, X, Rno) = (Cnt(StorageIndex, X - 1, Rno) + Cnt(StorageIndex, X, Rno)) * 0.5
                                Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) * VolSum
                        End Select
                        ' CVoids is a percentage; with 40 the slice volume is multiplied by 0.4.
                        Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) * CVoids(Rno) * 0.01

                        ' Totals accumulate from row 0. Row 0's Ts is used as it stands, because
                        ' this case never resets it.
                        Ts(StorageIndex, X, Rno) = Ts(StorageIndex, X - 1, Rno) + Ins(StorageIndex, X, Rno)
                        lastrow = X
                    Else
                        ' A row lacking a positive stage or area is blanked completely.
                        Stg(StorageIndex, X, Rno) = 0!
                        Elev(StorageIndex, X, Rno) = 0!
                        Cnt(StorageIndex, X, Rno) = 0!
                        Ins(StorageIndex, X, Rno) = 0!
                        Ts(StorageIndex, X, Rno) = 0!
                    End If
                Next
                For X = 0 To Grows
                    ' Only one warning is shown however many rows fail; it does not stop the
                    ' processing.
                    If Elev(StorageIndex, X, Rno) > 0 And Cnt(StorageIndex, X, Rno) <= 0! Then
                        MessageBox.Show("Contour Areas should be > zero." & vbCr &
                                      "Pond Profile plots may not render properly.",
                                      "Data Warning", MessageBoxButton.OK, MessageBoxImage.Warning)
                        Exit For
                    End If
                Next
            Case 3
                If ImScaling = True Then
                    For X = 0 To Grows
                        Ts(StorageIndex, X, Rno) = NewTotStor(X)
                    Next
                End If
                ' In this mode row 0 is forced to zero incremental and total storage.
                Ins(StorageIndex, 0, Rno) = 0
                Ts(StorageIndex, 0, Rno) = 0
                For X = 1 To Grows
                    If Val(Stg(StorageIndex, X, Rno)) > 0 And Val(Ts(StorageIndex, X, Rno)) > 0 Then
                        VolSum = Stg(StorageIndex, X, Rno) - Stg(StorageIndex, X - 1, Rno)
                        ' Incremental storage is recovered as the difference of consecutive
                        ' totals.
                        Ins(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) - Ts(StorageIndex, X - 1, Rno)
                        lastrow = X
                    Else
                        Stg(StorageIndex, X, Rno) = 0!
                        Elev(StorageIndex, X, Rno) = 0!
                        Cnt(StorageIndex, X, Rno) = 0!
                        Ins(StorageIndex, X, Rno) = 0!
                        Ts(StorageIndex, X, Rno) = 0!
                    End If
                Next
        End Select
        For X = 1 To Grows
            ' The first row with a zero stage, elevation or total ends the table, and every later
            ' row is cleared so the data stays contiguous.
            If Stg(StorageIndex, X, Rno) = 0! Or Elev(StorageIndex, X, Rno) = 0 Or Ts(StorageIndex, X, Rno) = 0! Then
                For Y = X To Grows
                    Stg(StorageIndex, Y, Rno) = 0!
                    Elev(StorageIndex, Y, Rno) = 0!
                    Cnt(StorageIndex, Y, Rno) = 0!
                    Ins(StorageIndex, Y, Rno) = 0!
                    Ts(StorageIndex, Y, Rno) = 0!
                Next
                ' lastrow is reduced to the last row kept, even if later rows had been valid.
                If X - 1 < lastrow Then lastrow = X - 1
                Exit For
            End If
        Next

        ComputeIntermediate()
        FillPondTable()
        PlotStageStorage()

        ' lastrow counts rows after row 0, so lastrow 2 means three rows.
        If lastrow < 2 Then
            MessageBox.Show("At least three (3) rows of data are required for accurate results", "Data Warning", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            SetupPondInput()
            PondContoursGrid.ShowMarquee = False
            PondContoursGrid.Select(1, 0, True)
            NextStep3But.IsEnabled = True
        End If

        For X = 0 To Grows
            If StorageIndex = 0 Then
                ' Each scale click moves a value by 1% of its current size, using contours or
                ' totals to match the input mode.
                PondScaleIncr(X) = Cnt(StorageIndex, X, Rno) * 0.01
            ElseIf StorageIndex = 3 Then
                PondScaleIncr(X) = Ts(StorageIndex, X, Rno) * 0.01
            End If
        Next
        ' Clearing the flag makes the next Done use the grid values instead of NewContour or
        ' NewTotStor.
        ImScaling = False
        ButScalePondUp.Visibility = Visibility.Visible
        ButScalePondDn.Visibility = Visibility.Visible
    End Sub


#End Region

#Region "Post-Processing Subs"


#End Region

End Class
