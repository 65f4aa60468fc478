Imports System.Math
Imports C1.WPF.C1Chart
Imports C1.WPF
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Ink
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports Microsoft.VisualBasic
Imports C1.WPF.FlexGrid

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Friend WithEvents EDLinesCheck As System.Windows.Controls.CheckBox

    Friend WithEvents OutletsTab As System.Windows.Controls.TabControl

    Private Sub PlotDrainTime()
        Dim linebrush As New SolidColorBrush()
        linebrush.Color = Colors.ForestGreen
        linebrush.Opacity = 0.85
        DTChart.Reset(True)
        DTChart.BeginUpdate()
        Dim SerCounter As Integer = 0
        Dim PtCount As Integer = 0
        For X = 1 To PondPts
            If Ele(X, Rno) > 0 And Acst(X, Rno) > 0 Then
                PtCount = PtCount + 1
            End If
        Next
        ' VB array bounds are upper indexes, so these hold PtCount + 1 points: row 0 plus one
        ' for each counted row.
        Dim YVal(PtCount) As Single
        Dim XVal(PtCount) As Single
        Dim maxdt As Single = 0
        ' Plots rows 0 through PtCount in order, where PtCount is the number of rows
        ' 1..PondPts with positive Ele and Acst.
        For X = 0 To PtCount
            XVal(X) = DrawDnTm(X, Rno)
            YVal(X) = Ele(X, Rno)
            If XVal(X) > maxdt Then maxdt = XVal(X)
        Next
        Dim STser As Object
        STser = New XYDataSeries()
        ' With no positive drain time, STser gets no data, but it is still added to the chart
        ' below.
        If maxdt > 0 Then
            SerCounter = SerCounter + 1
            STser.XValuesSource = XVal
            STser.ValuesSource = YVal
            STser.Label = "Drain Time"
            STser.ConnectionStrokeThickness = 5
            STser.ConnectionStroke = linebrush
        End If
        If EDLinesCheck.IsChecked Then
            For Y = 1 To 2
                If FSpVol(Y, Rno) > 0 Then
                    Dim DTStage As Single = GetFSPStage(FSpVol(Y, Rno), Rno)
                    ' ReDim makes new arrays, so STser keeps the drain-time points already
                    ' assigned to it, and each marker series gets its own arrays.
                    ReDim YVal(2)
                    ReDim XVal(2)
                    ' The three points draw an L: across at the volume's stage to its drain
                    ' time, then down to the pond bottom Ele(0). Example: bottom 100, stage 3,
                    ' drain 24 hrs gives (0,103), (24,103), (24,100).
                    XVal(0) = 0
                    YVal(0) = DTStage + Ele(0, Rno)
                    XVal(1) = GetDrainTime(DTStage, Rno)
                    YVal(1) = YVal(0)
                    XVal(2) = XVal(1)
                    YVal(2) = Ele(0, Rno)
                    ' The arrays are always rebuilt, but a marker is added only when its stage
                    ' is positive.
                    If FSpVol(Y, Rno) > 0 And DTStage > 0 Then
                        Dim Lser As Object
                        Lser = New XYDataSeries
                        Lser.XValuesSource = XVal
                        Lser.ValuesSource = YVal
                        Lser.Label = " " & FSpDescr(Y, Rno) & " = " & Format(FSpVol(Y, Rno), "#,###.#") & " " & UnitVol & " "
                        Lser.label = Lser.label & "@ " & Format(XVal(1), "0.0") & " hrs  "
                        Lser.ConnectionStrokeThickness = 3
                        If Y = 1 Then Lser.ConnectionStroke = HGLColors(6) Else Lser.ConnectionStroke = HGLColors(2)
                        DTChart.Data.Children.Add(Lser)
                    End If
                End If
            Next
        End If
        DTChart.Data.Children.Add(STser)
        DTChart.View.AxisX.AutoMin = False
        DTChart.View.AxisX.Min = 0
        DTChart.View.AxisX.AutoMax = True
        DTChart.Actions.Add(New ZoomAction())
        DTChart.Actions.Add(New TranslateAction())
        Dim AxisPondDT As New Axis
        AxisPondDT.AxisType = AxisType.Y
        AxisPondDT.AxisType = AxisType.Y
        AxisPondDT.IsDependent = True
        ' The right axis shows stage above the bottom. With Ele(0) = 100, the gridline at
        ' elevation 103.5 reads 3.5.
        AxisPondDT.DependentAxisConverter = New AxisConverter(Function(x As Double) x - Ele(0, Rno))
        AxisPondDT.Position = AxisPosition.Far
        AxisPondDT.Title = "Stage (" & UnitFeet & ")"
        DTChart.View.Axes.Add(AxisPondDT)
        DTChart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        DTChart.View.AxisX.MinorGridStrokeThickness = 0.5
        DTChart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        DTChart.View.AxisX.MajorGridStrokeDashes = Nothing
        DTChart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        DTChart.View.AxisY.MajorGridStrokeDashes = Nothing
        DTChart.View.AxisX.MajorTickHeight = 6
        DTChart.View.AxisX.MinorTickHeight = 4
        DTChart.View.AxisY.MajorTickHeight = 6
        DTChart.View.AxisY.MinorTickHeight = 4
        DTChart.View.AxisX.Title = "Drain Time (Hrs)"
        DTChart.View.AxisY.Title = "Elev (" & UnitFeet & ")"
        LineAreaOptions.SetOptimizationRadius(DTChart, 1)
        DTChartLegend.Visibility = Windows.Visibility.Visible
        If Rv(Rno) = "" Then
            DTChart.Visibility = Windows.Visibility.Hidden
        Else
            DTChart.Visibility = Windows.Visibility.Visible
        End If
        DTChartTitle.Text = Rv(Rno) & " - Drain Time"
        DTChartTitle.Visibility = Windows.Visibility.Visible
        DTChart.ChartType = C1.WPF.C1Chart.ChartType.XYPlot
        DTChart.EndUpdate()
    End Sub
    Private Sub DTChart_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles DTChart.MouseDoubleClick
        DTChart.BeginUpdate()
        ' Scale 1 shows the full axis range, and Value 0.5 centres it, which undoes any zoom
        ' or pan.
        DTChart.View.AxisX.Scale = 1
        DTChart.View.AxisX.Value = 0.5
        DTChart.View.AxisY.Scale = 1
        DTChart.View.AxisY.Value = 0.5
        UpdateDTScrollbars()
        DTChart.EndUpdate()
    End Sub

    Private Sub UpdateDTScrollbars()
        Dim Zm As Double = DTChart.View.AxisX.Scale
        Dim BarX As C1.WPF.C1Chart.AxisScrollBar = CType(DTChart.View.AxisX.ScrollBar, C1.WPF.C1Chart.AxisScrollBar)
        ' The scrollbar is shown only while zoomed in, that is, when Scale is below 1.
        If Zm >= 1 Then
            BarX.Visibility = Windows.Visibility.Collapsed
        Else
            BarX.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    Private Sub DTChart_ActionEnter(sender As Object, e As EventArgs) Handles DTChart.ActionEnter
        DTChart.Cursor = Cursors.Hand
    End Sub
    Private Sub DTChart_ActionLeave(sender As Object, e As EventArgs) Handles DTChart.ActionLeave
        DTChart.Cursor = Cursors.Arrow
        ' Zoom and pan change Scale, so the scrollbar is refreshed when an action ends.
        UpdateDTScrollbars()
    End Sub
    Private Sub EDLinesCheck_Click(sender As Object, e As RoutedEventArgs) Handles EDLinesCheck.Click
        ' Only the drain-time tab (5) and schematic tab (4) show these lines, so other tabs
        ' need no redraw.
        Select Case OutletsTab.SelectedIndex
            Case 5 : PlotDrainTime()
            Case 4 : PlotNewSchematic()
            Case Else
        End Select
    End Sub
    Private Sub cmbUGDef_DropDownClosed(sender As Object, e As EventArgs) Handles UndergroundDefCombo.DropDownClosed
        ' Chamber data is cleared only when the selection differs from the stored mode. Index
        ' 0 sets UGByManuf False and index 1 sets it True, so reselecting the current mode
        ' keeps the data.
        If (UndergroundDefCombo.SelectedIndex = 0 And UGByManuf(Rno)) Or (UndergroundDefCombo.SelectedIndex = 1 And Not UGByManuf(Rno)) Then
            UGInv(Rno) = 0
            UGRise(Rno) = 0
            UGSpan(Rno) = 0
            UGLength(Rno) = 0
            ' Nb and UGVoids reset to non-zero values, unlike the other fields.
            Nb(Rno) = 1
            UGSlope(Rno) = 0
            Header(Rno) = False
            UGEncasement(Rno) = False
            UGEncElev(Rno) = 0
            UGEncWidth(Rno) = 0
            UGEncHt(Rno) = 0
            UGVoids(Rno) = 40
            UGModel(Rno) = 0
            UGSpacing(Rno) = 0
            UGAbove(Rno) = 0
            UGBelow(Rno) = 0
            UGSides(Rno) = 0
            UGEnds(Rno) = 0
            UGChStor(Rno) = 0
        End If
        ' Any other index, such as -1, leaves the mode and images as they are, but the input
        ' is still set up again.
        Select Case UndergroundDefCombo.SelectedIndex
            Case 0
                UGByManuf(Rno) = False
                ChamberImage.Visibility = Windows.Visibility.Visible
                ManufChamberImage.Visibility = Windows.Visibility.Hidden
            Case 1
                UGByManuf(Rno) = True
                ChamberImage.Visibility = Windows.Visibility.Hidden
                ManufChamberImage.Visibility = Windows.Visibility.Visible
        End Select
        SetupPondInput()
    End Sub

End Class
