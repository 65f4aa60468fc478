' Turns rainfall inputs into intensity-duration-frequency values and fits a curve equation to
' them, for a wizard spread across tabs. Two input paths fill the shared Min5, Min15, Min30 and
' Min60 arrays, which are indexed by return-period slot: one reads a two-row depth table, the
' other uses a regional regression keyed by the State selection. Both compute slots 2 and 4 to 8,
' zero slots 1 and 3, and convert depths to per-hour rates. A third path reads rates straight from
' an editable table. All three paths end in ComputeBDECoeffs, which fits B, D and E per slot, lets
' ComputeAltBDECoeff switch to a power form, and then moves to the next tab.
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports System.Windows
Imports System.Windows.Controls
Imports System.Math

Partial Public Class WindowIDF
    Inherits Window

    Sub ComputeIDFHydro35()
        ' Row 0 of the table gives slot 2 and row 1 gives slot 8, each with 5-, 15- and 60-minute
        ' depths in columns 0 to 2.
        Min5(2) = Val(Hydro35Table.Item(0, 0)) : Min15(2) = Val(Hydro35Table.Item(0, 1)) : Min60(2) = Val(Hydro35Table.Item(0, 2))
        Min5(8) = Val(Hydro35Table.Item(1, 0)) : Min15(8) = Val(Hydro35Table.Item(1, 1)) : Min60(8) = Val(Hydro35Table.Item(1, 2))
        For SharedIndex = 2 To 8 Step 6
            If Min5(SharedIndex) <= 0 Or Min15(SharedIndex) <= 0 Or Min60(SharedIndex) <= 0 Then
                Msg = "Precipitation value(s) out of realistic range." : MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error") : Exit Sub
            End If
        Next SharedIndex
        ' Totals must grow with duration, so a series that falls from 5 to 15 to 60 minutes is
        ' rejected as already being intensities.
        For SharedIndex = 2 To 8 Step 6
            If Min5(SharedIndex) > Min15(SharedIndex) And Min15(SharedIndex) > Min60(SharedIndex) Then
                Msg = "Data values appear to be intensity rather than total " & UnitIn & "." : MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error") : Exit Sub
            End If
        Next SharedIndex
        Min5(1) = 0 : Min15(1) = 0 : Min60(1) = 0
        Min5(3) = 0 : Min15(3) = 0 : Min60(3) = 0

        Array.Clear(Min30, 0, Idf)
        Array.Clear(Min5, 4, 4)
        Array.Clear(Min15, 4, 4)
        Array.Clear(Min60, 4, 4)
        ' Slots 4 to 7 are weighted mixes of slot 8 and slot 2. For example, with Min5(2)=0.3 and
        ' Min5(8)=0.8, Min5(4)=0.278*0.8+0.674*0.3=0.4246.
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
        ' The 30-minute depth is not read from the table; it is interpolated as 49% of the
        ' 60-minute depth plus 51% of the 15-minute depth.
        For SharedIndex = 1 To Idf
            Select Case SharedIndex
                Case 2, 4, 5, 6, 7, 8
                    Min30(SharedIndex) = ((0.490 * Min60(SharedIndex)) + (0.510 * Min15(SharedIndex)))
            End Select
        Next SharedIndex
        ' Scales each depth to a per-hour rate (5 min ×12, 15 min ×4, 30 min ×2). Min60 is left as
        ' is because a 60-minute depth already equals its hourly rate. Slots 1 and 3 stay zero, so
        ' the fit later gives them zero coefficients.
        For SharedIndex = 1 To Idf
            Select Case SharedIndex
              Case 2, 4, 5, 6, 7, 8
                Min5(SharedIndex) = Min5(SharedIndex) * 12 : Min15(SharedIndex) = Min15(SharedIndex) * 4 : Min30(SharedIndex) = Min30(SharedIndex) * 2
            End Select
        Next SharedIndex
        ComputeBDECoeffs() 'generate B, D, E values
    End Sub

    Sub ComputeWesternIDFCurves()
        Dim A As Single

        ' Rows 0 and 1 of columns 0 and 1 supply the four depths used by the regional regressions;
        ' row 3 of column 0 holds the elevation.
        HourlyRain1 = Val(NOAATable.Item(0, 0))
        HourlyRain2 = Val(NOAATable.Item(1, 0))
        HourlyRain3 = Val(NOAATable.Item(0, 1))
        HourlyRain4 = Val(NOAATable.Item(1, 1))
        HrElev = Val(NOAATable.Item(3, 0))
        HrState = StateCombo.SelectedItem
        ' Checking for positive values here also keeps GetNOAA2Coeffs from dividing by zero,
        ' because it divides by HourlyRain3, HourlyRain4 and HourlyRain1.
        If HourlyRain1 <= 0 Or HourlyRain2 <= 0 Or HourlyRain3 <= 0 Or HourlyRain4 <= 0 Then
            Msg = "Value(s) out of realistic range." : MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error") : Exit Sub
        End If
        ' A State entry is accepted only if its last character is a nonzero digit, so an entry
        ' with no region suffix triggers this prompt.
        If Val(Right(HrState, 1)) = 0 Then Msg = "Please select a State" : MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error") : Exit Sub
        Select Case HrState
            ' The regions listed here use formulas in GetNOAA2Coeffs that ignore HrElev, so only
            ' the other regions require an elevation.
            Case "Colorado-2", "Idaho-1", "Idaho-3", "Oregon-2", "Oregon-3", "Oregon-4", "Oregon-5", "Washington-2", "Washington-3", "Washington-4"
            Case Else
                If HrElev <= 0 Then
                    Msg = "Please enter Average Elevation." : MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error") : Exit Sub
                End If
        End Select
        Min5(1) = 0 : Min15(1) = 0 : Min60(1) = 0
        Min5(3) = 0 : Min15(3) = 0 : Min60(3) = 0
        Array.Clear(Min30, 0, Idf)
        Array.Clear(Min5, 4, 4)
        Array.Clear(Min15, 4, 4)
        Array.Clear(Min60, 4, 4)
        GetNOAA2Coeffs(HrState)   'for Western states
        Min60(2) = Depth2Yr60Min
        ' Spreads the 60-minute depth between the 2-year and 100-year values with multipliers
        ' 1.22, 2.15, 3.2 and 4.1 of one 4.9th of the gap. For example, D2=1.0 and D100=2.47 give
        ' A=0.3 and slots 4 to 7 of 1.366, 1.645, 1.96 and 2.23.
        A = (Depth100Yr60Min - Depth2Yr60Min) / 4.9
        Min60(4) = Min60(2) + 1.22 * A
        Min60(5) = Min60(2) + 2.15 * A
        Min60(6) = Min60(2) + 3.2 * A
        Min60(7) = Min60(2) + 4.1 * A
        Min60(8) = Depth100Yr60Min
        ' Shorter durations are fixed fractions of the 60-minute depth (0.29, 0.57 and 0.79), each
        ' multiplied to a per-hour rate.
        For SharedIndex = 1 To 8
            Select Case SharedIndex
                Case 2, 4, 5, 6, 7, 8
                    Min5(SharedIndex) = Min60(SharedIndex) * 0.29 * 12
                    Min30(SharedIndex) = Min60(SharedIndex) * 0.79 * 2
                    Min15(SharedIndex) = Min60(SharedIndex) * 0.57 * 4
            End Select
        Next SharedIndex
        ComputeBDECoeffs() 'new B, D, and E Coefficients
    End Sub
    ''' <summary>
    ''' Sets Depth2Yr60Min and Depth100Yr60Min as A + B·R1·(R1/R3), and likewise for the 100-year
    ''' value, adding Z·elevation/100 for some regions. A State matching no case leaves both depths
    ''' unchanged. For example, Colorado-2 with R1=1.0 and R3=2.0 gives -0.011+0.942·0.5=0.46.
    ''' </summary>
    Sub GetNOAA2Coeffs(State As String)
        Select Case State
            Case "Colorado-1", "Wyoming-3"
                Year2CoeffA = 0.218 : Year2CoeffB = 0.709 : Year2CoeffZ = 0.000 : Year100CoeffA = 1.897 : Year100CoeffB = 0.439 : Year100CoeffZ = -0.008
                Depth2Yr60Min = Year2CoeffA + (Year2CoeffB * HourlyRain1 * (HourlyRain1 / HourlyRain3))
                Depth100Yr60Min = Year100CoeffA + (Year100CoeffB * HourlyRain2 * (HourlyRain2 / HourlyRain4)) + Year100CoeffZ * (HrElev / 100)
            Case "Colorado-2"
                Year2CoeffA = -0.011 : Year2CoeffB = 0.942 : Year2CoeffZ = 0.000 : Year100CoeffA = 0.494 : Year100CoeffB = 0.755 : Year100CoeffZ = 0.000
                Depth2Yr60Min = Year2CoeffA + (Year2CoeffB * HourlyRain1 * (HourlyRain1 / HourlyRain3))
                Depth100Yr60Min = Year100CoeffA + (Year100CoeffB * HourlyRain2 * (HourlyRain2 / HourlyRain4))
            Case "Colorado-3", "Wyoming-2", "Montana-2"
                Year2CoeffA = 0.019 : Year2CoeffB = 0.711 : Year2CoeffZ = 0.000 : Year100CoeffA = 0.338 : Year100CoeffB = 0.670 : Year100CoeffZ = 0.001
                Depth2Yr60Min = Year2CoeffA + (Year2CoeffB * HourlyRain1 * (HourlyRain1 / HourlyRain3))
                Depth100Yr60Min = Year100CoeffA + (Year100CoeffB * HourlyRain2 * (HourlyRain2 / HourlyRain4)) + Year100CoeffZ * (HrElev / 100)
            Case "Colorado-4", "Wyoming-1", "Montana-1"
                Year2CoeffA = 0.028 : Year2CoeffB = 0.890 : Year2CoeffZ = 0.000 : Year100CoeffA = 0.671 : Year100CoeffB = 0.757 : Year100CoeffZ = -0.003
                Depth2Yr60Min = Year2CoeffA + (Year2CoeffB * HourlyRain1 * (HourlyRain1 / HourlyRain3))
                Depth100Yr60Min = Year100CoeffA + (Year100CoeffB * HourlyRain2 * (HourlyRain2 / HourlyRain4)) + Year100CoeffZ * (HrElev / 100)
            Case "Idaho-1", "Oregon-2", "Washington-2"
                Year2CoeffA = 0.077 : Year2CoeffB = 0.715 : Year2CoeffZ = 0.000 : Year100CoeffA = 0.187 : Year100CoeffB = 0.833 : Year100CoeffZ = 0.000
                Depth2Yr60Min = Year2CoeffA + (Year2CoeffB * HourlyRain1 * (HourlyRain1 / HourlyRain3)) - 0.00012944571359865337
                Depth100Yr60Min = Year100CoeffA + (Year100CoeffB * HourlyRain2 * (HourlyRain2 / HourlyRain4))
            Case "Idaho-2", "Oregon-1", "Washington-1"
                Year2CoeffA = 0.019 : Year2CoeffB = 0.711 : Year2CoeffZ = 0.001 : Year100CoeffA = 0.338 : Year100CoeffB = 0.670 : Year100CoeffZ = 0.001
                Depth2Yr60Min = Year2CoeffA + (Year2CoeffB * HourlyRain1 * (HourlyRain1 / HourlyRain3)) + Year2CoeffZ * (HrElev / 100)
                Depth100Yr60Min = Year100CoeffA + (Year100CoeffB * HourlyRain2 * (HourlyRain2 / HourlyRain4)) + Year100CoeffZ * (HrElev / 100)
            Case "Idaho-3"
                Year2CoeffA = 0.005 : Year2CoeffB = 0.852 : Year2CoeffZ = 0.000 : Year100CoeffA = 0.322 : Year100CoeffB = 0.789 : Year100CoeffZ = 0.000
                Depth2Yr60Min = Year2CoeffA + (Year2CoeffB * HourlyRain1 * (HourlyRain1 / HourlyRain3))
                Depth100Yr60Min = Year100CoeffA + (Year100CoeffB * HourlyRain2 * (HourlyRain2 / HourlyRain4))
            ' For these regions the 100-year depth is built from the 2-year result scaled by
            ' HourlyRain2/HourlyRain1, so it must follow the line above.
            Case "Oregon-3", "Washington-3"
                Year2CoeffA = 0.157 : Year2CoeffB = 0.513 : Year2CoeffZ = 0.000 : Year100CoeffA = 0.324 : Year100CoeffB = 0.752 : Year100CoeffZ = 0.000
                Depth2Yr60Min = Year2CoeffA + (Year2CoeffB * HourlyRain1 * (HourlyRain1 / HourlyRain3))
                Depth100Yr60Min = Year100CoeffA + (Year100CoeffB * Depth2Yr60Min * (HourlyRain2 / HourlyRain1))
            Case "Oregon-4"
                Year2CoeffA = 0.160 : Year2CoeffB = 0.520 : Year2CoeffZ = 0.000 : Year100CoeffA = 0.177 : Year100CoeffB = 0.965 : Year100CoeffZ = 0.000
                Depth2Yr60Min = Year2CoeffA + (Year2CoeffB * HourlyRain1 * (HourlyRain1 / HourlyRain3))
                Depth100Yr60Min = Year100CoeffA + (Year100CoeffB * Depth2Yr60Min * (HourlyRain2 / HourlyRain1))
            Case "Oregon-5", "Washington-4"
                Year2CoeffA = 0.005 : Year2CoeffB = 0.852 : Year2CoeffZ = 0.000 : Year100CoeffA = 0.322 : Year100CoeffB = 0.789 : Year100CoeffZ = 0.000
                Depth2Yr60Min = Year2CoeffA + (Year2CoeffB * HourlyRain1 * (HourlyRain1 / HourlyRain3))
                Depth100Yr60Min = Year100CoeffA + (Year100CoeffB * HourlyRain2 * (HourlyRain2 / HourlyRain4))
        End Select
    End Sub

    ''' <summary>
    ''' Fits intensity = B/(t+D)^E for each slot. D is increased in steps of 0.1 until the log-log
    ''' slope from 5 to 30 minutes reaches the slope from 30 to 60 minutes. E is that 30–60 slope,
    ''' and B is solved from the 60-minute point.
    ''' </summary>
    Sub ComputeBDECoeffs()
        Dim D, R30, R15, Y30, Y15, Y60, C2, XD, L60, D1, D2 As Single
        PowerEq = False : UseFhaEquation = False
        For SharedIndex = 1 To Idf
            ' Slots with any non-positive value get B, D and E of zero rather than a fit.
            If Min5(SharedIndex) > 0 And Min15(SharedIndex) > 0 And Min30(SharedIndex) > 0 And Min60(SharedIndex) > 0 Then
                For D = 0.1 To 1001 Step 0.1
                    ' Exit Sub here leaves the remaining slots unfitted and skips the table setup
                    ' and tab change below.
                    If D > 1000 Then
                        Msg = "No Solution: Values may be non-uniform or unrealistic." & vbCr & "Values should increase with return period." : MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error")
                        Exit Sub
                    End If
                    'increment duration, D, until 1000 min, or until largest increase in slopes is 0 or negative
                    D1 = Log(D + 5) : Y15 = Log(Min5(SharedIndex)) : D2 = Log(D + 30) : Y30 = Log(Min30(SharedIndex)) : L60 = Log(D + 60)
                    ' Y15 holds the log of the 5-minute value, so R30 is the 5–30 minute slope and
                    ' R15 is the 30–60 minute slope.
                    Y60 = Log(Min60(SharedIndex)) : R30 = (Y15 - Y30) / (D2 - D1) : R15 = (Y30 - Y60) / (L60 - D2)
                    C2 = (Y30 - Y60) / (L60 - D2)
                    If R30 >= R15 Then Exit For
                Next D
                ' Solves log B = log I60 + E·log(D+60), so the curve passes exactly through the
                ' 60-minute point.
                XD = C2 * L60 + Y60 : CoeffB(SharedIndex) = Exp(XD)
            Else : D = 0 : C2 = 0 : XD = 0 : CoeffB(SharedIndex) = 0
            End If
            CoeffD(SharedIndex) = D : CoeffE(SharedIndex) = C2
            ComputeAltBDECoeff(SharedIndex)
        Next SharedIndex
        ' Moving to tab 0 and plotting happens only when FinishMe was set; otherwise the wizard
        ' goes to tab 4.
        IdfType = "FHA" : INeedSavedIDF = True
        SetupExistingTable()
        Btn4Apply.IsEnabled = False
        Btn4Finish.IsEnabled = True
        Btn4Next.IsEnabled = True
        If FinishMe = True Then
            FinishMe = False : MainTab.SelectedIndex = 0
            PlotIDF()
            SetupIDFTable()
        Else
            MainTab.SelectedIndex = 4
        End If
    End Sub
    ''' <summary>
    ''' Checks the fitted curve at 15 minutes. If it is within 3% of Min15, the FHA form is kept.
    ''' Otherwise a power law B·t^-E through the 5- and 30-minute points replaces it, if that comes
    ''' closer at 15 minutes. Because of the two flags, the first slot checked decides the form and
    ''' every later slot follows it.
    ''' </summary>
    Private Sub ComputeAltBDECoeff(RetPd As Integer)
        Dim A, B, Z, D As Single
        If Min5(RetPd) = 0 Or Min15(RetPd) = 0 Or Min30(RetPd) = 0 Then Exit Sub
        If UseFhaEquation Then Exit Sub
        A = CoeffB(RetPd) / (15 + CoeffD(RetPd)) ^ CoeffE(RetPd)
        D = Math.Abs(A - Min15(RetPd))
        If D <= 0.03 * Min15(RetPd) And PowerEq = False Then
            UseFhaEquation = True
        Else 'score does not meet FHA equation
            B = 0 : Z = 0
            ' Z is log(I30/I5)/log 6 because 30/5=6. For example, I5=6 and I30=3 give Z≈-0.387,
            ' B≈11.18 and a 15-minute estimate of about 3.92.
            Z = (Log(Min30(RetPd) / Min5(RetPd)))
            Z = Z / (Log(6))
            B = Min5(RetPd) / (Math.Pow(5, Z))
            A = B * (Math.Pow(15, Z))
            If Math.Abs(A - Min15(RetPd)) < D Or PowerEq Then
                ' D is set to 0 so the power law fits the same B/(t+D)^E shape, with E stored as a
                ' positive value.
                CoeffB(RetPd) = B : CoeffD(RetPd) = 0 : CoeffE(RetPd) = Z * -1 : PowerEq = True
            Else
                UseFhaEquation = True
            End If
        End If
    End Sub

    Private Sub Btn2Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn2Next.Click
        ComputeIDFHydro35()
    End Sub

    Private Sub Btn3Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn3Next.Click
        ComputeWesternIDFCurves()
    End Sub

    Private Sub Btn4Apply_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Apply.Click
        ' Rows 0 to 3 hold the 5-, 15-, 30- and 60-minute values and column k holds slot k+1.
        ' These are used as given, with no depth-to-rate conversion.
        For SharedIndex = 1 To Idf
            Min5(SharedIndex) = Val(ExistingIDFTable.Item(0, SharedIndex - 1))
            Min15(SharedIndex) = Val(ExistingIDFTable.Item(1, SharedIndex - 1))
            Min30(SharedIndex) = Val(ExistingIDFTable.Item(2, SharedIndex - 1))
            Min60(SharedIndex) = Val(ExistingIDFTable.Item(3, SharedIndex - 1))
        Next
        ComputeBDECoeffs()
        ' Flags every HyCurrentCalc entry as outdated after new coefficients are fitted.
        For SharedIndex = 1 To Max
            HyCurrentCalc(SharedIndex) = False
        Next
    End Sub

    Private Sub ExistingIDFTable_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles ExistingIDFTable.CellEditEnded
        ' ComputeBDECoeffs disables this button again after a fit, so it stays enabled only while
        ' there are edits that have not been applied.
        Btn4Apply.IsEnabled = True
    End Sub

    Private Sub Btn4Clear_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Clear.Click
        Dim X, Y, Z As Integer
        Msg = "Clear this table?" : Beep()
        If MsgBox(Msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Clear Intensities") <> MsgBoxResult.Yes Then Exit Sub
        ' Zeros all four duration rows across every slot. Applying afterwards then gives zero
        ' coefficients for each slot.
        For Y = 1 To 4
            X = Y - 1
            For Z = 1 To Idf
                ExistingIDFTable.Item(X, Z - 1) = "0"
            Next
        Next
        ExistingIDFTable.Select(0, 0, True)
    End Sub

    Private Sub Btn4Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Next.Click
        SetupCoeffTable()
        MainTab.SelectedIndex = 5
    End Sub

    Private Sub BtnCoeffBack_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffBack.Click
        ' With OptionCoeff checked, Back returns to tab 1 instead of the intensity table on tab 4.
        If OptionCoeff.IsChecked = True Then MainTab.SelectedIndex = 1 : Exit Sub
        MainTab.SelectedIndex = 4
    End Sub
End Class
