' Lays out the Composite C worksheet as 8.5 by 11 inch fixed pages added to MyReport, placing
' every label and rule on a canvas in grid units (scaled by _gridScale) measured from MarginL and
' MarginT. BuildCompCRep repeats one page cycle: it draws the header and column captions, then
' walks the report lines forward or in reverse. Each line with a usable entry gets a four-unit
' block of entries and totals. A page holds at most eight blocks, and the next page resumes at the
' line after the last one drawn. The frame and column rules are added after the blocks, so they
' draw over the gray totals bands.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Globalization
Partial Public Class CompositeReportWindow
	Inherits Window

#Region "Composite C Fill"
	''' <summary>
	''' Any exception stops the build and is shown in a message box; pages already added stay in
	''' MyReport.
	''' </summary>
	Sub BuildCompCRep()
		Dim PgSize As New Size(816, 1056)	'8.5X11 @96DPI
		Dim iPage As Integer = 0
		Dim iPageM As Object = 32
		' Caps the blocks per page: the scan exits once ac reaches Lop8 - 1, that is, after the
		' eighth block.
		Dim Lop8 As Integer = 8
		Dim iLine As Integer = 0
		Try
			' ln counts every scanned line, qualifying or not, across all pages; it is not reset
			' per page, and the page loop stops once it reaches LastLineNo.
			Dim ln As Integer = 0
			Dim z1 As Integer = 1
			Dim z2 As Integer = LastLineNo
			' In reverse mode the scan bounds swap so lines run from LastLineNo down to 1; z1 is
			' moved on after each page.
			If ReverseRep Then
				z1 = LastLineNo
				z2 = 1
			End If
			Do
				MyReport.DocumentPaginator.PageSize = PgSize
				Dim page As New FixedPage()
				page.Width = PgSize.Width
				page.Height = PgSize.Height
				Dim canvas As New Controls.Canvas()
				canvas.Width = MyReport.DocumentPaginator.PageSize.Width
				canvas.Height = MyReport.DocumentPaginator.PageSize.Height
				page.Children.Add(canvas)
				'Title
				Dim lbl As New Label()
				lbl.Foreground = Brushes.Black
				lbl.FontFamily = New Media.FontFamily("Arial")
				lbl.FontSize = 24
				lbl.Content = "Composite C Worksheet"
				'Centered On .5" Boundary
				lbl.SetValue(Canvas.TopProperty, CDbl(MarginT))
				lbl.SetValue(Canvas.LeftProperty, CDbl(MarginL - 0.25 * _gridScale))
				Canvas.Children.Add(lbl)
				lbl = New Label
				lbl.FontSize = 10
				lbl.Content = "Project Name: " & ProjTitle
				' DesiredSize stays zero until Measure runs, so each label is measured before its
				' width or height is used to center or right-align it.
				lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
				Dim desiredSize As Size = lbl.DesiredSize
				lbl.SetValue(Canvas.TopProperty, CDbl(MarginT))
				' Subtracting the measured width right-aligns the text so its right edge sits at
				' 30.25 grid units.
				lbl.SetValue(Canvas.LeftProperty, CDbl(MarginL + 30 * _gridScale - desiredSize.Width + 0.25 * _gridScale))
				Canvas.Children.Add(lbl)
				'Product Version
				lbl = New Label
				lbl.FontSize = 10
				lbl.Content = ProdName & AppVersion
				lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
				desiredSize = lbl.DesiredSize
				lbl.SetValue(Canvas.TopProperty, CDbl(MarginT + (1.7 * _gridScale) - (desiredSize.Height * 0.5)))
				lbl.SetValue(Canvas.LeftProperty, CDbl(MarginL - 0.25 * _gridScale))
				Canvas.Children.Add(lbl)
				'Date
				lbl = New Label
				lbl.FontSize = 10
				lbl.Content = DateString
				lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
				desiredSize = lbl.DesiredSize
				lbl.SetValue(Canvas.TopProperty, CDbl(MarginT + (1.5 * _gridScale) - (desiredSize.Height * 0.5)))
				lbl.SetValue(Canvas.LeftProperty, CDbl(MarginL + 30 * _gridScale - desiredSize.Width + 0.25 * _gridScale))
				Canvas.Children.Add(lbl)
				'Column Headings
				Dim cX() As Integer = {1, 6, 12, 16, 20, 24, 28}
				Dim cC() As String = {"Line" & Chr(13) & "No", "Description", "Drainage" & Chr(13) & "Area", "Runoff" & Chr(13) & "Coeff", "C x A", "Composite", "Structure" & Chr(13) & "ID"}
				For CursorX = 0 To UBound(cX)
					lbl = New Label()
					lbl.FontFamily = New Media.FontFamily("Arial Bold")
					lbl.FontSize = 11
					lbl.Content = cC(CursorX)
					lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
					desiredSize = lbl.DesiredSize
					lbl.SetValue(Canvas.TopProperty, CDbl(MarginT + (3.125 * _gridScale) - (desiredSize.Height * 0.5)))
					lbl.SetValue(Canvas.LeftProperty, CDbl(MarginL + (cX(CursorX) * _gridScale) - (desiredSize.Width * 0.5)))
					Canvas.Children.Add(lbl)
				Next CursorX
				'Units
				Dim uX() As Integer = {12, 16, 24}
				Dim uC() As String = {"(" & UnitAcre & ")", "(C)", "(C)"}
				For CursorX = 0 To UBound(uX)
					lbl = New Label()
					lbl.FontFamily = New Media.FontFamily("Arial Bold")
					lbl.FontSize = 12
					lbl.Content = uC(CursorX)
					lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
					desiredSize = lbl.DesiredSize
					lbl.SetValue(Canvas.TopProperty, CDbl(MarginT + (4.5 * _gridScale) - (desiredSize.Height * 0.5)))
					lbl.SetValue(Canvas.LeftProperty, CDbl(MarginL + (uX(CursorX) * _gridScale) - (desiredSize.Width * 0.5)))
					Canvas.Children.Add(lbl)
				Next CursorX
				' Left edges of the Description, Area, Coeff and C x A values, just inside the
				' column rules at 2, 10, 14 and 18.
				Dim dX() As Single = {2.25, 11.25, 15.25, 19.25}
				Dim C As Single
				Dim A As Single
				' Index of the block on this page; starting at -1 makes the first qualifying line
				' block 0, and the Dim inside the Do resets it on every page.
				Dim ac As Integer = -1
				Dim sk As String = ""
				Dim sI As Integer = 1
				If ReverseRep Then sI = -1
				For ConnectingScanIndex = z1 To z2 Step sI
					ln += 1
					' And binds tighter than Or, so a line qualifies when any of entries 1 to 3
					' has both area and coefficient above zero. A line that fails still counts in
					' ln but gets no block and no space.
					If CompA(ConnectingScanIndex, 1) > 0 And CompRC(ConnectingScanIndex, 1) > 0 Or CompA(ConnectingScanIndex, 2) > 0 And CompRC(ConnectingScanIndex, 2) > 0 Or CompA(ConnectingScanIndex, 3) > 0 And CompRC(ConnectingScanIndex, 3) > 0 Then
						ac += 1
						'GridLine
						gridLines = New Windows.Shapes.Path()
						gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
						gridLines.StrokeThickness = _gridScale
						sData = ""
						CurrentX = MarginL
						' Block ac spans 4 units starting at 5 + ac * 4, with entry rows at 5.5,
						' 6.5 and 7.5 and totals at 8.5 relative to the block; for example, ac = 2
						' centers its totals band at 16.5.
						CurrentY = MarginT + ((8.5 + (ac * 4)) * _gridScale)
						EndX = CurrentX + (30 * _gridScale)
						' InvariantCulture keeps a dot as the decimal separator so Geometry.Parse
						' reads the path in any culture; M moves to a point and H draws a
						' horizontal line from it.
						sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
						sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
						gridLines.Data = Media.Geometry.Parse(sData)
						Canvas.Children.Add(gridLines)
						'Shaded Box
						gridLines = New Windows.Shapes.Path()
						gridLines.Stroke = Brushes.Black
						gridLines.StrokeThickness = 1
						sData = ""
						' Short rules at 6 and 7 span only columns 2 to 22, dividing the entry
						' rows; the full-width rules at 8 and 9 bound the totals row.
						CurrentX = MarginL + (2 * _gridScale)
						CurrentY = MarginT + ((6 + (ac * 4)) * _gridScale)
						EndX = CurrentX + (20 * _gridScale)
						sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
						sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
						CurrentY = MarginT + ((7 + (ac * 4)) * _gridScale)
						sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
						sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
						CurrentX = MarginL
						CurrentY = MarginT + ((8 + (ac * 4)) * _gridScale)
						EndX = CurrentX + (30 * _gridScale)
						sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
						sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
						CurrentY = MarginT + ((9 + (ac * 4)) * _gridScale)
						sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
						sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
						gridLines.Data = Media.Geometry.Parse(sData)
						Canvas.Children.Add(gridLines)
						lbl = New Label()
						lbl.FontFamily = New Media.FontFamily("Arial Bold")
						lbl.FontSize = 12
						lbl.Content = "Totals"
						lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
						desiredSize = lbl.DesiredSize
						lbl.SetValue(Canvas.TopProperty, CDbl(MarginT + ((8.5 + (ac * 4)) * _gridScale) - (desiredSize.Height * 0.5)))
						' Subtracting the whole width right-aligns "Totals" to 9.5, just left of
						' the Description rule at 10.
						lbl.SetValue(Canvas.LeftProperty, CDbl(MarginL + (9.5 * _gridScale) - (desiredSize.Width)))
						Canvas.Children.Add(lbl)
						lbl = New Label()
						lbl.FontFamily = New Media.FontFamily("Arial Bold")
						lbl.FontSize = 14
						' Shows the report line index rather than ac, so skipped lines leave gaps
						' in the numbering.
						lbl.Content = ConnectingScanIndex.ToString
						lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
						desiredSize = lbl.DesiredSize
						lbl.SetValue(Canvas.TopProperty, CDbl(MarginT + ((6.5 + (ac * 4)) * _gridScale) - (desiredSize.Height * 0.5)))
						lbl.SetValue(Canvas.LeftProperty, CDbl(MarginL + (1 * _gridScale) - (desiredSize.Width * 0.5)))
						Canvas.Children.Add(lbl)
						'InLidStr
						lbl = New Label()
						lbl.FontFamily = New Media.FontFamily("Arial")
						lbl.FontSize = 12
						lbl.Content = InLid(ConnectingScanIndex)
						lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
						desiredSize = lbl.DesiredSize
						lbl.SetValue(Canvas.TopProperty, CDbl(MarginT + ((6.5 + (ac * 4)) * _gridScale) - (desiredSize.Height * 0.5)))
						lbl.SetValue(Canvas.LeftProperty, CDbl(MarginL + (28 * _gridScale) - (desiredSize.Width * 0.5)))
						Canvas.Children.Add(lbl)
						Dim ca As Single = 0
						Dim cxTotal As Single = 0
						' Sums area and C times area over all composite entries of the line; these
						' feed the totals row and the weighted C.
						For ColumnIndex = 1 To MaxComposite
							ca += CompA(ConnectingScanIndex, ColumnIndex)
							cxTotal += (CompA(ConnectingScanIndex, ColumnIndex) * CompRC(ConnectingScanIndex, ColumnIndex))
							Dim dC() As String = {CompDesc(ConnectingScanIndex, ColumnIndex), Format(CompA(ConnectingScanIndex, ColumnIndex), "0.000"), Format(CompRC(ConnectingScanIndex, ColumnIndex), UnitFormat), Format(CompA(ConnectingScanIndex, ColumnIndex) * CompRC(ConnectingScanIndex, ColumnIndex), "0.000")}
							For CursorX = 0 To UBound(dX)
								lbl = New Label()
								lbl.FontFamily = New Media.FontFamily("Arial")
								lbl.FontSize = 12
								lbl.Content = dC(CursorX)
								' Zero numeric cells are blanked, but the description (CursorX 0)
								' is always shown. Val only accepts a dot as the decimal point, so
								' comma decimals from culture formatting are converted first:
								' "0,000" becomes 0 and is hidden.
								If CursorX > 0 And Val(dC(CursorX).Replace(",", ".")) = 0 Then lbl.Content = ""
								lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
								desiredSize = lbl.DesiredSize
								' Entry ColumnIndex sits on row 4.5 + ColumnIndex of its block,
								' giving 5.5, 6.5 and 7.5 for entries 1 to 3.
								lbl.SetValue(Canvas.TopProperty, CDbl(MarginT + ((4.5 + ColumnIndex + (ac * 4)) * _gridScale) - (desiredSize.Height * 0.5)))
								lbl.SetValue(Canvas.LeftProperty, CDbl(MarginL + (dX(CursorX) * _gridScale)))
								Canvas.Children.Add(lbl)
							Next CursorX
						Next ColumnIndex
						'Composite Totals
						lbl = New Label()
						lbl.FontFamily = New Media.FontFamily("Arial Bold")
						lbl.FontSize = 12
						lbl.Content = Format(ca, "0.000")
						lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
						desiredSize = lbl.DesiredSize
						lbl.SetValue(Canvas.TopProperty, CDbl(MarginT + ((8.5 + (ac * 4)) * _gridScale) - (desiredSize.Height * 0.5)))
						lbl.SetValue(Canvas.LeftProperty, CDbl(MarginL + (11.25 * _gridScale)))
						Canvas.Children.Add(lbl)
						lbl = New Label()
						lbl.FontFamily = New Media.FontFamily("Arial Bold")
						lbl.FontSize = 12
						lbl.Content = Format(cxTotal, "0.000")
						lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
						desiredSize = lbl.DesiredSize
						lbl.SetValue(Canvas.TopProperty, CDbl(MarginT + ((8.5 + (ac * 4)) * _gridScale) - (desiredSize.Height * 0.5)))
						lbl.SetValue(Canvas.LeftProperty, CDbl(MarginL + (19.25 * _gridScale)))
						Canvas.Children.Add(lbl)
						lbl = New Label()
						lbl.FontFamily = New Media.FontFamily("Arial Bold")
						lbl.FontSize = 14
						Comp = 0
						' Composite C is the area-weighted mean cxTotal / ca and stays 0 when
						' there is no area. It is then cut to two decimals with CInt(x * 100) *
						' 0.01; for example, 1.71 / 2.5 = 0.684 gives 68.4, then 68, then 0.68.
						' CInt rounds exact halves to even.
						If ca > 0 Then Comp = cxTotal / ca
						Comp = CInt(Comp * 100)
						Comp *= 0.01
						lbl.Content = Format(Comp, UnitFormat)
						lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
						desiredSize = lbl.DesiredSize
						lbl.SetValue(Canvas.TopProperty, CDbl(MarginT + ((8.5 + (ac * 4)) * _gridScale) - (desiredSize.Height * 0.5)))
						lbl.SetValue(Canvas.LeftProperty, CDbl(MarginL + (23.25 * _gridScale)))
						Canvas.Children.Add(lbl)
						' Ends the scan after the eighth block so the page does not overflow the
						' frame; the last totals band, at 36.5, stays above the rule at 39.
						If ac = (Lop8 - 1) Then Exit For
					End If
				Next
				' After Exit For, the loop variable still holds the last drawn line, so adding sI
				' starts the next page at the following line. When the scan runs to its end, ln
				' has reached LastLineNo and the Do exits before z1 is used again.
				z1 = ConnectingScanIndex + sI
				'Box
				gridLines = New Windows.Shapes.Path()
				gridLines.Stroke = Brushes.Black
				gridLines.StrokeThickness = 1
				sData = ""
				CurrentX = MarginL
				CurrentY = MarginT + (2.25 * _gridScale)
				EndX = CurrentX + (30 * _gridScale)
				' The outer frame runs from 2.25 to 40 grid units, enclosing the headings, the
				' eight block slots and the footer area.
				EndY = CurrentY + (37.75 * _gridScale)
				sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
				sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
				sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
				sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
				sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
				gridLines.Data = Media.Geometry.Parse(sData)
				Canvas.Children.Add(gridLines)

				'Header Line
				gridLines = New Windows.Shapes.Path()
				gridLines.Stroke = Brushes.Black
				gridLines.StrokeThickness = 1
				sData = ""
				CurrentX = MarginL
				' The rule at 5 separates the captions from the data; the rule at 39 closes the
				' table above the file name footer. Both share one path with the column rules.
				CurrentY = MarginT + (5 * _gridScale)
				EndX = CurrentX + (30 * _gridScale)
				EndY = CurrentY
				sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
				sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
				CurrentX = MarginL
				CurrentY = MarginT + (39 * _gridScale)
				EndX = CurrentX + (30 * _gridScale)
				EndY = CurrentY
				sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
				sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
				'Column Lines
				Dim vX() As Integer = {2, 10, 14, 18, 22, 26}
				For CursorX = 0 To UBound(vX)
					CurrentX = MarginL + (vX(CursorX) * _gridScale)
					CurrentY = MarginT + (2.25 * _gridScale)
					EndY = MarginT + (39 * _gridScale)
					sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
					sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
				Next CursorX
				gridLines.Data = Media.Geometry.Parse(sData)
				Canvas.Children.Add(gridLines)
				'Project File Name on Header
				If SwsFilename <> "" Then
					lbl = New Label()
					lbl.FontFamily = New Media.FontFamily("Arial Italic")
					lbl.FontSize = 8
					lbl.Content = "Project File: " & SwsFilename
					lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
					desiredSize = lbl.DesiredSize
					lbl.SetValue(Canvas.TopProperty, CDbl(MarginT + (39.5 * _gridScale) - (desiredSize.Height * 0.5)))
					lbl.SetValue(Canvas.LeftProperty, CDbl(MarginL + (30 * _gridScale) - desiredSize.Width))
					Canvas.Children.Add(lbl)
				End If
				Dim pageContent As New PageContent()
				' A FixedPage is attached to the document through a PageContent, which takes it as
				' its child via IAddChild.
				DirectCast(pageContent, IAddChild).AddChild(page)
				MyReport.Pages.Add(pageContent)
				PageNo += 1
				' Because this test comes after the page is added, at least one page is always
				' produced, even when LastLineNo is 0 and no line is scanned.
				If ln >= LastLineNo Then Exit Do
			Loop
		Catch ex As Exception
			MsgBox(ex.Message)
		Finally
		End Try
	End Sub
#End Region

End Class
