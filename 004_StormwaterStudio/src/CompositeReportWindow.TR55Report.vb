' Draws the TR55 worksheet for one numbered line as a single fixed page and appends it to the
' report document held in MyReport. BuildTR55Work reads sheet, shallow concentrated and channel
' flow inputs from arrays indexed by line number and segment 1 to 3. It computes each segment's
' travel time in minutes and places labels, shaded bands and grid lines on a Canvas. Every
' position is a margin field plus a multiple of _gridScale. It reuses state declared outside the
' method, such as sData, gridLines, CurrentX/CurrentY/EndX/EndY and the PageNo counter, which
' advances only when a page is added.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class CompositeReportWindow
    Inherits Window

    ''' <summary>
    ''' Builds the page for line LNo. The page uses a 30-by-37 grid-unit table starting 6 units
    ''' below MarginT: a description column from 0 to 8, three segment columns centred at 5 + 6 ×
    ''' segment (11, 17, 23) and a total column centred at 28. Columns are 6 units wide and their
    ''' boundaries sit at 8, 14, 20 and 26. Text rows are centred on half-unit offsets so each label
    ''' sits between two grid lines.
    ''' </summary>
    Public Sub BuildTR55Work(ByVal LNo As Integer)
        ' The ! suffix makes these Single. Th holds the current segment's sheet flow time, and Tc,
        ' Tt and Tch are running sums for the sheet, shallow and channel sections. They start at
        ' zero on every call, so totals never carry over between lines.
        Dim Th! = 0.0!, Tc! = 0.0!, Tt! = 0.0!, Tch! = 0.0!
        Try

            ' Letter size at 96 device-independent units per inch gives 816 × 1056. This is set on
            ' the paginator on every call, so each worksheet page shares one size.
            Dim pgSize As New Size(8.5 * 96, 11 * 96)
            MyReport.DocumentPaginator.PageSize = pgSize

            Dim fixedPage = New FixedPage()
            fixedPage.Width = pgSize.Width
            fixedPage.Height = pgSize.Height
            ' The Canvas fills the page and lets every label and path be placed at absolute
            ' coordinates with Canvas.SetTop/SetLeft.
            Dim cvPage As New Canvas
            cvPage.Width = MyReport.DocumentPaginator.PageSize.Width
            cvPage.Height = MyReport.DocumentPaginator.PageSize.Height
            fixedPage.Children.Add(cvPage)

            Dim lbl As New Controls.Label()
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New FontFamily("Arial")
            lbl.FontSize = 24
            lbl.Content = "TR55 Worksheet"
            Canvas.SetTop(lbl, MarginT)
            ' Left-aligned labels are shifted a quarter grid unit left of MarginL. Every such
            ' label in this method gets the same offset, so they line up with each other.
            Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
            cvPage.Children.Add(lbl)
            lbl = New Controls.Label()
            lbl.FontSize = 10
            lbl.Content = "Project Name: " & ProjTitle
            ' Measuring with unlimited space makes DesiredSize report the label's natural size
            ' before layout. The right-aligned and centred placements below depend on that size.
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim lblSize As Size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT)
            ' Right-aligns the label: its right edge lands a quarter grid unit outside the right
            ' margin line.
            Canvas.SetLeft(lbl, cvPage.Width - MarginR - lblSize.Width + 0.25 * _gridScale)
            cvPage.Children.Add(lbl)
            lbl = New Controls.Label()
            lbl.FontSize = 10
            lbl.Content = ProdName & AppVersion
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 2 * _gridScale - lblSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
            cvPage.Children.Add(lbl)

            lbl = New Controls.Label()
            lbl.FontSize = 10
            lbl.Content = DateString
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 2 * _gridScale - lblSize.Height * 0.5)
            Canvas.SetLeft(lbl, cvPage.Width - MarginR - lblSize.Width + 0.25 * _gridScale)
            cvPage.Children.Add(lbl)

            gridLines = New Path()
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            ' sData is reused by every path. It must be cleared before each new path because the
            ' += steps append to it.
            sData = ""
            CurrentX = MarginL
            CurrentY = MarginT + 1.5 * _gridScale
            EndX = CurrentX + 30 * _gridScale
            EndY = CurrentY
            ' Path markup commands: M moves the pen, H draws horizontally to an x and V draws
            ' vertically to a y. InvariantCulture keeps the decimal point a period so
            ' Geometry.Parse does not confuse a comma decimal separator with the x,y separator.
            sData += " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData += " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            ' A thin black rule 1.5 grid units below the top margin, spanning the 30-unit table
            ' width, separates the title block from the line heading.
            gridLines.Data = Geometry.Parse(sData)
            cvPage.Children.Add(gridLines)

            lbl = New Controls.Label()
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 18
            lbl.Content = "Line No. " & LNo.ToString
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 3 * _gridScale)
            Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
            cvPage.Children.Add(lbl)

            lbl = New Controls.Label()
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New FontFamily("Arial Bold Italic")
            lbl.FontSize = 14
            lbl.Content = ""
            ' The InLid entry for this line is shown when it is non-empty. Otherwise the label
            ' falls back to LId.
            If InLid(LNo) <> "" Then
                lbl.Content = InLid(LNo)
            Else
                lbl.Content = LId(LNo)
            End If
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 4 * _gridScale)
            Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
            cvPage.Children.Add(lbl)

            gridLines = New Path()
            ' With the stroke as thick as one grid unit, each horizontal line becomes a light band
            ' one row tall centred on its y. These three bands shade the section heading rows at
            ' 9.5, 18.5 and 26.5 across the segment and total columns, x from 8 to 30.
            gridLines.StrokeThickness = _gridScale
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            CurrentX = MarginL + 8 * _gridScale
            CurrentY = MarginT + 9.5 * _gridScale
            EndX = CurrentX + 22 * _gridScale
            sData += " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData += " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            CurrentY = MarginT + 18.5 * _gridScale
            sData += " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData += " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            CurrentY = MarginT + 26.5 * _gridScale
            sData += " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData += " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            ' Three separate M…H pairs in one path string give three disjoint bands drawn with one
            ' stroke.
            gridLines.Data = Geometry.Parse(sData)
            cvPage.Children.Add(gridLines)

            gridLines = New Path()
            ' A stroke two grid units thick centred at y = 7 paints a darker band covering rows 6
            ' to 8, the table's two header rows.
            gridLines.StrokeThickness = _gridScale * 2
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(200, 200, 200))
            CurrentX = MarginL
            CurrentY = MarginT + 7 * _gridScale
            EndX = CurrentX + cvPage.Width - MarginL - MarginR
            sData += " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData += " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            cvPage.Children.Add(gridLines)

            gridLines = New Path()
            ' Painted after the darker header band, this lighter one-unit band at y = 6.5,
            ' spanning x 7 to 26, sits on top of it behind the "Segments" heading. Canvas draws
            ' later children over earlier ones.
            gridLines.StrokeThickness = _gridScale * 1
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            CurrentX = MarginL + 7 * _gridScale
            CurrentY = MarginT + 6.5 * _gridScale
            EndX = CurrentX + 19 * _gridScale
            sData += " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData += " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            cvPage.Children.Add(gridLines)

            gridLines = New Path()
            ' A vertical stroke 8 grid units wide centred at x = 4 shades the whole description
            ' column, x 0 to 8, from the top of the table (y 6) to its bottom (y 37).
            gridLines.StrokeThickness = _gridScale * 8
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(200, 200, 200))
            CurrentX = MarginL + 4 * _gridScale
            CurrentY = MarginT + 6 * _gridScale
            EndX = CurrentX
            EndY = CurrentY + 31 * _gridScale
            sData += " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData += " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            cvPage.Children.Add(gridLines)

            gridLines = New Path()
            gridLines.StrokeThickness = 1
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            ' Draws the column dividers at x = 8, 14, 20 and 26. The outer two (CursorX 0 and 3)
            ' run the full table height from y 6. The middle two start at y 7 so the "Segments"
            ' heading row above A, B and C stays unbroken.
            For CursorX = 0 To 3
                If CursorX = 0 Or CursorX = 3 Then
                    CurrentY = MarginT + 6 * _gridScale
                    EndY = CurrentY + 31 * _gridScale
                Else
                    CurrentY = MarginT + 7 * _gridScale
                    EndY = CurrentY + 30 * _gridScale
                End If
                CurrentX = MarginL + 8 * _gridScale + CursorX * 6 * _gridScale
                sData += " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData += " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            Next CursorX
            gridLines.Data = Geometry.Parse(sData)
            cvPage.Children.Add(gridLines)

            gridLines = New Path()
            gridLines.StrokeThickness = 1
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            CurrentX = MarginL
            EndX = CurrentX + 30 * _gridScale
            CurrentY = MarginT + 7 * _gridScale
            EndY = CurrentY + 30 * _gridScale
            ' Row lines at y = 8 through 37, one grid unit apart, across the full width. They are
            ' added after the shaded bands so they stay visible on top of them.
            For CursorX = 1 To 30
                CurrentY = MarginT + (7 + CursorX) * _gridScale
                sData += " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData += " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            Next
            ' An extra line at y = 7 from x 8 to 30 separates the "Segments" heading row from the
            ' A/B/C/Tc header row. The description column has no line here because its header
            ' spans both rows.
            CurrentX = MarginL + 8 * _gridScale
            EndX = CurrentX + 22 * _gridScale
            CurrentY = MarginT + 7 * _gridScale
            EndY = CurrentY
            sData += " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData += " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            cvPage.Children.Add(gridLines)

            gridLines = New Path()
            gridLines.Stroke = Brushes.DarkGray
            gridLines.StrokeThickness = 1
            sData = ""
            CurrentX = MarginL
            CurrentY = MarginT + 6 * _gridScale
            EndX = CurrentX + 30 * _gridScale
            EndY = CurrentY + 31 * _gridScale
            ' The closed M-H-V-H-V sequence traces the outer border of the table, 30 units wide
            ' from y 6 to y 37. It is drawn last among the paths so it sits above all shading.
            sData += " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData += " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            sData += " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            sData += " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
            sData += " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            cvPage.Children.Add(gridLines)

            lbl = New Controls.Label()
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 12
            lbl.Content = "Description"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 7 * _gridScale - lblSize.Height * 0.5)
            ' Centred horizontally on x = 4, the middle of the description column, and vertically
            ' on y = 7, the boundary of the two header rows it spans.
            Canvas.SetLeft(lbl, MarginL + 4 * _gridScale - lblSize.Width * 0.5)
            cvPage.Children.Add(lbl)

            lbl = New Controls.Label()
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 12
            lbl.Content = "Segments"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 6.5 * _gridScale - lblSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 17 * _gridScale - lblSize.Width * 0.5)
            cvPage.Children.Add(lbl)

            lbl = New Controls.Label()
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 12
            lbl.Content = "A"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - lblSize.Height * 0.5)
            ' Column letters are centred at 11, 17 and 23, the same 5 + 6 × segment centres used
            ' for the data values below.
            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - lblSize.Width * 0.5)
            cvPage.Children.Add(lbl)

            lbl = New Controls.Label()
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 12
            lbl.Content = "B"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - lblSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 17 * _gridScale - lblSize.Width * 0.5)
            cvPage.Children.Add(lbl)

            lbl = New Controls.Label()
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 12
            lbl.Content = "C"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - lblSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 23 * _gridScale - lblSize.Width * 0.5)
            cvPage.Children.Add(lbl)

            lbl = New Controls.Label()
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 12
            lbl.Content = "Tc (min)"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - lblSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 28 * _gridScale - lblSize.Width * 0.5)
            cvPage.Children.Add(lbl)

            lbl = New Controls.Label()
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 12
            lbl.Content = "Sheet Flow"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 9.5 * _gridScale - lblSize.Height * 0.5)
            ' Section and row captions are right-aligned so their right edge lands at 7.75 units,
            ' just inside the description column's right boundary at 8.
            Canvas.SetLeft(lbl, MarginL + 7.75 * _gridScale - lblSize.Width)
            cvPage.Children.Add(lbl)

            For CursorX = 1 To 5
                lbl = New Controls.Label()
                lbl.FontFamily = New FontFamily("Arial")
                lbl.FontSize = 12
                Select Case CursorX
                    Case 1
                        lbl.Content = "Description"
                    Case 2
                        lbl.Content = "Manning's n"
                    Case 3
                        lbl.Content = "Flow Length (" & UnitFeet & ")"
                    Case 4
                        lbl.Content = "2-yr, 24-hr Precip. (" & UnitIn & ")"
                    Case 5
                        lbl.Content = "Land Slope (%)"
                End Select
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                ' Rows 1 to 5 land at 10.5 through 14.5, the five rows directly under the Sheet
                ' Flow heading at 9.5.
                Canvas.SetTop(lbl, MarginT + (9.5 + CursorX) * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 7.75 * _gridScale - lblSize.Width)
                cvPage.Children.Add(lbl)
            Next CursorX

            lbl = New Controls.Label()
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 12
            lbl.Content = "Travel Time (min)"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 16.5 * _gridScale - lblSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 7.75 * _gridScale - lblSize.Width)
            cvPage.Children.Add(lbl)

            For ColumnIndex = 1 To 3
                For CursorX = 1 To 5
                    lbl = New Controls.Label()
                    lbl.FontFamily = New FontFamily("Arial")
                    lbl.FontSize = 12
                    Select Case CursorX
                        Case 1
                            ' Each segment column shows its five inputs. n gets three decimals,
                            ' while lengths, slopes and precipitation use the caller-defined
                            ' format strings UnitFormatB and PrecipFormat.
                            lbl.Content = SheetDescr(LNo, ColumnIndex)
                        Case 2
                            lbl.Content = Format(SheetNv(LNo, ColumnIndex), "0.000")
                        Case 3
                            lbl.Content = Format(SheetFl(LNo, ColumnIndex), UnitFormatB)
                        Case 4
                            lbl.Content = Format(SheetPrecip(LNo, ColumnIndex), PrecipFormat)
                        Case 5
                            lbl.Content = Format(SheetSlope(LNo, ColumnIndex), UnitFormatB)
                    End Select
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + (9.5 + CursorX) * _gridScale - lblSize.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + (5 + ColumnIndex * 6) * _gridScale - lblSize.Width * 0.5)
                    cvPage.Children.Add(lbl)
                Next CursorX

                ' Zero or negative precipitation or slope would put zero or a NaN in the
                ' denominator, so such segments get a time of 0. VB's And evaluates both
                ' comparisons, which is harmless here.
                If SheetPrecip(LNo, ColumnIndex) > 0 And SheetSlope(LNo, ColumnIndex) > 0 Then
                    ' Sheet flow time = 0.007 × (n × L)^0.8 / (P^0.5 × s^0.4), with the slope
                    ' percent divided by 100. Example: n 0.15, L 100, P 3.5, slope 1%: 15^0.8 ≈
                    ' 8.73, giving 0.0611 / (1.871 × 0.1585) ≈ 0.206. The ×60 then yields about
                    ' 12.4 minutes.
                    Th = 0.007 * (SheetNv(LNo, ColumnIndex) * SheetFl(LNo, ColumnIndex)) ^ 0.8
                    Th = Th / ((SheetPrecip(LNo, ColumnIndex) ^ 0.5) * (SheetSlope(LNo, ColumnIndex) / 100) ^ 0.4)
                    Th *= 60
                Else
                    Th = 0
                End If
                ' Tc only accumulates sheet flow time. Shallow and channel times go into Tt and
                ' Tch.
                Tc += Th

                lbl = New Controls.Label()
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 12
                lbl.Content = Format(Th, "0.00")
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 16.5 * _gridScale - lblSize.Height * 0.5)
                ' Each segment's sheet flow time is printed in bold on the Travel Time row at 16.5
                ' under its column. The section sum goes in the total column at x 28.
                Canvas.SetLeft(lbl, MarginL + (5 + ColumnIndex * 6) * _gridScale - lblSize.Width * 0.5)
                cvPage.Children.Add(lbl)
            Next ColumnIndex

            lbl = New Controls.Label()
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 12
            lbl.Content = Format(Tc, "0.00")
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 16.5 * _gridScale - lblSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 28 * _gridScale - lblSize.Width * 0.5)
            cvPage.Children.Add(lbl)

            lbl = New Controls.Label()
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 12
            lbl.Content = "Shallow Concentrated Flow"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 18.5 * _gridScale - lblSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 7.75 * _gridScale - lblSize.Width)
            cvPage.Children.Add(lbl)

            For CursorX = 1 To 4
                lbl = New Controls.Label()
                lbl.FontFamily = New FontFamily("Arial")
                lbl.FontSize = 12
                Select Case CursorX
                    Case 1
                        lbl.Content = "Flow Length (" & UnitFeet & ")"
                    Case 2
                        lbl.Content = "Watercourse Slope (%)"
                    Case 3
                        lbl.Content = "Surface Description"
                    Case 4
                        lbl.Content = "Average Velocity (" & UnitVel & ")"
                End Select
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                ' Rows 19.5 through 22.5 hold the four shallow flow inputs under the heading at
                ' 18.5.
                Canvas.SetTop(lbl, MarginT + (18.5 + CursorX) * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 7.75 * _gridScale - lblSize.Width)
                cvPage.Children.Add(lbl)
            Next CursorX

            lbl = New Controls.Label()
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 12
            lbl.Content = "Travel Time (min)"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 24.5 * _gridScale - lblSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 7.75 * _gridScale - lblSize.Width)
            cvPage.Children.Add(lbl)

            For ColumnIndex = 1 To 3
                ' Ts is declared inside the loop, so it resets to zero for each segment and the
                ' bold per-segment value printed after the inner loop is that segment's own time.
                Dim Ts! = 0.0!
                For CursorX = 1 To 4
                    lbl = New Controls.Label()
                    lbl.FontFamily = New FontFamily("Arial")
                    lbl.FontSize = 12
                    Select Case CursorX
                        Case 1
                            lbl.Content = Format(ShallowFl(LNo, ColumnIndex), UnitFormatB)
                        Case 2
                            lbl.Content = Format(ShallowSlope(LNo, ColumnIndex), UnitFormatB)
                        Case 3
                            lbl.Content = ShallowSurface(LNo, ColumnIndex)
                        Case 4
                            Dim Vs! = 0.0!
                            ' Matches the surface text exactly against "Paved". Any other value,
                            ' including an empty string, takes the 16.1345 coefficient.
                            Select Case ShallowSurface(LNo, ColumnIndex)
                                Case "Paved"
                                    ' Velocity = coefficient × √(slope fraction). Example: 4% on
                                    ' an unpaved surface gives 16.1345 × 0.2 ≈ 3.23. A 500-unit
                                    ' length then takes 500 / (60 × 3.23) ≈ 2.58 minutes.
                                    Vs = 20.3282 * (ShallowSlope(LNo, ColumnIndex) / 100) ^ 0.5
                                Case Else
                                    Vs = 16.1345 * (ShallowSlope(LNo, ColumnIndex) / 100) ^ 0.5
                            End Select
                            lbl.Content = Format(Vs, UnitFormatB)
                            ' A zero slope gives zero velocity, and a negative slope gives NaN,
                            ' which also fails Vs > 0. In both cases the segment's time becomes 0
                            ' instead of a division by zero.
                            If Vs > 0 Then
                                Ts = ShallowFl(LNo, ColumnIndex) / (60 * Vs)
                            Else
                                Ts = 0
                            End If
                            ' Tt is added here, inside Case 4, so the time is accumulated once per
                            ' segment. It relies on Case 4 being the last pass of the inner loop,
                            ' after which Ts is printed.
                            Tt += Ts
                    End Select
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + (18.5 + CursorX) * _gridScale - lblSize.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + (5 + ColumnIndex * 6) * _gridScale - lblSize.Width * 0.5)
                    cvPage.Children.Add(lbl)
                Next CursorX

                lbl = New Controls.Label()
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 12
                lbl.Content = Format(Ts, "0.00")
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 24.5 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + (5 + ColumnIndex * 6) * _gridScale - lblSize.Width * 0.5)
                cvPage.Children.Add(lbl)
            Next ColumnIndex

            lbl = New Controls.Label()
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 12
            lbl.Content = Format(Tt, "0.00")
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 24.5 * _gridScale - lblSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 28 * _gridScale - lblSize.Width * 0.5)
            cvPage.Children.Add(lbl)

            lbl = New Controls.Label()
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 12
            lbl.Content = "Channel Flow"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 26.5 * _gridScale - lblSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 7.75 * _gridScale - lblSize.Width)
            cvPage.Children.Add(lbl)

            For CursorX = 1 To 6
                lbl = New Controls.Label()
                lbl.FontFamily = New FontFamily("Arial")
                lbl.FontSize = 12
                Select Case CursorX
                    Case 1
                        lbl.Content = "X-sectional Flow Area (" & UnitArea & ")"
                    Case 2
                        lbl.Content = "Wetted Perimeter (" & UnitFeet & ")"
                    Case 3
                        lbl.Content = "Channel Slope (%)"
                    Case 4
                        lbl.Content = "Manning's n"
                    Case 5
                        lbl.Content = "Velocity (" & UnitVel & ")"
                    Case 6
                        lbl.Content = "Flow Length (" & UnitFeet & ")"
                End Select
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + (26.5 + CursorX) * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 7.75 * _gridScale - lblSize.Width)
                cvPage.Children.Add(lbl)
            Next CursorX

            lbl = New Controls.Label()
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 12
            lbl.Content = "Travel Time (min)"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 34.5 * _gridScale - lblSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 7.75 * _gridScale - lblSize.Width)
            cvPage.Children.Add(lbl)

            For ColumnIndex = 1 To 3
                ' R, Vc and Ts are per-segment, redeclared and zeroed on each pass. They are
                ' computed before the inner loop because row 5 of that loop displays Vc.
                Dim R! = 0.0!, Vc! = 0.0!, Ts! = 0.0!
                If ChannelWp(LNo, ColumnIndex) > 0 Then
                    ' R is the cross-sectional area divided by the wetted perimeter. A
                    ' non-positive perimeter leaves R at 0, which then forces the velocity to 0.
                    R = ChannelArea(LNo, ColumnIndex) / ChannelWp(LNo, ColumnIndex)
                Else
                    R = 0
                End If
                If R > 0 And ChannelNv(LNo, ColumnIndex) > 0 Then
                    ' Manning-form velocity: 1.49 × R^0.67 × √(slope fraction) / n, with 0.67 used
                    ' as the exponent. Example: area 10, perimeter 10 (R = 1), slope 1%, n 0.03
                    ' gives 1.49 × 0.1 / 0.03 ≈ 4.97. A 1000-unit length then takes 1000 / (60 ×
                    ' 4.97) ≈ 3.35 minutes.
                    Vc = 1.49 * (R ^ 0.67) * (ChannelSlope(LNo, ColumnIndex) / 100) ^ 0.5
                    Vc /= ChannelNv(LNo, ColumnIndex)
                Else
                    Vc = 0
                End If
                ' The channel slope itself is not range-checked. A negative slope makes Vc NaN,
                ' which fails this test and leaves the time at 0.
                If Vc > 0 Then
                    Ts = ChannelFl(LNo, ColumnIndex) / (60 * Vc)
                Else
                    Ts = 0
                End If
                Tch += Ts
                For CursorX = 1 To 6
                    lbl = New Controls.Label()
                    lbl.FontFamily = New FontFamily("Arial")
                    lbl.FontSize = 12
                    Select Case CursorX
                        Case 1
                            lbl.Content = Format(ChannelArea(LNo, ColumnIndex), UnitFormatB)
                        Case 2
                            lbl.Content = Format(ChannelWp(LNo, ColumnIndex), UnitFormatB)
                        Case 3
                            lbl.Content = Format(ChannelSlope(LNo, ColumnIndex), UnitFormatB)
                        Case 4
                            lbl.Content = Format(ChannelNv(LNo, ColumnIndex), "0.000")
                        Case 5
                            lbl.Content = Format(Vc, UnitFormatB)
                        Case 6
                            lbl.Content = Format(ChannelFl(LNo, ColumnIndex), UnitFormatB)
                    End Select
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + (26.5 + CursorX) * _gridScale - lblSize.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + (5 + ColumnIndex * 6) * _gridScale - lblSize.Width * 0.5)
                    cvPage.Children.Add(lbl)
                Next CursorX

                lbl = New Controls.Label()
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 12
                lbl.Content = Format(Ts, "0.00")
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 34.5 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + (5 + ColumnIndex * 6) * _gridScale - lblSize.Width * 0.5)
                cvPage.Children.Add(lbl)
            Next ColumnIndex

            lbl = New Controls.Label()
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 12
            ' Tch, the sum of the three channel segment times, goes into the total column on the
            ' channel Travel Time row at 34.5.
            lbl.Content = Format(Tch, "0.00")
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 34.5 * _gridScale - lblSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 28 * _gridScale - lblSize.Width * 0.5)
            cvPage.Children.Add(lbl)

            lbl = New Controls.Label()
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 14
            lbl.Content = "Total Travel Time"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 36.5 * _gridScale - lblSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 7.75 * _gridScale - lblSize.Width)
            cvPage.Children.Add(lbl)

            lbl = New Controls.Label()
            lbl.FontFamily = New FontFamily("Arial Bold")
            lbl.FontSize = 14
            ' The total shown here is InTm for this line, not the sum of Tc, Tt and Tch computed
            ' above. The format keeps up to two decimals and drops trailing zeros, so 12.50 prints
            ' as "12.5 min".
            lbl.Content = Format(InTm(LNo), "##0.##") & " min"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 36.5 * _gridScale - lblSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 28 * _gridScale - lblSize.Width * 0.5)
            cvPage.Children.Add(lbl)

            ' The page number is printed only when the report option is on, centred at x 15, the
            ' middle of the 30-unit table. For example, PageNo 3 prints "- 3 -".
            If Report.PageNos = True Then
                lbl = New Controls.Label()
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "- " & Format(PageNo, "##0") & " -"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 40.5 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 15 * _gridScale - lblSize.Width * 0.5)
                cvPage.Children.Add(lbl)
            End If

            ' Wrapping the FixedPage in a PageContent is what lets it be appended to the report's
            ' page collection.
            Dim PageContent As New PageContent()
            PageContent.Child = fixedPage
            MyReport.Pages.Add(PageContent)

            ' PageNo advances only after the page is added, so the next page built gets the next
            ' number. If an exception skips this line, the counter stays unchanged.
            PageNo += 1
        Catch ex As Exception
            ' Any failure while building the page, such as an array index out of range for LNo or
            ' a segment, is shown as a message box. The half-built page is not added to the
            ' report.
            MsgBox(ex.Message)
        Finally
        End Try

    End Sub

End Class
