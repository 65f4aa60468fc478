' Builds the inlet report as fixed pages appended to MyReport, 22 inlet rows per page, in
' ascending line order or, when ReverseRep is set, descending. Each page gets a title block, a
' ruled table drawn from Geometry path-markup strings, two rows of column headings and units, one
' row per line read from arrays indexed by line number, and a notes line built from the rows on
' that page. Positions are given in _gridScale units measured from MarginL and MarginT, with the
' table 40 units wide. Each canvas is rotated a quarter turn before the page is added, so the wide
' table fits the portrait sheet. The ib/ie range set before the loop and advanced after each page
' decides which lines land on which page.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Globalization

Partial Public Class CompositeReportWindow
    Inherits Window


    ''' <summary>
    ''' One pass of the outer loop builds one page. Any exception ends the whole build, and pages
    ''' already added stay in MyReport.
    ''' </summary>
    Sub BuildInletReport()
        Dim pg As FixedPage
        Dim pc As Object
        Dim cv As Canvas
        Dim lb As Label
        Dim sz As Size
        Dim vn As Integer()
        Dim vx, vy As Single()
        Dim vt As String()
        Dim vw As Single()
        Dim vu As String()
        Dim vv As String()
        Dim Vtb As Single()
        Dim Vtu As String()
        Dim t, u As String
        Dim irij, irprt, IRIJu As String
        Dim bw As String
        Dim ib, ie As Integer
        Dim zo As String
        Dim Note2 As String
        Dim ST, DT As String
        Dim I2R, I3R As String
        Dim irp, irn, lrp1 As Integer
        Dim rpg1 As Object
        Dim Lpg1, lrp As Integer

        Try
            Dim RptPgHt As Object
            ' 816 by 1056 device-independent units is 8.5 by 11 inches at WPF's 96 units per inch.
            ' The value is held as Object, so the later .Width and .Height reads are late-bound.
            RptPgHt = New Size(816, 1056)
            Lpg1 = 0
            ' Rows per page. The stripe loop and the per-page range updates below rely on this
            ' same value.
            rpg1 = 22
            lrp = 0
            lrp1 = 0
            ' Forward order: the first page covers 1 to min(22, LastLineNo).
            ib = 1
            ie = rpg1
            If ie > LastLineNo Then ie = LastLineNo
            ' Reverse order starts at the last line and counts down. For example, LastLineNo = 50
            ' gives a first page of 50 down to 29.
            If ReverseRep = True Then
                ib = LastLineNo
                ie = LastLineNo - rpg1 + 1
                If ie < 1 Then ie = 1
            End If
            ' Rounds the page count up. For 50 lines, Fix(2.27) = 2, and 2 * 22 = 44 < 50, so
            ' there are 3 pages. With 0 lines there are 0 pages and nothing is added.
            Lpg1 = Fix(LastLineNo / rpg1)
            If Lpg1 * rpg1 < LastLineNo Then Lpg1 = Lpg1 + 1

            For lrp = 0 To Lpg1 - 1
                MyReport.DocumentPaginator.PageSize = RptPgHt

                pg = New FixedPage
                pg.Width = RptPgHt.Width
                pg.Height = RptPgHt.Height

                cv = New Canvas
                cv.Width = MyReport.DocumentPaginator.PageSize.Width
                cv.Height = MyReport.DocumentPaginator.PageSize.Height

                pg.Children.Add(cv)

                lb = New Label
                lb.Foreground = Brushes.Black
                lb.FontFamily = New FontFamily("Arial")
                lb.FontSize = 24
                lb.Content = "Inlet Report"
                If ResultsAreCurrent = False Then
                    lb.Content = lb.Content & "*"
                End If
                ' Title sits at the top-left, nudged a quarter unit left. The "*" appended above
                ' matches the stale-results note at the bottom.
                Canvas.SetTop(lb, MarginT)
                Canvas.SetLeft(lb, MarginL - 0.25 * _gridScale)
                cv.Children.Add(lb)

                lb = New Label
                lb.FontSize = 10
                lb.Content = "Project Name: " & ProjTitle
                ' Measuring against infinite space gives the label's natural size. Every later
                ' label uses this to right-align or centre itself.
                lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = lb.DesiredSize
                Canvas.SetTop(lb, MarginT)
                ' Right-aligns the project name so its right edge sits at MarginL + 40.25 units.
                Canvas.SetLeft(lb, MarginL + 40 * _gridScale - sz.Width + 0.25 * _gridScale)
                cv.Children.Add(lb)

                lb = New Label
                lb.FontSize = 10
                lb.Content = ProdName & AppVersion
                lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = lb.DesiredSize
                Canvas.SetTop(lb, MarginT + 1.7 * _gridScale - sz.Height * 0.5)
                Canvas.SetLeft(lb, MarginL - 0.25 * _gridScale)
                cv.Children.Add(lb)

                lb = New Label
                lb.FontSize = 10
                lb.Content = DateString
                lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = lb.DesiredSize
                Canvas.SetTop(lb, MarginT + 1.5 * _gridScale - sz.Height * 0.5)
                Canvas.SetLeft(lb, MarginL + 40 * _gridScale - sz.Width + 0.25 * _gridScale)
                cv.Children.Add(lb)

                ' Light grey stripes shade every second data row on this page.
                gridLines = New Shapes.Path
                gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
                gridLines.StrokeThickness = _gridScale
                sData = ""
                For CursorX = 2 To rpg1 Step 2
                    ' Skips stripes past the last line. For 50 lines on the third page (lrp = 2),
                    ' 44 + CursorX <= 50 keeps only rows 2, 4 and 6.
                    If lrp * rpg1 + CursorX <= LastLineNo Then
                        CurrentX = MarginL
                        ' Uses the same y as the centre of data row CursorX (5.5 + row). Because
                        ' the stroke is one unit thick, each stripe fills the whole row band.
                        CurrentY = MarginT + (5.5 + CursorX) * _gridScale
                        EndX = CurrentX + 40 * _gridScale
                        ' InvariantCulture forces "." as the decimal point. In path markup ","
                        ' separates coordinates, so a comma-decimal culture would break
                        ' Geometry.Parse.
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                    End If
                Next CursorX
                gridLines.Data = Geometry.Parse(sData)
                cv.Children.Add(gridLines)

                ' Outer border runs from y 2.25 to 30 units. It is drawn as a closed rectangle by
                ' returning to the start point.
                gridLines = New Shapes.Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                CurrentX = MarginL
                CurrentY = MarginT + 2.25 * _gridScale
                EndX = CurrentX + 40 * _gridScale
                EndY = CurrentY + 27.75 * _gridScale
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                cv.Children.Add(gridLines)

                ' Horizontal rules: one at 6 under the units row, one at 4 from x 2 to 38 under
                ' the group headings (left open over the two line-number columns), and one at 29
                ' above the notes.
                gridLines = New Shapes.Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                CurrentX = MarginL
                CurrentY = MarginT + 6 * _gridScale
                EndX = CurrentX + 40 * _gridScale
                EndY = CurrentY
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                CurrentX = MarginL + 2 * _gridScale
                CurrentY = MarginT + 4 * _gridScale
                EndX = CurrentX + 36 * _gridScale
                EndY = CurrentY
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                CurrentX = MarginL
                CurrentY = MarginT + 29 * _gridScale
                EndX = CurrentX + 40 * _gridScale
                EndY = CurrentY
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)

                ' vn holds the group dividers, which run the full header-plus-body height from
                ' 2.25 to 29. vx holds the sub-column dividers, which start at 4 so they stop
                ' under the group headings.
                vn = {2, 8, 14, 17, 22, 33, 38}
                For CursorX = 0 To UBound(vn)
                    CurrentX = MarginL + vn(CursorX) * _gridScale
                    CurrentY = MarginT + 2.25 * _gridScale
                    EndY = CurrentY + 26.75 * _gridScale
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                Next CursorX
                vx = {5, 9.5!, 11, 12.5!, 15.5!, 18.5!, 20, 23.5!, 25, 26.5!, 28, 29.5!, 31, 34.5!, 36.5!}
                For CursorX = 0 To UBound(vx)
                    CurrentX = MarginL + vx(CursorX) * _gridScale
                    CurrentY = MarginT + 4 * _gridScale
                    EndY = CurrentY + 25 * _gridScale
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                Next CursorX
                gridLines.Data = Geometry.Parse(sData)
                cv.Children.Add(gridLines)

                ' Group headings are centred between their vn dividers; for example "Q" at 11 lies
                ' midway between 8 and 14. The height 3.125 is midway between the rules at 2.25
                ' and 4. vy and vt pair by index.
                vy = {5, 11, 15.5!, 19.5!, 27.5!, 35.5!}
                vt = {"Inlet", "Q", "Curb", "Grate", "Gutter", "Inlet"}
                For CursorX = 0 To UBound(vy)
                    lb = New Label
                    lb.FontFamily = New FontFamily("Arial Bold")
                    lb.FontSize = 12
                    lb.Content = vt(CursorX)
                    lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = lb.DesiredSize
                    Canvas.SetTop(lb, MarginT + 3.125 * _gridScale - sz.Height * 0.5)
                    Canvas.SetLeft(lb, MarginL + vy(CursorX) * _gridScale - sz.Width * 0.5)
                    cv.Children.Add(lb)
                Next CursorX

                ' The vbCr breaks stack the words. Both labels are centred at y 4 over the full
                ' header depth, in the 0–2 and 38–40 columns.
                lb = New Label
                lb.FontFamily = New FontFamily("Arial Bold")
                lb.FontSize = 12
                lb.Content = "Line" & vbCr & "No"
                lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = lb.DesiredSize
                Canvas.SetTop(lb, MarginT + 4 * _gridScale - sz.Height * 0.5)
                Canvas.SetLeft(lb, MarginL + 1 * _gridScale - sz.Width * 0.5)
                cv.Children.Add(lb)
                lb = New Label
                lb.FontFamily = New FontFamily("Arial Bold")
                lb.FontSize = 12
                lb.Content = "Byp" & vbCr & "Line" & vbCr & "No"
                lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = lb.DesiredSize
                Canvas.SetTop(lb, MarginT + 4 * _gridScale - sz.Height * 0.5)
                Canvas.SetLeft(lb, MarginL + 39 * _gridScale - sz.Width * 0.5)
                cv.Children.Add(lb)

                ' Column-name centres sit midway between vx dividers; for example Catch at 8.75
                ' lies between 8 and 9.5. vw and vv must stay the same length and in step.
                vw = {3.5!, 6.5!, 8.75!, 10.25!, 11.75!, 13.25!, 14.75!, 16.25!, 17.75!, 19.25!, 21, 22.75!, 24.25!, 25.75!, 27.25!, 28.75!, 30.25!, 32, 33.75!, 35.5!, 37.25!}
                vv = {"Id", "Type", "Catch", "Carry", "Capt", "Byp", "Ht", "L", "L", "W", "Area", "So", "W", "Sw", "Sx", "n", "Depth", "Spread", "Depth", "Spread", "Depr"}
                For CursorX = 0 To UBound(vw)
                    lb = New Label
                    lb.FontFamily = New FontFamily("Arial Bold")
                    lb.FontSize = 10
                    lb.Content = vv(CursorX)
                    lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = lb.DesiredSize
                    Canvas.SetTop(lb, MarginT + 4.5 * _gridScale - sz.Height * 0.5)
                    Canvas.SetLeft(lb, MarginL + vw(CursorX) * _gridScale - sz.Width * 0.5)
                    cv.Children.Add(lb)
                Next CursorX

                ' The units row has 18 entries and leaves out the Id, Type and n columns (3.5,
                ' 6.5, 28.75). Vtu pairs with Vtb by index.
                Vtb = {8.75!, 10.25!, 11.75!, 13.25!, 14.75!, 16.25!, 17.75!, 19.25!, 21, 22.75!, 24.25!, 25.75!, 27.25!, 30.25!, 32, 33.75!, 35.5!, 37.25!}
                Vtu = {("(" & UnitQ & ")"), ("(" & UnitQ & ")"), ("(" & UnitQ & ")"), ("(" & UnitQ & ")"), ("(" & UnitIn & ")"), ("(" & UnitFeet & ")"), ("(" & UnitFeet & ")"), ("(" & UnitFeet & ")"), ("(" & UnitArea & ")"), ("(" & UnitSlope & ")"), ("(" & UnitFeet & ")"), ("(" & UnitSlope & ")"), ("(" & UnitSlope & ")"), ("(" & UnitFeet & ")"), ("(" & UnitFeet & ")"), ("(" & UnitFeet & ")"), ("(" & UnitFeet & ")"), ("(" & UnitIn & ")")}
                For CursorX = 0 To UBound(Vtb)
                    lb = New Label
                    lb.FontFamily = New FontFamily("Arial Bold")
                    lb.FontSize = 10
                    lb.Content = Vtu(CursorX)
                    lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = lb.DesiredSize
                    Canvas.SetTop(lb, MarginT + 5.5 * _gridScale - sz.Height * 0.5)
                    Canvas.SetLeft(lb, MarginL + Vtb(CursorX) * _gridScale - sz.Width * 0.5)
                    cv.Children.Add(lb)
                Next CursorX

                ' t and u gather footnote text from rows on this page only, because they are
                ' cleared for each page.
                t = ""
                u = ""
                ' Holds 23 cell centres: the line number at 1, the 21 heading columns, and the
                ' bypass line number at 39. Every vu array below must have exactly 23 entries in
                ' this order, or indexing throws and the build stops.
                Vtb = {1, 3.5!, 6.5!, 8.75!, 10.25!, 11.75!, 13.25!, 14.75!, 16.25!, 17.75!, 19.25!, 21, 22.75!, 24.25!, 25.75!, 27.25!, 28.75!, 30.25!, 32, 33.75!, 35.5!, 37.25!, 39}
                ' irp counts rows on the page from 1, which puts row k at y 5.5 + k. irn steps
                ' downward in reverse mode.
                irp = 0
                irn = 1
                If ReverseRep = True Then irn = -1
                For ConnectingScanIndex = ib To ie Step irn
                    irp = irp + 1
                    irij = ""
                    irprt = ""
                    ' Curb height and curb length are filled only for inlet types 1, 3 and 4.
                    ' Every other type shows "-".
                    Select Case Inltype(ConnectingScanIndex)
                        Case 1, 3, 4
                            irij = Format(InTh(ConnectingScanIndex), InchmmFormat)
                            irprt = Format(InL(ConnectingScanIndex), UnitFormat)
                        Case Else
                            irij = "-"
                            irprt = "-"
                    End Select
                    IRIJu = ""
                    ' Grate length is filled only for types 2, 3 and 5.
                    Select Case Inltype(ConnectingScanIndex)
                        Case 2, 3, 5
                            IRIJu = Format(GtL(ConnectingScanIndex), UnitFormat)
                        Case Else
                            IRIJu = "-"
                    End Select
                    bw = ""
                    ' Grate width uses the same type rule as grate length.
                    Select Case Inltype(ConnectingScanIndex)
                        Case 2, 3, 5
                            bw = Format(GtW(ConnectingScanIndex), UnitFormat)
                        Case Else
                            bw = "-"
                    End Select
                    I2R = ""
                    ' Grate area is shown only for grate types that are also in sag (InlSag = 1).
                    Select Case Inltype(ConnectingScanIndex)
                        Case 2, 3, 5
                            If InlSag(ConnectingScanIndex) = 1 Then
                                I2R = Format(GArea(ConnectingScanIndex), UnitFormat)
                            Else
                                I2R = "-"
                            End If
                        Case Else
                            I2R = "-"
                    End Select
                    I3R = ""
                    ' 0 shows the grade with three decimals, and 1 shows "Sag". Any other value
                    ' leaves the cell blank.
                    Select Case InlSag(ConnectingScanIndex)
                        Case 0
                            I3R = Format(InGs(ConnectingScanIndex), "0.000")
                        Case 1
                            I3R = "Sag"
                    End Select
                    ST = ""
                    ' Text for the Type column. Type 8 reads "Open Channel" only when LType is 3;
                    ' otherwise it uses GetInletName like the other types.
                    If Inltype(ConnectingScanIndex) = 7 Then
                        ST = "Hdwall-" & GetHeadwallEdgeReports(InlEdge(ConnectingScanIndex))
                    ElseIf Inltype(ConnectingScanIndex) = 8 And LType(ConnectingScanIndex) = 3 Then
                        ST = "Open Channel"
                    Else
                        ST = GetInletName(Inltype(ConnectingScanIndex))
                    End If
                    DT = ""
                    ' Marks the bypass value with the overtopping superscript. The first such row
                    ' on the page also sets the t footnote.
                    If Inltype(ConnectingScanIndex) = 7 And WeirOvertop(ConnectingScanIndex) = 1 Then
                        DT = Format(Qby(ConnectingScanIndex), UnitFormat) & "ᴼᵀ"
                        t = " ᴼᵀ Overtopping flow - No inlet carryover"
                    Else
                        DT = Format(Qby(ConnectingScanIndex), UnitFormat)
                    End If
                    Note2 = " ᵂ"
                    ' Column order for vu: line, Id, Type, Catch, Carry, Capt, Byp, curb Ht, curb
                    ' L, grate L, grate W, Area, So, gutter W, Sw, Sx, n, gutter Depth and Spread,
                    ' inlet Depth and Spread, Depr, bypass line number.
                    Select Case Inltype(ConnectingScanIndex)
                        ' Types 0 and 8 show only the line number, Id and type text. Every other
                        ' cell is "-".
                        Case 0, 8
                            vu = New String() {ConnectingScanIndex.ToString, InLid(ConnectingScanIndex), ST, "-",
                                    "-", "-", "-", "-", "-", "-", "-", "-", "-",
                                    "-", "-", "-", "-", "-", "-", "-", "-", "-", "-"}
                        Case 7
                            ' A headwall that overtops and has a positive weir length and
                            ' elevation also shows gutter depth (marked overtop) and spread
                            ' (marked weir), and sets the u footnote.
                            If WeirOvertop(ConnectingScanIndex) = 1 And WeirLen(ConnectingScanIndex) > 0 And WeirElev(ConnectingScanIndex) > 0 Then
                                u = Note2 & " Headwall Weir"
                                vu = New String() {ConnectingScanIndex.ToString, InLid(ConnectingScanIndex), ST, Format(QIn(ConnectingScanIndex), UnitFormat),
                                    Format(QCo(ConnectingScanIndex), UnitFormat), Format(Qc(ConnectingScanIndex), UnitFormat),
                                    DT, "-", "-", "-", "-", "-", "-",
                                    "-", "-", "-", "-", Format(GutterDepth(ConnectingScanIndex), UnitFormat) & "ᴼᵀ",
                                    Format(GutterSpread(ConnectingScanIndex), UnitFormat) & Note2, "-", "-",
                                    "-", "-"}
                            Else
                                ' Any other headwall shows only its flow columns.
                                vu = New String() {ConnectingScanIndex.ToString, InLid(ConnectingScanIndex), ST, Format(QIn(ConnectingScanIndex), UnitFormat),
                                    Format(QCo(ConnectingScanIndex), UnitFormat), Format(Qc(ConnectingScanIndex), UnitFormat),
                                    DT, "-", "-", "-", "-", "-", "-",
                                    "-", "-", "-", "-", "-", "-",
                                    "-", "-", "-", "-"}
                            End If
                        ' Every other type fills all columns, using the type-dependent strings
                        ' prepared above.
                        Case Else
                            vu = New String() {ConnectingScanIndex.ToString, InLid(ConnectingScanIndex), ST, Format(QIn(ConnectingScanIndex), UnitFormat),
                                    Format(QCo(ConnectingScanIndex), UnitFormat), Format(Qc(ConnectingScanIndex), UnitFormat), DT,
                                    irij, irprt, IRIJu, bw, I2R, I3R, Format(InGw(ConnectingScanIndex), UnitFormat),
                                    Format(InSw(ConnectingScanIndex), "0.000"), Format(InSx(ConnectingScanIndex), "0.000"), Format(GutterNv(ConnectingScanIndex), "0.000"),
                                    Format(GutterDepth(ConnectingScanIndex), UnitFormat), Format(GutterSpread(ConnectingScanIndex), UnitFormat),
                                    Format(InletDepth(ConnectingScanIndex), UnitFormat), Format(InletSpread(ConnectingScanIndex), UnitFormat), Format(DepInl(ConnectingScanIndex), InchmmFormat),
                                    DnInl(ConnectingScanIndex).ToString}
                    End Select
                    ' Each cell is centred on its column position and on the row's centre line.
                    For CursorX = 0 To UBound(Vtb)
                        lb = New Label
                        lb.FontFamily = New FontFamily("Arial")
                        lb.FontSize = 10
                        lb.Content = vu(CursorX)
                        lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz = lb.DesiredSize
                        Canvas.SetTop(lb, MarginT + (5.5 + irp) * _gridScale - sz.Height * 0.5)
                        Canvas.SetLeft(lb, MarginL + Vtb(CursorX) * _gridScale - sz.Width * 0.5)
                        cv.Children.Add(lb)
                    Next CursorX
                Next ConnectingScanIndex

                zo = "Notes:"
                If RtnP > 0 Then
                    zo = zo & " Return Period = " & RtnP.ToString & "-yrs."
                End If
                ' Stale results replace the whole note, which drops the return period.
                If ResultsAreCurrent = False Then
                    zo = "* Results are not current with inputs."
                End If
                ' With no lines the note is cleared, although the curb and clogging text below can
                ' still be appended.
                If LastLineNo = 0 Then
                    zo = ""
                End If

                ' Adds the throat note once if any row on this page is type 1 or 3 (type 4 is not
                ' checked). Exit For stops it repeating.
                For CursorX = ib To ie Step irn
                    Select Case Inltype(CursorX)
                        Case 1, 3
                            zo = zo & " All curb inlets are " & DCurbOpening & " throat."
                            Exit For
                    End Select
                Next CursorX
                ' All four clogging factors are listed whenever any one of them is positive.
                If ClogGrate > 0 Or ClogCurb > 0 Or ClogGrateSag > 0 Or ClogCurbSag > 0 Then
                    zo = zo & " Clogging Factors (%): Curb on Grade = " & ClogCurb.ToString
                    zo = zo & "; Curb in Sag = " & ClogCurbSag.ToString
                    zo = zo & "; Grate on Grade = " & ClogGrate.ToString
                    zo = zo & "; Grate in Sag = " & ClogGrateSag.ToString
                End If
                ' Joins the footnotes with ", " only when both are present. For example, t + ", "
                ' + u gives " ᴼᵀ Overtopping flow - No inlet carryover,  ᵂ Headwall Weir".
                If t <> "" AndAlso u <> "" Then zo = zo & t & ", " & u Else zo = zo & t & u

                lb = New Label
                lb.FontFamily = New FontFamily("Arial")
                lb.FontSize = 10
                lb.Content = zo
                lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = lb.DesiredSize
                ' Notes and file name share y 29.5, between the rule at 29 and the border at 30.
                ' The file name is right-aligned to the table edge.
                Canvas.SetTop(lb, MarginT + 29.5 * _gridScale - sz.Height * 0.5)
                Canvas.SetLeft(lb, MarginL + 1)
                cv.Children.Add(lb)

                If SwsFilename <> "" Then
                    lb = New Label
                    lb.FontFamily = New FontFamily("Arial Italic")
                    lb.FontSize = 8
                    lb.Content = "Project File: " & SwsFilename
                    lb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = lb.DesiredSize
                    Canvas.SetTop(lb, MarginT + 29.5 * _gridScale - sz.Height * 0.5)
                    Canvas.SetLeft(lb, MarginL + 40 * _gridScale - sz.Width)
                    cv.Children.Add(lb)
                End If

                ' The watermark is added only when the IsReg setting is False.
                If My.Settings.IsReg = False Then
                    AddWatermark(cv)
                End If

                'Rotate page for display
                Dim myTransforms As New TransformGroup()
                ' A rotation of -90 maps (x, y) to (y, -x), and the translation by the canvas
                ' height moves the result back onto the page. Layout x then runs up from the
                ' bottom edge and layout y runs right from the left edge, giving a landscape table
                ' on the portrait page.
                Dim myRotateTransform = New RotateTransform()
                myRotateTransform.Angle = -90
                myTransforms.Children.Add(myRotateTransform)
                Dim myTranslateTransform As New TranslateTransform()
                myTranslateTransform.X = 0
                myTranslateTransform.Y = cv.Height
                myTransforms.Children.Add(myTranslateTransform)
                cv.RenderTransform = myTransforms

                ' The FixedPage is attached through IAddChild because PageContent takes its page
                ' as a child.
                pc = New PageContent
                CType(pc, Markup.IAddChild).AddChild(pg)
                MyReport.Pages.Add(pc)
                PageNo = PageNo + 1
                ' Moves the range to the next page. For 50 lines in forward order: 23–44, then
                ' 45–50 (66 clamped). In reverse order: 28–7, then 6–1 (clamped), which adds up to
                ' 22 + 22 + 6 = 50.
                If ReverseRep = True Then
                    ib = ie - 1
                    ie = ib - rpg1 + 1
                    If ie < 1 Then ie = 1
                Else
                    ib = ie + 1
                    ie = (lrp + 1) * rpg1 + rpg1
                    If ie > LastLineNo Then ie = LastLineNo
                End If
            Next lrp
        Catch ex As Exception
            ' The exception text is shown in a message box. Pages added before the failure remain
            ' in MyReport.
            MsgBox(ex.Message)
        Finally

        End Try
    End Sub


End Class
