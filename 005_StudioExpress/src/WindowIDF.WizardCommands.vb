' Runs the rainfall (IDF) wizard window's commands: it applies or clears equation coefficients,
' finishes or cancels each wizard page, plots the intensity curves, imports a NOAA intensity CSV,
' saves and opens IDF files, and exports the chart or a grid. The handlers share state with the
' rest of the window: SharedIndex is the common loop counter, FinishMe carries the result of a
' compute run, and INeedSavedIDF marks unsaved changes. Editing the coefficient grid or importing
' a file enables Apply and disables Finish and Next. Every finish and cancel path except the
' computed ones ends the same way: select the first tab, call PlotIDF, then SetupIDFTable, so the
' chart and table are redrawn from the current arrays.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports C1.WPF.FlexGrid

Partial Public Class WindowIDF
    Inherits System.Windows.Window

#Region "IDF Coefficients"

    ''' <summary>
    ''' Copies the grid into the coefficient arrays for each return period 1..Idf. Grid columns are
    ''' zero-based and the arrays are one-based, so grid column 0 feeds array index 1. Val turns
    ''' blank or non-numeric text into 0, so a bad cell becomes a zero coefficient rather than an
    ''' error.
    ''' </summary>
    Private Sub BtnCoeffApply_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffApply.Click

        For SharedIndex = 1 To Idf
            ' Grid row 0 holds the scale factor, and rows 1 to 4 hold B, D, E and F in that order.
            IdfScaleFactors(SharedIndex) = CSng(Val(CoeffTable(0, SharedIndex - 1)))
            CoeffB(SharedIndex) = CSng(Val(CoeffTable(1, SharedIndex - 1)))
            CoeffD(SharedIndex) = CSng(Val(CoeffTable(2, SharedIndex - 1)))
            CoeffE(SharedIndex) = CSng(Val(CoeffTable(3, SharedIndex - 1)))
            CoeffF(SharedIndex) = CSng(Val(CoeffTable(4, SharedIndex - 1)))
        Next

        INeedSavedIDF = True
        SetupCoeffTable()
        ' IdfType changes only when the coefficient option is selected; with map or point data it
        ' keeps whatever value it had.
        If OptionCoeff.IsChecked Then
            If OptionCoeffBDE.IsChecked Then
                IdfType = "FHA"
            Else
                IdfType = "Poly"
            End If
        End If

        ' Clears every HyCurrentCalc flag from 1 to Max once new coefficients are in place.
        For SharedIndex = 1 To Max
            HyCurrentCalc(SharedIndex) = False
        Next

    End Sub

    ''' <summary>
    ''' Any cell edit makes Apply the only way forward: Finish and Next stay disabled until the
    ''' edited values have been applied.
    ''' </summary>
    Private Sub CoeffTable_CellEditEnded(sender As Object, e As CellEditEventArgs) Handles CoeffTable.CellEditEnded

        BtnCoeffApply.IsEnabled = True
        BtnCoeffFinish.IsEnabled = False
        BtnCoeffNext.IsEnabled = False
        BtnCoeffApply.Focus()

    End Sub

    Private Sub BtnCoeffClear_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffClear.Click

        Msg = "Clear coefficients (Cf preserved)?"
        Beep()

        ' Any answer other than Yes leaves the grid untouched.
        If MsgBox(Msg, vbQuestion + vbYesNo, "Clear Coefficients") <> vbYes Then Exit Sub

        Dim X, Y, Z As Integer

        ' Y runs from 2 to 5, so X covers grid rows 1 to 4 (B, D, E, F); for example, Y = 2 gives
        ' X = 1, the B row. Row 0, the scale factor, is never cleared, and the arrays keep their
        ' old values until Apply is pressed.
        For Y = 2 To 5
            X = Y - 1
            For Z = 1 To Idf : CoeffTable(X, Z - 1) = "0" : Next
        Next

        CoeffTable.Select(1, 0, True)

    End Sub

#End Region

