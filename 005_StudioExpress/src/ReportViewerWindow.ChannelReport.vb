' Builds one fixed-size report page for the channel at index ChNo and appends it to MyReport.
' BuildChannelReport places every item on a single Canvas at absolute coordinates derived from
' MarginT, MarginL, MarginR and _gridSpacing, and tracks vertical position in grid rows through
' the local Y. The page runs top to bottom: header labels and a rule, a framed box, two columns of
' input parameters, an optional calculation-sample table, then the current channel picture.
' Drawing state such as gridLines, sData, the Span coordinates and SharedIndex is not declared in
' the method, so each block resets whatever it uses before drawing.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports System.Windows.Documents
Imports System.Globalization

Partial Public Class ReportViewerWindow
    Inherits Window


    ''' <summary>
    ''' Reads the per-channel arrays at index ChNo together with the unit and format strings. It
    ''' returns nothing; when it succeeds, exactly one page is added to MyReport and PageNo grows by
    ''' one.
    ''' </summary>
    Public Sub BuildChannelReport()

        Dim FixedPg As FixedPage
        Dim Canvas As Canvas
        Dim sNote As String
        Dim Label As Label

        Dim PgSize As Size

        ' Every step sits inside the Try, so any exception skips the Pages.Add and PageNo steps at
        ' the end and the partly built page is dropped.
        Try

            ' WPF measures in units of 1/96 inch, so a page of 8.5 by 11 inches becomes 816 by
            ' 1056 units.
            PgSize = New Size(8.5 * 96, 11 * 96)
            ' The paginator size is set on every call, and the canvas below reads its width and
            ' height back from here, so all page sizes stay in step.
            MyReport.DocumentPaginator.PageSize = PgSize

            ' The FixedPage gets the same size as the paginator so that page and canvas line up.
            FixedPg = New FixedPage()
            FixedPg.Width = PgSize.Width
            FixedPg.Height = PgSize.Height

            'add the page background
            Canvas = New Canvas
            ' The canvas covers the whole page; every later item is positioned in its coordinates.
            Canvas.Width = MyReport.DocumentPaginator.PageSize.Width
            Canvas.Height = MyReport.DocumentPaginator.PageSize.Height
            FixedPg.Children.Add(Canvas)

            sNote = ""
            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Label.FontSize = 24
            Label.Content = "Channel Report"
            ' Left-side labels sit a quarter grid left of MarginL, and right-aligned labels end a
            ' quarter grid past MarginR, which mirrors the same offset on both sides.
            Canvas.SetTop(Label, MarginT)
            Canvas.SetLeft(Label, MarginL - 0.25 * _gridSpacing)
            Canvas.Children.Add(Label)

            Label = New Label
            Label.FontSize = 10
            ' The filename is shown when one is set; otherwise the project title is used.
            If MainMod.STXFilename <> "" Then
                Label.Content = "Project filename: " + STXFilename
            Else
                Label.Content = " Project Name: " + ProjTitle
            End If
            ' Measuring against unlimited space gives the label's natural size before any layout
            ' pass, which the right-alignment below needs.
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim sz As Size = Label.DesiredSize
            Canvas.SetTop(Label, MarginT)
            ' The left edge is the canvas width, less MarginR, less the measured width, plus a
            ' quarter grid, so the text ends at the right margin.
            Canvas.SetLeft(Label, Canvas.Width - MarginR - sz.Width + 0.25 * _gridSpacing)
            Canvas.Children.Add(Label)

            Label = New Label
            Label.FontSize = 10
            Label.Content = "Studio Express by Contoso Software " + AppVersion
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            ' Vertical positions count grid rows down from MarginT. Subtracting half the measured
            ' height centers the text on the row line, here row 2, just under the rule drawn at
            ' row 1.5.
            Canvas.SetTop(Label, MarginT + 2 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL - 0.25 * _gridSpacing)
            Canvas.Children.Add(Label)

            Label = New Label
            Label.FontSize = 10
            ' DateString returns the current system date as text.
            Label.Content = DateString
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + 2 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, Canvas.Width - MarginR - sz.Width + 0.25 * _gridSpacing)
            Canvas.Children.Add(Label)

            ' A single horizontal rule, 30 grid units wide, at row 1.5 separates the header from
            ' the channel title.
            gridLines = New Path()
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            SpanStartX = MarginL : SpanStartY = MarginT + 1.5 * _gridSpacing
            SpanEndX = SpanStartX + 30 * _gridSpacing : SpanEndY = SpanStartY
            ' The path markup is built with InvariantCulture so the decimal point is always '.'. A
            ' locale that writes decimal commas would otherwise produce text such as "M 48,5,120"
            ' that Geometry.Parse cannot read.
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            Canvas.Children.Add(gridLines)

            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Label.FontSize = 18
            ' The channel ID is top-aligned at row 3 rather than centered on the row line.
            Label.Content = ChId(ChNo)
            Canvas.SetTop(Label, MarginT + 3 * _gridSpacing)
            Canvas.SetLeft(Label, MarginL - 0.25 * _gridSpacing)
            Canvas.Children.Add(Label)

            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Label.FontSize = 18
            Label.Content = "Channel " & ChNo.ToString
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + 3 * _gridSpacing)
            ' This label is right-aligned without the quarter-grid shift that the header labels
            ' use.
            Canvas.SetLeft(Label, Canvas.Width - MarginR - sz.Width)
            Canvas.Children.Add(Label)

            gridLines = New Path()
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            ' The frame spans rows 4.5 to 40 and is 30 grid units wide. It is drawn as one
            ' outline: move to the top-left corner, then H, V, H, V back to the start. Everything
            ' placed later must fit inside these rows.
            SpanStartX = MarginL : SpanStartY = MarginT + 4.5 * _gridSpacing
            SpanEndX = SpanStartX + 30 * _gridSpacing : SpanEndY = MarginT + 40 * _gridSpacing
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            sData &= " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            sData &= " H " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture)
            sData &= " V " & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            Canvas.Children.Add(gridLines)

            'first column parameters
            Dim Y As Single = 4.5
            ' Y starts at the frame top, 4.5, and each increment moves down one row, so the first
            ' parameter is centered on row 5.5.
            Y += 1
            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Label.FontSize = 14
            ' Type codes 1 to 9 map to section shapes. Any other value leaves the label empty, but
            ' it is still placed and the row is still used.
            Select Case ChType(ChNo)
                Case 1
                    Label.Content = "RECTANGULAR"
                Case 2
                    Label.Content = "TRAPEZOIDAL"
                Case 3
                    Label.Content = "TRIANGULAR"
                Case 4
                    Label.Content = "USER-DEFINED"
                Case 5
                    Label.Content = "PARABOLIC"
                Case 6
                    Label.Content = "CIRCULAR PIPE"
                Case 7
                    Label.Content = "RECTANGULAR PIPE"
                Case 8
                    Label.Content = "ELLIPTICAL PIPE"
                Case 9
                    Label.Content = "ARCH PIPE"
            End Select
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 0.25 * _gridSpacing)
            Canvas.Children.Add(Label)

            ' aUnit and aFormat hold the unit and format of the row chosen last. The depth row
            ' sets them again, and the table's Depth and Crit Depth columns reuse them, so the
            ' order of these blocks matters.
            Dim aUnit As String = UnitFeet, aFormat As String = UnitFormat
            ' Types 4 and 6 have no width row, so their depth row moves up by one row.
            If ChType(ChNo) <> 4 And ChType(ChNo) <> 6 Then
                Y += 1
                Label = New Label
                Label.Foreground = Brushes.Black
                Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                Label.FontSize = 14
                Select Case ChType(ChNo)
                    Case 1, 2, 3, 4
                        Label.Content = "Bottom Width"
                        aUnit = UnitFeet
                        aFormat = UnitFormat
                    Case 5
                        Label.Content = "Top Width"
                        aUnit = UnitFeet
                        aFormat = UnitFormat
                    ' Pipe spans are shown in inch units with InchmmFormat, while open-channel
                    ' widths use feet and UnitFormat.
                    Case 7, 8, 9
                        Label.Content = "Span"
                        aUnit = UnitIn
                        aFormat = InchmmFormat
                End Select
                Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = Label.DesiredSize
                Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
                Canvas.SetLeft(Label, MarginL + 0.25 * _gridSpacing)
                Canvas.Children.Add(Label)

                Label = New Label
                Label.Foreground = Brushes.Black
                Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                Label.FontSize = 14
                ' All width captions read their value from ChBWidth and format it with the unit
                ' chosen just above.
                Label.Content = "= " & Format(ChBWidth(ChNo), aFormat) + " " + aUnit
                Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = Label.DesiredSize
                Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
                Canvas.SetLeft(Label, MarginL + 6 * _gridSpacing)
                Canvas.Children.Add(Label)

                ' Only types 2 and 3 get the two side-slope rows. The slopes are ratios, so they
                ' print with UnitFormat and no unit.
                If ChType(ChNo) = 2 Or ChType(ChNo) = 3 Then
                    Y += 1
                    Label = New Label
                    Label.Foreground = Brushes.Black
                    Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    Label.FontSize = 14
                    Label.Content = "Side Slope Left, z:1"
                    Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = Label.DesiredSize
                    Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
                    Canvas.SetLeft(Label, MarginL + 0.25 * _gridSpacing)
                    Canvas.Children.Add(Label)

                    Label = New Label
                    Label.Foreground = Brushes.Black
                    Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    Label.FontSize = 14
                    Label.Content = "= " & Format(SideSlopeL(ChNo), UnitFormat)
                    Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = Label.DesiredSize
                    Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
                    Canvas.SetLeft(Label, MarginL + 6 * _gridSpacing)
                    Canvas.Children.Add(Label)

                    Y += 1
                    Label = New Label
                    Label.Foreground = Brushes.Black
                    Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    Label.FontSize = 14
                    Label.Content = "Side Slope Right, z:1"
                    Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = Label.DesiredSize
                    Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
                    Canvas.SetLeft(Label, MarginL + 0.25 * _gridSpacing)
                    Canvas.Children.Add(Label)

                    Label = New Label
                    Label.Foreground = Brushes.Black
                    Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    Label.FontSize = 14
                    Label.Content = "= " & Format(SideSlopeR(ChNo), UnitFormat)
                    Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = Label.DesiredSize
                    Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
                    Canvas.SetLeft(Label, MarginL + 6 * _gridSpacing)
                    Canvas.Children.Add(Label)

                End If

            End If

            ' This row sets aUnit and aFormat to the depth unit: feet for types 1 to 5, and inches
            ' for the Diameter of type 6 and the Rise of types 7 to 9.
            Y += 1
            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Label.FontSize = 14
            Select Case ChType(ChNo)
                Case 1, 2, 3, 4, 5
                    Label.Content = "Total Depth"
                    aUnit = UnitFeet
                    aFormat = UnitFormat
                Case 6
                    Label.Content = "Diameter"
                    aUnit = UnitIn
                    aFormat = InchmmFormat
                Case 7, 8, 9
                    Label.Content = "Rise"
                    aUnit = UnitIn
                    aFormat = InchmmFormat
            End Select
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 0.25 * _gridSpacing)
            Canvas.Children.Add(Label)

            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Label.FontSize = 14
            Label.Content = "= " & Format(ChDepthDia(ChNo), aFormat) + " " + aUnit
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 6 * _gridSpacing)
            Canvas.Children.Add(Label)

            Y += 1
            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Label.FontSize = 14
            Label.Content = "Invert Elevation"
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 0.25 * _gridSpacing)
            Canvas.Children.Add(Label)

            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Label.FontSize = 14
            ' The invert elevation always uses feet and UnitFormat, whatever the section type.
            Label.Content = "= " & Format(ChInvEl(ChNo), UnitFormat) + " " + UnitFeet
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 6 * _gridSpacing)
            Canvas.Children.Add(Label)

            Y += 1
            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Label.FontSize = 14
            ' Codes up to 5 are open channels and higher codes are pipes, the same split used for
            ' LenFactor further down.
            If ChType(ChNo) <= 5 Then
                Label.Content = "Channel Slope"
            Else
                Label.Content = "Pipe Slope"
            End If
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 0.25 * _gridSpacing)
            Canvas.Children.Add(Label)

            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Label.FontSize = 14
            ' The slope prints with three decimals and a percent sign; for example, 0.5 becomes "=
            ' 0.500 %".
            Label.Content = "= " & Format(ChSlinv(ChNo), "0.000") + " %"
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 6 * _gridSpacing)
            Canvas.Children.Add(Label)

            Y += 1
            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Label.FontSize = 14
            Label.Content = "Manning's n"
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 0.25 * _gridSpacing)
            Canvas.Children.Add(Label)

            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Label.FontSize = 14
            ' A number is shown only when ChNvc is positive and the type is not 4. Type 4, or a
            ' zero or negative n, prints "Composite". VB's And evaluates both sides, which does no
            ' harm here because both sides are plain reads.
            If ChNvc(ChNo) > 0 And ChType(ChNo) <> 4 Then
                Label.Content = "= " & Format(ChNvc(ChNo), "0.000")
            Else
                Label.Content = "= Composite"
            End If
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 6 * _gridSpacing)
            Canvas.Children.Add(Label)

            'second column parameters
            Y = 4.5
            ' The second column restarts at 4.5 so its rows line up with the first column. Its
            ' captions sit at 18 grid and its values at 24.
            Y += 1
            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            Label.FontSize = 14
            Label.Content = "DISCHARGE"
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 18 * _gridSpacing)
            Canvas.Children.Add(Label)

            Y += 1
            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Label.FontSize = 14
            Label.Content = "Method"
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 18 * _gridSpacing)
            Canvas.Children.Add(Label)

            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Label.FontSize = 14
            ' Method codes 0 to 3 select the caption. Any other code leaves the value label empty.
            Select Case ChMethod(ChNo)
                Case 0
                    Label.Content = "= Q vs Depth"
                Case 1
                    Label.Content = "= Known Q"
                Case 2
                    Label.Content = "= Known Depth"
                Case 3
                    Label.Content = "= User-defined"
            End Select
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 24 * _gridSpacing)
            Canvas.Children.Add(Label)

            Y += 1
            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Label.FontSize = 14
            ' Method 0 uses three rows (Q Min, Q Max, Increments), methods 1 and 2 use one, and
            ' method 3 none. The blank labels still take up their rows, so Y advances the same way
            ' for every method.
            Select Case ChMethod(ChNo)
                Case 0
                    Label.Content = "Q Min"
                Case 1
                    Label.Content = "Known Q"
                Case 2
                    Label.Content = "known Depth"
                Case 3
                    Label.Content = ""
            End Select
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 18 * _gridSpacing)
            Canvas.Children.Add(Label)

            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Label.FontSize = 14
            Select Case ChMethod(ChNo)
                Case 0
                    Label.Content = "= " + Format(ChQMin(ChNo), UnitFormat) + " " + UnitQ
                Case 1
                    ' For the Known Q method, the value shown is read from ChQMax.
                    Label.Content = "= " + Format(ChQMax(ChNo), UnitFormat) + " " + UnitQ
                Case 2
                    Label.Content = "= " + Format(ChKnownD(ChNo), UnitFormat) + " " + UnitFeet
                Case 3
                    Label.Content = ""
            End Select
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 24 * _gridSpacing)
            Canvas.Children.Add(Label)

            Y += 1
            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Label.FontSize = 14
            Select Case ChMethod(ChNo)
                Case 0
                    Label.Content = "Q Max"
                Case 1
                    Label.Content = ""
                Case 2
                    Label.Content = ""
                Case 3
                    Label.Content = ""
            End Select
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 18 * _gridSpacing)
            Canvas.Children.Add(Label)

            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Label.FontSize = 14
            Select Case ChMethod(ChNo)
                Case 0
                    Label.Content = "= " + Format(ChQMax(ChNo), UnitFormat) + " " + UnitQ
                Case 1
                    Label.Content = ""
                Case 2
                    Label.Content = ""
                Case 3
                    Label.Content = ""
            End Select
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 24 * _gridSpacing)
            Canvas.Children.Add(Label)

            Y += 1
            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Label.FontSize = 14
            Select Case ChMethod(ChNo)
                Case 0
                    Label.Content = "Increments"
                Case 1
                    Label.Content = ""
                Case 2
                    Label.Content = ""
                Case 3
                    Label.Content = ""
            End Select
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 18 * _gridSpacing)
            Canvas.Children.Add(Label)

            Label = New Label
            Label.Foreground = Brushes.Black
            Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Label.FontSize = 14
            Select Case ChMethod(ChNo)
                Case 0
                    ' The increment count prints as a whole number with format "0".
                    Label.Content = "= " + Format(ChQIncr(ChNo), "0")
                Case 1
                    Label.Content = ""
                Case 2
                    Label.Content = ""
                Case 3
                    Label.Content = ""
            End Select
            Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = Label.DesiredSize
            Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(Label, MarginL + 24 * _gridSpacing)
            Canvas.Children.Add(Label)

            ' Y jumps to 15 however many rows either column used. The longest first column, for
            ' types 2 and 3, ends at row 12.5 and the second column ends at 9.5, so both stay
            ' above this rule.
            Y = 15
            gridLines = New Path()
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            SpanStartX = MarginL : SpanStartY = MarginT + 4.5 * _gridSpacing
            SpanEndX = SpanStartX + 30 * _gridSpacing
            SpanStartY = MarginT + Y * _gridSpacing
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            Canvas.Children.Add(gridLines)

            ' The calculation table is drawn only when ChCurrentCalc is set for the channel.
            ' Without it, the image starts at row 16.
            If ChCurrentCalc(ChNo) = True Then
                Y += 1
                Label = New Label
                Label.Foreground = Brushes.Black
                Label.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                Label.FontSize = 14
                Label.Content = "CALCULATION SAMPLE"
                ' For the user-defined method, the heading gets the ID of each user entry whose Q
                ' exactly equals the first computed flow ChQ(ChNo, 0). Several matches append
                ' several IDs, and no match leaves the plain heading.
                If ChMethod(ChNo) = 3 Then
                    ' SharedIndex is not a local, so this loop and the ones below leave it changed
                    ' after the method returns.
                    For SharedIndex = 1 To MaxUserQs
                        If ChUserQs(SharedIndex, ChNo) = ChQ(ChNo, 0) Then Label.Content = Label.Content & " " & ChUserQsID(SharedIndex, ChNo)
                    Next
                End If
                Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = Label.DesiredSize
                Canvas.SetTop(Label, MarginT + Y * _gridSpacing - sz.Height * 0.5)
                Canvas.SetLeft(Label, MarginL + 0.25 * _gridSpacing)
                Canvas.Children.Add(Label)

                gridLines = New Path()
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                SpanStartX = MarginL : SpanStartY = MarginT + 4.5 * _gridSpacing
                SpanEndX = SpanStartX + 30 * _gridSpacing
                ' Four horizontal lines at rows 17 to 20 bound the three table rows for headers,
                ' units and values, which leaves Y at 20.
                For SharedIndex = 1 To 4
                    Y += 1 : SpanStartY = MarginT + Y * _gridSpacing
                    sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    sData &= " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
                Next
                ' Ten dividers at multiples of 2.7 grid (2.7, 5.4, up to 27.0) run from row 17 to
                ' 20 and split the 30-unit width into eleven columns; the last one is 3 units
                ' wide.
                For SharedIndex = 1 To 10
                    SpanStartX = MarginL + SharedIndex * 2.7 * _gridSpacing : SpanStartY = MarginT + (Y - 3) * _gridSpacing : SpanEndX = SpanStartX : SpanEndY = SpanStartY + 3 * _gridSpacing
                    sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    sData &= " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                Next
                gridLines.Data = Geometry.Parse(sData)
                Canvas.Children.Add(gridLines)

                Dim SkipCount As Integer = 0
                ' Types 8 and 9 drop the final Top Width column by ending each loop one index
                ' early; its divider at 27 is still drawn.
                If ChType(ChNo) > 7 Then SkipCount = 1
                ' Y returns to row 17 so the headers, units and values each fill one cell row
                ' below a line.
                Y -= 3
                ' Column centers start at half of 2.7 and step by 2.7; 28.5 is the middle of the
                ' last column, from 27 to 30. Xpos, sLabel, sUnits and sValue must keep the same
                ' eleven-entry order.
                Dim Xpos As Single() = {1.35, 4.05, 6.75, 9.45, 12.15, 14.85, 17.55, 20.25, 22.95, 25.65, 28.5}
                Dim sLabel As String()
                sLabel = {"Flow", "Depth", "Area", "Velocity", "WP", "n-value", "Crit Depth", "HGL", "EGL", "Max Shear", "Top Width"}
                For SharedIndex = 0 To UBound(Xpos) - SkipCount
                    Label = New Label
                    Label.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    Label.FontSize = 12
                    Label.Content = sLabel(SharedIndex)
                    Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = Label.DesiredSize
                    ' Table text is top-aligned at the row line, so it sits inside the cell below
                    ' that line.
                    Canvas.SetTop(Label, MarginT + Y * _gridSpacing)
                    ' Subtracting half the measured width centers each entry on its column.
                    Canvas.SetLeft(Label, MarginL + Xpos(SharedIndex) * _gridSpacing - sz.Width * 0.5)
                    Canvas.Children.Add(Label)
                Next

                Dim sComposite As String
                ' The n-value unit cell reads "Composite" for type 4 and is blank for all other
                ' types.
                If ChType(ChNo) = 4 Then
                    sComposite = "Composite"
                Else
                    sComposite = ""
                End If
                Y += 1
                ' The Depth and Crit Depth units come from aUnit, which the depth row left set, so
                ' they agree with the LenFactor scaling below.
                Dim sUnits As String() = {"(" + UnitQ + ")", "(" + aUnit + ")", "(" + UnitArea + ")", "(" + UnitVel + ")", "(" + UnitFeet + ")", sComposite, "(" + aUnit + ")", "(" + UnitFeet + ")", "(" + UnitFeet + ")", "(" + UnitPressure + ")", "(" + UnitFeet + ")"}
                For SharedIndex = 0 To UBound(Xpos) - SkipCount
                    Label = New Label
                    Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    Label.FontSize = 12
                    Label.Content = sUnits(SharedIndex)
                    Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = Label.DesiredSize
                    Canvas.SetTop(Label, MarginT + Y * _gridSpacing)
                    Canvas.SetLeft(Label, MarginL + Xpos(SharedIndex) * _gridSpacing - sz.Width * 0.5)
                    Canvas.Children.Add(Label)
                Next

                Dim NV As Single
                Y += 1
                ' Type 4 shows the first entry of ChCNV for the channel instead of ChNvc.
                If ChType(ChNo) = 4 Then
                    NV = ChCNV(ChNo, 0)
                Else
                    NV = ChNvc(ChNo)
                End If
                Dim LenFactor As Single = 1
                ' For pipe types, depth and critical depth are multiplied by InchesPerFt to match
                ' the inch unit in aUnit; no other column is scaled. For example, if InchesPerFt
                ' holds 12, a depth of 1.5 prints as 18.
                If ChType(ChNo) > 5 Then LenFactor = InchesPerFt
                ' Every value comes from index 0 of the result arrays. HGL is depth plus invert
                ' and EGL is ChEGL plus invert, both unscaled and in feet; for example, depth 2.0
                ' with invert 100.0 gives an HGL of 102.0.
                Dim sValue As String() = {Format(ChQ(ChNo, 0), UnitFormat), Format(ChDepth(ChNo, 0) * LenFactor, aFormat), Format(ChArea(ChNo, 0), UnitFormat), Format(ChVel(ChNo, 0), UnitFormat), Format(ChWp(ChNo, 0), UnitFormat), Format(NV, "0.000"), Format(ChYc(ChNo, 0) * LenFactor, aFormat), Format(ChDepth(ChNo, 0) + ChInvEl(ChNo), UnitFormat), Format(ChEGL(ChNo, 0) + ChInvEl(ChNo), UnitFormat), Format(Shear(ChNo, 0), UnitFormat), Format(ChTopWid(ChNo, 0), UnitFormat)}
                For SharedIndex = 0 To UBound(Xpos) - SkipCount
                    Label = New Label
                    Label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    Label.FontSize = 12
                    Label.Content = sValue(SharedIndex)
                    Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = Label.DesiredSize
                    Canvas.SetTop(Label, MarginT + Y * _gridSpacing)
                    Canvas.SetLeft(Label, MarginL + Xpos(SharedIndex) * _gridSpacing - sz.Width * 0.5)

                    Canvas.Children.Add(Label)
                Next

                'add the note
                If sNote <> "" Then
                    ' The note takes a row of its own in 8-point italic and is pushed down by 15%
                    ' of its height.
                    Y += 1
                    Label = New Label
                    Label.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                    Label.FontSize = 8
                    Label.Content = "Notes:" + sNote
                    Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = Label.DesiredSize
                    Canvas.SetTop(Label, MarginT + Y * _gridSpacing + sz.Height * 0.15)
                    Canvas.SetLeft(Label, MarginL + 0.25 * _gridSpacing)
                    Canvas.Children.Add(Label)
                End If

                ' After the values row, Y moves from 19 to 20 and a closing rule is drawn there.
                Y += 1
                gridLines = New Path()
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                SpanStartX = MarginL : SpanStartY = MarginT + Y * _gridSpacing
                SpanEndX = SpanStartX + 30 * _gridSpacing
                SpanStartY = MarginT + Y * _gridSpacing
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                Canvas.Children.Add(gridLines)
            End If
            ' The image starts one row further down: row 21 after the table, or row 16 without it.
            Y += 1

            Dim Img As New System.Windows.Controls.Image

            ' The space left for the image runs from its top row to the frame bottom at row 40.
            SpanStartY = MarginT + Y * _gridSpacing : SpanEndY = MarginT + 40 * _gridSpacing
            ' Uniform stretch keeps the picture's aspect ratio inside a box of 29.5 by 15 grid
            ' units.
            Img.Stretch = System.Windows.Media.Stretch.Uniform
            Img.Width = 29.5 * _gridSpacing
            Img.Height = 15 * _gridSpacing
            ' When fewer than 15 grid units plus 4 remain above the frame bottom, the height
            ' shrinks so the image ends 4 units inside the frame.
            If Img.Height > SpanEndY - SpanStartY - 4 Then Img.Height = SpanEndY - SpanStartY - 4
            ' The page image takes whatever ChannelImage.Source holds at the moment of the call.
            Img.Source = ChannelImage.Source
            Canvas.SetTop(Img, MarginT + Y * _gridSpacing)
            Canvas.SetLeft(Img, MarginL + 0.2 * _gridSpacing)
            Canvas.Children.Add(Img)

            ' The watermark is added last, so it draws over everything added to the canvas before
            ' it.
            If My.Settings.IsReg = False Then AddWatermark(Canvas)

            'add the page to the document
            Dim PgContent As New PageContent()
            ' PageContent takes its FixedPage through IAddChild, and that wrapper is what the
            ' document's Pages collection holds.
            CType(PgContent, System.Windows.Markup.IAddChild).AddChild(FixedPg)
            MyReport.Pages.Add(PgContent)
            ' PageNo only grows once the page is actually added.
            PageNo += 1

        Catch ex As Exception
            ' The exception is not rethrown; the caller sees nothing beyond the message box, and
            ' PageNo stays unchanged.
            MsgBox(ex.Message)
        Finally
        End Try
    End Sub

End Class
