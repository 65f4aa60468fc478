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
            ' Return periods with a zero 5-, 15-, 30- or 60-minute intensity get all-zero
            ' coefficients.
            If Min5(X) > 0 And Min15(X) > 0 And Min30(X) > 0 And Min60(X) > 0 Then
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
            ' Idf. Val reads blank or non-numeric cells as 0, and a 0 in any of the four rows drops
            ' that return period from the fit.
            Min5(X) = Val(ExistingIDFTable(0, X - 1))
            Min15(X) = Val(ExistingIDFTable(1, X - 1))
            Min30(X) = Val(ExistingIDFTable(2, X - 1))
            Min60(X) = Val(ExistingIDFTable(3, X - 1))
        Next X
        Call ComputeBDECoeffs()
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


End Class
