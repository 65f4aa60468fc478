' Validates the selected culvert's inputs, builds a set of discharges from one of three sources,
' and runs the hydraulic computation once per discharge. Everything is read from and written to
' shared arrays indexed by CulvNo, so the handler works only on the culvert that CulvNo currently
' selects. ComputeJunctionLoss runs once, ahead of the flow loop. For each positive flow,
' ComputeCulv runs first, and ComputeApron and ComputeScour run after it. When the junction HGL
' rises above the roadway top, a trial headwater is stepped upward, part of the flow is sent over
' the road as weir flow, and ComputeCulv is rerun until the headwater meets the HGL. Results fill
' 1-based rows of the per-culvert tables, NPoints records how many rows were filled, and the
' output grid and plot are then refreshed.
Option Strict Off
Imports System
Imports System.Threading.Thread
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid


Partial Public Class MainWindow
    Inherits Window

#Region "Other Variables"
#End Region

#Region "Culvert Module............................................................................................"

    ''' <summary>
    ''' Any failed check shows a message and exits before the result tables are cleared, so earlier
    ''' results stay in place but are flagged as not current. Some checks change inputs in place
    ''' before exiting or continuing, such as the top width clamp and the scour drop height
    ''' correction.
    ''' </summary>
    Private Sub ButCulvOk_Click(sender As Object, e As RoutedEventArgs) Handles ButCulvOk.Click
        Dim n As Integer, NPts As Integer, Count As Integer, NCount As Integer
        Dim CulvValue As Double
        Dim MinDiam As Integer

        ' Clearing the flag first means every early exit leaves this culvert marked as not
        ' current. The flag is set to True only once at least one flow has been stored.
        CuCurrentCalc(CulvNo) = False

        ' A blank ID gets a default name, for example "Culvert 3" when CulvNo is 3. The grid is
        ' refreshed so the new name shows.
        If CulvId(CulvNo) = "" Then
            CulvId(CulvNo) = ("Culvert " + CulvNo.ToString)
            UpdateCulvInputGrid()
        End If

        If InvD(CulvNo) <= 0 Then
            Msg = "Invert Elev Down must be > 0"
            MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
            Exit Sub
        End If

        If CulvLength(CulvNo) <= 0 Then
            Msg = "Culvert Length must be > " + Format(MinLineLength, "0")
            MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
            Exit Sub
        End If

        If InvU(CulvNo) <= 0 Then
            Msg = "Invert Elev Up must be > 0"
            MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
            Exit Sub
        End If
        ' Slope of the invert. CulvLength was checked > 0 above, so the divisor is never zero.
        ' For example, (102 - 100) / 100 = 0.02.
        SLInv(CulvNo) = (InvU(CulvNo) - InvD(CulvNo)) / CulvLength(CulvNo)

        ' Negative rise is set to zero. Shape 0 ties the span to the rise, and a zero rise then
        ' forces shape 0 without changing the span again.
        If PRise(CulvNo) < 0 Then PRise(CulvNo) = 0
        If CuShape(CulvNo) = 0 Then PSpan(CulvNo) = PRise(CulvNo)
        If PRise(CulvNo) = 0 Then CuShape(CulvNo) = 0
        ' A barrel count below 1 is replaced with 1, and one above MaxBarrels with MaxBarrels.
        If BarrelCount(CulvNo) < 1 Then BarrelCount(CulvNo) = 1
        If BarrelCount(CulvNo) > MaxBarrels Then BarrelCount(CulvNo) = MaxBarrels

        ' Shape 5 with equal rise and span falls back to shape 0.
        If CuShape(CulvNo) = 5 And PRise(CulvNo) = PSpan(CulvNo) Then CuShape(CulvNo) = 0 ' Circular shape with Rise and Span not equal.

        ' Shape 6 needs a rise below the span and at least 0.6 of the span, measured in whole
        ' inches. For example, with a 3 ft span and 12 inches per foot, 21.6 rounds up to 22, so a
        ' 2 ft rise (24 in) passes and a 1.5 ft rise (18 in) fails.
        If CuShape(CulvNo) = 6 Then
            ' check that minimum diameter is met
            MinDiam = Math.Ceiling(PSpan(CulvNo) * InchesPerFt * 0.6) ' In Inches
            If PRise(CulvNo) >= PSpan(CulvNo) Or (PRise(CulvNo) * InchesPerFt) < MinDiam Then
                Msg = ("Invalid Rise or Span" + vbCr +
                    "Rise is the inside height" + vbCr +
                    "Rise must be >= Diameter x 0.6 = " + Format(MinDiam, "0") + " (" + UnitIn + ")")
                MessageBox.Show(Msg, "Input Error - Circular-Embedded",
                                MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
        End If

        ' The check applies only when both the upstream invert and the rise are positive. For
        ' example, with InvU 100 and rise 4, the top elevation must be above 104.
        If TopElev(CulvNo) <= (InvU(CulvNo) + PRise(CulvNo)) And InvU(CulvNo) > 0 And PRise(CulvNo) > 0 Then
            Msg = "Top Elevation must be above upstream pipe crown (" + Format(InvU(CulvNo) + PRise(CulvNo), UnitFormat) + ")"
            MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
            Exit Sub
        End If

        ' Top width is clamped rather than rejected, and the run continues. For example, a 50 ft
        ' culvert with SIFeetFactor 1 allows at most 49.
        If TopWidth(CulvNo) > (CulvLength(CulvNo) - (1 * SIFeetFactor)) Then
            TopWidth(CulvNo) = (CulvLength(CulvNo) - (1 * SIFeetFactor))
            Msg = ("Top Width must be =< Culvert Length - " + Format(SIFeetFactor, "0.###") +
                   "(" + UnitFeet + ")")
            MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
            UpdateCulvInputGrid()
        End If

        If CrestLength(CulvNo) <= 0 Then
            Msg = "Crest Length must be > 0"
            MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
            Exit Sub
        End If

        ' Use some default flows.
        If CuQMethod(CulvNo) = 1 Then
            QMax(CulvNo) = 0
            QMin(CulvNo) = 100000
            ' Find max and min values of user defined Q.
            For ItemIndex = 1 To MaxUserQs
                If CuUserQs(ItemIndex, CulvNo) > QMax(CulvNo) Then QMax(CulvNo) = CuUserQs(ItemIndex, CulvNo)
                If CuUserQs(ItemIndex, CulvNo) < QMin(CulvNo) And CuUserQs(ItemIndex, CulvNo) > 0 Then QMin(CulvNo) = CuUserQs(ItemIndex, CulvNo)
            Next
            If QMax(CulvNo) <= 0 Then
                QMax(CulvNo) = 0
                QMin(CulvNo) = 0
                QIncr(CulvNo) = 0
                Msg = "Undefined Qs" + vbCr + "Please check Discharge Table"
                MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
                Exit Sub
            End If
        End If

        If CuQMethod(CulvNo) = 2 Then
            Dim ITc As Single
            For ItemIndex = 1 To IdfCount
                CulvertRationalFlowTable(CulvNo, ItemIndex) = 0
                ITc = Intensity(ItemIndex, CulvertTimeOfConcentration(CulvNo))
                CulvertRationalFlowTable(CulvNo, ItemIndex) = CulvertRunoffCoefficient(CulvNo) * ITc * RationalKFactor * IdfScaleFactor(ItemIndex) * DAreaCu(CulvNo)
            Next
            QMax(CulvNo) = 0
            QMin(CulvNo) = 100000
            ' Find max and min values of rational method Q.
            For ItemIndex = 1 To IdfCount
                If CulvertRationalFlowTable(CulvNo, ItemIndex) > QMax(CulvNo) Then QMax(CulvNo) = CulvertRationalFlowTable(CulvNo, ItemIndex)
                If CulvertRationalFlowTable(CulvNo, ItemIndex) < QMin(CulvNo) And CulvertRationalFlowTable(CulvNo, ItemIndex) > 0 Then QMin(CulvNo) = CulvertRationalFlowTable(CulvNo, ItemIndex)
            Next
            If QMax(CulvNo) <= 0 Then
                QMax(CulvNo) = 0
                QMin(CulvNo) = 0
                QIncr(CulvNo) = 0
                Msg = "Undefined Qs. Please check runoff data."
                MessageBox.Show(Msg, "Rational Method Data Error", MessageBoxButton.OK)
                Exit Sub
            End If
        End If

        If QMin(CulvNo) < 0 Then QMin(CulvNo) = 0

        ' Qmin must be < Qmax.
        If QMax(CulvNo) <= QMin(CulvNo) Then
            QMax(CulvNo) = QMin(CulvNo)
            QIncr(CulvNo) = 1
        End If


        ' This is reached only when the range itself is zero or negative, which is possible for
        ' method 0.
        If QMax(CulvNo) <= 0 Then
            Msg = "QMax must be > 0"
            MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)

            Exit Sub
        End If

        ' A missing increment defaults to a tenth of the range. For example, 10 to 110 gives an
        ' increment of 10.
        If QIncr(CulvNo) <= 0 Then ' Use 1/10 th of Q range.
            QIncr(CulvNo) = (QMax(CulvNo) - QMin(CulvNo)) * 0.1
        End If

        ' Only the min/max/increment method limits the point count. For example, 0 to 1000 by 1
        ' gives CInt(1000) points, which is rejected if MaxPts is smaller.
        If QMax(CulvNo) > QMin(CulvNo) And QIncr(CulvNo) > 0 And CuQMethod(CulvNo) = 0 Then
            If CInt((QMax(CulvNo) - QMin(CulvNo)) / QIncr(CulvNo)) > MaxPts Then
                Msg = "Range of Qs cannot exceed " + Format(MaxPts, "0") + ". Try larger increment."
                MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
                Exit Sub
            End If
        End If

        If QMax(CulvNo) = QMin(CulvNo) Then QIncr(CulvNo) = 1

        ' When the start water surface comes from a channel, the last two characters of the name
        ' give the channel number. For example, "Channel 3" yields Val(" 3") = 3. The channel
        ' invert must equal InvD minus the scour drop height. A mismatch corrects the drop height
        ' in row 27 of the grid and exits, so the user must press OK again.
        If StartHG(CulvNo).StartsWith("Channel") Then
            ZCoord = Val(Right(StartHG(CulvNo), 2))
            ChartY2 = ChInvEl(ZCoord) ' This will be used for the start water surface.
            If ChartY2 <> InvD(CulvNo) - ScourDropHt(CulvNo) Then
                Msg = "Scour Drop Height does not match Channel " + ZCoord.ToString + " Invert Elev."
                Msg += vbCr + vbCr + "We'll correct it for you."
                MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
                ScourDropHt(CulvNo) = InvD(CulvNo) - ChInvEl(ZCoord)
                CulvInputGrid(27, 0) = Format(ScourDropHt(CulvNo), UnitFormat)
                CulvInputGrid.Select(27, 0, False)
                Exit Sub
            End If
        End If

        ' Drop height is limited to four rises. For example, a 3 ft rise allows at most 12 ft.
        If ScourDropHt(CulvNo) > (4 * PRise(CulvNo)) And PRise(CulvNo) > 0 Then
            Msg = "Drop Height cannot exceed 4 x Pipe Rise"
            MessageBox.Show(Msg, "Drop Height Outside of Limits", MessageBoxButton.OK)
            CulvInputGrid.Select(27, 0, False)
            Exit Sub
        End If

        ' Result rows 0 through MaxPts for this culvert are reset here, so a shorter run does not
        ' leave rows from an earlier, longer run in these tables.
        Flow = 0
        For ItemIndex = 0 To MaxPts
            FlowTable(CulvNo, ItemIndex) = 0
            FlowTotalTable(CulvNo, ItemIndex) = 0
            DownstreamVelocityTable(CulvNo, ItemIndex) = 0
            CulvertChannelVelocityTable(CulvNo, ItemIndex) = 0
            FroudeTable(CulvNo, ItemIndex) = 0
            UpstreamVelocityTable(CulvNo, ItemIndex) = 0
            DownstreamDepthTable(CulvNo, ItemIndex) = 0
            UpstreamDepthTable(CulvNo, ItemIndex) = 0
            CriticalDepthTable(CulvNo, ItemIndex) = 0
            NormalDepthTable(CulvNo, ItemIndex) = 0
            HglDownDepthTable(CulvNo, ItemIndex) = 0
            HglDownTable(CulvNo, ItemIndex) = 0
            HglUpTable(CulvNo, ItemIndex) = 0
            HglEnergyTable(CulvNo, ItemIndex) = 0
            HglJunction1Table(CulvNo, ItemIndex) = 0
            HglJunction2Table(CulvNo, ItemIndex) = 0
            EglDownDepthTable(CulvNo, ItemIndex) = 0
            EglDownTable(CulvNo, ItemIndex) = 0
            EglUpTable(CulvNo, ItemIndex) = 0
            EglJunctionTable(CulvNo, ItemIndex) = 0
            VelocityHeadJunction1Table(CulvNo, ItemIndex) = 0
            VelocityHeadJunction2Table(CulvNo, ItemIndex) = 0
            JumpTable(CulvNo, ItemIndex) = False
            InletControlFlagTable(CulvNo, ItemIndex) = False
            InletCtl(CulvNo, ItemIndex) = 0
            JumpLengthTable(CulvNo, ItemIndex) = 0
            JumpThresholdTable(CulvNo, ItemIndex) = 0
            RoadTopWidth(CulvNo, ItemIndex) = 0

            ' Scour location output
            Scourhs(CulvNo, ItemIndex) = 0
            ScourWs(CulvNo, ItemIndex) = 0
            ScourLs(CulvNo, ItemIndex) = 0
            ScourVs(CulvNo, ItemIndex) = 0

            ' Apron
            ApronD50(CulvNo, ItemIndex) = 0
            ApronL(CulvNo, ItemIndex) = 0
            ApronD(CulvNo, ItemIndex) = 0
            ApronW(CulvNo, ItemIndex) = 0
            ApronVel(CulvNo, ItemIndex) = 0
            ApronClass(CulvNo, ItemIndex) = 0
        Next

        ComputeJunctionLoss()

        ' Embedment depth is span minus rise for shape 6. For example, a 5 ft span with a 4 ft
        ' rise gives 1 ft. For other shapes it is 0, and it raises the crown used in the roadway
        ' check below.
        If CuShape(CulvNo) = 6 Then
            ' Circular embedded.
            DepthOfEmbed = PSpan(CulvNo) - PRise(CulvNo)
        Else
            DepthOfEmbed = 0
        End If

        CuCurrentCalc(CulvNo) = False
        n = 0
        NCount = 0
        ' Calling SetValue through Dispatcher.Invoke at Background priority lets pending rendering
        ' run, so the bar moves even though the loop runs on the UI thread.
        Dim UpdatePBarDelegateCulv As New UpdateProgressBarDelegate(AddressOf ProgressBarCulv.SetValue)
        CulvValue = 0
        Count = 0
        NPts = 0

        ' NPts sizes the progress bar. Method 0 uses range divided by increment, for example (110
        ' − 10) / 10 = 10. Methods 1 and 2 count only positive entries.
        Select Case CuQMethod(CulvNo)
            Case 0
                NPts = (QMax(CulvNo) - QMin(CulvNo)) / QIncr(CulvNo)
                Count = 0
            Case 1
                For i As Integer = 1 To MaxUserQs
                    If CuUserQs(i, CulvNo) > 0 Then NPts += 1
                Next
                Count = 0
            Case 2
                For i As Integer = 1 To IdfCount
                    If CulvertRationalFlowTable(CulvNo, i) > 0 Then NPts += 1
                Next
                Count = 0
        End Select

        ProgressBarCulv.Minimum = Count ' Minimum value for progress bar.
        ProgressBarCulv.Maximum = NPts ' Max value for progress bar.
        ProgressBarCulv.Value = 0 ' Start the progress bar at 0.
        ProgressBarCulv.Visibility = Windows.Visibility.Visible

        ' Flow starts one increment below QMin because the loop adds the increment before
        ' computing. QMin 10 with an increment of 10 yields flows 10, 20 … 110, and the loop stops
        ' once Flow reaches QMax.
        Flow = QMin(CulvNo) - QIncr(CulvNo)
        QTop(CulvNo) = 0 ' Initialize
        QTotal(CulvNo) = 0 ' Initialize

        ' Iterate through roadway flows.
        Do While (CuQMethod(CulvNo) = 0 And Flow < QMax(CulvNo)) Or (CuQMethod(CulvNo) = 1 And NCount < MaxUserQs) Or (CuQMethod(CulvNo) = 2 And NCount < IdfCount) ' We'll increment flow at the bottom of the loop.

            Select Case CuQMethod(CulvNo)
                Case 0
                    Flow += QIncr(CulvNo)
                Case 1
                    ' The entry at NCount + 1 is read before NCount advances, so user and rational
                    ' tables are read from index 1 upward.
                    Flow = CuUserQs(NCount + 1, CulvNo)
                    NCount += 1
                    If NCount > MaxUserQs Then Exit Do
                Case 2
                    Flow = CulvertRationalFlowTable(CulvNo, NCount + 1)
                    NCount += 1
                    If NCount > IdfCount Then Exit Do
            End Select

            CulvValue += 1 ' This is the loop counter for the progress bar.
            ' The counter is capped because methods 1 and 2 step through zero entries that NPts
            ' does not count.
            If CulvValue > NPts Then CulvValue = NPts
            Dispatcher.Invoke(UpdatePBarDelegateCulv, DispatcherPriority.Background, RangeBase.ValueProperty, CulvValue)

            If Flow > 0 Then ' Calc for this flow only if Q is greater than 0.
                ' Total flow is split evenly over the barrels. For example, 300 over 3 barrels
                ' gives 100 each.
                ChannelFlow(CulvNo) = Flow / BarrelCount(CulvNo) ' Flow per barrel.

                ComputeCulv() ' Main computation.

                ' Determine Roadway Overtopping.
                If TopElev(CulvNo) <= (InvU(CulvNo) + DepthOfEmbed + PRise(CulvNo)) Then
                    TopElev(CulvNo) = (InvU(CulvNo) + DepthOfEmbed + (PRise(CulvNo) * 2))
                End If
                QTop(CulvNo) = 0.0
                ' Check if we exceed low point in roadway and need to proceed with iteration.
                If HglJunction(CulvNo) > TopElev(CulvNo) Then
                    ' We have overtopping. Redo calc with CB's.
                    ' Check crest and top elev.
                    'Crest Length
                    ' If Road Cross Section is used, we need to calculate a new top width.

                    If CrestLength(CulvNo) <= 0 Then
                        Msg = "Overtopping ocurred. Crest Width must be > 0."
                        MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
                        CuCurrentCalc(CulvNo) = False
                        CulvValue = Count
                        Dispatcher.Invoke(UpdatePBarDelegateCulv, DispatcherPriority.Background, RangeBase.ValueProperty, CulvValue)
                        ProgressBarCulv.Visibility = Windows.Visibility.Hidden
                        Exit Sub
                    End If
                    'check for valid roadway data
                    If (TopElev(CulvNo) <= 0 Or CrestLength(CulvNo) <= 0) And TopType(CulvNo) = 0 Then
                        Msg = "Invalid User-defined Roadway Data." + vbCr + "Please check Station-Elevation Data."  ' User-defined Roadway Data.
                        MessageBox.Show(Msg, "Input Error",
                                        MessageBoxButton.OK, MessageBoxImage.Information)
                        CuCurrentCalc(CulvNo) = False
                        CulvValue = Count
                        Dispatcher.Invoke(UpdatePBarDelegateCulv, DispatcherPriority.Background, RangeBase.ValueProperty, CulvValue)
                        ProgressBarCulv.Visibility = Windows.Visibility.Hidden
                        Exit Sub
                    End If

                    ' At this point, Qch is the total Q (not per barrel).
                    QTotal(CulvNo) = (ChannelFlow(CulvNo) * BarrelCount(CulvNo))
                    ' TwErr is the trial headwater elevation. It starts at the roadway top, where
                    ' weir head is zero.
                    Dim TwErr As Single = TopElev(CulvNo)
                    Dim CRD As Single = 0
                    RdTopWid(CulvNo) = 0
                    Dim MaxStaEl As Single = 0 ' For use with user-defined Roadway Cross Section
                    Dim ElAtMaxSta As Single = 0 ' For use with user-defined Roadway Cross Section
                    Dim UROverTopInc As Single = 0.001 ' Increment for Roadway Overtopping.
                    ' Station-elevation roadways take their limits from the first point's
                    ' elevation and from MainMod.ElAtMaxSta, which is read after FindMaxSta has
                    ' run. Metric runs scale the 0.001 step by SIFeetFactor.
                    If TopType(CulvNo) = 1 Then
                        ' User-defined Roadway Cross Section. 1 ft is too big of a jump.
                        MaxStaEl = TopStaEl(1, 1, CulvNo) ' Lowest STA/EL for User-defined Roadway Cross Section.
                        ElAtMaxSta = FindMaxSta(CulvNo) ' Highest STA/EL for User-defined Roadway Cross Section.
                        ElAtMaxSta = MainMod.ElAtMaxSta
                        UROverTopInc = 0.001
                        If GoMetric Then UROverTopInc *= SIFeetFactor
                    End If
                    ' Iterate to find Qtop for roadway overtopping.
                    Do Until TwErr >= HglJunction(CulvNo) Or Math.Abs(TwErr - HglJunction(CulvNo)) <= (0.01 * SIFeetFactor)
                        TwErr += UROverTopInc ' Increment by the overtopping step.

                        ' A trial level above the station-elevation data cannot be evaluated. The
                        ' stop flag is set and the loop ends.
                        If TopType(CulvNo) = 1 And (TwErr > MaxStaEl Or TwErr > ElAtMaxSta) Then
                            ' User-defined Roadway Cross Section and overtopping exceeds Data.
                            Msg = ("Overtopping Exceeded Roadway Data at elevation " +
                                   Format(TwErr, UnitFormat) + " (" + UnitFeet + ")" + vbCr +
                                "Please check Station-Elevation Data.")
                            MessageBox.Show(Msg, "Calculation Error at Q = " +
                                            Format(QTotal(CulvNo), UnitFormat) + " (" + UnitQ + ")", MessageBoxButton.OK, MessageBoxImage.Information)
                            ErrorCalcStop = True
                            Exit Do
                        End If

                        ' We get Qtop (Road discharge) when overtopping occurrs.
                        ' Vary Headwater from TWERR to HGJ(CulvNo) and determine a Q that gives equal HGs. This is Qtop.
                        If TopType(CulvNo) = 0 Then
                            QTop(CulvNo) = (BroadCrestedWeirCoefficient * CrestLength(CulvNo) * ((TwErr - TopElev(CulvNo)) ^ 1.5))
                        Else
                            ' User-defined Roadway Cross Section.
                            CRD = GetAveDepth(TwErr) ' Average Depth of Flow at the Crest.
                            QTop(CulvNo) = (BroadCrestedWeirCoefficient * RdTopWid(CulvNo) * (CRD ^ 1.5))
                        End If
                        ' Barrels carry what the road does not. For example, 300 total with 60
                        ' over the road and 3 barrels leaves 80 per barrel.
                        ChannelFlow(CulvNo) = (QTotal(CulvNo) - QTop(CulvNo))
                        ChannelFlow(CulvNo) /= BarrelCount(CulvNo)

                        ComputeCulv() ' Recalc.

                        ' If ComputeCulv raised the stop flag, setting TwErr to the HGL satisfies
                        ' the loop's exit test.
                        If ErrorCalcStop Then TwErr = HglJunction(CulvNo)
                    Loop
                End If
                ' Call routine to calculate apron
                ComputeApron((Flow - QTop(CulvNo)) / BarrelCount(CulvNo))

                ' Scour uses the full Flow per barrel, without subtracting overtopping.
                ' Noncohesive soil (type 0) needs a standard deviation above zero, and cohesive
                ' soil needs both shear and PI above zero. Otherwise the scour outputs are zeroed.
                If ScourSoilType(CulvNo) = 0 Then
                    'Noncohesive
                    If ScourStdDev(CulvNo) > 0 Then
                        ComputeScour(Flow / BarrelCount(CulvNo))
                        Scour = True
                    Else
                        Scour = False
                        ScourDepth(CulvNo) = 0
                        ScourWidth(CulvNo) = 0
                        ScourLength(CulvNo) = 0
                        ScourVol(CulvNo) = 0
                        ScourLoc(CulvNo) = 0
                    End If
                Else
                    ' Cohesive soil. Make sure we have inputs for this method.
                    If ScourShear(CulvNo) > 0 And ScourPI(CulvNo) > 0 Then
                        ComputeScour(Flow / BarrelCount(CulvNo))
                        Scour = True
                    Else
                        Scour = False
                        ScourDepth(CulvNo) = 0
                        ScourWidth(CulvNo) = 0
                        ScourLength(CulvNo) = 0
                        ScourVol(CulvNo) = 0
                        ScourLoc(CulvNo) = 0
                    End If
                End If

                ' Rows are 1-based, and row 0 stays cleared. FlowTotalTable receives the
                ' overtopping flow QTop, and the jump location and JmpLen go to the length and
                ' threshold tables respectively.
                If Not ErrorCalcStop Then
                    CuCurrentCalc(CulvNo) = True
                    n += 1
                    ' If n passes MaxPts, the loop ends before anything is written past the table
                    ' bounds.
                    If n > MaxPts Then Exit Do
                    FlowTable(CulvNo, n) = Flow
                    FlowTotalTable(CulvNo, n) = QTop(CulvNo)
                    CulvertChannelVelocityTable(CulvNo, n) = ChannelVelocity(CulvNo)
                    DownstreamVelocityTable(CulvNo, n) = VelocityDown(CulvNo)
                    FroudeTable(CulvNo, n) = Froude(CulvNo)
                    UpstreamVelocityTable(CulvNo, n) = VelocityUp(CulvNo)
                    DownstreamDepthTable(CulvNo, n) = DepthDown(CulvNo)
                    UpstreamDepthTable(CulvNo, n) = DepthUp(CulvNo)
                    CriticalDepthTable(CulvNo, n) = CritDepth(CulvNo)
                    NormalDepthTable(CulvNo, n) = NDepth(CulvNo)
                    HglDownDepthTable(CulvNo, n) = ChannelHgl(CulvNo)
                    HglDownTable(CulvNo, n) = HglDown(CulvNo)
                    HglUpTable(CulvNo, n) = HglUp(CulvNo)
                    HglEnergyTable(CulvNo, n) = HglJunction(CulvNo)
                    HglJunction1Table(CulvNo, n) = HglJunction1(CulvNo)
                    HglJunction2Table(CulvNo, n) = HglJunction2(CulvNo)
                    EglDownDepthTable(CulvNo, n) = ChannelEgl(CulvNo)
                    EglDownTable(CulvNo, n) = EglDown(CulvNo)
                    EglUpTable(CulvNo, n) = EglUp(CulvNo)
                    EglJunctionTable(CulvNo, n) = EglJunction(CulvNo)
                    VelocityHeadJunction1Table(CulvNo, n) = VelocityHeadJunction1(CulvNo)
                    VelocityHeadJunction2Table(CulvNo, n) = VelocityHeadJunction2(CulvNo)
                    JumpTable(CulvNo, n) = Jump(CulvNo)
                    InletControlFlagTable(CulvNo, n) = InlControl(CulvNo)
                    InletCtl(CulvNo, n) = InletControl(CulvNo)
                    JumpLengthTable(CulvNo, n) = JumpLocation(CulvNo)
                    JumpThresholdTable(CulvNo, n) = JmpLen(CulvNo)
                    RoadTopWidth(CulvNo, n) = RdTopWid(CulvNo)

                    ' Scour location output
                    Scourhs(CulvNo, n) = ScourDepth(CulvNo)
                    ScourWs(CulvNo, n) = ScourWidth(CulvNo)
                    ScourLs(CulvNo, n) = ScourLength(CulvNo)
                    ScourVs(CulvNo, n) = ScourVol(CulvNo)
                    ScourLm(CulvNo, n) = ScourLoc(CulvNo)

                    ' Apron
                    ApronD50(CulvNo, n) = ScourApronD50(CulvNo)
                    ApronL(CulvNo, n) = ScourApronL(CulvNo)
                    ApronD(CulvNo, n) = ScourApronD(CulvNo)
                    ApronW(CulvNo, n) = ScourApronW(CulvNo)
                    ApronVel(CulvNo, n) = ScourApronVel(CulvNo)
                    ApronClass(CulvNo, n) = ScourApronClass(CulvNo)

                    ErrorHGL = False
                Else
                    ' On a stop, the flow that failed is not stored. Rows already filled are kept
                    ' and marked current, and the flag is cleared so the next run starts clean.
                    ErrorCalcStop = False
                    CuCurrentCalc(CulvNo) = True
                    NPoints(CulvNo) = n
                    Exit Do
                End If
            End If
        Loop

        ' The bar is reset to its minimum and hidden on both the normal path and the stop path.
        CulvValue = Count
        Dispatcher.Invoke(UpdatePBarDelegateCulv, DispatcherPriority.Background, RangeBase.ValueProperty, CulvValue)
        ProgressBarCulv.Visibility = Windows.Visibility.Hidden
        NPoints(CulvNo) = n
        ' Ensure we don't go over arraysize limits.
        Select Case CuQMethod(CulvNo)
            Case 0
                If NPoints(CulvNo) > MaxPts Then NPoints(CulvNo) = MaxPts
            Case 1
                If NPoints(CulvNo) > MaxUserQs Then NPoints(CulvNo) = MaxUserQs
        End Select

        ' The output grid, plot series 1, the plot tab and the plot are refreshed in that order,
        ' using the tables just filled.
        UpdateCulvOutputGrid()
        UpdateCulvPlotData(1)

        CulvTabPlot.IsSelected = True
        PlotDirectorCulv()

    End Sub

#End Region ' Culvert Module
End Class
