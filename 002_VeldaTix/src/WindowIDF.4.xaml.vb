Imports System.Windows
Imports System.Windows.Media
Imports C1.WPF.C1Chart
Imports Microsoft.VisualBasic.Devices

Partial Public Class WindowIDF
    Inherits System.Windows.Window

#Region "Durations, #intervals control"

    Sub ComputeBDECoeffs()

        Dim x1 As Single
        Dim x2 As Single
        Dim y1 As Single
        Dim y2 As Single
        Dim X3 As Single
        Dim y3 As Single
        Dim m1, m2 As Single
        Dim C, D, E, K As Single
        Dim B, DD, EE, F As Single
        Dim tc As Single

        For X = 1 To Idf
            ' Rows missing a 15, 30 or 60 minute value get all-zero B, D and E. PlotIDF then skips
            ' those rows because their intensities never rise above zero.
            If Min15(X) > 0 And Min30(X) > 0 And Min60(X) > 0 Then
                D = 0.1
                Do
                    ' When this fires, return periods before X already hold new coefficients and
                    ' later ones keep their old values. IdfType, the buttons and the tab are not
                    ' updated.
                    If D > 1000 Then
                        Msg = "No Solution: Values may be non-uniform or unrealistic." & vbCr & "Values should increase with return period."
                        MsgBox(Msg, vbExclamation, "Data Error")
                        Exit Sub
                    End If
                    x1 = Math.Log(5 + D)
                    y1 = Math.Log(Min5(X))

                    x2 = Math.Log(30 + D)
                    y2 = Math.Log(Min30(X))

                    X3 = Math.Log(60 + D)
                    y3 = Math.Log(Min60(X))

                    ' Slopes are taken in log space with the sign flipped, so m1 (5 to 30 min) and
                    ' m2 (30 to 60 min) come out positive when intensity falls with duration; D
                    ' grows until the two segments line up well enough that m1 reaches m2.
                    m1 = (y1 - y2) / (x2 - x1)
                    m2 = (y2 - y3) / (X3 - x2)
                    EE = (y2 - y3) / (X3 - x2)
                    If m1 >= m2 Then Exit Do
                    D = D + 0.1F
                Loop Until D > 1001
                ' The fit is ln i = F - E*ln(t + D), so F is ln B, taken at the 60-minute point.
                ' For example, E = 0.8, D = 10 and i60 = 2 give F = 0.8*ln 70 + ln 2, about 4.09,
                ' so B is about 59.8, and 59.8 / 70^0.8 returns 2.
                F = EE * X3 + y3
                B = Math.Exp(F)
            Else
                D = 0
                EE = 0
                F = 0
                B = 0
            End If
            CoeffB(X) = B
            CoeffD(X) = D
            CoeffE(X) = EE
        Next

        IdfType = "FHA"
        INeedSaved.IDFFile = True
        SetupExistingTable()

        Btn4Apply.IsEnabled = False
        Btn4Finish.IsEnabled = True
        Btn4Next.IsEnabled = True
        ' FinishMe is set only by the Finish handlers. It is cleared here so that a later Apply
        ' stays in the wizard at tab 4 instead of jumping to the results.
        If FinishMe = True Then
            FinishMe = False
            MainTab.SelectedIndex = 0
            PlotIDF()
            SetupIDFTable()
        Else
            MainTab.SelectedIndex = 4
        End If
    End Sub
#End Region

#Region "IDF Tables"

    Private Sub Btn2Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn2Next.Click
        ComputeIDFHydro35()
    End Sub

    Private Sub Btn3Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn3Next.Click
        ComputeWesternIDFCurves()
    End Sub

    Private Sub Btn4Apply_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Apply.Click
        For X = 1 To Idf
            ' Columns 0 to 3 hold the 5, 15, 30 and 60 minute intensities, and row X - 1 is return
            ' period X. Val turns text that is not numeric into 0.
            Min5(X) = Val(ExistingIDFTable.Item(0, X - 1))
            Min15(X) = Val(ExistingIDFTable.Item(1, X - 1))
            Min30(X) = Val(ExistingIDFTable.Item(2, X - 1))
            Min60(X) = Val(ExistingIDFTable.Item(3, X - 1))
        Next
        ComputeBDECoeffs()
    End Sub


    Private Sub ExistingIDFTable_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles ExistingIDFTable.CellEditEnded
        Btn4Apply.IsEnabled = True
    End Sub

    Private Sub Btn4Clear_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Clear.Click
        Dim Row, Col, N As Integer
        Msg = "Clear this table?"
        Beep()
        If MsgBox(Msg, vbQuestion + vbYesNo, "Clear Intensities") = vbYes Then
            ' Rows 1 to 4 map to grid columns 0 to 3. A zero here makes ComputeBDECoeffs give that
            ' return period zero coefficients.
            For Row = 1 To 4
                Col = Row - 1
                For N = 1 To Idf
                    ExistingIDFTable.Item(Col, N - 1) = "0"
                Next N
            Next Row
            ExistingIDFTable.Select(0, 0, True)
        End If
    End Sub

    Private Sub Btn4Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Next.Click
        SetupCoeffTable()
        MainTab.SelectedIndex = 5
    End Sub

