' Draws the stage-discharge chart for the pond selected by Rno, with discharge on the horizontal
' axis against elevation on the vertical axis, and a right-hand axis showing stage above the pond
' bottom. PlotStageDischarge reads the pond's per-point arrays (Ele, Dis, QCulv, QWeir, KnownQ,
' QExfil, RiserHG) and its target arrays (QTarget, StageTarget, ReqStor). It builds one pair of
' arrays per curve and adds each as a series to StageVQChart inside a BeginUpdate/EndUpdate batch.
' The window's check boxes and ShowStageTargets decide which curves appear. Axis limits, grids,
' titles and visibility are set after the series, and the scrollbars are refreshed before the
' batch ends.
Imports System.Windows
Imports System.Windows.Media
Imports C1.WPF.C1Chart

Partial Public Class PondDesignWindow
	Inherits System.Windows.Window

	''' <summary>
	''' Every curve gets a fresh Stage/StageYValue pair, because ReDim without Preserve allocates
	''' new arrays. Series already added therefore keep their own data when the locals are reused
	''' for the next curve. Series whose largest discharge is not positive are skipped.
	''' </summary>
	Public Sub PlotStageDischarge()

		' area fill
		Dim SeriesFill As New SolidColorBrush
		SeriesFill.Color = ColorConverter.ConvertFromString("#FF4A96C2")
		SeriesFill.Opacity = 0.5

		' top of pond
		Dim PondFillBrush As New SolidColorBrush
		PondFillBrush.Color = Colors.Red
		PondFillBrush.Opacity = 0.5

		' zoom/pan window to full data extents
		StageVQChart.Reset(True)

		' Paired with the EndUpdate at the end of the method, so all series and axis changes in
		' between are applied to the chart as one batch.
		StageVQChart.BeginUpdate()

		Dim DetStage As Single

		Dim NumDetentionSeries As Integer
		Dim NumStagePts As Integer

		Dim TotDetentionSeries As Integer

		Dim MaxCFS As Single

		Dim DetTotMaxCFS As Single
		DetTotMaxCFS = 0

		Dim Stage() As Single
		Dim StageYValue() As Single

		' TotDetentionSeries counts the top-of-pond line plus each structure, user or exfiltration
		' series added, and picks the HydColors entry for the user and exfiltration curves. For
		' example, two culverts and one weir bring it to 4; the user curve then raises it to 5 and
		' takes HydColors(5).
		TotDetentionSeries = 1

		NumDetentionSeries = 1

		' top of pond

		ReDim Stage(NumDetentionSeries * 1)
		' The top-of-pond line has two points at the top elevation, from discharge 0 out to the
		' largest total or target discharge found below.
		ReDim StageYValue(NumDetentionSeries * 1)


		StageYValue(0) = 0
		Stage(0) = CurrentTopOfPond(Rno)

		StageYValue(1) = 0
		Stage(1) = CurrentTopOfPond(Rno)

		' ensure the pond stage-discharge curve goes outside the top of pond
		For X = 0 To PondPts
			If Dis(X, Rno) > StageYValue(1) Then StageYValue(1) = Dis(X, Rno)
		Next

		' ensure the pond stage-discharge curve goes outside a target Q point
		For X = 1 To Idf
			' Target discharges widen the line only when targets are both shown and checked.
			If QTarget(X, Rno) > StageYValue(1) And ShowStageTargets And TargetQCheck.IsChecked Then StageYValue(1) = QTarget(X, Rno)
		Next

		' In non-metric units the right end is pushed to the next whole number: 12.3 becomes 13,
		' and an exact 12 also becomes 13.
		If GoMetric = False Then StageYValue(1) = Fix(StageYValue(1)) + 1

		' Skipped when no total or shown target discharge is positive, since both ends would sit
		' at zero.
		If StageYValue(1) > 0 Then

			' Series are declared As Object, so their properties are bound at run time, and a
			' misspelt member fails only when the line runs.
			Dim MyLine As Object = New XYDataSeries

			MyLine.XValuesSource = StageYValue
			MyLine.ValuesSource = Stage
			MyLine.Label = "Top of Pond"

			MyLine.ConnectionStrokeThickness = 6
			MyLine.ConnectionStroke = HydColors(4)

			StageVQChart.Data.Children.Add(MyLine)

		End If

		' ensure all structures can fit below the top of pond
		If TargetQCheck.IsChecked And ShowStageTargets Then

			' in either the targeted only or all structures case
			' add the required storage point to the s-vol and v/q plots
			' q_targets are F(structures) in the targeted-only case
			' q_targets are F(top of pond) in the all-structures case

			If AllStrucCheck.IsChecked = False Then
				' add points for each required storage (ie return period) value

				' add dashed lines for each required storage value

				For X = 1 To Idf
					' Each required-storage marker is an L shape. It runs from the axis at the
					' target elevation across to the target discharge, then straight down to the
					' pond bottom Ele(0, Rno).
					ReDim Stage(2)
					ReDim StageYValue(2)

					StageYValue(0) = 0
					Stage(0) = StageTarget(X, Rno) + Ele(0, Rno)

					StageYValue(1) = QTarget(X, Rno)

					Stage(1) = Stage(0)

					StageYValue(2) = StageYValue(1)
					Stage(2) = Ele(0, Rno)

					If ReqStor(X, Rno) > 0 And StageTarget(X, Rno) > 0 Then

						Dim MyLine As Object = New XYDataSeries

						MyLine.XValuesSource = StageYValue
						MyLine.ValuesSource = Stage
						MyLine.Label = "Req Stor " & GetReturnPeriod(X) & "-yr"

						' Dash and gap lengths both equal the return-period index X, so each
						' return period gets its own pattern: index 1 gives 1 on and 1 off, and
						' index 3 gives 3 on and 3 off.
						Dim LineStyle As Object = New DoubleCollection
						LineStyle.Add(X)
						LineStyle.Add(X)

						MyLine.ConnectionStrokeDashes = LineStyle

						MyLine.ConnectionStrokeThickness = 2
						MyLine.ConnectionStroke = SeriesFill

						StageVQChart.Data.Children.Add(MyLine)

					End If

				Next

			End If

			NumStagePts = 0

			' count target Q pts
			For X = 1 To Idf
				' This counting pass must use the same condition as the fill loop below. The
				' arrays are sized from this count, and the fill writes one slot per match after
				' the bottom point at index 0.
				If ActiveP(X) And QTarget(X, Rno) > 0 And StageTarget(X, Rno) > 0 Then NumStagePts = NumStagePts + 1
			Next

			ReDim Stage(NumStagePts)
			ReDim StageYValue(NumStagePts)

			' DetStage ends up holding the largest target discharge found, and only decides
			' whether the Target Q series is drawn.
			DetStage = 0

			StageYValue(0) = 0
			' Index 0 is the pond bottom at zero discharge, so the target curve starts from the
			' lower-left corner of the plot.
			Stage(0) = Ele(0, Rno)

			NumStagePts = 0

			' get min, max, decide which structure is which type
			For X = 1 To Idf

				If ActiveP(X) And QTarget(X, Rno) > 0 And StageTarget(X, Rno) > 0 Then

					NumStagePts = NumStagePts + 1
					StageYValue(NumStagePts) = QTarget(X, Rno)

					Stage(NumStagePts) = Ele(0, Rno) + StageTarget(X, Rno)

					If StageYValue(NumStagePts) > DetStage Then DetStage = StageYValue(NumStagePts)

				End If

			Next

			If DetStage > 0 Then

				Dim MyLine As Object = New XYDataSeries

				MyLine.XValuesSource = StageYValue
				MyLine.ValuesSource = Stage
				MyLine.Label = "Target Q"

				MyLine.ConnectionStrokeThickness = 16
				MyLine.ConnectionStroke = SeriesFill

				StageVQChart.Data.Children.Add(MyLine)

			End If
		End If

		Dim CurveThickness As Single
		Dim PtInc As Integer
		Dim PtStart As Integer

		PtInc = 0
		CurveThickness = 0

		' Structure, user and exfiltration curves are drawn only when AllStrucCheck is checked,
		' and each trims its leading zero-flow points the same way.
		If AllStrucCheck.IsChecked Then
			For L As Integer = 1 To MaxOutlets

				If CSR(L, Rno) > 0 And ActiveCulv(L, Rno) Then

					' only plot slots that have data
					' find first active structure pt

					PtStart = 0
					' NumStagePts starts at -1 and counts positive discharges, and PtStart is
					' updated only while that count is 0, so PtStart ends at the first index with
					' flow. If no point has flow, the count stays -1, ReDim to -1 gives empty
					' arrays, the copy loop does not run, and no series is added.
					NumStagePts = -1

					For X = 0 To PondPts
						If QCulv(X, L, Rno) > 0 Then NumStagePts = NumStagePts + 1
						If NumStagePts = 0 Then PtStart = X
					Next

					' Step back one point so the curve starts from zero flow. For example, PondPts
					' = 10 with flow at indexes 3 to 10 gives a count of 7 and PtStart 3; these
					' become 8 and 2, so points 2 to 10 fill slots 0 to 8.
					If PtStart > 0 Then
						PtStart = PtStart - 1
						NumStagePts = NumStagePts + 1
					End If

					ReDim Stage(NumStagePts)
					ReDim StageYValue(NumStagePts)

					MaxCFS = 0

					' Copies NumStagePts + 1 consecutive pond points from PtStart, pairing each
					' discharge with the elevation at the same index.
					For X = 0 To NumStagePts

						' find max cfs in series

						StageYValue(X) = QCulv(X + PtStart, L, Rno)
						Stage(X) = Ele(X + PtStart, Rno)

						If StageYValue(X) > MaxCFS Then
							MaxCFS = StageYValue(X)
						End If

					Next

					If MaxCFS > 0 Then

						TotDetentionSeries = TotDetentionSeries + 1

						Dim CulvStruc As Object = New XYDataSeries

						CulvStruc.XValuesSource = StageYValue
						CulvStruc.ValuesSource = Stage
						CulvStruc.Label = CulvType(L, Rno)

						' The first outlet slot is drawn thicker than the rest.
						If L = 1 Then
							CulvStruc.ConnectionStrokeThickness = 4
						Else
							CulvStruc.ConnectionStrokeThickness = 3
						End If

						CulvStruc.ConnectionStroke = CulvColors(L)

						StageVQChart.Data.Children.Add(CulvStruc)

					End If

				End If

				' The weir at slot L is tested separately from the culvert at the same slot, so
				' one slot can add two curves.
				If WSEL(L, Rno) > 0 And ActiveWeir(L, Rno) Then

					PtStart = 0
					NumStagePts = -1

					For X = 0 To PondPts
						If QWeir(X, L, Rno) > 0 Then NumStagePts = NumStagePts + 1
						If NumStagePts = 0 Then PtStart = X
					Next

					If PtStart > 0 Then
						PtStart = PtStart - 1
						NumStagePts = NumStagePts + 1
					End If

					ReDim Stage(NumStagePts)
					ReDim StageYValue(NumStagePts)

					MaxCFS = 0

					For X = 0 To NumStagePts

						' find max cfs in series

						StageYValue(X) = QWeir(X + PtStart, L, Rno)
						Stage(X) = Ele(X + PtStart, Rno)

						If StageYValue(X) > MaxCFS Then
							MaxCFS = StageYValue(X)
						End If

					Next

					If MaxCFS > 0 Then

						TotDetentionSeries = TotDetentionSeries + 1

						Dim CulvStruc As Object = New XYDataSeries

						CulvStruc.XValuesSource = StageYValue
						CulvStruc.ValuesSource = Stage
						CulvStruc.Label = WType(L, Rno)

						CulvStruc.ConnectionStrokeThickness = 3
						CulvStruc.ConnectionStroke = WeirColors(L)

						StageVQChart.Data.Children.Add(CulvStruc)

					End If

				End If

			Next

			' user defined stage-discharge check

			PtStart = 0
			' Known discharges entered by the user are trimmed the same way as the structure
			' curves.
			NumStagePts = -1

			For X = 0 To PondPts
				If KnownQ(X, Rno) > 0 Then NumStagePts = NumStagePts + 1
				If NumStagePts = 0 Then PtStart = X
			Next

			If PtStart > 0 Then
				PtStart = PtStart - 1
				NumStagePts = NumStagePts + 1
			End If

			ReDim Stage(NumStagePts)
			ReDim StageYValue(NumStagePts)

			MaxCFS = 0

			For X = 0 To NumStagePts	' yes <=

				' find max cfs in series
				StageYValue(X) = KnownQ(X + PtStart, Rno)
				Stage(X) = Ele(X + PtStart, Rno)

				If StageYValue(X) > MaxCFS Then MaxCFS = StageYValue(X)

			Next

			If MaxCFS > 0 Then

				TotDetentionSeries = TotDetentionSeries + 1

				Dim Custom As Object = New XYDataSeries

				Custom.XValuesSource = StageYValue
				Custom.ValuesSource = Stage
				Custom.Label = "User"

				Custom.ConnectionStrokeThickness = 3
				Custom.ConnectionStroke = HydColors(TotDetentionSeries)

				StageVQChart.Data.Children.Add(Custom)

			End If

			' user defined exfltration check

			PtStart = 0
			' Exfiltration discharge is trimmed like the user curve, and its color index follows
			' the series count so far.
			NumStagePts = -1

			For X = 0 To PondPts
				If QExfil(X, Rno) > 0 Then NumStagePts = NumStagePts + 1
				If NumStagePts = 0 Then PtStart = X
			Next

			If PtStart > 0 Then
				PtStart = PtStart - 1
				NumStagePts = NumStagePts + 1
			End If

			ReDim Stage(NumStagePts)
			ReDim StageYValue(NumStagePts)

			MaxCFS = 0

			For X = 0 To NumStagePts	' yes <=

				' find max cfs in series
				StageYValue(X) = QExfil(X + PtStart, Rno)
				Stage(X) = Ele(X + PtStart, Rno)

				If StageYValue(X) > MaxCFS Then MaxCFS = StageYValue(X)

			Next

			If MaxCFS > 0 Then

				TotDetentionSeries = TotDetentionSeries + 1

				Dim Custom As Object = New XYDataSeries

				Custom.XValuesSource = StageYValue
				Custom.ValuesSource = Stage
				Custom.Label = "Exfil"

				Custom.ConnectionStrokeThickness = 3
				Custom.ConnectionStroke = HydColors(TotDetentionSeries)

				StageVQChart.Data.Children.Add(Custom)

			End If

		End If

		'    add structure HG curve for riser only
		' struc HG

		If StructHGCheck.IsChecked And CulvType(1, Rno) <> "" And ActiveCulv(1, Rno) Then

			' structure HG check

			PtStart = 0
			' Here the start point is found from RiserHG rather than from a discharge array.
			NumStagePts = -1

			For X = 0 To PondPts
				If RiserHG(X, Rno) > 0 Then NumStagePts = NumStagePts + 1
				If NumStagePts = 0 Then PtStart = X
			Next

			If PtStart > 0 Then
				PtStart = PtStart - 1
				NumStagePts = NumStagePts + 1
			End If

			ReDim Stage(NumStagePts)
			ReDim StageYValue(NumStagePts)

			MaxCFS = 0

			For X = 0 To NumStagePts
				' The RiserHG value is used directly as the vertical value, with no Ele lookup,
				' and is paired with outlet 1's discharge at the same pond point.
				Stage(X) = RiserHG(X + PtStart, Rno)
				StageYValue(X) = QCulv(X + PtStart, 1, Rno)

				If StageYValue(X) > MaxCFS Then
					MaxCFS = StageYValue(X)
				End If

			Next

			If MaxCFS > 0 Then

				TotDetentionSeries = TotDetentionSeries + 1

				Dim Custom As Object = New XYDataSeries

				Custom.XValuesSource = StageYValue
				Custom.ValuesSource = Stage
				Custom.Label = "Struct HG"

				Custom.ConnectionStrokeThickness = 1
				Custom.ConnectionStroke = HGLColors(0)

				StageVQChart.Data.Children.Add(Custom)

			End If
		End If

		' add total Q curve
		If TotalQCheck.IsChecked Then
			' add Total Q

			PtStart = 0
			' Total pond discharge Dis is drawn wide in the half-transparent red brush and does
			' not advance TotDetentionSeries.
			NumStagePts = -1

			For X = 0 To PondPts
				If Dis(X, Rno) > 0 Then NumStagePts = NumStagePts + 1
				If NumStagePts = 0 Then PtStart = X
			Next

			If PtStart > 0 Then
				PtStart = PtStart - 1
				NumStagePts = NumStagePts + 1
			End If

			ReDim Stage(NumStagePts)
			ReDim StageYValue(NumStagePts)

			MaxCFS = 0

			For X = 0 To NumStagePts
				StageYValue(X) = Dis(X + PtStart, Rno)
				Stage(X) = Ele(X + PtStart, Rno)

				If StageYValue(X) > MaxCFS Then
					MaxCFS = StageYValue(X)
				End If

			Next

			If MaxCFS > 0 Then

				Dim TotVQ As Object = New XYDataSeries

				TotVQ.XValuesSource = StageYValue
				TotVQ.ValuesSource = Stage
				TotVQ.Label = "Total Q"

				TotVQ.ConnectionStrokeThickness = 10
				TotVQ.ConnectionStroke = PondFillBrush

				StageVQChart.Data.Children.Add(TotVQ)

			End If

		End If

		StageVQChart.Actions.Add(New ZoomAction)
		StageVQChart.Actions.Add(New TranslateAction)

		' The horizontal axis starts at zero discharge and grows to fit the widest series.
		StageVQChart.View.AxisX.AutoMin = False
		StageVQChart.View.AxisX.Min = 0
		StageVQChart.View.AxisX.AutoMax = True

		StageVQChart.View.AxisY.AutoMin = False
		' The vertical range is fixed from the pond bottom to the top of pond, so anything higher
		' is clipped and the top-of-pond line sits on the upper edge.
		StageVQChart.View.AxisY.Min = Ele(0, Rno)
		StageVQChart.View.AxisY.AutoMax = False
		StageVQChart.View.AxisY.Max = CurrentTopOfPond(Rno)

		' stage-discharge plot right axis

		' add right vertical axis that overlays elevation w/ stage
		Dim StageAxis As New Axis
		StageAxis.AxisType = AxisType.Y
		StageAxis.AxisType = AxisType.Y
		StageAxis.IsDependent = True

		' The right axis shows stage above the bottom: with a bottom of 100 and a top of 106 it
		' reads 0 to 6. The lambda reads Rno and Ele each time it converts, so it follows their
		' current values.
		StageAxis.DependentAxisConverter = New AxisConverter(Function(value) value - Ele(0, Rno))

		StageAxis.Position = AxisPosition.Far

		StageAxis.Title = "Stage (" & UnitFeet & ")"

		' we also add this new axis to the axes collection
		StageVQChart.View.Axes.Add(StageAxis)

		StageVQChart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
		StageVQChart.View.AxisX.MinorGridStrokeThickness = 0.5
		StageVQChart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
		StageVQChart.View.AxisX.MajorGridStrokeDashes = Nothing
		StageVQChart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
		StageVQChart.View.AxisY.MajorGridStrokeDashes = Nothing

		StageVQChart.View.AxisX.MajorTickHeight = 6.0
		StageVQChart.View.AxisX.MinorTickHeight = 4.0
		StageVQChart.View.AxisY.MajorTickHeight = 6.0
		StageVQChart.View.AxisY.MinorTickHeight = 4.0

		StageVQChart.View.AxisX.Title = "Discharge (" + UnitQ + ")"
		StageVQChart.View.AxisY.Title = "Elev (" & UnitFeet & ")"

		LineAreaOptions.SetOptimizationRadius(StageVQChart, 1)

		' make visible & update titles
		StageVQLegend.Visibility = Visibility.Visible

		' Chart visibility follows Rv(Rno), which also supplies the title text below.
		If Rv(Rno) = "" Then
			StageVQChart.Visibility = Visibility.Hidden
		Else
			StageVQChart.Visibility = Visibility.Visible
		End If

		StageVQChartTitle.Text = Rv(Rno) & " - Stage-Discharge"

		StageVQChartTitle.Visibility = Visibility.Visible

		StageVQChart.ChartType = C1.WPF.C1Chart.ChartType.XYPlot

		' Scrollbars are refreshed while the new axis limits are already set, and before EndUpdate
		' releases the batch.
		UpdateStgDisScrollbars()

		' resume updating the view
		StageVQChart.EndUpdate()

	End Sub

End Class
