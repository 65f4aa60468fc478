' Sets up the report viewer window and fills it with printable reports, plus an intensity-duration
' chart. The constructor sizes and centres the window from the screen work area. On loading, the
' handler reads the shared Report flags to pick the paper-size and orientation buttons. It then
' calls the builder for each report that is switched on and finally hands the fixed document
' MyReport to documentViewer1. Closing the window clears the report flags. PlotIDF rebuilds the
' chart with one series per return-period curve.
#Region "Imports Statements"


Imports System.Windows
Imports System.ComponentModel
Imports C1.WPF.C1Chart
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Documents
Imports C1.WPF.FlexGrid

#End Region

Partial Public Class CompositeReportWindow
    Inherits System.Windows.Window


#Region "Objects"

    ''' <summary>
    ''' Chart and legend used by PlotIDF, which only sets the legend's vertical alignment.
    ''' </summary>
    Dim chart As New C1Chart
    Private legend As New C1ChartLegend

#End Region

#Region "Variables"

    ''' <summary>
    ''' Fixed document given to documentViewer1 once every selected report builder has run during
    ''' loading.
    ''' </summary>
    Private MyReport As New FixedDocument
    Private MarginL As Integer = 48
    Private MarginR As Integer = 48
    Private MarginT As Integer = 48
    Private MarginB As Integer = 48
    ''' <summary>
    ''' Half of the 48-unit margin, which is 24.
    ''' </summary>
    Private _gridScale As Single = 48 / 2
    Private gridLines As New Path
    Dim _coefficientLabels(3) As String
    Private XCord() As Double
    Private YCord() As Double
    Private xMax2, xMin2, yMax2, yMin2 As Double
    Private BeginY As Single
    Private BeginX As Integer
    Private EndY As Single
    Private YTicks As Integer
    Private ScaleY As Single
    Private ScaleX As Integer
    Dim ProfFontScale As Integer = 0
    ''' <summary>
    ''' Copied from LineHGLOn when the window instance is created, so later changes to LineHGLOn are
    ''' not seen here.
    ''' </summary>
    Dim ProfHGLOn As Boolean = LineHGLOn
    Private LeaderLabX() As Single
    Private LeaderLabY() As Single
    Private Canvas2 As New System.Windows.Controls.Canvas()
    Private PageTitle() As String
    ''' <summary>
    ''' Unicode heavy check mark character.
    ''' </summary>
    Const HeavyCheckMark As Char = ChrW(&H2714)

#End Region

#Region "Startup"

    ''' <summary>
    ''' Clears these report flags so that opening a viewer later does not rebuild the same reports.
    ''' </summary>
    Private Sub ReportViewer_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing

        ' Clear Report Layers to Prevent Accidental Reprint

        Report.TcWorkSheets = False
        Report.IDF = False
        Report.SurfaceView = False
        Report.Standard = False
        Report.ProfileView = False
        Report.PlanView = False
        Report.Inlet = False
        Report.HGL = False
        Report.Lines = False
        Report.AASHTO = False

    End Sub

    Private Sub ReportViewer_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Title = "Stormwater Studio Report Viewer"

        BtnPortrait.Visibility = Visibility.Collapsed
        BtnLandscape.Visibility = Visibility.Collapsed

        ' Tabloid takes precedence over Legal, and if neither is set Letter is forced on so that a
        ' paper size is always chosen.
        If Report.Tabloid Then
            BtnLetter.IsChecked = False
            BtnLegal.IsChecked = False
            BtnTabloid.IsChecked = True
        ElseIf Report.Legal Then
            BtnLetter.IsChecked = False
            BtnLegal.IsChecked = True
            BtnTabloid.IsChecked = False
        Else
            Report.Letter = True
            BtnLetter.IsChecked = True
            BtnLegal.IsChecked = False
            BtnTabloid.IsChecked = False
        End If

        ' Metric users see the paper names, while others see the dimensions in inches.
        If GoMetric Then
            BtnLetter.Content = "Letter"
            BtnLegal.Content = "Legal"
            BtnTabloid.Content = "Tabloid"
        Else
            BtnLetter.Content = "8.5 x 11"
            BtnLegal.Content = "8.5 x 14"
            BtnTabloid.Content = "11 x 17"
        End If

        ' Hides the paper-size row, which only the plan, profile, lines and custom reports reopen
        ' at a height of 34.
        PaperSize.Height = New GridLength(0)

        ' Set Paper Orientation

        If Report.PlanView Then
            ' Orientation buttons are shown only for the plan view, and the Portrait flag decides
            ' which one is checked.
            BtnPortrait.Visibility = Visibility.Visible
            BtnLandscape.Visibility = Visibility.Visible

            If Report.Portrait Then
                BtnPortrait.IsChecked = True
                BtnLandscape.IsChecked = False
            Else
                BtnPortrait.IsChecked = False
                BtnLandscape.IsChecked = True
            End If
            PaperSize.Height = New GridLength(34)
            BuildPlanView()
        End If

        If Report.ProfileView Then
            PaperSize.Height = New GridLength(34)
            BuildProfile()
        End If

        If Report.Lines Then
            PaperSize.Height = New GridLength(34)
            BuildLinesReport()
        End If

        If Report.SurfaceView Then BuildSurface()

        If Report.Standard Then

            BuildStandardReport()

            Dim ls As Integer = 1
            Dim le As Integer = LastLineNo
            Dim lp As Integer = 1

            If ReverseRep Then
                ls = LastLineNo
                le = 1
                lp = -1

            End If

            Dim lNo As Integer
            If IncludeTR55 Then
                For lNo = ls To le Step lp
                    ' Adds one TR55 worksheet for every line whose Tc method is TR55.
                    If TcMethod(lNo) = "TR55" Then BuildTR55Work(lNo)
                Next
            End If

            If IncludeCompC Then
                For lNo = ls To le Step lp
                    ' In VB, And binds tighter than Or, so this test passes when any of the three
                    ' components has both a positive area and a positive coefficient. Exit For
                    ' then builds the composite C report only once.
                    If CompA(lNo, 1) > 0 And CompRC(lNo, 1) > 0 Or
                        CompA(lNo, 2) > 0 And CompRC(lNo, 2) > 0 Or
                        CompA(lNo, 3) > 0 And CompRC(lNo, 3) > 0 Then
                        BuildCompCRep()
                        Exit For
                    End If
                Next
            End If
        End If

        If Report.HGL Then BuildHGLReport()
        If Report.AASHTO Then BuildAASHTOReport()

        If Report.Inlet Then BuildInletReport()
        If Report.Custom1 Then
            PaperSize.Height = New GridLength(34)
            BuildCustomReport()
        End If

        ' Adds a single TR55 worksheet for the current LineNo when worksheets are requested on
        ' their own.
        If TcMethod(LineNo) = "TR55" And Report.TcWorkSheets Then BuildTR55Work(LineNo)

        If Report.IDF Then BuildIDFReport()

        ' Assigned last, after all builders have run.
        documentViewer1.Document = MyReport

    End Sub

    Public Sub New()
        InitializeComponent()
        ' Set size and location in response to screen size.
        Dim rWorkAreaHeight As Double = SystemParameters.WorkArea.Height
        Dim rWorkAreaWidth As Double = SystemParameters.WorkArea.Width
        ' The window's height is 80% of the work area, and its width follows a page-like ratio.
        ' For example, a 1000-high work area gives a height of 800 and a width of 800*8.5*1.25/11,
        ' about 773. The window is centred horizontally, and 40% of the spare height goes above
        ' it.
        Me.Height = rWorkAreaHeight * 0.8
        Me.Width = Me.Height * 8.5 * 1.25 / 11
        Me.Left = (rWorkAreaWidth - Me.Width) * 0.5
        Me.Top = (rWorkAreaHeight - Me.Height) * 0.4

        ' Keeps the window on screen if the work area is smaller than the computed size.
        If Me.Top < 0 Then Me.Top = 5
        If Me.Left < 0 Then Me.Left = 5

    End Sub