#Region "Precipitation Wizard"

    ''' <summary>
    ''' Sets FinishMe to True before running the compute. The check after the call depends on the
    ''' compute clearing FinishMe when it succeeds.
    ''' </summary>
    Private Sub Btn2Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn2Finish.Click
        FinishMe = True
        ComputeIDFHydro35()
        ' A compute that stops on an input error leaves FinishMe set: the method is not recorded.
        If FinishMe Then FinishMe = False : Exit Sub
        IDFMethod()
    End Sub

    ''' <summary>
    ''' Follows the same FinishMe protocol as Btn2Finish, using the western curve computation.
    ''' </summary>
    Private Sub Btn3Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn3Finish.Click

        FinishMe = True
        ComputeWesternIDFCurves()
        If FinishMe Then FinishMe = False : Exit Sub
        IDFMethod()

    End Sub

    ''' <summary>
    ''' No compute runs here; the data was already applied on this page, so finishing only records
    ''' the method and redraws.
    ''' </summary>
    Private Sub Btn4Finish_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Finish.Click

        FinishMe = False
        IDFMethod()
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()

    End Sub

    Private Sub BtnCoeffFinish_Click(sender As Object, e As RoutedEventArgs) Handles BtnCoeffFinish.Click

        FinishMe = False
        IDFMethod()
        MainTab.SelectedIndex = 0
        PlotIDF()
        SetupIDFTable()

    End Sub

    ''' <summary>
    ''' Maps the selected options to a method code: map data with Hydro35 gives 1, other map data
    ''' gives 2, existing points give 3, BDE coefficients give 4 and other coefficients give 5. If
    ''' none of the three top-level options is checked, IDFDevMethod keeps its previous value.
    ''' SaveIDFCurves writes this code into the file.
    ''' </summary>
    Public Sub IDFMethod()

        If OptionMapData.IsChecked Then
            If OptionHydro35.IsChecked Then IDFDevMethod = 1 Else IDFDevMethod = 2
        ElseIf OptionExistingPts.IsChecked Then
            IDFDevMethod = 3
        ElseIf OptionCoeff.IsChecked Then
            If OptionCoeffBDE.IsChecked Then IDFDevMethod = 4 Else IDFDevMethod = 5
        End If

    End Sub

    ''' <summary>
    ''' Cancelling restores nothing: values already applied stay in the arrays, and the chart is
    ''' redrawn from them.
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

