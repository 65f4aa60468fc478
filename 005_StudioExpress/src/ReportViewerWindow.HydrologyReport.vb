' Builds the pages of a printable hydrograph report for one hydrograph number and appends them to
' MyReport as fixed pages. BuildHydReport places every label and line on a letter-size canvas, at
' positions that are multiples of _gridSpacing measured from the page margins. It draws a header,
' then a summary box whose rows depend on the hydrograph type and Tc method, then an optional
' composite worksheet and comments, then optionally a chart and a multi-page discharge table. A
' running row counter, LineNum, carries the vertical position from each block to the next, so the
' blocks must be drawn in the order shown. PageNo is reset at the start and advanced each time a
' page is added to the document.
Imports System.Windows.Shapes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports C1.WPF
Imports System.Globalization

Partial Public Class ReportViewerWindow
    Inherits Window

    ''' <summary>
    ''' Text rows are centred on half-row positions such as 5.5, so the box and frame lines, which
    ''' are drawn on whole rows, fall between rows of text. Any exception stops the build at that
    ''' point and is reported in a message box. Pages added before the failure stay in MyReport.
    ''' </summary>
    Public Sub BuildHydReport(ByVal HydNo As Integer)

        ' PageNo restarts at 1 on every call, so the page numbers printed by this report count
        ' only the pages that this call adds.
        PageNo = 1

        Try

            ' Optional footnote text in two parts. The comment block further down draws both parts
            ' on one row, the first left-aligned and the second right-aligned, but only when at
            ' least one of them is non-empty.
            Dim Comment1 As String = ""
            Dim Comment2 As String = ""

            ' At 96 device-independent units per inch, 816 × 1056 is 8.5 × 11 inches. The
            ' paginator is given this size first because the canvas below reads its width and
            ' height back from the paginator.
            Dim myPageSize As Size = New Size(816, 1056) 'Units = 1/96"
            MyReport.DocumentPaginator.PageSize = myPageSize

            ' Each report page is a FixedPage holding one full-page Canvas. Every label and path
            ' is then placed absolutely on that canvas with Canvas.SetTop and Canvas.SetLeft.
            Dim myFixedPage As FixedPage = New FixedPage
            myFixedPage.Width = myPageSize.Width
            myFixedPage.Height = myPageSize.Height

            Dim myCanvas As Canvas = New Canvas
            myCanvas.Width = MyReport.DocumentPaginator.PageSize.Width
            myCanvas.Height = MyReport.DocumentPaginator.PageSize.Height
            myFixedPage.Children.Add(myCanvas)

            Dim myLabel As Label

            '****************************************************** HEADER ********************************************************
            'Report Name
            myLabel = New Label
            myLabel.Foreground = Brushes.Black
            myLabel.FontFamily = New FontFamily("Arial")
            myLabel.FontSize = 24
            myLabel.Content = "Hydrograph Report"
            ' The left-edge header labels all sit a quarter grid unit left of MarginL. The rules
            ' and the summary box start exactly at MarginL.
            Canvas.SetTop(myLabel, MarginT)
            Canvas.SetLeft(myLabel, MarginL - 0.25 * _gridSpacing)
            myCanvas.Children.Add(myLabel)

            'Project Name 
            myLabel = New Label
            myLabel.FontSize = 10
            myLabel.Content = " Project Name: " & ProjTitle
            ' Measuring against unlimited space gives the label its natural DesiredSize. That size
            ' is needed to right-align the label, with left = canvas width − MarginR − label
            ' width, pushed out by a quarter unit. An unmeasured label reports a DesiredSize of
            ' zero, so it would start at the right margin instead of ending there.
            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim LabelSize As System.Windows.Size = myLabel.DesiredSize
            Canvas.SetTop(myLabel, MarginT)
            Canvas.SetLeft(myLabel, myCanvas.Width - MarginR - LabelSize.Width + 0.25 * _gridSpacing)
            myCanvas.Children.Add(myLabel)

            'Studio Express
            myLabel = New Label
            myLabel.FontSize = 10
            myLabel.Content = "Studio Express by Contoso Engineering " & AppVersion
            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = myLabel.DesiredSize
            ' Subtracting half the measured height puts the middle of the label on row 2 below the
            ' top margin. The same pattern, MarginT + row × grid − height / 2, places every
            ' summary and table cell, which is what lines up labels of different font sizes on one
            ' row.
            Canvas.SetTop(myLabel, MarginT + 2 * _gridSpacing - LabelSize.Height * 0.5)
            Canvas.SetLeft(myLabel, MarginL - 0.25 * _gridSpacing)
            myCanvas.Children.Add(myLabel)

            'Date Created
            myLabel = New Label
            myLabel.FontSize = 10
            ' DateString is the Visual Basic function that returns the current system date as
            ' text, so the report is stamped with the day it is built.
            myLabel.Content = DateString
            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = myLabel.DesiredSize
            Canvas.SetTop(myLabel, MarginT + 2 * _gridSpacing - LabelSize.Height * 0.5)
            Canvas.SetLeft(myLabel, myCanvas.Width - MarginR - LabelSize.Width + 0.25 * _gridSpacing)
            myCanvas.Children.Add(myLabel)

            'Horizontal Line
            gridLines = New Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            ' Path markup "M x,y H x2" draws a single horizontal rule at row 1.5, thirty grid
            ' units long. The summary box, table frame and worksheet rule all use the same
            ' thirty-unit width.
            SpanStartX = MarginL : SpanStartY = MarginT + 1.5 * _gridSpacing : SpanEndX = SpanStartX + 30 * _gridSpacing : SpanEndY = SpanStartY 'start, finish
            ' Coordinates are written with the invariant culture, so Geometry.Parse always sees a
            ' period as the decimal mark. In a culture whose decimal mark is a comma, that comma
            ' would be read as the separator between coordinates.
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            myCanvas.Children.Add(gridLines)

            'Hyd Name 
            myLabel = New Label
            myLabel.Foreground = Brushes.Black
            myLabel.FontFamily = New FontFamily("Arial Bold")
            myLabel.FontSize = 18
            ' The row 3 heading shows the hydrograph's identifier from HyId on the left. On the
            ' right it shows "Hyd. No." with the number, right-aligned exactly to MarginR, without
            ' the quarter-unit push used by the smaller header labels.
            myLabel.Content = HyId(HyNo)
            Canvas.SetTop(myLabel, MarginT + 3 * _gridSpacing)
            Canvas.SetLeft(myLabel, MarginL - 0.25 * _gridSpacing)
            myCanvas.Children.Add(myLabel)

            'HydNo
            myLabel = New Label
            myLabel.Foreground = Brushes.Black
            myLabel.FontFamily = New FontFamily("Arial Bold")
            myLabel.FontSize = 18
            myLabel.Content = "Hyd. No. " & HydNo.ToString()
            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = myLabel.DesiredSize
            Canvas.SetTop(myLabel, MarginT + 3 * _gridSpacing)
            Canvas.SetLeft(myLabel, myCanvas.Width - MarginR - LabelSize.Width)
            myCanvas.Children.Add(myLabel)

            'GridLines (Light)
            Dim NumLines As Integer = 3
            Select Case HydType(HydNo)
                Case 1, 2
                    If QT(HyNo) > 0 Then NumLines = NumLines + 4 Else NumLines = NumLines + 2
                Case 3 'Santa Barbara
                    Select Case TcMethod(HydNo)
                        Case 0, 1
                            If QT(HyNo) > 0 Then NumLines = NumLines + 4 Else NumLines = NumLines + 2
                        Case 2, 3 'Kerby
                            ' Kerby methods insert a Basin Slope row, which moves every later row
                            ' down by one. With a positive QT(HyNo) the result is 8, which shades
                            ' the same rows as 7 would, because only odd offsets are drawn.
                            If QT(HyNo) > 0 Then NumLines = NumLines + 4 + 1 Else NumLines = NumLines + 4
                    End Select
            End Select

            gridLines = New Shapes.Path
            ' The light grey band is a stroke as thick as one row, drawn along the row's centre
            ' line, so it fills the whole row and gives alternate-row shading. It is added before
            ' the labels, and later canvas children draw on top, so the text stays visible over
            ' the band.
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            gridLines.StrokeThickness = _gridSpacing
            sData = ""
            For SharedIndex = 1 To NumLines Step 2
                ' Offset k puts the band centre at row 5.5 + k, the same centre line the summary
                ' labels use. So k = 1 shades the Storm Frequency row and k = 3 shades the first
                ' variable row.
                SpanStartX = MarginL : SpanStartY = MarginT + (5.5 + SharedIndex) * _gridSpacing : SpanEndX = SpanStartX + 30 * _gridSpacing
                sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            Next
            gridLines.Data = Geometry.Parse(sData)
            myCanvas.Children.Add(gridLines)

            'Hydrograph Type 
            myLabel = New Label
            myLabel.Foreground = Brushes.Black
            myLabel.FontFamily = New FontFamily("Arial")
            myLabel.FontSize = 14
            myLabel.Content = "Hydrograph Type"
            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = myLabel.DesiredSize
            ' Summary rows have four columns: captions at MarginL + 0.25 and + 19 grid units, and
            ' values starting with "= " at + 6 and + 25. Rows 5.5, 6.5 and 7.5 are the same for
            ' every type. The rows from 8.5 down are positioned by LineNum.
            Canvas.SetTop(myLabel, MarginT + 5.5 * _gridSpacing - LabelSize.Height * 0.5)
            Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing)
            myCanvas.Children.Add(myLabel)

            'Hydrograph Type =
            myLabel = New Label
            myLabel.Foreground = Brushes.Black
            myLabel.FontFamily = New FontFamily("Arial")
            myLabel.FontSize = 14
            ' The name comes from GetHydName for the type code. The discharge table repeats the
            ' same name on pages that do not show this summary.
            myLabel.Content = "= " & GetHydName(HydType(HydNo))
            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = myLabel.DesiredSize
            Canvas.SetTop(myLabel, MarginT + 5.5 * _gridSpacing - LabelSize.Height * 0.5)
            Canvas.SetLeft(myLabel, MarginL + 6 * _gridSpacing)
            myCanvas.Children.Add(myLabel)

            'Peak Flow 
            myLabel = New Label
            myLabel.Foreground = Brushes.Black
            myLabel.FontFamily = New FontFamily("Arial")
            myLabel.FontSize = 14
            myLabel.Content = "Peak Flow"
            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = myLabel.DesiredSize
            Canvas.SetTop(myLabel, MarginT + 5.5 * _gridSpacing - LabelSize.Height * 0.5)
            Canvas.SetLeft(myLabel, MarginL + 19 * _gridSpacing)
            myCanvas.Children.Add(myLabel)

            'Peak Flow = 
            myLabel = New Label
            myLabel.Foreground = Brushes.Black
            myLabel.FontFamily = New FontFamily("Arial")
            myLabel.FontSize = 14
            ' FormatQ is given the flow itself and returns the format string to use, so the number
            ' of decimals can change with the size of the value. Volumes (FormatVol) and every
            ' flow in the discharge table use the same pattern.
            myLabel.Content = "= " & Format(Qpk(HydNo), FormatQ(Qpk(HydNo))) & " " & UnitQ
            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = myLabel.DesiredSize
            Canvas.SetTop(myLabel, MarginT + 5.5 * _gridSpacing - LabelSize.Height * 0.5)
            Canvas.SetLeft(myLabel, MarginL + 25 * _gridSpacing)
            myCanvas.Children.Add(myLabel)

            'Storm Frequency 
            myLabel = New Label
            myLabel.Foreground = Brushes.Black
            myLabel.FontFamily = New FontFamily("Arial")
            myLabel.FontSize = 14
            myLabel.Content = "Storm Frequency"
            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = myLabel.DesiredSize
            Canvas.SetTop(myLabel, MarginT + 6.5 * _gridSpacing - LabelSize.Height * 0.5)
            Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing)
            myCanvas.Children.Add(myLabel)

            'Storm Frequency =
            myLabel = New Label
            myLabel.Foreground = Brushes.Black
            myLabel.FontFamily = New FontFamily("Arial")
            myLabel.FontSize = 14
            ' GetReturnPeriod turns the RtnPd(HyNo) entry into the text placed before "-yr". The
            ' chart title later reuses the same text.
            myLabel.Content = "= " & GetReturnPeriod(RtnPd(HyNo)) & "-yr"
            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = myLabel.DesiredSize
            Canvas.SetTop(myLabel, MarginT + 6.5 * _gridSpacing - LabelSize.Height * 0.5)
            Canvas.SetLeft(myLabel, MarginL + 6 * _gridSpacing)
            myCanvas.Children.Add(myLabel)

            'Time to Peak 
            myLabel = New Label
            myLabel.Foreground = Brushes.Black
            myLabel.FontFamily = New FontFamily("Arial")
            myLabel.FontSize = 14
            myLabel.Content = "Time to Peak"
            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = myLabel.DesiredSize
            Canvas.SetTop(myLabel, MarginT + 6.5 * _gridSpacing - LabelSize.Height * 0.5)
            Canvas.SetLeft(myLabel, MarginL + 19 * _gridSpacing)
            myCanvas.Children.Add(myLabel)

            'Time to Peak =
            myLabel = New Label
            myLabel.Foreground = Brushes.Black
            myLabel.FontFamily = New FontFamily("Arial")
            myLabel.FontSize = 14
            ' Types 1 and 2 always show whole minutes. Type 3 follows the time format of the
            ' current storm's duration: "(min)" shows minutes, and "(hrs)" divides by 60, so Tpk =
            ' 750 shows "= 12.50 hrs". Any other type or format result leaves this label with no
            ' content, but it is still measured and placed.
            Select Case HydType(HyNo)
                Case 1, 2
                    myLabel.Content = "= " & Format(Tpk(HydNo), "0") & " min"
                Case 3
                    Select Case TimeFormat(StmDur(StormIndex))
                        Case "(min)" : myLabel.Content = "= " & Format(Tpk(HydNo), "0") & " min"
                        Case "(hrs)" : myLabel.Content = "= " & Format(Tpk(HydNo) / 60, "0.00") & " hrs"
                    End Select
            End Select
            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = myLabel.DesiredSize
            Canvas.SetTop(myLabel, MarginT + 6.5 * _gridSpacing - LabelSize.Height * 0.5)
            Canvas.SetLeft(myLabel, MarginL + 25 * _gridSpacing)
            myCanvas.Children.Add(myLabel)

            'Time Interval 
            myLabel = New Label
            myLabel.Foreground = Brushes.Black
            myLabel.FontFamily = New FontFamily("Arial")
            myLabel.FontSize = 14
            myLabel.Content = "Time Interval"
            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = myLabel.DesiredSize
            Canvas.SetTop(myLabel, MarginT + 7.5 * _gridSpacing - LabelSize.Height * 0.5)
            Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing)
            myCanvas.Children.Add(myLabel)

            'Time Interval =
            myLabel = New Label
            myLabel.Foreground = Brushes.Black
            myLabel.FontFamily = New FontFamily("Arial")
            myLabel.FontSize = 14
            ' Dur is printed in minutes. The discharge table later turns each index into a time as
            ' index × Dur, so this row shows the spacing of the raw time steps.
            myLabel.Content = "= " & Format(Dur, "#0") & " min"
            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = myLabel.DesiredSize
            Canvas.SetTop(myLabel, MarginT + 7.5 * _gridSpacing - LabelSize.Height * 0.5)
            Canvas.SetLeft(myLabel, MarginL + 6 * _gridSpacing)
            myCanvas.Children.Add(myLabel)

            'Runoff Volume 
            myLabel = New Label
            myLabel.Foreground = Brushes.Black
            myLabel.FontFamily = New FontFamily("Arial")
            myLabel.FontSize = 14
            myLabel.Content = "Runoff Volume"
            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = myLabel.DesiredSize
            Canvas.SetTop(myLabel, MarginT + 7.5 * _gridSpacing - LabelSize.Height * 0.5)
            Canvas.SetLeft(myLabel, MarginL + 19 * _gridSpacing)
            myCanvas.Children.Add(myLabel)

            'Runoff Volume =
            myLabel = New Label
            myLabel.Foreground = Brushes.Black
            myLabel.FontFamily = New FontFamily("Arial")
            myLabel.FontSize = 14
            myLabel.Content = "= " & Format(Vol(HydNo), FormatVol(Vol(HydNo))) & " " & UnitVol
            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LabelSize = myLabel.DesiredSize
            Canvas.SetTop(myLabel, MarginT + 7.5 * _gridSpacing - LabelSize.Height * 0.5)
            Canvas.SetLeft(myLabel, MarginL + 25 * _gridSpacing)
            myCanvas.Children.Add(myLabel)

            ' LineNum is the centre row of the next variable summary row. It starts at 8.5, just
            ' below the three fixed rows, and each finished caption/value pair adds 1. Its final
            ' value sizes the summary box, places the worksheet, comments and chart, and the
            ' discharge table reuses it.
            Dim LineNum As Single = 8.5
            ' Composites records whether the coefficient value was printed with an asterisk. It
            ' later decides whether the composite worksheet is drawn and whether type 3 gets a
            ' blank spacer row. It stays False for any type outside 1 to 3, because only that
            ' branch sets it.
            Dim Composites As Boolean = False
            ' Only types 1, 2 and 3 get the drainage, Tc and method rows. Any other type goes
            ' straight from the Time Interval row to the optional Target Outflow row, with LineNum
            ' still at 8.5.
            Select Case HydType(HydNo)
                Case 1, 2, 3

                    'Drainage Area 
                    myLabel = New Label
                    myLabel.Foreground = Brushes.Black
                    myLabel.FontFamily = New FontFamily("Arial")
                    myLabel.FontSize = 14
                    myLabel.Content = "Drainage Area"
                    myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    LabelSize = myLabel.DesiredSize
                    Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                    Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing)
                    myCanvas.Children.Add(myLabel)

                    'Drainage Area =
                    myLabel = New Label
                    myLabel.Foreground = Brushes.Black
                    myLabel.FontFamily = New FontFamily("Arial")
                    myLabel.FontSize = 14
                    ' The format "0.0##" always shows at least one and at most three decimals:
                    ' 12.5 prints as 12.5, 40 as 40.0 and 3.14159 as 3.142.
                    myLabel.Content = "= " & Format(DArea(HydNo), "0.0##") & " " & UnitAcre
                    myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    LabelSize = myLabel.DesiredSize
                    Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                    Canvas.SetLeft(myLabel, MarginL + 6 * _gridSpacing)
                    myCanvas.Children.Add(myLabel)

                    'Runoff Coeff. / CN
                    myLabel = New Label
                    myLabel.Foreground = Brushes.Black
                    myLabel.FontFamily = New FontFamily("Arial")
                    myLabel.FontSize = 14
                    ' Type 3 reports a curve number and the other types a runoff coefficient. Both
                    ' values come from RunoffCoefficients, and the worksheet headings and number
                    ' formats below switch on the same test.
                    If HydType(HydNo) = 3 Then myLabel.Content = "Curve Number" Else myLabel.Content = "Runoff Coeff."
                    myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    LabelSize = myLabel.DesiredSize
                    Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                    Canvas.SetLeft(myLabel, MarginL + 19 * _gridSpacing)
                    myCanvas.Children.Add(myLabel)

                    'Runoff Coeff. / CN =
                    myLabel = New Label
                    myLabel.Foreground = Brushes.Black
                    myLabel.FontFamily = New FontFamily("Arial")
                    myLabel.FontSize = 14
                    ' "#0.##" prints whole numbers without decimals and trims trailing zeros, so a
                    ' curve number of 78 prints as 78 and a coefficient of 0.85 as 0.85.
                    myLabel.Content = "= " & Format(RunoffCoefficients(HydNo), "#0.##")
                    Composites = False
                    ' Scans composite slots 1 to MaxComposite and stops at the first slot with
                    ' both a positive area and a positive coefficient. One such slot is enough to
                    ' add the asterisk that points to the worksheet. Slots where either value is
                    ' zero or negative count neither here nor in the worksheet list.
                    For SharedIndex = 1 To MaxComposite
                        If CompA(HydNo, SharedIndex) > 0 And CompC(HydNo, SharedIndex) > 0 Then
                            myLabel.Content = myLabel.Content & "*"
                            Composites = True
                            Exit For
                        End If
                    Next SharedIndex
                    myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    LabelSize = myLabel.DesiredSize
                    Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                    Canvas.SetLeft(myLabel, MarginL + 25 * _gridSpacing)
                    myCanvas.Children.Add(myLabel)
                    ' The Drainage Area / coefficient row is finished, so the next pair moves down
                    ' one full grid unit.
                    LineNum = LineNum + 1


                    'Time of Conc. (Tc)
                    myLabel = New Label
                    myLabel.Foreground = Brushes.Black
                    myLabel.FontFamily = New FontFamily("Arial")
                    myLabel.FontSize = 14
                    myLabel.Content = "Tc Method"
                    myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    LabelSize = myLabel.DesiredSize
                    Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                    Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing)
                    myCanvas.Children.Add(myLabel)

                    myLabel = New Label
                    myLabel.Foreground = Brushes.Black
                    myLabel.FontFamily = New FontFamily("Arial")
                    myLabel.FontSize = 14
                    ' GetTcMethod supplies the method name for the code. Method 1 also adds "(See
                    ' Worksheet)" after the name.
                    myLabel.Content = "= " & GetTcMethod(TcMethod(HyNo))
                    If TcMethod(HydNo) = 1 Then myLabel.Content = myLabel.Content & " (See Worksheet)"
                    myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    LabelSize = myLabel.DesiredSize
                    Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                    Canvas.SetLeft(myLabel, MarginL + 6 * _gridSpacing)
                    myCanvas.Children.Add(myLabel)

                    myLabel = New Label
                    myLabel.Foreground = Brushes.Black
                    myLabel.FontFamily = New FontFamily("Arial")
                    myLabel.FontSize = 14
                    myLabel.Content = "Time of Conc. (Tc)"
                    myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    LabelSize = myLabel.DesiredSize
                    Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                    Canvas.SetLeft(myLabel, MarginL + 19 * _gridSpacing)
                    myCanvas.Children.Add(myLabel)

                    myLabel = New Label
                    myLabel.Foreground = Brushes.Black
                    myLabel.FontFamily = New FontFamily("Arial")
                    myLabel.FontSize = 14
                    ' "0.0#" prints one or two decimals, so a Tc of 12 prints as 12.0 min and
                    ' 12.345 as 12.35 min.
                    myLabel.Content = "= " & Format(TimeOfConcentration(HydNo), "0.0#") & " min"
                    myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    LabelSize = myLabel.DesiredSize
                    Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                    Canvas.SetLeft(myLabel, MarginL + 25 * _gridSpacing)
                    myCanvas.Children.Add(myLabel)
                    LineNum = LineNum + 1

                    ' Methods 2 and 3 add one row with basin slope and hydraulic length, and
                    ' methods 0 and 1 add none. This is the row that NumLines allowed for above,
                    ' so the two must change together.
                    Select Case TcMethod(HydNo)
                        Case 2, 3 'Kerby, Kerby-Hathway
                            'Basin Slope 
                            myLabel = New Label
                            myLabel.Foreground = Brushes.Black
                            myLabel.FontFamily = New FontFamily("Arial")
                            myLabel.FontSize = 14
                            myLabel.Content = "Basin Slope"
                            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            LabelSize = myLabel.DesiredSize
                            Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                            Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing)
                            myCanvas.Children.Add(myLabel)

                            'Basin Slope =
                            myLabel = New Label
                            myLabel.Foreground = Brushes.Black
                            myLabel.FontFamily = New FontFamily("Arial")
                            myLabel.FontSize = 14
                            ' The value in the Basin Slope row is read from BasinStorage and
                            ' printed as a percentage with one to three decimals.
                            myLabel.Content = "= " & Format(BasinStorage(HydNo), "0.0##") & " %"
                            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            LabelSize = myLabel.DesiredSize
                            Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                            Canvas.SetLeft(myLabel, MarginL + 6 * _gridSpacing)
                            myCanvas.Children.Add(myLabel)

                            'Hydraulic Length 
                            myLabel = New Label
                            myLabel.Foreground = Brushes.Black
                            myLabel.FontFamily = New FontFamily("Arial")
                            myLabel.FontSize = 14
                            myLabel.Content = "Hydraulic Length"
                            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            LabelSize = myLabel.DesiredSize
                            Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                            Canvas.SetLeft(myLabel, MarginL + 19 * _gridSpacing)
                            myCanvas.Children.Add(myLabel)

                            'Hydraulic Length =
                            myLabel = New Label
                            myLabel.Foreground = Brushes.Black
                            myLabel.FontFamily = New FontFamily("Arial")
                            myLabel.FontSize = 14
                            myLabel.Content = "= " & Format(HydrographLength(HydNo), "0.##") & " " & UnitFeet
                            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            LabelSize = myLabel.DesiredSize
                            Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                            Canvas.SetLeft(myLabel, MarginL + 25 * _gridSpacing)
                            myCanvas.Children.Add(myLabel)
                            LineNum = LineNum + 1
                    End Select

                    ' Type 3 prints storm rainfall rows, and types 1 and 2 print IDF rows instead.
                    ' Each branch adds exactly two caption/value rows, which keeps the row count
                    ' assumed by NumLines the same for both.
                    If HydType(HydNo) = 3 Then

                        'Total Rainfall 
                        myLabel = New Label
                        myLabel.Foreground = Brushes.Black
                        myLabel.FontFamily = New FontFamily("Arial")
                        myLabel.FontSize = 14
                        myLabel.Content = "Total Rainfall"
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)

                        'Total Rainfall =
                        myLabel = New Label
                        myLabel.Foreground = Brushes.Black
                        myLabel.FontFamily = New FontFamily("Arial")
                        myLabel.FontSize = 14
                        ' For a distribution named "Synthetic" the depth is calculated, not looked
                        ' up. Intensity is asked for the rate at the storm duration converted to
                        ' minutes (hours × 60), and that rate is multiplied by the duration in
                        ' hours. For example, 0.25 per hour over 24 hours gives 6. Other
                        ' distributions read the stored depth for this storm and return period
                        ' from Precip.
                        If DistName(StormIndex) = "Synthetic" Then
                            Dim SP24Depth As Single = 0
                            SP24Depth = Intensity(RtnPd(HyNo), StmDur(StormIndex) * 60) * StmDur(StormIndex)
                            myLabel.Content = "= " & Format(SP24Depth, PrecipFormat) & " " & UnitIn
                        Else
                            myLabel.Content = "= " & Format(Precip(StormIndex, RtnPd(HyNo)), PrecipFormat) & " " & UnitIn
                        End If
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 6 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)

                        'Design Storm 
                        myLabel = New Label
                        myLabel.Foreground = Brushes.Black
                        myLabel.FontFamily = New FontFamily("Arial")
                        myLabel.FontSize = 14
                        myLabel.Content = "Design Storm"
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 19 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)

                        'Design Storm =
                        myLabel = New Label
                        myLabel.Foreground = Brushes.Black
                        myLabel.FontFamily = New FontFamily("Arial")
                        myLabel.FontSize = 14
                        myLabel.Content = "= " & DistName(StormIndex)
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 25 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)
                        LineNum = LineNum + 1

                        'Storm Duration 
                        myLabel = New Label
                        myLabel.Foreground = Brushes.Black
                        myLabel.FontFamily = New FontFamily("Arial")
                        myLabel.FontSize = 14
                        myLabel.Content = "Storm Duration"
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)

                        'Storm Duration =
                        myLabel = New Label
                        myLabel.Foreground = Brushes.Black
                        myLabel.FontFamily = New FontFamily("Arial")
                        myLabel.FontSize = 14
                        ' StmDur is treated as hours here, which matches the ×60 conversion used
                        ' for the synthetic depth above.
                        myLabel.Content = "= " & Format(StmDur(StormIndex), "#0.##") & " hrs"
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 6 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)

                        'Shape Factor 
                        myLabel = New Label
                        myLabel.Foreground = Brushes.Black
                        myLabel.FontFamily = New FontFamily("Arial")
                        myLabel.FontSize = 14
                        myLabel.Content = "Shape Factor"
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 19 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)

                        'Shape Factor =
                        myLabel = New Label
                        myLabel.Foreground = Brushes.Black
                        myLabel.FontFamily = New FontFamily("Arial")
                        myLabel.FontSize = 14
                        ' ShapeFactor has no hydrograph index, so every type 3 report built in the
                        ' same session prints the same value.
                        myLabel.Content = "= " & Format(ShapeFactor, "0.###")
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 25 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)
                        LineNum = LineNum + 1

                    Else
                        'IDF Curve 
                        myLabel = New Label
                        myLabel.Foreground = Brushes.Black
                        myLabel.FontFamily = New FontFamily("Arial")
                        myLabel.FontSize = 14
                        myLabel.Content = "IDF Curve"
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)

                        myLabel = New Label
                        myLabel.Foreground = Brushes.Black
                        myLabel.FontFamily = New FontFamily("Arial")
                        myLabel.FontSize = 14
                        ' The IDF curve name comes from IdfFilename, which has no hydrograph
                        ' index. All type 1 and type 2 reports show the same curve.
                        myLabel.Content = "= " & IdfFilename
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 6 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)

                        'Intensity 
                        myLabel = New Label
                        myLabel.Foreground = Brushes.Black
                        myLabel.FontFamily = New FontFamily("Arial")
                        myLabel.FontSize = 14
                        myLabel.Content = "Intensity"
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 19 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)

                        'Intensity =
                        myLabel = New Label
                        myLabel.Foreground = Brushes.Black
                        myLabel.FontFamily = New FontFamily("Arial")
                        myLabel.FontSize = 14
                        Dim IntensValue As Single = 0
                        ' The intensity is read from Intens for this hydrograph and shown per
                        ' hour, with the same PrecipFormat used for rainfall depths.
                        myLabel.Content = "= " & Format(Intens(HydNo), PrecipFormat) & " " & UnitIn & "/hr"
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 25 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)
                        LineNum = LineNum + 1

                        'Freq. Corr. Factor 
                        myLabel = New Label
                        myLabel.Foreground = Brushes.Black
                        myLabel.FontFamily = New FontFamily("Arial")
                        myLabel.FontSize = 14
                        myLabel.Content = "Freq. Corr. Factor"
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)

                        'Freq. Corr. Factor =
                        myLabel = New Label
                        myLabel.Foreground = Brushes.Black
                        myLabel.FontFamily = New FontFamily("Arial")
                        myLabel.FontSize = 14
                        ' The frequency correction factor is looked up by return period only, so
                        ' hydrographs with the same storm frequency show the same factor.
                        myLabel.Content = "= " & Format(IdfScaleFactors(RtnPd(HyNo)), "0.00")
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 6 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)

                        ' The right half of the second IDF row depends on the type. Type 1 prints
                        ' fixed limb factors of 1/1. Type 2 prints its storm duration as a
                        ' multiple of Tc, so MRSDF = 1.5 prints "= 1.5 x Tc". Because only types 1
                        ' and 2 reach this branch, one case always runs and closes the row.
                        Select Case HydType(HydNo)
                            Case 1
                                'Asc/Rec Limb Factors 
                                myLabel = New Label
                                myLabel.Foreground = Brushes.Black
                                myLabel.FontFamily = New FontFamily("Arial")
                                myLabel.FontSize = 14
                                myLabel.Content = "Asc/Rec Limb Factors"
                                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                LabelSize = myLabel.DesiredSize
                                Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                                Canvas.SetLeft(myLabel, MarginL + 19 * _gridSpacing)
                                myCanvas.Children.Add(myLabel)

                                'Asc/Rec Limb Factors =
                                myLabel = New Label
                                myLabel.Foreground = Brushes.Black
                                myLabel.FontFamily = New FontFamily("Arial")
                                myLabel.FontSize = 14
                                myLabel.Content = "= 1/1 "
                                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                LabelSize = myLabel.DesiredSize
                                Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                                Canvas.SetLeft(myLabel, MarginL + 25 * _gridSpacing)
                                myCanvas.Children.Add(myLabel)
                                LineNum = LineNum + 1

                            Case 2 'Modified Rational Method
                                'Storm Duration 
                                myLabel = New Label
                                myLabel.Foreground = Brushes.Black
                                myLabel.FontFamily = New FontFamily("Arial")
                                myLabel.FontSize = 14
                                myLabel.Content = "Storm Duration"
                                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                LabelSize = myLabel.DesiredSize
                                Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                                Canvas.SetLeft(myLabel, MarginL + 19 * _gridSpacing)
                                myCanvas.Children.Add(myLabel)

                                'Storm Duration =
                                myLabel = New Label
                                myLabel.Foreground = Brushes.Black
                                myLabel.FontFamily = New FontFamily("Arial")
                                myLabel.FontSize = 14
                                myLabel.Content = "= " & Format(MRSDF(HydNo), "0.##") & " x Tc"
                                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                LabelSize = myLabel.DesiredSize
                                Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                                Canvas.SetLeft(myLabel, MarginL + 25 * _gridSpacing)
                                myCanvas.Children.Add(myLabel)
                                LineNum = LineNum + 1
                        End Select
                    End If
            End Select

            'Target Outflow & Required Storage
            If QT(HyNo) > 0 Then

                'Target Outflow 
                myLabel = New Label
                myLabel.Foreground = Brushes.Black
                myLabel.FontFamily = New FontFamily("Arial")
                myLabel.FontSize = 14
                myLabel.Content = "Target Outflow"
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSize = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing)
                myCanvas.Children.Add(myLabel)

                'Target Outflow =
                myLabel = New Label
                myLabel.Foreground = Brushes.Black
                myLabel.FontFamily = New FontFamily("Arial")
                myLabel.FontSize = 14
                myLabel.Content = "= " & Format(QT(HyNo), FormatQ(QT(HyNo))) & " " & UnitQ
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSize = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 6 * _gridSpacing)
                myCanvas.Children.Add(myLabel)

                'Required Storage 
                myLabel = New Label
                myLabel.Foreground = Brushes.Black
                myLabel.FontFamily = New FontFamily("Arial")
                myLabel.FontSize = 14
                myLabel.Content = "Required Storage"
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSize = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 19 * _gridSpacing)
                myCanvas.Children.Add(myLabel)

                'Required Storage =
                myLabel = New Label
                myLabel.Foreground = Brushes.Black
                myLabel.FontFamily = New FontFamily("Arial")
                myLabel.FontSize = 14
                myLabel.Content = "= " & Format(MRStor(HydNo), FormatVol(MRStor(HyNo))) & " " & UnitVol
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSize = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 25 * _gridSpacing)
                myCanvas.Children.Add(myLabel)
                LineNum = LineNum + 1
            End If

            'Horizontal Line
            gridLines = New Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            ' Draws a closed rectangle from row 5 down to LineNum truncated to a whole row. After
            ' the last summary row LineNum ends in .5, for example 12.5, so the bottom edge lands
            ' on row 12, directly under the row centred at 11.5. The top edge at row 5 sits half a
            ' row above the Hydrograph Type row.
            sData = "" : SpanStartX = MarginL : SpanStartY = MarginT + 5 * _gridSpacing : SpanEndX = SpanStartX + 30 * _gridSpacing : SpanEndY = MarginT + Fix(LineNum) * _gridSpacing
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            ' The second subpath starts at the bottom of the box and draws the left, bottom and
            ' right sides of a lower frame that reaches the bottom margin. The box's bottom edge
            ' serves as the frame's top.
            SpanStartY = SpanEndY : SpanEndY = myCanvas.Height - MarginB
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            myCanvas.Children.Add(gridLines)

            ' Worksheet rows are tighter than summary rows: column titles sit 0.75 below the
            ' heading, each slot takes 0.5, and the rule comes 0.35 below the totals. Starting at
            ' 12.5 with two slots, the titles are at 13.25, the slots at 13.75 and 14.25, the
            ' totals at 14.75 and the rule at 15.1. LineNum then ends at 16.
            If Composites = True Then

                'Composite CN/C Worksheet 
                myLabel = New Label
                myLabel.Foreground = Brushes.Black
                myLabel.FontFamily = New FontFamily("Arial Bold")
                myLabel.FontSize = 10
                If HydType(HydNo) = 3 Then myLabel.Content = "* Composite CN Worksheet" Else myLabel.Content = "* Composite C Worksheet"
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSize = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing)
                myCanvas.Children.Add(myLabel)
                LineNum = LineNum + 0.75

                'AREA
                myLabel = New Label
                myLabel.Foreground = Brushes.Black
                myLabel.FontFamily = New FontFamily("Arial")
                myLabel.FontSize = 8
                myLabel.Content = "AREA (" & UnitAcre & ")"
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSize = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing)
                myCanvas.Children.Add(myLabel)

                'CN / C
                myLabel = New Label
                myLabel.Foreground = Brushes.Black
                myLabel.FontFamily = New FontFamily("Arial")
                myLabel.FontSize = 8
                If HydType(HydNo) = 3 Then myLabel.Content = "CN" Else myLabel.Content = "C"
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSize = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 2.25 * _gridSpacing)
                myCanvas.Children.Add(myLabel)

                'Description 
                myLabel = New Label
                myLabel.Foreground = Brushes.Black
                myLabel.FontFamily = New FontFamily("Arial")
                myLabel.FontSize = 8
                myLabel.Content = "DESCRIPTION"
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSize = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 4.25 * _gridSpacing)
                myCanvas.Children.Add(myLabel)
                LineNum = LineNum + 0.5

                ' Lists every slot that passes the same positive-area and positive-coefficient
                ' test that set the asterisk, in slot order. Curve numbers print as whole numbers
                ' and coefficients with two decimals.
                For SharedIndex = 1 To MaxComposite
                    If CompA(HydNo, SharedIndex) > 0 And CompC(HydNo, SharedIndex) > 0 Then

                        myLabel = New Label
                        myLabel.Foreground = Brushes.Black
                        myLabel.FontFamily = New FontFamily("Arial")
                        myLabel.FontSize = 8
                        myLabel.Content = Format(CompA(HydNo, SharedIndex), "0.0##")
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)

                        myLabel = New Label
                        myLabel.Foreground = Brushes.Black
                        myLabel.FontFamily = New FontFamily("Arial")
                        myLabel.FontSize = 8
                        If HydType(HydNo) = 3 Then myLabel.Content = Format(CompC(HydNo, SharedIndex), "#0") Else myLabel.Content = Format(CompC(HydNo, SharedIndex), "0.00")
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 2.25 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)

                        myLabel = New Label
                        myLabel.Foreground = Brushes.Black
                        myLabel.FontFamily = New FontFamily("Arial")
                        myLabel.FontSize = 8
                        myLabel.Content = CompDesc(HydNo, SharedIndex)
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 4.25 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)
                        LineNum = LineNum + 0.5
                    End If
                Next SharedIndex

                ' The bold totals row shows the hydrograph's stored drainage area and overall
                ' coefficient from DArea and RunoffCoefficients. It does not add up the slots
                ' listed above.
                myLabel = New Label
                myLabel.Foreground = Brushes.Black
                myLabel.FontFamily = New FontFamily("Arial Bold")
                myLabel.FontSize = 8
                myLabel.Content = Format(DArea(HydNo), "0.0##")
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSize = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing)
                myCanvas.Children.Add(myLabel)

                myLabel = New Label
                myLabel.Foreground = Brushes.Black
                myLabel.FontFamily = New FontFamily("Arial Bold")
                myLabel.FontSize = 8
                If HydType(HydNo) = 3 Then
                    myLabel.Content = Format(RunoffCoefficients(HydNo), "#0")
                Else
                    myLabel.Content = Format(RunoffCoefficients(HydNo), "0.00")
                End If
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSize = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 2.25 * _gridSpacing)
                myCanvas.Children.Add(myLabel)

                myLabel = New Label
                myLabel.Foreground = Brushes.Black
                myLabel.FontFamily = New FontFamily("Arial")
                myLabel.FontSize = 8
                ' For type 3, the third column names the combining method chosen by
                ' UseWeightedVol. For other types it holds an empty label.
                If HydType(HydNo) = 3 Then
                    If UseWeightedVol(HydNo) Then
                        myLabel.Content = "Weighted Volume Method Employed"
                    Else
                        myLabel.Content = "Weighted CN Method Employed"
                    End If
                Else
                    myLabel.Content = ""
                End If
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSize = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 4.25 * _gridSpacing)
                myCanvas.Children.Add(myLabel)
                LineNum = LineNum + 0.35

                'Horizontal Line
                gridLines = New Shapes.Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                ' A full-width rule closes the worksheet just below the totals row, at the
                ' fractional position LineNum has reached.
                sData = "" : SpanStartX = MarginL : SpanEndX = SpanStartX + 30 * _gridSpacing : SpanStartY = MarginT + (LineNum) * _gridSpacing
                sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                myCanvas.Children.Add(gridLines)

                ' Truncating and adding one makes the next block start on the first whole row
                ' below the rule, for example 15.1 becomes 16.
                LineNum = Fix(LineNum) + 1
            End If

            'Santa Barbara Blank Line
            If HydType(HydNo) = 3 And TcMethod(HydNo) = 0 And Composites = False Then LineNum = Fix(LineNum) + 1

            'Comments
            If Comment1 <> "" Or Comment2 <> "" Then

                'Comment Line 1
                myLabel = New Label
                myLabel.Foreground = Brushes.Black
                myLabel.FontFamily = New FontFamily("Arial Italic")
                myLabel.FontSize = 10
                myLabel.Content = Comment1
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSize = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing)
                myCanvas.Children.Add(myLabel)

                'Comment Line 2
                myLabel = New Label
                myLabel.Foreground = Brushes.Black
                myLabel.FontFamily = New FontFamily("Arial Italic")
                myLabel.FontSize = 10
                myLabel.Content = Comment2
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSize = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + LineNum * _gridSpacing - LabelSize.Height * 0.5)
                Canvas.SetLeft(myLabel, myCanvas.Width - MarginR - LabelSize.Width - 0.25 * _gridSpacing)
                myCanvas.Children.Add(myLabel)
                LineNum = LineNum + 1
            End If

            ' The chart fills the rest of the first page. Its width spans the margins less half a
            ' unit, its height is the space between the margins less LineNum + 1 rows, and its top
            ' is set so its bottom sits half a unit above the bottom margin. With LineNum at 13,
            ' the chart is 14 grid units shorter than the space between the margins.
            If Report.Graphic Then

                Dim PlotLine As Single = LineNum + 1

                ' A new chart and a new legend are created on every call, and both are assigned
                ' before PlotHyd(HydNo) runs. The chart is placed on the canvas only after PlotHyd
                ' returns.
                HydroLegend = New C1Chart.C1ChartLegend
                HydroChart = New C1Chart.C1Chart
                HydroChart.Width = myCanvas.Width - MarginR - MarginL - _gridSpacing * 0.5
                HydroChart.Height = myCanvas.Height - MarginT - MarginB - PlotLine * _gridSpacing
                Canvas.SetLeft(HydroChart, MarginL + 0.25 * _gridSpacing)
                Canvas.SetTop(HydroChart, myCanvas.Height - HydroChart.Height - MarginB - _gridSpacing * 0.5)
                PlotHyd(HydNo)

                ' The legend is set to dock at the bottom, centred, with horizontal layout, and
                ' then added as a child of the chart.
                DockPanel.SetDock(HydroLegend, System.Windows.Controls.Dock.Bottom)
                HydroLegend.HorizontalAlignment = HorizontalAlignment.Center
                HydroLegend.Orientation = Orientation.Horizontal
                HydroChart.Children.Add(HydroLegend)

                myCanvas.Children.Add(HydroChart)

                ' PlotLine is reused here to hold the chart's top coordinate. The title is centred
                ' over the chart width and raised by three quarters of its own height, so only its
                ' lower quarter overlaps the top of the chart.
                PlotLine = myCanvas.Height - HydroChart.Height - MarginB - _gridSpacing * 0.5

                'Hydrograph Title 
                myLabel = New Label
                myLabel.Foreground = Brushes.Black
                myLabel.FontFamily = New FontFamily("Arial Bold")
                myLabel.FontSize = 16
                ' The title combines the return period text with the peak flow formatted by
                ' UnitFormat, not by the value-dependent FormatQ used in the summary.
                myLabel.Content = GetReturnPeriod(RtnPd(HyNo)) & "-Yr, Qp = " & Format(Qpk(HydNo), UnitFormat) & " " & UnitQ
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSize = myLabel.DesiredSize
                Canvas.SetTop(myLabel, PlotLine - LabelSize.Height * 0.75)
                Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing + HydroChart.Width * 0.5 - LabelSize.Width * 0.5)
                myCanvas.Children.Add(myLabel)
                ' Setting LineNum to 0 tells the page count below that the table does not share
                ' the summary page. Every table page then gets a fresh canvas.
                LineNum = 0

                'Page Number
                myLabel = New Label
                myLabel.FontFamily = New FontFamily("Arial Bold")
                myLabel.FontSize = 10
                myLabel.Content = "- " & Format(PageNo, "##0") & " -"
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                LabelSize = myLabel.DesiredSize
                ' Page numbers sit on row 40.5 and are centred at MarginL + 15 units, the middle
                ' of the 30-unit-wide layout.
                Canvas.SetTop(myLabel, MarginT + 40.5 * _gridSpacing - LabelSize.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + (7.5 + 7.5) * _gridSpacing - LabelSize.Width * 0.5)
                myCanvas.Children.Add(myLabel)


                If My.Settings.IsReg = False Then AddWatermark(myCanvas)

                ' A FixedPage has to be wrapped in a PageContent through IAddChild before it can
                ' join the document's page collection. After this, all further drawing goes onto
                ' new canvases.
                Dim PageContent As PageContent = New PageContent()
                CType(PageContent, IAddChild).AddChild(myFixedPage)
                MyReport.Pages.Add(PageContent)

                PageNo += 1

            End If

            If Report.Numeric Then

                ' CInt rounds to the nearest whole number, with halves going to the even
                ' neighbour, so 12.5 becomes 12 and 13.5 becomes 14. Whole values such as 16 or 0
                ' are unchanged. When the table shares page 1, it starts on this row.
                LineNum = CInt(LineNum)
                Dim PageCount As Integer = 0
                Dim NumOfPages As Integer = 1
                Dim EndTime As Integer
                Dim TableName As String
                Dim DataTS As Integer

                'Page 1
                Dim PageHeight As Integer = 36 '14 + 7 + 15
                ' A TimeUnits of 1 lists every time step, with times in minutes. Any other value
                ' labels the times in hours and lists every sixth step, so with 1-minute steps
                ' each row is 0.1 hour apart.
                Select Case TimeUnits
                    Case 1
                        TableName = "(min)"
                        DataTS = 1
                    Case Else
                        TableName = "(hrs)"
                        DataTS = 6
                End Select

                Dim PeakPoint As Integer = 0
                Dim RunOff As Integer = 0

                'Find Peak Index
                PeakPoint = 0
                RunOff = 0
                ' Counts the sampled steps whose flow is above 1% of SIQ, and keeps the first of
                ' them in PeakPoint. For type 3 the table therefore starts where flow first
                ' becomes significant, not at the peak.
                For SharedIndex = 1 To Pts Step DataTS
                    If HydrographFlows(SharedIndex, HydNo) > 0.01 * SIQ Then
                        RunOff = RunOff + 1
                        If PeakPoint = 0 Then PeakPoint = SharedIndex
                    End If
                Next SharedIndex
                ' Types 1 and 2 always start the table at index 0, so their rows begin at time
                ' zero. RunOff is capped at Pts − 2.
                If HydType(HyNo) <= 2 Then PeakPoint = 0
                If RunOff >= Pts - 2 Then RunOff = Pts - 2

                'Determine number of pages
                Dim NumOfHydLines As Integer = 0
                ' When the table shares page 1, that page holds (39 − LineNum) × 5 entries and
                ' each later page holds 180. For example, LineNum 13 and RunOff 300 leave 170
                ' entries after page 1, so the page count is 1 + 0 + 1 = 2. With a chart page
                ' (LineNum 0), 300 entries give 300 / 180 truncated, plus one, which is also 2.
                If LineNum > 0 Then
                    NumOfHydLines = RunOff - ((39 - LineNum) * 5)
                    If NumOfHydLines <= 0 Then NumOfPages = 1 Else NumOfPages = 1 + Fix(NumOfHydLines / (PageHeight * 5)) + 1
                Else
                    NumOfPages = Fix(RunOff / (PageHeight * 5)) + 1
                End If

                ' EndTime is the last index printed. It is the start index plus the counted steps
                ' converted back to raw indices, plus one, capped at Pts − 1. For example,
                ' PeakPoint 100, RunOff 50 and DataTS 6 give 401, and any later slot prints
                ' "...end" instead of a value.
                EndTime = PeakPoint + (RunOff * DataTS) + 1
                If EndTime >= Pts Then EndTime = Pts - 1

                PageCount = 1
                For PageCount = 1 To NumOfPages

                    ' Without a chart, the first table page continues on the summary canvas below
                    ' LineNum, and that page is added to the document only at the end of this
                    ' pass. Every other page, and every page when a chart page was already added,
                    ' gets a fresh FixedPage and canvas, with LineNum reset to 1.
                    If (PageCount > 1 And Not Report.Graphic) Or Report.Graphic Then

                        LineNum = 1 'reset line counter for subsequent pages

                        ' The page size is set again before each new canvas reads its dimensions
                        ' from the paginator.
                        MyReport.DocumentPaginator.PageSize = myPageSize

                        myFixedPage = New FixedPage
                        myFixedPage.Width = myPageSize.Width
                        myFixedPage.Height = myPageSize.Height

                        myCanvas = New Canvas
                        myCanvas.Width = MyReport.DocumentPaginator.PageSize.Width
                        myCanvas.Height = MyReport.DocumentPaginator.PageSize.Height
                        myFixedPage.Children.Add(myCanvas)
                    End If

                    'Create Table 
                    gridLines = New Shapes.Path
                    gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
                    gridLines.StrokeThickness = _gridSpacing
                    sData = ""
                    For SharedIndex = LineNum + 4 To 39 Step 2
                        SpanStartX = MarginL : SpanStartY = MarginT + (SharedIndex + 0.5) * _gridSpacing : SpanEndX = SpanStartX + 30 * _gridSpacing
                        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                        sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
                    Next
                    gridLines.Data = Geometry.Parse(sData)
                    myCanvas.Children.Add(gridLines)

                    'GridLine
                    gridLines = New Shapes.Path
                    gridLines.Stroke = Brushes.Black
                    gridLines.StrokeThickness = 1
                    sData = "" : SpanStartX = MarginL : SpanEndX = SpanStartX + 30 * _gridSpacing
                    ' The frame runs from row LineNum + 1 down to the bottom margin. The two rules
                    ' that follow, at LineNum + 1 and LineNum + 3, enclose the two header rows.
                    SpanStartY = MarginT + (LineNum + 1) * _gridSpacing : SpanEndY = myCanvas.Height - MarginB
                    sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)

                    SpanStartX = MarginL : SpanStartY = MarginT + LineNum * _gridSpacing : SpanStartY = SpanStartY + 1 * _gridSpacing : SpanEndX = SpanStartX + 30 * _gridSpacing : SpanEndY = SpanStartY 'start, finish
                    sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
                    SpanStartY = SpanStartY + 2 * _gridSpacing
                    sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
                    ' Thin rules at k = 1, 3, 5, 7 and 9 fall at 3, 9, 15, 21 and 27 units and
                    ' split each pair into a time cell and a flow cell. The thick rules drawn
                    ' next, at 6, 12, 18 and 24 units, separate five 6-unit column pairs that
                    ' together span 30 units.
                    For SharedIndex = 1 To 3 * 3 Step 2
                        SpanStartX = MarginL + 3 * _gridSpacing * SharedIndex
                        SpanStartY = MarginT + (LineNum + 1) * _gridSpacing
                        SpanEndY = myCanvas.Height - MarginB
                        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    Next

                    gridLines.Data = Geometry.Parse(sData)
                    myCanvas.Children.Add(gridLines)

                    gridLines = New Shapes.Path
                    gridLines.Stroke = Brushes.Black
                    gridLines.StrokeThickness = 2
                    sData = ""
                    For SharedIndex = 2 To 3 * 3 - 1 Step 2
                        SpanStartX = MarginL + 3 * _gridSpacing * SharedIndex
                        SpanStartY = MarginT + (LineNum + 1) * _gridSpacing
                        SpanEndY = myCanvas.Height - MarginB
                        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    Next
                    gridLines.Data = Geometry.Parse(sData)
                    myCanvas.Children.Add(gridLines)

                    'Table Header 
                    myLabel = New Label
                    ' Continuation pages get a bold italic "cont'd" title at LineNum + 0.35. The
                    ' first page gets the plain title at LineNum + 0.5, flush with MarginL after a
                    ' chart page, or indented a quarter unit when it sits under the summary.
                    If PageCount > 1 Then
                        myLabel.FontFamily = New FontFamily("Arial Bold Italic")
                        myLabel.FontSize = 14
                        myLabel.Content = "Hydrograph Discharge Table, cont'd"
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + (LineNum + 0.35) * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL)
                        myCanvas.Children.Add(myLabel)
                    Else
                        myLabel.FontFamily = New FontFamily("Arial Bold")
                        myLabel.FontSize = 14
                        myLabel.Content = "Hydrograph Discharge Table"
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + (LineNum + 0.5) * _gridSpacing - LabelSize.Height * 0.5)
                        If Report.Graphic And PageCount = 1 Then Canvas.SetLeft(myLabel, MarginL) Else Canvas.SetLeft(myLabel, MarginL + 0.25 * _gridSpacing)
                        myCanvas.Children.Add(myLabel)
                    End If

                    'Data Type
                    If (Report.Graphic = True) Or (PageCount > 1) Then
                        myLabel = New Label
                        myLabel.FontFamily = New FontFamily("Arial Bold Italic")
                        myLabel.FontSize = 14
                        myLabel.Content = GetHydName(HydType(HyNo))
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + (LineNum + 0.35) * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + (10 + 10 + 10) * _gridSpacing - LabelSize.Width)
                        myCanvas.Children.Add(myLabel)
                    End If

                    ' k runs 1, 3, 5, 7, 9. The position MarginL + 3k − 1.5 centres "Time" at 1.5,
                    ' 7.5, 13.5, 19.5 and 25.5 units, the middle of each time cell. "Outflow"
                    ' below uses + 1.5, giving 4.5, 10.5 and so on, the middle of each flow cell.
                    SharedIndex = 1
                    Do
                        myLabel = New Label
                        myLabel.FontFamily = New FontFamily("Arial Bold")
                        myLabel.FontSize = 10
                        myLabel.Content = "Time"
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + (LineNum + 1.65) * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL - 1.5 * _gridSpacing + (3 * SharedIndex) * _gridSpacing - LabelSize.Width * 0.5)
                        myCanvas.Children.Add(myLabel)
                        SharedIndex = SharedIndex + 2 'next column
                    Loop Until SharedIndex > ((3 * 3) + 1) ' end column

                    SharedIndex = 1
                    Do
                        myLabel = New Label
                        myLabel.FontFamily = New FontFamily("Arial Bold")
                        myLabel.FontSize = 10
                        myLabel.Content = "Outflow"
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + (LineNum + 1.65) * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 1.5 * _gridSpacing + (3 * SharedIndex) * _gridSpacing - LabelSize.Width * 0.5)
                        myCanvas.Children.Add(myLabel)
                        SharedIndex = SharedIndex + 2 'next column
                    Loop Until SharedIndex > ((3 * 3) + 1) ' end column

                    ' The second header row, at LineNum + 2.25, gives the time unit chosen above
                    ' under each time cell and the flow unit under each flow cell.
                    SharedIndex = 1
                    Do
                        myLabel = New Label
                        myLabel.FontFamily = New FontFamily("Arial Bold")
                        myLabel.FontSize = 10
                        myLabel.Content = TableName
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + (LineNum + 2.25) * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL - 1.5 * _gridSpacing + (3 * SharedIndex) * _gridSpacing - LabelSize.Width * 0.5)
                        myCanvas.Children.Add(myLabel)
                        SharedIndex = SharedIndex + 2
                    Loop Until SharedIndex > ((3 * 3) + 1)

                    SharedIndex = 1
                    Do
                        myLabel = New Label
                        myLabel.FontFamily = New FontFamily("Arial Bold")
                        myLabel.FontSize = 10
                        myLabel.Content = "(" & UnitQ & ")"
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + (LineNum + 2.25) * _gridSpacing - LabelSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 1.5 * _gridSpacing + (3 * SharedIndex) * _gridSpacing - LabelSize.Width * 0.5)
                        myCanvas.Children.Add(myLabel)
                        SharedIndex = SharedIndex + 2
                    Loop Until SharedIndex > ((3 * 3) + 1)

                    ' PeakLine is reset to −1 on every page, a value no index can match. Starting
                    ' SharedIndex one step before PeakPoint lets the first increment land exactly
                    ' on it.
                    Dim PeakLine As Single = -1
                    SharedIndex = PeakPoint - DataTS
                    Dim Col As Integer = 1
                    ' The table fills column-major: one column pair runs down from row LineNum + 3
                    ' to row 39, then Col moves two steps right to the next pair, for up to five
                    ' pairs.
                    Do
                        For I As Integer = LineNum + 3 To 39
                            'Time
                            SharedIndex = SharedIndex + DataTS
                            ' A row is bold when its time, index × Dur, equals Tpk exactly; if no
                            ' sampled step matches, no row is bold. PeakLine is the first case
                            ' tested, so the peak row keeps the bold font even when other cases
                            ' also apply.
                            If (SharedIndex * Dur) = Tpk(HydNo) Then PeakLine = SharedIndex

                            myLabel = New Label
                            Select Case SharedIndex
                                Case PeakLine : myLabel.FontFamily = New FontFamily("Arial Bold")
                                Case Is > EndTime : myLabel.FontFamily = New FontFamily("Arial Italic")
                                Case Else : myLabel.FontFamily = New FontFamily("Arial")
                            End Select
                            myLabel.FontSize = 10
                            Select Case TimeUnits
                                ' Only TimeUnits 1 and 60 are formatted. For example, Dur 1 and
                                ' index 90 print as 90 in minutes, or as 1.50 in hours.
                                Case 1 : myLabel.Content = Format(CInt(Dur * SharedIndex) / TimeUnits, "0")
                                Case 60 : myLabel.Content = Format(CInt(Dur * SharedIndex) / TimeUnits, "0.00")
                            End Select
                            ' The first slot past EndTime prints "...end" in italics in both of
                            ' its cells. The For and Do loops then exit, so only one such row
                            ' closes the table.
                            If SharedIndex > EndTime Then myLabel.Content = "...end"
                            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            LabelSize = myLabel.DesiredSize
                            Canvas.SetTop(myLabel, MarginT + (I + 0.5) * _gridSpacing - LabelSize.Height * 0.5)
                            Canvas.SetLeft(myLabel, MarginL - 1.5 * _gridSpacing + (3 * Col) * _gridSpacing - LabelSize.Width * 0.5)
                            myCanvas.Children.Add(myLabel)

                            'Hydrograph
                            myLabel = New Label
                            Select Case SharedIndex
                                Case PeakLine : myLabel.FontFamily = New FontFamily("Arial Bold")
                                Case Is > EndTime : myLabel.FontFamily = New FontFamily("Arial Italic")
                                Case Else : myLabel.FontFamily = New FontFamily("Arial")
                            End Select
                            myLabel.FontSize = 10
                            ' Each flow picks its own format string from FormatQ, so small and
                            ' large flows in the same column can show different numbers of
                            ' decimals.
                            myLabel.Content = Format(HydrographFlows(SharedIndex, HydNo), FormatQ(HydrographFlows(SharedIndex, HydNo)))
                            If SharedIndex > EndTime Then myLabel.Content = "...end"
                            myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            LabelSize = myLabel.DesiredSize
                            Canvas.SetTop(myLabel, MarginT + (I + 0.5) * _gridSpacing - LabelSize.Height * 0.5)
                            Canvas.SetLeft(myLabel, MarginL + 1.5 * _gridSpacing + (3 * Col) * _gridSpacing - LabelSize.Width * 0.5)
                            myCanvas.Children.Add(myLabel)

                            If SharedIndex > EndTime Then Exit For
                        Next

                        If SharedIndex > EndTime Then Exit Do
                        Col = Col + 2
                    Loop Until Col > ((3 * 3) + 1)
                    ' Sets the starting point for the next page. That page begins with SharedIndex
                    ' = PeakPoint − DataTS, which is the last index printed, and its first
                    ' increment moves one step past it, so no step is repeated or skipped between
                    ' pages.
                    PeakPoint = SharedIndex + DataTS

                    'Page Number
                    myLabel = New Label
                    myLabel.FontFamily = New FontFamily("Arial Bold")
                    myLabel.FontSize = 10
                    myLabel.Content = "- " & Format(PageNo, "##0") & " -"
                    myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    LabelSize = myLabel.DesiredSize
                    ' The table page number uses the same row and centring as the chart page, and
                    ' PageNo carries on from it.
                    Canvas.SetTop(myLabel, MarginT + 40.5 * _gridSpacing - LabelSize.Height * 0.5)
                    Canvas.SetLeft(myLabel, MarginL + (7.5 + 7.5) * _gridSpacing - LabelSize.Width * 0.5)
                    myCanvas.Children.Add(myLabel)

                    If My.Settings.IsReg = False Then AddWatermark(myCanvas)

                    ' Each table page, including a first page shared with the summary, is added
                    ' only after its last cell and the watermark have been drawn.
                    Dim myPageContent As PageContent = New PageContent()
                    CType(myPageContent, IAddChild).AddChild(myFixedPage)
                    MyReport.Pages.Add(myPageContent)

                    PageNo += 1
                Next
            End If

        Catch ex As Exception
            ' Any exception raised while building is shown only as a message box. The method
            ' returns normally, with whatever pages were added before the failure.
            MsgBox(ex.Message)
        Finally

        End Try
    End Sub

End Class
