' Builds the stage-storage chart for pond PNo, with storage on X and elevation on Y, by resetting
' Stagechart and adding XY series between BeginUpdate and EndUpdate. Series are added in a set
' order: one peak marker per active frequency, then each storage component's curve, then a
' top-of-pond line, then chamber and stone levels for storage type 2. Component curves are taken
' in order of their first elevation, and each is shifted right by the volume of the components
' drawn before it. The running total sets the width of the horizontal level lines. The volume at
' each chamber level comes from PondCalcs.GetVolFromStage.
Imports C1.WPF.C1Chart
Imports System.Windows
Imports System.Windows.Media

Partial Public Class PondReportWindow
    Inherits Window

    Sub PlotStageStorage(ByVal PNo As Integer, ByVal StorageIndex As Integer)

        'This routine is designed to draw a stage-storage curve for pond routing
        Stagechart.Reset(True)
        ' BeginUpdate is paired with the EndUpdate at the end of the routine, so the chart redraws
        ' once after all series and axes are set rather than after each addition.
        Stagechart.BeginUpdate()
        Dim PipeCrossInvert As Single = 0
        Dim PipeMaxStorage As Single = 0
        ' Ind is first the frequency index and then reused as the component index. Its value after
        ' the component loop is read again by the axis-title test.
        Dim Ind As Integer = 0
        ' Pts keeps the point count of the last component that passed the storage-type check, and
        ' the axis-title test reads it again after the loop.
        Dim Pts As Integer
        Dim Elevations(3) As Single
        For x = 0 To 3
            ' Row 0 of Elev holds each component's lowest elevation, and sorting these gives the
            ' order in which the curves are stacked.
            Elevations(x) = Elev(x, 0, PNo)
        Next
        Array.Sort(Elevations)
        ' Maps each sorted slot back to its component index. When two components share a first
        ' elevation, each slot takes an index not already taken by an earlier slot.
        Dim ElevationIndex(3) As Integer
        For y = 0 To 3
            For x = 0 To 3
                ' IndexOf searches only the first y slots. The inner loop does not stop on a
                ' match, so the last free component wins. With first elevations 98, 95, 95, 100,
                ' the sorted values are 95, 95, 98, 100, which gives ElevationIndex = 2, 1, 0, 3.
                If Elev(x, 0, PNo) = Elevations(y) And Array.IndexOf(ElevationIndex, x, 0, y) < 0 Then
                    ElevationIndex(y) = x
                End If
            Next
        Next
        For Ind = 1 To Idf
            ' A frequency gets a marker only if it is active, selected in the report and has a
            ' peak storage above zero. These tests index by PHNo, while the pond geometry below
            ' uses PNo.
            If ActiveP(Ind) And Report.Frequencies(Ind) And Mstor(PHNo, Ind) > 0 Then
                ' For interconnected ponds the upper pond, Rn, has the InMEL/InMSTOR peaks and the
                ' lower pond the Mel/Mstor ones; the report calls this once per storage type.
                If PondConnect(PHNo) And PNo = Rn(PHNo) Then
                    PipeCrossInvert = InMEL(PHNo, Ind)
                    PipeMaxStorage = InMSTOR(PHNo, Ind)
                Else
                    PipeCrossInvert = Mel(PHNo, Ind)
                    PipeMaxStorage = Mstor(PHNo, Ind)
                End If

                ' Each marker is an L of three points: it runs across at the peak elevation from
                ' zero storage, then drops at peak storage to the pond bottom Ele(0, PNo). For a
                ' peak of 102.4 at 5000, with a bottom of 98, the points are (0, 102.4), (5000,
                ' 102.4) and (5000, 98).
                Dim Elevs(2) As Single
                Dim Capacities(2) As Single
                Capacities(0) = 0
                Elevs(0) = PipeCrossInvert
                Capacities(1) = PipeMaxStorage
                Elevs(1) = Elevs(0)
                Capacities(2) = Capacities(1)
                Elevs(2) = Ele(0, PNo)

                ' The series is typed as Object, so the property assignments below are late-bound.
                Dim xy As Object = New XYDataSeries
                xy.XValuesSource = Capacities
                xy.ValuesSource = Elevs
                xy.Label = (GetReturnPeriod(Ind) & "-yr  ")
                xy.ConnectionStrokeThickness = 2
                xy.ConnectionStroke = IDFColors(Ind)
                xy.ConnectionFill = Brushes.Transparent
                Stagechart.Data.Children.Add(xy)
            End If
        Next

        Dim TotalCapacity As Single = 0
        For y = 0 To 3
            Ind = ElevationIndex(y)
            ' A component is drawn only when both its own storage-type flag and the flag at
            ' StorageIndex are set for this pond.
            If StorageType(Ind, PNo) And StorageType(StorageIndex, PNo) Then
                Dim Elevs As Single()
                Dim Capacities As Single()
                Pts = 0
                ' Pts counts the rows with positive storage. Row 0 is normally zero, so indices 0
                ' to Pts cover the base row plus every positive row.
                For x = 0 To Grows
                    If Ts(Ind, x, PNo) > 0 Then
                        Pts += 1
                    End If
                Next
                ' ReDim bounds are inclusive, so these arrays hold Pts + 1 points.
                ReDim Elevs(Pts)
                ReDim Capacities(Pts)
                Dim Max As Single = 0
                For x = 0 To Pts
                    ' Each curve starts at the volume already stacked below it. With TotalCapacity
                    ' at 400 and rows 0, 100 and 250, the X values become 400, 500 and 650, and
                    ' the total then grows by 250.
                    Capacities(x) = Ts(Ind, x, PNo) + TotalCapacity
                    Elevs(x) = Elev(Ind, x, PNo)
                    If Capacities(x) > Max Then Max = Capacities(x)
                Next
                TotalCapacity += Ts(Ind, Pts, PNo)
                ' Max includes the stacked offset, so a component with no volume of its own is
                ' still drawn when earlier components added capacity.
                If Max > 0 Then
                    Dim xy As Object = New XYDataSeries
                    xy.XValuesSource = Capacities
                    xy.ValuesSource = Elevs
                    xy.Label = PondCalcs.GetStorageType(Ind)
                    xy.ConnectionStrokeThickness = 4
                    ' The colour is chosen by sorted position y, not by component index, so
                    ' colours follow stacking order.
                    xy.ConnectionStroke = HydColors(y + 1)
                    xy.ConnectionFill = Brushes.Transparent
                    Stagechart.Data.Children.Add(xy)
                End If
            End If
        Next

        ' The top-of-pond line is horizontal and spans zero to the full stacked volume.
        Dim WeirElevs(1) As Single
        Dim WeirCapacities(1) As Single
        WeirCapacities(0) = 0
        WeirElevs(0) = CurrentTopOfPond(PNo)
        WeirCapacities(1) = TotalCapacity
        WeirElevs(1) = CurrentTopOfPond(PNo)
        ' The line is drawn only when there is stacked volume and the pond is encased.
        If WeirCapacities(1) > 0 And UGEncasement(PNo) Then
            Dim WeirLine As Object = New XYDataSeries
            WeirLine.XValuesSource = WeirCapacities
            WeirLine.ValuesSource = WeirElevs
            WeirLine.Label = "Top of Pond"
            WeirLine.ConnectionStrokeThickness = 4
            WeirLine.ConnectionStroke = Brushes.DarkGoldenrod
            WeirLine.ConnectionFill = Brushes.Transparent
            Stagechart.Data.Children.Add(WeirLine)
        End If

        ''''''''Draw some detailed elevations

        If StorageType(2, PNo) And UGByManuf(PNo) Then
            'Draw Stone Top and Bottom in Chamber
            Dim CT(2) As Single
            Dim CC(2) As Single
            CC(0) = 0
            ' UGBelow and UGRise are divided by InchesPerFt before being added to the encasement
            ' elevation. With 100, 6 and 30 and InchesPerFt at 12, the top of the chamber is 100 +
            ' 0.5 + 2.5 = 103.
            CT(0) = UGEncElev(PNo) + UGBelow(PNo) / InchesPerFt + UGRise(PNo) / InchesPerFt
            CC(1) = PondCalcs.GetVolFromStage(CT(0), PNo)
            CT(1) = CT(0)
            CC(2) = CC(1)
            CT(2) = Ele(0, PNo)

            ' This marker depends on the stacked total. The invert marker below depends on its own
            ' volume.
            If WeirCapacities(1) > 0 Then
                Dim xu As Object = New XYDataSeries
                xu.XValuesSource = CC
                xu.ValuesSource = CT
                xu.Label = "Top of Chamber"
                xu.ConnectionStrokeThickness = 4
                xu.ConnectionStroke = ChamberColor
                xu.ConnectionFill = Brushes.Transparent
                Stagechart.Data.Children.Add(xu)
            End If

            Dim CTa(2) As Single
            Dim CCa(2) As Single
            CCa(0) = 0
            CTa(0) = UGEncElev(PNo) + UGBelow(PNo) / InchesPerFt
            CCa(1) = PondCalcs.GetVolFromStage(CTa(0), PNo)
            CTa(1) = CTa(0)
            CCa(2) = CCa(1)
            CTa(2) = Ele(0, PNo)
            If CCa(1) > 0 Then
                Dim xua As Object = New XYDataSeries
                xua.XValuesSource = CCa
                xua.ValuesSource = CTa
                xua.Label = "Invert of Chamber"
                xua.ConnectionStrokeThickness = 4
                xua.ConnectionStroke = ChamberColor
                xua.ConnectionFill = Brushes.Transparent
                Stagechart.Data.Children.Add(xua)
            End If
            Dim CT1(1) As Single
            Dim CC1(1) As Single
            CC1(0) = 0
            ' The top of the stone adds the stone above the chamber, and it is drawn flat across
            ' the whole stacked volume, not as an L.
            CT1(0) = UGEncElev(PNo) + (UGBelow(PNo) + UGRise(PNo) + UGAbove(PNo)) / InchesPerFt
            CC1(1) = TotalCapacity
            CT1(1) = CT1(0)

            If CC1(1) > 0 Then
                Dim xu1 As Object = New XYDataSeries
                xu1.XValuesSource = CC1
                xu1.ValuesSource = CT1
                xu1.Label = "Top Stone"
                xu1.ConnectionStrokeThickness = 4
                xu1.ConnectionStroke = Brushes.Gray
                xu1.ConnectionFill = Brushes.Transparent
                Stagechart.Data.Children.Add(xu1)
            End If
            Dim CT2(1) As Single
            Dim CC2(1) As Single
            CC2(0) = 0
            CT2(0) = UGEncElev(PNo)
            CC2(1) = TotalCapacity
            CT2(1) = CT2(0)
            If CC2(1) > 0 Then
                Dim xu2 As Object = New XYDataSeries
                xu2.XValuesSource = CC2
                xu2.ValuesSource = CT2
                xu2.Label = "Bottom Stone"
                ' Bottom Stone uses a thicker stroke than the other lines, though it shares their
                ' colour.
                xu2.ConnectionStrokeThickness = 8
                xu2.ConnectionStroke = Brushes.Gray
                xu2.ConnectionFill = Brushes.Transparent
                Stagechart.Data.Children.Add(xu2)
            End If
        ElseIf StorageType(2, PNo) And Not UGByManuf(PNo) And UGEncasement(PNo) Then

            Dim I2 As Object = New DoubleCollection
            I2.Add(4)
            I2.Add(4)
            Dim I As Object = New DoubleCollection
            I.Add(2)
            I.Add(2)

            Dim CT(2) As Single
            Dim CC(2) As Single
            CC(0) = 0
            ' In this branch UGRise is added to UGInv without the inch conversion used in the
            ' manufacturer branch.
            CT(0) = UGInv(PNo) + UGRise(PNo)
            CC(1) = PondCalcs.GetVolFromStage(CT(0), PNo)
            CT(1) = CT(0)
            CC(2) = CC(1)
            CT(2) = Ele(0, PNo)
            If WeirCapacities(1) > 0 Then
                Dim xu As Object = New XYDataSeries
                xu.XValuesSource = CC
                xu.ValuesSource = CT
                ' A nonzero slope means the chamber has distinct downstream and upstream ends, so
                ' the labels change to Dn/Up.
                If UGSlope(PNo) <> 0 Then
                    xu.Label = "Top Chamber Dn"
                Else
                    xu.Label = "Top Chamber"
                End If
                xu.ConnectionStrokeThickness = 3
                xu.ConnectionStroke = Brushes.SlateGray
                xu.ConnectionFill = Brushes.Transparent
                Stagechart.Data.Children.Add(xu)
            End If

            If UGSlope(PNo) <> 0 Then
                Dim CT1(2) As Single
                Dim CC1(2) As Single
                CC1(0) = 0
                ' UGSlope is applied as a percent of UGLength. A length of 100 at a slope of 0.5
                ' raises the upstream end by 100 × 0.5 × 0.01 = 0.5.
                CT1(0) = UGInv(PNo) + UGRise(PNo) + UGLength(PNo) * UGSlope(PNo) * 0.01
                CC1(1) = PondCalcs.GetVolFromStage(CT1(0), PNo)
                CT1(1) = CT1(0)
                CC1(2) = CC1(1)
                CT1(2) = Ele(0, PNo)
                If WeirCapacities(1) > 0 Then
                    Dim xu1 As Object = New XYDataSeries
                    xu1.XValuesSource = CC1
                    xu1.ValuesSource = CT1
                    xu1.Label = "Top Chamber Up"
                    xu1.ConnectionStrokeThickness = 2
                    xu1.ConnectionStrokeDashes = I
                    xu1.ConnectionStroke = Brushes.Black
                    xu1.ConnectionFill = Brushes.Transparent
                    Stagechart.Data.Children.Add(xu1)
                End If
            End If

            Dim CT2(2) As Single
            Dim CC2(2) As Single
            CC2(0) = 0
            CT2(0) = UGInv(PNo)
            CC2(1) = PondCalcs.GetVolFromStage(CT2(0), PNo)
            CT2(1) = CT2(0)
            CC2(2) = CC2(1)
            CT2(2) = Ele(0, PNo)
            If CC2(1) > 0 Then
                Dim xu2 As Object = New XYDataSeries
                xu2.XValuesSource = CC2
                xu2.ValuesSource = CT2
                If UGSlope(PNo) <> 0 Then
                    xu2.Label = "Inv Chamber Dn"
                Else
                    xu2.Label = "Inv Chamber"
                End If
                xu2.ConnectionStrokeThickness = 3
                xu2.ConnectionStroke = Brushes.SlateGray
                xu2.ConnectionFill = Brushes.Transparent
                Stagechart.Data.Children.Add(xu2)
            End If

            If UGSlope(PNo) <> 0 Then
                Dim CT3(2) As Single
                Dim CC3(2) As Single
                CC3(0) = 0
                CT3(0) = UGInv(PNo) + UGLength(PNo) * UGSlope(PNo) * 0.01
                CC3(1) = PondCalcs.GetVolFromStage(CT3(0), PNo)
                CT3(1) = CT3(0)
                CC3(2) = CC3(1)
                CT3(2) = Ele(0, PNo)
                If WeirCapacities(1) > 0 Then
                    Dim xu3 As Object = New XYDataSeries
                    xu3.XValuesSource = CC3
                    xu3.ValuesSource = CT3
                    xu3.Label = "Inv Chamber Up"
                    xu3.ConnectionStrokeThickness = 2
                    xu3.ConnectionStrokeDashes = I2
                    xu3.ConnectionStroke = Brushes.Black
                    xu3.ConnectionFill = Brushes.Transparent
                    Stagechart.Data.Children.Add(xu3)
                End If
            End If

        End If

        Dim ElevationAxis As New Axis()

        ElevationAxis.AxisType = AxisType.Y
        ElevationAxis.AxisType = AxisType.Y
        ElevationAxis.IsDependent = True
        ' This secondary axis is dependent: the converter computes each of its labels from the
        ' primary axis value through GetElevFromStorage for this pond.
        ElevationAxis.DependentAxisConverter = New AxisConverter(Function(Elevation As Double) GetElevFromStorage(Elevation, PNo))
        ' Far places the axis on the opposite side from the main elevation axis.
        ElevationAxis.Position = AxisPosition.Far
        ' Ind and Pts still hold values from the last pass of the component loop. When the stacked
        ' total equals that component's final storage, the title reads Stage; otherwise it reads
        ' Total Stage.
        If TotalCapacity = Ts(Ind, Pts, PNo) Then
            ElevationAxis.Title = "Stage (" & UnitFeet & ")"
        Else
            ElevationAxis.Title = "Total Stage (" & UnitFeet & ")"
        End If

        Stagechart.View.Axes.Add(ElevationAxis)

        Stagechart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        Stagechart.View.AxisX.MinorGridStrokeThickness = 0.5
        Stagechart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        Stagechart.View.AxisX.MajorGridStrokeDashes = Nothing
        Stagechart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        Stagechart.View.AxisY.MajorGridStrokeDashes = Nothing
        Stagechart.View.AxisX.MajorTickHeight = 6
        Stagechart.View.AxisX.MinorTickHeight = 4
        Stagechart.View.AxisY.MajorTickHeight = 6
        Stagechart.View.AxisY.MinorTickHeight = 4
        Stagechart.View.AxisX.Title = "Total Storage (" & UnitVol & ")"
        Stagechart.View.AxisY.Title = "Elev (" & UnitFeet & ")"
        LineAreaOptions.SetOptimizationRadius(Stagechart, 1)
        Stagelegend.Visibility = Windows.Visibility.Visible
        ' The chart is hidden when Rv(PNo) is empty, but the series are still built.
        If Rv(PNo) = "" Then
            Stagechart.Visibility = Windows.Visibility.Hidden
        Else
            Stagechart.Visibility = Windows.Visibility.Visible
        End If
        Stagechart.ChartType = ChartType.XYPlot
        ' This closes the batch opened by BeginUpdate, and the chart renders here.
        Stagechart.EndUpdate()
    End Sub

End Class
