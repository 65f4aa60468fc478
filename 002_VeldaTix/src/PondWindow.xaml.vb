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

    Friend WithEvents EstStorChartTitle As TextBlock

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim MonitorHeight As Double = SystemParameters.WorkArea.Height
        Dim MonitorWidth As Double = SystemParameters.WorkArea.Width

        ' Rno is used as a 1-based pond index, so 0 falls back to the first pond.
        If Rno = 0 Then Rno = 1
        ' Without a target outflow, the stored storage is zeroed so the title shows no storage for
        ' that return period.
        For X = 1 To Idf
            If QTarget(X, Rno) = 0 Then
                ReqStor(X, Rno) = 0.0#
            End If
        Next X

        Try
            Dim r As Rect = My.Settings.PondWindowPosition
            ' An empty saved rectangle means the window has not been closed before, so the default
            ' size is used.
            If r.Width > 0 Or r.Height > 0 Then
                Top = r.Top
                Left = r.Left
                ' The saved size is applied only when the window is not sized to its content.
                If Me.SizeToContent = Windows.SizeToContent.Manual Then
                    Me.Width = r.Width
                    Me.Height = r.Height
                End If
            Else    'this is the default window size the first time it is opened.
                ' Height is 85% of the work area and width is 0.7225 of the work-area width. For
                ' example, 1920 x 1040 gives 1387 x 884, centered across and placed at 40% of the
                ' spare height.
                Me.Height = MonitorHeight * 0.85
                Me.Width = Me.Height * MonitorWidth * 0.85 / MonitorHeight
                Left = (MonitorWidth - Me.Width) * 0.5
                Top = (MonitorHeight - Me.Height) * 0.4
                If Top < 0 Then Top = 5
                If Left < 0 Then Left = 5
            End If
        Catch ex As Exception
            Me.Height = MonitorHeight * 0.85
            Me.Width = Me.Height * MonitorWidth * 0.85 / MonitorHeight
            Left = (MonitorWidth - Me.Width) * 0.5
            Top = (MonitorHeight - Me.Height) * 0.4
            If Top < 0 Then Top = 5
            If Left < 0 Then Left = 5
        End Try

    End Sub

    Private Sub PondWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' RestoreBounds keeps the normal-state bounds, so closing while maximized or minimized
        ' doesn't store those bounds.
        My.Settings.PondWindowPosition = Me.RestoreBounds
        My.Settings.Save()
    End Sub

    Private Sub UpdateScrollbars()
        Dim sc As Double = EstStorChart.View.AxisX.Scale
        Dim hsb As AxisScrollBar = EstStorChart.View.AxisX.ScrollBar
        If sc >= 1 Then 'sc < 1 means that the axis is zoomed in
            hsb.Visibility = Visibility.Collapsed
        Else
            hsb.Visibility = Visibility.Visible
        End If
    End Sub

    Private Sub UpdateStgDisScrollbars()
        Dim sc As Double = StageVQChart.View.AxisX.Scale
        Dim hsb As AxisScrollBar = StageVQChart.View.AxisX.ScrollBar
        If sc >= 1 Then 'sc < 1 means that the axis is zoomed in
            hsb.Visibility = Visibility.Collapsed
        Else
            hsb.Visibility = Visibility.Visible
        End If
    End Sub

    Sub PlotEstStorHyd()

        Dim X As Integer
        Dim G As Integer
        Dim ThDur As Integer = 0
        Dim VertAx As Single
        Dim HorizAx As Single, MaxQ As Single = 0.0#
        Dim TimeSpan As Integer = 60 * 3
        Dim tSpan As Integer

        Dim NewBrush As New SolidColorBrush()
        NewBrush.Color = CType(ColorConverter.ConvertFromString("#FF4A96C2"), Color)

        ' Clear the previous period's series so they don't stack when another return period is
        ' chosen.
        EstStorChart.Reset(True)
        EstStorChart.BeginUpdate()

        Y = EstStorInflow(Rno)
        ' With no inflow hydrograph chosen or a zero peak, nothing is plotted. MaxQ then stays 0
        ' and the chart is hidden.
        If Y > 0 And Qpk(Y, IdfIndex) > 0 Then
            For G = 1 To Pts
                Select Case HydType(Y)
                    Case "Rational", "Mod Rational", "Manual"
                        ' For these types, Continue For skips the 0.5% test, so the scan ends only
                        ' once the inflow is back to zero after the peak.
                        If G * Dur > Tpk(Y, IdfIndex) And Hyd(G, Y, IdfIndex) = 0 Then Exit For
                        Continue For
                    Case Else : If G * Dur > Tpk(Y, IdfIndex) And Hyd(G, Y, IdfIndex) < (0.005 * Qpk(Y, IdfIndex)) Then Exit For
                End Select
            Next
            ' If no cutoff was found, the loop leaves G at Pts + 1, so G is pulled back inside the
            ' hydrograph.
            If G > Pts Then G = Pts - 1
            If G > ThDur Then ThDur = G
        End If
        ' Dur is in minutes. Longer than 180 minutes switches the time axis to hours, e.g. 50
        ' steps x 5 min = 250 min gives hours.
        If ThDur * Dur > TimeSpan Then
            tSpan = 60
        Else
            tSpan = 1
        End If
        ThDur = 0

        If Y > 0 And Qpk(Y, IdfIndex) > 0 Then

            Dim G1(G), G2(G) As Single

            If G > ThDur Then ThDur = G

            For X = 1 To G
                G2(X) = (X * Dur) / tSpan
                G1(X) = Hyd(X, Y, IdfIndex)
            Next
            If MaxQ < Qpk(Y, IdfIndex) Then MaxQ = Qpk(Y, IdfIndex)
            Dim CXY1 = New XYDataSeries()
            CXY1.XValuesSource = G2
            CXY1.ValuesSource = G1
            CXY1.Label = HydName(Y)
            CXY1.ConnectionStrokeThickness = 4
            CXY1.ConnectionStroke = NewBrush

            Dim G4(G), G5(G) As Single
            HorizAx = 0
            VertAx = 0
            For X = 1 To G
                ' Find the first step after the peak where inflow drops to or below the target.
                ' Use this step or the previous one, whichever is closer to the target, as the end
                ' of storage.
                If (X * Dur) > Tpk(Y, IdfIndex) And Hyd(X, Y, IdfIndex) <= QTarget(IdfIndex, Rno) Then
                    If Math.Abs(Hyd(X, Y, IdfIndex) - QTarget(IdfIndex, Rno)) < Math.Abs(Hyd(X - 1, Y, IdfIndex) - QTarget(IdfIndex, Rno)) Then
                        VertAx = Hyd(X, Y, IdfIndex)
                        HorizAx = (X * Dur) / tSpan
                    Else
                        VertAx = Hyd(X - 1, Y, IdfIndex)
                        HorizAx = ((X - 1) * Dur) / tSpan
                    End If
                    Exit For
                End If
            Next

            For X = 1 To G
                G5(X) = (X * Dur) / tSpan
                ' NaN is used where this and the next value are both zero, so the target line is
                ' drawn only where it is nonzero. A zero just before the first nonzero value is
                ' kept, so the line rises from zero. This reads X + 1, so HyStor needs a row past
                ' G.
                If ((HyStor(X, IdfIndex) = 0 And HyStor(X + 1, IdfIndex) = 0)) Then
                    G4(X) = Single.NaN
                Else
                    G4(X) = HyStor(X, IdfIndex)
                End If
            Next
            Dim CXY = New XYDataSeries()
            CXY.XValuesSource = G5
            CXY.ValuesSource = G4
            CXY.Label = "Target Q"
            CXY.ConnectionStrokeThickness = 3
            CXY.ConnectionStroke = Brushes.Crimson

            Dim HyCXY = New XYDataSeries()
            ' Each step below writes three entries starting at index 1, so N steps need indexes up
            ' to 3N. For example, HorizAx = 2 hrs, tSpan = 60 and Dur = 5 give N = 24 and arrays 0
            ' to 72. Index 0 is never written.
            Dim YVals(CInt(HorizAx * tSpan / Dur * 3)) As Single
            Dim XVals(CInt(HorizAx * tSpan / Dur * 3)) As Single
            Dim kNt As Integer = -2
            HyCXY.XValuesSource = XVals
            HyCXY.ValuesSource = YVals
            HyCXY.ConnectionStrokeThickness = 1
            HyCXY.Label = "Req'd Stor"
            ' HorizAx * tSpan / Dur turns the crossing time back into a step index. If no crossing
            ' was found, HorizAx is 0 and no storage lines are drawn.
            For X = 1 To CInt(HorizAx * tSpan / Dur)
                ' Each triplet is a vertical segment from the storage level up to the inflow at
                ' the same time, then a NaN pair so ShowNaNGap breaks the line before the next
                ' segment.
                kNt += 3
                ' A zero storage value followed by a nonzero one counts as the start of storage,
                ' so the first segment begins at zero.
                If HyStor(X, IdfIndex) < Hyd(X, Y, IdfIndex) And (HyStor(X, IdfIndex) > 0 Or (HyStor(X, IdfIndex) = 0 And HyStor(X + 1, IdfIndex) > 0)) Then
                    YVals(kNt) = HyStor(X, IdfIndex) 'This will draw the line at the estimated storage, unles the estimated storage is larger than the inflow, then it will draw the inflow
                Else
                    YVals(kNt) = Hyd(X, Y, IdfIndex)
                End If
                XVals(kNt) = (X * Dur) / tSpan
                YVals(kNt + 1) = Hyd(X, Y, IdfIndex)
                XVals(kNt + 1) = ((X * Dur) / tSpan)
                YVals(kNt + 2) = Single.NaN
                XVals(kNt + 2) = Single.NaN
            Next

            EstStorChart.Data.Children.Add(CXY1)
            HyCXY.ConnectionStroke = NewBrush
            EstStorChart.Data.Children.Add(HyCXY)
            HyCXY.Display = SeriesDisplay.ShowNaNGap
            EstStorChart.Data.Children.Add(CXY)
            CXY.Display = SeriesDisplay.ShowNaNGap
            If HydType(EstStorTarget(Rno)) = "Rational" Or HydType(EstStorTarget(Rno)) = "Mod Rational" Then
                CXY1.Display = SeriesDisplay.ShowNaNGap
            End If

        End If

        If MaxQ > 0 Then
            EstStorChart.Visibility = Windows.Visibility.Visible
        Else
            EstStorChart.Visibility = Windows.Visibility.Hidden
        End If

        EstStorChart.Actions.Add(New C1.WPF.C1Chart.ZoomAction())
        EstStorChart.Actions.Add(New C1.WPF.C1Chart.TranslateAction())

        ' MinScale = 1 keeps the Y axis at full range, so zooming and panning act only on time.
        EstStorChart.View.AxisY.MinScale = 1
        EstStorChart.View.AxisY.Scale = 1
        EstStorChart.View.AxisY.Value = 0.5
        EstStorChart.View.AxisX.MinScale = 0.001
        ' Use the first factor from 115% up to 200%, in 5% steps, whose whole part exceeds the
        ' peak, e.g. MaxQ = 10 gives a max of 11. For small peaks such as 0.4, no factor qualifies
        ' and the max is left as it was.
        Dim ChartY As Single = 1.15
        Do
            If Fix(MaxQ * ChartY) > MaxQ Then
                EstStorChart.View.AxisY.AutoMax = False
                EstStorChart.View.AxisY.Max = Fix(MaxQ * ChartY)
                Exit Do
            End If
            ChartY += 0.05
        Loop Until ChartY > 2

        EstStorChart.View.AxisX.AutoMin = False
        EstStorChart.View.AxisX.Min = 0
        EstStorChart.View.AxisX.AutoMax = True
        Dim ChartX As Integer = G * Dur
        Select Case ChartX
            Case Is <= TimeSpan
                If tSpan = 1 Then
                    ' Under 30 minutes the chart's own ticks are kept. From 30 minutes up, the max
                    ' is rounded up to the next 10, e.g. 47 becomes 50.
                    If ChartX >= 30 Then
                        EstStorChart.View.AxisX.MinorUnit = 2
                        EstStorChart.View.AxisX.MajorUnit = 10
                        If (Fix(ChartX / 10) * 10) < ChartX Then
                            EstStorChart.View.AxisX.AutoMax = False
                            EstStorChart.View.AxisX.Max = (Fix(ChartX / 10) + 1) * 10
                        End If
                    End If
                Else
                    EstStorChart.View.AxisX.MinorUnit = 0.1
                    EstStorChart.View.AxisX.MajorUnit = 1
                End If
            Case Is <= (3 * 120)   '3 Hrs
                EstStorChart.View.AxisX.MinorUnit = 0.1
                EstStorChart.View.AxisX.MajorUnit = 1
            Case Is <= (6.5 * 120)      '6 and a half Hrs    
                EstStorChart.View.AxisX.MinorUnit = 0.25
                EstStorChart.View.AxisX.MajorUnit = 1
            Case Is <= (13 * 120)       'Up to 13 Hrs
                EstStorChart.View.AxisX.MinorUnit = 0.5
                EstStorChart.View.AxisX.MajorUnit = 1
            Case Else

        End Select

        EstStorChart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        EstStorChart.View.AxisX.MinorGridStrokeThickness = 0.5
        EstStorChart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        EstStorChart.View.AxisX.MajorGridStrokeDashes = Nothing
        EstStorChart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        EstStorChart.View.AxisY.MajorGridStrokeDashes = Nothing

        EstStorChart.View.AxisX.MajorTickHeight = 6
        EstStorChart.View.AxisX.MinorTickHeight = 4
        EstStorChart.View.AxisY.MajorTickHeight = 6
        EstStorChart.View.AxisY.MinorTickHeight = 4

        If tSpan = 1 Then
            EstStorChart.View.AxisX.Title = "Time (min)"
        Else
            EstStorChart.View.AxisX.Title = "Time (hrs)"
        End If
        EstStorChart.View.AxisY.Title = "Q (" & UnitQ & ")"

        LineAreaOptions.SetOptimizationRadius(EstStorChart, 1)

        EstStorChartTitle.Visibility = Windows.Visibility.Visible
        EstStorChartTitle.Text = HydName(Y) & " - " & GetReturnPeriod(IdfIndex) & "-yr, Qp = " & Format(Qpk(Y, IdfIndex), UnitFormat)
        EstStorChartTitle.Text = EstStorChartTitle.Text & " | Est'd Stor = " & Format(ReqStor(IdfIndex, Rno), FormatVol(ReqStor(IdfIndex, Rno))) & " " & UnitVol
        EstStorChart.ChartType = ChartType.LineSymbols

        UpdateScrollbars()
        EstStorChart.EndUpdate()

    End Sub

    Private Sub EstStorChart_ActionEnter(sender As Object, e As EventArgs) Handles EstStorChart.ActionEnter
        EstStorChart.Cursor = Cursors.Hand
    End Sub

    Private Sub EstStorChart_ActionLeave(sender As Object, e As EventArgs) Handles EstStorChart.ActionLeave
        EstStorChart.Cursor = Cursors.Arrow
        UpdateScrollbars()
    End Sub

    ''' <summary>
    ''' Double-click returns both axes to the full, unzoomed view.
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
    ''' IdfIndex 1 to 8 follows the radio buttons in order and selects the return-period column in
    ''' Qpk, QTarget and ReqStor.
    ''' </summary>
    Private Sub Year001_Checked(sender As Object, e As RoutedEventArgs) Handles Year001.Checked
        IdfIndex = 1
        PlotEstStorHyd()
    End Sub

    Private Sub Year002_Checked(sender As Object, e As RoutedEventArgs) Handles Year002.Checked
        IdfIndex = 2
        ' Checked can fire while the XAML is loading, and this guard skips plotting until the
        ' window has loaded.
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

    Private Sub PondWindow_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        If Rno = 0 Then Rno = 1
        LoadEstStorComboBoxes()
        LoadTRInflowHydComboBox()

        Me.Title = "Pond No. " & Rno.ToString
        If Rv(Rno) <> "" Then Me.Title = Me.Title & " : " & Rv(Rno)

    End Sub

End Class