#Region "IDF Chart"

    ''' <summary>
    ''' Rebuilds the chart from scratch. For each return period it samples Hydrology.Intensity at
    ''' every whole minute from 0 to 60, which gives 61 points per curve. BeginUpdate and EndUpdate
    ''' bracket all changes, so the chart lays out only once.
    ''' </summary>
    Public Sub PlotIDF()

        IDFChart.Reset(True)
        IDFChart.BeginUpdate()

        Dim Y As Single
        Dim UnitTime() As Single
        Dim Intens() As Single
        Dim MaxIntens As Single
        Dim Idf10 As Integer

        Idf10 = 60 '(60 mins)

        ' Counts down, so series are added starting with the highest return-period index.
        For SharedIndex = Idf To 1 Step -1
            ' New arrays are needed on each pass because each series keeps a reference to the
            ' arrays it is given. Reusing them would make every series show the last curve.
            ReDim UnitTime(Idf10)
            ReDim Intens(Idf10)
            MaxIntens = 0!
            For Y = 0 To Idf10
                UnitTime(Y) = Y
                Intens(Y) = Hydrology.Intensity(SharedIndex, Y)
                If Intens(Y) > MaxIntens Then MaxIntens = Intens(Y)
            Next

            ' MaxIntens starts at 0, so a return period whose intensities are all zero or negative
            ' gets no series.
            If MaxIntens > 0! Then
                Dim Idfplot As XYDataSeries = New XYDataSeries()
                Idfplot.XValuesSource = UnitTime
                Idfplot.ValuesSource = Intens
                Idfplot.Label = Hydrology.GetReturnPeriod(SharedIndex) & "yr"
                Idfplot.ConnectionStrokeThickness = 3.0
                Idfplot.ConnectionStroke = IDFColors(SharedIndex)

                IDFChart.Data.Children.Add(Idfplot)
            End If

        Next

        ' With Idf10 = 60, the minor unit is 1 minute and the major unit is 5 minutes.
        IDFChart.View.AxisX.MinorUnit = Idf10 / 60
        IDFChart.View.AxisX.MajorUnit = Idf10 / 12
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
        LineAreaOptions.SetOptimizationRadius(IDFChart, 1)
        ' A NaN LogBase keeps the Y axis linear.
        IDFChart.View.AxisY.LogBase = Double.NaN
        IDFChart.ChartType = ChartType.XYPlot
        IDFChart.EndUpdate()

    End Sub

#End Region

#Region "Precipitation from Map"

    Private Sub btnNOAA_Click(sender As Object, e As RoutedEventArgs) Handles btnNOAA.Click

        ' Hands the web address to the shell, which opens it with the default browser.
        Process.Start("https://hdsc.nws.noaa.gov/hdsc/pfds/index.html")

    End Sub

    ''' <summary>
    ''' The first loop finds the header row, which lists the return periods and is held in RItem.
    ''' The second loop reads the 5-, 15-, 30- and 60-minute rows into rows 0 to 3 of
    ''' ExistingIDFTable. Errors are caught and shown in a message box, and the file number is
    ''' closed in Finally.
    ''' </summary>
    Private Sub Btn4Import_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Import.Click

        Dim FreeX As Integer

        Dim openFile As New Microsoft.Win32.OpenFileDialog()
        openFile.DefaultExt = "csv"
        openFile.Filter = "Comma separated files (.csv)|*.csv|Text documents (.txt)|*.txt"

        If openFile.ShowDialog() = True Then

            Try

                Dim FileName As String = openFile.FileName
                FreeX = FreeFile()

                FileOpen(FreeX, FileName, OpenMode.Input)

                Dim data As String
                Dim RItem() As String = {""}

                Do Until EOF(FreeX)

                    data = LineInput(FreeX)

                    ' The match is case-insensitive. In a NOAA export, lines are skipped until the
                    ' exact heading line is found.
                    If LCase(data).Contains(LCase("Point precipitation frequency estimates")) Then

                        ' If the heading never appears, LineInput reads past the end and throws;
                        ' the Catch block then shows the message.
                        Do Until data = "PRECIPITATION FREQUENCY ESTIMATES"
                            data = LineInput(FreeX)
                            If data = "Data type: Precipitation depth" Then
                                Msg = "This file is in the wrong format." & vbCr & "Please re-export NOAA Data type as Precipitation intensity and try again."
                                MsgBox(Msg, vbOKOnly + vbExclamation, "Import Error")
                                FileClose(FreeX)
                                Exit Sub
                            ElseIf data.StartsWith("Location name") Then
                                Dim TitleItem() As String = data.Split(",")
                                ' The location line is split on commas, and fields 1 and 2 are
                                ' joined into the chart title, so the line needs at least three
                                ' fields.
                                IDFChartTitle = TitleItem(1) & ", " & TitleItem(2)
                            End If
                        Loop

                        ' The line right after the heading is the return-period header. Exit Do
                        ' keeps it in RItem and skips the numeric check below.
                        data = LineInput(FreeX)
                        RItem = data.Split(",")
                        Exit Do

                    End If

                    RItem = data.Split(",")
                    ' A file that is not a NOAA export must start with a line whose first field is
                    ' a nonzero number; that line then serves as the header. Text such as
                    ' "Duration" gives Val = 0, and the file is rejected.
                    If Val(RItem(0)) = 0 Then
                        Msg = "This file is in the wrong format."
                        MsgBox(Msg, vbOKOnly + vbExclamation, "Import Error")
                        FileClose(FreeX)
                        Exit Sub
                    Else
                        Exit Do
                    End If
                Loop

                Dim ReturnPeriod As Integer

                Do Until EOF(FreeX)
                    Dim Intens As String = LineInput(FreeX)

                    ' Val reads leading digits only: "5-min:" gives 5, "15-min:" gives 15, and
                    ' "10-min:" gives 10, which matches no case and is skipped.
                    Select Case Val(Strings.Left(Intens, 2))
                        Case 5
                            Dim Value() As String = Intens.Split(",")
                            For SharedIndex = 1 To Idf
                                ' Each header column is mapped through GetReturnPeriodIndex to a
                                ' one-based table column. The loop stops after writing the column
                                ' for index Idf, so later return periods in the file are ignored.
                                ReturnPeriod = Hydrology.GetReturnPeriodIndex(Val(RItem(SharedIndex)))
                                ExistingIDFTable(0, ReturnPeriod - 1) = Value(SharedIndex)
                                If ReturnPeriod = Idf Then Exit For
                            Next

                        Case 15
                            Dim Value() As String = Intens.Split(",")
                            For SharedIndex = 1 To Idf
                                ReturnPeriod = Hydrology.GetReturnPeriodIndex(Val(RItem(SharedIndex)))
                                ExistingIDFTable(1, ReturnPeriod - 1) = Value(SharedIndex)
                                If ReturnPeriod = Idf Then Exit For
                            Next

                        Case 30
                            Dim Value() As String = Intens.Split(",")
                            For SharedIndex = 1 To Idf
                                ReturnPeriod = Hydrology.GetReturnPeriodIndex(Val(RItem(SharedIndex)))
                                ExistingIDFTable(2, ReturnPeriod - 1) = Value(SharedIndex)
                                If ReturnPeriod = Idf Then Exit For
                            Next

                        Case 60
                            Dim Value() As String = Intens.Split(",")
                            For SharedIndex = 1 To Idf
                                ReturnPeriod = Hydrology.GetReturnPeriodIndex(Val(RItem(SharedIndex)))
                                ExistingIDFTable(3, ReturnPeriod - 1) = Value(SharedIndex)
                                If ReturnPeriod = Idf Then Exit For
                            Next
                            ' Reading stops after the 60-minute row. If the file ends first, the
                            ' loop ends at EOF and the missing rows keep their old values.
                            Exit Do

                    End Select
                Loop

                FileClose(FreeX)
                Msg = "Import was successful." & vbCr & vbCr & "Please click [Apply] to accept."
                MessageBox.Show(Msg, IDFChartTitle & " Imported", MessageBoxButton.OK)
                ChartTitle.Text = IDFChartTitle
                ' The imported values sit only in ExistingIDFTable until Apply is pressed, which
                ' is why Finish and Next are disabled here.
                Btn4Apply.IsEnabled = True
                Btn4Finish.IsEnabled = False
                Btn4Next.IsEnabled = False
                Btn4Apply.Focus()

            Catch ex As Exception
                MsgBox(ex.Message)

            Finally
                FileClose(FreeX)

            End Try

        End If

    End Sub

#End Region

#Region "File Utilities"

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs) Handles btnSave.Click

        SaveIDFDialog()

    End Sub

    ''' <summary>
    ''' Writes a text file to IDFFilePath, which must already be set. The file holds a title line,
    ''' then the unit flag, method code, IdfType and chart title, then a pair of equation lines,
    ''' then one comma-separated row per return period with its five coefficients, then a label
    ''' line, then one row per period with its four intermediate intensities.
    ''' </summary>
    Public Sub SaveIDFCurves()

        Dim FreeX As Integer

        Try

            FreeX = FreeFile()

            FileOpen(FreeX, IDFFilePath, OpenMode.Output)

            PrintLine(FreeX, "Culvert Studio IDF File")
            PrintLine(FreeX, GoMetric)
            PrintLine(FreeX, IDFDevMethod)
            PrintLine(FreeX, IdfType)
            PrintLine(FreeX, ChartTitle.Text)

            ' For any other IdfType no equation lines are written, so the file has two fewer lines
            ' before the coefficient rows.
            Select Case IdfType
                Case "FHA"
                    PrintLine(FreeX, "I = B/(Tc + D)^E)")
                    PrintLine(FreeX, "Equation Coefficients = B, D, E, n/a")
                Case "Poly"
                    PrintLine(FreeX, "I = A + BX + CX^2 + DX^3")
                    PrintLine(FreeX, "Equation Coefficients = A, B, C, D")
            End Select

            For SharedIndex = 1 To Idf
                WriteLine(FreeX, IdfScaleFactors(SharedIndex), CoeffB(SharedIndex), CoeffD(SharedIndex), CoeffE(SharedIndex), CoeffF(SharedIndex))
            Next

            PrintLine(FreeX, "Intermediate Intensity Values = 5-min, 15-min, 30-min, 60-min")

            For SharedIndex = 1 To Idf
                WriteLine(FreeX, Min5(SharedIndex), Min15(SharedIndex), Min30(SharedIndex), Min60(SharedIndex))
            Next

            ' The window title, chart title, saved flag and remembered path are updated only when
            ' every write succeeds. After an exception they keep their old values.
            FileClose(FreeX)
            Title = "Rainfall Wizard - " & IdfFilename
            IDFChartTitle = ChartTitle.Text
            INeedSavedIDF = False
            My.Settings.IDFFilePathSetting = IDFFilePath

        Catch ex As Exception
            MsgBox(ex.Message)

        Finally
            FileClose(FreeX)

        End Try

    End Sub

    ''' <summary>
    ''' IdfFilename and IDFFilePath are recorded after OpenIDFFile has loaded the data, and the
    ''' chart and table are then redrawn from that data.
    ''' </summary>
    Private Sub btnOpen_Click(sender As Object, e As RoutedEventArgs) Handles btnOpen.Click

        Dim openFile As New Microsoft.Win32.OpenFileDialog()
        openFile.DefaultExt = ".idf"
        openFile.Filter = "Rainfall file (.idf)|*.idf"

        If openFile.ShowDialog() = True Then

            Hydrology.OpenIDFFile(openFile.FileName)
            IdfFilename = System.IO.Path.GetFileName(openFile.FileName)
            IDFFilePath = openFile.FileName
            PlotIDF()
            SetupIDFTable()
            Title = "Rainfall Wizard - " & IdfFilename

            ChartTitle.Text = IDFChartTitle

            My.Settings.IDFFilePathSetting = IDFFilePath

        End If

    End Sub

    ''' <summary>
    ''' For the listed state regions, both columns of NOAATable row 3 show "Not required"; for any
    ''' other selection they show HrElev, formatted by GetFormat.
    ''' </summary>
    Private Sub cmb_DropDownClosed(sender As Object, e As EventArgs) Handles StateCombo.DropDownClosed

        Select Case CStr(StateCombo.SelectedItem)
            Case "Idaho-1", "Idaho-3", "Oregon-2", "Oregon-3", "Oregon-4", "Oregon-5", "Colorado-2"
                NOAATable(3, 0) = "Not required"
                NOAATable(3, 1) = "Not required"
            Case "Washington-2", "Washington-3", "Washington-4"
                NOAATable(3, 0) = "Not required"
                NOAATable(3, 1) = "Not required"
            Case Else
                NOAATable(3, 0) = Format(HrElev, GetFormat(HrElev))
                NOAATable(3, 1) = Format(HrElev, GetFormat(HrElev))
        End Select

    End Sub

    Private Sub MenuExit_Click(sender As Object, e As RoutedEventArgs) Handles MenuExit.Click

        Me.Close()

    End Sub

#End Region

#Region "Printing and Exporting Help"

    ''' <summary>
    ''' Report.IDF is True only while the modal report window is open, because ShowDialog blocks
    ''' until that window closes.
    ''' </summary>
    Private Sub btnPrint_Click(sender As Object, e As RoutedEventArgs) Handles btnPrint.Click

        Report.IDF = True
        Dim W As ReportViewerWindow = New ReportViewerWindow
        W.ShowDialog()
        Report.IDF = False

    End Sub

    Private Sub MenuSaveIDF_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveIDF.Click

        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.Filter = "Jpeg files (*.jpg)|*.jpg|Bmp files (*.bmp)|*.bmp|Png files (*.png)|*.png"
        If dlg.ShowDialog() = True Then
            Using stream = dlg.OpenFile()
                ' The format comes from the file suffix, in any case; any other name is saved as
                ' PNG.
                If dlg.SafeFileName.EndsWith(".jpg", StringComparison.OrdinalIgnoreCase) Then
                    Export.SaveImage(IDFChart, stream, ImageFormat.Jpg)
                ElseIf dlg.SafeFileName.EndsWith(".bmp", StringComparison.OrdinalIgnoreCase) Then
                    Export.SaveImage(IDFChart, stream, ImageFormat.Bmp)
                Else
                    Export.SaveImage(IDFChart, stream, ImageFormat.Png)
                End If
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Gridname must name a C1FlexGrid in MainGrid's name scope. The format comes from the file
    ''' suffix, in any case, and any other name is saved as HTML.
    ''' </summary>
    Public Sub ExportGrid(Gridname As String)

        Dim FlexGrid As C1.WPF.FlexGrid.C1FlexGrid = MainGrid.FindName(Gridname)
        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.Filter = "Csv files (*.csv)|*.csv|Txt files (*.txt)|*.txt|Html files (*.html)|*.html"
        If dlg.ShowDialog() = True Then
            Using stream = dlg.OpenFile()
                If dlg.SafeFileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                    FlexGrid.Save(stream, C1.WPF.FlexGrid.FileFormat.Csv)
                ElseIf dlg.SafeFileName.EndsWith(".txt", StringComparison.OrdinalIgnoreCase) Then
                    FlexGrid.Save(stream, C1.WPF.FlexGrid.FileFormat.Text)
                Else
                    FlexGrid.Save(stream, C1.WPF.FlexGrid.FileFormat.Html)
                End If
            End Using
        End If

    End Sub

    Private Sub MenuExportIDFGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportIDFGrid.Click

        ExportGrid("IDFTable")

    End Sub

    Private Sub btnHelpIDF_Click(sender As Object, e As RoutedEventArgs) Handles btnHelpIDF.Click

        MainMod.GetHelp()

    End Sub

#End Region

#Region "Precipitation File"

    ''' <summary>
    ''' The dialog starts with the current PrecipFilename. The name and full path are stored before
    ''' SavePrecipFile runs; cancelling changes neither.
    ''' </summary>
    Public Sub SavePrecipDialog()

        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.DefaultExt = ".pcp"
        dlg.Filter = "Precipitation file (.pcp)|*.pcp"
        dlg.FileName = PrecipFilename

        If dlg.ShowDialog() = True Then
            Dim FileName As String = dlg.FileName
            PrecipFilename = System.IO.Path.GetFileName(dlg.FileName)
            PrecipFilePath = dlg.FileName
            SavePrecipFile()
        End If

    End Sub

#End Region

End Class
