' Draws the estimated-storage chart for the current pond: the post-development inflow hydrograph,
' an optional pre-development hydrograph with dashed critical-volume time markers, the target
' outflow line, and vertical strokes shading the required storage between them. PlotEstStorHyd
' reads shared hydrograph arrays (Hyd, HyStor, Qpk, Tpk) selected by Rno and IdfIndex. It first
' finds how many ordinates are worth plotting, which decides whether time is shown in minutes or
' hours. It then builds the series, axes and title inside one BeginUpdate/EndUpdate pair. The
' window's ContentRendered handler defaults Rno to 1 and fills the combo boxes, and the
' ActionLeave handler resyncs the scrollbars after zooming or panning.
Imports System.Windows
Imports System.Windows.Media

Partial Public Class PondDesignWindow
    Inherits Window

#Region "EstStorChart"

    ''' <summary>
    ''' Y is the inflow hydrograph and Rx the target hydrograph for pond Rno. All x values are
    ''' ordinate index times Dur divided by discFactor.
    ''' </summary>
    Public Sub PlotEstStorHyd()
        Dim i, p, k, pMax As Integer : pMax = 0
        Dim yMax As Single : yMax = 0
        Dim discFactor As Integer : discFactor = 0
        Dim xValMax As Integer = 180

        Dim CritVolBeginColor As New SolidColorBrush
        CritVolBeginColor.Color = ColorConverter.ConvertFromString("#FF4A96C2")

        '''''''''''''''''Estimated Stor Hydrograph'''''''''''''''''''''

        EstStorChart.Reset(True)
        EstStorChart.BeginUpdate()
        Y = EstStorInflow(Rno)
        Dim Rx As Integer = EstStorTarget(Rno)

        ' Scans each hydrograph for the first ordinate after its peak where flow has ended:
        ' exactly zero for Rational, Mod Rational and Manual types, below 0.5% of peak otherwise.
        ' If the loop runs out, i ends at Pts + 1 and is pulled back to Pts - 1, so later i + 1
        ' lookups stay in range.
        If Y > 0 And Qpk(Y, IdfIndex) > 0 Then

            'Find pMax 
            For i = 1 To Pts
                If HydType(Y) = "Rational" Or HydType(Y) = "Mod Rational" Or HydType(Y) = "Manual" Then
                    If i * Dur > Tpk(Y, IdfIndex) And Hyd(i, Y, IdfIndex) = 0 Then
                        Exit For
                    End If
                Else
                    If i * Dur > Tpk(Y, IdfIndex) And Hyd(i, Y, IdfIndex) < 0.005 * Qpk(Y, IdfIndex) Then
                        Exit For
                    End If
                End If
            Next i
            If i > Pts Then i = Pts - 1
            If i > pMax Then pMax = i

            If Rx > 0 Then
                For k = 1 To Pts
                    If HydType(Rx) = "Rational" Or HydType(Rx) = "Mod Rational" Or HydType(Rx) = "Manual" Then
                        If k * Dur > Tpk(Rx, IdfIndex) And Hyd(k, Rx, IdfIndex) = 0 Then
                            Exit For
                        End If
                    Else
                        If k * Dur > Tpk(Rx, IdfIndex) And Hyd(k, Rx, IdfIndex) < 0.005 * Qpk(Rx, IdfIndex) Then
                            Exit For
                        End If
                    End If
                Next k
                If k > Pts Then k = Pts - 1
                If k > pMax Then pMax = k
            End If

        End If

        ' With Dur = 5 and pMax = 50 the span is 250 min, above 180, so discFactor = 60 and x
        ' values become hours. With pMax = 30 the span is 150 min, and discFactor = 1 keeps
        ' minutes.
        If pMax * Dur <= xValMax Then
            discFactor = 1
        Else
            discFactor = 60
        End If

        pMax = 0

        If Y > 0 And Qpk(Y, IdfIndex) > 0 Then


            ' The arrays run from 0 to i, and slot 0 is never written, so each series starts at
            ' the origin (0, 0).
            Dim xVect(i) As Single
            Dim yVect(i) As Single
            If i > pMax Then pMax = i


            For p = 1 To i
                xVect(p) = p * Dur / discFactor
                yVect(p) = Hyd(p, Y, IdfIndex)
            Next p

            If yMax < Qpk(Y, IdfIndex) Then yMax = Qpk(Y, IdfIndex)

            '''''''''''''CRITICAL VOLUME SERIES: Add to chart

            If Rx > 0 And Qpk(Rx, IdfIndex) > 0 Then
                Dim x2Vect(k) As Single
                Dim y2Vect(k) As Single
                If k > pMax Then pMax = k

                For p = 1 To k
                    y2Vect(p) = Hyd(p, Rx, IdfIndex)
                    x2Vect(p) = p * Dur / discFactor
                Next p

                If yMax < Qpk(Rx, IdfIndex) Then yMax = Qpk(Rx, IdfIndex)


                Dim PreDevSerie As New C1.WPF.C1Chart.XYDataSeries
                PreDevSerie.XValuesSource = x2Vect
                PreDevSerie.ValuesSource = y2Vect
                PreDevSerie.Label = "Pre-Dev"
                PreDevSerie.ConnectionStrokeThickness = 4
                PreDevSerie.ConnectionStroke = Brushes.DarkOliveGreen
                EstStorChart.Data.Children.Add(PreDevSerie)
                If HydType(EstStorTarget(Rno)) = "Rational" Or HydType(EstStorTarget(Rno)) = "Mod Rational" Then PreDevSerie.Display = C1.WPF.C1Chart.SeriesDisplay.ShowNaNGap


                'Critical Volume Time Scale
                If IsEligible = True Then
                    ' A dash pattern of 2 on and 2 off is shared by both vertical marker lines.
                    Dim dashArray As New System.Windows.Media.DoubleCollection
                    dashArray.Add(2)
                    dashArray.Add(2)
                    ' Each marker is a two-point vertical line from 0 up to yMax, which already
                    ' includes both the inflow and target peaks.
                    Dim CritVolBeginVectx(1), CritVolBeginVecty(1) As Single
                    CritVolBeginVectx(0) = CriticalTimeFrom
                    CritVolBeginVectx(1) = CriticalTimeFrom

                    CritVolBeginVecty(0) = 0
                    CritVolBeginVecty(1) = yMax

                    Dim Begin As New C1.WPF.C1Chart.XYDataSeries
                    Begin.XValuesSource = CritVolBeginVectx
                    Begin.ValuesSource = CritVolBeginVecty
                    Begin.Label = "Crit Vol Begin"
                    Begin.ConnectionStrokeThickness = 1
                    Begin.ConnectionStroke = Brushes.Black
                    Begin.ConnectionStrokeDashes = dashArray
                    EstStorChart.Data.Children.Add(Begin)

                    Dim CritVolEndVectx(1), CritVolEndVecty(1) As Single
                    CritVolEndVectx(0) = CriticalTimeTo
                    CritVolEndVectx(1) = CriticalTimeTo

                    CritVolEndVecty(0) = 0
                    CritVolEndVecty(1) = yMax

                    Dim CritVolEnd As New C1.WPF.C1Chart.XYDataSeries
                    CritVolEnd.XValuesSource = CritVolEndVectx
                    CritVolEnd.ValuesSource = CritVolEndVecty
                    CritVolEnd.Label = "Crit Vol End"
                    CritVolEnd.ConnectionStrokeThickness = 1
                    CritVolEnd.ConnectionStroke = Brushes.Black
                    CritVolEnd.ConnectionStrokeDashes = dashArray
                    EstStorChart.Data.Children.Add(CritVolEnd)
                End If

            End If

            'Add Prop Hyd to Chart

            Dim propHydSerie As New C1.WPF.C1Chart.XYDataSeries
            propHydSerie.XValuesSource = xVect
            propHydSerie.ValuesSource = yVect
            propHydSerie.Label = "Post-Dev"
            propHydSerie.ConnectionStrokeThickness = 4
            propHydSerie.ConnectionStroke = CritVolBeginColor

            Dim x1Vect(i) As Single
            Dim y1Vect(i) As Single

            'Find Crit Vol' exceedance points
            Dim tStart, qStart, PrevDif, CurDif As Single
            tStart = 0
            qStart = 0

            ' Finds where the receding inflow first drops to QTarget and keeps whichever of the
            ' two ordinates around the crossing is nearer. For example, with QTarget = 2, Hyd(p-1)
            ' = 2.3 and Hyd(p) = 1.8, the differences are 0.3 and 0.2, so ordinate p is used. If
            ' no crossing is found, tStart stays 0.
            For p = 1 To i
                If (p * Dur > Tpk(Y, IdfIndex) And Hyd(p, Y, IdfIndex) <= QTarget(IdfIndex, Rno)) Then
                    CurDif = Math.Abs(Hyd(p, Y, IdfIndex) - QTarget(IdfIndex, Rno))
                    PrevDif = Math.Abs(Hyd(p - 1, Y, IdfIndex) - QTarget(IdfIndex, Rno))

                    If CurDif < PrevDif Then
                        qStart = Hyd(p, Y, IdfIndex)
                        tStart = p * Dur / discFactor
                    Else
                        qStart = Hyd(p - 1, Y, IdfIndex)
                        tStart = (p - 1) * Dur / discFactor
                    End If
                    Exit For
                End If
            Next p


            ' The cap at Pts - 1 lets HyStor(p + 1) be read safely.
            Dim xLim As Integer = i
            If xLim >= Pts Then xLim = Pts - 1

            For p = 1 To xLim
                x1Vect(p) = p * Dur / discFactor


                ' When both this ordinate and the next are zero, the point becomes NaN, so
                ' ShowNaNGap breaks the target line instead of drawing it along zero.
                If HyStor(p, IdfIndex) = 0 And HyStor(p + 1, IdfIndex) = 0 Then
                    y1Vect(p) = Single.NaN
                Else
                    y1Vect(p) = HyStor(p, IdfIndex)
                End If

            Next p

            Dim targStorSerie As New C1.WPF.C1Chart.XYDataSeries
            targStorSerie.XValuesSource = x1Vect
            targStorSerie.ValuesSource = y1Vect
            targStorSerie.Label = "Target Q"
            targStorSerie.ConnectionStrokeThickness = 3
            targStorSerie.ConnectionStroke = Brushes.Crimson


            'Add required Storage polygon to chart
            Dim TotStorSerie As New C1.WPF.C1Chart.XYDataSeries

            'Path Variables
            Dim path(CInt(tStart * discFactor / Dur * 3)) As Single
            ' tStart * discFactor / Dur converts the crossing back to an ordinate index. Each
            ' ordinate needs three slots: the lower point, the upper point and a NaN separator.
            ' For a crossing at ordinate 10, the arrays run 0..30.
            Dim x4Vect(CInt(tStart * discFactor / Dur * 3)) As Single
            ' Starting at -2 makes the first pass write slots 1 to 3, the second pass slots 4 to
            ' 6, and so on.
            Dim pCnt As Integer = -2
            Dim skip As Integer = 1
            Dim StorSum As Single = 0
            ' Long hydrographs draw only every fifth stroke, which leaves the rest of the arrays
            ' at 0.
            If i >= 300 Then skip = 5
            TotStorSerie.XValuesSource = x4Vect
            TotStorSerie.ValuesSource = path
            TotStorSerie.ConnectionStrokeThickness = 1
            TotStorSerie.Label = "Req'd Stor"


            For p = 1 To CInt(tStart * discFactor / Dur) Step skip

                pCnt = pCnt + 3
                StorSum = StorSum + HyStor(p, IdfIndex)

                ' The lower end is the target outflow when it sits under the inflow and is active
                ' (or about to become active). It is 0 where there is no target but there is
                ' inflow. Otherwise it equals the inflow, which makes a zero-length stroke.
                If HyStor(p, IdfIndex) < Hyd(p, Y, IdfIndex) And (HyStor(p, IdfIndex) > 0 Or (HyStor(p, IdfIndex) = 0 And HyStor(p + 1, IdfIndex) > 0)) Then
                    path(pCnt) = HyStor(p, IdfIndex)
                ElseIf HyStor(p, IdfIndex) = 0 And Hyd(p, Y, IdfIndex) > 0 Then
                    path(pCnt) = 0
                Else
                    path(pCnt) = Hyd(p, Y, IdfIndex)
                End If
                x4Vect(pCnt) = p * Dur / discFactor

                ' The upper end is always the inflow, so each triple draws one vertical stroke
                ' between target and inflow. The NaN that follows keeps the strokes from joining.
                path(pCnt + 1) = Hyd(p, Y, IdfIndex)
                x4Vect(pCnt + 1) = p * Dur / discFactor

                path(pCnt + 2) = Single.NaN
                x4Vect(pCnt + 2) = Single.NaN
            Next p


            EstStorChart.Data.Children.Add(propHydSerie)
            ' StorSum is the sum of sampled target ordinates. When it is zero, the storage strokes
            ' and target line are left off, and only the post-development hydrograph is plotted.
            If StorSum > 0 Then
                TotStorSerie.ConnectionStroke = CritVolBeginColor
                EstStorChart.Data.Children.Add(TotStorSerie)
                TotStorSerie.Display = C1.WPF.C1Chart.SeriesDisplay.ShowNaNGap
                EstStorChart.Data.Children.Add(targStorSerie)
                targStorSerie.Display = C1.WPF.C1Chart.SeriesDisplay.ShowNaNGap
                If HydType(EstStorTarget(Rno)) = "Rational" Or HydType(EstStorTarget(Rno)) = "Mod Rational" Then propHydSerie.Display = C1.WPF.C1Chart.SeriesDisplay.ShowNaNGap
            End If
        End If
        ' yMax stays 0 when no inflow hydrograph with a positive peak exists, which hides the
        ' chart.
        If yMax > 0 Then
            EstStorChart.Visibility = Visibility.Visible
        Else
            EstStorChart.Visibility = Visibility.Hidden

        End If
        EstStorChart.Actions.Add(New C1.WPF.C1Chart.ZoomAction())
        EstStorChart.Actions.Add(New C1.WPF.C1Chart.TranslateAction())


        '''''AXES'''''
        EstStorChart.View.AxisY.MinScale = 1
        EstStorChart.View.AxisY.Scale = 1
        EstStorChart.View.AxisY.Value = 0.5

        EstStorChart.View.AxisX.MinScale = 0.001


        'Y Max
        Dim mult As Single = 1.15
        ' Picks the smallest multiplier from 1.15 in 0.05 steps whose truncated product exceeds
        ' yMax. For yMax = 10 this gives 11.5, so the axis Max is 11. For yMax = 0.8, 1.15 gives
        ' 0.92, which truncates to 0, and 1.25 gives 1.0, so the Max is 1. If yMax is below about
        ' 0.5, no step qualifies and the axis keeps its automatic maximum.
        Do While mult <= 2
            If Fix(yMax * mult) > yMax Then
                EstStorChart.View.AxisY.AutoMax = False
                EstStorChart.View.AxisY.Max = Fix(yMax * mult)
                Exit Do
            End If
            mult = mult + 0.05
        Loop


        EstStorChart.View.AxisX.AutoMin = False
        EstStorChart.View.AxisX.Min = 0
        EstStorChart.View.AxisX.AutoMax = True


        ' Uses the inflow cut-off i, so the target hydrograph does not affect the tick spacing.
        ' When Y is not valid, i is 0 and the first case applies.
        Dim newTEnd As Integer = i * Dur

        Select Case newTEnd
            Case Is <= xValMax
                If discFactor = 1 Then
                    If newTEnd >= 30 Then
                        EstStorChart.View.AxisX.MinorUnit = 2
                        EstStorChart.View.AxisX.MajorUnit = 10
                        ' Rounds the axis end up to the next 10 minutes: a span of 75 min gives
                        ' Max = 80, while a span of 70 min keeps the automatic maximum.
                        If Fix(newTEnd / 10) * 10 < newTEnd Then
                            EstStorChart.View.AxisX.AutoMax = False
                            EstStorChart.View.AxisX.Max = (Fix(newTEnd / 10) + 1) * 10
                        End If
                    End If
                Else
                    EstStorChart.View.AxisX.MinorUnit = 0.1
                    EstStorChart.View.AxisX.MajorUnit = 1
                End If
            Case Is <= 360
                EstStorChart.View.AxisX.MinorUnit = 0.1
                EstStorChart.View.AxisX.MajorUnit = 1
            Case Is <= 780
                EstStorChart.View.AxisX.MinorUnit = 0.25
                EstStorChart.View.AxisX.MajorUnit = 1
            Case Is <= 1560
                EstStorChart.View.AxisX.MinorUnit = 0.5
                EstStorChart.View.AxisX.MajorUnit = 1
            ' Spans over 1560 min keep the chart's default units.
            Case Else

        End Select


        EstStorChart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        EstStorChart.View.AxisX.MinorGridStrokeThickness = 0.5

        'Major
        EstStorChart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        EstStorChart.View.AxisX.MajorGridStrokeDashes = Nothing

        EstStorChart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        EstStorChart.View.AxisY.MajorGridStrokeDashes = Nothing

        EstStorChart.View.AxisX.MajorTickHeight = 6
        EstStorChart.View.AxisX.MinorTickHeight = 4
        EstStorChart.View.AxisY.MajorTickHeight = 6
        EstStorChart.View.AxisY.MinorTickHeight = 4

        If discFactor = 1 Then
            EstStorChart.View.AxisX.Title = "Time (min)"
        Else
            EstStorChart.View.AxisX.Title = "Time (hrs)"
        End If
        EstStorChart.View.AxisY.Title = "Q (" & UnitQ & ")"

        C1.WPF.C1Chart.LineAreaOptions.SetOptimizationRadius(EstStorChart, 1)

        EstStorChartTitle.Visibility = Visibility.Visible
        Dim EstStorHydName As String = HydName(Y)
        ' A positive prefix code is turned into text and placed before the hydrograph name.
        If HydNamePrefix(Y) > 0 Then EstStorHydName = GetHydNamePrefix(HydNamePrefix(Y)) & " " & EstStorHydName
        EstStorChartTitle.Text = EstStorHydName & " - " & GetReturnPeriod(IdfIndex) & "-yr, " & "Qp = " & Format(Qpk(Y, IdfIndex), UnitFormat)
        EstStorChartTitle.Text = EstStorChartTitle.Text & " | Est'd Stor = " & Format(ReqStor(IdfIndex, Rno), FormatVol(ReqStor(IdfIndex, Rno))) & " " & UnitVol

        EstStorChart.ChartType = C1.WPF.C1Chart.ChartType.Spline

        UpdateScrollbars()

        EstStorChart.EndUpdate()
    End Sub

    ''' <summary>
    ''' Runs after a zoom or pan gesture ends, restoring the normal cursor and realigning the
    ''' scrollbars with the new view.
    ''' </summary>
    Private Sub EstStorChart_ActionLeave(ByVal sender As Object, ByVal e As EventArgs) Handles EstStorChart.ActionLeave
        EstStorChart.Cursor = Input.Cursors.Arrow
        UpdateScrollbars()
    End Sub


#End Region


    Private Sub PondWindow_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered

        ' Pond numbering starts at 1, so a zero Rno is raised to 1 before the combo boxes and
        ' title read it.
        If Rno = 0 Then Rno = 1

        LoadEstStorComboBoxes()
        LoadTRInflowHydComboBox()

        Title = "Pond No. " & Rno.ToString
        ' The pond's Rv text is appended to the title only when it is not empty.
        If Rv(Rno) <> "" Then Title = Title & " : " & Rv(Rno)

    End Sub


End Class
