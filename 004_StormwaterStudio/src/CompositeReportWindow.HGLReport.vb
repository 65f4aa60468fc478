' Renders hydraulic and energy grade line results as a paged table in the window's fixed document,
' with one FixedPage for each group of up to 22 lines. BuildHGLReport walks the line indices
' upward, or downward when ReverseRep is set. Each page gets a title block, a ruled grid with
' column headings, one row of formatted values per line, and a notes line whose legend depends on
' markers found in that page's rows. Positions are in _gridScale units from MarginL and MarginT,
' drawn landscape and then rotated onto a portrait page. The per-line arrays for indices 1 to
' LastLineNo must be filled first; class-level drawing fields such as sData, CurrentX and
' gridLines are reused, and the method appends to MyReport and PageNo.
Option Strict Off
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Globalization


Partial Class CompositeReportWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Builds every page of the table and adds it to MyReport. Any exception ends the build and
    ''' shows its message, and pages already added stay in the document.
    ''' </summary>
    Sub BuildHGLReport()
        Try
            'Hyd Gradline Report

            '8.5"x11" inches is landscape
            Dim ps As Object = New System.Windows.Size(816, 1056)

            Dim Lpp As Integer
            Dim LineNo As Integer = 0
            ' Rows per page. As an Object its arithmetic below is also resolved at run time.
            Dim LineCount As Object = 22
            Dim p, Strt As Integer
            Dim LC As Integer

            p = 0
            Strt = 0
            ' LC is the first line index of the current page and Lpp the last; each page's row
            ' loop steps from LC to Lpp.
            LC = 1
            Lpp = LineCount
            ' Clamps the first page's end, so a report of 10 lines prints rows 1 to 10.
            If Lpp > LastLineNo Then Lpp = LastLineNo
            ' In reverse order the first page starts at the last line and runs down 22 lines. With
            ' 50 lines it covers 50 down to 29; with 15 lines the end is clamped to 1.
            If ReverseRep Then
                LC = LastLineNo
                Lpp = LastLineNo - LineCount + 1
                If Lpp < 1 Then Lpp = 1
            End If

            ' Page count is LastLineNo / LineCount rounded up. For 50 lines, Fix(2.27) gives 2,
            ' and since 2 * 22 = 44 < 50 a third page is added. With no lines the count is 0 and
            ' no page is built.
            LineNo = Fix(LastLineNo / LineCount)
            If (LineNo * LineCount) < LastLineNo Then LineNo = LineNo + 1

            For p = 0 To LineNo - 1
                Dim LF As String 'label formatting
                Dim LFCmt, LFCmtC, LFL, LFLC As String

                ' Legend fragments for the notes line are reset per page, so the notes only
                ' explain markers set by this page's rows.
                LFCmt = ""
                LFCmtC = ""
                LF = ""
                LFL = ""
                LFLC = ""

                ' The paginator size must be set here because the canvas size is read back from it
                ' below.
                MyReport.DocumentPaginator.PageSize = ps

                'report pages
                Dim page As FixedPage = New FixedPage()
                page.Width = ps.Width
                page.Height = ps.Height

                'children

                Dim pagecanvas As Canvas = New Canvas()
                pagecanvas.Width = MyReport.DocumentPaginator.PageSize.Width
                pagecanvas.Height = MyReport.DocumentPaginator.PageSize.Height
                page.Children.Add(pagecanvas)

                Dim l As Controls.Label = New Controls.Label()
                l.Foreground = System.Windows.Media.Brushes.Black
                l.FontFamily = New System.Windows.Media.FontFamily("Arial")
                l.FontSize = 24
                l.Content = "Energy Grade Line Calculations"
                ' An asterisk on the title marks results that are out of date with the inputs.
                If ResultsAreCurrent = False Then
                    l.Content = l.Content & "*"
                End If
                Canvas.SetTop(l, MarginT)
                ' The title and product name start a quarter grid unit left of the table. The
                ' project name and date end a quarter unit past its right edge at 40 units.
                Canvas.SetLeft(l, MarginL - 0.25 * _gridScale)
                pagecanvas.Children.Add(l)

                l = New Controls.Label()
                l.FontSize = 10
                l.Content = "Project Name: " & ProjTitle
                ' Measuring against unbounded space yields the label's natural size, which is
                ' needed to right-align it: its left is the right edge minus its width.
                l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim lsize As Size = l.DesiredSize
                Canvas.SetTop(l, MarginT)
                Canvas.SetLeft(l, MarginL + 40 * _gridScale - lsize.Width + 0.25 * _gridScale)
                pagecanvas.Children.Add(l)

                l = New Controls.Label()
                l.FontSize = 10
                l.Content = ProdName & AppVersion
                l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lsize = l.DesiredSize
                ' Subtracting half the measured height centres the text on 1.7 grid units down.
                ' Every centred label below uses the same pattern, with half the width for
                ' horizontal centring.
                Canvas.SetTop(l, MarginT + 1.7 * _gridScale - lsize.Height * 0.5)
                Canvas.SetLeft(l, MarginL - 0.25 * _gridScale)
                pagecanvas.Children.Add(l)

                l = New Controls.Label()
                l.FontSize = 10
                l.Content = DateString
                l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lsize = l.DesiredSize
                Canvas.SetTop(l, MarginT + 1.5 * _gridScale - lsize.Height * 0.5)
                Canvas.SetLeft(l, MarginL + 40 * _gridScale - lsize.Width + 0.25 * _gridScale)
                pagecanvas.Children.Add(l)

                ' A light gray stroke one grid unit thick makes each horizontal line paint a band
                ' one row tall, shading alternate rows.
                gridLines = New System.Windows.Shapes.Path()
                gridLines.Stroke = New SolidColorBrush(System.Windows.Media.Color.FromRgb(235, 235, 235))
                gridLines.StrokeThickness = _gridScale

                sData = ""

                ' Row n is centred at 5.5 + n units, so a band at 5.5 + CursorX covers even rows
                ' only. The test drops bands past the last line: with 50 lines the third page
                ' holds 6 rows and gets bands on rows 2, 4 and 6.
                For CursorX = 2 To LineCount Step 2
                    If (p * LineCount + CursorX) <= LastLineNo Then
                        'horz ru
                        CurrentX = MarginL
                        CurrentY = MarginT + (5.5 + CursorX) * _gridScale
                        EndX = CurrentX + 40 * _gridScale
                        ' In path markup, M moves to a point and H draws horizontally to an x.
                        ' Invariant culture keeps a period as the decimal point, so Geometry.Parse
                        ' reads the numbers under any locale.
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                    End If
                Next
                gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
                pagecanvas.Children.Add(gridLines)

                gridLines = New System.Windows.Shapes.Path()
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1

                sData = ""
                'page boundaries
                CurrentX = MarginL
                ' The outer frame runs from 2.25 to 30 units down and 40 units across, drawn as
                ' one run of H and V segments back to the start.
                CurrentY = MarginT + 2.25 * _gridScale
                EndX = CurrentX + 40 * _gridScale
                EndY = CurrentY + 27.75 * _gridScale
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

                gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
                pagecanvas.Children.Add(gridLines)

                gridLines = New System.Windows.Shapes.Path()
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1

                sData = ""
                'across four cells, top of column labels
                CurrentX = MarginL
                ' This rule at 6 units closes the heading area above the first data row.
                CurrentY = MarginT + 6 * _gridScale
                EndX = CurrentX + 40 * _gridScale
                EndY = CurrentY
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)

                'across upstream/downstream cells, top of title
                CurrentX = MarginL + 5.5 * _gridScale
                CurrentY = MarginT + 3.75 * _gridScale
                EndX = MarginL + 17.5 * _gridScale
                EndY = CurrentY
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)

                CurrentX = MarginL + 19 * _gridScale
                CurrentY = MarginT + 3.75 * _gridScale
                EndX = MarginL + 40 * _gridScale
                EndY = CurrentY
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)

                CurrentX = MarginL
                ' This rule at 29 ends the table body above the notes line at 29.5.
                CurrentY = MarginT + 29 * _gridScale
                EndX = CurrentX + 40 * _gridScale
                EndY = CurrentY
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)

                ' Full-height dividers from 2.25 to 29 bound the column groups and the line
                ' number, size and flow columns.
                Dim VertLineX() As Single = {1.5, 4, 5.5, 17.5, 19, 31, 34}
                'vert ru
                For CursorX = 0 To UBound(VertLineX)
                    'vert ru
                    CurrentX = MarginL + VertLineX(CursorX) * _gridScale
                    CurrentY = MarginT + 2.25 * _gridScale
                    EndY = CurrentY + 26.75 * _gridScale
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                Next

                ' Narrow dividers start at 3.75, below the group headings, so each heading spans
                ' all its columns.
                Dim NarrVertLineX() As Single = {7.5, 9, 10.5, 12.5, 14, 15.5, 21, 22.5, 24, 26, 27.5, 29, 32.5, 36, 38}
                'vert narrow ru
                For CursorX = 0 To UBound(NarrVertLineX)
                    'vert narrow ru
                    CurrentX = MarginL + NarrVertLineX(CursorX) * _gridScale
                    CurrentY = MarginT + 3.75 * _gridScale
                    EndY = MarginT + 29 * _gridScale
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                Next

                gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
                pagecanvas.Children.Add(gridLines)

                'make Labels for section headings (upstream and downstream)
                Dim CLX() As Single = {11.5, 25, 32.5, 37}
                Dim CSectionLables() As String = {"Downstream", "Upstream", "Pipe", "Junction"}

                For CursorX = 0 To UBound(CLX)
                    l = New Controls.Label()
                    l.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    l.FontSize = 12
                    l.Content = CSectionLables(CursorX)
                    l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lsize = l.DesiredSize
                    Canvas.SetTop(l, MarginT + 3 * _gridScale - lsize.Height * 0.5)
                    Canvas.SetLeft(l, MarginL + CLX(CursorX) * _gridScale - lsize.Width * 0.5)
                    pagecanvas.Children.Add(l)
                Next

                'special for LINE LENGTH label
                Dim rotate As New System.Windows.Media.RotateTransform
                l = New Controls.Label()
                l.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                l.FontSize = 11
                l.Content = "Length"
                l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lsize = l.DesiredSize
                ' With the -90 degree render transform about the label's top-left, the text reads
                ' upward from Canvas.Top. Adding its width moves its upper end to about 3.125
                ' units. Its height becomes its horizontal extent, so half the height centres it
                ' at 18.25, between the dividers at 17.5 and 19.
                Canvas.SetTop(l, MarginT + 3.125 * _gridScale + lsize.Width - lsize.Height * 0.5)
                Canvas.SetLeft(l, MarginL + 18.25 * _gridScale - lsize.Height * 0.5)

                rotate = New System.Windows.Media.RotateTransform
                rotate.Angle = -90
                l.RenderTransform = rotate
                pagecanvas.Children.Add(l)

                'make label for LINE NO, LINE SIZE, Q.
                Dim CLX1() As Single = {0.75, 2.75, 4.75}
                ' vbCr splits these headings onto two lines. They are centred at 3.75 in cells
                ' that have no 3.75 rule.
                Dim CHeading1() As String = {"Line" & vbCr & "No", "Line" & vbCr & "Size", "Q"}
                For CursorX = 0 To UBound(CLX1)
                    l = New Controls.Label()
                    l.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    l.FontSize = 11
                    l.Content = CHeading1(CursorX)
                    l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lsize = l.DesiredSize
                    Canvas.SetTop(l, MarginT + 3.75 * _gridScale - lsize.Height * 0.5)
                    Canvas.SetLeft(l, MarginL + CLX1(CursorX) * _gridScale - lsize.Width * 0.5)
                    pagecanvas.Children.Add(l)
                Next

                'make labels for column titles
                Dim CLX2() As Single = {6.5, 8.25, 9.75, 11.5, 13.25, 14.75, 16.5, 20, 21.75, 23.25, 25, 26.75, 28.25, 30, 31.75, 33.25, 35, 37, 39}
                Dim CHeading2() As String = {"Invert" & vbCr & "Elev", "Depth", "Area", "HGL" & vbCr & "Elev", "Vel", "Vel" & vbCr & "Head", "EGL" & vbCr & "Elev", "Invert" & vbCr & "Elev", "Depth", "Area", "HGL" & vbCr & "Elev", "Vel", "Vel" & vbCr & "Head", "EGL" & vbCr & "Elev", "n" & vbCr & "Value", "Enrgy" & vbCr & "Loss", "HGLa" & vbCr & "Elev", "EGLa" & vbCr & "Elev", "Enrgy" & vbCr & "Loss"}

                For CursorX = 0 To UBound(CLX2)
                    l = New Controls.Label()
                    l.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    l.FontSize = 10
                    l.Content = CHeading2(CursorX)
                    l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lsize = l.DesiredSize
                    Canvas.SetTop(l, MarginT + 4.5 * _gridScale - lsize.Height * 0.5)
                    Canvas.SetLeft(l, MarginL + CLX2(CursorX) * _gridScale - lsize.Width * 0.5)
                    pagecanvas.Children.Add(l)
                Next

                Dim CLX3() As Single = {2.75, 4.75, 6.5, 8.25, 9.75, 11.5, 13.25, 14.75, 16.5, 18.25, 20, 21.75, 23.25, 25, 26.75, 28.25, 30, 31.75, 33.25, 35, 37, 39}
                ' Unit captions line up with CLX3. The n value column at 31.75 gets a blank entry
                ' because Manning's n has no unit.
                Dim CHeading3() As String = {"(" & UnitIn & ")", "(" & UnitQ & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitArea & ")", "(" & UnitFeet & ")", "(" & UnitVel & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitArea & ")", "(" & UnitFeet & ")", "(" & UnitVel & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", " ", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")"}

                For CursorX = 0 To UBound(CLX3)
                    l = New Controls.Label()
                    l.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    l.FontSize = 10
                    l.Content = CHeading3(CursorX)
                    l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lsize = l.DesiredSize
                    Canvas.SetTop(l, MarginT + 5.5 * _gridScale - lsize.Height * 0.5)
                    Canvas.SetLeft(l, MarginL + CLX3(CursorX) * _gridScale - lsize.Width * 0.5)
                    pagecanvas.Children.Add(l)
                Next

                'report data
                Dim CLX4() As Single = {0.75, 2.75, 4.75, 6.5, 8.25, 9.75, 11.5, 13.25, 14.75, 16.5, 18.25, 20, 21.75, 23.25, 25, 26.75, 28.25, 30, 31.75, 33.25, 35, 37, 39}

                ' XX counts rows already drawn on the page and sets each row's height at 5.5 + XX
                ' units. XX1 is the step direction, -1 for a reverse report.
                Dim XX, XX1 As Integer
                XX = 0
                XX1 = 1
                If ReverseRep = True Then XX1 = -1
                For ConnectingScanIndex = LC To Lpp Step XX1
                    Dim switchDepth As Single

                    XX = XX + 1
                    Dim Dsz As String = ""

                    ' Type 0 prints one dimension: rise times InchesPerFt, rounded to a whole
                    ' number.
                    If LType(ConnectingScanIndex) = 0 Then
                        Dsz = Format(PRise(ConnectingScanIndex) * InchesPerFt, "0")
                    ElseIf LType(ConnectingScanIndex) = 3 Then
                        If GoMetric Then
                            ' Open channels show top width over bottom width. Span 4, side slope 2
                            ' and rise 1.5 give 4 + 2 * 1.5 * 2 = 10, printed "10.0" over "4.0";
                            ' metric allows a third decimal.
                            Dsz = Format(PSpan(ConnectingScanIndex) + InSx(ConnectingScanIndex) * PRise(ConnectingScanIndex) * 2, "0.0##") & Chr(134) & vbCr &
                                  Format(PSpan(ConnectingScanIndex), "0.0##")
                        Else
                            Dsz = Format(PSpan(ConnectingScanIndex) + InSx(ConnectingScanIndex) * PRise(ConnectingScanIndex) * 2, "0.0#") & Chr(134) & vbCr &
                                  Format(PSpan(ConnectingScanIndex), "0.0#")
                        End If
                    Else '4-lines
                        ' Other types print rise by span, each times InchesPerFt, with r, e or a
                        ' appended for types 1, 2 and 4.
                        Dsz = Format(PRise(ConnectingScanIndex) * InchesPerFt, "0") & "x" &
                               Format(PSpan(ConnectingScanIndex) * InchesPerFt, "0")
                        Select Case LType(ConnectingScanIndex)
                            Case 1
                                Dsz = Dsz & "r"
                            Case 2
                                Dsz = Dsz & "e"
                            Case 4
                                Dsz = Dsz & "a"
                        End Select
                    End If
                    'add BaseNodeCount to pipe size
                    If BaseNodeCount(ConnectingScanIndex) > 1 Then Dsz = Dsz & " (" & Format(BaseNodeCount(ConnectingScanIndex), "0") & "b)"

                    Dim sD1, sFlag As String
                    sD1 = ""
                    sFlag = ""
                    sD1 = Format(DepD(ConnectingScanIndex), UnitFormat)
                    ' Depths are truncated to thousandths before the equality tests, so 1.2346 and
                    ' 1.2341 both compare as 1.234.
                    switchDepth = Fix(DepD(ConnectingScanIndex) * 1000) / 1000
                    Dim yn, Yc, Ys As Single
                    yn = Fix(NDepth(ConnectingScanIndex) * 1000) / 1000
                    Yc = Fix(DischargeCoeff(ConnectingScanIndex) * 1000) / 1000
                    Ys = switchDepth
                    ' Case order decides the flag. A depth equal to critical is flagged critical
                    ' even if it also equals normal depth, and Is < Yc is reached only when it
                    ' matches neither.
                    Select Case Ys
                        Case Yc
                            sFlag = Chr(185)
                            LFCmt = Chr(185) & " Critical depth."
                        Case yn
                            sFlag = Chr(179)
                            LF = Chr(179) & " Normal depth."
                        Case Is < Yc
                            sFlag = Chr(135)
                            LFL = Chr(135) & " Supercritical."
                        Case Else
                            sFlag = ""
                    End Select
                    sD1 = Format(DepD(ConnectingScanIndex), UnitFormat)
                    ' The marker is added only to a positive depth, but the legend fragment above
                    ' is set whenever a case matches.
                    If DepD(ConnectingScanIndex) > 0 Then sD1 = sD1 & sFlag
                    Dim sU1 As String
                    sU1 = Format(DepU(ConnectingScanIndex), UnitFormat)
                    switchDepth = Fix(DepU(ConnectingScanIndex) * 1000) / 1000
                    yn = Fix(NDepth(ConnectingScanIndex) * 1000) / 1000
                    Yc = Fix(DischargeCoeff(ConnectingScanIndex) * 1000) / 1000
                    Ys = switchDepth
                    ' Upstream depth is checked only against critical depth. It uses its own
                    ' marker and needs current results and a positive depth.
                    If Ys = Yc And ResultsAreCurrent And DepU(ConnectingScanIndex) > 0 Then
                        sU1 = sU1 & Chr(178)
                        LFCmtC = Chr(178) & " Critical depth."

                    End If

                    Dim sHgja As String = ""
                    sHgja = Format(HgJa(ConnectingScanIndex), UnitFormat)
                    ' The "ic" suffix needs ICCheck on, an inlet type of 7 and an inlet control
                    ' flag for the line.
                    If ICCheck And Inltype(ConnectingScanIndex) = 7 Then
                        If InlControl(ConnectingScanIndex) Then
                            sHgja = sHgja + "ic"
                            LFLC = " ic Inlet Control "
                        End If
                    End If
                    'add Divert Flag
                    Dim DivLineSt As String
                    ' A "d" after the line number marks a diversion; the notes name its mate line.
                    If IsDiversion(ConnectingScanIndex) Then
                        DivLineSt = ConnectingScanIndex.ToString & "d"
                    Else
                        DivLineSt = ConnectingScanIndex.ToString
                    End If

                    ' Values must follow the CLX4 column order. The pipe energy loss is EgU minus
                    ' EgD, and the junction loss is EgJa minus EgU. Length is formatted by
                    ' FormatL, which picks its pattern from the length itself.
                    Dim row() As String = {DivLineSt, Dsz, Format(QCh(ConnectingScanIndex), UnitFormat),
                                           Format(InvD(ConnectingScanIndex), UnitFormat), sD1,
                                           Format(ArDn(ConnectingScanIndex), UnitFormat),
                                           Format(HgDn(ConnectingScanIndex), UnitFormat), Format(VDn(ConnectingScanIndex), UnitFormat),
                                           Format(HvDn(ConnectingScanIndex), UnitFormat), Format(EgD(ConnectingScanIndex), UnitFormat),
                                           Format(ReachLengths(ConnectingScanIndex), FormatL(ReachLengths(ConnectingScanIndex))),
                                           Format(InvU(ConnectingScanIndex), UnitFormat), sU1,
                                           Format(ArUp(ConnectingScanIndex), UnitFormat), Format(HgUp(ConnectingScanIndex), UnitFormat),
                                           Format(VUp(ConnectingScanIndex), UnitFormat), Format(HvUp(ConnectingScanIndex), UnitFormat),
                                           Format(EgU(ConnectingScanIndex), UnitFormat), Format(ManningN(ConnectingScanIndex), "0.000"),
                                           Format(EgU(ConnectingScanIndex) - EgD(ConnectingScanIndex), "0.000"), sHgja,
                                           Format(EgJa(ConnectingScanIndex), UnitFormat), Format(EgJa(ConnectingScanIndex) - EgU(ConnectingScanIndex), UnitFormat)}

                    For CursorX = 0 To UBound(CLX4)
                        l = New Controls.Label()
                        l.FontFamily = New System.Windows.Media.FontFamily("Arial")
                        l.FontSize = 10
                        l.Content = row(CursorX)
                        l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        lsize = l.DesiredSize
                        Canvas.SetTop(l, MarginT + (5.5 + XX) * _gridScale - lsize.Height * 0.5)
                        Canvas.SetLeft(l, MarginL + CLX4(CursorX) * _gridScale - lsize.Width * 0.5)
                        pagecanvas.Children.Add(l)
                    Next
                Next

                Dim LFZ As String
                ' Notes begin with the return period when RtnP is positive, then list the legend
                ' fragments collected from this page's rows.
                If RtnP > 0 Then LFZ = "Notes: Return Period = " & RtnP.ToString & "-yrs. " & LFCmt & " " & LFCmtC & " " & LF & " " & LFL & " " & LFLC Else LFZ = "Notes: " & LFCmt & " " & LFCmtC & " " & LF & " " & LFL & " " & LFLC
                ' Stale results replace the whole notes text with this warning. The shape and
                ' diversion legends below are still appended.
                If ResultsAreCurrent = False Then LFZ = "Results are NOT current with inputs."
                If LastLineNo = 0 Then LFZ = ""

                ' Each of the three scans repeats the page's row range and exits at its first
                ' match, so each legend appears at most once per page.
                For ConnectingScanIndex = LC To Lpp Step XX1
                    Select Case LType(ConnectingScanIndex)
                        Case 1, 2, 4
                            LFZ = LFZ + "  r = rectangular e = elliptical a = arch"
                            Exit For
                    End Select
                Next
                For ConnectingScanIndex = LC To Lpp Step XX1
                    Select Case LType(ConnectingScanIndex)
                        Case 3
                            LFZ = LFZ + " " & Chr(134) & " Open Channel Size (top/bottom) in (" & UnitFeet & ")"
                            Exit For
                    End Select
                Next
                ' check for diversion notes
                For ConnectingScanIndex = LC To Lpp Step XX1
                    If IsDiversion(ConnectingScanIndex) Then
                        ' Only the first diverting line on the page has its mate named.
                        LFZ = LFZ & "  d - Diverts to Line " & DivMateLine(ConnectingScanIndex).ToString
                        Exit For
                    End If
                Next
                l = New Controls.Label()
                l.FontFamily = New System.Windows.Media.FontFamily("Arial")
                l.FontSize = 10
                l.Content = LFZ
                l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lsize = l.DesiredSize
                Canvas.SetTop(l, MarginT + 29.5 * _gridScale - lsize.Height * 0.5)
                Canvas.SetLeft(l, MarginL + 1)
                pagecanvas.Children.Add(l)

                If SwsFilename <> "" Then
                    l = New Controls.Label()
                    l.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                    l.FontSize = 8
                    l.Content = "Project File: " & SwsFilename
                    l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lsize = l.DesiredSize
                    ' The project file name shares the notes baseline and is right-aligned to the
                    ' table edge at 40 units.
                    Canvas.SetTop(l, MarginT + 29.5 * _gridScale - lsize.Height * 0.5)
                    Canvas.SetLeft(l, MarginL + 40 * _gridScale - lsize.Width)
                    pagecanvas.Children.Add(l)
                End If

                ' Pages get a watermark while the registration setting is false.
                If My.Settings.IsReg = False Then
                    AddWatermark(pagecanvas)
                End If

                ' The table was drawn in landscape coordinates. Rotating by -90 and then shifting
                ' down by the canvas height (1056) maps a point (x, y) to (y, 1056 - x), so it
                ' fits the portrait page reading bottom to top.
                Dim CanvasT As New TransformGroup()
                Dim rotateT As New System.Windows.Media.RotateTransform()
                rotateT.Angle = -90
                CanvasT.Children.Add(rotateT)
                Dim translateT As TranslateTransform = New TranslateTransform()
                translateT.X = 0
                translateT.Y = pagecanvas.Height
                CanvasT.Children.Add(translateT)
                pagecanvas.RenderTransform = CanvasT

                Dim pagecontent As Object = New PageContent()

                ' A FixedPage enters the document through PageContent, added via its IAddChild
                ' interface.
                CType(pagecontent, IAddChild).AddChild(page)

                MyReport.Pages.Add(pagecontent)
                ' PageNo is a class-level counter that keeps counting across report builds.
                PageNo = PageNo + 1

                ' Next page range. Reverse with 50 lines goes from 28 to 7, then from 6 to 1.
                ' Forward gives 23 to 44, then 45 to 66, clamped to 50.
                If ReverseRep Then
                    LC = Lpp - 1
                    Lpp = LC - LineCount + 1
                    If Lpp < 1 Then Lpp = 1
                Else
                    LC = Lpp + 1
                    Lpp = (p + 1) * LineCount + LineCount
                    If Lpp > LastLineNo Then Lpp = LastLineNo
                End If
            Next

        Catch ex As Exception
            ' Only the message is shown; the report keeps whatever pages were finished before the
            ' failure.
            MsgBox(ex.Message)
        Finally

        End Try

    End Sub
End Class
