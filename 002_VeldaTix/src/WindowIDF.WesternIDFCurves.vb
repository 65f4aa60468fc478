' Turns the depth values and elevation entered in NOAATable and the region chosen in
' StateRegionBox into IDF depth arrays. ComputeWesternIDFCurves reads and checks those inputs,
' then calls GetNOAA2Coeffs, which sets regional coefficients and two end-point depths in shared
' class fields. It then fills Min60 between those end points, scales it into Min5, Min15 and
' Min30, and finally hands off to ComputeBDECoeffs. GetNOAA2Coeffs depends on Hr1 through Hr4 and
' HrElev, so it must run after they are read.
Imports System.Math
Imports System.Data.OleDb
Imports System.Data.DataSet
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class WindowIDF
    Inherits System.Windows.Window


    ''' <summary>
    ''' Stops with a message box and leaves the arrays untouched when input is rejected; otherwise
    ''' it overwrites Min5, Min15, Min30 and Min60.
    ''' </summary>
    Public Sub ComputeWesternIDFCurves()

        Dim TempA As Single

        Hr1 = Val(NOAATable(0, 0))
        Hr2 = Val(NOAATable(1, 0))
        Hr3 = Val(NOAATable(0, 1))
        Hr4 = Val(NOAATable(1, 1))
        HrElev = Val(NOAATable(3, 0))
        HrState = StateRegionBox.SelectedItem

        ' All four values are checked because Hr1, Hr3 and Hr4 are later used as divisors in
        ' GetNOAA2Coeffs, so zero would divide by zero.
        If Hr1 <= 0 Or Hr2 <= 0 Or Hr3 <= 0 Or Hr4 <= 0 Then
            Msg = "Value(s) out of realistic range."
            MsgBox(Msg, vbExclamation, "Data Error")
            Exit Sub
        End If

        ' An entry whose last character is not a nonzero digit gives Val of 0 and is treated as no
        ' selection.
        If Val(Right(HrState, 1)) = 0 Then  'Skip if no state has been selected
            Msg = "Please select a State"
            MsgBox(Msg, vbExclamation, "Data Error")
            Exit Sub
        End If

        ' These regions take the empty first branch because their formulas in GetNOAA2Coeffs never
        ' use HrElev, so elevation is required only for the other regions.
        Select Case HrState
            Case "Colorado-2", "Idaho-1", "Idaho-3",
                "Oregon-2", "Oregon-3", "Oregon-4", "Oregon-5",
                "Washington-2", "Washington-3", "Washington-4"
            Case Else
                If HrElev <= 0 Then
                    Msg = "Please enter Average Elevation."
                    MsgBox(Msg, vbExclamation, "Data Error")
                    Exit Sub
                End If
        End Select

        ' Indices 1 and 3 are never computed below, so they are zeroed here and stay zero.
        Min5(1) = 0
        Min15(1) = 0
        Min60(1) = 0
        Min5(3) = 0
        Min15(3) = 0
        Min60(3) = 0

        Array.Clear(Min30, 0, Idf)
        ' Clears four entries starting at index 4 so that no values from an earlier run survive
        ' before the refill.
        Array.Clear(Min5, 4, 4)
        Array.Clear(Min15, 4, 4)
        Array.Clear(Min60, 4, 4)

        Call GetNOAA2Coeffs(HrState)
        Min60(2) = Hour1Depth2Yr
        ' The end points are spread across the range. With Hour1Depth2Yr 1.0 and Hour1Depth100Yr
        ' 3.45, TempA is 0.5, giving Min60(4..8) of 1.61, 2.075, 2.6, 3.05 and 3.45. The divisor
        ' 4.9 means a factor of 4.9 would land exactly on the upper end.
        TempA = (Hour1Depth100Yr - Hour1Depth2Yr) / 4.9
        Min60(4) = Min60(2) + 1.22 * TempA
        Min60(5) = Min60(2) + 2.15 * TempA
        Min60(6) = Min60(2) + 3.2 * TempA
        Min60(7) = Min60(2) + 4.1 * TempA
        Min60(8) = Hour1Depth100Yr

        ' Account for loss of accuracy in relationship for 5-min, 15-min, 30-min

        For X = 1 To 8
            ' Only index 2 and indices 4 to 8 are filled. For example, Min60(2) = 1.0 gives Min5
            ' 3.48, Min30 1.58 and Min15 2.28.
            Select Case X
                Case 2, 4 To 8
                    Min5(X) = Min60(X) * 0.29 * 12
                    Min30(X) = Min60(X) * 0.79 * 2
                    Min15(X) = Min60(X) * 0.57 * 4
            End Select
        Next X

        ' Called only after every array is filled, so it sees this run's values.
        ComputeBDECoeffs()

    End Sub

    ''' <summary>
    ''' Regions that share a case share coefficients. A state matching no case leaves all fields as
    ''' they were.
    ''' </summary>
    Public Sub GetNOAA2Coeffs(State As String)
        'This program gets the regional coefficients for NOAA Atlas 2
        Select Case State

            Case "Colorado-1", "Wyoming-3"
                Intercept2Yr = 0.218
                Slope2Yr = 0.709
                Offset2Yr = 0
                Intercept100Yr = 1.897
                Slope100Yr = 0.439
                Elevation100Yr = -0.008
                ' Colorado-1 example: Hr1 1.0 and Hr3 2.0 give 0.218 + 0.709 × 1.0 × 0.5 = 0.5725.
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                ' Continuing the example, Hr2 2, Hr4 4 and HrElev 6000 give 1.897 + 0.439 − 0.48 =
                ' 1.856.
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hr2 * (Hr2 / Hr4) + Elevation100Yr * (HrElev / 100)

            Case "Colorado-2"
                Intercept2Yr = -0.011
                Slope2Yr = 0.942
                Offset2Yr = 0
                Intercept100Yr = 0.494
                Slope100Yr = 0.755
                Elevation100Yr = 0
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hr2 * (Hr2 / Hr4)

            Case "Colorado-3", "Wyoming-2", "Montana-2"
                Intercept2Yr = 0.019
                Slope2Yr = 0.711
                Offset2Yr = 0
                Intercept100Yr = 0.338
                Slope100Yr = 0.67
                Elevation100Yr = 0.001
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hr2 * (Hr2 / Hr4) + Elevation100Yr * (HrElev / 100)

            Case "Colorado-4", "Wyoming-1", "Montana-1"
                Intercept2Yr = 0.028
                Slope2Yr = 0.89
                Offset2Yr = 0
                Intercept100Yr = 0.671
                Slope100Yr = 0.757
                Elevation100Yr = -0.003
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hr2 * (Hr2 / Hr4) + Elevation100Yr * (HrElev / 100)

            Case "Idaho-1", "Oregon-2", "Washington-2"
                Intercept2Yr = 0.077
                Slope2Yr = 0.715
                Offset2Yr = 0
                Intercept100Yr = 0.187
                Slope100Yr = 0.833
                Elevation100Yr = 0
                ' A fixed constant is subtracted here in addition to the regression terms.
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3) - 0.00012944571359865337
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hr2 * (Hr2 / Hr4)

            Case "Idaho-2", "Oregon-1", "Washington-1"
                Intercept2Yr = 0.019
                Slope2Yr = 0.711
                Offset2Yr = 0.001
                Intercept100Yr = 0.338
                Slope100Yr = 0.67
                Elevation100Yr = 0.001
                ' This is the only case where Offset2Yr is nonzero, so elevation enters the 2-year
                ' depth here.
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3) + Offset2Yr * (HrElev / 100)
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hr2 * (Hr2 / Hr4) + Elevation100Yr * (HrElev / 100)

            Case "Idaho-3"
                Intercept2Yr = 0.005
                Slope2Yr = 0.852
                Offset2Yr = 0
                Intercept100Yr = 0.322
                Slope100Yr = 0.789
                Elevation100Yr = 0
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hr2 * (Hr2 / Hr4)

            Case "Oregon-3", "Washington-3"
                Intercept2Yr = 0.157
                Slope2Yr = 0.513
                Offset2Yr = 0
                Intercept100Yr = 0.324
                Slope100Yr = 0.752
                Elevation100Yr = 0
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                ' The 100-year depth is built from the Hour1Depth2Yr value just computed, scaled
                ' by Hr2/Hr1, so this line must follow the one above it.
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hour1Depth2Yr * (Hr2 / Hr1)

            Case "Oregon-4"
                Intercept2Yr = 0.16
                Slope2Yr = 0.52
                Offset2Yr = 0
                Intercept100Yr = 0.177
                Slope100Yr = 0.965
                Elevation100Yr = 0
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hour1Depth2Yr * (Hr2 / Hr1)

            Case "Oregon-5", "Washington-4"
                Intercept2Yr = 0.005
                Slope2Yr = 0.852
                Offset2Yr = 0
                Intercept100Yr = 0.322
                Slope100Yr = 0.789
                Elevation100Yr = 0
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hr2 * (Hr2 / Hr4)

        End Select

    End Sub

End Class