#End Region

#Region "Enter Coefficients"

    Private Sub BtnCoeffBack_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffBack.Click
        ' When coefficients were entered directly, Back returns to the option tab. Otherwise it
        ' returns to the intensity table they were derived from.
        If OptionCoeff.IsChecked = True Then
            MainTab.SelectedIndex = 1
        Else
            MainTab.SelectedIndex = 4
        End If
    End Sub

    Private Sub BtnCoeffApply_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffApply.Click
        For X = 1 To Idf
            Cf(X) = Val(CoeffTable.Item(0, X - 1))
            CoeffB(X) = Val(CoeffTable.Item(1, X - 1))
            CoeffD(X) = Val(CoeffTable.Item(2, X - 1))
            CoeffE(X) = Val(CoeffTable.Item(3, X - 1))
            CoeffF(X) = Val(CoeffTable.Item(4, X - 1))
        Next
        INeedSaved.IDFFile = True
        SetupCoeffTable()
        ' IdfType changes here only when coefficients were entered directly. On the
        ' derived-intensity path it keeps the "FHA" set by ComputeBDECoeffs.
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
        ' After an edit Next and Finish are turned off. Apply is what copies grid values into Cf
        ' and the coefficient arrays.
        BtnCoeffFinish.IsEnabled = False
        BtnCoeffNext.IsEnabled = False
        BtnCoeffApply.Focus()
    End Sub

    Private Sub BtnCoeffClear_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffClear.Click
        Dim Row, Col, N As Integer
        Msg = "Clear coefficients (Cf preserved)?"
        Beep()
        If MsgBox(Msg, vbQuestion + vbYesNo, "Clear Coefficients") = vbYes Then
            ' Rows 2 to 5 map to columns 1 to 4, so column 0 (Cf) is left untouched.
            For Row = 2 To 5
                Col = Row - 1
                For N = 1 To Idf
                    CoeffTable.Item(Col, N - 1) = "0"
                Next N
            Next Row
            CoeffTable.Select(1, 0, True)
        End If
    End Sub

    Private Sub Btn2Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn2Finish.Click
        FinishMe = True
        ComputeIDFHydro35()
        IDFMethod()
        RebuildStorms()
    End Sub

    Private Sub Btn3Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn3Finish.Click
        FinishMe = True
        ComputeWesternIDFCurves()
        IDFMethod()
        RebuildStorms()
    End Sub

    Private Sub Btn4Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Finish.Click
        ' This handler switches tabs and plots by itself, so FinishMe must stay false.
        FinishMe = False
        IDFMethod()
        RebuildStorms()
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub

    Private Sub BtnCoeffFinish_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffFinish.Click
        FinishMe = False
        IDFMethod()
        RebuildStorms()
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub

#End Region

