Imports System.Windows
Imports System.Windows.Media
Imports C1.WPF.C1Chart

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Sub PlotStageStorage()

        Dim j, NPts, Jelev() As Integer
        Dim ElevArray(), StageTargetArray(), StorageTargetArray() As Single
        Dim StorageArray(), StageArray() As Single
        Dim ColorsOK As Boolean
        Dim DS As Object
        Dim StageAxis As C1.WPF.C1Chart.Axis
        Dim TotalStor As Single
        Dim StorInterval As Integer
        Dim temp As Single

        Dim MyBrush(4) As SolidColorBrush
        For X = 1 To 4
            MyBrush(X) = New SolidColorBrush()
        Next
        MyBrush(1).Color = Colors.DarkGreen
        MyBrush(1).Opacity = 0.8
        MyBrush(2).Color = Colors.ForestGreen
        MyBrush(2).Opacity = 0.8
        MyBrush(3).Color = Colors.LightGreen
        MyBrush(3).Opacity = 0.8
        MyBrush(4).Color = Colors.YellowGreen
        MyBrush(4).Opacity = 0.8

        Pond2DChart.Reset(True) 'clears all chart elements
        ' All series and axis changes are made between BeginUpdate and EndUpdate, so the chart
        ' lays out once.
        Pond2DChart.BeginUpdate()

        'sort levels into order
        ReDim ElevArray(3)
        For X = 0 To 3
            ElevArray(X) = Elev(X, 0, Rno)
        Next
        Array.Sort(ElevArray)
        ReDim Jelev(3)
        ' Jelev(Y) holds the type index whose bottom elevation is the Y-th lowest, so the series
        ' are stacked from the lowest base upward.
        For Y = 0 To 3
            For X = 0 To 3
                If Elev(X, 0, Rno) = ElevArray(Y) Then Jelev(Y) = X
            Next
        Next

        Dim nser As Integer = 0
        Dim ssum As Single = 0
        For Y = 0 To 3
            j = Jelev(Y)
            ' A type is drawn only when it is enabled and the currently selected type is also
            ' enabled. If the selected type is off, nothing is stacked and ssum stays 0.
            If StorageType(j, Rno) And StorageType(StorageIndex, Rno) Then
                NPts = 0
                ' NPts counts rows with positive volume. The loop below then uses rows 0 to NPts,
                ' so row 0 is kept even when it holds zero volume.
                For X = 0 To Grows
                    If Ts(j, X, Rno) > 0 Then NPts += 1
                Next
                ReDim StorageArray(NPts)
                ReDim StageArray(NPts)
                TotalStor = 0
                For X = 0 To NPts
                    ' StageArray receives cumulative volume (X axis) and StorageArray receives
                    ' elevation (Y axis). Adding ssum stacks this type after the lower ones. If
                    ' the types below total 5000, this type's rows of 0 and 1200 plot at 5000 and
                    ' 6200.
                    StageArray(X) = Ts(j, X, Rno) + ssum
                    StorageArray(X) = Elev(j, X, Rno)
                    If StageArray(X) > TotalStor Then TotalStor = StageArray(X)
                Next
                '               first pt may be zero area, so next line needed for subsequent data
                ssum += Ts(j, NPts, Rno)

                ' nser only counts drawn series. It runs from 1 to at most 4, which matches
                ' MyBrush(1 to 4); MyBrush(0) is never assigned.
                If TotalStor > 0 Then
                    nser += 1
                    DS = New C1.WPF.C1Chart.XYDataSeries()
                    DS.XValuesSource = StageArray
                    DS.ValuesSource = StorageArray
                    DS.Label = GetStorageType(j)
                    DS.ConnectionStrokeThickness = 6
                    DS.ConnectionStroke = MyBrush(nser)
                    Pond2DChart.Data.Children.Add(DS)
                End If
            End If
        Next Y

        ' Each target is an L shape: from zero volume across at the target elevation to the
        ' required volume, then down to the pond bottom Ele(0). StageTarget is a depth above
        ' Ele(0), so Ele(0) is added.
        If ShowStageTargets And ssum > 0 Then
            StorInterval = Idf
            For Y = 1 To StorInterval
                ReDim StageTargetArray(2)
                ReDim StorageTargetArray(2)

                StorageTargetArray(0) = 0
                StageTargetArray(0) = StageTarget(Y, Rno) + Ele(0, Rno)

                StorageTargetArray(1) = ReqStor(Y, Rno)
                StageTargetArray(1) = StageTargetArray(0)

                StorageTargetArray(2) = StorageTargetArray(1)
                StageTargetArray(2) = Ele(0, Rno)

                If (ReqStor(Y, Rno) > 0) And (StageTarget(Y, Rno) > 0) Then
                    DS = New C1.WPF.C1Chart.XYDataSeries()
                    DS.XValuesSource = (StorageTargetArray)
                    DS.ValuesSource = (StageTargetArray)
                    DS.Label = "Req Stor " + GetReturnPeriod(Y) + "-yr"
                    Dim DoubleCollection1 As Object = New System.Windows.Media.DoubleCollection()
                    DoubleCollection1.Add(2)
                    DoubleCollection1.Add(2)
                    DS.ConnectionStrokeThickness = 2
                    DS.ConnectionStroke = IDFColors(Y)
                    Pond2DChart.Data.Children.Add(DS)
                End If
            Next Y
        End If

        ColorsOK = False
        If ssum > 0 Then
            For Y = 1 To 2
                temp = GetFSPStage(FSpVol(Y, Rno), Rno) 'finds actual stage using stor array
                ReDim StageTargetArray(2)
                ReDim StorageTargetArray(2)

                StorageTargetArray(0) = 0
                ' temp is added to Ele(0), so it is treated as a depth above the pond bottom, like
                ' StageTarget.
                StageTargetArray(0) = temp + Ele(0, Rno)

                StorageTargetArray(1) = FSpVol(Y, Rno)
                StageTargetArray(1) = StageTargetArray(0)

                StorageTargetArray(2) = StorageTargetArray(1)
                StageTargetArray(2) = Ele(0, Rno)

                ' A level is skipped when its volume is zero or no positive stage is found for it.
                If (FSpVol(Y, Rno) > 0) And (temp > 0) Then
                    DS = New C1.WPF.C1Chart.XYDataSeries()
                    DS.XValuesSource = (StorageTargetArray)
                    DS.ValuesSource = (StageTargetArray)
                    DS.Label = FSpDescr(Y, Rno)
                    DS.ConnectionStrokeThickness = 3
                    If Y = 1 Then
                        DS.ConnectionStroke = HGLColors(6)
                    Else
                        DS.ConnectionStroke = HGLColors(2)
                    End If
                    Pond2DChart.Data.Children.Add(DS)
                    ColorsOK = True
                End If
            Next Y
        End If

        ReDim StageTargetArray(1)
        ReDim StorageTargetArray(1)

        StorageTargetArray(0) = 0
        StageTargetArray(0) = CurrentTopOfPond(Rno)

        StorageTargetArray(1) = ssum
        StageTargetArray(1) = CurrentTopOfPond(Rno)

        If StorageTargetArray(1) > 0 Then
            DS = New C1.WPF.C1Chart.XYDataSeries()
            DS.XValuesSource = (StorageTargetArray)
            DS.ValuesSource = (StageTargetArray)
            DS.ConnectionStrokeThickness = 4
            DS.ConnectionStroke = Brushes.DarkGoldenrod
            DS.Label = "Top of Pond"

            ' For a manufacturer chamber, Top of Pond is left out when it lands exactly on the Top
            ' Stone elevation drawn below, so two lines do not overlap at one level.
            If StorageType(2, Rno) And UGByManuf(Rno) Then 'standard size each plotted
                ' UGBelow, UGRise and UGAbove are divided by InchesPerFt before being added to the
                ' elevation. If InchesPerFt is 12, then 6 + 30 + 6 gives 3.5 above UGEncElev.
                Dim Z As Single = UGEncElev(Rno) + (UGBelow(Rno) + UGRise(Rno) + UGAbove(Rno)) / InchesPerFt
                If Z <> CurrentTopOfPond(Rno) Then
                    Pond2DChart.Data.Children.Add(DS)
                End If
            Else
                Pond2DChart.Data.Children.Add(DS)
            End If
        End If

        If StorageType(2, Rno) And UGByManuf(Rno) Then  'ok if manufacturer specified chamber
            GetChamberBrush(UGModel(Rno))

            ReDim StageTargetArray(1)
            ReDim StorageTargetArray(1)

            StorageTargetArray(0) = 0
            ' Chamber levels from the bottom up: Bottom Stone is UGEncElev, Invert adds UGBelow,
            ' Top of Chamber adds UGRise, and Top Stone adds UGAbove.
            StageTargetArray(0) = UGEncElev(Rno) + UGBelow(Rno) / InchesPerFt + UGRise(Rno) / InchesPerFt

            StorageTargetArray(1) = ssum
            StageTargetArray(1) = StageTargetArray(0)

            If StorageTargetArray(1) > 0 Then
                DS = New C1.WPF.C1Chart.XYDataSeries()
                DS.XValuesSource = (StorageTargetArray)
                DS.ValuesSource = (StageTargetArray)
                DS.Label = "Top of Chamber"
                DS.ConnectionStrokeThickness = 6
                DS.ConnectionStroke = ChamberColor
                Pond2DChart.Data.Children.Add(DS)
            End If

            'constant pipe invert line
            ReDim StageTargetArray(1)
            ReDim StorageTargetArray(1)

            StorageTargetArray(0) = 0
            StageTargetArray(0) = UGEncElev(Rno) + UGBelow(Rno) / InchesPerFt

            StorageTargetArray(1) = ssum
            StageTargetArray(1) = StageTargetArray(0)

            If StorageTargetArray(1) > 0 Then
                DS = New C1.WPF.C1Chart.XYDataSeries()
                DS.XValuesSource = (StorageTargetArray)
                DS.ValuesSource = (StageTargetArray)
                DS.Label = "Invert of Chamber"
                DS.ConnectionStrokeThickness = 6
                DS.ConnectionStroke = ChamberColor
                Pond2DChart.Data.Children.Add(DS)
            End If

            ReDim StageTargetArray(1)
            ReDim StorageTargetArray(1)

            StorageTargetArray(0) = 0
            StageTargetArray(0) = UGEncElev(Rno) + (UGBelow(Rno) + UGRise(Rno) + UGAbove(Rno)) / InchesPerFt

            StorageTargetArray(1) = ssum
            StageTargetArray(1) = StageTargetArray(0)

            If StorageTargetArray(1) > 0 Then
                DS = New C1.WPF.C1Chart.XYDataSeries()
                DS.XValuesSource = (StorageTargetArray)
                DS.ValuesSource = (StageTargetArray)
                DS.Label = "Top Stone"
                DS.ConnectionStrokeThickness = 6
                DS.ConnectionStroke = Brushes.Gray
                Pond2DChart.Data.Children.Add(DS)
            End If

            ReDim StageTargetArray(1)
            ReDim StorageTargetArray(1)

            StorageTargetArray(0) = 0
            StageTargetArray(0) = UGEncElev(Rno)

            StorageTargetArray(1) = ssum
            StageTargetArray(1) = StageTargetArray(0)

            If StorageTargetArray(1) > 0 Then
                DS = New C1.WPF.C1Chart.XYDataSeries()
                DS.XValuesSource = (StorageTargetArray)
                DS.ValuesSource = (StageTargetArray)
                DS.Label = "Bottom Stone"
                DS.ConnectionStrokeThickness = 12
                DS.ConnectionStroke = Brushes.Gray
                Pond2DChart.Data.Children.Add(DS)
            End If

        End If

        StageAxis = New C1.WPF.C1Chart.Axis()
        StageAxis.AxisType = AxisType.Y
        StageAxis.AxisType = AxisType.Y
        StageAxis.IsDependent = True
        ' The far axis shows elevation minus Ele(0), that is, stage above the pond bottom. With
        ' Ele(0) = 100, an elevation of 104.5 reads 4.5.
        StageAxis.DependentAxisConverter = New C1.WPF.C1Chart.AxisConverter(Function(x) x - Ele(0, Rno))

        StageAxis.Position = AxisPosition.Far
        If ssum = Ts(j, NPts, Rno) Then
            StageAxis.Title = "Stage (" + UnitFeet + ")"
        Else
            StageAxis.Title = "Total Stage (" + UnitFeet + ")"
        End If
        Pond2DChart.View.Axes.Add(StageAxis)
        Pond2DChart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        Pond2DChart.View.AxisX.MinorGridStrokeThickness = 0.5
        Pond2DChart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        Pond2DChart.View.AxisX.MajorGridStrokeDashes = Nothing
        Pond2DChart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        Pond2DChart.View.AxisY.MajorGridStrokeDashes = Nothing
        Pond2DChart.View.AxisX.MajorTickHeight = 6
        Pond2DChart.View.AxisX.MinorTickHeight = 4
        Pond2DChart.View.AxisY.MajorTickHeight = 6
        Pond2DChart.View.AxisY.MinorTickHeight = 4
        Pond2DChart.View.AxisX.Title = "Total Storage (" + UnitVol + ")"
        Pond2DChart.View.AxisY.Title = "Elev (" + UnitFeet + ")"
        C1.WPF.C1Chart.LineAreaOptions.SetOptimizationRadius(Pond2DChart, 1.0)
        Pond2DLegend.Visibility = Windows.Visibility.Visible

        ' A blank name hides the chart. The title is still set and depends only on ssum.
        If Rv(Rno) = "" Then
            Pond2DChart.Visibility = Windows.Visibility.Hidden
        Else
            Pond2DChart.Visibility = Windows.Visibility.Visible
        End If
        Pond2DChartTitle.Text = Rv(Rno) + " - Stage-Storage"
        Pond2DChartTitle.Text = Pond2DChartTitle.Text + " | Total Stor = " + Format(ssum, FormatVol(ssum)) + " " + UnitVol
        If ssum > 0 Then
            Pond2DChartTitle.Visibility = Windows.Visibility.Visible
        Else
            Pond2DChartTitle.Visibility = Windows.Visibility.Hidden
        End If

        Pond2DChart.ChartType = ChartType.ScatterLine
        Pond2DChart.EndUpdate()

    End Sub

    Private Sub PondClearBut_Click(sender As Object, e As RoutedEventArgs) _
