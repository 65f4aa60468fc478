' Drives the hydrograph window's chart and results grid: it shows or hides the chart's X-axis
' scrollbar, reacts to the return-period checkboxes, and fills ChartGrid with modified rational
' trial results. Each checkbox handler stores a 1-based IdfIndex and then calls PlotHyd.
' SetupModRatTable rebuilds the grid's columns and two header rows, then adds one row per trial.
' Its data comes from the ModRat arrays, indexed by the shared HNo and IdfIndex, and its unit
' labels come from UnitIn, UnitQ and UnitVol.
Imports System.Windows
Imports C1.WPF.FlexGrid
Imports C1.WPF

Partial Public Class MainWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' The scrollbar is collapsed when the X-axis Scale is 1 or more and shown for smaller values;
    ''' for example, a Scale of 0.5 makes it visible.
    ''' </summary>
    Private Sub UpdateScrollbars()
        Dim scale As Double = HydroChart.View.AxisX.Scale

        Dim scrollBar As C1.WPF.C1Chart.AxisScrollBar = HydroChart.View.AxisX.ScrollBar
        If scale >= 1 Then
            scrollBar.Visibility = Visibility.Collapsed
        Else
            scrollBar.Visibility = Visibility.Visible
        End If
    End Sub


    ''' <summary>
    ''' The checkboxes map in order to IdfIndex 1 through 8; for example, Year025Ch gives 6 and
    ''' Year100Ch gives 8.
    ''' </summary>
    Private Sub Year001Ch_Checked(sender As Object, e As RoutedEventArgs) Handles Year001Ch.Checked
        IdfIndex = 1
        PlotHyd()
    End Sub

    Private Sub Year002Ch_Checked(sender As Object, e As RoutedEventArgs) Handles Year002Ch.Checked
        IdfIndex = 2
        ' IdfIndex is still set before the window has loaded, but the replot waits until IsLoaded
        ' is true.
        If Me.IsLoaded = False Then Exit Sub
        PlotHyd()
    End Sub
    Private Sub Year003Ch_Checked(sender As Object, e As RoutedEventArgs) Handles Year003Ch.Checked
        IdfIndex = 3
        PlotHyd()
    End Sub
    Private Sub Year005Ch_Checked(sender As Object, e As RoutedEventArgs) Handles Year005Ch.Checked
        IdfIndex = 4
        PlotHyd()
    End Sub
    Private Sub Year010Ch_Checked(sender As Object, e As RoutedEventArgs) Handles Year010Ch.Checked
        IdfIndex = 5
        PlotHyd()
    End Sub
    Private Sub Year025Ch_Checked(sender As Object, e As RoutedEventArgs) Handles Year025Ch.Checked
        IdfIndex = 6
        PlotHyd()
    End Sub
    Private Sub Year050Ch_Checked(sender As Object, e As RoutedEventArgs) Handles Year050Ch.Checked
        IdfIndex = 7
        PlotHyd()
    End Sub
    Private Sub Year100Ch_Checked(sender As Object, e As RoutedEventArgs) Handles Year100Ch.Checked
        IdfIndex = 8
        PlotHyd()
    End Sub


    ''' <summary>
    ''' tunits converts durations: the stored factor is multiplied by Tc(HNo) and divided by tunits,
    ''' so a factor of 1.50 with Tc 20 shows 30.00 when tunits is 1, labelled "(min)", and 0.50 when
    ''' tunits is 60, labelled "(hrs)".
    ''' </summary>
    Public Sub SetupModRatTable(tunits As Integer)
        Dim k As Integer

        ChartGrid.Visibility = Windows.Visibility.Visible
        ' Headers and columns are cleared first so that repeated calls rebuild the layout rather
        ' than adding to it.
        ChartGrid.RowHeaders.Rows.Clear()
        ChartGrid.ColumnHeaders.Columns.Clear()
        ChartGrid.ColumnHeaders.Rows.Clear()

        ' Header row 0 holds the column names and row 1 holds the units.
        ChartGrid.ColumnHeaders.Rows.Add(New C1.WPF.FlexGrid.Row)
        ChartGrid.ColumnHeaders.Rows.Add(New C1.WPF.FlexGrid.Row)
        ChartGrid.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        ChartGrid.ColumnHeaders.Rows(0).FontFamily = New System.Windows.Media.FontFamily("Arial Bold")

        ChartGrid.Marquee.StrokeThickness = 1
        For X = 1 To 8
            ChartGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next X
        ' The ninth column, at index 8, has no header and holds the remark text written in the
        ' trial loop.
        ChartGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        With ChartGrid
            .ColumnHeaders.Rows(0).Height = "22"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "Trial"
            .ColumnHeaders(0, 1) = "SDF"
            .ColumnHeaders(0, 2) = "Storm Dur"
            .ColumnHeaders(0, 3) = "Intensity"
            .ColumnHeaders(0, 4) = "Qpeak"
            .ColumnHeaders(0, 5) = "Volume"
            .ColumnHeaders(0, 6) = "Qtarget"
            .ColumnHeaders(0, 7) = "Req. Stor"
            .ColumnHeaders.Rows(1).Height = "22"
            .ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(1, 0) = ""
            .ColumnHeaders(1, 1) = ""
            If tunits = 1 Then
                .ColumnHeaders(1, 2) = "(min)"
            Else
                .ColumnHeaders(1, 2) = "(hrs)"
            End If
            .ColumnHeaders(1, 3) = "(" & UnitIn & "/hr)"
            .ColumnHeaders(1, 4) = "(" & UnitQ & ")"
            .ColumnHeaders(1, 5) = "(" & UnitVol & ")"
            .ColumnHeaders(1, 6) = "(" & UnitQ & ")"
            .ColumnHeaders(1, 7) = "(" & UnitVol & ")"
            ' Every column first gets a width of 75 and centred alignment; then the Volume and
            ' Req. Stor columns are widened to 100 and the remark column is left-aligned.
            Dim lastcolIndex As Integer = ChartGrid.Columns.Count - 1
            For X = 0 To lastcolIndex
                .Columns(X).Width = New GridLength(75)
                .Columns(X).HorizontalAlignment = HorizontalAlignment.Center
            Next
            .Columns(5).Width = New GridLength(100)
            .Columns(7).Width = New GridLength(100)
            .Columns(8).HorizontalAlignment = HorizontalAlignment.Left
        End With
        ChartGrid.Columns(ChartGrid.Columns.Count - 1).MinWidth = 10
        ' A star width lets the remark column take up whatever space is left, while never
        ' shrinking below 10.
        ChartGrid.Columns(ChartGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
        ' With zero or fewer trials the grid keeps its headers but shows no rows.
        If ModRatPts(HNo, IdfIndex) <= 0 Then
            ChartGrid.Rows.Clear()
            Exit Sub
        End If
        ChartGrid.Rows.Clear()
        For X = 1 To ModRatPts(HNo, IdfIndex)
            ChartGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next X
        For X = 1 To ModRatPts(HNo, IdfIndex)
            ' Trial arrays are indexed from 1 while grid rows start at 0, so trial X goes in row
            ' X-1.
            k = X - 1
            ChartGrid(k, 0) = X.ToString
            ChartGrid(k, 1) = Format(ModRatStmDur(HNo, IdfIndex, X), "0.00")
            ChartGrid(k, 2) = Format(ModRatStmDur(HNo, IdfIndex, X) * Tc(HNo) / tunits, UnitFormat)
            ChartGrid(k, 3) = Format(ModRatIntens(HNo, IdfIndex, X), UnitFormat)
            ChartGrid(k, 4) = Format(ModRatQp(HNo, IdfIndex, X), UnitFormat)
            ' FormatVol picks the format string from the value itself, so volumes of different
            ' sizes can show different precision.
            ChartGrid(k, 5) = Format(ModRatVol(HNo, IdfIndex, X), FormatVol(ModRatVol(HNo, IdfIndex, X)))
            ' Qtarget depends only on the hydrograph and return period, so every row repeats the
            ' same value.
            ChartGrid(k, 6) = Format(MRQT(HNo, IdfIndex), UnitFormat)
            ChartGrid(k, 7) = Format(ModRatReqStor(HNo, IdfIndex, X), FormatVol(ModRatReqStor(HNo, IdfIndex, X)))
            ' A remark appears only on a trial whose storm duration factor equals MRSDF exactly.
            ' That trial gets a warning if its Qpeak is below Qtarget, and otherwise it is marked
            ' as the maximum required storage.
            If ModRatStmDur(HNo, IdfIndex, X) = MRSDF(HNo, IdfIndex) Then
                If ModRatQp(HNo, IdfIndex, X) < MRQT(HNo, IdfIndex) Then
                    ChartGrid(k, 8) = "<< WARNING: Could not provide complete solution. Qpeak < Qtarget"
                Else
                    ChartGrid(k, 8) = "<< Max Required Storage"
                End If

            End If
        Next X
        ' The grid is made read-only after it is filled, so users can view the results but not
        ' edit them.
        ChartGrid.IsReadOnly = True
    End Sub
End Class
