' Builds a printable multi-section report as a WPF FixedDocument and shows it in the window's
' document viewer. When the window loads, the shared Report flags choose which sections are built
' and in what order: basin model, return-period recap, then for each selected return period the
' hydrograph summary and the hydrograph reports with their worksheet, pond and design storm pages,
' then the IDF and precipitation reports. As each section is added, its title and current page
' label are appended to Contents, so the table of contents can be built last. AssemblePages then
' fills MyReport, and closing the window clears the Report flags.
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.IO
Imports System.Windows.Markup
Imports C1.WPF
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid

Partial Public Class PondReportWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Reset to zero at the start of every load, so page counting restarts each time the report is
    ''' built.
    ''' </summary>
    Dim pagecounter As Integer = 0

    Dim grid As New C1FlexGrid
    Dim chart As New C1Chart
    Dim legend As New C1ChartLegend

    Dim CustomChart As New C1Chart
    Dim CustomLegend As New C1ChartLegend

    Dim HydroChart As New C1Chart
    Dim HydroLegend As New C1ChartLegend

    Dim Stagechart As New C1Chart
    Dim Stagelegend As New C1ChartLegend

    Dim Dischart As New C1Chart
    Dim Dislegend As New C1ChartLegend

    Dim DTchart As New C1Chart
    Dim DTlegend As New C1ChartLegend

    Dim MyReport As New FixedDocument
    ''' <summary>
    ''' Page margins of 48 WPF device-independent units each, which is half an inch at 96 units per
    ''' inch.
    ''' </summary>
    Dim MarginL As Integer = 48
    Dim MarginR As Integer = 48
    Dim MarginT As Integer = 48
    Dim MarginB As Integer = 48
    Dim _gridScale As Single = 24
    Dim gridLines As New Shapes.Path
    ''' <summary>
    ''' VB array bounds are inclusive, so this holds four footer strings, indexes 0 to 3.
    ''' </summary>
    Dim FooterLabels(3) As String

    ''' <summary>
    ''' Clears every Report selection flag when the window closes, so selections made for this
    ''' report are not still set the next time the flags are read.
    ''' </summary>
    Private Sub ReportViewer_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Report.BasinModel = False
        Report.RtnPdRecap = False
        Report.HydSummary = False
        Report.HydReports = False
        Report.TcWorkSheets = False
        Report.CustomStorm = False
        Report.PondReport = False
        Report.IDF = False
        Report.Precipitation = False
        Report.PageNos = False
        Report.TableOfContents = False

    End Sub
    Private PageTitle As String()
    ''' <summary>
    ''' Table-of-contents rows, indexed (field, entry): field 1 is the title, field 2 the prefixed
    ''' page label and field 3 a numeric string passed on with the entry; field 0 is never filled.
    ''' </summary>
    Private Contents(,) As String
    ''' <summary>
    ''' Index of the pond hydrograph whose report is currently being built.
    ''' </summary>
    Private PHNo As Integer

    Private Const HeavyCheckMark As Char = "✔"c

    ''' <summary>
    ''' Sizes the window to 80% of the work-area height with a width of height × 8.5 × 1.25 / 11, a
    ''' letter-page ratio widened by 25%. For a 1000-unit-high work area: height 800 and width ≈
    ''' 772.7. The window is centred horizontally and placed at 40% of the spare height, and each
    ''' position is clamped to 5 if it would be negative.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        Dim screenHeight As Double = SystemParameters.WorkArea.Height
        Dim screenWidth As Double = SystemParameters.WorkArea.Width
        Me.Height = screenHeight * 0.8
        Me.Width = Me.Height * 8.5 * 1.25 / 11
        Left = (screenWidth - Me.Width) * 0.5
        Top = (screenHeight - Me.Height) * 0.4
        If Top < 0 Then Top = 5
        If Left < 0 Then Left = 5
    End Sub

    Private Sub ReportViewer_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Dim RI, FI, p, HyNo As Integer
        Dim prevstormcrvcnt As Boolean
        ' FIndex is overwritten by the return-period loop below, so its value on entry is kept
        ' here and restored before the design storm report opened from the IDF window.
        Dim StormFIndex As Integer = FIndex ' the year that the rainfall window chose for its storm print

        Me.Title = "VeldaTix Report Viewer"

        pagecounter = 0

        ' Contents is only dimensioned here. Column 0 is left empty, so each later entry is
        ' appended at GetUpperBound(1) + 1, starting at index 1.
        If Report.PageNos Then
            PageNo = Report.StartPgNo
            ReDim Contents(3, 0)
        End If

        If Report.BasinModel Then
            If Report.TableOfContents Then '  we need to know which items to put on the Table of Contents and what pages -- not the best appraoch

                p = Contents.GetUpperBound(1) + 1
                ReDim Preserve Contents(3, p)
                Contents(1, p) = "Basin Model Schematic"
                ' Records the page the section starts on. For example, with PageNo 7 this gives
                ' Report.Prefix & "7".
                Contents(2, p) = Report.Prefix & Format(PageNo, "##0")
                Contents(3, p) = "1.5"
            End If
            BuildBasinModel()
        End If

        If Report.RtnPdRecap Then
            If Report.TableOfContents Then '  we need to know which items to put on the Table of Contents and what pages -- not the best appraoch

                p = Contents.GetUpperBound(1) + 1
                ReDim Preserve Contents(3, p)
                Contents(1, p) = "Hydrograph by Return Period"
                Contents(2, p) = Report.Prefix & Format(PageNo, "##0")
                Contents(3, p) = "1.5"
            End If
            BuildRtnPdRecap()
        End If

        FI = 0
        prevstormcrvcnt = False

        ' Loops over every return-period index and builds sections only for those ticked in
        ' Report.Frequencies. FIndex is set to the current index before any builder runs.
        For RI = 1 To Idf

            If Report.Frequencies(RI) Then
                FIndex = RI
                '  We update the arrays here to know which pages to use to create the Table of Contents
                If Report.TableOfContents Then
                    p = Contents.GetUpperBound(1) + 1
                    ReDim Preserve Contents(3, p)
                    Contents(1, p) = GetReturnPeriod(RI) & " - Year"
                    ' Unlike the other entries, the return-period heading is recorded with the
                    ' next page number, PageNo + 1.
                    Contents(2, p) = Report.Prefix & Format(PageNo + 1, "##0")
                    Contents(3, p) = "1"
                End If
                If Report.HydSummary Then
                    If Report.TableOfContents Then
                        p = Contents.GetUpperBound(1) + 1
                        ReDim Preserve Contents(3, p)
                        Contents(1, p) = "Hydrograph Summary"
                        Contents(2, p) = Report.Prefix & Format(PageNo, "##0")
                        Contents(3, p) = "2"
                    End If

                    BuildRepSummary()
                End If

                If Report.HydReports Then
                    If Report.TableOfContents Then
                        p = Contents.GetUpperBound(1) + 1
                        ReDim Preserve Contents(3, p)
                        Contents(1, p) = "Hydrograph Reports"
                        Contents(2, p) = Report.Prefix & Format(PageNo, "##0")
                        Contents(3, p) = "0.5"
                    End If
                    For HyNo = Report.HydRepStartHyd To Report.HydRepEndHyd
                        ' Hydrograph slots with an empty type are skipped entirely: they get no
                        ' contents entry and no report.
                        If HydType(HyNo) <> "" Then
                            If Report.TableOfContents Then
                                p = Contents.GetUpperBound(1) + 1
                                ReDim Preserve Contents(3, p)
                                Dim hyName As String = HydName(HyNo)
                                ' A positive HydNamePrefix code puts its prefix text in front of
                                ' the hydrograph name in the contents entry.
                                If HydNamePrefix(HyNo) > 0 Then
                                    hyName = GetHydNamePrefix(HydNamePrefix(HyNo)) & " " & hyName
                                End If

                                Contents(1, p) = "Hydrograph No. " & Format(HyNo, "0") & ", " & HydType(HyNo) & ", " & hyName
                                Contents(2, p) = Report.Prefix & Format(PageNo, "##0")
                                Contents(3, p) = "3"
                            End If

                            BuildHydReport(HyNo)

                            Select Case HydType(HyNo)
                                Case "NRCS Runoff", "Rational", "Mod Rational", "Malcom"
                                    ' prevstormcrvcnt is set to True only after the first selected
                                    ' return period finishes its hydrograph reports. TR55
                                    ' worksheets and pond reports are therefore produced for the
                                    ' first selected return period only, while hydrograph reports
                                    ' repeat for every period.
                                    If TcMethod(HyNo) = "TR55" And Report.TcWorkSheets And prevstormcrvcnt = False Then
                                        If Report.TableOfContents Then '  we need to know which items to put on the Table of Contents and what pages -- not the best approach
                                            p = Contents.GetUpperBound(1) + 1
                                            ReDim Preserve Contents(3, p)
                                            Contents(1, p) = "Tc by TR55 Worksheet"
                                            Contents(2, p) = Report.Prefix & Format(PageNo, "##0")
                                            Contents(3, p) = "4"
                                        End If
                                        BuildTR55Work(HyNo)
                                    End If
                                Case "Pond Route"
                                    If Report.PondReport And prevstormcrvcnt = False Then
                                        PHNo = HyNo ' index to the current pond hydrograph for when the Pond Report is selected from the WindowHydrograph form
                                        If Report.TableOfContents Then
                                            p = Contents.GetUpperBound(1) + 1
                                            ReDim Preserve Contents(3, p)
                                            Contents(1, p) = "Detention Pond Reports - " & Rv(Rn(HyNo))
                                            Contents(2, p) = Report.Prefix & Format(PageNo, "##0")
                                            Contents(3, p) = "4"
                                        End If

                                        BuildPondReport(Rn(HyNo))
                                        ' Pond Report for connected storage
                                        If PondConnect(HyNo) Then
                                            If Report.TableOfContents Then
                                                p = Contents.GetUpperBound(1) + 1
                                                ReDim Preserve Contents(3, p)
                                                Contents(1, p) = "Interconnected Pond Reports - " & Rv(LowerRn(HyNo))
                                                Contents(2, p) = Report.Prefix & Format(PageNo, "##0")
                                                Contents(3, p) = "4"
                                            End If
                                            BuildPondReport(LowerRn(HyNo))
                                        End If
                                    End If
                            End Select
                        End If
                    Next

                    ' Lives inside the hydrograph-reports branch, so a design storm report is
                    ' added for every selected return period, but only when hydrograph reports are
                    ' also selected.
                    If Report.CustomStorm Then
                        If Report.TableOfContents Then
                            p = Contents.GetUpperBound(1) + 1
                            ReDim Preserve Contents(3, p)
                            Contents(1, p) = "Design Storm Report - " & GetReportStormName(StormIndex)
                            Contents(2, p) = Report.Prefix & Format(PageNo, "##0")
                            Contents(3, p) = "4"
                        End If
                        BuildCustomStormReport()
                    End If
                    prevstormcrvcnt = True

                End If ' Hydrograph Reports
            End If ' frequency

        Next ' Return Period

        ' single pond report

        If MyOrigin = "PondWindow" And Report.PondReport Then
            ' These single reports depend on which window opened the viewer, and they are built
            ' after the return-period loop has finished.
            BuildPondReport(Rno)
        End If

        If MyOrigin = "WindowIDF" And Report.CustomStorm Then
            FIndex = StormFIndex
            BuildCustomStormReport()
        End If

        If Report.IDF Then
            If Report.TableOfContents Then
                p = Contents.GetUpperBound(1) + 1
                ReDim Preserve Contents(3, p)
                Contents(1, p) = "IDF Report"
                Contents(2, p) = Report.Prefix & Format(PageNo, "##0")
                Contents(3, p) = "1.5"
            End If
            BuildIDFReport()
        End If
        If Report.Precipitation Then
            If Report.TableOfContents Then
                p = Contents.GetUpperBound(1) + 1
                ReDim Preserve Contents(3, p)
                Contents(1, p) = "Precipitation Report"
                Contents(2, p) = Report.Prefix & Format(PageNo, "##0")
                Contents(3, p) = "1.5"
            End If
            BuildPrecipReport()
        End If

        ' The table of contents is built last, once every section has registered its page label in
        ' Contents.
        If Report.TableOfContents Then '  we need to know which items to put on the Table of Contents and what pages -- not the best appraoch
            BuildTableofContents()
        End If

        ' Page assembly has to finish before the document is handed to the viewer.
        AssemblePages()

        documentViewer1.Document = MyReport

    End Sub

    ''' <summary>
    ''' Plots one intensity-versus-time line per return period, using 61 samples at minutes 0
    ''' through 60. The loop runs from the highest index down to 1, which sets the order in which
    ''' series are added.
    ''' </summary>
    Public Sub PlotIDF()

        ' Reset clears earlier series so repeated calls don't stack curves. BeginUpdate/EndUpdate
        ' group all the changes into a single redraw.
        chart.Reset(True)
        chart.BeginUpdate()

        Dim minute As Single
        Dim maxTime As Integer = 60

        For X = Idf To 1 Step -1
            Dim intensities(maxTime) As Single
            Dim times(maxTime) As Single
            Dim maxIntensity As Single = 0

            For minute = 0 To maxTime
                times(CInt(minute)) = minute
                intensities(CInt(minute)) = Intensity(X, CInt(minute))
                If intensities(CInt(minute)) > maxIntensity Then maxIntensity = intensities(CInt(minute))
            Next

            ' A return period whose sampled intensities never rise above zero gets no series, so
            ' the chart has no curve or legend label for it.
            If maxIntensity > 0 Then
                ' Declared As Object, so the property assignments below are resolved at run time
                ' through late binding.
                Dim series As Object = New XYDataSeries()
                series.XValuesSource = times
                series.ValuesSource = intensities
                series.Label = GetReturnPeriod(X) & "yr"
                series.ConnectionStrokeThickness = 3
                series.ConnectionStroke = IDFColors(X)
                series.ConnectionFill = Brushes.Transparent
                chart.Data.Children.Add(series)
            End If
        Next

        chart.View.AxisX.MinorUnit = 1
        ' With maxTime = 60, major ticks fall every 5 minutes and minor ticks every minute.
        chart.View.AxisX.MajorUnit = maxTime / 12
        chart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        chart.View.AxisX.MinorGridStrokeThickness = 0.5
        chart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        chart.View.AxisX.MajorGridStrokeDashes = Nothing
        chart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        chart.View.AxisY.MajorGridStrokeDashes = Nothing
        chart.View.AxisX.MajorTickHeight = 6
        chart.View.AxisX.MinorTickHeight = 4
        chart.View.AxisY.MajorTickHeight = 6
        chart.View.AxisY.MinorTickHeight = 4
        chart.View.AxisX.Title = "Time (min)"
        chart.View.AxisY.Title = "Intensity (" & UnitIn & "/hr)"
        LineAreaOptions.SetOptimizationRadius(chart, 1)
        ' A NaN log base keeps the intensity axis linear.
        chart.View.AxisY.LogBase = Double.NaN
        chart.ChartType = ChartType.Line
        legend.VerticalAlignment = VerticalAlignment.Top

        chart.EndUpdate()

    End Sub

End Class
