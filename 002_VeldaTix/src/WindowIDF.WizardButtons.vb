' Event handlers for the IDF wizard's tab pages. Table edits enable an Apply button, Apply copies
' grid text into the coefficient arrays, and the Finish buttons run IDFMethod and RebuildStorms
' before returning to the first tab. Navigation works through MainTab.SelectedIndex: tab 4 holds
' the existing-points table, tab 5 the coefficient grid, and tab 0 the chart and table that
' PlotIDF and SetupIDFTable redraw. FinishMe is shared state that the compute-based Finish
' handlers set before computing and read afterwards.
Imports System.Windows
Imports System.Windows.Media
Imports C1.WPF.C1Chart
Imports Microsoft.VisualBasic.Devices

Partial Public Class WindowIDF
    Inherits System.Windows.Window

#Region "Durations, #intervals control"

#End Region

#Region "IDF Tables"


    Private Sub ExistingIDFTable_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles ExistingIDFTable.CellEditEnded
        ' Any edit leaves the table unapplied, so Apply is enabled until it is clicked.
        Btn4Apply.IsEnabled = True
    End Sub

    Private Sub Btn4Clear_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Clear.Click
        Dim Row, Col, N As Integer
        Msg = "Clear this table?"
        Beep()
        If MsgBox(Msg, vbQuestion + vbYesNo, "Clear Intensities") = vbYes Then
            ' Nothing changes unless the user answers Yes. Then the loop clears the first four
            ' columns (Col = Row - 1, so 0 to 3) of each of the Idf rows; with Idf = 5 that writes
            ' "0" to 20 cells.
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
        ' SetupCoeffTable runs before switching to tab 5, the coefficient page.
        SetupCoeffTable()
        MainTab.SelectedIndex = 5
    End Sub

#End Region

#Region "Enter Coefficients"

    Private Sub BtnCoeffBack_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffBack.Click
        ' Back goes to tab 1 when coefficients were chosen as the input option, and otherwise to
        ' the existing-points table on tab 4.
        If OptionCoeff.IsChecked = True Then
            MainTab.SelectedIndex = 1
        Else
            MainTab.SelectedIndex = 4
        End If
    End Sub

    Private Sub BtnCoeffApply_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffApply.Click
        ' Grid row X - 1 fills index X of the five coefficient arrays from columns 0 to 4. Val
        ' turns blank or non-numeric text into 0, so a bad cell gives a zero coefficient without
        ' any message.
        For X = 1 To Idf
            Cf(X) = Val(CoeffTable.Item(0, X - 1))
            CoeffB(X) = Val(CoeffTable.Item(1, X - 1))
            CoeffD(X) = Val(CoeffTable.Item(2, X - 1))
            CoeffE(X) = Val(CoeffTable.Item(3, X - 1))
            CoeffF(X) = Val(CoeffTable.Item(4, X - 1))
        Next
        INeedSaved.IDFFile = True
        SetupCoeffTable()
        ' IdfType changes only when the coefficient option is chosen: the BDE option gives "FHA",
        ' and any other choice gives "Poly".
        If OptionCoeff.IsChecked = True Then
            If OptionCoeffBDE.IsChecked = True Then
                IdfType = "FHA"
            Else
                IdfType = "Poly"
            End If
        End If
    End Sub

    Private Sub CoeffTable_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles CoeffTable.CellEditEnded
        ' After an edit, Finish and Next are disabled and focus moves to Apply, so the edited
        ' values are copied into the arrays before moving on.
        BtnCoeffApply.IsEnabled = True
        BtnCoeffFinish.IsEnabled = False
        BtnCoeffNext.IsEnabled = False
        BtnCoeffApply.Focus()
    End Sub


    Private Sub Btn2Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn2Finish.Click
        ' FinishMe is set before computing and read afterwards. If it is still True, the flag is
        ' reset and the handler stops without IDFMethod or RebuildStorms; only a computation that
        ' leaves it False leads on to them.
        FinishMe = True
        ComputeIDFHydro35()
        If FinishMe Then FinishMe = False : Exit Sub
        IDFMethod()
        RebuildStorms()
    End Sub

    Private Sub Btn3Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn3Finish.Click
        ' Same flag sequence as Btn2Finish_Click, using the western curves computation.
        FinishMe = True
        ComputeWesternIDFCurves()
        If FinishMe Then FinishMe = False : Exit Sub
        IDFMethod()
        RebuildStorms()
    End Sub

    Private Sub Btn4Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Finish.Click
        ' Existing points need no computation step, so this Finish goes straight to IDFMethod and
        ' RebuildStorms, then back to tab 0 with a fresh plot and table.
        FinishMe = False
        IDFMethod()
        RebuildStorms()
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub

    Private Sub BtnCoeffFinish_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffFinish.Click
        ' Follows the same order as Btn4Finish_Click, using the arrays filled by Apply.
        FinishMe = False
        IDFMethod()
        RebuildStorms()
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()
    End Sub

