Option Strict Off
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows
Imports C1.WPF.FlexGrid
Imports C1.WPF
Imports C1.WPF.C1Chart

Partial Public Class WindowIDF
    Inherits System.Windows.Window

    'NOAA2 coefficients

    ''' <summary>
    ''' Builds 5-, 15-, 30- and 60-minute intensities for indices 2 and 4 to 8 from the 2-year (Hr1,
    ''' Hr3) and 100-year (Hr2, Hr4) map values, then fits the curve coefficients.
    ''' </summary>
    Public Sub ComputeWesternIDFCurves()
        Hr1 = Val(NOAATable(0, 0)) '12/7/12
        Hr2 = Val(NOAATable(1, 0))
        Hr3 = Val(NOAATable(0, 1))
        Hr4 = Val(NOAATable(1, 1))
        HrElev = Val(NOAATable(3, 0))
        ' The region number is the last character of the item. An item whose last character does
        ' not read as 1 to 9 is rejected below.
        HrState = LocationCombo.SelectedItem
        ' Hr3 and Hr4 are divisors in GetNOAA2Coeffs, and Hr1 is one in some regions, so zero or
        ' negative input is stopped here.
        If Hr1 <= 0 Or Hr2 <= 0 Or Hr3 <= 0 Or Hr4 <= 0 Then
            Msg = "Value(s) out of realistic range."
            MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error")
            Exit Sub
        End If
        'Added testing for State and Elev on 12/27/07; Added r in myStates on 9/8/08
        If Val(Microsoft.VisualBasic.Right(HrState, 1)) = 0 Then
            Msg = "Please select a State"
            MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error")
            Exit Sub
        End If
        Dim Distrib As Single
        Select Case HrState 'Added "r" to myStates 9/8/08
            Case "Colorado-2", "Idaho-1", "Idaho-3", "Oregon-2", "Oregon-3", "Oregon-4", "Oregon-5"
                'Do nothing
            Case "Washington-2", "Washington-3", "Washington-4"
                'Do nothing
            Case Else
                ' The regions listed above are exactly those whose equations in GetNOAA2Coeffs
                ' have no elevation term, so both lists must change together.
                If HrElev <= 0 Then Msg = "Please enter Average Elevation." : MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error") : Exit Sub
        End Select

        'Clear/reset arrays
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

        Min60(2) = _twoYearHourIntensity
        ' The 100-year value sits 4.9 steps above the 2-year value, and indices 4 to 7 sit at
        ' fixed fractions of those steps. Example: 2-year 1.0 and 100-year 3.45 give a step of 0.5
        ' and values 1.61, 2.075, 2.6 and 3.05.
        Distrib = (_hundredYearHourIntensity - _twoYearHourIntensity) / 4.9
        Min60(4) = Min60(2) + 1.22 * Distrib
        Min60(5) = Min60(2) + 2.15 * Distrib
        Min60(6) = Min60(2) + 3.2 * Distrib
        Min60(7) = Min60(2) + 4.1 * Distrib
        Min60(8) = _hundredYearHourIntensity

        ' Indices 1 and 3 keep the zeros set above, so ComputeBDECoeffs gives them zero
        ' coefficients.
        For X = 1 To 8
            Select Case X 'Compute other intervals 'Don't compute for 1- and 3-year return periods
                Case 2, 4, 5, 6, 7, 8
                    '12/10/12
                    Min5(X) = Min60(X) * 0.29 * 12 '5-minute duration from 60-minute: Flamm and Sullivan ratio = 0.29
                    Min30(X) = Min60(X) * 0.79 * 2 '30-minute duration from 60-minute: Flamm and Sullivan ratio = 0.79
                    Min15(X) = Min60(X) * 0.57 * 4 '15-minute duration from 60-minute: MSHA ratio = 0.57
            End Select
        Next X
        Call ComputeBDECoeffs() '12/7/12
    End Sub

    Public Sub GetNOAA2Coeffs(State As String)
        ' A region not matched here leaves the intensities from the previous call in place.
        Select Case State
            Case "Colorado-1", "Wyoming-3"
                _twoYearCoeffA = 0.218
                _twoYearCoeffB = 0.709
                _twoYearCoeffZ = 0 '_twoYearCoeffZ is defined, but not used in this equation
                _hundredYearCoeffA = 1.897
                _hundredYearCoeffB = 0.439
                _hundredYearCoeffZ = -0.008
                ' The Z term adds Z per 100 units of elevation. For Colorado-1, an elevation of
                ' 6000 lowers the 100-year value by 0.48.
                _twoYearHourIntensity = _twoYearCoeffA + _twoYearCoeffB * Hr1 * (Hr1 / Hr3)
                _hundredYearHourIntensity = _hundredYearCoeffA + _hundredYearCoeffB * Hr2 * (Hr2 / Hr4) + _hundredYearCoeffZ * (HrElev / 100)
            Case "Colorado-2"
                _twoYearCoeffA = -0.011
                _twoYearCoeffB = 0.942
                _twoYearCoeffZ = 0
                _hundredYearCoeffA = 0.494
                _hundredYearCoeffB = 0.755
                _hundredYearCoeffZ = 0
                _twoYearHourIntensity = _twoYearCoeffA + _twoYearCoeffB * Hr1 * (Hr1 / Hr3)
                _hundredYearHourIntensity = _hundredYearCoeffA + _hundredYearCoeffB * Hr2 * (Hr2 / Hr4)
            Case "Colorado-3", "Wyoming-2", "Montana-2"
                _twoYearCoeffA = 0.019
                _twoYearCoeffB = 0.711
                _twoYearCoeffZ = 0
                _hundredYearCoeffA = 0.338
                _hundredYearCoeffB = 0.67
                _hundredYearCoeffZ = 0.001
                _twoYearHourIntensity = _twoYearCoeffA + _twoYearCoeffB * Hr1 * (Hr1 / Hr3)
                _hundredYearHourIntensity = _hundredYearCoeffA + _hundredYearCoeffB * Hr2 * (Hr2 / Hr4) + _hundredYearCoeffZ * (HrElev / 100)
            Case "Colorado-4", "Wyoming-1", "Montana-1"
                _twoYearCoeffA = 0.028
                _twoYearCoeffB = 0.89
                _twoYearCoeffZ = 0
                _hundredYearCoeffA = 0.671
                _hundredYearCoeffB = 0.757
                _hundredYearCoeffZ = -0.003
                _twoYearHourIntensity = _twoYearCoeffA + _twoYearCoeffB * Hr1 * (Hr1 / Hr3)
                _hundredYearHourIntensity = _hundredYearCoeffA + _hundredYearCoeffB * Hr2 * (Hr2 / Hr4) + _hundredYearCoeffZ * (HrElev / 100)
            Case "Idaho-1", "Oregon-2", "Washington-2"
                _twoYearCoeffA = 0.077
                _twoYearCoeffB = 0.715
                _twoYearCoeffZ = 0
                _hundredYearCoeffA = 0.187
                _hundredYearCoeffB = 0.833
                _hundredYearCoeffZ = 0
                _twoYearHourIntensity = _twoYearCoeffA + _twoYearCoeffB * Hr1 * (Hr1 / Hr3) - 0.00012944571359865337
                _hundredYearHourIntensity = _hundredYearCoeffA + _hundredYearCoeffB * Hr2 * (Hr2 / Hr4)
            Case "Idaho-2", "Oregon-1", "Washington-1"
                _twoYearCoeffA = 0.019
                _twoYearCoeffB = 0.711
                _twoYearCoeffZ = 0.001
                _hundredYearCoeffA = 0.338
                _hundredYearCoeffB = 0.67
                _hundredYearCoeffZ = 0.001
                _twoYearHourIntensity = _twoYearCoeffA + _twoYearCoeffB * Hr1 * (Hr1 / Hr3)
                _hundredYearHourIntensity = _hundredYearCoeffA + _hundredYearCoeffB * Hr2 * (Hr2 / Hr4) + _hundredYearCoeffZ * (HrElev / 100)
            Case "Idaho-3"
                _twoYearCoeffA = 0.005
                _twoYearCoeffB = 0.852
                _twoYearCoeffZ = 0
                _hundredYearCoeffA = 0.322
                _hundredYearCoeffB = 0.789
                _hundredYearCoeffZ = 0
                _twoYearHourIntensity = _twoYearCoeffA + _twoYearCoeffB * Hr1 * (Hr1 / Hr3)
                _hundredYearHourIntensity = _hundredYearCoeffA + _hundredYearCoeffB * Hr2 * (Hr2 / Hr4)
            Case "Oregon-3", "Washington-3"
                _twoYearCoeffA = 0.157
                _twoYearCoeffB = 0.513
                _twoYearCoeffZ = 0
                _hundredYearCoeffA = 0.324
                _hundredYearCoeffB = 0.752
                _hundredYearCoeffZ = 0
                _twoYearHourIntensity = _twoYearCoeffA + _twoYearCoeffB * Hr1 * (Hr1 / Hr3)
                ' This form builds on the two-year result, so it must follow the line above.
                _hundredYearHourIntensity = _hundredYearCoeffA + _hundredYearCoeffB * _twoYearHourIntensity * (Hr2 / Hr1)
            Case "Oregon-4"
                _twoYearCoeffA = 0.16
                _twoYearCoeffB = 0.52
                _twoYearCoeffZ = 0
                _hundredYearCoeffA = 0.177
                _hundredYearCoeffB = 0.965
                _hundredYearCoeffZ = 0
                _twoYearHourIntensity = _twoYearCoeffA + _twoYearCoeffB * Hr1 * (Hr1 / Hr3)
                _hundredYearHourIntensity = _hundredYearCoeffA + _hundredYearCoeffB * _twoYearHourIntensity * (Hr2 / Hr1)
            Case "Oregon-5", "Washington-4"
                _twoYearCoeffA = 0.005
                _twoYearCoeffB = 0.852
                _twoYearCoeffZ = 0
                _hundredYearCoeffA = 0.322
                _hundredYearCoeffB = 0.789
                _hundredYearCoeffZ = 0
                _twoYearHourIntensity = _twoYearCoeffA + _twoYearCoeffB * Hr1 * (Hr1 / Hr3)
                _hundredYearHourIntensity = _hundredYearCoeffA + _hundredYearCoeffB * Hr2 * (Hr2 / Hr4)
        End Select
    End Sub

    ''' <summary>
    ''' Fits i = B / (t + D)^E for each return period from the 5-, 30- and 60-minute intensities,
    ''' then lets ComputeAltBDECoeff swap in a power fit. Both flags are cleared here so each run
    ''' picks the form afresh.
    ''' </summary>
    Public Sub ComputeBDECoeffs()
        PowerEq = False
        FHAEq = False
        Dim MinInput As Single
        Dim LogD1 As Single
        Dim LogC1 As Single
        Dim LogD2 As Single
        Dim LogC2 As Single
        Dim LogD3 As Single
        Dim LogC3 As Single
        Dim DDelta As Single
        Dim Check As Single
        Dim Exponent As Single
        Dim LogRatio As Single
        Dim Base As Single
        For X = 1 To Idf
            ' Return periods with a zero 15-, 30- or 60-minute intensity get all-zero
            ' coefficients.
            If Min15(X) > 0 And Min30(X) > 0 And Min60(X) > 0 Then
                MinInput = 0.1F
                ' Searches the offset D in steps of 0.1 for the smallest value at which the
                ' 5-to-30-minute log slope reaches the 30-to-60-minute slope. Single-precision
                ' steps accumulate rounding, so D is only near a multiple of 0.1.
                Do
                    ' Finding no offset up to 1000 ends the whole routine. Return periods not yet
                    ' reached keep their previous coefficients, and the tab, buttons and IdfType
                    ' are not updated.
                    If MinInput > 1000 Then
                        Msg = "No Solution: Values may be non-uniform or unrealistic." & vbCr & _
                        "Values should increase with return period."
                        MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error")
                        Exit Sub
                    End If
                    LogD1 = Math.Log(5 + MinInput)
                    LogC1 = Math.Log(Min5(X))
                    LogD2 = Math.Log(30 + MinInput)
                    LogC2 = Math.Log(Min30(X))
                    LogD3 = Math.Log(60 + MinInput)
                    LogC3 = Math.Log(Min60(X))
                    DDelta = (LogC1 - LogC2) / (LogD2 - LogD1)
                    Check = (LogC2 - LogC3) / (LogD3 - LogD2)
                    Exponent = (LogC2 - LogC3) / (LogD3 - LogD2)
                    If DDelta >= Check Then
                        Exit Do
                    End If
                    MinInput = MinInput + 0.1F
                Loop While MinInput <= 1001
                ' Base makes the curve pass exactly through the 60-minute point: B = i60 * (60 +
                ' D)^E.
                LogRatio = Exponent * LogD3 + LogC3
                Base = Math.Exp(LogRatio)
            Else
                MinInput = 0
                Exponent = 0
                LogRatio = 0
                Base = 0
            End If
            CoeffB(X) = Base
            CoeffD(X) = MinInput
            CoeffE(X) = Exponent
            Call ComputeAltBDECoeff(X)
        Next X
        IdfType = "FHA"
        INeedSaved.IDFFile = True

        Call SetupExistingTable()
        Btn4Apply.IsEnabled = False
        Btn4Finish.IsEnabled = True
        Btn4Next.IsEnabled = True
        ' FinishMe is set only by the map-data Finish buttons, which go straight to the plot. Next
        ' and Apply show the fitted points on tab 4 instead. It is cleared so a later Apply does
        ' not jump to the plot.
        If FinishMe = True Then
            FinishMe = False
            MainTab.SelectedIndex = 0
            Call PlotIDF()
            Call SetupIDFTable()
        Else
            MainTab.SelectedIndex = 4
        End If
    End Sub
    ''' <summary>
    ''' Runs after the offset search for each return period and may replace its coefficients with a
    ''' plain power fit, i = B / t^E. The first return period that gets this far fixes the form for
    ''' the rest: FHAEq makes later calls return at once, and PowerEq forces the power branch for
    ''' them.
    ''' </summary>
    Private Sub ComputeAltBDECoeff(RetPd As Integer)
        ' Min5 is a divisor and all three values are logged below. A zero in any of them leaves
        ' the coefficients from ComputeBDECoeffs as they are.
        If Min5(RetPd) = 0 Or Min15(RetPd) = 0 Or Min30(RetPd) = 0 Then Exit Sub
        If FHAEq = True Then Exit Sub
        Dim Check15 As Single
        Check15 = CoeffB(RetPd) / (15 + CoeffD(RetPd)) ^ CoeffE(RetPd)
        'Check to see if 15-minute intensity matches input value
        Dim TestDelta As Single
        TestDelta = Math.Abs(Check15 - Min15(RetPd))
        ' The offset fit is kept when it reproduces the 15-minute input within 3 percent, e.g. an
        ' input of 2.0 accepts 1.94 to 2.06. Once PowerEq is set this shortcut is skipped.
        If TestDelta <= 0.03 * Min15(RetPd) And PowerEq = False Then
            FHAEq = True
            Exit Sub
        End If
        'Determine coefficients using the Power Formula: i6 = b / t^e
        'Compute exponent (e) using RetPd input for 5min (C) and 30-min (D) durations
        Dim TestB As Single
        Dim TestE As Single
        Dim TestD As Single
        TestB = 0
        TestE = 0
        ' TestE is the log-log slope from 5 to 30 minutes and is negative when intensity falls
        ' with duration. Example: 5-minute 4.0 and 30-minute 1.6 give TestE = ln(0.4)/ln(6) ≈
        ' -0.511, B ≈ 9.10 and a 15-minute check value of about 2.28.
        TestE = Math.Log(Min30(RetPd) / Min5(RetPd))
        TestE = TestE / Math.Log(30 / 5) 'Time ratio of 30 min to 5 min is 6
        'Compute (B) coefficient using return period min (C) and exponent (g)
        TestB = Min5(RetPd) / ((5) ^ TestE)
        'Check the 15 min interval intensity with equivalent intensity from power formula
        TestD = TestB * (15 ^ TestE)
        ' The power fit replaces the offset fit only if its 15-minute error is smaller than
        ' TestDelta, the offset fit's error.
        If (Math.Abs(TestD - Min15(RetPd)) < TestDelta Or PowerEq = True) Then '12/11/12: Fixed
            CoeffB(RetPd) = TestB
            ' The sign is flipped so the power fit is stored in the same B / (t + D)^E layout as
            ' the offset fit, with E positive.
            CoeffD(RetPd) = 0 'Assume offset (td) is zero (This is true for both FHA and FAA polys)
            CoeffE(RetPd) = TestE * -1
            PowerEq = True
        Else
            FHAEq = True
        End If
    End Sub

    ''' <summary>
    ''' Indices 6 to 8 are fixed at 25, 50 and 100 years before computing map data. IDFMethod sets
    ''' the same values on Finish.
    ''' </summary>
    Private Sub Btn2Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn2Next.Click
        IDFIndex6 = 25
        IDFIndex7 = 50
        IDFIndex8 = 100
        Call ComputeIDFHydro35()
    End Sub

    Private Sub Btn3Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn3Next.Click
        IDFIndex6 = 25
        IDFIndex7 = 50
        IDFIndex8 = 100
        Call ComputeWesternIDFCurves()
    End Sub

    Private Sub Btn4Apply_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Apply.Click
        For X = 1 To Idf
            ' Grid rows 0 to 3 hold 5, 15, 30 and 60 minutes, and columns hold return periods 1 to
            ' Idf. Val reads blank or non-numeric cells as 0, and a 0 in the 15-, 30- or 60-minute
            ' row drops that return period from the fit.
            Min5(X) = Val(ExistingIDFTable(0, X - 1))
            Min15(X) = Val(ExistingIDFTable(1, X - 1))
            Min30(X) = Val(ExistingIDFTable(2, X - 1))
            Min60(X) = Val(ExistingIDFTable(3, X - 1))
        Next X
        Call ComputeBDECoeffs()
    End Sub

    Private Sub ExistingIDFTable_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles ExistingIDFTable.CellEditEnded
        Btn4Apply.IsEnabled = True
    End Sub

    Private Sub Btn4Clear_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Clear.Click
        Dim ZeroTable As Integer
        Dim X1 As Integer
        Msg = "Clear this table?"
        Beep()
        If MsgBox(Msg, vbQuestion + vbYesNo, "Clear Intensities") <> vbYes Then
            Exit Sub
        End If
        For Row = 1 To 4
            ZeroTable = Row - 1
            For X1 = 1 To Idf
                ExistingIDFTable(ZeroTable, X1 - 1) = "0"
            Next
        Next Row
        ExistingIDFTable.Select(0, 0, True)
    End Sub

    Private Sub Btn4Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Next.Click
        Call SetupCoeffTable()
        MainTab.SelectedIndex = 5
    End Sub

    Private Sub BtnCoeffBack_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffBack.Click
        ' Back returns to tab 1 for typed-in coefficients and to tab 4, the existing-points table,
        ' otherwise.
        If OptionCoeff.IsChecked = True Then
            MainTab.SelectedIndex = 1
        Else
            MainTab.SelectedIndex = 4
        End If
    End Sub

    Private Sub BtnCoeffApply_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffApply.Click
        For X = 1 To Idf
            Cf(X) = Val(CoeffTable(0, X - 1))
            CoeffB(X) = Val(CoeffTable(1, X - 1))
            CoeffD(X) = Val(CoeffTable(2, X - 1))
            CoeffE(X) = Val(CoeffTable(3, X - 1))
            CoeffF(X) = Val(CoeffTable(4, X - 1))
        Next X
        INeedSaved.IDFFile = True
        Call SetupCoeffTable()
        ' IdfType is changed only for typed-in coefficients. Coming from existing points, it keeps
        ' the value ComputeBDECoeffs set.
        If OptionCoeff.IsChecked = True Then
            If OptionCoeffBDE.IsChecked = True Then
                IdfType = "FHA"
            Else
                IdfType = "Poly"
            End If
        End If
    End Sub

    Private Sub CoeffTable_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles CoeffTable.CellEditEnded
        BtnCoeffApply.IsEnabled = True
        ' Finish and Next stay off until Apply has copied the edited cells into the coefficient
        ' arrays.
        BtnCoeffFinish.IsEnabled = False
        BtnCoeffNext.IsEnabled = False
        BtnCoeffApply.Focus()
    End Sub

    Private Sub BtnCoeffClear_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffClear.Click
        Dim ZeroTable As Integer
        Dim X1 As Integer
        Msg = "Clear coefficients (Cf preserved)?"
        Beep()
        If MsgBox(Msg, vbQuestion + vbYesNo, "Clear Coefficients") <> vbYes Then
            Exit Sub
        End If
        ' Grid rows 1 to 4 are cleared, and row 0, Cf, is kept.
        For Row = 2 To 5
            ZeroTable = Row - 1
            For X1 = 1 To Idf
                CoeffTable(ZeroTable, X1 - 1) = "0"
            Next
        Next Row
        CoeffTable.Select(1, 0, True)
    End Sub

    Private Sub Btn2Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn2Finish.Click
        FinishMe = True
        Call ComputeIDFHydro35()
        Call IDFMethod()
        Call RebuildStorms()
    End Sub

    Private Sub Btn3Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn3Finish.Click
        FinishMe = True
        Call ComputeWesternIDFCurves()
        Call IDFMethod()
        Call RebuildStorms()
    End Sub

    ''' <summary>
    ''' Nothing is recomputed here; the coefficients already in the arrays are used.
    ''' </summary>
    Private Sub Btn4Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Finish.Click
        FinishMe = False
        Call IDFMethod()
        Call RebuildStorms()
        MainTab.SelectedIndex = 0
        Call PlotIDF()
        Call SetupIDFTable()
    End Sub

    Private Sub BtnCoeffFinish_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffFinish.Click
        FinishMe = False
        Call IDFMethod()
        Call RebuildStorms()
        MainTab.SelectedIndex = 0
        Call PlotIDF()
        Call SetupIDFTable()
    End Sub

    'Determine which IDF Method to use
    Public Sub IDFMethod()
        ' Codes are 1 for Hydro-35 map data, 2 for other map data, 3 for existing points, 4 for
        ' typed B-D-E coefficients and 5 for the other coefficient form. With no option checked,
        ' IDFDevMethod is left unchanged.
        If OptionMapData.IsChecked = True Then
            If OptionHydro35.IsChecked = True Then
                IDFDevMethod = 1
            Else
                IDFDevMethod = 2
            End If
            IDFIndex6 = 25
            IDFIndex7 = 50
            IDFIndex8 = 100
        ElseIf OptionExistingPts.IsChecked = True Then
            IDFDevMethod = 3
        ElseIf OptionCoeff.IsChecked = True Then
            If OptionCoeffBDE.IsChecked = True Then
                IDFDevMethod = 4
            Else
                IDFDevMethod = 5
            End If
        End If
    End Sub

    Private Sub Btn1WizCancel_Click(sender As Object, e As RoutedEventArgs) Handles Btn1WizCancel.Click
        FinishMe = False
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub

    Private Sub Btn2WizCancel_Click(sender As Object, e As RoutedEventArgs) Handles Btn2WizCancel.Click
        FinishMe = False
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub

End Class
