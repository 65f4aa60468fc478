' Builds one letter-size fixed page that shows a "Tc by TR55" worksheet for the hydrograph
' numbered HydNo, and adds it to the window's saved page list. BuildTR55Work draws header text, a
' shaded grid and labelled rows on a Canvas, placing everything in grid units of _gridScale
' measured from the page margins. It then fills three segment columns for sheet flow, shallow
' concentrated flow and channel flow, and computes each segment's travel time in minutes plus a
' subtotal per section. Inputs come from per-hydrograph arrays indexed (HydNo, segment 1 to 3).
' The bottom total is the stored Tc(HydNo), not a sum of the subtotals computed here. The finished
' page is wrapped in a PageContent, stored at the next pagecounter slot of savedpagecontent, and
' PageNo then advances for the next page.
Imports System.Globalization
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Media
Imports C1.WPF.FlexGrid
Partial Public Class PondReportWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Draws and stores one worksheet page for hydrograph HydNo. Tt1, Tt3 and Tt4 accumulate the
    ''' sheet, shallow and channel subtotals in minutes. Tt2 holds the travel time of the current
    ''' shallow segment. Tc1 and Tc3 are per-segment sheet and channel times, while Tc2 holds the
    ''' shallow-flow velocity. Any exception is reported in a message box; in that case no page is
    ''' stored and PageNo does not advance.
    ''' </summary>
    Public Sub BuildTR55Work(ByVal HydNo As Integer)
        Dim Tt1 As Single = 0
        Dim Tt2 As Single = 0
        Dim Tt3 As Single = 0
        Dim Tt4 As Single = 0
        Dim Tc1 As Single
        Dim Tc2 As Single
        Dim Tc3 As Single
        Try
            ' WPF measures in device-independent units of 96 per inch, so 8.5 x 11 inches becomes
            ' 816 x 1056.
            Dim myPageSize As New System.Windows.Size(8.5 * 96, 11 * 96)
            Dim xpsDocumentName As String = ""

            ' Sets the paginator's page size so that the page built below matches the size the
            ' report document paginates with.
            MyReport.DocumentPaginator.PageSize = myPageSize

            'Create first page of document
            Dim myFixedPage As New FixedPage()

            ' The fixed page takes the same dimensions, so its content lines up with the
            ' paginator's pages.
            myFixedPage.Width = myPageSize.Width
            myFixedPage.Height = myPageSize.Height

            Dim myCanvas As New Canvas()

            ' The canvas covers the whole page, and every element below is placed by absolute
            ' Canvas.SetTop/SetLeft offsets from MarginT and MarginL.
            myCanvas.Width = MyReport.DocumentPaginator.PageSize.Width
            myCanvas.Height = MyReport.DocumentPaginator.PageSize.Height

            myFixedPage.Children.Add(myCanvas)

            '******************************************************
            '******* HEADER   *************************************
            '******************************************************

            Dim Tb As New System.Windows.Controls.Label
            Tb.Foreground = System.Windows.Media.Brushes.Black
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Tb.FontSize = 24
            Tb.Content = "Tc by TR55 Worksheet"
            Canvas.SetTop(Tb, MarginT)
            ' The left-column header labels sit a quarter grid unit left of MarginL; right-side
            ' labels add the same quarter unit past the right margin.
            Canvas.SetLeft(Tb, MarginL - (0.25 * _gridScale))
            myCanvas.Children.Add(Tb)
            ' The project name is drawn only when a title exists, right-aligned against the right
            ' margin on the title's top line.
            If ProjTitle <> "" Then
                Tb = New System.Windows.Controls.Label
                Tb.FontSize = 10
                Tb.Content = "Project Name: " & ProjTitle
                ' Measuring against an unbounded size makes DesiredSize the label's natural size,
                ' which the SetLeft below subtracts to right-align it.
                Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim LabelSize As System.Windows.Size = Tb.DesiredSize
                Canvas.SetTop(Tb, (MarginT))
                ' Right alignment: the label's width is subtracted from the right edge of the
                ' printable area (canvas width minus MarginR).
                Canvas.SetLeft(Tb, (myCanvas.Width - MarginR) - LabelSize.Width + (0.25 * _gridScale))
                myCanvas.Children.Add(Tb)
            End If
            Tb = New System.Windows.Controls.Label
            Tb.FontSize = 10
            Tb.Content = "VeldaTix " & AppVersion
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim LabelSizeV As System.Windows.Size = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (2 * _gridScale)) - (LabelSizeV.Height * 0.5))
            Canvas.SetLeft(Tb, MarginL - (0.25 * _gridScale))
            myCanvas.Children.Add(Tb)
            If HysFilename <> "" Then
                Tb = New System.Windows.Controls.Label
                Tb.FontSize = 10
                Tb.Content = "File: " & HysFilename
                Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSizeV = Tb.DesiredSize
                Canvas.SetTop(Tb, (MarginT + (1 * _gridScale)) - (LabelSizeV.Height * 0.5))
                Canvas.SetLeft(Tb, (myCanvas.Width - MarginR) - LabelSizeV.Width + (0.25 * _gridScale))
                myCanvas.Children.Add(Tb)
            End If
            Tb = New System.Windows.Controls.Label
            Tb.FontSize = 10
            Tb.Content = DateString
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (2 * _gridScale)) - (LabelSizeV.Height * 0.5))
            Canvas.SetLeft(Tb, (myCanvas.Width - MarginR) - LabelSizeV.Width + (0.25 * _gridScale))
            myCanvas.Children.Add(Tb)
            gridLines = New System.Windows.Shapes.Path
            gridLines.Stroke = System.Windows.Media.Brushes.Black
            gridLines.StrokeThickness = 1
            ' gridLines, sData and X1/Y1/X2/Y2 are not locals; the same members are reset and
            ' reused for each path drawn on this page.
            sData = "" 'Create path data string
            X1 = MarginL
            Y1 = MarginT + (1.5 * _gridScale)
            X2 = X1 + (30 * _gridScale)
            Y2 = Y1
            ' Invariant culture keeps the decimal point a dot, because Geometry.Parse expects path
            ' mini-language numbers in that form. A locale that writes decimal commas would
            ' otherwise make the string unparseable.
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            ' "H" draws a horizontal rule 30 grid units long at 1.5 units below MarginT, between
            ' the file line and the version/date line.
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            'Set the data string as the path data
            gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
            'Add the line to canvas
            myCanvas.Children.Add(gridLines)

            Tb = New System.Windows.Controls.Label
            Tb.Foreground = System.Windows.Media.Brushes.Black
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 18
            ' The hydrograph name is left-aligned on row 3, and "Hyd. No." is right-aligned on the
            ' same row below.
            Tb.Content = HydName(HydNo)
            Canvas.SetTop(Tb, MarginT + (3 * _gridScale))
            Canvas.SetLeft(Tb, MarginL - (0.25 * _gridScale))
            myCanvas.Children.Add(Tb)

            Tb = New System.Windows.Controls.Label
            Tb.Foreground = System.Windows.Media.Brushes.Black
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 18
            Tb.Content = "Hyd. No. " & HydNo.ToString
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, MarginT + (3 * _gridScale))
            ' This label has no quarter-unit outward shift, so it ends exactly at the right
            ' margin.
            Canvas.SetLeft(Tb, (myCanvas.Width - MarginR) - LabelSizeV.Width)
            myCanvas.Children.Add(Tb)

            Tb = New System.Windows.Controls.Label
            Tb.Foreground = System.Windows.Media.Brushes.Black
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 18
            ' The hydrograph type goes on row 4 under the name. Its measured size is not used
            ' because the label is left-aligned.
            Tb.Content = HydType(HydNo)
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, MarginT + (4 * _gridScale))
            Canvas.SetLeft(Tb, MarginL - (0.25 * _gridScale))
            myCanvas.Children.Add(Tb)

            '*************************SHADING  ******************************

            'shade data rows
            gridLines = New System.Windows.Shapes.Path
            ' Path strokes are centred on their line, so a stroke one grid unit thick at y = 9.5
            ' fills the band from 9 to 10. That band is the section title row for sheet flow, and
            ' the lines at 18.5 and 26.5 do the same for shallow and channel flow.
            gridLines.StrokeThickness = _gridScale
            sData = "" 'Create path data string
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            ' The section title shading runs from x = 8 to x = 30 and covers the A, B, C and Tc
            ' columns but not the description column.
            X1 = MarginL + (8 * _gridScale)
            Y1 = MarginT + (9.5 * _gridScale)
            X2 = X1 + (22 * _gridScale)
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            Y1 = MarginT + (18.5 * _gridScale)
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            Y1 = MarginT + (26.5 * _gridScale)
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            'Set the data string as the path data
            gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
            'Add the line to canvas
            myCanvas.Children.Add(gridLines)
            gridLines = New System.Windows.Shapes.Path
            ' Two grid units thick at y = 7 fills y 6 to 8 across the full printable width, which
            ' is the darker two-row heading band.
            gridLines.StrokeThickness = _gridScale * 2
            sData = "" 'Create path data string
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(200, 200, 200))
            X1 = MarginL
            Y1 = MarginT + (7 * _gridScale)
            ' X2 equals the right margin position, so this band spans the page between the margins
            ' rather than the 30-unit table width.
            X2 = X1 + myCanvas.Width - MarginL - MarginR
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            'Set the data string as the path data
            gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
            'Add the line to canvas
            myCanvas.Children.Add(gridLines)
            gridLines = New System.Windows.Shapes.Path
            ' A one-unit band at y = 6.5 from x = 7 to 26 shades the upper heading row behind the
            ' "Segments" caption.
            gridLines.StrokeThickness = _gridScale * 1
            sData = "" 'Create path data string
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            X1 = MarginL + (7 * _gridScale)
            Y1 = MarginT + (6.5 * _gridScale)
            X2 = X1 + (19 * _gridScale)
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            'Set the data string as the path data
            gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
            'Add the line to canvas
            myCanvas.Children.Add(gridLines)
            gridLines = New System.Windows.Shapes.Path
            ' A vertical stroke 8 units wide centred on x = 4 fills columns 0 to 8 from y = 6 to
            ' 37, shading the whole description column.
            gridLines.StrokeThickness = _gridScale * 8
            sData = "" 'Create path data string
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(200, 200, 200))
            X1 = MarginL + (4 * _gridScale)
            Y1 = MarginT + (6 * _gridScale)
            X2 = X1
            Y2 = Y1 + (31 * _gridScale)
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            'Set the data string as the path data
            gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
            'Add the line to canvas
            myCanvas.Children.Add(gridLines)

            gridLines = New System.Windows.Shapes.Path
            gridLines.StrokeThickness = 1
            sData = "" 'Create path data string
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            ' Vertical dividers are placed at x = 8, 14, 20 and 26 (8 + 6X). The outer two run the
            ' full table height from 6. The inner two start at 7, so the "Segments" caption spans
            ' A to C undivided.
            For X = 0 To 3
                If X = 0 Or X = 3 Then
                    Y1 = MarginT + (6 * _gridScale)
                    Y2 = Y1 + (31 * _gridScale)
                Else
                    Y1 = MarginT + (7 * _gridScale)
                    Y2 = Y1 + (30 * _gridScale)
                End If
                X1 = MarginL + (8 * _gridScale) + (X * 6 * _gridScale)
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next
            'Set the data string as the path data
            gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
            'Add the line to canvas
            myCanvas.Children.Add(gridLines)
            gridLines = New System.Windows.Shapes.Path
            gridLines.StrokeThickness = 1
            sData = "" 'Create path data string
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            X1 = MarginL
            X2 = X1 + (30 * _gridScale)
            Y1 = MarginT + (7 * _gridScale)
            Y2 = Y1 + (30 * _gridScale)
            ' Thin horizontal rules at y = 8 through 37 mark each table row. The extra rule at y =
            ' 7 below starts at x = 8, so "Description" fills both heading rows.
            For X = 1 To 30
                Y1 = MarginT + ((7 + X) * _gridScale)
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            Next X
            X1 = MarginL + (8 * _gridScale)
            X2 = X1 + (22 * _gridScale)
            Y1 = MarginT + (7 * _gridScale)
            Y2 = Y1
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            'Set the data string as the path data
            gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
            'Add the line to canvas
            myCanvas.Children.Add(gridLines)

            ' The dark grey outline closes a rectangle from x 0 to 30 and y 6 to 37 around the
            ' whole table.
            gridLines = New System.Windows.Shapes.Path
            gridLines.Stroke = System.Windows.Media.Brushes.DarkGray
            gridLines.StrokeThickness = 1
            sData = "" 'Create path data string
            X1 = MarginL
            Y1 = MarginT + (6 * _gridScale)
            X2 = X1 + (30 * _gridScale)
            Y2 = Y1 + (31 * _gridScale)
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            'Set the data string as the path data
            gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
            'Add the line to canvas
            myCanvas.Children.Add(gridLines)

            Tb = New System.Windows.Controls.Label
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 12
            Tb.Content = "Description"
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (7 * _gridScale)) - (LabelSizeV.Height * 0.5))
            ' The heading is centred on x = 4, the middle of the 8-unit description column, and on
            ' y = 7, the middle of the two heading rows.
            Canvas.SetLeft(Tb, (MarginL + (4 * _gridScale)) - (LabelSizeV.Width * 0.5))
            myCanvas.Children.Add(Tb)

            Tb = New System.Windows.Controls.Label
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 12
            Tb.Content = "Segments"
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (6.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
            ' "Segments" is centred over the A to C span (x 8 to 26, middle 17) in the upper
            ' heading row.
            Canvas.SetLeft(Tb, (MarginL + (17 * _gridScale)) - (LabelSizeV.Width * 0.5))
            myCanvas.Children.Add(Tb)

            Tb = New System.Windows.Controls.Label
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 12
            Tb.Content = "A"
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (7.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
            ' Segment columns are centred at 5 + 6 × segment, giving x = 11, 17 and 23 for A, B
            ' and C. The data loops below use the same formula.
            Canvas.SetLeft(Tb, (MarginL + (11 * _gridScale)) - (LabelSizeV.Width * 0.5))
            myCanvas.Children.Add(Tb)

            Tb = New System.Windows.Controls.Label
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 12
            Tb.Content = "B"
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (7.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
            Canvas.SetLeft(Tb, (MarginL + (17 * _gridScale)) - (LabelSizeV.Width * 0.5))
            myCanvas.Children.Add(Tb)

            Tb = New System.Windows.Controls.Label
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 12
            Tb.Content = "C"
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (7.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
            Canvas.SetLeft(Tb, (MarginL + (23 * _gridScale)) - (LabelSizeV.Width * 0.5))
            myCanvas.Children.Add(Tb)

            Tb = New System.Windows.Controls.Label
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 12
            Tb.Content = "Tc (min)"
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (7.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
            ' The Tc column is centred at x = 28, between the divider at 26 and the table edge at
            ' 30; every section subtotal is placed there.
            Canvas.SetLeft(Tb, (MarginL + (28 * _gridScale)) - (LabelSizeV.Width * 0.5))
            myCanvas.Children.Add(Tb)

            Tb = New System.Windows.Controls.Label
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 12
            Tb.Content = "Sheet Flow"
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (9.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
            ' Row captions are right-aligned to x = 7.75, just inside the divider at 8, by
            ' subtracting the full label width.
            Canvas.SetLeft(Tb, (MarginL + (7.75 * _gridScale)) - (LabelSizeV.Width))
            myCanvas.Children.Add(Tb)
            ' Sheet flow input captions occupy rows centred at 10.5 through 14.5, one per X.
            For X = 1 To 5
                Tb = New System.Windows.Controls.Label
                Tb.FontFamily = New System.Windows.Media.FontFamily("Arial")
                Tb.FontSize = 12
                Select Case X
                    Case 1
                        Tb.Content = "Description"
                    Case 2
                        Tb.Content = "Manning's n"
                    Case 3
                        Tb.Content = "Flow Length (" & UnitFeet & ")"
                    Case 4
                        Tb.Content = "2-yr, 24-hr Precip. (" & UnitIn & ")"
                    Case 5
                        Tb.Content = "Land Slope (%)"
                End Select
                Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSizeV = Tb.DesiredSize
                Canvas.SetTop(Tb, (MarginT + ((9.5 + X) * _gridScale)) - (LabelSizeV.Height * 0.5))
                Canvas.SetLeft(Tb, (MarginL + (7.75 * _gridScale)) - (LabelSizeV.Width))
                myCanvas.Children.Add(Tb)
            Next
            Tb = New System.Windows.Controls.Label
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 12
            Tb.Content = "Travel Time (min)"
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            ' The sheet flow travel time row is centred at 16.5, leaving row 15.5 empty between
            ' the inputs and the result.
            Canvas.SetTop(Tb, (MarginT + (16.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
            Canvas.SetLeft(Tb, (MarginL + (7.75 * _gridScale)) - (LabelSizeV.Width))
            myCanvas.Children.Add(Tb)
            ' The outer loop walks segments A, B and C; the inner loop writes that segment's five
            ' inputs into the same rows the captions use.
            For Y = 1 To 3
                For X = 1 To 5
                    Tb = New System.Windows.Controls.Label
                    Tb.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    Tb.FontSize = 12
                    Select Case X
                        Case 1
                            Tb.Content = SheetDescr(HydNo, Y)
                        Case 2
                            ' Manning's n always shows three decimals; the other numeric fields
                            ' use the unit-dependent format strings UnitFormat and UnitFormatB.
                            Tb.Content = Format(SheetNv(HydNo, Y), "0.000")
                        Case 3
                            Tb.Content = Format(SheetFl(HydNo, Y), UnitFormatB)
                        Case 4
                            Tb.Content = Format(SheetPrecip(HydNo, Y), UnitFormat)
                        Case 5
                            Tb.Content = Format(SheetSlope(HydNo, Y), UnitFormatB)
                    End Select
                    Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    LabelSizeV = Tb.DesiredSize
                    Canvas.SetTop(Tb, (MarginT + ((9.5 + X) * _gridScale)) - (LabelSizeV.Height * 0.5))
                    Canvas.SetLeft(Tb, (MarginL + ((5 + (Y * 6)) * _gridScale)) - (LabelSizeV.Width * 0.5))
                    myCanvas.Children.Add(Tb)
                Next X
                ' Time is computed only when precipitation and slope are both positive, so neither
                ' denominator factor can be zero. Otherwise the segment counts as 0 minutes, which
                ' also makes blank segments contribute nothing.
                If SheetPrecip(HydNo, Y) > 0 And SheetSlope(HydNo, Y) > 0 Then
                    ' TR-55 sheet flow: Tt = 0.007 (nL)^0.8 / (P2^0.5 × s^0.4) gives hours, where
                    ' s is a fraction. Example: n 0.24, L 100, P 3.5, slope 2%: (24)^0.8 ≈ 12.71,
                    ' so 0.0890 / (1.871 × 0.209) ≈ 0.228 h.
                    Tc1 = 0.007 * ((SheetNv(HydNo, Y) * SheetFl(HydNo, Y)) ^ 0.8)
                    ' Slope is entered in percent and divided by 100 here, so 2% becomes 0.02
                    ' before the 0.4 power.
                    Tc1 = Tc1 / ((SheetPrecip(HydNo, Y) ^ 0.5) * ((SheetSlope(HydNo, Y) / 100) ^ 0.4))
                    ' Converts hours to minutes; in the example, 0.228 h becomes about 13.66 min.
                    Tc1 = Tc1 * 60
                Else
                    Tc1 = 0
                End If
                ' Each segment's sheet time is added into Tt1 before it is drawn, so the subtotal
                ' is complete once the Y loop ends.
                Tt1 = Tt1 + Tc1
                Tb = New System.Windows.Controls.Label
                Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                Tb.FontSize = 12
                Tb.Content = Format(Tc1, "0.00")
                Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSizeV = Tb.DesiredSize
                Canvas.SetTop(Tb, (MarginT + (16.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
                Canvas.SetLeft(Tb, (MarginL + ((5 + (Y * 6)) * _gridScale)) - (LabelSizeV.Width * 0.5))
                myCanvas.Children.Add(Tb)
            Next Y
            Tb = New System.Windows.Controls.Label
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 12
            ' The sheet flow subtotal goes in the Tc column at row 16.5, the same row as the
            ' per-segment times.
            Tb.Content = Format(Tt1, "0.00")
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (16.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
            Canvas.SetLeft(Tb, (MarginL + (28 * _gridScale)) - (LabelSizeV.Width * 0.5))
            myCanvas.Children.Add(Tb)

            Tb = New System.Windows.Controls.Label
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 12
            Tb.Content = "Shallow Concentrated Flow"
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (18.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
            Canvas.SetLeft(Tb, (MarginL + (7.75 * _gridScale)) - (LabelSizeV.Width))
            myCanvas.Children.Add(Tb)

            ' Shallow concentrated flow captions fill rows 19.5 through 22.5; the result row sits
            ' at 24.5.
            For X = 1 To 4
                Tb = New System.Windows.Controls.Label
                Tb.FontFamily = New System.Windows.Media.FontFamily("Arial")
                Tb.FontSize = 12
                Select Case X
                    Case 1
                        Tb.Content = "Flow Length (" & UnitFeet & ")"
                    Case 2
                        Tb.Content = "Watercourse Slope (%)"
                    Case 3
                        Tb.Content = "Surface Description"
                    Case 4
                        Tb.Content = "Average Velocity (" & UnitVel & ")"
                End Select
                Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSizeV = Tb.DesiredSize
                Canvas.SetTop(Tb, (MarginT + ((18.5 + X) * _gridScale)) - (LabelSizeV.Height * 0.5))
                Canvas.SetLeft(Tb, (MarginL + (7.75 * _gridScale)) - (LabelSizeV.Width))
                myCanvas.Children.Add(Tb)
            Next X
            Tb = New System.Windows.Controls.Label
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 12
            Tb.Content = "Travel Time (min)"
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (24.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
            Canvas.SetLeft(Tb, (MarginL + (7.75 * _gridScale)) - (LabelSizeV.Width))
            myCanvas.Children.Add(Tb)
            ' For each segment the velocity and travel time are computed inside the X = 4 branch,
            ' so Tt2 is fresh by the time it is drawn after the inner loop.
            For Y = 1 To 3
                For X = 1 To 4
                    Tb = New System.Windows.Controls.Label
                    Tb.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    Tb.FontSize = 12
                    Select Case X
                        Case 1
                            Tb.Content = Format(ShallowFl(HydNo, Y), UnitFormatB)
                        Case 2
                            Tb.Content = Format(ShallowSlope(HydNo, Y), UnitFormat)
                        Case 3
                            Tb.Content = ShallowSurface(HydNo, Y)
                        Case 4
                            ' sq is the square root of the slope as a fraction. Every surface
                            ' velocity below is its coefficient times sq.
                            Dim sq As Single = (ShallowSlope(HydNo, Y) / 100) ^ 0.5
                            ' The surface text must match one of these strings exactly, including
                            ' case. Any other text, an empty one included, falls to Case Else and
                            ' uses the 16.1345 coefficient. Example: "Paved" at 4% slope gives sq
                            ' = 0.2, so the velocity is 20.328 × 0.2 ≈ 4.066.
                            Select Case ShallowSurface(HydNo, Y)
                                Case "Paved"
                                    Tc2 = 20.328 * sq
                                Case "Nearly bare"
                                    Tc2 = 9.965 * sq
                                Case "Unpaved"
                                    Tc2 = 16.135 * sq
                                Case "Cultivated"
                                    Tc2 = 8.762 * sq
                                Case "Prairie"
                                    Tc2 = 6.962 * sq
                                Case "Min tillage"
                                    Tc2 = 5.032 * sq
                                Case "Forest"
                                    Tc2 = 2.516 * sq
                                Case Else
                                    Tc2 = 16.1345 * sq
                            End Select
                            ' The fourth row shows the velocity itself, formatted like the other
                            ' unit-dependent values.
                            Tb.Content = Format(Tc2, UnitFormatB)
                            If Tc2 > 0 Then
                                ' Length divided by velocity gives seconds, and the extra 60 turns
                                ' that into minutes. Example: 500 at 4.066 gives 500 / 243.9 ≈
                                ' 2.05 min. A zero velocity, from zero slope, gives 0 instead of
                                ' dividing by zero.
                                Tt2 = ShallowFl(HydNo, Y) / (60 * Tc2)
                            Else
                                Tt2 = 0
                            End If
                            ' Tt3 collects the shallow-flow subtotal across the three segments.
                            Tt3 = Tt3 + Tt2
                    End Select
                    Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    LabelSizeV = Tb.DesiredSize
                    Canvas.SetTop(Tb, (MarginT + ((18.5 + X) * _gridScale)) - (LabelSizeV.Height * 0.5))
                    Canvas.SetLeft(Tb, (MarginL + ((5 + (Y * 6)) * _gridScale)) - (LabelSizeV.Width * 0.5))
                    myCanvas.Children.Add(Tb)
                Next X
                Tb = New System.Windows.Controls.Label
                Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                Tb.FontSize = 12
                ' Shows the segment's own time computed in the X = 4 branch just above, centred
                ' under its column at row 24.5.
                Tb.Content = Format(Tt2, "0.00")
                Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSizeV = Tb.DesiredSize
                Canvas.SetTop(Tb, (MarginT + (24.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
                Canvas.SetLeft(Tb, (MarginL + ((5 + (Y * 6)) * _gridScale)) - (LabelSizeV.Width * 0.5))
                myCanvas.Children.Add(Tb)
            Next Y
            Tb = New System.Windows.Controls.Label
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 12
            ' The shallow-flow subtotal goes in the Tc column at row 24.5.
            Tb.Content = Format(Tt3, "0.00")
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (24.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
            Canvas.SetLeft(Tb, (MarginL + (28 * _gridScale)) - (LabelSizeV.Width * 0.5))
            myCanvas.Children.Add(Tb)

            Tb = New System.Windows.Controls.Label
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 12
            Tb.Content = "Channel Flow"
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (26.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
            Canvas.SetLeft(Tb, (MarginL + (7.75 * _gridScale)) - (LabelSizeV.Width))
            myCanvas.Children.Add(Tb)

            ' Channel flow captions fill rows 27.5 through 32.5; the result row sits at 34.5.
            For X = 1 To 6
                Tb = New System.Windows.Controls.Label
                Tb.FontFamily = New System.Windows.Media.FontFamily("Arial")
                Tb.FontSize = 12
                Select Case X
                    Case 1
                        Tb.Content = "X-sectional Flow Area (" & UnitArea & ")"
                    Case 2
                        Tb.Content = "Wetted Perimeter (" & UnitFeet & ")"
                    Case 3
                        Tb.Content = "Channel Slope (%)"
                    Case 4
                        Tb.Content = "Manning's n"
                    Case 5
                        Tb.Content = "Velocity (" & UnitVel & ")"
                    Case 6
                        Tb.Content = "Flow Length (" & UnitFeet & ")"
                End Select
                Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSizeV = Tb.DesiredSize
                Canvas.SetTop(Tb, (MarginT + ((26.5 + X) * _gridScale)) - (LabelSizeV.Height * 0.5))
                Canvas.SetLeft(Tb, (MarginL + (7.75 * _gridScale)) - (LabelSizeV.Width))
                myCanvas.Children.Add(Tb)
            Next X
            Tb = New System.Windows.Controls.Label
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 12
            Tb.Content = "Travel Time (min)"
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (34.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
            Canvas.SetLeft(Tb, (MarginL + (7.75 * _gridScale)) - (LabelSizeV.Width))
            myCanvas.Children.Add(Tb)
            For Y = 1 To 3
                ' The velocity is computed before the inner loop because row 5 displays V and the
                ' travel time depends on it.
                Dim R, V As Single
                ' Hydraulic radius R is flow area divided by wetted perimeter. A zero perimeter
                ' gives R = 0, which then forces a zero velocity instead of a division by zero.
                If ChannelWp(HydNo, Y) > 0 Then
                    R = ChannelArea(HydNo, Y) / ChannelWp(HydNo, Y)
                Else
                    R = 0
                End If
                If R > 0 And ChannelNv(HydNo, Y) > 0 Then
                    ' Manning's equation V = 1.49 R^0.67 S^0.5 / n, with slope in percent turned
                    ' into a fraction. Example: area 10, perimeter 8 gives R = 1.25 and R^0.67 ≈
                    ' 1.161. At 1% slope and n = 0.03, V = 1.49 × 1.161 × 0.1 / 0.03 ≈ 5.77.
                    V = 1.49 * (R ^ 0.67) * ((ChannelSlope(HydNo, Y) / 100) ^ 0.5)
                    V = V / ChannelNv(HydNo, Y)
                Else
                    V = 0
                End If
                ' Channel travel time is length over velocity, divided by 60 to give minutes.
                ' Example: 1000 at 5.77 gives 1000 / 346.2 ≈ 2.89 min. A zero V yields 0.
                If V > 0 Then Tc3 = ChannelFl(HydNo, Y) / (60 * V) Else Tc3 = 0
                Tt4 = Tt4 + Tc3
                For X = 1 To 6
                    Tb = New System.Windows.Controls.Label
                    Tb.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    Tb.FontSize = 12
                    Select Case X
                        Case 1
                            Tb.Content = Format(ChannelArea(HydNo, Y), UnitFormatB)
                        Case 2
                            Tb.Content = Format(ChannelWp(HydNo, Y), UnitFormatB)
                        Case 3
                            Tb.Content = Format(ChannelSlope(HydNo, Y), UnitFormatB)
                        Case 4
                            Tb.Content = Format(ChannelNv(HydNo, Y), "0.000")
                        Case 5
                            ' Row 5 shows the velocity computed above rather than a stored input.
                            Tb.Content = Format(V, UnitFormatB)
                        Case 6
                            Tb.Content = Format(ChannelFl(HydNo, Y), UnitFormatB)
                    End Select
                    Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    LabelSizeV = Tb.DesiredSize
                    Canvas.SetTop(Tb, (MarginT + ((26.5 + X) * _gridScale)) - (LabelSizeV.Height * 0.5))
                    Canvas.SetLeft(Tb, (MarginL + ((5 + (Y * 6)) * _gridScale)) - (LabelSizeV.Width * 0.5))
                    myCanvas.Children.Add(Tb)
                Next X
                Tb = New System.Windows.Controls.Label
                Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                Tb.FontSize = 12
                Tb.Content = Format(Tc3, "0.00")
                Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSizeV = Tb.DesiredSize
                Canvas.SetTop(Tb, (MarginT + (34.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
                Canvas.SetLeft(Tb, (MarginL + ((5 + (Y * 6)) * _gridScale)) - (LabelSizeV.Width * 0.5))
                myCanvas.Children.Add(Tb)
            Next Y
            Tb = New System.Windows.Controls.Label
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 12
            ' The channel subtotal goes in the Tc column at row 34.5.
            Tb.Content = Format(Tt4, "0.00")
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (34.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
            Canvas.SetLeft(Tb, (MarginL + (28 * _gridScale)) - (LabelSizeV.Width * 0.5))
            myCanvas.Children.Add(Tb)
            Tb = New System.Windows.Controls.Label
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 14
            Tb.Content = "Total Travel Time"
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (36.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
            Canvas.SetLeft(Tb, (MarginL + (7.75 * _gridScale)) - (LabelSizeV.Width))
            myCanvas.Children.Add(Tb)
            Tb = New System.Windows.Controls.Label
            Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Tb.FontSize = 14
            ' The total shown is the stored Tc(HydNo), not Tt1 + Tt3 + Tt4 from this page. The
            ' "##0.##" format drops trailing zeros, so 20.5 prints as "20.5" and 20 as "20".
            Tb.Content = Format(Tc(HydNo), "##0.##") & " min"
            Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSizeV = Tb.DesiredSize
            Canvas.SetTop(Tb, (MarginT + (36.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
            Canvas.SetLeft(Tb, (MarginL + (28 * _gridScale)) - (LabelSizeV.Width * 0.5))
            myCanvas.Children.Add(Tb)

            ' The page number is drawn only when the report's page-number option is on. It is
            ' centred at x = 15, the middle of the 30-unit table, on row 40.5, and uses the
            ' current PageNo before the increment at the end.
            If Report.PageNos = True Then
                Tb = New System.Windows.Controls.Label
                Tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                Tb.FontSize = 12
                Tb.Content = Report.Prefix & Format(PageNo, "##0")
                Tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSizeV = Tb.DesiredSize
                Canvas.SetTop(Tb, (MarginT + (40.5 * _gridScale)) - (LabelSizeV.Height * 0.5))
                Canvas.SetLeft(Tb, (MarginL + (15 * _gridScale)) - (LabelSizeV.Width * 0.5))
                myCanvas.Children.Add(Tb)
            End If
            ' The watermark is added to the same canvas after all content, so it is drawn on top
            ' of the worksheet.
            If My.Settings.IsReg = False Then AddWatermark(myCanvas)

            Dim pageContent1 = New PageContent()
            ' PageContent takes its FixedPage through IAddChild, which attaches the page as its
            ' child.
            DirectCast(pageContent1, System.Windows.Markup.IAddChild).AddChild(myFixedPage)
            pagecounter += 1
            ' pagecounter is advanced first, then the array is grown to that index while keeping
            ' earlier pages. The new page therefore lands in the last slot.
            ReDim Preserve savedpagecontent(pagecounter)
            savedpagecontent(pagecounter) = pageContent1

            ' PageNo advances only after the page is stored, so the next page built gets the
            ' following number.
            PageNo += 1
        Catch ex As Exception
            ' Any failure while building shows its message. Because PageNo and pagecounter are
            ' updated at the end of the Try, a failed page is neither stored nor numbered.
            MsgBox(ex.Message)
        Finally
        End Try
    End Sub


End Class