#End Region

#Region "Intensity Plot"

    ''' <summary>
    ''' Clears the chart and adds the curves from CurveCount down to 1. Each curve has 61 samples,
    ''' durations 0 to 60. Array y holds the durations, which are plotted on the X axis, and x holds
    ''' the intensities. Curves whose intensity never rises above 0 are skipped.
    ''' </summary>
    Public Sub PlotIDF()

        chart.Reset(True)
        chart.BeginUpdate()
        Dim i As Single
        Dim durations As Integer = 60

        For CursorX = CurveCount To 1 Step -1
            Dim x(0 To durations) As Single
            Dim y(0 To durations) As Single
            Dim yMax As Single = 0

            For i = 0 To durations
                y(i) = i
                x(i) = Intensity(CursorX, i)
                If x(i) > yMax Then yMax = x(i)

            Next

            If yMax > 0 Then

                Dim s As Object = New XYDataSeries
                s.XValuesSource = y
                s.ValuesSource = x
                s.Label = GetReturnPeriod(CursorX) & "yr"
                s.ConnectionStrokeThickness = 3
                s.ConnectionStroke = IDFColors(CursorX)
                s.ConnectionFill = Brushes.Transparent
                chart.Data.Children.Add(s)

            End If

        Next

        chart.View.AxisX.MinorUnit = 1
        ' Major ticks every 60/12 = 5 minutes, with minor ticks every minute.
        chart.View.AxisX.MajorUnit = durations / 12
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
        ' NaN keeps the Y axis linear instead of logarithmic.
        chart.View.AxisY.LogBase = Double.NaN

        chart.ChartType = ChartType.XYPlot

        legend.VerticalAlignment = VerticalAlignment.Top
        ' Pairs with BeginUpdate at the start so the chart redraws once after all the series and
        ' axis settings are in place.
        chart.EndUpdate()

    End Sub

#End Region

End Class
