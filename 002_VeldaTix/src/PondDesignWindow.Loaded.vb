' Prepares the pond design window when it loads, setting up every grid, chart brush and tab before
' the user sees them. Each grid is emptied, given a fixed number of columns and rows, and then
' handed to its own Setup routine, so shape always comes before content. Sizes come from shared
' MainMod values: Idf and ActiveP decide the per-storm rows, Pts and Idf size the HyStor array,
' and Rno picks the pond. MainMod.X is the loop counter for every loop here, so its last value is
' overwritten repeatedly. The final steps restore outlet and step selections from stored state.
Option Explicit On
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Media
Imports Microsoft.Windows.Controls.Ribbon
Partial Public Class PondDesignWindow
    Inherits System.Windows.Window


    Private Sub PondWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The ribbon's first visual child is treated as a Grid, and setting its first row to zero
        ' height collapses that row of the ribbon's layout.
        Dim g As Controls.Grid = DirectCast(VisualTreeHelper.GetChild(RibbonPond, 0), Controls.Grid)
        If Not g Is DBNull.Value Then g.RowDefinitions(0).Height = New GridLength(0)

        ' Metric units get a step ten times finer than imperial (0.001 against 0.01).
        If MainMod.GoMetric Then
            IIncr = 0.001F
        Else
            IIncr = 0.01F
        End If

        ' VB array bounds are upper indexes, so this allocates (Pts+1) by (Idf+1) values and
        ' discards any earlier contents.
        HyStor = New Single(MainMod.Pts, MainMod.Idf) {}

        EDGrid.ItemsSource = Nothing
        EDGrid.RowHeaders.Rows.Clear()
        EDGrid.ColumnHeaders.Columns.Clear()
        EDGrid.Rows.Clear()
        EDGrid.Columns.Clear()
        ' EDGrid is built with one header row, two columns and four rows before SetupEDGrid fills
        ' it.
        EDGrid.ColumnHeaders.Rows.Add(New Row())
        EDGrid.Columns.Add(New Column())
        EDGrid.Columns.Add(New Column())
        EDGrid.Rows.Add(New Row())
        EDGrid.Rows.Add(New Row())
        EDGrid.Rows.Add(New Row())
        EDGrid.Rows.Add(New Row())
        SetupEDGrid()

        EstStorGrid.ItemsSource = Nothing
        EstStorGrid.RowHeaders.Rows.Clear()
        EstStorGrid.ColumnHeaders.Columns.Clear()
        EstStorGrid.Rows.Clear()
        EstStorGrid.Columns.Clear()
        For MainMod.X = 1 To 5
            EstStorGrid.Columns.Add(New Column())
        Next
        ' One row per active entry in ActiveP(1..Idf) plus one extra row. For example, Idf = 6
        ' with three active entries gives four rows.
        For MainMod.X = 1 To MainMod.Idf
            If MainMod.ActiveP(MainMod.X) Then EstStorGrid.Rows.Add(New Row())
        Next
        EstStorGrid.Rows.Add(New Row())
        SetupEstStorTable()
        PlotEstStorHyd()

        StorageWarning.Visibility = Visibility.Hidden
        StorageWarning2.Visibility = Visibility.Hidden
        SetupYearRadButs()

        ' HNo is forced into 1..MaxHyd and Rno to at least 1. The combo is zero-based, so Rno = 3
        ' selects the third item, and it must be reloaded before the index is set.
        If MainMod.HNo = 0 Or MainMod.HNo > MainMod.MaxHyd Then MainMod.HNo = 1
        If MainMod.Rno < 1 Then MainMod.Rno = 1
        ReloadPondCombo()
        PondNocmb.SelectedIndex = MainMod.Rno - 1

        PondGrid.ItemsSource = Nothing
        PondGrid.RowHeaders.Rows.Clear()
        PondGrid.ColumnHeaders.Columns.Clear()
        PondGrid.Rows.Clear()
        PondGrid.Columns.Clear()
        PondGrid.Columns.Add(New Column())

        PondContoursGrid.ItemsSource = Nothing
        PondContoursGrid.RowHeaders.Rows.Clear()
        PondContoursGrid.ColumnHeaders.Columns.Clear()
        PondContoursGrid.Rows.Clear()
        PondContoursGrid.Columns.Clear()
        ' Six columns (0..5) and 21 rows (0..20) are created. Only columns 0 to 4 receive header
        ' text below.
        For MainMod.X = 0 To 5
            PondContoursGrid.Columns.Add(New Column())
        Next
        With PondContoursGrid.RowHeaders
            .Columns(0).Width = New GridLength(25)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        End With
        For MainMod.X = 0 To 5
            PondContoursGrid.Columns(MainMod.X).Width = New GridLength(100)
            PondContoursGrid.Columns(MainMod.X).HorizontalAlignment = HorizontalAlignment.Center
        Next
        PondContoursGrid.Rows.Clear()
        For MainMod.X = 0 To 20
            PondContoursGrid.Rows.Add(New Row())
        Next
        With PondContoursGrid
            .ColumnHeaders.Rows(0).Height = "40"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            For MainMod.X = 0 To 5
                .Columns(MainMod.X).HorizontalAlignment = HorizontalAlignment.Center
                .Columns(MainMod.X).IsReadOnly = False
            Next
            .ColumnHeaders(0, 0) = "Stage" & vbCr & "(" & MainMod.UnitFeet & ")"
            .ColumnHeaders(0, 1) = "Elevation" & vbCr & "(" & MainMod.UnitFeet & ")"
            .ColumnHeaders(0, 2) = "Contour Area" & vbCr & "(" & MainMod.UnitArea & ")"
            .ColumnHeaders(0, 3) = "Incr Stor" & vbCr & "(" & MainMod.UnitVol & ")"
            .ColumnHeaders(0, 4) = "Total Stor" & vbCr & "(" & MainMod.UnitVol & ")"
            ' Row headers number the rows from 0, matching the stage table index.
            For MainMod.X = 0 To PondContoursGrid.Rows.Count - 1
                .RowHeaders(MainMod.X, 0) = Format(MainMod.X, "#0")
                .Rows(MainMod.X).Height = "25"
            Next
        End With

        ButScalePondDn.Visibility = Visibility.Hidden
        ButScalePondUp.Visibility = Visibility.Hidden

        If MainMod.Rno > 0 Then
            ' Raises CurrentTopOfPond for the current pond to the highest of Ele(0..PondPts) and
            ' never lowers it. A stored top of 100 with a peak elevation of 102.5 becomes 102.5.
            ' If every elevation is under 100, the top stays 100.
            For MainMod.X = 0 To MainMod.PondPts
                If MainMod.Ele(MainMod.X, MainMod.Rno) > MainMod.CurrentTopOfPond(MainMod.Rno) Then MainMod.CurrentTopOfPond(MainMod.Rno) = MainMod.Ele(MainMod.X, MainMod.Rno)
            Next
        End If
        SetupPondTab()

        OutletsInputGrid.ItemsSource = Nothing
        OutletsInputGrid.RowHeaders.Rows.Clear()
        OutletsInputGrid.ColumnHeaders.Columns.Clear()
        OutletsInputGrid.Rows.Clear()
        OutletsInputGrid.Columns.Clear()
        OutletsInputGrid.Columns.Add(New Column())

        ' Each output grid gets a header row. The two plot grids get a teal selection marquee two
        ' units thick.
        OutletsOutputGrid.ColumnHeaders.Rows.Add(New Row())
        StructurePlotGrid.ColumnHeaders.Rows.Add(New Row())
        StructurePlotGrid.Marquee.Stroke = New SolidColorBrush(Color.FromRgb(32, 170, 190))
        StructurePlotGrid.Marquee.StrokeThickness = 2
        PlanProfGrid.ColumnHeaders.Rows.Add(New Row())
        PlanProfGrid.Marquee.Stroke = New SolidColorBrush(Color.FromRgb(32, 170, 190))
        PlanProfGrid.Marquee.StrokeThickness = 2
        SetupOutletsOutputGrid()

        TrialRoutGrid.ItemsSource = Nothing
        TrialRoutGrid.RowHeaders.Rows.Clear()
        TrialRoutGrid.ColumnHeaders.Columns.Clear()
        TrialRoutGrid.Rows.Clear()
        TrialRoutGrid.Columns.Clear()
        For MainMod.X = 1 To 4
            TrialRoutGrid.Columns.Add(New Column())
        Next
        ' One row per active entry, with no extra row as EstStorGrid has.
        For MainMod.X = 1 To MainMod.Idf
            If MainMod.ActiveP(MainMod.X) Then TrialRoutGrid.Rows.Add(New Row())
        Next

        ' All outlet toggles start unchecked, so FindFirstExistingOutlet and HighlightOutletsButs
        ' work from a clear state.
        OutletsCulvBut.IsChecked = False
        OutletsRiserBut.IsChecked = False
        OutletsExfilBut.IsChecked = False
        OutletsPerfBut.IsChecked = False
        OutletsUserBut.IsChecked = False
        LabelOrificeWeirDropDowns()
        FindFirstExistingOutlet()
        HighlightOutletsButs()
        FlowPathCheck.IsChecked = MainMod.FlowPathAnimation
        SetupOutletsInput()

        ' These options are hidden, FlowPathCheck included, even though it was just given its
        ' stored value.
        AllStrucCheck.Visibility = Visibility.Collapsed
        TotalQCheck.Visibility = Visibility.Collapsed
        FlowPathCheck.Visibility = Visibility.Collapsed
        StructHGCheck.Visibility = Visibility.Collapsed
        EDLinesCheck.Visibility = Visibility.Collapsed
        TargetQCheck.Visibility = Visibility.Collapsed
        ShowVolCheck.Visibility = Visibility.Collapsed
        ShowPostHyd.Visibility = Visibility.Collapsed

        DarkColorEx1.Color = Colors.LightSkyBlue
        DarkColorEx1.Offset = 0
        LightColorEx1.Color = Colors.Goldenrod
        LightColorEx1.Offset = 1
        ' Points (0,0) to (0,1) run the gradient from top to bottom of the filled shape. Freeze
        ' makes the brush unmodifiable from here on.
        ExfilBrush.StartPoint = New Point(0, 0)
        ExfilBrush.EndPoint = New Point(0, 1)
        ExfilBrush.GradientStops.Add(DarkColorEx1)
        ExfilBrush.GradientStops.Add(LightColorEx1)
        ExfilBrush.Freeze()

        DarkColorGrnd.Color = Color.FromRgb(218, 155, 32)
        DarkColorGrnd.Offset = 0
        LightColorGrnd.Color = Color.FromRgb(218, 185, 32)
        LightColorGrnd.Offset = 1
        EmbankBrush.StartPoint = New Point(0, 0)
        EmbankBrush.EndPoint = New Point(0, 1)
        EmbankBrush.GradientStops.Add(DarkColorGrnd)
        EmbankBrush.GradientStops.Add(LightColorGrnd)
        EmbankBrush.Freeze()

        YellowGreenColor.Color = Colors.YellowGreen
        YellowGreenColor.Offset = 0
        DarkGreenColor.Color = Colors.DarkGreen
        DarkGreenColor.Offset = 1
        ' Stop offsets set the order, not the order of adding, so yellow-green sits at the top and
        ' dark green at the bottom.
        EmbankBrushSec.StartPoint = New Point(0, 0)
        EmbankBrushSec.EndPoint = New Point(0, 1)
        EmbankBrushSec.GradientStops.Add(DarkGreenColor)
        EmbankBrushSec.GradientStops.Add(YellowGreenColor)
        EmbankBrushSec.Freeze()

        ' The saved setting decides whether the window opens on Step2 or on Step1.
        CheckSkipStep1.IsChecked = My.Settings.SkipStep1
        If CheckSkipStep1.IsChecked Then
            Step2.IsSelected = True
        Else
            Step1.IsSelected = True
        End If

        ' Opening then closing raises the expander's Expanded and Collapsed events in turn and
        ' leaves it closed.
        ExpanderTrial.IsExpanded = True
        ExpanderTrial.IsExpanded = False
    End Sub
End Class
