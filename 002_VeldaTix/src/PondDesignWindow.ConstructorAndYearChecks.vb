' Sets up the pond design window: brushes and gradient stops for drawing embankments, exfiltration
' and chambers, mouse-drag state, and a constructor that clears required storage and places the
' window. The constructor reads Rno, Idf and QTarget and writes ReqStor before restoring or
' computing the window's position and size. The return-period radio buttons set IdfIndex and
' redraw the estimated storage hydrograph through PlotEstStorHyd. Chart handlers reset the zoom
' and show the stage–discharge scrollbar only when that chart is zoomed in.
Option Explicit On
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Dim EmbankBrush As New LinearGradientBrush
    Dim DarkColorGrnd As New GradientStop
    Dim LightColorGrnd As New GradientStop
    Dim EmbankBrushSec As New LinearGradientBrush
    Dim DarkGreenColor As New GradientStop
    Dim YellowGreenColor As New GradientStop
    Dim ExfilBrush As New LinearGradientBrush
    Dim DarkColorEx1 As New GradientStop
    Dim LightColorEx1 As New GradientStop
    Dim ShowStageTargets As Boolean = False
    Dim HyStor As Single(,)
    Private WithEvents ShapeCombo As New ComboBox()
    Private WithEvents UndergroundDefCombo As New ComboBox()
    Dim TotChStorage(MaxPonds) As Single

    Dim Chvoids As Single = 1 'added 7/21/2019
    Dim ChamberBrush As New LinearGradientBrush
    Dim EndCapBrush As New RadialGradientBrush
    Dim ChDarkColor1 As New GradientStop
    Dim ChLightColor1 As New GradientStop
    Dim ChLightColor2 As New GradientStop
    Dim ChDarkColor2 As New GradientStop
    Dim ECDarkColor As New GradientStop
    Dim ECLightColor As New GradientStop

    Dim BdrColor As New SolidColorBrush
    Dim CapBdrColor As New SolidColorBrush
    Dim SectionFill As New SolidColorBrush
    Dim IsEditingUGLay As Boolean = False

    Dim IIncr As Single = 0.01 'iteration incrementer
    Dim HitPathName As String = ""
    Dim MousePoint As New Point
    Dim Resize As Boolean = False    'is the mouse over a vert or horiz grip point?
    Dim DeeCount As Integer = 0 'mouse click counter
    Dim IsDragging As Boolean = False
    Dim MouseX As Double = 0.0 'mouse X coordinate
    Dim MouseY As Double = 0.0 'mouse Y coordinate
    Dim StartX As Double = 0.0 'original object position along X axis
    Dim StartY As Double = 0.0 'original object position along Y axis
    Dim PlanView As Boolean = False 'added 5/2/2019


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim MonitorHeight As Double = SystemParameters.WorkArea.Height
        Dim MonitorWidth As Double = SystemParameters.WorkArea.Width

        ' An Rno of zero is raised to 1 before it is used as the second index of QTarget and
        ' ReqStor below.
        If Rno = 0 Then Rno = 1
        ' For each entry from 1 to Idf, a zero QTarget resets the matching ReqStor to zero for the
        ' current Rno.
        For X = 1 To Idf
            If QTarget(X, Rno) = 0 Then
                ReqStor(X, Rno) = 0.0#
            End If
        Next X

        Try
            Dim r As Rect = My.Settings.PondWindowPosition
            ' A saved rectangle with a positive width or height restores the position. The saved
            ' size is applied only when SizeToContent is Manual, because otherwise the content
            ' sets the size.
            If r.Width > 0 Or r.Height > 0 Then
                Top = r.Top
                Left = r.Left
                If Me.SizeToContent = Windows.SizeToContent.Manual Then
                    Me.Width = r.Width
                    Me.Height = r.Height
                End If
            Else    'this is the default window size the first time it is opened.
                ' With a work area of 1600 by 1000, Height = 850 and Width = 850 * 1600 * 0.85 /
                ' 1000 = 1156, so both sides are 85% of the screen. Left is then (1600 - 1156) *
                ' 0.5 = 222, and Top is (1000 - 850) * 0.4 = 60, placing the window slightly above
                ' centre.
                Me.Height = MonitorHeight * 0.85
                Me.Width = Me.Height * MonitorWidth * 0.85 / MonitorHeight
                Left = (MonitorWidth - Me.Width) * 0.5
                Top = (MonitorHeight - Me.Height) * 0.4
                If Top < 0 Then Top = 5
                If Left < 0 Then Left = 5
            End If
        Catch ex As Exception
            ' Any exception while reading or applying the saved position falls back to the same
            ' default sizing and placement.
            Me.Height = MonitorHeight * 0.85
            Me.Width = Me.Height * MonitorWidth * 0.85 / MonitorHeight
            Left = (MonitorWidth - Me.Width) * 0.5
            Top = (MonitorHeight - Me.Height) * 0.4
            If Top < 0 Then Top = 5
            If Left < 0 Then Left = 5
        End Try

    End Sub


    ''' <summary>
    ''' A horizontal scale below 1 means the X axis is zoomed in, so the scrollbar is shown only
    ''' then and collapsed at full scale.
    ''' </summary>
    Private Sub UpdateStgDisScrollbars()
        Dim sc As Double = StageVQChart.View.AxisX.Scale
        Dim hsb As AxisScrollBar = StageVQChart.View.AxisX.ScrollBar
        If sc >= 1 Then 'sc < 1 means that the axis is zoomed in
            hsb.Visibility = Visibility.Collapsed
        Else
            hsb.Visibility = Visibility.Visible
        End If
    End Sub


    Private Sub EstStorChart_ActionEnter(sender As Object, e As EventArgs) Handles EstStorChart.ActionEnter
        EstStorChart.Cursor = Cursors.Hand
    End Sub


    ''' <summary>
    ''' Double-clicking sets both axes back to full scale, centred at 0.5. The changes sit between
    ''' BeginUpdate and EndUpdate, so the chart redraws once at the end.
    ''' </summary>
    Private Sub EstStorChart_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles EstStorChart.MouseDoubleClick
        EstStorChart.BeginUpdate()
        EstStorChart.View.AxisX.Scale = 1
        EstStorChart.View.AxisX.Value = 0.5
        EstStorChart.View.AxisY.Scale = 1
        EstStorChart.View.AxisY.Value = 0.5
        UpdateScrollbars()

        EstStorChart.EndUpdate()
    End Sub

    ''' <summary>
    ''' Each return-period button sets IdfIndex to its position in the list, not to the year: 1, 2,
    ''' 3, 5, 10, 25, 50 and 100 years map to 1 through 8.
    ''' </summary>
    Private Sub Year001_Checked(sender As Object, e As RoutedEventArgs) Handles Year001.Checked
        IdfIndex = 1
        PlotEstStorHyd()
    End Sub

    Private Sub Year002_Checked(sender As Object, e As RoutedEventArgs) Handles Year002.Checked
        IdfIndex = 2
        ' This handler plots only after the window has loaded, so checking this button during
        ' loading sets the index without drawing.
        If Me.IsLoaded Then PlotEstStorHyd()
    End Sub

    Private Sub Year003_Checked(sender As Object, e As RoutedEventArgs) Handles Year003.Checked
        IdfIndex = 3
        PlotEstStorHyd()
    End Sub

    Private Sub Year005_Checked(sender As Object, e As RoutedEventArgs) Handles Year005.Checked
        IdfIndex = 4
        PlotEstStorHyd()
    End Sub

    Private Sub Year010_Checked(sender As Object, e As RoutedEventArgs) Handles Year010.Checked
        IdfIndex = 5
        PlotEstStorHyd()
    End Sub

    Private Sub Year025_Checked(sender As Object, e As RoutedEventArgs) Handles Year025.Checked
        IdfIndex = 6
        PlotEstStorHyd()
    End Sub

    Private Sub Year050_Checked(sender As Object, e As RoutedEventArgs) Handles Year050.Checked
        IdfIndex = 7
        PlotEstStorHyd()
    End Sub

    Private Sub Year100_Checked(sender As Object, e As RoutedEventArgs) Handles Year100.Checked
        IdfIndex = 8
        PlotEstStorHyd()
    End Sub


End Class