#Region "Cancel"

    ''' <summary>
    ''' Each option combination maps to a method code from 1 to 5. If no option is checked,
    ''' IDFDevMethod keeps its previous value.
    ''' </summary>
    Sub IDFMethod()
        If OptionMapData.IsChecked = True Then
            If OptionHydro35.IsChecked = True Then
                IDFDevMethod = 1
            Else
                IDFDevMethod = 2
            End If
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

    ''' <summary>
    ''' Cancel clears FinishMe so a later Apply does not jump to the results tab.
    ''' </summary>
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

    Private Sub Btn3WizCancel_Click(sender As Object, e As RoutedEventArgs) Handles Btn3WizCancel.Click
        FinishMe = False
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub

    Private Sub Btn4WizCancel_Click(sender As Object, e As RoutedEventArgs) Handles Btn4WizCancel.Click
        FinishMe = False
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub

    Private Sub BtnCoeffCancel_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffCancel.Click
        FinishMe = False
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub

#End Region

#Region "Plot"

    Sub PlotIDF()
        Dim D As Integer
        Dim NY1(), NY2() As Single
        Dim ymax As Single
        Dim Dt As Single
        Dim DDt As Single

        IDFChart.Reset(True)
        IDFChart.BeginUpdate()
        D = 120  'Mins
        ' Series are added from Idf down to 1, so index 1 is added last.
        For X = Idf To 1 Step -1 ' Getting long AEP vals last (1 = 500 yr)
            ReDim NY1(D), NY2(D)
            ymax = 0
            ' The time axis runs from 0 to 120 minutes at every whole minute, and Dt also serves
            ' as the array index.
            For Dt = 0 To D
                NY2(Dt) = Dt
                NY1(Dt) = Intensity(X, Dt)

                If NY1(Dt) > ymax Then ymax = NY1(Dt)
            Next Dt

            ' Return periods whose intensities are all zero, such as cleared or skipped rows, get
            ' no series.
            If ymax > 0 Then
                Dim curve = New XYDataSeries
                With curve
                    .XValuesSource = NY2
                    .ValuesSource = NY1
                    .Label = GetReturnPeriod(X) & "yr"
                    .ConnectionStrokeThickness = 3 ' 3-sizing option
                    .ConnectionStroke = IDFColors(X)
                End With
                IDFChart.Data.Children.Add(curve)
            End If
        Next X
        ' Both units scale with D. With D = 120 the minor unit is 2 and the major unit is 10.
        IDFChart.View.AxisX.MinorUnit = D / 60 '10min
        IDFChart.View.AxisX.MajorUnit = D / 12 '1hr
        IDFChart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        IDFChart.View.AxisX.MinorGridStrokeThickness = 0.5
        IDFChart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        IDFChart.View.AxisX.MajorGridStrokeDashes = Nothing
        IDFChart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        IDFChart.View.AxisY.MajorGridStrokeDashes = Nothing
        IDFChart.View.AxisX.MajorTickHeight = 6
        IDFChart.View.AxisX.MinorTickHeight = 4
        IDFChart.View.AxisY.MajorTickHeight = 6
        IDFChart.View.AxisY.MinorTickHeight = 4

        IDFChart.View.AxisX.Title = "Time (min)"
        IDFChart.View.AxisY.Title = "Intensity (" & UnitIn & "/hr)"
        C1.WPF.C1Chart.LineAreaOptions.SetOptimizationRadius(IDFChart, 1.0)
        IDFChart.View.AxisY.LogBase = Double.NaN 'Log scale bases
        IDFChart.ChartType = ChartType.XYPlot ' LineSymbols
        IDFChart.EndUpdate()
    End Sub

    Sub PlotStorm()
        Dim T1 As Single
        Dim S As Integer
        Dim I, A, X2 As Integer
        Dim P, IntvDT, DDt As Single
        Dim X(), Y() As Single
        Dim YMax As Single
        Dim StartRP, EndRP As Integer

        StormChart.Reset(True)
        StormChart.BeginUpdate()

        ' Storms of 2 hrs or less are plotted in minutes (I = 1) and longer ones in hours (I =
        ' 60). Every X value is P*Dur/I.
        If StmDur(StormIndex) <= 2 Then
            I = 1
        Else
            I = 60
        End If
        ' This gives the number of Dur-minute intervals in the storm. A 24 hr storm with Dur = 6
        ' gives 240 intervals and an axis end of 240*6/60 = 24 hrs.
        S = StmDur(StormIndex) * 60 / Dur

        ' FIndex 0 with YearAll checked plots every return period. FIndex 0 without YearAll plots
        ' only index 0, the percent distribution. Any other FIndex plots that single return
        ' period.
        If FIndex = 0 Then
            If YearAll.IsChecked = True Then
                StartRP = 1
                EndRP = Idf
            Else
                StartRP = 0
                EndRP = 0
            End If
        Else
            StartRP = FIndex
            EndRP = StartRP
        End If

        StormChart.View.AxisX.AutoMin = False
        StormChart.View.AxisX.Min = 0
        StormChart.View.AxisX.AutoMax = False
        StormChart.View.AxisX.Max = S * Dur / I

        Dim A1RightY As New Axis
        A1RightY.AxisType = AxisType.Y
        A1RightY.Position = AxisPosition.Far
        StormChart.View.Axes.Add(A1RightY)

        ' This runs from the high index down so the series order matches PlotIDF. Index 0 is the
        ' dimensionless distribution, labelled "%".
        For X2 = EndRP To StartRP Step -1
            ReDim X(S), Y(S)
            YMax = 0
            If btnCum.IsChecked = True Then ' cumulative
                For P = 0 To S
                    ' Despite the names, Y holds the time values and X holds the precipitation
                    ' values. Y is what gets passed as XValuesSource.
                    Y(P) = P * Dur / I
                    X(P) = Pt(StormIndex, P, X2)
                    If X(P) > YMax Then YMax = X(P)
                Next P
            Else
                For P = 0 To S
                    Y(P) = P * Dur / I
                    X(P) = Pr(StormIndex, P, X2)
                    If X(P) > YMax Then YMax = X(P)
                Next P
            End If

            If YMax > 0 Then
                Dim curve = New XYDataSeries
                With curve
                    .XValuesSource = Y
                    .ValuesSource = X

                    If X2 > 0 Then
                        .Label = GetReturnPeriod(X2) & "yr"
                    Else
                        .Label = "%"
                    End If
                    .ConnectionStrokeThickness = 3 ' 3-sizing option

                    ' With YearAll each return period gets its own colour. A single curve always
                    ' uses IDFColors(7).
                    If YearAll.IsChecked = True Then
                        StormChart.Palette = 0 ' Default
                        curve.ConnectionStroke = IDFColors(X2)
                    Else
                        StormChart.Palette = 7
                        curve.ConnectionStroke = IDFColors(7)
                    End If

                End With
                StormChart.Data.Children.Add(curve)
            End If
        Next X2

        If StmDur(StormIndex) <= 2 Then
            StormChart.View.AxisX.MajorUnit = 10
            StormChart.View.AxisX.MinorUnit = 5
        Else
            Dim T3 As Single
            ' For example, 24 hrs gives a unit of 2 and 6 hrs gives CInt(0.6) = 1. For 3 hrs
            ' CInt(0.3) is 0, so the fallback of 0.5 hr is used.
            T3 = CInt(StmDur(StormIndex) / 10)
            If T3 < 1 Then T3 = 0.5
            StormChart.View.AxisX.MajorUnit = T3
            StormChart.View.AxisX.MinorUnit = T3 / 2
        End If

        StormChart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        StormChart.View.AxisX.MinorGridStrokeThickness = 0.5

        StormChart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        StormChart.View.AxisX.MajorGridStrokeDashes = Nothing
        StormChart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        StormChart.View.AxisY.MajorGridStrokeDashes = Nothing
        StormChart.View.AxisX.MajorTickHeight = 6
        StormChart.View.AxisX.MinorTickHeight = 4
        StormChart.View.AxisY.MajorTickHeight = 6
        StormChart.View.AxisY.MinorTickHeight = 4

        If StmDur(StormIndex) <= 2 Then
            StormChart.View.AxisX.Title = "Time (min)"
        Else
            StormChart.View.AxisX.Title = "Time (hrs)"
        End If

        If FIndex = 0 Then ' all curves
            If YearAll.IsChecked = False Then
                StormChart.View.AxisY.Title = "% of Total"
            Else
                StormChart.View.AxisY.Title = "Precip (" & UnitIn & ")"
            End If
        Else
            StormChart.View.AxisY.Title = "Precip (" & UnitIn & ")"
        End If
        A1RightY.Title = StormChart.View.AxisY.Title

        C1.WPF.C1Chart.LineAreaOptions.SetOptimizationRadius(StormChart, 1.0)
        StormChart.View.AxisY.LogBase = Double.NaN 'Log scale bases

        If btnCum.IsChecked = True Then
            StormChart.ChartType = ChartType.XYPlot
        Else
            ' A step chart is used only for incremental depths with 80 or fewer intervals.
            ' Anything longer is drawn as a plain line.
            If S <= 80 Then
                StormChart.ChartType = ChartType.XYStep
            Else
                StormChart.ChartType = ChartType.XYPlot
            End If
        End If
        If YearAll.IsChecked = True Then
            StormLegend.Visibility = Windows.Visibility.Visible
        Else
            StormLegend.Visibility = Windows.Visibility.Collapsed
        End If
        StormChart.EndUpdate()
        ' StormIndex 0 means no design storm has been chosen yet.
        If StormIndex > 0 Then
            ChartTitleStorm.Content = DistName(StormIndex) & " - " & StmDur(StormIndex) & " hrs"

        Else
            ChartTitleStorm.Content = "Please choose a design storm"
        End If

        StormChart.Visibility = Windows.Visibility.Visible
    End Sub

#End Region

#Region "File Menu"

    Private Sub btnNOAA_Click(sender As Object, e As RoutedEventArgs) Handles btnNOAA.Click
        System.Diagnostics.Process.Start("http://hdsc.nws.noaa.gov/hdsc/pfds/index.html")
    End Sub

    Private Sub btnNOAAPrecip_Click(sender As Object, e As RoutedEventArgs) Handles btnNOAAPrecip.Click
        System.Diagnostics.Process.Start("http://hdsc.nws.noaa.gov/hdsc/pfds/index.html")
    End Sub

#End Region

End Class
