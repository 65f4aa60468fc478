' Sizes the window to the screen's work area and places it there. On load, it checks each shared
' Report flag and runs the matching builder, then shows MyReport in documentViewer1. On closing,
' it clears only the IDF, Channel and Weir flags; the other flags stay as they were.
Imports System.ComponentModel, System.Windows.Markup, System.IO, System.Windows, System.Windows.Documents, System.Windows.Media
Imports C1.WPF.C1Chart, System.Windows.Media.Imaging
Imports System.Windows.Shapes, C1.WPF, System.Windows.Controls

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated>
Partial Public Class ReportViewerWindow
    Inherits System.Windows.Window

    Dim chart As New C1Chart
    Dim legend As New C1ChartLegend
    Dim HydroChart As New C1Chart
    Dim HydroLegend As New C1ChartLegend
    Dim MyReport As New FixedDocument
    Dim MarginL As Integer = 48, MarginR As Integer = 48, MarginT As Integer = 48, MarginB As Integer = 48
    Dim _gridSpacing As Single = 24
    Dim gridLines As New System.Windows.Shapes.Path
    Dim _coefficientLabels(3) As String
    Dim TimeUnits As Integer = 0

    Dim PageNo As Integer
    Dim PageTitle() As String
    Const HeavyCheckMark As Char = ChrW(&H2714) '✔ 

    Friend WithEvents ReportViewer As ReportViewerWindow
    Friend WithEvents documentViewer1 As System.Windows.Controls.DocumentViewer

    Private _contentLoaded As Boolean

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Dim ParentHeight As Double = System.Windows.SystemParameters.WorkArea.Height
        Dim ParentWidth As Double = System.Windows.SystemParameters.WorkArea.Width

        ' Height is 80% of the work area. Width keeps the 8.5:11 letter-page ratio, widened by
        ' 25%: a 1000-high work area gives Height 800 and Width 800*8.5*1.25/11 ≈ 772.7.
        Me.Height = ParentHeight * 0.8
        Me.Width = Me.Height * 8.5 * 1.25 / 11
        Left = (ParentWidth - Me.Width) * 0.5
        ' Vertical spare space is split 40/60, so the window sits a little above centre.
        Top = (ParentHeight - Me.Height) * 0.4
        ' A negative offset means the window is larger than the work area in that direction, so it
        ' is pinned 5 units from the edge.
        If Top < 0 Then Top = 5
        If Left < 0 Then Left = 5

    End Sub
    Private Sub ReportViewer_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Report.IDF = False
        Report.Channel = False
        Report.Weir = False
    End Sub

    Private Sub ReportViewer_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        Title = "Studio Express Report Viewer"

        ' Each flag is tested on its own, so one load can build several sections.
        If Report.Channel Then BuildChannelReport()
        If Report.IDF Then BuildIDFReport()
        If Report.Weir Then BuildWeirReport()
        If Report.Orifice Then BuildOrificeReport()
        If Report.Inlet Then BuildInletReport()
        If Report.Precipitation Then BuildPrecipReport()
        If Report.Hydrology Then
            ' The hydrology section is built only when HydType for HyNo is above zero. The TR55
            ' work is added only when TcMethod for HyNo is 1.
            If HydType(HyNo) > 0 Then
                BuildHydReport(HyNo)
                If TcMethod(HyNo) = 1 Then BuildTR55Work(HyNo)
            End If
        End If
        If Report.Groundwater Then BuildGwReport()

        ' This is assigned after every selected builder has run.
        documentViewer1.Document = MyReport

    End Sub

End Class