Handles PondClearBut.Click

        Dim Z As String = ""
        Select Case StorageIndex
            Case 0
                Z = "Contours"
            Case 1
                Z = "Trapezoid"
            Case 2
                Z = "Underground Chambers"
            Case 3
                Z = "Manual Pond"
        End Select
        Dim result As Object = MessageBox.Show("Clear " + Z + " Data?", _
                                  "Clear Inputs", MessageBoxButton.YesNo, _
                                  MessageBoxImage.Question)
        If result = MessageBoxResult.No Then Exit Sub

        ' Each case resets only its own type's inputs. The voids defaults are 100 for contours and
        ' trapezoid and 40 for chambers.
        Select Case StorageIndex
            Case 0
                CBtmElev(Rno) = 0
                CVoids(Rno) = 100
                StorageType(StorageIndex, Rno) = False
                Elev(StorageIndex, 0, Rno) = CBtmElev(Rno)
            Case 1
                BtmBtmElev(Rno) = 0
                BtmLength(Rno) = 0
                BtmWidth(Rno) = 0
                BtmSS(Rno) = 0
                BtmDepth(Rno) = 0
                BtmVoids(Rno) = 100
                StorageType(StorageIndex, Rno) = False
                Elev(StorageIndex, 0, Rno) = BtmBtmElev(Rno)
            Case 2
                UGInv(Rno) = 0 '=2u
                UGRise(Rno) = 0 '=2c
                UGSpan(Rno) = 0 '=2h
                UGLength(Rno) = 0 '=2e
                Nb(Rno) = 0 '=2i
                UGSlope(Rno) = 0 '=2o
                Header(Rno) = False
                UGEncasement(Rno) = False '=2p
                UGEncElev(Rno) = 0 '=2j
                UGEncWidth(Rno) = 0 '=2k
                UGEncHt(Rno) = 0 '=2l
                UGVoids(Rno) = 40
                StorageType(StorageIndex, Rno) = False
                Elev(StorageIndex, 0, Rno) = 0
                UGRows(Rno) = 0 '=2q
                UGModel(Rno) = 0 '=2m
                UGSpacing(Rno) = 0
                UGAbove(Rno) = 0
                UGBelow(Rno) = 0
                UGSides(Rno) = 0
                UGEnds(Rno) = 0
                UGChStor(Rno) = 0
                ' UGModel has just been set to 0, so specs are loaded for model 0.
                If UGByManuf(Rno) Then GetChamberSpecs(UGModel(Rno)) 'no default
            Case 3
                MBtmElev(Rno) = 0
                StorageType(StorageIndex, Rno) = False
                Elev(StorageIndex, 0, Rno) = MBtmElev(Rno)
        End Select
        ' All Grows+1 table rows of the cleared type are zeroed, not only the used rows.
        For X = 0 To Grows
            Stg(StorageIndex, X, Rno) = 0
            Elev(StorageIndex, X, Rno) = 0
            Cnt(StorageIndex, X, Rno) = 0
            Ins(StorageIndex, X, Rno) = 0
            Ts(StorageIndex, X, Rno) = 0
        Next
        StorageIndex = -1
        ' The first remaining enabled type in index order becomes current and its button is
        ' checked.
        For X = 0 To 3
            If StorageType(X, Rno) Then
                StorageIndex = X
                Select Case X
                    Case 0
                        PondContoursBut.IsChecked = True
                    Case 1
                        PondTrapezoidBut.IsChecked = True
                    Case 2
                        PondChambersBut.IsChecked = True
                    Case 3
                        PondManualBut.IsChecked = True
                End Select
                Exit For
            End If
        Next
        HighlightPondButs()
        ' With no type left, the window falls back to contours and clears the pond top. It then
        ' rebuilds the input, table and plot.
        If StorageIndex = -1 Then
            StorageIndex = 0

            CurrentTopOfPond(Rno) = 0

            PondChambersBut.IsChecked = False
            PondManualBut.IsChecked = False
            PondTrapezoidBut.IsChecked = False
            PondContoursBut.IsChecked = True
            StorageIndex = 0
            SetupPondInput()
            SetupPondTable()
            PlotStageStorage()
            DoneBut.IsEnabled = True
            DoneBut.Content = "Apply Contours"
        End If
        ' This runs on both paths so the derived values follow the cleared inputs, and the project
        ' is marked for saving.
        ComputeIntermediate()
        INeedSaved.ProjectFile = True
    End Sub
    ''' <summary>
    ''' Converts a volume to a stage above Ele(0) by linear interpolation in Acst and Ele. With Acst
    ''' 1000 and 3000 at Ele 101 and 102, and Ele(0) = 100, a volume of 2000 gives 1.5. A volume of
    ''' zero or less returns 0.
    ''' </summary>
    Function GetFSPStageOld(ByVal fspvol As Single) As Single

        'Rno is set before calling this functions
        Dim jvol, dj, datop As Single

        If fspvol > 0 Then

            For X = 1 To PondPts
                ' This stops at the first row whose volume exceeds fspvol. The segment used is
                ' from row X-1 to row X.
                If Acst(X, Rno) > fspvol Then Exit For
            Next X

            ' When no row exceeds fspvol, the last segment is used, so the result is extrapolated
            ' past the table.
            If X > PondPts Then X = PondPts 'should not ever happen but just in case

            'need to convert vol to elev
            dj = Acst(X, Rno) - Acst(X - 1, Rno)
            datop = Ele(X, Rno) - Ele(X - 1, Rno)
            ' A flat or falling volume segment would divide by zero or less, so the upper
            ' elevation is taken instead.
            If dj > 0 Then
                jvol = datop * (fspvol - Acst(X - 1, Rno)) / dj + Ele(X - 1, Rno)
            Else
                jvol = Ele(X, Rno)
            End If

            jvol = jvol - Ele(0, Rno)

            Return jvol

        Else
            Return 0
        End If

    End Function
    ''' <summary>
    ''' Converts a discharge to an elevation by linear interpolation in Dis and Ele. Unlike the
    ''' volume version, Ele(0) is not subtracted. With Dis 2 and 6 at Ele 101 and 103, Q = 4 gives
    ''' 102. Q of zero or less returns 0, which is not an elevation.
    ''' </summary>
    Function GetElevatTargetQ(ByVal Q As Single) As Single

        If Q > 0 Then

            Dim ddis, dj As Single

            For X = 1 To PondPts
                If Dis(X, Rno) > Q Then Exit For 'pond stage elev table
            Next

            ' When no row exceeds Q, the last segment is used, so larger flows are extrapolated.
            If X > PondPts Then X = PondPts 'should not ever happen but just in case

            ddis = Dis(X, Rno) - Dis(X - 1, Rno)
            dj = Ele(X, Rno) - Ele(X - 1, Rno)
            If ddis > 0 Then
                Return dj * (Q - Dis(X - 1, Rno)) / ddis + Ele(X - 1, Rno)
            Else
                Return Ele(X, Rno)

            End If

        Else
            Return 0
        End If

    End Function

End Class
