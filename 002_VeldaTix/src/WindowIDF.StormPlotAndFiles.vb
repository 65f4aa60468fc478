' Draws the selected design storm on the storm chart and saves and opens the program's IDF and
' precipitation text files. Everything works through window-level state shared with the rest of
' the class: the storm arrays indexed by StormIndex, the return-period count Idf, the file names
' and paths, and the INeedSaved flags. Each save writes fixed-order lines through the VB
' file-number API, then updates the window title, clears the unsaved flag and stores the path in
' My.Settings. The open handlers load a file and then rebuild the storms, tables and plot from the
' loaded state.
Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports C1.WPF.C1Chart
Imports Microsoft.Win32

Partial Public Class WindowIDF
    Inherits System.Windows.Window


    ''' <summary>
    ''' Rebuilds the storm chart from scratch, adding one line series per plotted return period, and
    ''' leaves the chart visible.
    ''' </summary>
    Public Sub PlotStorm()
        Dim po, PlotYear, X As Integer
        Dim TimeHr() As Single
        Dim Precip() As Single
        Dim ItemNo As Single
        Dim MaxP As Single
        Dim SeriesPrecip As Object
        Dim DataPts, Divisor As Integer

        StormChart.Reset(True)
        StormChart.BeginUpdate()

        ' Storms of up to 2 hours use minutes on the time axis and longer ones use hours. Divisor
        ' converts the minute time step into that axis unit.
        If StmDur(StormIndex) <= 2 Then   'if <=2hr then label as min
            Divisor = 1
        Else
            Divisor = 60
        End If
        ' For example, a 24-hour storm with Dur = 6 gives 24*60/6 = 240 points. The count is
        ' capped at Pts.
        DataPts = StmDur(StormIndex) * 60 / Dur 'number of data points in curve

        If DataPts > Pts Then DataPts = Pts

        ' This picks the descending X range. FIndex = 0 with all years checked plots Idf down to
        ' 1. FIndex = 0 without it plots only index 0 as a percentage. Any other FIndex plots just
        ' that single index.
        If FIndex = 0 Then
            If YearAll.IsChecked = True Then
                PlotYear = 1
                po = Idf
            Else
                PlotYear = 0
                po = 0
            End If
        Else
            PlotYear = FIndex
            po = PlotYear
        End If

        'set chart window
        StormChart.View.AxisX.AutoMin = False
        StormChart.View.AxisX.Min = 0
        StormChart.View.AxisX.AutoMax = False
        ' Continuing the 240-point example, 240*6/60 gives an axis that ends at 24 hours. A 2-hour
        ' storm with Dur = 1 gives 120 points and ends at 120 minutes.
        StormChart.View.AxisX.Max = DataPts * Dur / Divisor

        'secondary Y axis
        Dim y2 As New Axis
        y2.AxisType = AxisType.Y
        y2.Position = AxisPosition.Far
        StormChart.View.Axes.Add(y2)

        ' New arrays are allocated for each series because the arrays become the series' data
        ' sources. Reusing them would change series that were added earlier.
        For X = po To PlotYear Step -1 'largest to smallest (probable to least probable)
            ReDim Precip(0 To DataPts)
            ReDim TimeHr(0 To DataPts)
            MaxP = 0 'reset maximum intensity for series range
            ' Cumulative mode reads Pt and incremental mode reads Pr. Both use the same storm,
            ' point and return-period indices.
            If btnCum.IsChecked Then
                For ItemNo = 0 To DataPts
                    TimeHr(ItemNo) = ItemNo * Dur / Divisor
                    If YearAll.IsChecked = False And FIndex = 0 Then 'scale up to %
                        Precip(ItemNo) = Pt(StormIndex, ItemNo, X) * 100
                    Else
                        Precip(ItemNo) = Pt(StormIndex, ItemNo, X)
                    End If
                    If Precip(ItemNo) > MaxP Then MaxP = Precip(ItemNo)
                Next
            Else
                For ItemNo = 0 To DataPts
                    TimeHr(ItemNo) = ItemNo * Dur / Divisor
                    If YearAll.IsChecked = False And FIndex = 0 Then 'scale up to %
                        Precip(ItemNo) = Pr(StormIndex, ItemNo, X) * 100
                    Else
                        Precip(ItemNo) = Pr(StormIndex, ItemNo, X)
                    End If
                    If Precip(ItemNo) > MaxP Then MaxP = Precip(ItemNo)
                Next
            End If
            'if max>0 then make series, so that straight lines don't end up in graph
            If MaxP > 0 Then
                ' A series whose values never rise above zero is skipped. Its label, colour and
                ' stroke are never set.
                SeriesPrecip = New XYDataSeries
                SeriesPrecip.XValuesSource = TimeHr
                SeriesPrecip.ValuesSource = Precip
                If X > 0 Then
                    SeriesPrecip.Label = GetReturnPeriod(X) & "yr"
                Else
                    SeriesPrecip.Label = "%"
                End If
                SeriesPrecip.ConnectionStrokeThickness = 3
                ' With all years shown, each return period gets its own colour from IDFColors(X).
                ' A single series always uses IDFColors(7).
                If YearAll.IsChecked = True Then
                    StormChart.Palette = CType(0, ColorGeneration)
                    SeriesPrecip.ConnectionStroke = IDFColors(X)
                Else
                    StormChart.Palette = CType(7, ColorGeneration)
                    SeriesPrecip.ConnectionStroke = IDFColors(7)
                End If
                StormChart.Data.Children.Add(SeriesPrecip)
            End If
        Next

        'set chart window
        If StmDur(StormIndex) <= 2 Then
            StormChart.View.AxisX.MajorUnit = 10
            StormChart.View.AxisX.MinorUnit = 5
        Else
            Dim DeltaTime As Single
            ' One major tick falls about every tenth of the storm. For 24 hours, CInt(2.4) = 2
            ' gives major ticks every 2 hours and minor ticks every 1 hour. For 3 hours, CInt(0.3)
            ' = 0 falls back to 0.5, with minor ticks every 0.25 hour.
            DeltaTime = CInt(StmDur(StormIndex) / 10)
            If DeltaTime < 1 Then DeltaTime = 0.5
            StormChart.View.AxisX.MajorUnit = DeltaTime
            StormChart.View.AxisX.MinorUnit = DeltaTime * 0.5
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
        If FIndex = 0 Then
            If YearAll.IsChecked = False Then
                StormChart.View.AxisY.Title = "% of Total"
            Else
                StormChart.View.AxisY.Title = "Precip (" & UnitIn & ")"
            End If
        Else
            StormChart.View.AxisY.Title = "Precip (" & UnitIn & ")"
        End If
        ' The far-side axis repeats the primary Y title, so both sides read the same.
        y2.Title = StormChart.View.AxisY.Title
        LineAreaOptions.SetOptimizationRadius(StormChart, 1.0)
        StormChart.View.AxisY.LogBase = Double.NaN

        ' Cumulative curves, and incremental storms with more than 80 points, use chart type 6.
        ' Shorter incremental storms use chart type 3.
        If btnCum.IsChecked = True Then
            StormChart.ChartType = CType(6, ChartType)
        ElseIf DataPts <= 80 Then
            StormChart.ChartType = CType(3, ChartType)
        Else
            StormChart.ChartType = CType(6, ChartType)
        End If

        If YearAll.IsChecked = True Then
            StormLegend.Visibility = Visibility.Visible
        Else
            StormLegend.Visibility = Visibility.Collapsed
        End If

        StormChart.EndUpdate()

        ' Index 0 means no storm is chosen, so the title asks for one instead of naming a
        ' distribution.
        If StormIndex > 0 Then
            ChartTitleStorm.Content = DistName(StormIndex) & " - " & CStr(StmDur(StormIndex)) & " hrs"
        Else
            ChartTitleStorm.Content = "Please choose a design storm"
        End If
        StormChart.Visibility = Visibility.Visible
    End Sub


    ''' <summary>
    ''' Writes the IDF file line by line, so any reader must take the lines in exactly this order.
    ''' If writing throws, the message is shown and the title, saved flag and setting stay
    ''' unchanged.
    ''' </summary>
    Public Sub SaveIDFCurves()
        Dim LineNo As Integer


        Try
            'set up new file
            LineNo = FreeFile()
            FileOpen(LineNo, IDFFilePath, OpenMode.Output)

            PrintLine(LineNo, "VeldaTix IDF File")
            PrintLine(LineNo, GoMetric)
            PrintLine(LineNo, IDFDevMethod)
            PrintLine(LineNo, IdfType)
            PrintLine(LineNo, ChartTitle.Text)

            ' The two note lines are written only for the FHA and Poly types. Any other type
            ' writes neither line, so the coefficient rows start two lines earlier.
            Select Case IdfType
                Case Is = "FHA"
                    PrintLine(LineNo, "I = B/(Tc + D)^E)") 'notes for opening file later
                    PrintLine(LineNo, "Equation Coefficients = B, D, E, n/a") 'notes for opening file later
                Case "Poly"
                    PrintLine(LineNo, "I = A + BX + CX^2 + DX^3") 'notes for opening file later
                    PrintLine(LineNo, "Equation Coefficients = A, B, C, D") 'notes for opening file later
            End Select

            'IDF coefficients
            For X = 1 To Idf
                ' WriteLine produces comma-separated fields and quotes strings, unlike the plain
                ' text that PrintLine writes. Each row holds five values for one return period, 1
                ' to Idf.
                WriteLine(LineNo, Cf(X), CoeffB(X), CoeffD(X), CoeffE(X), CoeffF(X))
            Next


            PrintLine(LineNo, "Intermediate Intensity Values = 5-min, 15-min, 30-min, 60-min") 'notes for opening file later
            For X = 1 To Idf
                WriteLine(LineNo, Min5(X), Min15(X), Min30(X), Min60(X)) 'write arrays for these times
            Next
            'parameters
            WriteLine(LineNo, IDFIndex6)
            WriteLine(LineNo, IDFIndex8)
            WriteLine(LineNo, IDFIndex7)

            FileClose(LineNo)

            'things done after the file is successfully saved
            Me.Title = "Rainfall Wizard - " & IdfFilename
            IDFChartTitle = ChartTitle.Text
            INeedSaved.IDFFile = False
            My.Settings.IDFFilePathSetting = IDFFilePath
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' This runs on both success and failure, so the file number is released even when an
            ' exception stops writing part way through.
            FileClose(LineNo)
        End Try

    End Sub


    ''' <summary>
    ''' The first line starts with the storm count, which lets a reader size its storm arrays before
    ''' reading them.
    ''' </summary>
    Public Sub SavePrecipFile()
        Dim LineNo As Integer

        Try
            'set up new file
            LineNo = FreeFile()
            FileOpen(LineNo, PrecipFilePath, OpenMode.Output)

            ' The header starts with the storm count, for example "5-VeldaTix
            ' Precipitation File".
            PrintLine(LineNo, CStr(NoStorms) & "-VeldaTix Precipitation File")
            PrintLine(LineNo, GoMetric)
            ' Each storm is written as its name, duration and active flag, followed by Idf pairs
            ' of ActiveP(X) and that storm's precipitation for X. The same ActiveP values are
            ' repeated under every storm.
            For Y = 1 To NoStorms
                PrintLine(LineNo, DistName(Y))
                PrintLine(LineNo, StmDur(Y))
                PrintLine(LineNo, ActiveStorm(Y))
                'active return periods and their precipitation
                For X = 1 To Idf
                    PrintLine(LineNo, ActiveP(X))
                    WriteLine(LineNo, Precip(Y, X))
                Next
            Next Y

            FileClose(LineNo)

            'things done after the file is successfully saved
            Me.Title = "Precipitation Manager - " & PrecipFilename
            INeedSaved.PrecipFile = False
            My.Settings.PrecipFilePathSetting = PrecipFilePath
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            FileClose(LineNo)
        End Try

    End Sub

    ''' <summary>
    ''' This follows the same layout as SavePrecipFile, except that the header carries no storm
    ''' count.
    ''' </summary>
    Public Sub SavePrecipFileOld()
        Dim LineNo As Integer

        Try
            'set up new file
            LineNo = FreeFile()
            FileOpen(LineNo, PrecipFilePath, OpenMode.Output)

            PrintLine(LineNo, "VeldaTix Precipitation File")
            PrintLine(LineNo, GoMetric)
            For Y = 1 To NoStorms
                PrintLine(LineNo, DistName(Y))
                PrintLine(LineNo, StmDur(Y))
                PrintLine(LineNo, ActiveStorm(Y))
                'active return periods and their precipitation
                For X = 1 To Idf
                    PrintLine(LineNo, ActiveP(X))
                    WriteLine(LineNo, Precip(Y, X))
                Next
            Next Y

            FileClose(LineNo)

            'things done after the file is successfully saved
            Me.Title = "Precipitation Manager - " & PrecipFilename
            INeedSaved.PrecipFile = False
            My.Settings.PrecipFilePathSetting = PrecipFilePath
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            FileClose(LineNo)
        End Try


    End Sub

    ''' <summary>
    ''' Loads an IDF file chosen by the user. OpenIDFFile reports failure through NoSolution. On
    ''' failure the flag is reset and the previous file name, path, title and setting are kept.
    ''' </summary>
    Private Sub btnOpen_Click(sender As Object, e As RoutedEventArgs)
        'find file
        Dim dlg As New Microsoft.Win32.OpenFileDialog()
        dlg.DefaultExt = ".idf"
        dlg.Filter = "Rainfall file (.idf)|*.idf"
        If dlg.ShowDialog = True Then
            NoSolution = False
            OpenIDFFile(dlg.FileName)
            If NoSolution = True Then  'file either not found or invalid
                NoSolution = False
                Exit Sub
            End If
            'record file name and path, and title
            IdfFilename = Path.GetFileName(dlg.FileName)
            IDFFilePath = dlg.FileName

            ' The path is recorded before the storms are rebuilt, then the plot and table are
            ' refreshed. The chart title comes from IDFChartTitle as set by the load.
            RebuildStorms()
            PlotIDF()
            SetupIDFTable()
            Me.Title = "Rainfall Wizard - " & IdfFilename
            ChartTitle.Text = IDFChartTitle
            My.Settings.IDFFilePathSetting = IDFFilePath
        End If
    End Sub

    ''' <summary>
    ''' Loads a precipitation file the same way. Unlike the IDF handler, it stores the path setting
    ''' before rebuilding and then refreshes the table, title and year buttons.
    ''' </summary>
    Private Sub btnOpenPrecip_Click(sender As Object, e As RoutedEventArgs) Handles btnOpenPrecip.Click
        'find file
        Dim dlg As New Microsoft.Win32.OpenFileDialog()
        dlg.DefaultExt = ".pcp"
        dlg.Filter = "Precipitation file (.pcp)|*.pcp"
        If dlg.ShowDialog = True Then
            NoSolution = False
            OpenPrecipFile(dlg.FileName)
            If NoSolution = True Then  'file either not found or invalid
                NoSolution = False
                Exit Sub
            End If
            'record file name and path, and title
            PrecipFilename = Path.GetFileName(dlg.FileName)
            PrecipFilePath = dlg.FileName
            My.Settings.PrecipFilePathSetting = PrecipFilePath

            RebuildStorms()
            SetUpPrecipTable()
            Me.Title = "Precipitation Manager - " & PrecipFilename
            SetupYearRadButs()

        End If
    End Sub


End Class
