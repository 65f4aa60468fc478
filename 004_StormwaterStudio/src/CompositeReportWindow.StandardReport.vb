Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class CompositeReportWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Builds one FixedPage per block of up to Lpp lines and adds it to MyReport. The range
    ''' xl1..xl2 holds the first and last line of the current page and is advanced at the bottom of
    ''' the page loop. Any exception stops the build, and pages already added stay in the report.
    ''' </summary>
    Public Sub BuildStandardReport()
        Try
            ' At 96 units per inch this is 816 x 1056, a portrait letter page.
            Dim MyPageSize As Object = New Windows.Size(8.5D * 96.0D, 11.0D * 96.0D)  'Adjust standard letter size report in in96 ths
            Dim xpage As Integer = 0                'xpage counts report pages
            Dim Lpp As Object = 22                  'Number of Storm Sewer lines to print on each page
            Dim PageLineLast As Integer = 0         'variable to track line on page to break-out at; init value = first line
            Dim PageLineFirst As Integer = 0        'variable to track line on page to break-out after; init value = first line
            Dim xl1 As Integer = 1 'Start with first line
            ' The first page covers 1..Lpp, clipped to LastLineNo when there are fewer lines.
            Dim xl2 As Integer = CInt(Lpp)  'trim start to LastLineNo
            If xl2 > LastLineNo Then xl2 = LastLineNo
            'Assume xl1= 1 and xl2= 22, lpp= 22 for the 1st page, set page first and last accordingly
            If ReverseRep = True Then       'if report is descending report set backwards
                xl1 = LastLineNo                   'Start with last line
                ' Descending pages run from the highest line down. With 50 lines the first page is
                ' 50 down to 29.
                xl2 = LastLineNo - Lpp + 1         'reverse: assume for 1st page xl1= 240, xl2= 219, lpp= 22
                If xl2 < 1 Then xl2 = 1     'trim start to 1
            End If
            ' Ceiling division. For 50 lines, 50/22 gives 2 and 2*22=44 is less than 50, so the
            ' count becomes 3. With no lines the count is 0 and no pages are built.
            xpage = Fix(LastLineNo / Lpp)          'xpage = number of pages (minus result columns) required to support LastLineNo
            If xpage * Lpp < LastLineNo Then xpage = xpage + 1 'if lines dont fit on last page add another page to xpage
            For pn = 0 To xpage - 1         'loop thru pages
                ' Each page and its canvas take the paginator's portrait size. Content is drawn in
                ' landscape coordinates and turned at the end of the loop.
                Dim myDocumentPaginator = MyReport.DocumentPaginator
                myDocumentPaginator.PageSize = MyPageSize
                Dim pg As New Windows.Documents.FixedPage
                pg.Width = MyPageSize.Width
                pg.Height = MyPageSize.Height
                Dim c As New Canvas
                c.Width = MyReport.DocumentPaginator.PageSize.Width
                c.Height = MyReport.DocumentPaginator.PageSize.Height

                pg.Children.Add(c)
                Dim l As New Label
                l.Foreground = Brushes.Black
                l.FontFamily = New FontFamily("Arial")
                l.FontSize = 24
                l.Content = "Storm Sewer Tabulation"
                ' The asterisk matches the "* Results NOT current" note written into the notes
                ' row.
                If ResultsAreCurrent = False Then l.Content = l.Content & "*"
                Canvas.SetTop(l, MarginT) : Canvas.SetLeft(l, MarginL - 0.25 * _gridScale)
                c.Children.Add(l)                                                       'Report Title

                l = New Label : l.FontSize = 10
                l.Content = "Project Name: " & ProjTitle
                ' The label is measured before it is placed so DesiredSize can be used to
                ' right-align it. The same measure-then-place pattern is used for every centred or
                ' right-aligned label below.
                l.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim ca = l.DesiredSize
                ' Subtracting the measured width puts the label's right edge at the table's right
                ' edge (40 units), plus the same 0.25 unit overhang used on the left.
                Canvas.SetTop(l, MarginT) : Canvas.SetLeft(l, MarginL + 40 * _gridScale - ca.Width + 0.25 * _gridScale)
                c.Children.Add(l)                                                       'Project Name

                l = New Label : l.FontSize = 10
                l.Content = ProdName & AppVersion
                l.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                ca = l.DesiredSize
                Canvas.SetTop(l, MarginT + 1.7 * _gridScale - ca.Height * 0.5)
                Canvas.SetLeft(l, MarginL - 0.25 * _gridScale)
                c.Children.Add(l)                                                       'Report Title - User notes

                l = New Label : l.FontSize = 10
                l.Content = DateString
                l.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                ca = l.DesiredSize
                Canvas.SetTop(l, MarginT + 1.5 * _gridScale - ca.Height * 0.5)
                Canvas.SetLeft(l, MarginL + 40 * _gridScale - ca.Width + 0.25 * _gridScale)
                c.Children.Add(l)                                                       'Report Title - Date

                gridLines = New Path()
                gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))    'light gray
                ' The stroke is one grid unit thick and runs through a row's centre, so each line
                ' fills that whole row as a shaded band.
                gridLines.StrokeThickness = _gridScale
                sData = ""
                ' Only even rows are shaded. Row n is centred at 5.5+n units, which matches the
                ' data label placement.
                For CursorX = 2 To Lpp Step 2
                    ' Shading stops at the last real line. With 50 lines the third page (pn=2)
                    ' holds 6 rows, so only rows 2, 4 and 6 are shaded.
                    If (pn * Lpp) + CursorX <= LastLineNo Then
                        CurrentX = MarginL : CurrentY = MarginT + (5.5 + CursorX) * _gridScale : EndX = CurrentX + (40 * _gridScale)
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                    End If
                Next
                gridLines.Data = System.Windows.Media.Geometry.Parse(sData)             'Light Gray Grid lines on every other line
                c.Children.Add(gridLines)

                gridLines = New Path()                                                  'Top Table border
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                ' Outer rectangle, 40 units wide, from 2.25 to 30 units down. The path closes by
                ' returning to the start point.
                CurrentX = MarginL : CurrentY = MarginT + 2.25 * _gridScale
                EndX = CurrentX + 40 * _gridScale : EndY = CurrentY + 27.75 * _gridScale
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
                c.Children.Add(gridLines)

                gridLines = New Path()                                                  'Horizontal line at 1st Report Line
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                ' The rule at 6 units is the top of data row 1. Row n spans 5+n to 6+n, so row 22
                ' ends at 28.
                CurrentX = MarginL : CurrentY = MarginT + 6 * _gridScale
                EndX = CurrentX + 40 * _gridScale : EndY = CurrentY
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                '
                CurrentX = MarginL + 6.5 * _gridScale : CurrentY = MarginT + 4 * _gridScale
                ' The short rules at 4 units sit under the spanning headings. They run 6.5–9.5
                ' under Drng Area, 11–17 under C x A and Tc, and 23–38 under Line, Invert, HGL and
                ' Surface.
                EndX = CurrentX + 3 * _gridScale : EndY = CurrentY
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                CurrentX = MarginL + 11 * _gridScale : CurrentY = MarginT + 4 * _gridScale
                EndX = CurrentX + 6 * _gridScale : EndY = CurrentY
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                CurrentX = MarginL + 23 * _gridScale : CurrentY = MarginT + 4 * _gridScale
                EndX = CurrentX + 15 * _gridScale : EndY = CurrentY
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                'second horizontal line
                CurrentX = MarginL : CurrentY = MarginT + 29 * _gridScale
                ' The rule at 29 units closes the data area and leaves the band from 29 to 30 for
                ' the notes row.
                EndX = CurrentX + 40 * _gridScale : EndY = CurrentY
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)


                'Table Vertical Line positions
                Dim xLine() As Single = New Single() {5, 6.5, 9.5, 11, 14, 17, 18.5, 20, 21.5, 23, 26, 30, 34, 38}
                ' Column dividers run the full table height, from 2.25 to 29 units.
                For CursorX = 0 To UBound(xLine)
                    CurrentX = MarginL + (xLine(CursorX) * _gridScale) : CurrentY = MarginT + 2.25 * _gridScale
                    EndY = CurrentY + 26.75 * _gridScale
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                Next
                Dim xLine2() As Single = New Single() {8, 12.5, 15.5, 24.5, 28, 32, 36}
                ' Dividers between paired sub-columns such as Incr/Total and Up/Dn start at 4
                ' units so they do not cut through the group heading above them.
                For CursorX = 0 To UBound(xLine2)
                    CurrentX = MarginL + (xLine2(CursorX) * _gridScale) : CurrentY = MarginT + 4 * _gridScale
                    EndY = CurrentY + 25 * _gridScale
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                Next

                ' All black rules on this path are parsed as a single geometry and added as one
                ' shape.
                gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
                c.Children.Add(gridLines)

                'Row 1 and 2 table headings
                Dim sHeadrow1 As String = "C x A"
                ' The heading shows the Cf factor only when a return period is set and its
                ' coefficient is not 1. The same test drives the Cf text in the notes row.
                If Coefficients(GetReturnPeriodIndex(RtnP)) <> 1 And RtnP > 0 Then sHeadrow1 = "C x Cf x A"
                Dim xHead() As Single = New Single() {2.5, 8, 12.5, 15.5, 24.5, 28, 32, 36, 39}
                ' vbCr stacks the words of a heading on separate lines inside one label. Each
                ' xHead entry is the centre of its column group.
                Dim yHead1 As String() = New String() {vbCr & "Line" & vbCr & "ID", "Drng Area", sHeadrow1, "Tc", "Line", "Invert Elev", "HGL Elev", "Surface Elev", vbCr & "Line" & vbCr & "No"}

                For CursorX = 0 To UBound(xHead)
                    l = New Label
                    l.FontFamily = New FontFamily("Arial Bold") : l.FontSize = 11
                    l.Content = yHead1(CursorX)
                    l.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    ca = l.DesiredSize
                    Canvas.SetTop(l, MarginT + 3.125 * _gridScale - ca.Height * 0.5)
                    ' Labels are centred on their x by subtracting half the measured width.
                    Canvas.SetLeft(l, MarginL + (xHead(CursorX) * _gridScale) - (ca.Width * 0.5))
                    c.Children.Add(l)
                Next
                xHead = New Single() {5.75, 10.25, 17.75, 19.25, 20.75, 22.25}
                yHead1 = New String() {"Length", "Rational", "Intensity", "Total Q", "Capacity", "Velocity"}
                Dim rotateTransform As New RotateTransform
                For CursorX = 0 To UBound(xHead)
                    l = New Label
                    l.FontFamily = New FontFamily("Arial Bold") : l.FontSize = 11
                    l.Content = yHead1(CursorX)
                    l.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    ca = l.DesiredSize
                    ' RotateTransform turns the label -90° about its top-left corner, so the text
                    ' rises upward from its Top. Setting Top lower by the text width keeps the
                    ' rotated label in the heading band. Subtracting half the height from Left
                    ' centres it on the column x.
                    Canvas.SetTop(l, MarginT + 3.125 * _gridScale + ca.Width - ca.Height * 0.5)
                    Canvas.SetLeft(l, MarginL + (xHead(CursorX) * _gridScale) - (ca.Height * 0.5))
                    rotateTransform = New RotateTransform
                    rotateTransform.Angle = -90
                    l.RenderTransform = rotateTransform 'rotate object
                    c.Children.Add(l)
                Next

                'Row 2 headings only
                Dim xHead2() As Single = New Single() {7.25, 8.75, 11.75, 13.25, 14.75, 16.25, 23.75, 25.25, 27, 29, 31, 33, 35, 37}
                Dim yHead2() As String = New String() {"Incr", "Total", "Incr", "Total", "Inlet", "Syst", "Size", "Slope", "Up", "Dn", "Up", "Dn", "Up", "Dn"}
                For CursorX = 0 To UBound(xHead2)
                    l = New Label
                    l.FontFamily = New FontFamily("Arial Bold") : l.FontSize = 10
                    l.Content = yHead2(CursorX)
                    l.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    ca = l.DesiredSize
                    ' Second heading row, at 4.5 units, between the short rules at 4 and the units
                    ' row.
                    Canvas.SetTop(l, MarginT + 4.5 * _gridScale - ca.Height * 0.5)
                    Canvas.SetLeft(l, MarginL + (xHead2(CursorX) * _gridScale) - (ca.Width * 0.5))
                    c.Children.Add(l)
                Next
                'Row 3 headings only
                Dim xHead3() As Single = New Single() {5.75, 7.25, 8.75, 10.25, 14.75, 16.25, 17.75, 19.25, 20.75, 22.25, 23.75, 25.25, 27, 29, 31, 33, 35, 37}
                Dim yHead3() As String = New String() {"(" & UnitFeet & ")", "(" & UnitAcre & ")", "(" & UnitAcre & ")", "(C)", "(min)", "(min)", "(" & UnitIntensity & ")",
                                                       "(" & UnitQ & ")", "(" & UnitQ & ")", "(" & UnitVel & ")", "(" & UnitIn & ")", "(%)", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")",
                                                       "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")"
                                                       }
                For CursorX = 0 To UBound(xHead3)
                    l = New Label
                    l.FontFamily = New FontFamily("Arial Bold") : l.FontSize = 10
                    l.Content = yHead3(CursorX)
                    l.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    ca = l.DesiredSize
                    ' The units row sits at 5.5 units, just above the rule at 6 that starts the
                    ' data rows.
                    Canvas.SetTop(l, MarginT + 5.5 * _gridScale - ca.Height * 0.5)
                    Canvas.SetLeft(l, MarginL + (xHead3(CursorX) * _gridScale) - (ca.Width * 0.5))
                    c.Children.Add(l)
                Next

                ' There are 22 data column centres, one for each entry of the array D built per
                ' line. Both lists must keep the same length and order.
                Dim xDat() = New Single() {2.5, 5.75, 7.25, 8.75, 10.25, 11.75, 13.25, 14.75, 16.25, 17.75, 19.25, 20.75, 22.25, 23.75, 25.25, 27, 29, 31, 33, 35, 37, 39}


                Dim LineNumOnPage As Integer = 0        'counter for number of lines on a page
                Dim sLabel As String = ""
                Dim sDebug As String = ""
                Dim PNote As String = ""
                Dim sIncr As Integer = 1
                ' Descending reports step backward, so xl1 is greater than xl2 and the loop counts
                ' down.
                If ReverseRep = True Then sIncr = -1

                For ConnectingScanIndex = xl1 To xl2 Step sIncr           '=============================== Print Line ID Storm Sewer Lines =====================================
                    ' LineNumOnPage counts rows from 1 on each page and sets the row's vertical
                    ' position, whichever direction the line numbers run.
                    LineNumOnPage = LineNumOnPage + 1   'increment result count for page of results

                    ' Lines without an ID are shown as "Line n".
                    If LId(ConnectingScanIndex) = "" Then                 'Add Line Id
                        sLabel = "Line " & ConnectingScanIndex.ToString
                    Else
                        sLabel = LId(ConnectingScanIndex)
                    End If

                    Dim sIter As String
                    If ResultsAreCurrent Then
                        ' Intensity is looked up at the line's Tc for the selected return period.
                        ' Stale results print 0.00 instead.
                        sIter = Format(Intensity(GetReturnPeriodIndex(RtnP), TcTable(ConnectingScanIndex)), "0.00")
                    Else
                        sIter = "0.00"
                    End If

                    Dim sPS As String = ""
                    ' Type 0 shows the rise in inch units. Type 3 shows the top width over the
                    ' bottom width. Other types show rise x span, with a letter suffix for types
                    ' 1, 2 and 4.
                    If LType(ConnectingScanIndex) = 0 Then        'pipe
                        sPS = Format((PRise(ConnectingScanIndex) * InchesPerFt), "0")
                    ElseIf LType(ConnectingScanIndex) = 3 Then
                        If GoMetric Then        'Add width as /unitfeet to one decimal spot too many
                            sPS = Format(PSpan(ConnectingScanIndex) + InSx(ConnectingScanIndex) * PRise(ConnectingScanIndex) * 2.0!, "0.0##") & Chr(134) & vbCr & Format(PSpan(ConnectingScanIndex), "0.0##")
                        Else
                            ' Top width is span plus twice InSx times rise. With span 4, InSx 2
                            ' and rise 1.5 this gives 4+2*1.5*2 = 10, printed "10.0", then the
                            ' footnote mark, a line break and "4.0".
                            sPS = Format(PSpan(ConnectingScanIndex) + InSx(ConnectingScanIndex) * PRise(ConnectingScanIndex) * 2.0!, "0.0#") & Chr(134) & vbCr & Format(PSpan(ConnectingScanIndex), "0.0#")
                        End If
                    Else
                        sPS = Format(PRise(ConnectingScanIndex) * InchesPerFt, "0") & "x" & Format(PSpan(ConnectingScanIndex) * InchesPerFt, "0")
                        Select Case LType(ConnectingScanIndex)
                            Case 1 'Rect
                                sPS = sPS & "r"
                            Case 2 'Ellip
                                sPS = sPS & "e"
                            Case 4 'Arch
                                sPS = sPS & "a"
                        End Select
                    End If
                    ' When BaseNodeCount is above 1, the count is appended to the size, as in "
                    ' (3b)".
                    If BaseNodeCount(ConnectingScanIndex) > 1 Then sPS = sPS & " (" & Format(BaseNodeCount(ConnectingScanIndex), "0") & "b)"

                    Dim sAQCap As String = ""
                    ' A negative SLInv value prints "n/a" in place of the capacity.
                    If SLInv(ConnectingScanIndex) < 0 Then                            'Mark Energy balance failures
                        sAQCap = "n/a"
                    Else
                        sAQCap = Format(QCap(ConnectingScanIndex), UnitFormat)
                    End If

                    Dim xc As Single = 0.0! : Dim xQ As String = ""           'xc = Runoff coefficient, xQ = flag for Adjusted C Return Interval
                    ' RC times Cf is capped at 1. For example, RC 0.9 with Cf 1.25 gives 1.125,
                    ' which is capped to 1.0. The incremental C x A is then Area*1.0 with a
                    ' footnote mark, and sDebug adds the matching note for this page.
                    xc = (RC(ConnectingScanIndex) * Coefficients(GetReturnPeriodIndex(RtnP)))
                    If xc > 1.0! Then                           'Adjust coefficient C for frequency correction factor Cf
                        xc = 1.0!
                        xQ = Format((Area(ConnectingScanIndex) * xc), UnitFormat) & Chr(185) 'Add Cf foot note flag
                        sDebug = Chr(185) & "C x Cf = 1.0 "
                    Else
                        xQ = Format((Area(ConnectingScanIndex) * xc), UnitFormat)
                    End If

                    Dim sLine As String = ""
                    If IsDiversion(ConnectingScanIndex) = True Then
                        sLine = ConnectingScanIndex.ToString & "d"        'Add diversion flag
                    Else
                        sLine = ConnectingScanIndex.ToString
                    End If

                    Dim sQP As String
                    ' Only type 7 inlets with overtopping on, a positive weir length and positive
                    ' Qby add Qby to the pipe flow. This also sets the page's overtopping
                    ' footnote.
                    If Inltype(ConnectingScanIndex) = 7 And WeirOvertop(ConnectingScanIndex) = 1 And WeirLen(ConnectingScanIndex) > 0.0! And Qby(ConnectingScanIndex) > 0.0! Then      'Overtopping flow
                        sQP = Format((QCh(ConnectingScanIndex) + Qby(ConnectingScanIndex)), UnitFormat) & ChrW(7488)             'add overtopping flag to pipe flow
                        PNote = " " & ChrW(7488) & " Includes overtopping flow" 'Footnote overtopping flow
                    Else
                        sQP = Format(QCh(ConnectingScanIndex), UnitFormat)
                    End If

                    ' The order of D matches the headings from left to right. Velocity is the mean
                    ' of VUp and VDn, and slope is SLInv shown as a percentage.
                    Dim D() As String = New String() {sLabel, Format(ReachLengths(ConnectingScanIndex), FormatL(ReachLengths(ConnectingScanIndex))), Format(Area(ConnectingScanIndex), "0.000"), Format(SumA(ConnectingScanIndex), "0.000"), Format(RC(ConnectingScanIndex), "0.00"),
                        xQ, Format(SumCA(ConnectingScanIndex), UnitFormat), Format(InTm(ConnectingScanIndex), "0.0"), Format(TcTable(ConnectingScanIndex), UnitFormat),
                        sIter, sQP, sAQCap, Format((VUp(ConnectingScanIndex) + VDn(ConnectingScanIndex)) * 0.5, UnitFormat), sPS, Format(SLInv(ConnectingScanIndex) * 100.0!, "0.00"),
                        Format(InvU(ConnectingScanIndex), UnitFormat), Format(InvD(ConnectingScanIndex), UnitFormat),
                        Format(HgUp(ConnectingScanIndex), UnitFormat), Format(HgDn(ConnectingScanIndex), UnitFormat),
                        Format(EndElevations(ConnectingScanIndex), UnitFormat), Format(GroundElevationDown(ConnectingScanIndex), UnitFormat), sLine}

                    For CursorX = 0 To UBound(xDat)
                        l = New Label
                        l.FontFamily = New FontFamily("Arial") : l.FontSize = 10
                        l.Content = D(CursorX)
                        l.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        ca = l.DesiredSize
                        ' The row centre is at 5.5 plus the row count, the same y the shading
                        ' bands use.
                        Canvas.SetTop(l, MarginT + ((5.5 + (LineNumOnPage)) * _gridScale) - ca.Height * 0.5)
                        Canvas.SetLeft(l, MarginL + (xDat(CursorX) * _gridScale) - (ca.Width * 0.5))
                        c.Children.Add(l)
                    Next
                Next

                'Here goes Notes for Report
                '----------------------------------------------------------------------------------------------
                Dim sNote As String = "Notes:"
                ' The notes are assembled per page, because sDebug and PNote are reset at the top
                ' of each page loop.
                If RtnP > 0 Then sNote = sNote & " IDF File = " & IdfFilename & ", Return Period = " & RtnP.ToString & "-yrs."
                Dim qCf As Single = Coefficients(GetReturnPeriodIndex(RtnP)) 'dif val than Calc Table RetCf
                If qCf <> 1.0! And RtnP > 0 Then sNote = sNote & "  Freq. Correction Factor (Cf) of " &
            Format(qCf, "0.00") & " applied to runoff. " & sDebug ' Add note about adjusted C x A values 
                If UseInletCaptured Then sNote = sNote & "  Total Qs limited to inlet captured flows."
                If SupressTc Then sNote = sNote & "  Pipe travel time suppressed."
                ' Stale results replace the notes built so far. The legend text below is still
                ' appended after it.
                If ResultsAreCurrent = False Then sNote = "* Results NOT current with inputs."
                If LastLineNo = 0 Then sNote = ""  'No lines to Report
                'check for rectangular conduits in array
                For CursorX = xl1 To xl2 Step sIncr
                    Select Case LType(CursorX)
                        Case 1, 2, 4 'Rectangular, Elliptical or Arch
                            sNote = sNote & "  r = rectangular e = elliptical a = arch"
                            Exit For
                        Case Else
                    End Select
                Next
                For CursorX = xl1 To xl2 Step sIncr   'check for open channel conduits in array
                    Select Case LType(CursorX)
                        Case 3 'open channel Ditch
                            sNote = sNote & " " & Chr(134) & " Open Channel Size (top/bottom) in (" & UnitFeet & ")"
                            Exit For
                        Case Else
                    End Select
                Next
                For CursorX = xl1 To xl2 Step sIncr   'check for diversion conduits in array
                    If IsDiversion(CursorX) = True Then
                        ' The diversion note names the mate of the first diversion found on the
                        ' page.
                        sNote = sNote & "  d - Diverts to Line " & DivMateLine(CursorX).ToString
                        Exit For
                    End If
                Next
                sNote = sNote & " " & PNote 'display Note for overtopping flow if needed
                l = New Label
                l.FontFamily = New FontFamily("Arial")
                l.FontSize = 10
                l.Content = sNote
                l.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                ca = l.DesiredSize
                ' 29.5 units is the middle of the band between the last rule and the bottom
                ' border.
                Canvas.SetTop(l, MarginT + 29.5 * _gridScale - ca.Height * 0.5)         'Place at 1/2 way bwtn bottom of table and border
                Canvas.SetLeft(l, MarginL + 1)
                c.Children.Add(l)

                'Add project file name below table
                If SwsFilename <> "" Then
                    l = New Label   'Note
                    l.FontFamily = New FontFamily("Arial Italic") : l.FontSize = 8
                    l.Content = "Project File: " & SwsFilename
                    l.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    ca = l.DesiredSize
                    Canvas.SetTop(l, MarginT + 29.5 * _gridScale - ca.Height * 0.5)
                    ' The project file name is right-aligned on the same row as the notes.
                    Canvas.SetLeft(l, MarginL + (40 * _gridScale) - ca.Width)
                    c.Children.Add(l)
                End If

                ' The watermark is added before the transform, so it turns with the rest of the
                ' canvas.
                If Not My.Settings.IsReg Then AddWatermark(c) 'Add watermark if not registered

                'Scale canvas to rotate properly 
                Dim transGroup As New System.Windows.Media.TransformGroup()


                'rotate the canvas
                Dim myRotateTransform As New System.Windows.Media.RotateTransform()
                ' Rotating -90° maps (x, y) to (y, -x), and the translate then adds the canvas
                ' height. A point drawn at (x, y) lands at (y, 1056 − x), so the 11-inch page
                ' height serves as the drawing's width.
                myRotateTransform.Angle = -90
                transGroup.Children.Add(myRotateTransform)

                Dim translateTransform = New System.Windows.Media.TranslateTransform()
                translateTransform.X = 0
                translateTransform.Y = c.Height

                transGroup.Children.Add(translateTransform)

                c.RenderTransform = transGroup


                Dim pc As New PageContent
                ' PageContent takes its FixedPage through IAddChild.AddChild.
                CType(pc, System.Windows.Markup.IAddChild).AddChild(pg)
                MyReport.Pages.Add(pc)
                ' PageNo is shared class state and grows by one per page, added to any value it
                ' already had.
                PageNo += 1

                If ReverseRep = True Then           'back track results for descending report
                    ' With 50 lines the pages run 50–29, then xl1=28 and xl2=7, then 6–1.
                    xl1 = xl2 - 1                   'Start on line after
                    xl2 = xl1 - Lpp + 1             'reverse: assume for 1st page xl1= 240, xl2= 219, lpp= 22
                    If xl2 < 1 Then xl2 = 1         'trim start to 1
                Else
                    xl1 = xl2 + 1                   'trim forward to LastLineNo
                    ' With 50 lines, after page 0 the range becomes 23–44. After page 1, xl2 is
                    ' 66, which is clipped to 50.
                    xl2 = ((pn + 1) * Lpp) + Lpp      'move
                    If xl2 > LastLineNo Then xl2 = LastLineNo    'trim start to LastLineNo
                End If
            Next

        Catch ex As Exception
            ' The error message is shown, and the report keeps whatever pages were built before
            ' the failure.
            MsgBox(ex.Message)
        Finally
        End Try
    End Sub
End Class
