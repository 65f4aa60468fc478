' Validates the groundwater pond inputs for the pond selected by GwNo, one grid row at a time,
' storing each value in per-pond arrays and stopping at the first failure with a message box. Once
' every check passes it computes the pond's storage volume and runs ComputeGroundwater. The shared
' ErrorCalcStop flag then decides whether the pond is marked as calculated or has its results
' zeroed. Finally it refreshes both grids and redraws the selected plot through PlotDirectorGw.
Imports System.Deployment.Application

Imports System.Runtime.Remoting
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media.Animation

Imports C1.WPF.Chart
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Private Sub ButGwOk_Click(sender As Object, e As RoutedEventArgs) Handles ButGwOk.Click

        ' The pond is marked uncalculated first, so any early Exit Sub leaves it flagged as not
        ' current. ErrorCalcStop is cleared so an error from an earlier run cannot carry into this
        ' one.
        GwCurrentCalc(GwNo) = False
        ErrorCalcStop = False
        GwId(GwNo) = CStr(GwInputGrid(0, 0))
        ' A blank ID falls back to a generated name, e.g. GwNo = 3 gives "Pond 3".
        If GwId(GwNo) = "" Then GwId(GwNo) = "Pond " & GwNo.ToString

        UpdateGwList()

        'pond bottom cannot be below water table
        GwBtmElev(GwNo) = Val(GwInputGrid(2, 0))
        ' This reads the water table straight from grid row 9, because GwSHGWElev is not stored
        ' until further down.
        If GwBtmElev(GwNo) < Val(GwInputGrid(9, 0)) Then
            Msg = "Bottom of Pond cannot be below Water Table"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        GwBtmLen(GwNo) = Val(GwInputGrid(3, 0))
        If GwBtmLen(GwNo) <= 0 Then
            Msg = "Bottom Length must be > 0"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        GwBtmWid(GwNo) = Val(GwInputGrid(4, 0))
        If GwBtmWid(GwNo) <= 0 Then
            Msg = "Bottom Width must be > 0"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        ' Length must be at least the width: 200/50 = 4 passes, while 40/50 = 0.8 is rejected.
        Dim ratioLW As Single = GwBtmLen(GwNo) / GwBtmWid(GwNo)
        If ratioLW < 1 Or ratioLW > 100 Then
            Msg = "Bottom Length to Width ratio (L/W) must be between 1 and 100" & vbCr & vbCr &
                "Ideally L/W = 1, 2, 4, 10 or 100"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        GwPondDepth(GwNo) = Val(GwInputGrid(5, 0))
        If GwPondDepth(GwNo) <= 0 Then
            Msg = "Pond Depth must be > 0"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        GwSideSlope(GwNo) = Val(GwInputGrid(6, 0))
        If GwSideSlope(GwNo) < 0 Then
            Msg = "Side Slope must be >= 0"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        GwPondVoids(GwNo) = Val(GwInputGrid(7, 0))
        If GwPondVoids(GwNo) <= 0 Or GwPondVoids(GwNo) > 100 Then
            Msg = "Pond Voids must be > 0 and <=100"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            ' This is the only check that repairs its input. Voids are reset to 100 in both the
            ' grid and the array, so the next OK uses 100 unless the user edits it again.
            GwInputGrid(7, 0) = "100"
            GwPondVoids(GwNo) = 100
            Exit Sub
        End If

        GwSHGWElev(GwNo) = Val(GwInputGrid(9, 0))
        ' When row 10 is 0 this check is skipped, but the check on GwImpElev below still applies.
        If GwSHGWElev(GwNo) <= Val(GwInputGrid(10, 0)) And Val(GwInputGrid(10, 0)) <> 0 Then
            Msg = "Water Table elevation must be above Impervious Layer"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        GwImpElev(GwNo) = Val(GwInputGrid(10, 0))
        If GwImpElev(GwNo) >= GwSHGWElev(GwNo) Then
            Msg = "Impervious layer elevation must be below Water Table"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        ' Gwf is not read from the grid in this handler; the value it already holds must lie in
        ' (0, 0.41].
        If Gwf(GwNo) <= 0 Or Gwf(GwNo) > 0.41 Then
            Msg = "Invalid Fillable Soil Porosity, f (typically 0.2 to 0.3)"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        GwKvs(GwNo) = Val(GwInputGrid(13, 0))
        If GwKvs(GwNo) <= 0 Then
            Msg = "Invalid Vertical Conductivity rate"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        GwFS(GwNo) = Val(GwInputGrid(14, 0))
        If GwFS(GwNo) < 1 Or GwFS(GwNo) > 10 Then
            Msg = "Invalid Factor of Safety (typically 2.0)"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        GwKh(GwNo) = Val(GwInputGrid(16, 0))
        If GwKh(GwNo) <= 0 Then
            Msg = "Invalid Horizontal Conductivity rate"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        GwTreatVol(GwNo) = Val(GwInputGrid(18, 0))
        If GwTreatVol(GwNo) <= 0 Then
            Msg = "Invalid Treatment Volume"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        'check volume
        Dim VolPond As Single = GwBtmLen(GwNo) * GwBtmWid(GwNo) * GwPondDepth(GwNo) +
                        (GwBtmLen(GwNo) + GwBtmWid(GwNo)) * GwSideSlope(GwNo) * GwPondDepth(GwNo) ^ 2
        ' The volume is bottom area times depth, plus the sloped side strips, plus the corner
        ' term. For L = 100, W = 50, D = 2, z = 3: 10000 + 150·3·4 = 11800, plus 1.3333·9·8 ≈ 96,
        ' giving about 11896.
        VolPond = VolPond + 1.3333 * GwSideSlope(GwNo) ^ 2 * GwPondDepth(GwNo) ^ 3
        ' Voids are a percentage, so 40 scales the example to about 4758.4 of usable storage.
        VolPond = VolPond * GwPondVoids(GwNo) * 0.01
        If GwTreatVol(GwNo) > VolPond Then
            Msg = "Treatment Volume Exceeds Total Pond Volume of " & Format(VolPond, FormatVol(VolPond)) & " " & UnitVol
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        GwVolPond(GwNo) = VolPond

        'checks passed----------------------------------------------------------------
        ComputeGroundwater()
        ' On a failed calculation every result array for this pond is zeroed, so the grids and
        ' plots show no stale results.
        If ErrorCalcStop = True Then
            GwCurrentCalc(GwNo) = False
            ErrorCalcStop = False
            GwTimeTotal(GwNo) = 0
            GwTimeUnsat(GwNo) = 0
            GwTimeSat(GwNo) = 0
            GwVolSat(GwNo) = 0
            GwVolUnSat(GwNo) = 0
            GwElevTreat(GwNo) = 0
            GwElevUnsat(GwNo) = 0
            GwFx(GwNo) = 0
            GwFy(GwNo) = 0
            GwFx1(GwNo) = 0
            GwFx2(GwNo) = 0
            GwMaxRad(GwNo) = 0
        Else
            GwCurrentCalc(GwNo) = True
        End If
        ' This is set to 1 whether or not the calculation succeeded.
        NPointsGw(GwNo) = 1

        ' reset the cursor
        Me.Cursor = System.Windows.Input.Cursors.Arrow
        ' The grids are refreshed only after the calculation, so they show the values just stored
        ' or zeroed.
        UpdateGwInputGrid()
        UpdateGwOutputGrid()

        'display plot Gw Section as default
        PlotDirectorGw()

    End Sub

    ''' <summary>
    ''' Each toggle is tested on its own, in the order section, stage-storage, Fx/Fy. With none
    ''' checked, nothing is drawn.
    ''' </summary>
    Sub PlotDirectorGw()
        If BtnGwSection.IsChecked Then PlotGroundwater()
        If BtnGwStageStor.IsChecked Then PlotGwStageStor()
        If BtnGwFxFy.IsChecked Then PlotGwFxFy()
    End Sub

End Class
