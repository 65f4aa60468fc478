' Lays out one fixed-size worksheet page for a single hydrograph's travel-time calculation and
' appends it to MyReport. The page is a Canvas on a FixedPage. Every position is MarginL or
' MarginT plus a multiple of _gridSpacing, so text rows are centered on half-grid lines and the
' three segment columns sit at 11, 17 and 23 grids, with subtotals at 28. The method draws the
' header text, shaded bands and grid lines as path markup. It then fills the sheet-flow,
' shallow-concentrated-flow and channel-flow sections, computing each segment's travel time from
' per-hydrograph arrays. PageNo is printed on the page and advanced only after the page has been
' added.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Globalization

Partial Public Class ReportViewerWindow
    Inherits Window

    ''' <summary>
    ''' HydNo indexes the hydrograph-level arrays; the segment arrays take a second index from 1 to
    ''' 3 for columns A, B and C. Any exception ends the method with a message box, so no page is
    ''' added and PageNo stays the same.
    ''' </summary>
    Public Sub BuildTR55Work(ByVal HydNo As Integer)

        Try
            ' At 96 device-independent units per inch, 816 by 1056 is an 8.5 by 11 inch page.
            Dim PageRect As New Size(816, 1056)
            Dim sContent As String = ""
            MyReport.DocumentPaginator.PageSize = PageRect
            Dim fp As New FixedPage
            fp.Width = PageRect.Width
            fp.Height = PageRect.Height
            Dim cv As New Canvas
            Dim pc As PageContent
            cv.Width = MyReport.DocumentPaginator.PageSize.Width
            cv.Height = MyReport.DocumentPaginator.PageSize.Height
            fp.Children.Add(cv)
            Dim L1 As New Label
            L1.Foreground = Brushes.Black
            L1.FontFamily = New FontFamily("Arial")
            L1.FontSize = 24
            L1.Content = "TR55 Worksheet"
            Canvas.SetTop(L1, MarginT)
            ' The quarter-grid shift to the left pulls the label's text back toward the margin
            ' line, past the label's own padding.
            Canvas.SetLeft(L1, MarginL - 0.25 * _gridSpacing)
            cv.Children.Add(L1)
            L1 = New Label
            L1.FontSize = 10
            L1.Content = "Project Name: " & ProjTitle
            ' Measuring with unlimited space fills DesiredSize before any layout pass. The
            ' right-aligned and centered placements below depend on it, and without the call
            ' DesiredSize would be zero.
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim sz As Size = L1.DesiredSize
            Canvas.SetTop(L1, MarginT)
            ' Right-aligns against the right margin: left equals page width minus MarginR minus
            ' the measured width, plus the quarter-grid padding offset.
            Canvas.SetLeft(L1, cv.Width() - MarginR - sz.Width + 0.25 * _gridSpacing)
            cv.Children.Add(L1)
            L1 = New Label
            L1.FontSize = 10
            L1.Content = "Studio Express by Riverbend Engineering " & AppVersion
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 2 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL - 0.25 * _gridSpacing)
            cv.Children.Add(L1)
            L1 = New Label
            L1.FontSize = 10
            ' DateString is the current system date as text, right-aligned opposite the version
            ' line.
            L1.Content = DateString
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 2 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, cv.Width() - MarginR - sz.Width + 0.25 * _gridSpacing)
            cv.Children.Add(L1)

            ' gridLines, sData and the Span coordinates are class-level fields reused for every
            ' path on this page. Each path resets sData before building its own markup.
            gridLines = New Windows.Shapes.Path()
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            ' A rule 30 grids wide, 1.5 grids below the top margin, separates the page header from
            ' the hydrograph title.
            SpanStartX = MarginL : SpanStartY = CSng(MarginT + 1.5 * _gridSpacing) : SpanEndX = SpanStartX + 30 * _gridSpacing : SpanEndY = SpanStartY
            ' Coordinates are written with the invariant culture because path markup needs a dot
            ' as the decimal separator and uses commas between X and Y. Under a comma-decimal
            ' culture, Geometry.Parse would fail or misread the points.
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)

            L1 = New Label
            L1.Foreground = Brushes.Black
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 18
            ' The hydrograph id sits on row 3 at the left, with "Hyd. No." right-aligned on the
            ' same row. That label skips the quarter-grid offset, so its edge lies on MarginR.
            L1.Content = HyId(HydNo)
            Canvas.SetTop(L1, MarginT + 3 * _gridSpacing)
            Canvas.SetLeft(L1, MarginL - 0.25 * _gridSpacing)
            cv.Children.Add(L1)

            L1 = New Label
            L1.Foreground = Brushes.Black
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 18
            L1.Content = "Hyd. No. " & HydNo.ToString
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 3 * _gridSpacing)
            Canvas.SetLeft(L1, cv.Width() - MarginR - sz.Width)
            cv.Children.Add(L1)

            L1 = New Label
            L1.Foreground = Brushes.Black
            L1.FontFamily = New FontFamily("Arial")
            L1.FontSize = 14
            L1.Content = GetHydName(HydType(HydNo))
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 4 * _gridSpacing)
            Canvas.SetLeft(L1, MarginL - 0.25 * _gridSpacing)
            cv.Children.Add(L1)

            ' One path draws three light bands, each one grid thick, across the value columns from
            ' 8 to 30 grids at 9.5, 18.5 and 26.5 grids. These shade the three section-title rows.
            gridLines = New Windows.Shapes.Path()
            gridLines.StrokeThickness = _gridSpacing
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            SpanStartX = MarginL + 8 * _gridSpacing : SpanStartY = CSng(MarginT + 9.5 * _gridSpacing) : SpanEndX = SpanStartX + 22 * _gridSpacing
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            SpanStartY = CSng(MarginT + 18.5 * _gridSpacing)
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            SpanStartY = CSng(MarginT + 26.5 * _gridSpacing)
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)

            ' A darker band two grids thick, centered at 7 grids, covers rows 6 to 8 across the
            ' full width, which is the column-header area.
            gridLines = New Windows.Shapes.Path()
            gridLines.StrokeThickness = _gridSpacing * 2
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(200, 200, 200))
            SpanStartX = MarginL : SpanStartY = MarginT + 7 * _gridSpacing : SpanEndX = SpanStartX + cv.Width() - MarginL - MarginR
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)

            ' A lighter one-grid band at 6.5 grids, from 7 to 26 grids across, sits behind the
            ' Segments caption.
            gridLines = New Windows.Shapes.Path()
            gridLines.StrokeThickness = _gridSpacing * 1
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            SpanStartX = MarginL + 7 * _gridSpacing : SpanStartY = CSng(MarginT + 6.5 * _gridSpacing) : SpanEndX = SpanStartX + 19 * _gridSpacing
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)

            ' An 8-grid-thick vertical stroke centered at 4 grids fills the description column
            ' from 0 to 8 grids, rows 6 to 37.
            gridLines = New Windows.Shapes.Path()
            gridLines.StrokeThickness = _gridSpacing * 8
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(200, 200, 200))
            SpanStartX = MarginL + 4 * _gridSpacing : SpanStartY = MarginT + 6 * _gridSpacing : SpanEndX = SpanStartX : SpanEndY = SpanStartY + 31 * _gridSpacing
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)

            gridLines = New Windows.Shapes.Path()
            gridLines.StrokeThickness = 1
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))

            ' Column dividers go at 8, 14, 20 and 26 grids. The outer two start at row 6; the
            ' inner two start at row 7 so the Segments caption spanning A to C is not cut through.
            For SharedIndex = 0 To 3
                If SharedIndex = 0 Or SharedIndex = 3 Then
                    SpanStartY = MarginT + 6 * _gridSpacing : SpanEndY = SpanStartY + 31 * _gridSpacing
                Else
                    SpanStartY = MarginT + 7 * _gridSpacing : SpanEndY = SpanStartY + 30 * _gridSpacing
                End If
                SpanStartX = MarginL + 8 * _gridSpacing + SharedIndex * 6 * _gridSpacing
                sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Next
            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)

            gridLines = New Windows.Shapes.Path()
            gridLines.StrokeThickness = 1
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            SpanStartX = MarginL : SpanEndX = SpanStartX + 30 * _gridSpacing : SpanStartY = MarginT + 7 * _gridSpacing : SpanEndY = SpanStartY + 30 * _gridSpacing
            ' Horizontal rules run at rows 8 through 37. A further rule at row 7 spans only the
            ' value columns, so the Description header cell stays merged over rows 6 to 8.
            For SharedIndex = 1 To 30
                SpanStartY = MarginT + (7 + SharedIndex) * _gridSpacing
                sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            Next
            SpanStartX = MarginL + 8 * _gridSpacing : SpanEndX = SpanStartX + 22 * _gridSpacing : SpanStartY = MarginT + 7 * _gridSpacing : SpanEndY = SpanStartY
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)

            gridLines = New Windows.Shapes.Path()
            gridLines.Stroke = Brushes.DarkGray
            gridLines.StrokeThickness = 1
            ' The border is the last line path added, so its darker stroke lies on top of the
            ' grid. It is a closed rectangle from row 6 at MarginL to 30 grids right and row 37.
            sData = "" : SpanStartX = MarginL : SpanStartY = MarginT + 6 * _gridSpacing : SpanEndX = SpanStartX + 30 * _gridSpacing : SpanEndY = SpanStartY + 31 * _gridSpacing
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)

            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 12
            L1.Content = "Description"
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 7 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL + 4 * _gridSpacing - sz.Width * 0.5)
            cv.Children.Add(L1)

            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 12
            L1.Content = "Segments"
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 6.5 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL + 17 * _gridSpacing - sz.Width * 0.5)
            cv.Children.Add(L1)

            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 12
            ' Headings A, B and C are centered at 11, 17 and 23 grids, midway between the
            ' dividers; Tc is centered at 28.
            L1.Content = "A"
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 7.5 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL + 11 * _gridSpacing - sz.Width * 0.5)
            cv.Children.Add(L1)

            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 12
            L1.Content = "B"
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 7.5 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL + 17 * _gridSpacing - sz.Width * 0.5)
            cv.Children.Add(L1)

            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 12
            L1.Content = "C"
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 7.5 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL + 23 * _gridSpacing - sz.Width * 0.5)
            cv.Children.Add(L1)

            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 12
            L1.Content = "Tc (min)"
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 7.5 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL + 28 * _gridSpacing - sz.Width * 0.5)
            cv.Children.Add(L1)

            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 12
            L1.Content = "Sheet Flow"
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 9.5 * _gridSpacing - sz.Height * 0.5)
            ' Row captions are right-aligned at 7.75 grids, a quarter grid inside the description
            ' column's right edge at 8.
            Canvas.SetLeft(L1, MarginL + 7.75 * _gridSpacing - sz.Width)
            cv.Children.Add(L1)

            For SharedIndex = 1 To 5
                L1 = New Label
                L1.FontFamily = New FontFamily("Arial")
                L1.FontSize = 12
                Select Case SharedIndex
                    Case 1
                        L1.Content = "Description"
                    Case 2
                        L1.Content = "Manning's n"
                    Case 3
                        L1.Content = "Flow Length (" & UnitFeet & ")"
                    Case 4
                        L1.Content = "2-yr, 24-hr Precip. (" & UnitIn & ")"
                    Case 5
                        L1.Content = "Land Slope (%)"
                End Select
                L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = L1.DesiredSize
                ' Captions 1 to 5 land at 10.5 through 14.5 grids, directly under the section
                ' title at 9.5. The section's travel-time row sits at 16.5.
                Canvas.SetTop(L1, MarginT + (9.5 + SharedIndex) * _gridSpacing - sz.Height * 0.5)
                Canvas.SetLeft(L1, MarginL + 7.75 * _gridSpacing - sz.Width)
                cv.Children.Add(L1)

            Next
            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 12
            L1.Content = "Travel Time (min)"
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 16.5 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL + 7.75 * _gridSpacing - sz.Width)
            cv.Children.Add(L1)

            ' P accumulates the three sheet-flow segment times, in minutes.
            Dim P As Single = 0.0#, V As Single
            For SecondaryIndex = 1 To 3
                For SharedIndex = 1 To 5
                    L1 = New Label
                    L1.FontFamily = New FontFamily("Arial")
                    L1.FontSize = 12
                    Select Case SharedIndex
                        Case 1
                            L1.Content = SheetDescr(HydNo, SecondaryIndex)
                        Case 2
                            L1.Content = Format(SheetNv(HydNo, SecondaryIndex), "0.000")
                        Case 3
                            L1.Content = Format(SheetFl(HydNo, SecondaryIndex), UnitFormatB)
                        Case 4
                            L1.Content = Format(SheetPrecip(HydNo, SecondaryIndex), PrecipFormat)
                        Case 5
                            L1.Content = Format(SheetSlope(HydNo, SecondaryIndex), UnitFormatB)
                    End Select
                    L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = L1.DesiredSize
                    Canvas.SetTop(L1, MarginT + (9.5 + SharedIndex) * _gridSpacing - sz.Height * 0.5)
                    ' The x position for segment k is (5 + 6k) grids, which is 11, 17 and 23 for k
                    ' = 1, 2 and 3, matching the A, B and C headings.
                    Canvas.SetLeft(L1, MarginL + (5 + SecondaryIndex * 6) * _gridSpacing - sz.Width * 0.5)
                    cv.Children.Add(L1)
                Next
                ' Sheet-flow time uses the TR-55 form 0.007 (nL)^0.8 / (P2^0.5 s^0.4), which gives
                ' hours; slope is entered in percent and divided by 100. If precipitation or slope
                ' is zero or negative, the time is set to 0 instead of dividing by zero.
                If SheetPrecip(HydNo, SecondaryIndex) > 0 And SheetSlope(HydNo, SecondaryIndex) > 0 Then
                    V = CSng(0.007 * (SheetNv(HydNo, SecondaryIndex) * SheetFl(HydNo, SecondaryIndex)) ^ 0.8)
                    V = CSng(V / (SheetPrecip(HydNo, SecondaryIndex) ^ 0.5 * (SheetSlope(HydNo, SecondaryIndex) / 100) ^ 0.4))
                    ' Converts hours to minutes. Example: n = 0.15, L = 100, P2 = 3.5, slope 2%.
                    ' Then 15^0.8 = 8.73, times 0.007 gives 0.0611; the denominator is 1.871 *
                    ' 0.209 = 0.391; 0.0611 / 0.391 = 0.156 h, about 9.4 min.
                    V = V * 60
                Else : V = 0.0#
                End If
                ' An empty or zeroed segment adds 0, so unused columns leave the subtotal
                ' unchanged.
                P = P + V
                L1 = New Label
                L1.FontFamily = New FontFamily("Arial Bold")
                L1.FontSize = 12
                L1.Content = Format(V, "0.00")
                L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = L1.DesiredSize
                Canvas.SetTop(L1, MarginT + 16.5 * _gridSpacing - sz.Height * 0.5)
                Canvas.SetLeft(L1, MarginL + (5 + SecondaryIndex * 6) * _gridSpacing - sz.Width * 0.5)
                cv.Children.Add(L1)
            Next
            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 12
            ' The section subtotal goes in the Tc column at 28 grids on the travel-time row.
            L1.Content = Format(P, "0.00")
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 16.5 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL + 28 * _gridSpacing - sz.Width * 0.5)
            cv.Children.Add(L1)

            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 12
            L1.Content = "Shallow Concentrated Flow"
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 18.5 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL + 7.75 * _gridSpacing - sz.Width)
            cv.Children.Add(L1)

            For SharedIndex = 1 To 4
                L1 = New Label
                L1.FontFamily = New FontFamily("Arial")
                L1.FontSize = 12
                Select Case SharedIndex
                    Case 1
                        L1.Content = "Flow Length (" & UnitFeet & ")"
                    Case 2
                        L1.Content = "Watercourse Slope (%)"
                    Case 3
                        L1.Content = "Surface Description"
                    Case 4
                        L1.Content = "Average Velocity (" & UnitVel & ")"
                End Select
                L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = L1.DesiredSize
                Canvas.SetTop(L1, MarginT + (18.5 + SharedIndex) * _gridSpacing - sz.Height * 0.5)
                Canvas.SetLeft(L1, MarginL + 7.75 * _gridSpacing - sz.Width)
                cv.Children.Add(L1)
            Next
            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 12
            L1.Content = "Travel Time (min)"
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 24.5 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL + 7.75 * _gridSpacing - sz.Width)
            cv.Children.Add(L1)

            ' T holds each segment's time in both the shallow and channel sections, and Tc sums
            ' the shallow-flow times. Neither is reset between segments; each pass overwrites T.
            Dim T As Single, Tc As Single = 0.0#
            For SecondaryIndex = 1 To 3
                For SharedIndex = 1 To 4
                    L1 = New Label
                    L1.FontFamily = New FontFamily("Arial")
                    L1.FontSize = 12
                    Select Case SharedIndex
                        Case 1
                            L1.Content = Format(ShallowFl(HydNo, SecondaryIndex), UnitFormatB)
                        Case 2
                            L1.Content = Format(ShallowSlope(HydNo, SecondaryIndex), UnitFormatB)
                        Case 3
                            L1.Content = ShallowSurface(HydNo, SecondaryIndex)
                        Case 4
                            Dim VV As Single
                            ' Velocity is a coefficient times the square root of the slope as a
                            ' fraction. The larger coefficient applies only when the surface text
                            ' is exactly "Paved"; any other text, including an empty one, gets the
                            ' unpaved coefficient.
                            Select Case ShallowSurface(HydNo, SecondaryIndex)
                                Case "Paved"
                                    VV = CSng(20.3282 * (ShallowSlope(HydNo, SecondaryIndex) / 100) ^ 0.5)
                                Case Else
                                    VV = CSng(16.1345 * (ShallowSlope(HydNo, SecondaryIndex) / 100) ^ 0.5)
                            End Select
                            L1.Content = Format(VV, UnitFormatB)
                            ' Length divided by velocity gives seconds, and the extra 60 turns
                            ' that into minutes. Example: unpaved surface at 1% slope gives
                            ' 16.1345 * 0.1 = 1.61; for a length of 500, 500 / (60 * 1.61) = 5.17
                            ' min. A zero velocity gives 0 rather than a division by zero.
                            If VV > 0 Then T = ShallowFl(HydNo, SecondaryIndex) / (60 * VV) Else T = 0.0#
                            Tc = Tc + T
                    End Select
                    L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = L1.DesiredSize
                    Canvas.SetTop(L1, MarginT + (18.5 + SharedIndex) * _gridSpacing - sz.Height * 0.5)
                    Canvas.SetLeft(L1, MarginL + (5 + SecondaryIndex * 6) * _gridSpacing - sz.Width * 0.5)
                    cv.Children.Add(L1)
                Next
                ' T was set in the fourth row's case of the loop just finished, so this prints the
                ' current segment's shallow-flow time.
                L1 = New Label
                L1.FontFamily = New FontFamily("Arial Bold")
                L1.FontSize = 12
                L1.Content = Format(T, "0.00")
                L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = L1.DesiredSize
                Canvas.SetTop(L1, MarginT + 24.5 * _gridSpacing - sz.Height * 0.5)
                Canvas.SetLeft(L1, MarginL + (5 + SecondaryIndex * 6) * _gridSpacing - sz.Width * 0.5)
                cv.Children.Add(L1)
            Next
            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 12
            L1.Content = Format(Tc, "0.00")
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 24.5 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL + 28 * _gridSpacing - sz.Width * 0.5)
            cv.Children.Add(L1)

            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 12
            L1.Content = "Channel Flow"
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 26.5 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL + 7.75 * _gridSpacing - sz.Width)
            cv.Children.Add(L1)

            For SharedIndex = 1 To 6
                L1 = New Label
                L1.FontFamily = New FontFamily("Arial")
                L1.FontSize = 12
                Select Case SharedIndex
                    Case 1
                        L1.Content = "X-sectional Flow Area (" & UnitArea & ")"
                    Case 2
                        L1.Content = "Wetted Perimiter (" & UnitFeet & ")"
                    Case 3
                        L1.Content = "Channel Slope (%)"
                    Case 4
                        L1.Content = "Manning's n"
                    Case 5
                        L1.Content = "Velocity (" & UnitVel & ")"
                    Case 6
                        L1.Content = "Flow Length (" & UnitFeet & ")"
                End Select
                L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = L1.DesiredSize
                Canvas.SetTop(L1, MarginT + (26.5 + SharedIndex) * _gridSpacing - sz.Height * 0.5)
                Canvas.SetLeft(L1, MarginL + 7.75 * _gridSpacing - sz.Width)
                cv.Children.Add(L1)
            Next
            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 12
            L1.Content = "Travel Time (min)"
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 34.5 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL + 7.75 * _gridSpacing - sz.Width)
            cv.Children.Add(L1)

            ' Channel velocity is Manning's equation, 1.49 R^0.67 s^0.5 / n. The hydraulic radius
            ' R is area divided by wetted perimeter, and slope is entered in percent.
            Dim Rh As Single, Vel As Single, Tcc As Single = 0.0#
            For SecondaryIndex = 1 To 3
                ' A zero wetted perimeter gives R = 0. A zero R or n then gives zero velocity and
                ' zero time, so empty segments never divide by zero.
                If ChannelWp(HydNo, SecondaryIndex) > 0 Then Rh = ChannelArea(HydNo, SecondaryIndex) / ChannelWp(HydNo, SecondaryIndex) Else Rh = 0.0#
                If Rh > 0 And ChannelNv(HydNo, SecondaryIndex) > 0 Then
                    Vel = CSng(1.49 * Rh ^ 0.67 * (ChannelSlope(HydNo, SecondaryIndex) / 100) ^ 0.5)
                    Vel = Vel / ChannelNv(HydNo, SecondaryIndex)
                Else : Vel = 0.0#
                End If
                ' Example: area 10 and wetted perimeter 10 give R = 1; with slope 0.5% and n =
                ' 0.04, velocity is 1.49 * 0.0707 / 0.04 = 2.63. A length of 1000 then gives 1000
                ' / (60 * 2.63) = 6.33 min.
                If Vel > 0 Then T = ChannelFl(HydNo, SecondaryIndex) / (60 * Vel) Else T = 0.0#
                ' Unlike the shallow section, velocity and time are worked out before the rows are
                ' drawn, because row 5 displays Vel.
                Tcc = Tcc + T
                For SharedIndex = 1 To 6
                    L1 = New Label
                    L1.FontFamily = New FontFamily("Arial")
                    L1.FontSize = 12
                    Select Case SharedIndex
                        Case 1
                            L1.Content = Format(ChannelArea(HydNo, SecondaryIndex), UnitFormatB)
                        Case 2
                            L1.Content = Format(ChannelWp(HydNo, SecondaryIndex), UnitFormatB)
                        Case 3
                            L1.Content = Format(ChannelSlope(HydNo, SecondaryIndex), UnitFormatB)
                        Case 4
                            L1.Content = Format(ChannelNv(HydNo, SecondaryIndex), "0.000")
                        Case 5
                            L1.Content = Format(Vel, UnitFormatB)
                        Case 6
                            L1.Content = Format(ChannelFl(HydNo, SecondaryIndex), UnitFormatB)
                    End Select
                    L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = L1.DesiredSize
                    Canvas.SetTop(L1, MarginT + (26.5 + SharedIndex) * _gridSpacing - sz.Height * 0.5)
                    Canvas.SetLeft(L1, MarginL + (5 + SecondaryIndex * 6) * _gridSpacing - sz.Width * 0.5)
                    cv.Children.Add(L1)
                Next
                L1 = New Label
                L1.FontFamily = New FontFamily("Arial Bold")
                L1.FontSize = 12
                L1.Content = Format(T, "0.00")
                L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = L1.DesiredSize
                Canvas.SetTop(L1, MarginT + 34.5 * _gridSpacing - sz.Height * 0.5)
                Canvas.SetLeft(L1, MarginL + (5 + SecondaryIndex * 6) * _gridSpacing - sz.Width * 0.5)
                cv.Children.Add(L1)
            Next
            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 12
            L1.Content = Format(Tcc, "0.00")
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 34.5 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL + 28 * _gridSpacing - sz.Width * 0.5)
            cv.Children.Add(L1)

            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 14
            L1.Content = "Total Travel Time"
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 36.5 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL + 7.75 * _gridSpacing - sz.Width)
            cv.Children.Add(L1)

            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 14
            ' The total shown is read from TimeOfConcentration(HydNo); the three subtotals drawn
            ' above are not added here. The format shows at most two decimals and drops trailing
            ' zeros.
            L1.Content = Format(TimeOfConcentration(HydNo), "##0.##") & " min"
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 36.5 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL + 28 * _gridSpacing - sz.Width * 0.5)
            cv.Children.Add(L1)

            L1 = New Label
            L1.FontFamily = New FontFamily("Arial Bold")
            L1.FontSize = 10
            ' The page number comes from the class-level PageNo, which is advanced only after this
            ' page has been added.
            L1.Content = "- " & Format(PageNo, "##0") & " -"
            L1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = L1.DesiredSize
            Canvas.SetTop(L1, MarginT + 40.5 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(L1, MarginL + 15 * _gridSpacing - sz.Width * 0.5)
            cv.Children.Add(L1)

            ' Unregistered copies get a watermark drawn onto the canvas before it is wrapped into
            ' the page.
            If My.Settings.IsReg = False Then AddWatermark(cv)
            pc = New PageContent
            ' Attaches the FixedPage as the PageContent's child through IAddChild, so the page can
            ' then go into MyReport.Pages.
            CType(pc, IAddChild).AddChild(fp)

            MyReport.Pages.Add(pc)
            PageNo = PageNo + 1
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

End Class
