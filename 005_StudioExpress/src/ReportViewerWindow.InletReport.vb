' Lays out one fixed page of an inlet report for the inlet selected by InNo and appends it to the
' MyReport document. A Canvas the size of the page holds Labels, Path rules and an image, placed
' in multiples of _gridSpacing measured from the class margins, so rows and columns line up on a
' shared grid. The left column lists the inlet's inputs, chosen by Inltype and InlSag; the right
' column lists discharge settings chosen by InMethod; a results table follows when a current
' calculation exists. The inlet picture fills the space below, a watermark may be added, and
' PageNo is advanced. Class fields such as gridLines, sData, the Span coordinates and SharedIndex
' serve as scratch space, so after this call they hold the values from the last drawing step.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class ReportViewerWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Reads the per-inlet arrays at index InNo along with the unit strings and format patterns,
    ''' then builds the page and appends it to MyReport. Calling it again adds another page rather
    ''' than replacing one. Any exception ends the build before the page is added, and its message
    ''' is shown instead of being passed to the caller.
    ''' </summary>
    Public Sub BuildInletReport()
        Try

            ' The page size is set on the paginator first, because the canvas below reads its size
            ' back from there.
            Dim oSize As New Size(816, 1056)
            Me.MyReport.DocumentPaginator.PageSize = oSize

            Dim oPage As New FixedPage()
            oPage.Width = oSize.Width
            oPage.Height = oSize.Height

            ' Lets put everything in a canvas to make it easy to arrange
            ' Set the canvas to the same size as the page and there's no
            ' weird scaling/offsets
            Dim oCanvas As New Canvas()
            ' Sizing the canvas from the paginator keeps it equal to the page. Right-aligned
            ' positions computed from oCanvas.Width then land at the page edge less the right
            ' margin.
            oCanvas.Width = Me.MyReport.DocumentPaginator.PageSize.Width
            oCanvas.Height = Me.MyReport.DocumentPaginator.PageSize.Height
            oPage.Children.Add(oCanvas)

            ' sNotes is appended to the notes line under the results table, and that line is drawn
            ' only when it holds text.
            Dim sNotes As String = ""
            Dim oLabel As Label              ' We're adding some text
            Dim oImage As Image              ' and we'll draw the inlet image
            Dim oSize2 As Size               ' Size of the label

            ' *************************
            ' Time to build the report
            ' *************************

            ' Put some text up at the top for a title and scenario info
            oLabel = New Label()
            oLabel.Foreground = System.Windows.Media.Brushes.Black
            oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            oLabel.FontSize = 24
            oLabel.Content = "Inlet Report"

            ' The title's top edge sits on the top margin, and its left edge is a quarter grid
            ' left of MarginL. The other top-left labels use the same offset.
            Canvas.SetTop(oLabel, MarginT)
            Canvas.SetLeft(oLabel, MarginL - 0.25 * _gridSpacing)

            oCanvas.Children.Add(oLabel)

            oLabel = New Label()
            oLabel.FontSize = 10
            ' A saved project shows its file name; otherwise the project title is shown.
            If STXFilename <> "" Then
                oLabel.Content = "Project filename: " & STXFilename
            Else
                oLabel.Content = " Project Name: " & ProjTitle
            End If

            ' Measuring with unlimited space gives the label's natural DesiredSize. The width is
            ' needed here to right-align the label before it is placed on the canvas.
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            Canvas.SetTop(oLabel, MarginT)
            ' Right-aligns the label: its left edge is the canvas width less the right margin and
            ' the label width, plus a quarter grid. For example, with a canvas 816 wide, MarginR
            ' 48, a label 200 wide and a grid of 20, the left edge is 816 - 48 - 200 + 5 = 573.
            Canvas.SetLeft(oLabel, oCanvas.Width - MarginR - oSize2.Width + 0.25 * _gridSpacing)
            oCanvas.Children.Add(oLabel)

            oLabel = New Label()
            oLabel.FontSize = 10
            oLabel.Content = "Studio Express by VeldaTix " & AppVersion
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            ' Subtracting half the label height centres the text vertically on row 2. The same
            ' pattern centres every row label further down.
            Canvas.SetTop(oLabel, MarginT + 2 * _gridSpacing - oSize2.Height * 0.5)
            Canvas.SetLeft(oLabel, MarginL - 0.25 * _gridSpacing)

            oCanvas.Children.Add(oLabel)

            oLabel = New Label()
            oLabel.FontSize = 10
            ' DateString gives the current system date as text, placed on row 2 at the right to
            ' mirror the version line on the left.
            oLabel.Content = DateString
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            Canvas.SetTop(oLabel, MarginT + 2 * _gridSpacing - oSize2.Height * 0.5)
            Canvas.SetLeft(oLabel, oCanvas.Width - MarginR - oSize2.Width + 0.25 * _gridSpacing)

            oCanvas.Children.Add(oLabel)

            ' Draws a horizontal rule under the heading at row 1.5, 30 grid units long. The path
            ' uses the WPF path markup syntax, where M moves to x,y and H draws horizontally to x.
            gridLines = New Windows.Shapes.Path()
            gridLines.Stroke = Windows.Media.Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            SpanStartX = MarginL
            SpanStartY = MarginT + 1.5 * _gridSpacing
            SpanEndX = SpanStartX + 30 * _gridSpacing
            SpanEndY = SpanStartY
            ' Coordinates are converted with the invariant culture so the decimal separator is
            ' always a period. Geometry.Parse reads the string in that form, and a comma decimal
            ' separator would clash with the comma between x and y.
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)

            gridLines.Data = Geometry.Parse(sData)
            oCanvas.Children.Add(gridLines)

            ' ** REPORT: Boxes  

            ' Write the label
            oLabel = New Label()
            oLabel.Foreground = System.Windows.Media.Brushes.Black
            oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            oLabel.FontSize = 18
            ' The top-left of the box header shows the inlet's ID text. The top-right shows its
            ' number, right-aligned to the right margin without the quarter-grid overhang used in
            ' the heading.
            oLabel.Content = InId(InNo)
            Canvas.SetTop(oLabel, MarginT + 3 * _gridSpacing)
            Canvas.SetLeft(oLabel, MarginL - 0.25 * _gridSpacing)
            oCanvas.Children.Add(oLabel)

            oLabel = New Label()
            oLabel.Foreground = System.Windows.Media.Brushes.Black
            oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            oLabel.FontSize = 18
            oLabel.Content = "Inlet " & InNo.ToString
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            Canvas.SetTop(oLabel, MarginT + 3 * _gridSpacing)
            Canvas.SetLeft(oLabel, oCanvas.Width - MarginR - oSize2.Width)
            oCanvas.Children.Add(oLabel)

            ' The outer box runs from row 4.5 to row 40 and is 30 grid units wide. It is traced as
            ' a closed rectangle: move to the top-left, go across, down, back, and up to the
            ' start.
            gridLines = New Windows.Shapes.Path()
            gridLines.Stroke = Windows.Media.Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            SpanStartX = MarginL
            SpanStartY = MarginT + 4.5 * _gridSpacing
            SpanEndX = SpanStartX + 30 * _gridSpacing
            SpanEndY = MarginT + 40 * _gridSpacing

            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            oCanvas.Children.Add(gridLines)

            ' iRow counts rows in grid units and starts on the box top. It is incremented before
            ' each entry, so the first entry lands on row 5.5, and labels are centred on that
            ' line. Single allows the half-row offsets.
            Dim iRow As Single = 4.5
            iRow += 1
            oLabel = New Label()
            oLabel.Foreground = System.Windows.Media.Brushes.Black
            oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            oLabel.FontSize = 14
            ' Maps the Inltype code to the inlet-kind heading. A code outside 0 to 5 matches no
            ' case and leaves the label empty, but the row is still used.
            Select Case Inltype(InNo)

                Case 0
                    oLabel.Content = "No Inlet Selected"
                Case 1
                    oLabel.Content = "CURB INLET"
                Case 2
                    oLabel.Content = "GRATE INLET"
                Case 3
                    oLabel.Content = "COMBNATION INLET"
                Case 4
                    oLabel.Content = "DROP CURB INLET"
                Case 5
                    oLabel.Content = "DROP GRATE INLET"

            End Select
            ' The label is measured after its content is set, so half of the true height centres
            ' it on its row.
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
            Canvas.SetLeft(oLabel, MarginL + 0.25 * _gridSpacing)
            oCanvas.Children.Add(oLabel)

            iRow += 1
            oLabel = New Label()
            oLabel.Foreground = System.Windows.Media.Brushes.Black
            oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            oLabel.FontSize = 14
            oLabel.Content = "Location"
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            ' Names sit a quarter grid inside the left margin and their values at 6 grid units,
            ' giving the left column two aligned sub-columns.
            Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
            Canvas.SetLeft(oLabel, MarginL + 0.25 * _gridSpacing)
            oCanvas.Children.Add(oLabel)

            oLabel = New Label()
            oLabel.Foreground = System.Windows.Media.Brushes.Black
            oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            oLabel.FontSize = 14
            ' An InlSag value of 0 reads as on grade, and any other value reads as in sag. The
            ' grate open-area row further down appears only when the value is exactly 1.
            If InlSag(InNo) = 0 Then
                oLabel.Content = "= On Grade"
            Else
                oLabel.Content = "= In Sag"
            End If

            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
            Canvas.SetLeft(oLabel, MarginL + 6 * _gridSpacing)
            oCanvas.Children.Add(oLabel)


            ' Curb opening rows apply to types 1, 3 and 4. A combination inlet (type 3) therefore
            ' shows both these rows and the grate rows below.
            If Inltype(InNo) = 1 Or Inltype(InNo) = 3 Or Inltype(InNo) = 4 Then ' curb opening

                iRow += 1
                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "Inlet Opening Length"
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 0.25 * _gridSpacing)
                oCanvas.Children.Add(oLabel)

                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                ' Values use the shared UnitFormat pattern followed by the matching unit text.
                ' Displayed precision and units follow whatever those fields hold for the current
                ' unit system.
                oLabel.Content = "= " & Format(InL(InNo), UnitFormat) & " " & UnitFeet
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 6 * _gridSpacing)
                oCanvas.Children.Add(oLabel)
                ' Here the increment comes after the value label and moves to the Throat Height
                ' row. Other entries increment before creating their labels, and the spacing comes
                ' out the same either way.
                iRow += 1

                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "Throat Height"
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 0.25 * _gridSpacing)
                oCanvas.Children.Add(oLabel)

                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "= " & Format(InTh(InNo), UnitFormat) & " " & UnitIn
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 6 * _gridSpacing)
                oCanvas.Children.Add(oLabel)
            End If

            ' Grate rows apply to types 2, 3 and 5. The clear open area row is added first, only
            ' for inlets whose InlSag is 1.
            If Inltype(InNo) = 2 Or Inltype(InNo) = 3 Or Inltype(InNo) = 5 Then ' grate opening

                If InlSag(InNo) = 1 Then ' sag
                    iRow += 1
                    oLabel = New Label()
                    oLabel.Foreground = System.Windows.Media.Brushes.Black
                    oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    oLabel.FontSize = 14
                    oLabel.Content = "Clear Open Area"
                    oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    oSize2 = oLabel.DesiredSize
                    Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                    Canvas.SetLeft(oLabel, MarginL + 0.25 * _gridSpacing)
                    oCanvas.Children.Add(oLabel)

                    oLabel = New Label()
                    oLabel.Foreground = System.Windows.Media.Brushes.Black
                    oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    oLabel.FontSize = 14
                    oLabel.Content = "= " & Format(GArea(InNo), UnitFormat) & " " & UnitArea
                    oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    oSize2 = oLabel.DesiredSize
                    Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                    Canvas.SetLeft(oLabel, MarginL + 6 * _gridSpacing)
                    oCanvas.Children.Add(oLabel)

                End If

                iRow += 1
                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "Grate Width"
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 0.25 * _gridSpacing)
                oCanvas.Children.Add(oLabel)

                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "= " & Format(GtW(InNo), UnitFormat) & " " & UnitFeet
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 6 * _gridSpacing)
                oCanvas.Children.Add(oLabel)

                iRow += 1
                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "Grate Length"
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 0.25 * _gridSpacing)
                oCanvas.Children.Add(oLabel)

                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "= " & Format(GtL(InNo), UnitFormat) & " " & UnitFeet
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 6 * _gridSpacing)
                oCanvas.Children.Add(oLabel)

            End If

            ' Cross slope Sx is listed for every inlet type. It uses a fixed three-decimal format
            ' rather than UnitFormat.
            iRow += 1
            oLabel = New Label()
            oLabel.Foreground = System.Windows.Media.Brushes.Black
            oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            oLabel.FontSize = 14
            oLabel.Content = "Cross Slope, Sx"
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
            Canvas.SetLeft(oLabel, MarginL + 0.25 * _gridSpacing)
            oCanvas.Children.Add(oLabel)

            oLabel = New Label()
            oLabel.Foreground = System.Windows.Media.Brushes.Black
            oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            oLabel.FontSize = 14
            oLabel.Content = "= " & Format(InSx(InNo), "0.000") & " " & UnitSlope
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
            Canvas.SetLeft(oLabel, MarginL + 6 * _gridSpacing)
            oCanvas.Children.Add(oLabel)

            ' Cross slope Sw is listed only for types 1, 2 and 3.
            If Inltype(InNo) = 1 Or Inltype(InNo) = 2 Or Inltype(InNo) = 3 Then
                iRow += 1
                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "Cross Slope, Sw"
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 0.25 * _gridSpacing)
                oCanvas.Children.Add(oLabel)

                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "= " & Format(InSw(InNo), "0.000") & " " & UnitSlope
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 6 * _gridSpacing)
                oCanvas.Children.Add(oLabel)
            End If

            ' Gutter width is listed for types 1, 2, 3 and 5, which leaves out types 0 and 4.
            If Inltype(InNo) = 1 Or Inltype(InNo) = 2 Or Inltype(InNo) = 3 Or Inltype(InNo) = 5 Then
                iRow += 1
                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "Gutter Width"
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 0.25 * _gridSpacing)
                oCanvas.Children.Add(oLabel)

                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "= " & Format(InGw(InNo), UnitFormat) & " " & UnitFeet
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 6 * _gridSpacing)
                oCanvas.Children.Add(oLabel)
            End If

            ' And binds tighter than Or in Visual Basic. This row therefore appears for a type 1
            ' inlet whose DCurbOpening is "Horiz", or for any type 2 or type 3 inlet. The
            ' depression value uses InchmmFormat with the inch unit text.
            If Inltype(InNo) = 1 And DCurbOpening = "Horiz" Or Inltype(InNo) = 2 Or Inltype(InNo) = 3 Then ' local depression
                iRow += 1
                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "Local Depression, a"
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 0.25 * _gridSpacing)
                oCanvas.Children.Add(oLabel)

                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "= " & Format(DepInl(InNo), InchmmFormat) & " " & UnitIn
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 6 * _gridSpacing)
                oCanvas.Children.Add(oLabel)
            End If

            ' Longitudinal slope and Manning's n appear only for inlets on grade, and never for
            ' type 4.
            If InlSag(InNo) = 0 And Inltype(InNo) <> 4 Then
                iRow += 1
                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "Longitudinal Slope"
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 0.25 * _gridSpacing)
                oCanvas.Children.Add(oLabel)

                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "= " & Format(InGs(InNo), "0.000") & " " & UnitSlope
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 6 * _gridSpacing)
                oCanvas.Children.Add(oLabel)

                iRow += 1
                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "Manning's n"
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 0.25 * _gridSpacing)
                oCanvas.Children.Add(oLabel)

                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                ' Manning's n is shown with three decimals and no unit text.
                oLabel.Content = "= " & Format(GutterNv(InNo), "0.000")
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 6 * _gridSpacing)
                oCanvas.Children.Add(oLabel)

            End If

            ' The clog factor is listed only when it is positive. It is shown as a whole
            ' percentage, so 15.4 displays as 15 %.
            If Clog(InNo) > 0 Then
                iRow += 1
                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "Clog Factor"
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 0.25 * _gridSpacing)
                oCanvas.Children.Add(oLabel)

                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                oLabel.FontSize = 14
                oLabel.Content = "= " & Format(Clog(InNo), "0") & " %"
                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 6 * _gridSpacing)
                oCanvas.Children.Add(oLabel)
            End If

            ' iRowMax keeps the last left-column row before iRow is reset, because the separator
            ' below must clear the longer column. For a type 1 inlet on grade with DCurbOpening
            ' other than "Horiz" and no clog, the rows run from 5.5 to 13.5, giving 13.5. The
            ' discharge column then restarts on row 5.5, with names at 18 grid units and values at
            ' 24.
            Dim iRowMax As Single = iRow
            iRow = 4.5
            iRow += 1
            oLabel = New Label()
            oLabel.Foreground = System.Windows.Media.Brushes.Black
            oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            oLabel.FontSize = 14
            oLabel.Content = "DISCHARGE"
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
            Canvas.SetLeft(oLabel, MarginL + 18 * _gridSpacing)
            oCanvas.Children.Add(oLabel)

            iRow += 1
            oLabel = New Label()
            oLabel.Foreground = System.Windows.Media.Brushes.Black
            oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            oLabel.FontSize = 14
            oLabel.Content = "Method"
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
            Canvas.SetLeft(oLabel, MarginL + 18 * _gridSpacing)
            oCanvas.Children.Add(oLabel)


            oLabel = New Label()
            oLabel.Foreground = System.Windows.Media.Brushes.Black
            oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            oLabel.FontSize = 14
            ' InMethod values 0, 1 and 2 select the method text. Rows below blank their text for
            ' methods that do not use them, so every row keeps its position whatever the method.
            Select Case InMethod(InNo)
                Case 0
                    oLabel.Content = "= Q vs Depth"
                Case 1
                    oLabel.Content = "= Known Q"
                Case 2
                    oLabel.Content = "= User-defined"
            End Select
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
            Canvas.SetLeft(oLabel, MarginL + 24 * _gridSpacing)
            oCanvas.Children.Add(oLabel)

            iRow += 1
            oLabel = New Label()
            oLabel.Foreground = System.Windows.Media.Brushes.Black
            oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            oLabel.FontSize = 14
            ' Method 0 shows both a minimum and a maximum discharge. Method 1 shows InQMax as its
            ' single known discharge. Method 2 shows neither.
            Select Case InMethod(InNo)
                Case 0
                    oLabel.Content = "Q Min"
                Case 1
                    oLabel.Content = "Known Q"
                Case 2
                    oLabel.Content = ""
            End Select
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
            Canvas.SetLeft(oLabel, MarginL + 18 * _gridSpacing)
            oCanvas.Children.Add(oLabel)

            oLabel = New Label()
            oLabel.Foreground = System.Windows.Media.Brushes.Black
            oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            oLabel.FontSize = 14
            Select Case InMethod(InNo)
                Case 0
                    oLabel.Content = "= " & Format(InQMin(InNo), UnitFormat) & " " & UnitQ
                Case 1
                    oLabel.Content = "= " & Format(InQMax(InNo), UnitFormat) & " " & UnitQ
                Case 2
                    oLabel.Content = ""
            End Select
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
            Canvas.SetLeft(oLabel, MarginL + 24 * _gridSpacing)
            oCanvas.Children.Add(oLabel)

            iRow += 1
            oLabel = New Label()
            oLabel.Foreground = System.Windows.Media.Brushes.Black
            oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            oLabel.FontSize = 14
            Select Case InMethod(InNo)
                Case 0
                    oLabel.Content = "Q Max"
                Case 1
                    oLabel.Content = ""
                Case 2
                    oLabel.Content = ""
            End Select
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
            Canvas.SetLeft(oLabel, MarginL + 18 * _gridSpacing)
            oCanvas.Children.Add(oLabel)

            oLabel = New Label()
            oLabel.Foreground = System.Windows.Media.Brushes.Black
            oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            oLabel.FontSize = 14
            Select Case InMethod(InNo)
                Case 0
                    oLabel.Content = "= " & Format(InQMax(InNo), UnitFormat) & " " & UnitQ
                Case 1
                    oLabel.Content = ""
                Case 2
                    oLabel.Content = ""
            End Select
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
            Canvas.SetLeft(oLabel, MarginL + 24 * _gridSpacing)
            oCanvas.Children.Add(oLabel)

            iRow += 1
            oLabel = New Label()
            oLabel.Foreground = System.Windows.Media.Brushes.Black
            oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            oLabel.FontSize = 14
            Select Case InMethod(InNo)
                Case 0
                    oLabel.Content = "Maximum Depth"
                Case 1
                    oLabel.Content = ""
                Case 2
                    oLabel.Content = ""
            End Select
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
            Canvas.SetLeft(oLabel, MarginL + 18 * _gridSpacing)
            oCanvas.Children.Add(oLabel)

            oLabel = New Label()
            oLabel.Foreground = System.Windows.Media.Brushes.Black
            oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            oLabel.FontSize = 14
            Select Case InMethod(InNo)
                Case 0
                    ' For method 0, the Maximum Depth row shows InQIncr rounded to a whole number
                    ' with the inch unit text.
                    oLabel.Content = "= " & Format(InQIncr(InNo), "0") & " " & UnitIn
                Case 1, 2, 3
                    oLabel.Content = ""
            End Select
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize2 = oLabel.DesiredSize
            Canvas.SetTop(oLabel, MarginT + iRow * _gridSpacing - oSize2.Height * 0.5)
            Canvas.SetLeft(oLabel, MarginL + 24 * _gridSpacing)
            oCanvas.Children.Add(oLabel)

            Dim iY As Single
            ' The separator goes one row below the left column but never above row 15. This also
            ' keeps it below the discharge column, which ends on row 9.5. For example, iRowMax
            ' 13.5 gives iY 15, while 16.5 gives 17.5.
            If iRowMax > 15 Then
                iY = iRowMax + 1
            Else
                iY = 15
            End If

            ' Draws the separator across the full box width at row iY. It closes the input and
            ' discharge section.
            gridLines = New Windows.Shapes.Path()
            gridLines.Stroke = Windows.Media.Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            SpanStartX = MarginL
            SpanStartY = MarginT + 4.5 * _gridSpacing
            SpanEndX = SpanStartX + 30 * _gridSpacing
            SpanStartY = MarginT + iY * _gridSpacing

            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            oCanvas.Children.Add(gridLines)

            ' The results table is drawn only when the inlet's current-calculation flag is set and
            ' its first stored inflow, at index 0, is positive. Otherwise the image follows
            ' straight after the separator.
            If InCurrentCalc(InNo) = True And QIn(InNo, 0) > 0 Then
                iY += 1
                oLabel = New Label()
                oLabel.Foreground = System.Windows.Media.Brushes.Black
                oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                oLabel.FontSize = 14
                oLabel.Content = "CALCULATION SAMPLE"

                ' For user-defined discharges, the heading gets the ID of each user discharge
                ' exactly equal to the sample inflow. Several equal values append several IDs, and
                ' no match leaves the heading as it is.
                If InMethod(InNo) = 2 Then
                    For SharedIndex = 1 To MaxUserQs
                        If InUserQs(SharedIndex, InNo) = QIn(InNo, 0) Then oLabel.Content = oLabel.Content & " " & InUserQsID(SharedIndex, InNo)
                    Next
                End If

                oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                oSize2 = oLabel.DesiredSize
                Canvas.SetTop(oLabel, MarginT + iY * _gridSpacing - oSize2.Height * 0.5)
                Canvas.SetLeft(oLabel, MarginL + 0.25 * _gridSpacing)
                oCanvas.Children.Add(oLabel)

                gridLines = New Windows.Shapes.Path()
                gridLines.Stroke = Windows.Media.Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                SpanStartX = MarginL
                SpanStartY = MarginT + 4.5 * _gridSpacing
                SpanEndX = SpanStartX + 30 * _gridSpacing

                ' Four horizontal lines on rows iY+1 to iY+4 frame three table rows: headings,
                ' units and values. With iY at 16, they fall on rows 17 to 20.
                For SharedIndex = 1 To 4
                    iY += 1
                    SpanStartY = MarginT + iY * _gridSpacing
                    sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
                Next

                ' Seven vertical dividers at multiples of 3.75 grid units split the 30-unit width
                ' into eight equal columns. They span the three rows from iY-3 down to iY.
                For SharedIndex = 1 To 7

                    SpanStartX = MarginL + SharedIndex * 3.75 * _gridSpacing
                    SpanStartY = MarginT + (iY - 3) * _gridSpacing
                    SpanEndX = SpanStartX
                    SpanEndY = SpanStartY + 3 * _gridSpacing
                    sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                Next
                gridLines.Data = Geometry.Parse(sData)
                oCanvas.Children.Add(gridLines)

                Dim sEff As String = ""
                ' Steps back to the top line of the table. Headings, units and values then each
                ' start on a table line and sit inside their row.
                iY -= 3

                ' X6 holds the column centres in grid units, 3.75 apart, so column k is centred at
                ' 1.9 + 3.75k. Labels are centred by subtracting half their measured width. The
                ' heading, unit and result arrays must keep eight entries in this same order,
                ' because each loop runs to UBound(X6).
                Dim X6() As Single = {1.9, 5.65, 9.4, 13.15, 16.9, 20.65, 24.4, 28.15}
                Dim sLabels6() As String = {"Q Catch", "Q Captured", "Q Bypassed", "Gutter Spread", "Inlet Spread", "Gutter Depth", "Inlet Depth", "Efficiency"}

                For SharedIndex = 0 To UBound(X6)
                    oLabel = New Label()
                    oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    oLabel.FontSize = 12
                    oLabel.Content = sLabels6(SharedIndex)
                    oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    oSize2 = oLabel.DesiredSize
                    Canvas.SetTop(oLabel, MarginT + iY * _gridSpacing)
                    Canvas.SetLeft(oLabel, MarginL + X6(SharedIndex) * _gridSpacing - oSize2.Width * 0.5)
                    oCanvas.Children.Add(oLabel)

                Next SharedIndex

                iY += 1
                ' Units per column: three discharges, two spreads in feet, two depths in inches
                ' and the efficiency in percent.
                Dim sLabels7() As String = {"(" & UnitQ & ")", "(" & UnitQ & ")", "(" & UnitQ & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitIn & ")", "(" & UnitIn & ")", "(%)"}
                For SharedIndex = 0 To UBound(X6)
                    oLabel = New Label()
                    oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    oLabel.FontSize = 12
                    oLabel.Content = sLabels7(SharedIndex)
                    oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    oSize2 = oLabel.DesiredSize
                    Canvas.SetTop(oLabel, MarginT + iY * _gridSpacing)
                    Canvas.SetLeft(oLabel, MarginL + X6(SharedIndex) * _gridSpacing - oSize2.Width * 0.5)
                    oCanvas.Children.Add(oLabel)

                Next SharedIndex

                iY += 1
                ' For types 1, 2, 3 and 5 on grade, efficiency is the captured share of the inflow
                ' as a whole percentage; for example, 2.4 captured of 3.0 gives 80. Inlets with
                ' InlSag 1, and types 0 and 4, show 100. An Inltype outside 0 to 5 leaves the
                ' column empty.
                Select Case Inltype(InNo)
                    Case 1, 2, 3, 5

                        Select Case InlSag(InNo)
                            Case 0
                                If QIn(InNo, 0) > 0 And InCurrentCalc(InNo) = True Then
                                    sEff = Format(CapturedFlow(InNo, 0) / QIn(InNo, 0) * 100, "0")
                                Else
                                    sEff = "---"
                                End If

                            Case 1
                                sEff = "100"
                        End Select

                    Case 0, 4

                        sEff = "100"
                End Select

                Dim sT1 As String = ""
                Dim sT2 As String = ""
                ' With And binding tighter than Or, gutter spread and depth show as dashes for a
                ' type 4 inlet in either location, or for a type 5 inlet in sag. In all other
                ' cases they come from result index 0.
                If Inltype(InNo) = 4 Or Inltype(InNo) = 5 And InlSag(InNo) = 1 Then
                    sT1 = "---"
                    sT2 = sT1
                Else
                    sT1 = Format(GutterSpread(InNo, 0), UnitFormat)
                    ' Depths are multiplied by InchesPerFt to match the inch unit text of their
                    ' columns. Spreads are shown as stored, under the feet heading.
                    sT2 = Format(GutterDepth(InNo, 0) * InchesPerFt, InchmmFormat)
                End If

                ' Holds one result per column in the order of sLabels6: inflow, captured,
                ' bypassed, gutter spread, inlet spread, gutter depth, inlet depth and efficiency.
                ' All values come from result index 0.
                Dim sRes8() As String = {Format(QIn(InNo, 0), UnitFormat), Format(CapturedFlow(InNo, 0), UnitFormat), Format(FlowBypass(InNo, 0), UnitFormat), _
                sT1, Format(InletSpread(InNo, 0), UnitFormat), sT2, Format(InletDepth(InNo, 0) * InchesPerFt, InchmmFormat), sEff}

                For SharedIndex = 0 To UBound(sRes8)
                    oLabel = New Label()
                    oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    oLabel.FontSize = 12
                    oLabel.Content = sRes8(SharedIndex)
                    oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    oSize2 = oLabel.DesiredSize
                    Canvas.SetTop(oLabel, MarginT + iY * _gridSpacing)
                    Canvas.SetLeft(oLabel, MarginL + X6(SharedIndex) * _gridSpacing - oSize2.Width * 0.5)
                    oCanvas.Children.Add(oLabel)

                Next SharedIndex

                ' The notes line is added only when sNotes has text. It is set in small italics
                ' one row below the values, nudged down by a fraction of its height.
                If sNotes <> "" Then
                    iY += 1
                    oLabel = New Label()
                    oLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                    oLabel.FontSize = 8
                    oLabel.Content = "Notes:" & sNotes
                    oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    oSize2 = oLabel.DesiredSize
                    Canvas.SetTop(oLabel, MarginT + iY * _gridSpacing + oSize2.Height * 0.15)
                    Canvas.SetLeft(oLabel, MarginL + 0.25 * _gridSpacing)
                    oCanvas.Children.Add(oLabel)
                End If

                ' A closing rule one row below the values marks the bottom of the table, on the
                ' same row as the last framing line.
                iY += 1
                gridLines = New Windows.Shapes.Path()
                gridLines.Stroke = Windows.Media.Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                SpanStartX = MarginL
                SpanStartY = MarginT + iY * _gridSpacing
                SpanEndX = SpanStartX + 30 * _gridSpacing
                SpanStartY = MarginT + iY * _gridSpacing

                sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                oCanvas.Children.Add(gridLines)

            End If

            ' The image starts one row below the last item drawn, either the separator or the
            ' results table.
            iY += 1
            oImage = New Image                             ' the image object
            SpanStartY = MarginT + iY * _gridSpacing
            ' SpanEndY is the bottom of the outer box at row 40, and it bounds the image height.
            SpanEndY = MarginT + 40 * _gridSpacing
            oImage.Stretch = Media.Stretch.Uniform
            oImage.Width = 29.5 * _gridSpacing
            oImage.Height = 15 * _gridSpacing

            ' The image keeps a height of 15 grid rows when that fits, but shrinks to the space
            ' above the box bottom less 4 units. For example, with a grid of 20 and the image top
            ' at row 21, 19 rows remain: 380 minus 4 is 376, which exceeds the 300 needed, so the
            ' height stays 300. Uniform stretch keeps the picture's proportions within that box.
            If oImage.Height > (SpanEndY - SpanStartY - 4) Then
                oImage.Height = SpanEndY - SpanStartY - 4
            End If

            ' The source object already shown by InletImage is assigned directly to the report
            ' image.
            oImage.Source = InletImage.Source
            Canvas.SetTop(oImage, MarginT + iY * _gridSpacing)
            Canvas.SetLeft(oImage, MarginL + 0.2 * _gridSpacing)
            oCanvas.Children.Add(oImage)

            ' A watermark is added over the page content when the IsReg setting is False.
            If My.Settings.IsReg = False Then
                AddWatermark(oCanvas)
            End If

            ' A FixedPage must be wrapped in a PageContent before the document accepts it.
            ' IAddChild.AddChild sets the page as that content's child.
            Dim oContent As PageContent = New PageContent
            CType(oContent, IAddChild).AddChild(oPage)
            Me.MyReport.Pages.Add(oContent)

            ' PageNo counts pages added to the report. It is incremented only when the page was
            ' appended without an exception.
            PageNo += 1
        Catch ex As Exception
            ' On any failure, the partly built page is dropped and the message is shown. Neither
            ' the document's pages nor PageNo change, though the paginator page size has already
            ' been set.
            MsgBox(ex.Message)
        Finally

        End Try

    End Sub

End Class
