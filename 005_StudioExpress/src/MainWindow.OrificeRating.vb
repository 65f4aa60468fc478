Option Explicit On
Imports System.Math
Imports System.Deployment.Application
Imports System.Windows
Imports System.Windows.Shapes
Imports System.Windows.Media
Imports System.Windows.Markup
Imports System.Windows.Media.Imaging
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports C1.C1Chart
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid
Imports System.IO.Compression
Imports System.Globalization
Partial Public Class MainWindow
	Inherits Window

	Private Sub PlotOrRating()
		'Plots the current rating for Orifice Structure OrNo
		Dim Elmt As Label, DS As Size
		Dim OrigFontSize As Double = 12
		OrDockPanel.Visibility = Visibility.Visible 'Show the Datum up and down buttons
		CanvasOr.Children.Clear()
		yMax = OrHead(OrNo, NPointsOr(OrNo)) 'set ymax to the highest stage point
		yMin = OrHead(OrNo, 1)                                'set ymin to the lowest stage point 

		'determine the bottom of the y-axis and the top of the y-axis
		If Fix(yMax + 1.0) - yMax >= 1.0 Then
			yMax = Fix(yMax)
		Else
			yMax = Fix(yMax + CSng(1.0 * SIFeetFactor))
		End If

		'Determine value for the bottom of the y-axis
		If GoMetric = True Then
			BottomY = Fix(yMin)  'BottomY in meters
		Else
			BottomY = Fix(yMin)     'BottomY in feet
		End If

		xMax = Fix(OrQ(OrNo, NPointsOr(OrNo))) + 1

		'set xmin to lowest flow point
		xMin = Fix(OrQ(OrNo, 1))

		'Determine value for the left side of the x-axis
		Dim x As Integer = Fix(xMin / 25) * 25        'Xmin rounded down to nearest 25

		' Rounds xMin down to the coarsest step of 25, 20, 10, 5 or 2 that leaves it above zero.
		' For example 13 becomes 10 and 60 becomes 50. Values under 2 end at 0.
		If x = 0 Then
			x = Fix(xMin / 20) * 20    'Xmin rounded down to nearest 20
			If x = 0 Then
				x = Fix(xMin / 10) * 10    'Xmin rounded down to nearest 10
				If x = 0 Then
					x = Fix(xMin / 5) * 5    'Xmin rounded down to nearest 5
					If x = 0 Then
						x = Fix(xMin / 2) * 2    'Xmin rounded down to nearest 2
					End If
				End If
			End If
		End If

		xMin = x

		Dim pXmin As Single = xMin, pYmax As Single = yMax

		'Set up Y axis
		'Note: this code sets up the Y axis and Y-axis tick marks
		GetScx()     'Get X axis scale factor
		YTicks = 6 'set number of y-axis tick marks
		' Tick spacing is the coarsest of 25, 20, 10, 5, 2 or 1 that still fits six ticks. A 60 ft
		' range gives 10.
		_scaleY = Fix((pYmax - BottomY) / YTicks) 'Find distance between y-axis tick marks
		Dim NewScy As Single = _scaleY
		'calculate new y-axis scale (after fix)
		NewScy = Fix(_scaleY / 25) * 25 'round to nearest 25 ft
		If NewScy = 0 Then
			NewScy = Fix(_scaleY / 20) * 20 'round to nearest 20 ft
			If NewScy = 0 Then
				NewScy = Fix(_scaleY / 10) * 10 'round to nearest 10 ft
				If NewScy = 0 Then
					NewScy = Fix(_scaleY / 5) * 5 'round to nearest 5 ft
					If NewScy = 0 Then
						NewScy = Fix(_scaleY / 2) * 2 'round to nearest 2 ft
						If NewScy = 0 Then
							NewScy = Fix(_scaleY)
							' Ranges under 6 fall to half-unit steps. A range of 3 gives 0.5, and
							' a range of 2 gives 0.333, which becomes 0.25.
							If NewScy = 0 Then 'y-axis range < 6 feet
								_scaleY = (pYmax - BottomY) / YTicks 'Find distance between y-axis tick marks
								NewScy = Fix(_scaleY / 0.5) * 0.5 'round to 0.5
								' From here the spacing can only be 0.25 or 0.5.
								If NewScy = 0 Then NewScy = 0.25 Else NewScy = 0.5
							End If
						End If
					End If
				End If
			End If
		End If

		YTicks = CInt((pYmax - BottomY) / NewScy) 'calculate new number of y-axis tick marks
		If (BottomY + NewScy * YTicks) < pYmax Then  'if # of ticks need to be incremented by 1 then increment
			YTicks = YTicks + 1
		ElseIf (BottomY + NewScy * YTicks) > pYmax Then 'if # of ticks need to be decremented by 1 then do so
			YTicks = YTicks - 1
		End If
		_scaleY = NewScy 'Set y-axis tick mark distance to new calculated distance
		' Widens xMax to a whole number of x ticks. With xMin 0, xMax 37 and _scaleX 10, Int(3.7)
		' = 3, 30 < 37 bumps it to 4, and xMax becomes 40.
		XTicks = Int((xMax - xMin) / _scaleX)
		If xMin + XTicks * _scaleX < xMax Then XTicks = XTicks + 1
		xMax = xMin + XTicks * _scaleX

		' TopY is the first tick strictly above the highest head, tried up to 20 ticks. With
		' BottomY 0, spacing 2 and head 6, this gives YTicks 4 and TopY 8, so a head on a tick
		' still gets a tick of headroom.
		For YTicks = 1 To 20
			TopY = BottomY + _scaleY * YTicks
			If TopY > OrHead(OrNo, NPointsOr(OrNo)) Then Exit For
		Next

		'establish amount of space for the Y-axis labels

		yMax = BottomY + 1.15 * (_scaleY * YTicks)
		' This reduces to BottomY - 0.22 * the grid span. A span of 8 puts yMin 1.76 below
		' BottomY, leaving room for the x labels and title.
		yMin = BottomY - 0.11 * (BottomY + 2 * (_scaleY * YTicks) - BottomY)
		' Adds 12.5% of the grid width on each side for the y labels and titles.
		xMax = xMin + 1.125 * (_scaleX * XTicks)
		xMin = xMin - 0.125 * (_scaleX * XTicks)

		' ----- Check for a valid Station-Elevation set to Plot, if not exit sub
		If OrCurrentCalc(OrNo) = False Or XTicks = 0 Or NPointsOr(OrNo) < 2 Then
			NothingToPlot("Orifice")
			Exit Sub
		End If

		Dim ptrace As Path, pY As Single, pYincrement As Single

		'======================= Horizontal Light Gray plot grid ===========
		ptrace = New Path
		sData = ""
		ptrace.Stroke = Brushes.LightGray
		ptrace.StrokeThickness = 1
		ptrace.IsHitTestVisible = False
		' Sets the number of light lines per major tick. Spacing 2 gives 4, spacing 10 gives 20,
		' then 10, then 5. Spacing 0.25 gives CInt(0.5) = 0, so the inner loop draws nothing.
		pYincrement = CInt(_scaleY * 2)
		If pYincrement > 10 Then pYincrement = pYincrement / 2
		If pYincrement >= 10 Then pYincrement = 5
		SpanStartX = XCanvasOr(pXmin)
		SpanEndX = XCanvasOr(pXmin + XTicks * _scaleX)
		'Intermediate y-axis tick marks
		For SharedIndex = 0 To YTicks - 1
			pY = SharedIndex
			For SecondaryIndex = 1 To pYincrement
				' The last step lands on the next major tick, which the dark grid also draws.
				pY = pY + (1 / pYincrement)
				SpanStartY = YCanvasOr(BottomY + pY * _scaleY)
				SpanEndY = SpanStartY
				sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)     'line start 
				sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)     'line end
			Next
		Next
		ptrace.Data = Geometry.Parse(sData)
		CanvasOr.Children.Add(ptrace)

		'======================= Vertical Dark Gray plot grid ===========
		ptrace = New Path
		sData = ""
		ptrace.Stroke = Brushes.DarkSlateGray
		ptrace.StrokeThickness = 1
		ptrace.IsHitTestVisible = False
		'Main x-axis tick marks
		For SharedIndex = 0 To XTicks

			'x - axis label
			SpanStartX = XCanvasOr(pXmin + SharedIndex * _scaleX)
			' Verticals start 1% of the canvas height below the bottom tick, and the x labels hang
			' from that point.
			SpanStartY = YCanvasOr(BottomY) + 0.01 * CanvasOr.Height
			SpanEndX = SpanStartX
			SpanEndY = YCanvasOr(TopY)
			sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
			sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
			Elmt = New Label
			Elmt.IsHitTestVisible = False
			' Tick spacing of 1 or more shows whole numbers. Finer spacing shows two decimals.
			If _scaleX >= 1 Then
				Elmt.Content = Format(pXmin + SharedIndex * _scaleX, "0")
			Else
				Elmt.Content = Format(pXmin + SharedIndex * _scaleX, "0.00")
			End If
			Elmt.Foreground = Brushes.Black
			Elmt.FontFamily = New FontFamily("Arial")
			Elmt.FontSize = OrigFontSize
			Elmt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
			DS = Elmt.DesiredSize
			Canvas.SetLeft(Elmt, SpanStartX - 0.5 * DS.Width)
			Canvas.SetTop(Elmt, SpanStartY)
			CanvasOr.Children.Add(Elmt)
		Next
		ptrace.Data = Geometry.Parse(sData)
		CanvasOr.Children.Add(ptrace)

		'======================= X & Y Axis Labels & Title =========
		Elmt = New Label
		Elmt.IsHitTestVisible = False
		Elmt.Content = "Q (" & UnitQ & ")"
		Elmt.Foreground = Brushes.Black
		Elmt.FontFamily = New Windows.Media.FontFamily("Arial")
		Elmt.FontSize = OrigFontSize
		Elmt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
		DS = Elmt.DesiredSize
		SpanStartX = XCanvasOr(pXmin + XTicks * _scaleX)
		SpanStartY = YCanvasOr(BottomY)
		Canvas.SetLeft(Elmt, SpanStartX - 0.5 * DS.Width)
		Canvas.SetTop(Elmt, SpanStartY + 1.1 * DS.Height)
		CanvasOr.Children.Add(Elmt)

		'===== Y-Axis Label negative stage in feet
		Dim ptracer As Path = New Path
		sData = ""
		ptracer.Stroke = Brushes.DarkSlateGray
		ptracer.StrokeThickness = 1
		ptracer.IsHitTestVisible = False
		'Main y-axis tick marks
		For I As Integer = 0 To YTicks
			SpanStartX = XCanvasOr(pXmin) - 0.01 * CanvasOr.Width
			SpanEndX = XCanvasOr(pXmin + XTicks * _scaleX) + 0.01 * CanvasOr.Width
			SpanStartY = YCanvasOr(BottomY + I * _scaleY)
			SpanEndY = SpanStartY
			sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)     'line start 
			sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)     'line end 

			'Y-Axis Label negative stage
			Elmt = New Label
			' Fix truncates toward zero at two decimals before formatting. It does not round.
			Elmt.Content = Format(Fix((BottomY + I * _scaleY) * 100) / 100, UnitFormat)

			Elmt.Foreground = Brushes.Black
			Elmt.FontFamily = New FontFamily("Arial")
			Elmt.FontSize = OrigFontSize
			Elmt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
			DS = Elmt.DesiredSize
			Canvas.SetLeft(Elmt, SpanStartX - 1.2 * DS.Width)
			Canvas.SetTop(Elmt, SpanStartY - 0.5 * DS.Height)
			CanvasOr.Children.Add(Elmt)

			'Y-Axis Label with positive Head in feet
			Elmt = New Label
			Elmt.IsHitTestVisible = False
			' The right axis adds the orifice elevation to the head. Head 2.5 with OrElev 100
			' reads 102.5 water-surface elevation.
			Elmt.Content = Format(Fix((BottomY + I * _scaleY) * 100) / 100 + OrElev(OrNo), UnitFormat)

			Elmt.Foreground = Brushes.Black
			Elmt.FontFamily = New FontFamily("Arial")
			Elmt.FontSize = OrigFontSize
			Elmt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
			DS = Elmt.DesiredSize
			Canvas.SetLeft(Elmt, SpanEndX + 0.01 * CanvasOr.Width)
			Canvas.SetTop(Elmt, SpanStartY - 0.5 * DS.Height)
			CanvasOr.Children.Add(Elmt)
		Next
		ptracer.Data = Geometry.Parse(sData)
		CanvasOr.Children.Add(ptracer)

		'=========================== Y-axis title
		Elmt = New Label
		Elmt.IsHitTestVisible = False
		Elmt.Content = "Head (" & UnitFeet & ")"
		Elmt.Foreground = Brushes.Black
		Elmt.FontFamily = New FontFamily("Arial")
		Elmt.FontSize = OrigFontSize
		Elmt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
		DS = Elmt.DesiredSize
		SpanStartX = XCanvasOr(pXmin) - 0.01 * CanvasOr.Width
		SpanStartY = YCanvasOr(TopY)
		Canvas.SetLeft(Elmt, SpanStartX - 1.1 * DS.Width)
		Canvas.SetTop(Elmt, SpanStartY - 1.5 * DS.Height)
		CanvasOr.Children.Add(Elmt)

		' =========== Y-axis Secondary Title
		Elmt = New Label
		Elmt.IsHitTestVisible = False
		Elmt.Content = "WS Elev (" & UnitFeet & ")"
		Elmt.Foreground = Brushes.Black
		Elmt.FontFamily = New FontFamily("Arial")
		Elmt.FontSize = OrigFontSize
		Elmt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
		DS = Elmt.DesiredSize
		SpanStartX = XCanvasOr(pXmin + XTicks * _scaleX) + 0.01 * CanvasOr.Width
		SpanStartY = YCanvasOr(TopY)
		Canvas.SetLeft(Elmt, SpanStartX - 0 * DS.Width)
		Canvas.SetTop(Elmt, SpanStartY - 1.5 * DS.Height)
		CanvasOr.Children.Add(Elmt)

		'===================== Plot Title
		Elmt = New Label
		Elmt.IsHitTestVisible = False
		Elmt.Content = OrId(OrNo) & " - Rating Curve"
		Elmt.Foreground = Brushes.Gray
		Elmt.FontFamily = New FontFamily("Arial Bold")
		Elmt.FontSize = 18
		Elmt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
		DS = Elmt.DesiredSize
		SpanStartX = XCanvasOr(CSng(pXmin + XTicks * _scaleX * 0.5))
		SpanStartY = YCanvasOr(TopY)
		Canvas.SetLeft(Elmt, SpanStartX - 0.5 * DS.Width)
		Canvas.SetTop(Elmt, SpanStartY - 1.25 * DS.Height)
		CanvasOr.Children.Add(Elmt)
		'================================================================================
		'Plot the rating curve
		If OrCurrentCalc(OrNo) = True Then
			Dim curveTrace As Path = New Path
			curveTrace.Stroke = Me.LineColor
			curveTrace.StrokeThickness = 3
			curveTrace.IsHitTestVisible = False
			' The curve runs from point 1 up to NPointsOr. Point 0 holds the minimum-head point
			' drawn below.
			SpanStartX = OrQ(OrNo, 1)
			SpanStartY = OrHead(OrNo, 1)
			sData = " M " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
			For SharedIndex = 2 To NPointsOr(OrNo)
				SpanEndX = OrQ(OrNo, SharedIndex)
				SpanEndY = OrHead(OrNo, SharedIndex)
				sData = sData + " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
			Next
			curveTrace.Data = Geometry.Parse(sData)
			CanvasOr.Children.Add(curveTrace)
		End If

		'================================================================================
		'Plot Minimum head on orifice line
		If OrCurrentCalc(OrNo) = True Then
			Dim minHeadTrace As Path = New Path
			minHeadTrace.Stroke = Me.LineColor
			minHeadTrace.StrokeThickness = 1
			minHeadTrace.StrokeDashArray = Me.LineDashArray
			minHeadTrace.IsHitTestVisible = False
			' The dashed line runs from the left grid edge across at minimum head to its Q, then
			' down to the bottom tick. The red dot marks the corner.
			SpanStartX = pXmin
			SpanStartY = OrHead(OrNo, 0)
			sData = " M " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
			SpanEndX = OrQ(OrNo, 0)
			SpanEndY = OrHead(OrNo, 0)
			sData = sData + " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
			SpanEndX = OrQ(OrNo, 0)
			SpanEndY = BottomY
			sData = sData + " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
			minHeadTrace.Data = Geometry.Parse(sData)
			CanvasOr.Children.Add(minHeadTrace)
			SpanEndX = XCanvasOr(OrQ(OrNo, 0))
			SpanEndY = YCanvasOr(OrHead(OrNo, 0))
			Canvas.SetLeft(OrRedCircle, SpanEndX - 0.5 * OrRedCircle.Width)
			Canvas.SetTop(OrRedCircle, SpanEndY - 0.5 * OrRedCircle.Height)
			CanvasOr.Children.Add(OrRedCircle)

		End If

	End Sub


	Private Sub BtnOrSection_Click(sender As Object, e As RoutedEventArgs) Handles BtnOrSection.Click
		' A ToggleButton flips IsChecked before Click fires. Unchecked here means the active view
		' was clicked again, so it is re-checked and the view is left as is.
		If Not BtnOrSection.IsChecked Then
			BtnOrSection.IsChecked = True
			Return      'Return if Section is already checked
		End If
		'only come to this point in sub if Section button is unchecked
		BtnOrRating.IsChecked = False
		ButOrDatumDn.Visibility = Visibility.Visible
		OrDataumLab.Visibility = Visibility.Visible
		ButOrDatumUp.Visibility = Visibility.Visible
		PlotOrSec()
	End Sub

	Private Sub BtnOrRating_Click(sender As Object, e As RoutedEventArgs) Handles BtnOrRating.Click
		If Not BtnOrRating.IsChecked Then
			BtnOrRating.IsChecked = True
			Return      'Return if Elevation is already checked
		End If
		'only come to this point in sub if Elevation button is unchecked
		BtnOrSection.IsChecked = False
		ButOrDatumDn.Visibility = Visibility.Hidden
		OrDataumLab.Visibility = Visibility.Hidden
		ButOrDatumUp.Visibility = Visibility.Hidden
		PlotOrRating()
	End Sub

	Private Sub ButOrDatumDn_Click(sender As Object, e As RoutedEventArgs) Handles ButOrDatumDn.Click
		' The datum shift is kept per orifice in whole units. Only the section view uses it, so
		' that view is redrawn and the project is marked unsaved.
		OryMinAdjust(OrNo) = OryMinAdjust(OrNo) - 1

		INeedSaved = True
		PlotOrSec()
	End Sub

	Private Sub ButOrDatumUp_Click(sender As Object, e As RoutedEventArgs) Handles ButOrDatumUp.Click
		OryMinAdjust(OrNo) = OryMinAdjust(OrNo) + 1
		INeedSaved = True
		PlotOrSec()
	End Sub

	Private Sub BtnOrRefresh_Click(sender As Object, e As RoutedEventArgs) Handles BtnOrRefresh.Click
		' Going back to 0 removes any datum shift before the redraw.
		OryMinAdjust(OrNo) = 0        'Reset Zoom factors to allow cross-section to fully open viewing window
		PlotDirectorOr()
		INeedSaved = True
	End Sub

	Private Sub OrOutputGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles OrOutputGrid.SelectionChanged
		' BottomRow is zero-based. The +1 passes a one-based row number.
		Dim rowsel As Integer = OrOutputGrid.Selection.BottomRow + 1
		UpdateOrPlotData(rowsel)
		PlotDirectorOr()
	End Sub
	Private Sub BtnChSection_Click(sender As Object, e As RoutedEventArgs) Handles BtnChSection.Click
		If Not BtnChSection.IsChecked Then
			BtnChSection.IsChecked = True
			Return      'Return if Section is already checked
		End If
		'only come to this point in sub if Section button is unchecked
		BtnChRating.IsChecked = False
		CheckEGLCh.Visibility = Visibility.Visible
		PlotChSec()
	End Sub
	Private Sub BtnChRating_Click(sender As Object, e As RoutedEventArgs) Handles BtnChRating.Click
		If Not BtnChRating.IsChecked Then
			BtnChRating.IsChecked = True
			Return      'Return if Elevation is already checked
		End If
		'only come to this point in sub if Elevation button is unchecked
		BtnChSection.IsChecked = False
		CheckEGLCh.Visibility = Visibility.Hidden
		PlotChRating()
	End Sub

	Private Sub MenuCopyOrGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyOrGrid.Click
		' Switches to range mode so a full block can be selected, then restores row mode
		' afterwards.
		OrOutputGrid.SelectionMode = C1.WPF.FlexGrid.SelectionMode.CellRange
		' Copies every row and all columns except the last.
		OrOutputGrid.Select(0, 0, OrOutputGrid.Rows.Count - 1, OrOutputGrid.Columns.Count - 2, False)
		OrOutputGrid.Copy()
		OrOutputGrid.SelectionMode = C1.WPF.FlexGrid.SelectionMode.Row
		Msg = "Orifice Output Grid has been copied to the Windows Clipboard"
		MessageBox.Show(Msg, "Copy Output Table", MessageBoxButton.OK)
	End Sub

	Private Sub MenuExportOrGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportOrGrid.Click
		ExportGrid("OrOutputGrid")
	End Sub

	Private Sub MenuSaveOrPlot_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveOrPlot.Click
		SaveChart("Orifice")
	End Sub
	Private Sub btnReportOr_Click(sender As Object, e As RoutedEventArgs) Handles btnReportOr.Click
		' OrType 0 means there is no orifice to report, so the report is not opened.
		If OrType(OrNo) = 0 Then Exit Sub
		'When this routine is called, an orifice is selected and a plot is available
		OrificeImage = New Image 'Clear the Previous OrPlot
		'https://www.codeproject.com/Tips/478909/WPF-Save-Canvas
		Dim target As New RenderTargetBitmap(CInt(CanvasOr.ActualWidth), CInt(CanvasOr.ActualHeight), 96, 96, PixelFormats.Pbgra32)
		target.Render(CanvasOr)
		OrificeImage.Height = CanvasOr.ActualHeight
		OrificeImage.Width = CanvasOr.ActualWidth
		OrificeImage.Source = target
		' ShowDialog blocks, so Report.Orifice is set only while the report window is open.
		Report.Orifice = True
		Dim RepWin As New ReportViewerWindow
		RepWin.ShowDialog()
		Report.Orifice = False
	End Sub

End Class
