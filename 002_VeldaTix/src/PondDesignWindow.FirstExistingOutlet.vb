' Handles outlet-page events and chooses the starting outlet of pond Rno, storing it in the shared
' CI, WI and OutletType fields. Culverts are searched before weirs and risers, and a pond with
' neither falls back to culvert 1.
Imports System.Windows

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Private Sub StructHGCheck_Checked(sender As Object, e As RoutedEventArgs) Handles StructHGCheck.Checked
        ' The IsLoaded guard skips redrawing while the window is still being built.
        If Me.IsLoaded = True Then
            Select Case OutletsTab.SelectedIndex
                Case 2
                    PlotStageDischarge()
                Case 4
                    PlotNewSchematic()
            End Select
        End If
    End Sub


    Private Sub BackStep1But_Click(sender As Object, e As RoutedEventArgs) Handles BackStep1But.Click
        Step1.IsSelected = True

    End Sub

    Private Sub FindFirstExistingOutlet()
        'this routine finds the first OutletNo Type from a pond with more than one outlet or finds the first weir or riser
        CI = 0
        WI = 0
        ' Slots are scanned upward from 1, so the lowest-numbered culvert wins.
        For X = 1 To MaxOutlets
            If CulvType(X, Rno) <> Nothing Then
                CI = X
                OutletType = CulvType(CI, Rno)
                If CI = 1 Then OutletsCulvBut.IsChecked = True
                Exit For
            End If
        Next
        ' Weirs and risers are searched only when no culvert exists; for example, WType(2, Rno) =
        ' "Riser" gives WI = 2 and OutletType "Riser".
        If CI = 0 Then
            For X = 1 To MaxOutlets
                If WType(X, Rno) <> Nothing Then
                    WI = X
                    If WType(X, Rno) = "Riser" Then
                        OutletType = "Riser"
                        OutletsRiserBut.IsChecked = True
                    Else
                        OutletType = "Weir"
                    End If
                    Exit For
                End If
            Next

        End If
        If CI = 0 And WI = 0 Then
            CI = 1   ' select the first culvert 
            OutletType = "Culvert"
            OutletsCulvBut.IsChecked = True
        End If

    End Sub
End Class
