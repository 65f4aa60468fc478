' Drives the hydrograph chart's return-period buttons, the table grid shown beside that chart, and
' the name or number labels beside icons on the plan canvas. Each Checked handler stores an
' IdfIndex, which then indexes every Qpk, Hyd and InH lookup, and redraws through PlotHyd.
' SetupChartTable reads the shared element arrays (HydSelections, HydType, InflowA, ComboSel,
' PondConnect) to choose which hydrographs get columns and fills them row by row. LabelAdjustX
' picks which side of an icon a label goes on, and DrawPlanLabels applies it. The label button and
' the size slider both refresh labels for elements 1 to MaxHyd.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Controls.Primitives
Imports System.Windows.Ink
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Shows the chart's X-axis scrollbar only while the axis scale is below 1; at 1 or more it is
    ''' collapsed.
    ''' </summary>
    Private Sub UpdateScrollbars()

        Dim vr = Me.HydroChart.View.AxisX.Scale
        Dim sb = CType(Me.HydroChart.View.AxisX.ScrollBar, AxisScrollBar)
        ' hide scrollbar

        If vr >= 1 Then
            sb.Visibility = Visibility.Collapsed
        Else
            sb.Visibility = Visibility.Visible
        End If

    End Sub

    ''' <summary>
    ''' The eight return-period handlers map the buttons in order to IdfIndex 1 through 8, and that
    ''' value selects which storm's results are plotted and tabulated.
    ''' </summary>
    Private Sub Year001Ch_Checked(sender As Object, e As RoutedEventArgs) Handles Year001Ch.Checked
        IdfIndex = 1
        PlotHyd()
    End Sub

    Private Sub Year002Ch_Checked(sender As Object, e As RoutedEventArgs) Handles Year002Ch.Checked
        IdfIndex = 2
        ' Only this handler checks IsLoaded, so a Checked event raised before the window has
        ' loaded records index 2 without plotting.
        If Me.IsLoaded Then PlotHyd()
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
    ''' Builds the table beside the chart: rows + 1 data rows (time steps 0 to rows), and a group of
    ''' columns for each series. A tunits of 1 gives minutes and 60 gives hours; any other value
    ''' leaves the time cells and their unit header empty.
    ''' </summary>
    Public Sub SetupChartTable(ByVal rows As Integer, ByVal tunits As Integer)
        ChartGrid.Visibility = HydroChart.Visibility
        ' The grid copies the chart's visibility, and only a Hidden chart stops the build.
        If ChartGrid.Visibility = Visibility.Hidden Then Exit Sub

        ChartGrid.RowHeaders.Rows.Clear()
        ChartGrid.ColumnHeaders.Columns.Clear()

        Dim i As Integer
        Dim k As Integer
        Dim ColIndex As Integer = 0
        Dim hcnt As Integer = -1
        Dim h As Integer
        ' One-based list of hydrograph numbers, one per table series, in the order their columns
        ' appear.
        Dim SeriesSel(MaxSelections * (MaxSelections + 1)) As Integer
        Dim SeriesCnt As Integer = 0

        ChartGrid.Rows.Clear()
        For X = 1 To rows + 1
            ChartGrid.Rows.Add(New Row)
        Next

        For i = 1 To MaxSelections
            Y = HydSelections(i)
            ' A selection gets a series only when its peak flow for the current return period is
            ' positive.
            If Y > 0 And Qpk(Y, IdfIndex) > 0 Then
                SeriesCnt = SeriesCnt + 1
                SeriesSel(SeriesCnt) = Y

                ' When only one hydrograph is selected, its related hydrographs are added after
                ' it. For a Junction these are the lower-numbered inputs combined into it that
                ' have a positive peak. For a Reach it is its inflow. For a Pond Route it is its
                ' inflow, plus the pond itself again when PondConnect is set. Diversions add
                ' nothing.
                If HydSelections(2) = 0 Then
                    Select Case HydType(Y)
                        Case "Junction"
                            For h = 1 To Y - 1
                                If ComboSel(Y, h) And Qpk(h, IdfIndex) > 0.0 Then
                                    SeriesCnt = SeriesCnt + 1
                                    SeriesSel(SeriesCnt) = h
                                End If
                            Next
                        Case "Reach"
                            SeriesCnt = SeriesCnt + 1
                            SeriesSel(SeriesCnt) = InflowA(Y)
                        Case "Pond Route"
                            ' Pond inputs are added only while the volume and elevation columns
                            ' are both off.
                            If ChartVolOn = False And ElvTOn = False Then
                                SeriesCnt = SeriesCnt + 1
                                SeriesSel(SeriesCnt) = InflowA(Y)
                                If PondConnect(Y) Then
                                    SeriesCnt = SeriesCnt + 1
                                    SeriesSel(SeriesCnt) = Y
                                End If
                            End If
                        Case "Diversion1", "Diversion2"
                    End Select
                End If
            End If
        Next i

        For j = 1 To SeriesCnt
            h = SeriesSel(j)
            ' hcnt holds the last column used, starting at -1, so the first series begins at
            ' column 0. Each series takes Time and Flow, plus a third column in the case below.
            ' For example, a single Reach with volume on fills columns 0 to 2, then its inflow
            ' fills 3 to 5.
            ColIndex = hcnt + 1
            ' The third column exists only with a single selection, and holds either Volume (on
            ' for every series) or Elevation (Pond Route series only).
            If (ChartVolOn Or (ElvTOn And HydType(h) = "Pond Route")) And HydSelections(2) = 0 Then
                hcnt = hcnt + 3
            Else
                hcnt = hcnt + 2
            End If

            Dim HydTitle As String
            For X = ColIndex To hcnt
                ChartGrid.Columns.Add(New Column)
            Next

            If ChartLegendOn = True Then

                HydTitle = HydName(h)
                ' In a connected pond's series list [pond, inflow, pond], the final repeat of the
                ' pond gets this fixed title.
                If HydType(h) = "Pond Route" And PondConnect(h) = True And j = SeriesCnt Then HydTitle = "Upper Pond Out"

            Else
                If PondConnect(h) Then
                    ' Without legend names the title is the number padded to two digits plus the
                    ' type, for example 7 gives "07 - Reach", with "(i)" added for a connected
                    ' pond.
                    HydTitle = Format(h, "00") + " - " & HydType(h) & "(i)"
                Else
                    HydTitle = Format(h, "00") + " - " & HydType(h)
                End If
            End If

            With Me.ChartGrid
                .ColumnHeaders.Rows.Item(0).Height = "22"
                ' The same title is written into each of the series' columns, so merging shows it
                ' as one band across them.
                .ColumnHeaders.Rows.Item(0).AllowMerging = True
                .ColumnHeaders.Rows.Item(0).HorizontalAlignment = HorizontalAlignment.Center
                .ColumnHeaders(0, ColIndex) = HydTitle
                .ColumnHeaders(0, ColIndex + 1) = HydTitle
                If (ChartVolOn Or (ElvTOn And HydType(h) = "Pond Route")) And HydSelections(2) = 0 Then .ColumnHeaders(0, ColIndex + 2) = HydTitle

                .ColumnHeaders.Rows.Item(1).Height = "22"
                .ColumnHeaders.Rows.Item(1).HorizontalAlignment = HorizontalAlignment.Center
                .ColumnHeaders(1, ColIndex) = "Time"
                .ColumnHeaders(1, ColIndex + 1) = "Flow"
                If HydSelections(2) = 0 Then
                    If ChartVolOn = True Then
                        .ColumnHeaders(1, ColIndex + 2) = "Volume"
                    ElseIf ElvTOn = True And HydType(h) = "Pond Route" Then
                        .ColumnHeaders(1, ColIndex + 2) = "Elevation"
                    End If
                End If

                .ColumnHeaders.Rows.Item(2).Height = "22"
                .ColumnHeaders.Rows.Item(2).HorizontalAlignment = HorizontalAlignment.Center
                Select Case tunits
                    Case 1
                        .ColumnHeaders(2, ColIndex) = "(min)"
                    Case 60
                        .ColumnHeaders(2, ColIndex) = "(hrs)"
                End Select
                .ColumnHeaders(2, ColIndex + 1) = "(" & UnitQ & ")"
                If HydSelections(2) = 0 Then
                    If ChartVolOn Then
                        .ColumnHeaders(2, ColIndex + 2) = "(" & UnitVol & ")"
                    ElseIf ElvTOn And HydType(h) = "Pond Route" Then
                        .ColumnHeaders(2, ColIndex + 2) = "(" & UnitFeet & ")"
                    End If
                End If

                .Columns(ColIndex).Width = New GridLength(75)
                .Columns(ColIndex).HorizontalAlignment = HorizontalAlignment.Center
                .Columns(ColIndex + 1).Width = New GridLength(75)
                .Columns(ColIndex + 1).HorizontalAlignment = HorizontalAlignment.Center


                If (ChartVolOn Or (ElvTOn And HydType(h) = "Pond Route")) And HydSelections(2) = 0 Then
                    .Columns(ColIndex + 2).Width = New GridLength(75)
                    .Columns(ColIndex + 2).HorizontalAlignment = HorizontalAlignment.Center
                End If
            End With

            ChartGrid.CellFactory = New MyCellFactory

            Dim tempvol As Single
            tempvol = 0
            ' Time is n * Dur under "(min)", or n * Dur / 60 under "(hrs)". For example, Dur = 5
            ' at n = 3 gives "15" or "0.25".
            For n = 0 To rows
                Select Case tunits
                    Case 1
                        ChartGrid(n, ColIndex) = Format(n * Dur, "0")
                    Case 60
                        ChartGrid(n, ColIndex) = Format((n * Dur / tunits), "0.00")
                End Select
                ' For the repeated connected-pond series, flow values come from InH instead of
                ' Hyd.
                If HydType(h) = "Pond Route" And PondConnect(h) = True And j > 1 And h = SeriesSel(1) Then
                    ChartGrid(n, ColIndex + 1) = Format(InH(n, h, IdfIndex), UnitFormat)
                Else
                    ChartGrid(n, ColIndex + 1) = Format(Hyd(n, h, IdfIndex), UnitFormat)
                End If

                If HydSelections(2) = 0 Then
                    If ChartVolOn = True Then
                        ' Volume is a running sum of flow * Dur * 60 for steps 1 onward. Step 0
                        ' adds nothing, so the first row always shows zero.
                        If n > 0 Then tempvol = tempvol + Hyd(n, h, IdfIndex) * Dur * 60.0F
                        ChartGrid(n, ColIndex + 2) = Format(tempvol, AcreFormat)
                    ElseIf ElvTOn = True And HydType(h) = "Pond Route" Then
                        ' Elevation is read from slot 0 of Hyd's element dimension.
                        ChartGrid(n, ColIndex + 2) = Format(Hyd(n, 0, IdfIndex), UnitFormat)  'elevation
                    End If
                End If
            Next n

            ' Scans rows 0 to rows - 1 for flow equal to the peak and replaces that row's time and
            ' flow cells with bold labels. The repeated connected-pond series is not marked.
            For X = 1 To rows
                If HydType(h) = "Pond Route" And PondConnect(h) = True And j > 1 And h = SeriesSel(1) Then Exit For
                k = X - 1
                If Hyd(k, h, IdfIndex) = Qpk(h, IdfIndex) Then

                    GridLableTime = New System.Windows.Controls.Label
                    GridLableFlow = New System.Windows.Controls.Label

                    GridLableTime.FontWeight = FontWeights.Bold
                    GridLableTime.HorizontalAlignment = HorizontalAlignment.Center
                    GridLableFlow.FontWeight = FontWeights.Bold
                    GridLableFlow.HorizontalAlignment = HorizontalAlignment.Center
                    Select Case tunits
                        Case 1
                            GridLableTime.Content = Format(k * Dur, "0")
                        Case 60
                            GridLableTime.Content = Format((k * Dur / tunits), "0.00")
                    End Select
                    ChartGrid(k, ColIndex) = GridLableTime
                    GridLableFlow.Content = Format(Hyd(k, h, IdfIndex), UnitFormat)
                    ChartGrid(k, ColIndex + 1) = GridLableFlow
                    ' Stops at the first peak row unless HydType(h) is "Mod Rational", where
                    ' every row equal to the peak is marked.
                    If HydType(h) <> "Mod Rational" Then Exit For
                End If
            Next X

        Next

        ' A trailing star-width filler column, at least 50 wide, takes up the space left after the
        ' series columns.
        ChartGrid.Columns.Add(New Column)

        ' An hcnt of 6 or less means at most seven columns, which are shown without a horizontal
        ' scrollbar.
        If hcnt <= 6 Then
            ChartGrid.HorizontalScrollBarVisibility = ScrollBarVisibility.Hidden
        Else

            ChartGrid.HorizontalScrollBarVisibility = ScrollBarVisibility.Visible
        End If
        ChartGrid.Columns(ChartGrid.Columns.Count - 1).MinWidth = 50
        ChartGrid.Columns(ChartGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

    End Sub

    ''' <summary>
    ''' Returns a side code for a plan label, which DrawPlanLabels turns into a position: 1 or 2
    ''' puts it to the left of the icon and -1 or -2 to the right. Runoff-type elements always get
    ''' 1.
    ''' </summary>
    Public Function LabelAdjustX(ByVal XX As Integer) As Integer
        LabelAdjustX = 1

        Select Case HydType(XX)
            Case "SCS Runoff", "Rational", "Mod Rational", "Manual", "SBUH Runoff"
                LabelAdjustX = 1
            Case "Junction"
                Dim XT As Integer = 0
                Dim XP As Integer = 0
                ' A Junction compares its X with the mean X of the elements combined into it, and
                ' the label goes on the side away from them. For example, a junction at x = 300
                ' with inputs at 100 and 200 (mean 150) gets -2, which puts it on the right. With
                ' no inputs the code stays 1.
                For N As Integer = 1 To XX
                    If ComboSel(XX, N) Then
                        XT = XT + XCoord(N)
                        XP = XP + 1
                    End If
                Next
                If XP > 0 Then
                    If XCoord(XX) > XT / XP Then
                        LabelAdjustX = -2
                    Else
                        LabelAdjustX = 2
                    End If
                End If
            Case Else
                ' Other elements use the same test against their single inflow element, giving -1
                ' (right) or 1 (left).
                If XCoord(XX) > XCoord(InflowA(XX)) Then
                    LabelAdjustX = -1
                Else
                    LabelAdjustX = 1
                End If
        End Select

        Return LabelAdjustX

    End Function

    Public Sub DrawPlanLabels(XX As Integer)
        Dim YS As Double = 0.0
        Dim XS As Double = 0.0
        ' XS and YS are the icon's top-left corner, because each icon is centred on its XCoord and
        ' YCoord.
        YS = YCoord(XX) - (0.5 * IconHt)
        XS = XCoord(XX) - (0.5 * IconWid)
        IconLabel = New System.Windows.Controls.Label
        For Each IconLabel In Canvas1.Children.OfType(Of System.Windows.Controls.Label)

            ' Labels are matched by name: "H" followed by the element number padded to three
            ' digits, so element 7 uses "H007".
            If IconLabel.Name = "H" + Format(XX, "000") Then

                ' The number is shown when the element has no name or the label mode is "Number".
                If HydName(XX) = "" Or labelContent = "Number" Then
                    IconLabel.Content = XX.ToString()
                Else
                    IconLabel.Content = HydName(XX)
                End If

                IconLabel.Foreground = Brushes.Black
                IconLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                IconLabel.FontSize = 12
                ' Measuring with unbounded size gives DesiredSize right away, before layout, so
                ' the label's width and height can be used to offset it from the icon.
                IconLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim LabelDimensions As Size = IconLabel.DesiredSize

                Select Case LabelAdjustX(XX)
                    Case 1
                        ' Code 1 puts the label left of the icon with its vertical centre on the
                        ' icon's top edge. The other codes centre it vertically beside the icon.
                        IconLabel.SetValue(Canvas.LeftProperty, XS - LabelDimensions.Width * 1)
                        IconLabel.SetValue(Canvas.TopProperty, YS - LabelDimensions.Height * 0.5)
                    Case -1
                        IconLabel.SetValue(Canvas.LeftProperty, XS + IconWid)
                        IconLabel.SetValue(Canvas.TopProperty, YS + IconHt * 0.5 - (LabelDimensions.Height * 0.5))
                    Case 2
                        IconLabel.SetValue(Canvas.LeftProperty, XS - LabelDimensions.Width * 1)
                        IconLabel.SetValue(Canvas.TopProperty, YS + IconHt * 0.5 - (LabelDimensions.Height * 0.5))
                    Case -2
                        IconLabel.SetValue(Canvas.LeftProperty, XS + IconWid)
                        IconLabel.SetValue(Canvas.TopProperty, YS + IconHt * 0.5 - (LabelDimensions.Height * 0.5))

                End Select

                If ShowPlanLabels Then
                    IconLabel.Visibility = Windows.Visibility.Visible
                Else
                    ' Hidden keeps the label on the canvas, so a later call can show it again.
                    IconLabel.Visibility = Windows.Visibility.Hidden
                End If

            End If
        Next

    End Sub

    Private Sub LableBut_Click(sender As Object, e As RoutedEventArgs) Handles LableBut.Click


        ' Each click moves one step through three states: names shown, then numbers shown, then
        ' hidden, then back to names. After that every element's label is redrawn.
        If ShowPlanLabels = True And labelContent = "Label" Then
            labelContent = "Number"
        ElseIf ShowPlanLabels = True And labelContent = "Number" Then
            ShowPlanLabels = False
        Else
            ShowPlanLabels = True
            labelContent = "Label"
        End If

        For N As Integer = 1 To MaxHyd
            DrawPlanLabels(N)
        Next

    End Sub

    Private Sub PlanSlider_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles PlanSlider.ValueChanged

        ' The IsLoaded guard skips resizing when the slider value changes before the window has
        ' loaded.
        If Me.IsLoaded Then
            ' Icons are 48 units scaled by the slider value. Selection rectangles are 20% larger
            ' and offset by half the difference, so a value of 1 gives a 48 icon, a 57.6 rectangle
            ' and a 4.8 offset.
            IconWid = 48 * PlanSlider.Value
            IconHt = 48 * PlanSlider.Value

            SelRect1.Width = IconWid * 1.2
            SelRect1.Height = IconHt * 1.2

            RectOffsetX = (SelRect1.Width - IconWid) / 2
            RectOffsetY = (SelRect1.Height - IconHt) / 2

            SelRect2.Width = SelRect1.Width
            SelRect2.Height = SelRect1.Height

            SelRect3.Width = SelRect1.Width
            SelRect3.Height = SelRect1.Height

            SelRect4.Width = SelRect1.Width
            SelRect4.Height = SelRect1.Height

            SelRect5.Width = SelRect1.Width
            SelRect5.Height = SelRect1.Height

            SelRect6.Width = SelRect1.Width
            SelRect6.Height = SelRect1.Height

            Dim tname As String
            Dim timg As Image
            For Each timg In Canvas1.Children.OfType(Of Image)

                tname = timg.GetValue(NameProperty)
                ' The element number is the last three characters of the image name, converted
                ' implicitly, so "H012" gives 12. Images whose number falls outside 1 to MaxHyd
                ' are left as they are.
                X = Right(tname, 3)

                If X > 0 And X <= MaxHyd Then

                    timg.Width = IconWid
                    timg.Height = IconHt

                    Dim YS As Double = 0.0
                    Dim XS As Double = 0.0
                    YS = YCoord(X) - (0.5 * IconHt)
                    XS = XCoord(X) - (0.5 * IconWid)
                    ' Each image is centred again on its stored coordinates at the new size before
                    ' its label is placed, because label positions depend on IconWid and IconHt.
                    timg.SetValue(Canvas.LeftProperty, XS)
                    timg.SetValue(Canvas.TopProperty, YS)
                    DrawPlanLabels(X)
                End If
            Next

            ' Connections are redrawn once, after every icon has been resized.
            DrawConnections()
        End If


    End Sub

    Private Sub Juncthydname_GotFocus(sender As Object, e As RoutedEventArgs) Handles Juncthydname.GotFocus
        ' SelectAll is called late-bound on sender, so typing on focus replaces the whole name.
        sender.SelectAll()
    End Sub

End Class
