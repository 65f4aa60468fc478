Imports System.Math
Imports System.Data.OleDb
Imports System.Data.DataSet
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class WindowIDF
    Inherits System.Windows.Window


    Public Sub SetupCoeffTable()

        With CoeffTable.RowHeaders
            .Columns(0).Width = New GridLength(80)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With

        ' Grid column X-1 shows array slot X. The eight headers below match slots 1 to 8.
        For X = 1 To Idf
            CoeffTable.Columns(X - 1).Width = New GridLength(72)
            CoeffTable.Columns(X - 1).HorizontalAlignment = HorizontalAlignment.Center
        Next X

        With CoeffTable
            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center

            .ColumnHeaders(0, 0) = "1-yr"
            .ColumnHeaders(0, 1) = "2-yr"
            .ColumnHeaders(0, 2) = "3-yr"
            .ColumnHeaders(0, 3) = "5-yr"
            .ColumnHeaders(0, 4) = "10-yr"
            .ColumnHeaders(0, 5) = "25-yr"
            .ColumnHeaders(0, 6) = "50-yr"
            .ColumnHeaders(0, 7) = "100-yr"

            ' In polynomial entry mode, A, B, C and D are held in CoeffB, CoeffD, CoeffE and
            ' CoeffF. Row 4 is used only in that mode.
            If OptionCoeff.IsChecked = True And OptionCoeffPoly.IsChecked = True Then
                .RowHeaders(0, 0) = "Cf"
                .RowHeaders(1, 0) = "A"
                .RowHeaders(2, 0) = "B"
                .RowHeaders(3, 0) = "C"
                .RowHeaders(4, 0) = "D"
            Else
                .RowHeaders(0, 0) = "Cf"
                .RowHeaders(1, 0) = "B"
                .RowHeaders(2, 0) = "D"
                .RowHeaders(3, 0) = "E"
                .RowHeaders(4, 0) = ""
            End If
        End With

        For X = 0 To 4
            CoeffTable.Rows(X).Height = "26"
        Next

        For X = 1 To Idf
            CoeffTable(0, X - 1) = Format(Cf(X), "0.00")
            CoeffTable(1, X - 1) = Format(CoeffB(X), "0.0000")
            CoeffTable(2, X - 1) = Format(CoeffD(X), "0.0000")
            CoeffTable(3, X - 1) = Format(CoeffE(X), "0.0000")
            If OptionCoeff.IsChecked = True And OptionCoeffPoly.IsChecked = True Then
                CoeffTable(4, X - 1) = Format(CoeffF(X), "0.0000")
            Else
                CoeffTable(4, X - 1) = ("-")
            End If
        Next

        If OptionCoeff.IsChecked = True Then
            If OptionCoeffBDE.IsChecked = True Then
                CoeffLabel.Content = "Enter Known Equation Coefficients, I = B/(Tc + D)^E"
            Else
                CoeffLabel.Content = "Enter Known Equation Coefficients, I = (A + BX + CX^2 + DX^3)"
            End If
        Else
                ' The computed path always fits the B/(Tc + D)^E form.
                CoeffLabel.Content = "Computed IDF Equation Coefficients, I = B/(Tc + D)^E"
        End If

        BtnCoeffApply.IsEnabled = False
            BtnCoeffFinish.IsEnabled = True
            BtnCoeffNext.IsEnabled = False

    End Sub

    ''' <summary>
    ''' Row 0 of the grid holds the 2-yr depths and row 1 the 100-yr depths, in columns for 5, 15
    ''' and 60 min. They fill slots 2 and 8, which match the 2-yr and 100-yr column headers.
    ''' </summary>
    Public Sub ComputeIDFHydro35()

        Min5(2) = Val(Hydro35Table(0, 0))
        Min15(2) = Val(Hydro35Table(0, 1))
        Min60(2) = Val(Hydro35Table(0, 2))

        Min5(8) = Val(Hydro35Table(1, 0))
        Min15(8) = Val(Hydro35Table(1, 1))
        Min60(8) = Val(Hydro35Table(1, 2))

        For X = 2 To 8 Step 6
            ' This loop visits only slots 2 and 8, the two values the user entered.
            If Min5(X) <= 0 Or Min15(X) <= 0 Or Min60(X) <= 0 Then
                Msg = "Precipitation value(s) out of realistic range."
                MsgBox(Msg, vbExclamation, "Data Error")
                Exit Sub
            End If
        Next X

        For X = 2 To 8 Step 6
            ' Depths grow with duration while intensities shrink. A strictly falling 5 > 15 > 60
            ' sequence therefore means the user typed intensities.
            If Min5(X) > Min15(X) And Min15(X) > Min60(X) Then
                Msg = "Data values appear to be intensity rather than whole " & UnitIn & "."
                MsgBox(Msg, vbExclamation, "Data Error")
                Exit Sub
            End If
        Next X

        ' The 1-yr and 3-yr slots are left at zero and are skipped by the Case 2, 4 To 8 filters
        ' below.
        Min5(1) = 0
        Min15(1) = 0
        Min60(1) = 0
        Min5(3) = 0
        Min15(3) = 0
        Min60(3) = 0

        Array.Clear(Min30, 0, Idf)
        Array.Clear(Min5, 4, 4)
        Array.Clear(Min15, 4, 4)
        Array.Clear(Min60, 4, 4)

        ' Each intermediate return period is a weighted mix of the 100-yr and 2-yr depths. For
        ' example, with P2 = 1.0 and P100 = 3.0, the 10-yr depth is 0.449*3.0 + 0.496*1.0 = 1.843.
        Min5(4) = 0.278 * Min5(8) + 0.674 * Min5(2)
        Min5(5) = 0.449 * Min5(8) + 0.496 * Min5(2)
        Min5(6) = 0.669 * Min5(8) + 0.293 * Min5(2)
        Min5(7) = 0.835 * Min5(8) + 0.146 * Min5(2)
        Min15(4) = 0.278 * Min15(8) + 0.674 * Min15(2)
        Min15(5) = 0.449 * Min15(8) + 0.496 * Min15(2)
        Min15(6) = 0.669 * Min15(8) + 0.293 * Min15(2)
        Min15(7) = 0.835 * Min15(8) + 0.146 * Min15(2)
        Min60(4) = 0.278 * Min60(8) + 0.674 * Min60(2)
        Min60(5) = 0.449 * Min60(8) + 0.496 * Min60(2)
        Min60(6) = 0.669 * Min60(8) + 0.293 * Min60(2)
        Min60(7) = 0.835 * Min60(8) + 0.146 * Min60(2)

        For X = 1 To Idf
            Select Case X
                Case 2, 4 To 8
                    ' The 30-min depth blends the 60-min and 15-min depths. It must use the depths
                    ' before the step below scales Min15 to an intensity.
                    Min30(X) = 0.49 * Min60(X) + 0.51 * Min15(X)
            End Select
        Next X

        ' This turns depths into hourly intensities: 5 min times 12, 15 min times 4, 30 min times
        ' 2. The 60-min depth already equals its intensity.
        For X = 1 To Idf
            Select Case X
                Case 2, 4 To 8
                    Min5(X) = Min5(X) * 12
                    Min15(X) = Min15(X) * 4
                    Min30(X) = Min30(X) * 2
            End Select
        Next X

        ComputeBDECoeffs()  'Compute IDF coefficients from 5-10-15-30-60 data

    End Sub

    Public Sub ComputeWesternIDFCurves()

        Dim TempA As Single

        ' Hr1 and Hr3 come from row 0 and feed the 2-yr formula. Hr2 and Hr4 come from row 1 and
        ' feed the 100-yr formula.
        Hr1 = Val(NOAATable(0, 0))
        Hr2 = Val(NOAATable(1, 0))
        Hr3 = Val(NOAATable(0, 1))
        Hr4 = Val(NOAATable(1, 1))
        HrElev = Val(NOAATable(3, 0))
        HrState = StateRegionBox.SelectedItem

        ' Hr1 and Hr3 (and, for some regions, Hr4) are divisors in GetNOAA2Coeffs, so zero must
        ' not get past this check.
        If Hr1 <= 0 Or Hr2 <= 0 Or Hr3 <= 0 Or Hr4 <= 0 Then
            Msg = "Value(s) out of realistic range."
            MsgBox(Msg, vbExclamation, "Data Error")
            Exit Sub
        End If

        ' A blank entry or no selection has no trailing region digit, so Val returns 0.
        If Val(Right(HrState, 1)) = 0 Then  'Skip if no state has been selected
            Msg = "Please select a State"
            MsgBox(Msg, vbExclamation, "Data Error")
            Exit Sub
        End If

        ' These regions' formulas in GetNOAA2Coeffs have no elevation term. Keep both lists in
        ' step.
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

        Min5(1) = 0
        Min15(1) = 0
        Min60(1) = 0
        Min5(3) = 0
        Min15(3) = 0
        Min60(3) = 0

        Array.Clear(Min30, 0, Idf)
        Array.Clear(Min5, 4, 4)
        Array.Clear(Min15, 4, 4)
        Array.Clear(Min60, 4, 4)

        Call GetNOAA2Coeffs(HrState)
        Min60(2) = Hour1Depth2Yr
        ' This spaces the 5- to 50-yr depths along a line from the 2-yr to the 100-yr depth, and
        ' 4.9 steps reach P100 exactly. With P2 = 1.0 and P100 = 2.96, TempA = 0.4 and the 10-yr
        ' depth is 1.0 + 2.15*0.4 = 1.86.
        TempA = (Hour1Depth100Yr - Hour1Depth2Yr) / 4.9
        Min60(4) = Min60(2) + 1.22 * TempA
        Min60(5) = Min60(2) + 2.15 * TempA
        Min60(6) = Min60(2) + 3.2 * TempA
        Min60(7) = Min60(2) + 4.1 * TempA
        Min60(8) = Hour1Depth100Yr

        ' Account for loss of accuracy in relationship for 5-min, 15-min, 30-min

        For X = 1 To 8
            Select Case X
                Case 2, 4 To 8
                    ' Each short duration is a fixed fraction of the 60-min depth, then scaled to
                    ' an hourly intensity. For example, P60 = 1.0 gives a 5-min intensity of
                    ' 0.29*12 = 3.48.
                    Min5(X) = Min60(X) * 0.29 * 12
                    Min30(X) = Min60(X) * 0.79 * 2
                    Min15(X) = Min60(X) * 0.57 * 4
            End Select
        Next X

        ComputeBDECoeffs()

    End Sub

    ''' <summary>
    ''' This sets Hour1Depth2Yr and Hour1Depth100Yr for the named region. A name not listed here
    ''' leaves the values from the previous call in place.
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
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                ' The elevation term uses HrElev/100. An elevation of 7000 gives -0.008*70 =
                ' -0.56.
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
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3) - 0.00012944571359865337
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hr2 * (Hr2 / Hr4)

            Case "Idaho-2", "Oregon-1", "Washington-1"
                Intercept2Yr = 0.019
                Slope2Yr = 0.711
                Offset2Yr = 0.001
                Intercept100Yr = 0.338
                Slope100Yr = 0.67
                Elevation100Yr = 0.001
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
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
                ' Here the 100-yr depth scales the computed 2-yr depth by Hr2/Hr1 instead of using
                ' Hr4.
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
