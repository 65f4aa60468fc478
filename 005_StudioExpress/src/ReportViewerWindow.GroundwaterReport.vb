' Builds one fixed-layout letter-size page of a groundwater recovery report for the record
' selected by GwNo, and appends it to MyReport. Every element is placed on a Canvas at absolute
' coordinates. Positions are multiples of _gridSpacing measured from the margin fields, and a row
' counter L advances as each section is drawn. The page lists the pond and groundwater inputs in
' two columns. When GwCurrentCalc is set for the record, it then adds the worked unsaturated and
' saturated formulas and a results table, and it ends with the groundwater image. Rules are
' written as path-markup strings in the shared fields sData and gridLines and parsed into
' geometry. The finished page is wrapped in PageContent, added to the document and counted in
' PageNo, and any exception is reported in a message box instead of being raised.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports C1.WPF
Imports System.Windows.Markup
Imports System.Globalization

Partial Public Class ReportViewerWindow
    Inherits Window

    ''' <summary>
    ''' Every value is read from the Gw* collections at index GwNo, so GwNo must point at the record
    ''' to print before this is called. Analysis results such as GwVolUnSat, GwVolSat, GwTimeUnsat,
    ''' GwTimeSat, GwTimeTotal, GwFx and GwFy are printed as stored and are not recomputed here, so
    ''' they must already be filled in. Only Idi, Ab, Hc, HtSat, Fy and D are derived locally, and
    ''' those only for display.
    ''' </summary>
    Public Sub BuildGwReport()

        ' All drawing sits inside one Try. A failure anywhere jumps to the Catch before the page
        ' is added to MyReport, so a partly built page is dropped rather than appended.
        Try
            ' 816 x 1056 device-independent units at 96 per inch is 8.5 x 11 inches. The same size
            ' goes on the paginator and on the FixedPage, and the Canvas below reads its size back
            ' from the paginator.
            Dim PageSize As New Size(816, 1056)

            MyReport.DocumentPaginator.PageSize = PageSize

            Dim pageFixed As New FixedPage
            pageFixed.Width = PageSize.Width
            pageFixed.Height = PageSize.Height

            ' One Canvas fills the FixedPage, so every child is positioned with Canvas.SetTop and
            ' SetLeft relative to the page's top-left corner.
            Dim page As New Canvas
            page.Width = MyReport.DocumentPaginator.PageSize.Width
            page.Height = MyReport.DocumentPaginator.PageSize.Height
            pageFixed.Children.Add(page)

            ' Holds the footnote text for the results table. It is set only when Fx is marked as
            ' interpolated, and the Notes label is drawn only if it is non-empty.
            Dim txt As String = ""

            Dim Lbl As New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 24
            Lbl.Content = "Groundwater Report"
            ' The title sits on the top margin, shifted left by a quarter grid. The same -0.25
            ' offset is used for the other left-aligned header texts.
            Canvas.SetTop(Lbl, MarginT)
            Canvas.SetLeft(Lbl, MarginL - 0.25 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.FontSize = 10
            If STXFilename <> "" Then
                Lbl.Content = "Project filename: " & STXFilename
            Else
                Lbl.Content = " Project Name: " & ProjTitle
            End If
            ' Measuring with an unbounded size fills DesiredSize with the label's natural width
            ' and height before it is laid out. The right-alignment below subtracts that width.
            ' Without Measure, DesiredSize stays zero and the text would start at the right margin
            ' and run past it.
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim lblSize As Size = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT)
            ' Right-aligns the label: left edge = page width - right margin - label width, plus a
            ' quarter grid that mirrors the title's shift to the left. For example, with MarginR
            ' 50, a 200-wide label and grid 20, left = 816 - 50 - 200 + 5 = 571.
            Canvas.SetLeft(Lbl, page.Width - MarginR - lblSize.Width + 0.25 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.FontSize = 10
            Lbl.Content = "Studio Express by Northfield Software " & AppVersion
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + 2 * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL - 0.25 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.FontSize = 10
            Lbl.Content = DateString
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            ' The date is right-aligned on the same 2-grid row as the line at the left, using the
            ' same centring and quarter-grid shift.
            Canvas.SetTop(Lbl, MarginT + 2 * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, page.Width - MarginR - lblSize.Width + 0.25 * _gridSpacing)
            page.Children.Add(Lbl)

            ' gridLines and sData are class fields reused as scratch for each drawn rule. Each
            ' rule creates a fresh Path and clears sData first; otherwise earlier segments would
            ' be parsed into it again.
            gridLines = New Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""

            SpanStartX = MarginL
            ' This rule lies 1.5 grid below the top margin, between the title and the version/date
            ' row. Like every full-width rule and the box, it runs 30 grid from the left margin.
            SpanStartY = MarginT + 1.5 * _gridSpacing
            SpanEndX = SpanStartX + 30 * _gridSpacing
            SpanEndY = SpanStartY
            ' In path markup, "M x,y" moves the pen and "H x" draws a horizontal line to x.
            ' InvariantCulture keeps '.' as the decimal separator. Under a culture that writes
            ' 12,5, Geometry.Parse would read the comma as a coordinate separator and misplace the
            ' line.
            sData &= Chr(32) & "M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= Chr(32) & "H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            page.Children.Add(gridLines)

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial Bold")
            Lbl.FontSize = 18
            Lbl.Content = "Retention Pond Recovery Analysis"
            Canvas.SetTop(Lbl, MarginT + 3 * _gridSpacing)
            Canvas.SetLeft(Lbl, MarginL - 0.25 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial Bold")
            Lbl.FontSize = 18
            ' The record identifier is right-aligned on the section heading row, 3 grid down.
            ' Unlike the header labels, it has no quarter-grid shift.
            Lbl.Content = GwId(GwNo)
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + 3 * _gridSpacing)
            Canvas.SetLeft(Lbl, page.Width - MarginR - lblSize.Width)
            page.Children.Add(Lbl)

            gridLines = New Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""

            SpanStartX = MarginL
            SpanStartY = MarginT + 4.5 * _gridSpacing
            SpanEndX = SpanStartX + 30 * _gridSpacing
            SpanEndY = MarginT + 40 * _gridSpacing
            ' Draws a closed box from grid row 4.5 to row 40, 30 grid wide: move to the top-left
            ' corner, then H to the right, V down, H back to the left and V back up. Row 40 is
            ' also the lower limit used when the image is sized at the end.
            sData &= Chr(32) & "M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= Chr(32) & "H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            sData &= Chr(32) & "V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            sData &= Chr(32) & "H " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture)
            sData &= Chr(32) & "V " & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            page.Children.Add(gridLines)

            ' L is the row counter in grid units. It starts at the box top, 4.5, and each row adds
            ' 1 before drawing, so the first row (the column heading) is centred at 5.5, half a
            ' grid inside the box.
            Dim L As Single = 4.5
            L += 1

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial Bold")
            Lbl.FontSize = 14
            Lbl.Content = "RETENTION POND"
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 0.25 * _gridSpacing)
            page.Children.Add(Lbl)

            ' uFeet and uFormat carry the unit suffix and number format from one row to the next.
            ' Some rows change uFeet (volumes switch to UnitVol, conductivities append "/day"). A
            ' row that reads uFeet must therefore reset it first, or it inherits the previous
            ' row's unit.
            Dim uFeet As String = UnitFeet
            Dim uFormat As String = UnitFormat

            L += 1

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "Bottom Elevation, Pb"
            uFeet = UnitFeet
            uFormat = UnitFormat
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 0.25 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            ' Values sit in a second column 6 grid from the margin. Format with the unit pattern
            ' turns, for example, 95.5 with "0.00" into "95.50", and the unit follows after a
            ' space.
            Lbl.Content = "= " & Format(GwBtmElev(GwNo), uFormat) & " " & uFeet
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 6 * _gridSpacing)
            page.Children.Add(Lbl)

            L += 1

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "Bottom Length, L"
            uFeet = UnitFeet
            uFormat = UnitFormat
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 0.25 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "= " & Format(GwBtmLen(GwNo), uFormat) & " " & uFeet
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 6 * _gridSpacing)
            page.Children.Add(Lbl)

            L += 1

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "Bottom Width, W"
            uFeet = UnitFeet
            uFormat = UnitFormat
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 0.25 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "= " & Format(GwBtmWid(GwNo), uFormat) & " " & uFeet
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 6 * _gridSpacing)
            page.Children.Add(Lbl)

            L += 1

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "Total Depth"
            uFeet = UnitFeet
            uFormat = UnitFormat
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 0.25 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "= " & Format(GwPondDepth(GwNo), uFormat) & " " & uFeet
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 6 * _gridSpacing)
            page.Children.Add(Lbl)

            L += 1

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "Side Slopes, h:1"
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 0.25 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            ' This value carries no unit suffix; the label's h:1 already gives it as a ratio.
            Lbl.Content = "= " & Format(GwSideSlope(GwNo), UnitFormat)
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 6 * _gridSpacing)
            page.Children.Add(Lbl)

            L += 1

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "Voids"
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 0.25 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            ' Voids always get two fixed decimals and a percent sign, whatever UnitFormat is.
            Lbl.Content = "= " & Format(GwPondVoids(GwNo), "0.00") & " %"
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 6 * _gridSpacing)
            page.Children.Add(Lbl)

            L += 1

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "Total Pond Volume"
            ' From here uFeet holds the volume unit, and it stays that way until a later row
            ' resets it.
            uFeet = UnitVol
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 0.25 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            ' FormatVol receives the value itself and returns the pattern that Format applies, so
            ' the number of decimals can vary with the size of the volume. Every volume on the
            ' page is formatted this way.
            Lbl.Content = "= " & Format(GwVolPond(GwNo), FormatVol(GwVolPond(GwNo))) & " " & uFeet
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 6 * _gridSpacing)
            page.Children.Add(Lbl)

            ' Resetting L to 4.5 starts the groundwater column at row 5.5, level with RETENTION
            ' POND. Its labels go at 18 grid and its values at 25 grid. Both columns have eight
            ' rows and end at row 12.5.
            L = 4.5
            L += 1

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial Bold")
            Lbl.FontSize = 14
            Lbl.Content = "GROUNDWATER"
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 18 * _gridSpacing)
            page.Children.Add(Lbl)

            L += 1

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "Seasonal High GW Elev"
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 18 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            ' This reset is needed because the last row of the left column left uFeet holding the
            ' volume unit.
            uFeet = UnitFeet
            uFormat = UnitFormat
            Lbl.Content = "= " & Format(GwSHGWElev(GwNo), uFormat) & " " & uFeet
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 25 * _gridSpacing)
            page.Children.Add(Lbl)

            L += 1

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "Impervious Layer Elev, B"
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 18 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            uFeet = UnitFeet
            uFormat = UnitFormat
            Lbl.Content = "= " & Format(GwImpElev(GwNo), uFormat) & " " & uFeet
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 25 * _gridSpacing)
            page.Children.Add(Lbl)

            L += 1

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "Fillable Soil Porosity, f"
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 18 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "= " & Format(Gwf(GwNo), "0.00")
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 25 * _gridSpacing)
            page.Children.Add(Lbl)

            L += 1

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "Vert Conductivity, Kvs"
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 18 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            ' Conductivities show a length-per-day unit. The next row (FS) does not use uFeet, and
            ' the Kh row sets it again.
            uFeet = UnitFeet & "/day"
            uFormat = UnitFormat
            Lbl.Content = "= " & Format(GwKvs(GwNo), uFormat) & " " & uFeet
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 25 * _gridSpacing)
            page.Children.Add(Lbl)

            L += 1

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "Factor of Safety, FS"
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 18 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            ' "0.0#" forces one decimal and allows a second: 2 shows as "2.0", 1.25 as "1.25" and
            ' 1.256 as "1.26".
            Lbl.Content = "= " & Format(GwFS(GwNo), "0.0#")
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 25 * _gridSpacing)
            page.Children.Add(Lbl)

            L += 1

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "Horiz Conductivity, Kh"
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 18 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            uFeet = UnitFeet & "/day"
            uFormat = UnitFormat
            Lbl.Content = "= " & Format(GwKh(GwNo), uFormat) & " " & uFeet
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 25 * _gridSpacing)
            page.Children.Add(Lbl)

            L += 1

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "Treatment Volume"
            uFeet = UnitVol
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 18 * _gridSpacing)
            page.Children.Add(Lbl)

            Lbl = New Label
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Content = "= " & Format(GwTreatVol(GwNo), FormatVol(GwTreatVol(GwNo))) & " " & uFeet
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = Lbl.DesiredSize
            Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
            Canvas.SetLeft(Lbl, MarginL + 25 * _gridSpacing)
            page.Children.Add(Lbl)

            ' L is set to 14 instead of being advanced. Both input columns end at row 12.5, so the
            ' separator drawn at row 14 sits 1.5 grid below the last input row.
            L = 14


            gridLines = New Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""

            SpanStartX = MarginL
            SpanStartY = MarginT + 4.5 * _gridSpacing
            SpanEndX = SpanStartX + 30 * _gridSpacing
            SpanStartY = MarginT + L * _gridSpacing
            sData &= Chr(32) & "M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= Chr(32) & "H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            page.Children.Add(gridLines)

            ' The worked-calculation section and results table appear only when GwCurrentCalc is
            ' set for this record. Otherwise L stays at 14 and the image follows at row 15.
            If GwCurrentCalc(GwNo) Then

                ' The section heading is centred on row 15, its separator rule is drawn at 16, and
                ' the two column subheadings go on row 17.
                L += 1

                Lbl = New Label
                Lbl.Foreground = Brushes.Black
                Lbl.FontFamily = New FontFamily("Arial Bold")
                Lbl.FontSize = 14
                Lbl.Content = "Calculation by Simplified Analytical Method"
                Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = Lbl.DesiredSize
                Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 0.5)
                Canvas.SetLeft(Lbl, MarginL + 0.25 * _gridSpacing)
                page.Children.Add(Lbl)

                L += 1
                gridLines = New Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""

                SpanStartX = MarginL
                SpanStartY = MarginT + 4.5 * _gridSpacing
                SpanEndX = SpanStartX + 30 * _gridSpacing
                SpanStartY = MarginT + L * _gridSpacing
                sData &= Chr(32) & "M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= Chr(32) & "H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                page.Children.Add(gridLines)

                L += 1

                Lbl = New Label
                Lbl.Foreground = Brushes.Black
                Lbl.FontFamily = New FontFamily("Arial Bold")
                Lbl.FontSize = 12
                Lbl.Content = "Vertical Unsaturated"
                Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = Lbl.DesiredSize
                ' Subtracting the full label height puts the text's bottom edge on row 17, so the
                ' subheadings sit above the line instead of being centred on it. The second
                ' subheading starts at 12.6 grid, just right of the divider.
                Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 1.0)
                Canvas.SetLeft(Lbl, MarginL + 0.25 * _gridSpacing)
                page.Children.Add(Lbl)
                Lbl = New Label
                Lbl.Foreground = Brushes.Black
                Lbl.FontFamily = New FontFamily("Arial Bold")
                Lbl.FontSize = 12
                Lbl.Content = "Horizontal Saturated"
                Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = Lbl.DesiredSize
                Canvas.SetTop(Lbl, MarginT + L * _gridSpacing - lblSize.Height * 1.0)
                Canvas.SetLeft(Lbl, MarginL + 12.6 * _gridSpacing)
                page.Children.Add(Lbl)

                L += 0
                gridLines = New Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""

                ' The vertical divider runs at 12.375 grid from row L-1 = 16 down 4.25 grid to row
                ' 20.25. That is exactly where the first table rule is drawn below, so the divider
                ' meets the table. Changing either offset opens a gap or makes the lines overlap.
                SpanStartX = MarginL + 12.375 * _gridSpacing
                SpanStartY = MarginT + (L - 1) * _gridSpacing
                SpanEndY = SpanStartY + 4.25 * _gridSpacing
                SpanEndX = SpanStartX
                sData &= Chr(32) & "M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= Chr(32) & "V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                gridLines.Data = Geometry.Parse(sData)
                page.Children.Add(gridLines)

                ' Unsaturated thickness: pond bottom minus seasonal high groundwater. For example,
                ' 100 - 96 = 4.
                Dim Ht As Single = GwBtmElev(GwNo) - GwSHGWElev(GwNo)

                L += 0

                Lbl = New Label
                Lbl.Foreground = Brushes.Black
                Lbl.FontFamily = New FontFamily("Arial")
                Lbl.FontSize = 10
                Lbl.Content = "Hb = Pb - SHGWT = " & Format(GwBtmElev(GwNo), UnitFormat) & " - " & Format(GwSHGWElev(GwNo), UnitFormat) & " = " & Format(Ht, UnitFormat) & " " & UnitFeet
                Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = Lbl.DesiredSize
                ' The formula lines sit at L+0.2, +0.8, +1.4, +2 and +2.6, 0.6 grid apart, which
                ' fits five 10-point lines above the table at 20.25. The saturated column uses the
                ' same offsets so the lines pair up across the divider.
                Canvas.SetTop(Lbl, MarginT + (L + 0.2) * _gridSpacing - lblSize.Height * 0.5)
                Canvas.SetLeft(Lbl, MarginL + 0.25 * _gridSpacing)
                page.Children.Add(Lbl)

                ' VB's "/" divides in floating point, so 2 / 3 keeps its fraction instead of
                ' becoming 0. For example, Kvs 9 and FS 2 give 2/3 x 9 / 2 = 3. An FS of zero
                ' yields Infinity rather than an error.
                Dim Idi As Single = 2 / 3 * GwKvs(GwNo) / GwFS(GwNo)

                Lbl = New Label
                Lbl.Foreground = Brushes.Black
                Lbl.FontFamily = New FontFamily("Arial")
                Lbl.FontSize = 10
                Lbl.Content = "Id = 2/3 x Kvs / FS = 2/3 x " & Format(GwKvs(GwNo), UnitFormat) & " / " & Format(GwFS(GwNo), "0.0#") & " = " & Format(Idi, UnitFormat) & " " & UnitFeet & "/day"
                Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = Lbl.DesiredSize
                Canvas.SetTop(Lbl, MarginT + (L + 0.8) * _gridSpacing - lblSize.Height * 0.5)
                Canvas.SetLeft(Lbl, MarginL + 0.25 * _gridSpacing)
                page.Children.Add(Lbl)

                ' The average bottom area is worked back from the stored unsaturated volume: Ab =
                ' VolUnSat / (Ht x f). For example, 1000 / (4 x 0.25) = 1000. If Ht or f is zero,
                ' Single division yields Infinity or NaN instead of throwing, and that value is
                ' printed.
                Dim Ab As Single = GwVolUnSat(GwNo) / (Ht * Gwf(GwNo))

                Lbl = New Label
                Lbl.Foreground = Brushes.Black
                Lbl.FontFamily = New FontFamily("Arial")
                Lbl.FontSize = 10
                Lbl.Content = "Ab = Ave Bottom Area = " & Format(Ab, FormatVol(Ab)) & " " & UnitArea
                Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = Lbl.DesiredSize
                Canvas.SetTop(Lbl, MarginT + (L + 1.4) * _gridSpacing - lblSize.Height * 0.5)
                Canvas.SetLeft(Lbl, MarginL + 0.25 * _gridSpacing)
                page.Children.Add(Lbl)

                Lbl = New Label
                Lbl.Foreground = Brushes.Black
                Lbl.FontFamily = New FontFamily("Arial")
                Lbl.FontSize = 10
                ' The product is shown with Ab rounded to a whole number, but the result is the
                ' stored GwVolUnSat. The printed factors therefore need not multiply exactly to
                ' the printed volume.
                Lbl.Content = "Volume = Ab x Hb x f = " & Format(Ab, "0") & " x " & Format(Ht, UnitFormat) & " x " &
                    Format(Gwf(GwNo), UnitFormat) & " = " & Format(GwVolUnSat(GwNo), FormatVol(GwVolUnSat(GwNo))) & " " & UnitVol
                Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = Lbl.DesiredSize
                Canvas.SetTop(Lbl, MarginT + (L + 2) * _gridSpacing - lblSize.Height * 0.5)
                Canvas.SetLeft(Lbl, MarginL + 0.25 * _gridSpacing)
                page.Children.Add(Lbl)

                Lbl = New Label
                Lbl.Foreground = Brushes.Black
                Lbl.FontFamily = New FontFamily("Arial")
                Lbl.FontSize = 10
                ' The time printed is the stored GwTimeUnsat, not one computed from the factors
                ' shown. Hours are days x 24 rounded by "0"; for example, 1.5 days shows as "(36
                ' hrs)".
                Lbl.Content = "T = f x Hb / Id = " & Format(Gwf(GwNo), "0.0#") & " x " & Format(Ht, UnitFormat) & " / " & Format(Idi, UnitFormat) & " = " & Format(GwTimeUnsat(GwNo), UnitFormat) & " days (" & Format(GwTimeUnsat(GwNo) * 24, "0") & " hrs)"
                Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = Lbl.DesiredSize
                Canvas.SetTop(Lbl, MarginT + (L + 2.6) * _gridSpacing - lblSize.Height * 0.5)
                Canvas.SetLeft(Lbl, MarginL + 0.25 * _gridSpacing)
                page.Children.Add(Lbl)

                ' FxExp is reused for two purposes. Here it holds the Fy cap text; in the table
                ' section it is cleared and holds the asterisk added to Fx.
                Dim FxExp As String = ""

                ' The saturated working is printed only when the stored saturated volume is
                ' positive. Otherwise a single italic note takes its place in that column.
                If GwVolSat(GwNo) > 0 Then

                    ' Hc uses the same pond-bottom-minus-SHGWT expression as Ht in the unsaturated
                    ' column.
                    Dim Hc As Single = GwBtmElev(GwNo) - GwSHGWElev(GwNo)

                    L += 0

                    Lbl = New Label
                    Lbl.Foreground = Brushes.Black
                    Lbl.FontFamily = New FontFamily("Arial")
                    Lbl.FontSize = 10
                    Lbl.Content = "Hc = Pb - SHGWT = " & Format(GwBtmElev(GwNo), UnitFormat) & " - " & Format(GwSHGWElev(GwNo), UnitFormat) & " = " & Format(Hc, UnitFormat) & " " & UnitFeet
                    Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = Lbl.DesiredSize
                    Canvas.SetTop(Lbl, MarginT + (L + 0.2) * _gridSpacing - lblSize.Height * 0.5)
                    Canvas.SetLeft(Lbl, MarginL + 12.6 * _gridSpacing)
                    page.Children.Add(Lbl)

                    ' For example, an unsaturated-end elevation of 104 and SHGWT of 96 give 104 -
                    ' 96 = 8.
                    Dim HtSat As Single = GwElevUnsat(GwNo) - GwSHGWElev(GwNo)

                    L += 0

                    Lbl = New Label
                    Lbl.Foreground = Brushes.Black
                    Lbl.FontFamily = New FontFamily("Arial")
                    Lbl.FontSize = 10
                    Lbl.Content = "Ht = ElevSat - SHGWT = " & Format(GwElevUnsat(GwNo), UnitFormat) & " - " & Format(GwSHGWElev(GwNo), UnitFormat) & " = " & Format(HtSat, UnitFormat) & " " & UnitFeet
                    Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = Lbl.DesiredSize
                    Canvas.SetTop(Lbl, MarginT + (L + 0.8) * _gridSpacing - lblSize.Height * 0.5)
                    Canvas.SetLeft(Lbl, MarginL + 12.6 * _gridSpacing)
                    page.Children.Add(Lbl)


                    L += 0

                    Lbl = New Label
                    Lbl.Foreground = Brushes.Black
                    Lbl.FontFamily = New FontFamily("Arial")
                    Lbl.FontSize = 10
                    ' Fy is Hc / HtSat; for example, 4 / 8 = 0.5. There are three displays. If Fy
                    ' exceeds a positive stored cap GwFy, the cap is appended, e.g. "= 0.50 (0.40
                    ' max)" with a 0.00 format. If GwFy is zero, only "Fy = 0, Fx = 0" is shown.
                    ' Otherwise the plain ratio is shown.
                    Dim Fy As Single = Hc / HtSat
                    FxExp = ""
                    If Fy > GwFy(GwNo) And GwFy(GwNo) > 0 Then
                        FxExp = " (" & Format(GwFy(GwNo), UnitFormat) & " max)"
                        Lbl.Content = "Fy = Hc / Ht = " & Format(Hc, UnitFormat) & " / " & Format(HtSat, UnitFormat) & " = " & Format(Fy, UnitFormat) & FxExp
                    ElseIf GwFy(GwNo) = 0 Then
                        FxExp = "Fy = 0, Fx = 0"
                        Fy = 0
                        Lbl.Content = FxExp
                    Else
                        Lbl.Content = "Fy = Hc / Ht = " & Format(Hc, UnitFormat) & " / " & Format(HtSat, UnitFormat) & " = " & Format(Fy, UnitFormat)
                    End If
                    Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = Lbl.DesiredSize
                    Canvas.SetTop(Lbl, MarginT + (L + 1.4) * _gridSpacing - lblSize.Height * 0.5)
                    Canvas.SetLeft(Lbl, MarginL + 12.6 * _gridSpacing)
                    page.Children.Add(Lbl)

                    ' For example, SHGWT 96, impervious layer 80 and Hc 4 give D = 96 - 80 + 4 / 2
                    ' = 18.
                    Dim D As Single = GwSHGWElev(GwNo) - GwImpElev(GwNo) + Hc / 2

                    L += 0

                    Lbl = New Label
                    Lbl.Foreground = Brushes.Black
                    Lbl.FontFamily = New FontFamily("Arial")
                    Lbl.FontSize = 10
                    Lbl.Content = "D = SHGWT - B + Hc / 2 = " & Format(GwSHGWElev(GwNo), UnitFormat) & " - " &
                        Format(GwImpElev(GwNo), UnitFormat) & " + " & Format(Hc, UnitFormat) & " / 2 = " & Format(D, UnitFormat)
                    Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = Lbl.DesiredSize
                    Canvas.SetTop(Lbl, MarginT + (L + 2) * _gridSpacing - lblSize.Height * 0.5)
                    Canvas.SetLeft(Lbl, MarginL + 12.6 * _gridSpacing)
                    page.Children.Add(Lbl)

                    Lbl = New Label
                    Lbl.Foreground = Brushes.Black
                    Lbl.FontFamily = New FontFamily("Arial")
                    Lbl.FontSize = 10
                    ' The squared width and squared Fx are formatted as computed values, and Fx is
                    ' the stored GwFx. The result is the stored GwTimeSat, with hours rounded to a
                    ' whole number as in the unsaturated column.
                    Lbl.Content = "T = W^2 / (4 x Kh x D x Fx^2) = " & Format(GwBtmWid(GwNo) ^ 2, UnitFormat) & " / (4 x " &
                        Format(GwKh(GwNo), UnitFormat) & " x " & Format(D, UnitFormat) & " x " & Format(GwFx(GwNo) ^ 2, UnitFormat) &
                        ") = " & Format(GwTimeSat(GwNo), UnitFormat) & " days (" & Format(GwTimeSat(GwNo) * 24, "0") & " hrs)"
                    Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = Lbl.DesiredSize
                    Canvas.SetTop(Lbl, MarginT + (L + 2.6) * _gridSpacing - lblSize.Height * 0.5)
                    Canvas.SetLeft(Lbl, MarginL + 12.6 * _gridSpacing)
                    page.Children.Add(Lbl)

                Else
                    L += 0

                    Lbl = New Label
                    Lbl.Foreground = Brushes.Black
                    Lbl.FontFamily = New FontFamily("Arial Italic")
                    Lbl.FontSize = 10
                    Lbl.Content = "No remaing volume (T = 0)"
                    Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = Lbl.DesiredSize
                    ' The note sits at the first formula offset of the saturated column, leaving
                    ' the rest of that column empty.
                    Canvas.SetTop(Lbl, MarginT + (L + 0.2) * _gridSpacing - lblSize.Height * 0.5)
                    Canvas.SetLeft(Lbl, MarginL + 12.6 * _gridSpacing)
                    page.Children.Add(Lbl)

                End If

                ' L moves from 17 to 19.25. The loop then adds 1 before each rule, drawing five
                ' table rules at 20.25, 21.25, 22.25, 23.25 and 24.25, which bound four rows. All
                ' 16 segments (5 horizontal and 11 vertical) are added to one sData string and one
                ' Path.
                L += 2.25
                gridLines = New Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""

                SpanStartX = MarginL
                SpanEndX = SpanStartX + 30 * _gridSpacing
                For SharedIndex = 1 To 5
                    L += 1
                    SpanStartY = MarginT + L * _gridSpacing
                    sData &= Chr(32) & "M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    sData &= Chr(32) & "H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)

                Next

                ' Eleven vertical rules at multiples of 2.475 grid (2.475 to 27.225) split the
                ' 30-grid width into the 12 columns listed in Hdr2. Rules 3, 7 and 10 (at 7.425,
                ' 17.325 and 24.75) run 4 rows from 20.25 and cut through the group heading row.
                ' The rest run 3 rows from 21.25. This gives groups of 3 time, 4 volume, 3
                ' elevation and 2 chart columns.
                For SharedIndex = 1 To 11
                    SpanStartX = MarginL + SharedIndex * 2.475 * _gridSpacing

                    Select Case SharedIndex
                        Case 3, 7, 10
                            SpanStartY = MarginT + (L - 4) * _gridSpacing
                            SpanEndY = SpanStartY + 4 * _gridSpacing
                        Case Else
                            SpanStartY = MarginT + (L - 3) * _gridSpacing
                            SpanEndY = SpanStartY + 3 * _gridSpacing
                    End Select

                    SpanEndX = SpanStartX
                    sData &= Chr(32) & "M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    sData &= Chr(32) & "V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                Next

                gridLines.Data = Geometry.Parse(sData)
                page.Children.Add(gridLines)

                ' L returns to the table top, 20.25. Group headings, column names, units and data
                ' go on rows 20.25, 21.25, 22.25 and 23.25, each top-aligned on its row line
                ' rather than centred.
                L -= 4
                ' GetLow is passed the bottom length-to-width ratio. Its result is printed in the
                ' chart heading with "0.#", so 2.5 shows as "2.5" and 3 as "3". A zero width gives
                ' Infinity (or NaN if length is also zero) as the ratio.
                Dim low As Single = Groundwater.GetLow(GwBtmLen(GwNo) / GwBtmWid(GwNo))

                Dim LW As String = "CHART (L/W = " & Format(low, "0.#") & ")"
                ' Hdr holds the x-centres of the four group headings in grid units, each near the
                ' middle of its group of columns. Every label is centred on its x by subtracting
                ' half its measured width.
                Dim Hdr() As Single = {4, 12.25, 21, 27.1}
                Dim sHdr() As String = {"RECOVERY TIME", "VOLUME", "ELEVATION", LW}
                For SharedIndex = 0 To UBound(Hdr)
                    Lbl = New Label
                    Lbl.FontFamily = New FontFamily("Arial Bold")
                    Lbl.FontSize = 12
                    Lbl.Content = sHdr(SharedIndex)
                    Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = Lbl.DesiredSize
                    Canvas.SetTop(Lbl, MarginT + L * _gridSpacing)
                    Canvas.SetLeft(Lbl, MarginL + Hdr(SharedIndex) * _gridSpacing - lblSize.Width * 0.5)
                    page.Children.Add(Lbl)
                Next

                L += 1
                ' Hdr2 holds the x-centres of the 12 columns. sHdr2, sUnit and DataRow must keep
                ' the same length and order. The loops run to UBound(Hdr2), so a shorter array
                ' raises an index error; the Catch then takes over and the page is not added.
                ' Adding a column also requires moving the vertical rules.
                Dim Hdr2() As Single = {1.35, 3.7, 6.18, 8.66, 11.13, 13.6, 16.08, 18.56, 21, 23.5, 26, 28.46}
                Dim sHdr2() As String = {"UnSat", "Sat", "Total", "Pond", "Treat", "UnSat", "Sat", "Top Pond", "Treat", "Sat", "Fx", "Fy"}
                For SharedIndex = 0 To UBound(Hdr2)
                    Lbl = New Label
                    Lbl.FontFamily = New FontFamily("Arial Bold")
                    Lbl.FontSize = 12
                    Lbl.Content = sHdr2(SharedIndex)
                    Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = Lbl.DesiredSize
                    Canvas.SetTop(Lbl, MarginT + L * _gridSpacing)
                    Canvas.SetLeft(Lbl, MarginL + Hdr2(SharedIndex) * _gridSpacing - lblSize.Width * 0.5)
                    page.Children.Add(Lbl)
                Next

                Dim FyUnit As String
                ' Below 3 days of total recovery time, the three time columns are shown in hours;
                ' otherwise they are shown in days. FyUnit labels those columns.
                If GwTimeTotal(GwNo) < 3 Then
                    FyUnit = "(hrs)"
                Else
                    FyUnit = "(days)"
                End If
                L += 1
                ' The units follow the column groups: three time units, four volume units, three
                ' length units and blanks for Fx and Fy.
                Dim sUnit() As String = {FyUnit, FyUnit, FyUnit, "(" & UnitVol & ")", "(" & UnitVol & ")", "(" & UnitVol & ")", "(" & UnitVol & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", " ", " "}
                For SharedIndex = 0 To UBound(Hdr2)
                    Lbl = New Label
                    Lbl.FontFamily = New FontFamily("Arial")
                    Lbl.FontSize = 12
                    Lbl.Content = sUnit(SharedIndex)
                    Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = Lbl.DesiredSize
                    Canvas.SetTop(Lbl, MarginT + L * _gridSpacing)
                    Canvas.SetLeft(Lbl, MarginL + Hdr2(SharedIndex) * _gridSpacing - lblSize.Width * 0.5)
                    page.Children.Add(Lbl)
                Next


                L += 1
                FxExp = ""
                ' Fx gets an asterisk and a footnote only when GwFx is positive and the ratio
                ' differs from each of 1, 2, 4, 10 and 100. For example, a ratio of 3 produces "*
                ' L/W = 3, Fx interpolated".
                If low <> 1 And low <> 2 And low <> 4 And low <> 10 And low <> 100 Then
                    If GwFx(GwNo) > 0 Then
                        FxExp = "*"
                        txt = "   * L/W = " & Format(low, "0.##") & ", Fx interpolated"
                    End If
                End If
                Dim DataRow() As String
                ' In hours, each time is days x 24 rounded by CInt, which rounds halves to even.
                ' The total is the sum of the two rounded parts, so the row adds up. For example,
                ' 0.75 and 1.2 days give 18 and 29 (from 28.8), for a total of 47.
                If GwTimeTotal(GwNo) < 3 Then
                    Dim Tuh = CInt(GwTimeUnsat(GwNo) * 24)
                    Dim Tsh = CInt(GwTimeSat(GwNo) * 24)
                    Dim Thh = Tuh + Tsh
                    ' The entries follow the column order of sHdr2. Top Pond is bottom elevation
                    ' plus pond depth, and Fx carries the asterisk when interpolated.
                    DataRow = {Format(Tuh, "0"), Format(Tsh, "0"), Format(Thh, "0"), Format(GwVolPond(GwNo), FormatVol(GwVolPond(GwNo))), Format(GwTreatVol(GwNo), FormatVol(GwTreatVol(GwNo))), Format(GwVolUnSat(GwNo), FormatVol(GwVolUnSat(GwNo))), Format(GwVolSat(GwNo), FormatVol(GwVolSat(GwNo))), Format(GwBtmElev(GwNo) + GwPondDepth(GwNo), UnitFormat), Format(GwElevTreat(GwNo), UnitFormat), Format(GwElevUnsat(GwNo), UnitFormat), Format(GwFx(GwNo), UnitFormat) & FxExp, Format(GwFy(GwNo), UnitFormat)}
                Else
                    ' In days, all three times get two decimals, and the total comes from the
                    ' stored GwTimeTotal rather than a sum.
                    DataRow = {Format(GwTimeUnsat(GwNo), "0.00"), Format(GwTimeSat(GwNo), "0.00"), Format(GwTimeTotal(GwNo), "0.00"), Format(GwVolPond(GwNo), FormatVol(GwVolPond(GwNo))),
                        Format(GwTreatVol(GwNo), FormatVol(GwTreatVol(GwNo))), Format(GwVolUnSat(GwNo), FormatVol(GwVolUnSat(GwNo))),
                        Format(GwVolSat(GwNo), FormatVol(GwVolSat(GwNo))), Format(GwBtmElev(GwNo) + GwPondDepth(GwNo), UnitFormat), Format(GwElevTreat(GwNo), UnitFormat),
                        Format(GwElevUnsat(GwNo), UnitFormat), Format(GwFx(GwNo), UnitFormat) & FxExp, Format(GwFy(GwNo), UnitFormat)}
                End If

                For SharedIndex = 0 To UBound(Hdr2)
                    Lbl = New Label
                    Lbl.FontFamily = New FontFamily("Arial")
                    Lbl.FontSize = 12
                    Lbl.Content = DataRow(SharedIndex)
                    Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = Lbl.DesiredSize
                    Canvas.SetTop(Lbl, MarginT + L * _gridSpacing)
                    Canvas.SetLeft(Lbl, MarginL + Hdr2(SharedIndex) * _gridSpacing - lblSize.Width * 0.5)
                    page.Children.Add(Lbl)
                Next


                ' The 8-point italic note goes on row 24.25, under the last table rule, nudged
                ' down by 0.15 of its own height.
                If txt <> "" Then
                    L += 1
                    Lbl = New Label
                    Lbl.FontFamily = New FontFamily("Arial Italic")
                    Lbl.FontSize = 8
                    Lbl.Content = "Notes:" & txt
                    Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = Lbl.DesiredSize
                    Canvas.SetTop(Lbl, MarginT + L * _gridSpacing + lblSize.Height * 0.15)
                    Canvas.SetLeft(Lbl, MarginL + 0.25 * _gridSpacing)
                    page.Children.Add(Lbl)

                End If

                ' The closing rule lands at 25.25 when a note was drawn. Without a note it lands
                ' at 24.25, on the last table rule.
                L += 1

                gridLines = New Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""

                SpanStartX = MarginL
                SpanStartY = MarginT + L * _gridSpacing
                SpanEndX = SpanStartX + 30 * _gridSpacing

                SpanStartY = MarginT + L * _gridSpacing
                sData &= Chr(32) & "M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= Chr(32) & "H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                page.Children.Add(gridLines)

            End If

            ' The image starts one row below the last position of L: at 15 without the calculation
            ' section, and at 25.25 or 26.25 with it.
            L += 1
            Dim reportImage As New Image()
            SpanStartY = MarginT + L * _gridSpacing
            SpanEndY = MarginT + 40 * _gridSpacing

            reportImage.Stretch = Stretch.Uniform
            reportImage.Width = 29.5 * _gridSpacing
            reportImage.Height = 15 * _gridSpacing
            ' The height is capped to the space between the image top and row 40 (the box bottom),
            ' less 4 units. For example, starting at 26.25 with grid 20 gives 13.75 x 20 - 4 = 271
            ' instead of 300. Uniform stretch keeps the aspect ratio inside that box, so the drawn
            ' image can be narrower than 29.5 grid.
            If reportImage.Height > SpanEndY - SpanStartY - 4 Then reportImage.Height = SpanEndY - SpanStartY - 4

            ' The image reuses the Source of the window's GroundwaterImage control instead of
            ' rendering a new picture.
            reportImage.Source = GroundwaterImage.Source
            Canvas.SetTop(reportImage, MarginT + L * _gridSpacing)
            Canvas.SetLeft(reportImage, MarginL + 0.2 * _gridSpacing)
            page.Children.Add(reportImage)

            ' The watermark is added after all other content, so it is the last child of the
            ' canvas.
            If My.Settings.IsReg = False Then AddWatermark(page)

            Dim newPageContent As New PageContent()
            ' PageContent takes its FixedPage through IAddChild.AddChild. The page is appended to
            ' MyReport and PageNo is incremented only after everything above has succeeded.
            CType(newPageContent, System.Windows.Markup.IAddChild).AddChild(pageFixed)
            MyReport.Pages.Add(newPageContent)
            PageNo = PageNo + 1

        Catch ex As Exception
            ' Only the exception message is shown. The page is not added and PageNo is not
            ' incremented, and since nothing is rethrown, the caller carries on as if the call had
            ' returned normally.
            MsgBox(ex.Message)
        Finally

        End Try
    End Sub

End Class