#End Region

#Region "Cancel"


    Private Sub Btn1WizCancel_Click(sender As Object, e As RoutedEventArgs) Handles Btn1WizCancel.Click
        ' Cancel returns to tab 0 and redraws from the current data without calling IDFMethod or
        ' RebuildStorms; every wizard Cancel handler below does the same.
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

    ''' <summary>
    ''' Draws one line of Intensity against whole minutes 0 to 120 for each return period index from
    ''' 1 to Idf.
    ''' </summary>
    Sub PlotIDF()
        Dim D As Integer
        Dim NY1(), NY2() As Single
        Dim ymax As Single
        Dim Dt As Single
        Dim DDt As Single

        IDFChart.Reset(True)
        IDFChart.BeginUpdate()
        D = 120  'Mins
        ' X runs down from Idf, so with Idf = 3 the series are added in the order 3, 2, 1.
        For X = Idf To 1 Step -1 ' Getting long AEP vals last (1 = 500 yr)
            ' Arrays are resized for each curve to D + 1 = 121 points, with minutes in NY2 and
            ' intensities in NY1.
            ReDim NY1(D), NY2(D)
            ymax = 0
            For Dt = 0 To D
                NY2(Dt) = Dt
                NY1(Dt) = Intensity(X, Dt)

                If NY1(Dt) > ymax Then ymax = NY1(Dt)
            Next Dt

            ' A return period whose intensities never exceed 0 over the 121 points gets no series,
            ' so it has no line or label on the chart.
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
        ' With D = 120, these give a minor unit of 2 and a major unit of 10 on the minute axis.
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
        ' A NaN log base leaves the intensity axis linear.
        IDFChart.View.AxisY.LogBase = Double.NaN 'Log scale bases
        IDFChart.ChartType = ChartType.XYPlot ' LineSymbols
        IDFChart.EndUpdate()
    End Sub


#End Region

#Region "File Menu"

    Private Sub btnNOAA_Click(sender As Object, e As RoutedEventArgs) Handles btnNOAA.Click
        ' Both NOAA buttons open the same page through the system's default handler.
        System.Diagnostics.Process.Start("http://hdsc.nws.noaa.gov/hdsc/pfds/index.html")
    End Sub

    Private Sub btnNOAAPrecip_Click(sender As Object, e As RoutedEventArgs) Handles btnNOAAPrecip.Click
        System.Diagnostics.Process.Start("http://hdsc.nws.noaa.gov/hdsc/pfds/index.html")
    End Sub

#End Region

#Region "Settings, rain maps and imports from the ribbon and the table menus"
    Private Sub btnSettings_Click(sender As Object, e As RoutedEventArgs) Handles btnSettings.Click, btnSettingsPrecip.Click, btnSettingsStorm.Click
        Dim Dlg As New IDFSettings
        Dlg.Owner = Me
        ' ShowDialog blocks until the settings dialog closes; the ribbon handler then runs with a
        ' Nothing event argument.
        Dlg.ShowDialog()
        RibbonRain_MouseUp(sender, Nothing) 'the page's tables take the new return periods
    End Sub

    Private Sub btnRainMaps_Click(sender As Object, e As RoutedEventArgs) Handles btnRainMaps.Click, BtnRainMapsPrecip.Click
        System.Diagnostics.Process.Start("https://www.stormdata.example/rainfall/")
    End Sub

    ''' <summary>An IDF table from a file goes in as existing points, through the wizard's import.</summary>
    Private Sub MenuImportIdf_Click(sender As Object, e As RoutedEventArgs) Handles MenuImportNOAAIdf.Click, MenuImportBODIdf.Click
        OptionExistingPts.IsChecked = True
        ' The table is set up and tab 4 is shown before Btn4Import_Click runs, and the menu's
        ' sender and arguments are passed on to it.
        SetupExistingTable()
        MainTab.SelectedIndex = 4
        Btn4Import_Click(sender, e)
    End Sub
#End Region


End Class
