' Draws a pond's stage–discharge chart, where every series plots discharge on the X axis against
' elevation on the Y axis, taken from per-point arrays indexed 0 to PondPts. When RoutOpt(PHNo) is
' 3 and MyOrigin is empty, each active return period gets a fixed-tailwater line and its own
' rating curve. Otherwise the chart gets a top-of-pond line, then (when MyOrigin is set)
' per-outlet, user and exfiltration curves, then storm peak markers (when MyOrigin is empty), and
' finally the total outflow curve. Afterwards the axes are pinned between the pond bottom Ele(0,
' PNo) and the current top of pond, and a second axis shows stage. Option Strict Off is what
' allows series to be configured through late-bound Object variables and allows
' ConvertFromString's Object result to be assigned to a Color.
Option Strict Off
Imports System.Windows
Imports C1.WPF.C1Chart
Imports System.Windows.Media

Partial Public Class PondReportWindow
    Inherits System.Windows.Window

#Region "Base level subs"

    Public Sub PlotStageDischarge(ByVal PNo As Integer)

        ' This translucent red brush is used only for the "Total Q" curve, which is drawn only
        ' when MyOrigin is not empty.
        Dim ctlSC As New SolidColorBrush
        ctlSC.Color = Colors.Red
        ctlSC.Opacity = 0.6

        ' Every series and axis change below happens between this BeginUpdate and the EndUpdate at
        ' the end of the method, so the two calls must stay paired on every path.
        Dischart.Reset(True)
        Dischart.BeginUpdate()

        ' As a Static local, this keeps its value between calls on the same window and starts at
        ' 0. It is read by the peak-marker test and then toggled after the peak markers are drawn.
        Static ConnectPond As Integer
        Dim i As Integer
        Dim j As Integer
        Dim c As Integer
        ' Despite their names, Eledum always receives the discharge (X) values and Qdum the
        ' elevation (Y) values of each series. ReDim without Preserve allocates new arrays, so
        ' each series keeps the arrays it was given.
        Dim Qdum() As Single
        Dim Eledum() As Single
        Dim QMax As Single
        ' n starts at 1 and goes up once for each outlet, user or exfil curve added. User and
        ' Exfil take HydColors(n), so their colour depends on how many curves came before them:
        ' after one culvert curve, User gets n = 3.
        Dim n As Integer
        Dim PondOutBrush As SolidColorBrush

        QMax = 0
        n = 1
        PondOutBrush = New SolidColorBrush
        PondOutBrush.Color = ColorConverter.ConvertFromString("#FF4A96C2")

        ' This is the fixed-tailwater view. Note that the routing option and tailwater are indexed
        ' by PHNo, while the curve data are indexed by PNo.
        If (RoutOpt(PHNo) = 3 And MyOrigin = "") Then

            'V 3.7 Draw fixed tw lines
            For PP = Idf To 1 Step -1
                ' Periods run from Idf down to 1, so series are added in descending period order.
                ' Periods that are inactive or not selected in Report.Frequencies are skipped.
                If ActiveP(PP) And Report.Frequencies(PP) Then

                    Rno = PNo
                    ' ComputeDischarge runs with this period's fixed tailwater before Dis is read
                    ' below, so each period's curve is read after its own tailwater has been
                    ' applied.
                    ComputeDischarge(Rno, FPFixedTW(PHNo, PP))

                    'determine max discharge for Q axis
                    i = 1
                    ReDim Qdum(i)
                    ReDim Eledum(i)
                    Eledum(0) = 0
                    ' Both points sit at the tailwater elevation, which makes a horizontal line
                    ' running from zero discharge out to the largest Dis value.
                    Qdum(0) = FPFixedTW(PHNo, PP)
                    Eledum(1) = 0
                    Qdum(1) = Qdum(0)
                    For X = 0 To PondPts
                        If Dis(X, PNo) > Eledum(1) Then Eledum(1) = Dis(X, PNo)
                    Next X
                    ' In non-metric units the line end is rounded up to the next whole number:
                    ' 12.3 becomes 13, and 12 also becomes 13.
                    If GoMetric = False Then Eledum(1) = Fix(Eledum(1)) + 1

                    If Eledum(1) > 0 Then
                        Dim XYTemp As Object
                        XYTemp = New XYDataSeries
                        XYTemp.XValuesSource = Eledum
                        XYTemp.ValuesSource = Qdum
                        XYTemp.Label = "Tw = " & Format(FPFixedTW(PHNo, PP), UnitFormat) & " " & UnitFeet & "  "
                        XYTemp.ConnectionStrokeThickness = 2
                        XYTemp.ConnectionStroke = HGLColors(1)
                        XYTemp.ConnectionFill = Brushes.Transparent
                        Me.Dischart.Data.Children.Add(XYTemp)
                    End If

                    ' This finds where the curve starts. j counts the positive points minus one,
                    ' and i stops at the first positive index. If that index is not 0, one point
                    ' is stepped back so the curve begins at zero flow. For example, with PondPts
                    ' = 5 and Dis = 0,0,1,2,3,4, the loop gives i = 2 and j = 3, which adjust to i
                    ' = 1 and j = 4, so the series is Dis(1..5) = 0,1,2,3,4.
                    i = 0
                    j = -1
                    For X = 0 To PondPts
                        If Dis(X, PNo) > 0 Then j = j + 1
                        If j = 0 Then i = X
                    Next X
                    If i > 0 Then
                        i = i - 1
                        j = j + 1
                    End If

                    ' If no point is positive, j stays at -1. ReDim(-1) then makes empty arrays,
                    ' the loop does not run, QMax stays 0, and no series is added.
                    ReDim Qdum(j)
                    ReDim Eledum(j)
                    QMax = 0
                    For X = 0 To j
                        Eledum(X) = Dis(X + i, PNo)
                        Qdum(X) = Ele(X + i, PNo)
                        If Eledum(X) > QMax Then QMax = Eledum(X)
                    Next X

                    If QMax > 0 Then
                        Dim XYTemp As Object
                        XYTemp = New XYDataSeries
                        XYTemp.XValuesSource = Eledum
                        XYTemp.ValuesSource = Qdum
                        XYTemp.Label = " " & GetReturnPeriod(PP) & " yr   "
                        XYTemp.ConnectionStrokeThickness = 4
                        XYTemp.ConnectionStroke = IDFColors(PP)
                        XYTemp.ConnectionFill = Brushes.Transparent
                        Me.Dischart.Data.Children.Add(XYTemp)
                    End If

                End If
            Next PP

        Else

            'Determine discharge axis scale
            i = 1
            ' The top-of-pond line is as wide as the largest discharge, which keeps the
            ' auto-scaled X axis at least that wide.
            ReDim Qdum(i)
            ReDim Eledum(i)
            Eledum(0) = 0
            Qdum(0) = CurrentTopOfPond(PNo)
            Eledum(1) = 0
            Qdum(1) = CurrentTopOfPond(PNo)
            For X = 0 To PondPts
                If Dis(X, PNo) > Eledum(1) Then Eledum(1) = Dis(X, PNo)
            Next X
            If GoMetric = False Then Eledum(1) = Fix(Eledum(1)) + 1

            If Eledum(1) > 0 Then
                Dim XYTemp As Object
                XYTemp = New XYDataSeries
                XYTemp.XValuesSource = Eledum
                XYTemp.ValuesSource = Qdum
                XYTemp.Label = "Top of Pond "
                XYTemp.ConnectionStrokeThickness = 6
                XYTemp.ConnectionStroke = HydColors(4)
                XYTemp.ConnectionFill = Brushes.Transparent
                Me.Dischart.Data.Children.Add(XYTemp)
            End If

            ' A non-empty MyOrigin switches the chart to a breakdown by outlet. In that case the
            ' storm peak markers below are skipped.
            If MyOrigin <> "" Then
                'Draw outlet discharges
                For j = 1 To MaxOutlets
                    ' A culvert slot is drawn only when CSR is positive and the slot is active.
                    ' Its QCulv column is trimmed with the same first-positive search used for
                    ' Dis.
                    If CSR(j, PNo) > 0 And ActiveCulv(j, PNo) Then  '...culvert
                        i = 0
                        c = -1
                        For X = 0 To PondPts
                            If QCulv(X, j, PNo) > 0 Then c = c + 1
                            If c = 0 Then i = X
                        Next X
                        If i > 0 Then
                            i = i - 1
                            c = c + 1
                        End If
                        ReDim Qdum(c)
                        ReDim Eledum(c)
                        QMax = 0
                        For X = 0 To c
                            Eledum(X) = QCulv(X + i, j, PNo)
                            Qdum(X) = Ele(X + i, PNo)
                            If Eledum(X) > QMax Then QMax = Eledum(X)
                        Next X
                        If QMax > 0 Then
                            n = n + 1
                            Dim XYTemp As Object
                            XYTemp = New XYDataSeries
                            XYTemp.XValuesSource = Eledum
                            XYTemp.ValuesSource = Qdum
                            ' A perforated outlet under an active riser weir is an orifice plate,
                            ' as in the report's outlet table.
                            If WSM(1, PNo) And ActiveWeir(1, PNo) And WSL(1, PNo) > 0 And CulvType(j, PNo) = "Perf" Then
                                XYTemp.Label = "Orifice Plate "
                            Else
                                XYTemp.Label = CulvType(j, PNo) & " "
                                If j = 1 And CSRPType(j, PNo) > 0 Then XYTemp.Label = XYTemp.Label & "w/ Restrictor "
                            End If
                            ' The first outlet slot is drawn thicker than the others.
                            If j = 1 Then XYTemp.ConnectionStrokeThickness = 5 Else XYTemp.ConnectionStrokeThickness = 2
                            XYTemp.ConnectionStroke = CulvColors(j)
                            XYTemp.ConnectionFill = Brushes.Transparent
                            Me.Dischart.Data.Children.Add(XYTemp)
                        End If
                    End If

                    ' The weir slot j is tested separately from the culvert slot j in the same
                    ' pass, so both curves can be drawn for one j.
                    If WSEL(j, PNo) > 0 And ActiveWeir(j, PNo) Then  '...weir or pump
                        i = 0
                        c = -1
                        For X = 0 To PondPts
                            If QWeir(X, j, PNo) > 0 Then c = c + 1
                            If c = 0 Then i = X
                        Next X
                        If i > 0 Then
                            i = i - 1
                            c = c + 1
                        End If
                        ReDim Qdum(c)
                        ReDim Eledum(c)
                        QMax = 0
                        For X = 0 To c
                            Eledum(X) = QWeir(X + i, j, PNo)
                            Qdum(X) = Ele(X + i, PNo)
                            If Eledum(X) > QMax Then QMax = Eledum(X)
                        Next X

                        If QMax > 0 Then
                            n = n + 1
                            Dim XYTemp As Object
                            XYTemp = New XYDataSeries
                            XYTemp.XValuesSource = Eledum
                            XYTemp.ValuesSource = Qdum
                            XYTemp.Label = WType(j, PNo) & " "
                            XYTemp.ConnectionStrokeThickness = 2
                            XYTemp.ConnectionStroke = WeirColors(j)
                            XYTemp.ConnectionFill = Brushes.Transparent
                            Me.Dischart.Data.Children.Add(XYTemp)
                        End If
                    End If

                Next j

                'Draw known discharge
                i = 0
                ' Unlike the other curves, this search has no step back, so the User curve starts
                ' at the first positive KnownQ rather than at a zero point.
                j = -1
                For X = 0 To PondPts
                    If KnownQ(X, PNo) > 0 Then j = j + 1
                    If j = 0 Then i = X
                Next X

                ReDim Qdum(j)
                ReDim Eledum(j)
                QMax = 0
                For X = 0 To j
                    Eledum(X) = KnownQ(X + i, PNo)
                    Qdum(X) = Ele(X + i, PNo)
                    If Eledum(X) > QMax Then QMax = Eledum(X)
                Next X

                If QMax > 0 Then
                    n = n + 1
                    Dim XYTemp As Object
                    XYTemp = New XYDataSeries
                    XYTemp.XValuesSource = Eledum
                    XYTemp.ValuesSource = Qdum
                    XYTemp.Label = "User"
                    XYTemp.ConnectionStrokeThickness = 2
                    XYTemp.ConnectionStroke = HydColors(n)
                    XYTemp.ConnectionFill = Brushes.Transparent
                    Me.Dischart.Data.Children.Add(XYTemp)
                End If

                'Draw exfil discharge
                i = 0
                ' Exfiltration is trimmed like the outlet curves and is skipped when no point is
                ' positive.
                j = -1
                For X = 0 To PondPts
                    If QExfil(X, PNo) > 0 Then j = j + 1
                    If j = 0 Then i = X
                Next X
                If i > 0 Then
                    i = i - 1
                    j = j + 1
                End If

                ReDim Qdum(j)
                ReDim Eledum(j)
                QMax = 0
                For X = 0 To j
                    Eledum(X) = QExfil(X + i, PNo)
                    Qdum(X) = Ele(X + i, PNo)
                    If Eledum(X) > QMax Then QMax = Eledum(X)
                Next X

                If QMax > 0 Then
                    n = n + 1
                    Dim XYTemp As Object
                    XYTemp = New XYDataSeries
                    XYTemp.XValuesSource = Eledum
                    XYTemp.ValuesSource = Qdum
                    XYTemp.Label = "Exfil"
                    XYTemp.ConnectionStrokeThickness = 2
                    XYTemp.ConnectionStroke = HydColors(n)
                    XYTemp.ConnectionFill = Brushes.Transparent
                    Me.Dischart.Data.Children.Add(XYTemp)
                End If

            End If

            'draw storm event peak discharges
            For PP = 1 To Idf
                ' Peak markers need the period to be active and selected, a positive Qpk, and an
                ' empty MyOrigin.
                If ActiveP(PP) And Report.Frequencies(PP) And Qpk(PHNo, PP) > 0 And MyOrigin = "" Then
                    ' And binds tighter than Or, so this reads (connected And ConnectPond = 1) Or
                    ' (not connected). Unconnected ponds always get peak
                    ' lines; connected ponds get them only on calls where the toggle below has
                    ' left ConnectPond at 1.
                    If PondConnect(PHNo) And ConnectPond = 1 Or _
                       Not PondConnect(PHNo) Then
                        ' Each marker is an L shape through (0, Mel), (Qpk, Mel) and (Qpk,
                        ' Ele(0)). For example, with Qpk = 25, Mel = 104.2 and a bottom of 100, a
                        ' horizontal line at 104.2 runs out to 25, then a vertical line drops to
                        ' 100.
                        ReDim Qdum(2)
                        ReDim Eledum(2)
                        Eledum(0) = 0
                        Qdum(0) = Mel(PHNo, PP)
                        Eledum(1) = Qpk(PHNo, PP)
                        Qdum(1) = Qdum(0)
                        Eledum(2) = Eledum(1)
                        Qdum(2) = Ele(0, PNo)
                        Dim XYTemp As Object
                        XYTemp = New XYDataSeries
                        XYTemp.XValuesSource = Eledum
                        XYTemp.ValuesSource = Qdum
                        XYTemp.Label = GetReturnPeriod(PP) & "-yr  "
                        XYTemp.ConnectionStrokeThickness = 2
                        XYTemp.ConnectionStroke = IDFColors(PP)
                        XYTemp.ConnectionFill = Brushes.Transparent
                        Me.Dischart.Data.Children.Add(XYTemp)
                    End If
                End If
            Next PP


            ' For a connected pond, successive calls alternate. The first call has ConnectPond at
            ' 0, so it draws no peaks, sets ConnectPond to 1 and labels the outflow "may vary".
            ' The next call draws peaks, resets to 0 and uses the plain label. Unconnected ponds
            ' always leave ConnectPond at 0. The toggle also runs when MyOrigin is set, so those
            ' calls move the alternation too.
            If PondConnect(PHNo) And ConnectPond = 0 Then ConnectPond = 1 Else ConnectPond = 0

            ' The total discharge curve Dis is trimmed the same way, keeping one zero point before
            ' the first flow.
            i = 0
            j = -1
            For X = 0 To PondPts
                If Dis(X, PNo) > 0 Then j = j + 1
                If j = 0 Then i = X
            Next X
            If i > 0 Then
                i = i - 1
                j = j + 1
            End If

            ReDim Qdum(j)
            ReDim Eledum(j)
            QMax = 0
            For X = 0 To j
                Eledum(X) = Dis(X + i, PNo)
                Qdum(X) = Ele(X + i, PNo)
                If Eledum(X) > QMax Then QMax = Eledum(X)
            Next X

            If QMax > 0 Then
                Dim XYTemp As Object
                XYTemp = New XYDataSeries
                XYTemp.XValuesSource = Eledum
                XYTemp.ValuesSource = Qdum
                XYTemp.ConnectionStrokeThickness = 5
                If MyOrigin = "" Then
                    XYTemp.ConnectionStroke = PondOutBrush
                    ' The label reads ConnectPond after the toggle, so the "may vary" wording
                    ' appears exactly on the calls that skipped the peak markers.
                    If ConnectPond = 1 Then XYTemp.Label = "Pond Outflow (may vary during routing)" Else XYTemp.Label = "Pond Outflow"
                Else
                    XYTemp.ConnectionStroke = ctlSC
                    XYTemp.Label = "Total Q"
                End If
                XYTemp.ConnectionFill = Brushes.Transparent
                Me.Dischart.Data.Children.Add(XYTemp)
            End If

        End If

        ' Discharge starts at 0 with an automatic maximum. Elevation is fixed from the pond bottom
        ' to the current top of pond, so any point above the top lies outside the view.
        Me.Dischart.View.AxisX.AutoMin = False
        Me.Dischart.View.AxisX.Min = 0
        Me.Dischart.View.AxisX.AutoMax = True

        Me.Dischart.View.AxisY.AutoMin = False
        Me.Dischart.View.AxisY.Min = Ele(0, PNo)
        Me.Dischart.View.AxisY.AutoMax = False
        Me.Dischart.View.AxisY.Max = CurrentTopOfPond(PNo)

        Dim ay As Axis = New Axis
        ay.AxisType = AxisType.Y
        ay.AxisType = AxisType.Y
        ay.IsDependent = True
        ' This dependent far-side axis shows stage as elevation minus the bottom: an elevation of
        ' 104.5 over a bottom of 100 reads as 4.5.
        ay.DependentAxisConverter = Function(Elevation As Double) Elevation - Ele(0, PNo)
        ay.Position = AxisPosition.Far
        ay.Title = "Stage (" & UnitFeet & ")"
        Me.Dischart.View.Axes.Add(ay)

        Me.Dischart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        Me.Dischart.View.AxisX.MinorGridStrokeThickness = 0.5
        Me.Dischart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        Me.Dischart.View.AxisX.MajorGridStrokeDashes = Nothing
        Me.Dischart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        Me.Dischart.View.AxisY.MajorGridStrokeDashes = Nothing

        Me.Dischart.View.AxisX.MajorTickHeight = 6
        Me.Dischart.View.AxisX.MinorTickHeight = 4
        Me.Dischart.View.AxisY.MajorTickHeight = 6
        Me.Dischart.View.AxisY.MinorTickHeight = 4

        Me.Dischart.View.AxisX.Title = "Discharge (" & UnitQ & ")"
        Me.Dischart.View.AxisY.Title = "Elev (" & UnitFeet & ")"

        LineAreaOptions.SetOptimizationRadius(Me.Dischart, 1) 'V4.12.37 turn off optimization

        ' The legend is made visible even on calls where the chart itself is hidden below.
        Me.Dislegend.Visibility = System.Windows.Visibility.Visible

        'should we show the chart?
        If Rv(PNo) = "" Then
            Me.Dischart.Visibility = System.Windows.Visibility.Hidden
        Else
            Me.Dischart.Visibility = System.Windows.Visibility.Visible
        End If

        ' The chart type is set to LineXY before EndUpdate, so each series is drawn as connected
        ' XY points.
        Me.Dischart.ChartType = ChartType.LineXY
        Me.Dischart.EndUpdate()

    End Sub
#End Region

End Class
