' Builds a landscape culvert table as fixed pages and appends them to MyReport, one page per block
' of up to 22 section indices. Each page is laid out on an unrotated Canvas in grid units of gs
' from MarginL and MarginT: title block, borders and rules, four rows of column headings, one row
' per culvert section, and a footer. The canvas is then rotated onto a portrait FixedPage. The
' per-section arrays (SectionType, SecId, RiverSta, CuShape, PRise, HgJ and the rest) are read by
' 1-based index up to TotSec, and ReverseRep makes the pages run from the last section back to the
' first.
Imports System.IO.Packaging
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Globalization

Partial Public Class ReportViewer
    Inherits Window





    Public Sub BuildCulvertReport()

        Try

            ' Set-up page layout.
            Dim MyPageSize As Object = New Size(816, 1056)
            Dim MyFixedPage As FixedPage
            Dim cnvPage As Canvas

            Dim i As Integer
            Dim NoPages As Integer

            ' Rows per page. It sets both the block of section indices each page scans and the
            ' number of stripe positions.
            Dim PgLines As Object = 22

            Dim NextTS As Integer = 1
            ' FirstSec is the last index of the current block, not the first. With TotSec of 10,
            ' the first page scans 1 to 10.
            Dim FirstSec As Integer = PgLines
            If FirstSec > TotSec Then FirstSec = TotSec

            ' In reverse order the block starts at TotSec and counts down. With TotSec of 50, the
            ' first page scans 50 down to 29.
            If ReverseRep Then
                NextTS = TotSec
                FirstSec = TotSec - PgLines + 1
                If FirstSec < 1 Then FirstSec = 1
            End If

            ' Ceiling of TotSec / PgLines. With TotSec of 50, Fix gives 2, 44 is less than 50, so
            ' there are 3 pages. With TotSec of 0 no page is built.
            NoPages = Fix(TotSec / PgLines)

            If NoPages * PgLines < TotSec Then NoPages += 1

            For i = 0 To NoPages - 1

                ' Create a FixedPage.
                MyReport.DocumentPaginator.PageSize = MyPageSize
                MyFixedPage = New FixedPage()
                MyFixedPage.Width = MyPageSize.Width
                MyFixedPage.Height = MyPageSize.Height

                cnvPage = New Canvas()
                cnvPage.Width = MyReport.DocumentPaginator.PageSize.Width
                cnvPage.Height = MyReport.DocumentPaginator.PageSize.Height
                MyFixedPage.Children.Add(cnvPage)

                Dim dbgLabel As Label

                dbgLabel = New Label
                dbgLabel.Foreground = Brushes.Black
                dbgLabel.FontFamily = New Media.FontFamily("Arial")
                dbgLabel.FontSize = 24
                dbgLabel.Content = "Culvert Tabulation"
                ' The asterisk marks a report whose results are out of date. The footer's flow
                ' profile note is withheld in the same case.
                If Not ResultsAreCurrent Then
                    dbgLabel.Content &= "*"
                End If
                Canvas.SetTop(dbgLabel, MarginT)
                Canvas.SetLeft(dbgLabel, MarginL - 0.25 * gs)
                cnvPage.Children.Add(dbgLabel)

                dbgLabel = New Label
                dbgLabel.FontSize = 10
                dbgLabel.Content = "Project Name: " & ProjTitle
                dbgLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Canvas.SetTop(dbgLabel, MarginT)
                ' Measuring first gives DesiredSize, so the label can be right-aligned to the
                ' table's right edge at 40 grid units. Every later measured label is aligned or
                ' centred the same way.
                Canvas.SetLeft(dbgLabel, MarginL + 40 * gs - dbgLabel.DesiredSize.Width + 0.25 * gs)
                cnvPage.Children.Add(dbgLabel)

                dbgLabel = New Label
                dbgLabel.FontSize = 10
                dbgLabel.Content = "Channel Studio " & AppVersion
                dbgLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Canvas.SetTop(dbgLabel, MarginT + 1.7 * gs - dbgLabel.DesiredSize.Height / 2)
                Canvas.SetLeft(dbgLabel, MarginL - 0.25 * gs)
                cnvPage.Children.Add(dbgLabel)

                If My.Settings.License <> "" Then
                    dbgLabel = New Label
                    dbgLabel.FontSize = 12
                    dbgLabel.Content = My.Settings.License
                    dbgLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Canvas.SetTop(dbgLabel, MarginT + 1.6 * gs - dbgLabel.DesiredSize.Height / 2)
                    ' cnvPage.Height is the landscape width once the canvas is rotated, so half of
                    ' it centres the license text across the printed page.
                    Canvas.SetLeft(dbgLabel, cnvPage.Height * 0.5 - dbgLabel.DesiredSize.Width / 2)
                    cnvPage.Children.Add(dbgLabel)
                End If

                dbgLabel = New Label
                dbgLabel.FontSize = 10
                dbgLabel.Content = DateString
                dbgLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Canvas.SetTop(dbgLabel, MarginT + 1.5 * gs - dbgLabel.DesiredSize.Height / 2)
                Canvas.SetLeft(dbgLabel, MarginL + 40 * gs - dbgLabel.DesiredSize.Width + 0.25 * gs)
                cnvPage.Children.Add(dbgLabel)

                ' Light grey bands one grid unit thick, centred on the even row positions, giving
                ' alternate-row shading behind the data rows.
                gridLines = New Shapes.Path
                gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
                gridLines.StrokeThickness = gs
                sData = ""
                For X = 2 To PgLines Step 2
                    ' The test counts all section indices at this page's offset, not only culvert
                    ' rows, so the shading follows TotSec rather than the number of printed rows.
                    If i * PgLines + X <= TotSec Then
                        X1 = MarginL
                        Y1 = MarginT + (5.5 + X) * gs
                        X2 = X1 + 40 * gs
                        ' Invariant culture keeps a dot as the decimal separator. In a
                        ' comma-decimal culture, coordinates such as 12,5 would corrupt the path
                        ' mini-language that Geometry.Parse reads.
                        sData += " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData += " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                    End If
                Next
                gridLines.Data = Geometry.Parse(sData)
                cnvPage.Children.Add(gridLines)

                gridLines = New Shapes.Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""

                ' Outer border rectangle from 2.25 to 30 grid units down, traced as move, right,
                ' down, left, up.
                X1 = MarginL
                Y1 = MarginT + 2.25 * gs
                X2 = X1 + 40 * gs
                Y2 = Y1 + 27.75 * gs
                sData += " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData += " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                sData += " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                sData += " H " & Convert.ToString(X1, CultureInfo.InvariantCulture)
                sData += " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                gridLines.Data = Geometry.Parse(sData)
                cnvPage.Children.Add(gridLines)

                gridLines = New Shapes.Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""

                ' Horizontal rules at 6 (under the units row), 3.75 (between group and column
                ' headings) and 29 (above the footer) are collected into one path.
                X1 = MarginL
                Y1 = MarginT + 6 * gs
                X2 = X1 + 40 * gs
                Y2 = Y1
                sData += " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData += " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)

                X1 = MarginL
                Y1 = MarginT + 3.75 * gs
                X2 = X1 + 40 * gs
                Y2 = Y1
                sData += " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData += " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)

                X1 = MarginL
                Y1 = MarginT + 29 * gs
                X2 = X1 + 40 * gs
                Y2 = Y1
                sData += " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData += " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)

                ' Full-height dividers from 2.25 to 29 that separate the five heading groups. Each
                ' group title is centred between two of these.
                Dim GridX() As Single = {8, 18, 24, 30}

                For X = 0 To UBound(GridX)
                    X1 = MarginL + GridX(X) * gs
                    Y1 = MarginT + 2.25 * gs
                    Y2 = Y1 + 26.75 * gs
                    sData += " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData += " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Next

                ' Shorter dividers that start below the group titles at 3.75 and separate the
                ' individual columns within each group.
                Dim GridX2() As Single = {1.25, 3.25, 9.75, 11.5, 14.5, 16, 20, 22, 26, 28, 30, 32, 34, 36, 38}

                For X = 0 To UBound(GridX2)
                    X1 = MarginL + GridX2(X) * gs
                    Y1 = MarginT + 3.75 * gs
                    Y2 = Y1 + 25.25 * gs
                    sData += " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData += " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Next

                gridLines.Data = Geometry.Parse(sData)
                cnvPage.Children.Add(gridLines)

                ' Group titles are centred at the given x positions. The two arrays must stay the
                ' same length, because the loop indexes both by X.
                Dim GridHead1() As Single = {3.5, 13, 21, 27, 35}
                Dim sGrph() As String = {"SECTION", "CULVERT", "DISCHARGE", "DOWNSTREAM", "UPSTREAM"}

                For X = 0 To UBound(GridHead1)
                    dbgLabel = New Label
                    dbgLabel.FontFamily = New Media.FontFamily("Arial Bold")
                    dbgLabel.FontSize = 11
                    dbgLabel.Content = sGrph(X)
                    dbgLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Canvas.SetTop(dbgLabel, MarginT + 3 * gs - dbgLabel.DesiredSize.Height / 2)
                    Canvas.SetLeft(dbgLabel, MarginL + GridHead1(X) * gs - dbgLabel.DesiredSize.Width / 2)
                    cnvPage.Children.Add(dbgLabel)
                Next

                ' Column names are centred at the same x positions as the data cells in GridX3.
                ' The repeated Invert, Vel and HGL entries are the downstream and upstream groups.
                Dim GridHead2() As Single = {0.625, 2.25, 5.625, 8.875, 10.625, 13, 15.25, 17, 19, 21, 23, 25, 27, 29, 31, 33, 35, 37, 39}
                Dim sGrph2() As String = {"No.", "River", "Name", "Length", "Shape", "Size", "n", "Top", "Total", "Culv", "Over", "Invert", "Vel", "HGL", "Invert", "Vel", "HGL", "Hw", "Hw/D"}

                For X = 0 To UBound(GridHead2)
                    dbgLabel = New Label
                    dbgLabel.FontFamily = New Media.FontFamily("Arial Bold")
                    dbgLabel.FontSize = 10
                    dbgLabel.Content = sGrph2(X)
                    dbgLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Canvas.SetTop(dbgLabel, MarginT + 4.25 * gs - dbgLabel.DesiredSize.Height / 2)
                    Canvas.SetLeft(dbgLabel, MarginL + GridHead2(X) * gs - dbgLabel.DesiredSize.Width / 2)
                    cnvPage.Children.Add(dbgLabel)
                Next

                ' Second heading line. It only has entries for the columns whose name spans two
                ' lines.
                Dim GridHead3() As Single = {2.25, 15.25, 17, 23, 25, 31}
                Dim sGrph3() As String = {"Sta", "Value", "Elev", "Top", "Elev", "Elev"}

                For X = 0 To UBound(GridHead3)
                    dbgLabel = New Label
                    dbgLabel.FontFamily = New Media.FontFamily("Arial Bold")
                    dbgLabel.FontSize = 10
                    dbgLabel.Content = sGrph3(X)
                    dbgLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Canvas.SetTop(dbgLabel, MarginT + 4.75 * gs - dbgLabel.DesiredSize.Height / 2)
                    Canvas.SetLeft(dbgLabel, MarginL + GridHead3(X) * gs - dbgLabel.DesiredSize.Width / 2)
                    cnvPage.Children.Add(dbgLabel)
                Next

                ' Units row. sGrph4 must keep the same 14 entries as GridHead4, or the loop reads
                ' past the end of the shorter array.
                Dim GridHead4() As Single = {2.25, 8.875, 13, 17, 19, 21, 23, 25, 27, 29, 31, 33, 35, 37}
                Dim sGrph4() As String = {"(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")",
                                          "(" & UnitQ & ")", "(" & UnitQ & ")", "(" & UnitQ & ")", "(" & UnitFeet &
                ")", "(" & UnitVel & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitVel & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")"}

                For X = 0 To UBound(GridHead4)
                    dbgLabel = New Label
                    dbgLabel.FontFamily = New Media.FontFamily("Arial Bold")
                    dbgLabel.FontSize = 10
                    dbgLabel.Content = sGrph4(X)
                    dbgLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Canvas.SetTop(dbgLabel, MarginT + 5.5 * gs - dbgLabel.DesiredSize.Height / 2)
                    Canvas.SetLeft(dbgLabel, MarginL + GridHead4(X) * gs - dbgLabel.DesiredSize.Width / 2)
                    cnvPage.Children.Add(dbgLabel)
                Next

                ' Set Stream Section List
                Dim sComment As String = ""

                ' Uses And, not AndAlso, so both comparisons are always evaluated.
                If ProfileName <> "" And ResultsAreCurrent Then sComment &= "Flow Profile: " & ProfileName & ".  "

                ' Must match GridHead2 and stay the same length as sGrph5 below. An out-of-range
                ' index throws and is reported by the Catch, leaving the document partly built.
                Dim GridX3() As Single = {0.625, 2.25, 5.625, 8.875, 10.625, 13, 15.25, 17, 19, 21, 23, 25, 27, 29, 31, 33, 35, 37, 39}
                Dim dCol As Integer = 0

                Dim sST As String = ""
                Dim bwd As Integer = 1

                If ReverseRep Then bwd = -1

                ' Scans the page's block in either direction. In reverse, Step -1 walks from
                ' NextTS down to the lower FirstSec.
                For Z = NextTS To FirstSec Step bwd

                    ' Only culvert sections are printed. Other sections in the block are skipped
                    ' without leaving blank rows.
                    If SectionType(Z) = "Culvert" Then

                        ' dCol counts printed rows on this page, so row placement depends on
                        ' culverts found rather than on Z.
                        dCol += 1

                        If SecId(Z) = "" Then
                            sST = "Section " & Z.ToString
                        Else
                            sST = SecId(Z)
                        End If

                        Dim sRS As String = ""
                        Dim dStation As Single

                        ' Station shown as hundreds plus remainder. 1234 becomes 12+34.
                        dStation = RiverSta(Z)
                        Dim iOne As Integer = Fix(dStation / 100)
                        Dim dTwo As Single = dStation - iOne * 100
                        ' Rounding the remainder can yield 100. For 1299.7, iOne is 12 and dTwo
                        ' rounds to 100, so it rolls over to 13+00.
                        If Format(dTwo, "00") = "100" Then
                            iOne += 1
                            dTwo = 0
                        End If
                        sRS = Format(iOne, "0") & "+" & Format(dTwo, "00")

                        Dim sRise As String

                        ' Shape 0 shows its rise alone. Other shapes show rise x span, and more
                        ' than one barrel appends a count such as " 3b".
                        If CuShape(Z) = 0 Then
                            sRise = Format(PRise(Z), UnitFormat)
                        Else
                            sRise = Format(PRise(Z), UnitFormat) & "x" & Format(PSpan(Z), UnitFormat)
                        End If

                        If Nb(Z) > 1 Then sRise += " " & Format(Nb(Z), "0") & "b"

                        Dim sShape As String = ""

                        Select Case CuShape(Z)
                            Case 0 : sShape = "Circ"
                            Case 1 : sShape = "Rect"
                            Case 2 : sShape = "Arch"
                            Case 3 : sShape = "ArchOB"
                        End Select

                        Dim sHW As String

                        ' Headwater over rise, (HgJ - InvU) / PRise. For HgJ 105, InvU 100 and
                        ' PRise 4 this gives 1.25. A zero barrel count, span or rise shows n/a,
                        ' which also avoids dividing by zero.
                        If Nb(Z) = 0 Or PSpan(Z) = 0 Or PRise(Z) = 0 Then
                            sHW = "n/a"
                        Else
                            sHW = Format((HgJ(Z) - InvU(Z)) / PRise(Z), UnitFormat)
                        End If

                        ' One string per column, in the same left-to-right order as sGrph2.
                        Dim sGrph5() As String = {Z.ToString, sRS, sST, Format(BrWid(Z), UnitFormat), sShape, sRise, Format(NvCh(Z), "0.000"),
                    Format(HCrdEl(Z), UnitFormat), Format(QTot(Z), UnitFormat), Format(QBrCu(Z), UnitFormat),
                    Format(QOT(Z), UnitFormat), Format(InvD(Z), UnitFormat), Format(VDn(Z), UnitFormat),
                    Format(HgDn(Z), UnitFormat), Format(InvU(Z), UnitFormat), Format(VUp(Z), UnitFormat),
                    Format(HgUp(Z), UnitFormat), Format(HgJ(Z), UnitFormat), sHW}

                        For X = 0 To UBound(GridX3)

                            dbgLabel = New Label
                            dbgLabel.FontFamily = New Media.FontFamily("Arial")
                            dbgLabel.FontSize = 10
                            dbgLabel.Content = sGrph5(X)
                            dbgLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            ' Rows sit one grid unit apart starting at 6.5. The first culvert
                            ' lands just below the rule at 6, and the 22nd at 27.5, above the rule
                            ' at 29.
                            Canvas.SetTop(dbgLabel, MarginT + (5.5 + dCol) * gs - dbgLabel.DesiredSize.Height / 2)
                            Canvas.SetLeft(dbgLabel, MarginL + GridX3(X) * gs - dbgLabel.DesiredSize.Width / 2)
                            cnvPage.Children.Add(dbgLabel)

                        Next
                    End If

                Next

                ' Footer text sits left of the rule at 29. It is added even when sComment is
                ' empty.
                dbgLabel = New Label
                dbgLabel.FontFamily = New Media.FontFamily("Arial Italic")
                dbgLabel.FontSize = 10
                dbgLabel.Content = sComment
                dbgLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Canvas.SetTop(dbgLabel, MarginT + 29.5 * gs - dbgLabel.DesiredSize.Height / 2)
                Canvas.SetLeft(dbgLabel, MarginL + 1)
                cnvPage.Children.Add(dbgLabel)

                ' The project file name is right-aligned on the same footer line as the comment.
                If CSFilename <> "" Then
                    dbgLabel = New Label
                    dbgLabel.FontFamily = New Media.FontFamily("Arial Italic")
                    dbgLabel.FontSize = 8
                    dbgLabel.Content = "Project File: " & CSFilename
                    dbgLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Canvas.SetTop(dbgLabel, MarginT + 29.5 * gs - dbgLabel.DesiredSize.Height / 2)
                    Canvas.SetLeft(dbgLabel, MarginL + 40 * gs - dbgLabel.DesiredSize.Width)
                    cnvPage.Children.Add(dbgLabel)

                End If

                ' The finished, still-unrotated canvas is passed to AddWatermark before the
                ' transform is set.
                AddWatermark(cnvPage)

                ' Rotating by -90 and then shifting down by the canvas height maps canvas point
                ' (x, y) to (y, Height - x). The landscape drawing therefore fills the portrait
                ' FixedPage with its top edge along the page's left side.
                Dim tg As New TransformGroup()
                Dim rotate As New RotateTransform()
                rotate.Angle = -90
                tg.Children.Add(rotate)
                Dim translate As New TranslateTransform()
                translate.X = 0
                translate.Y = cnvPage.Height
                tg.Children.Add(translate)
                cnvPage.RenderTransform = tg

                ' A FixedPage reaches the document only through a PageContent. IAddChild attaches
                ' it, and adding the PageContent appends the page to MyReport.
                Dim pageContent As Object = New PageContent()
                CType(pageContent, System.Windows.Markup.IAddChild).AddChild(MyFixedPage)
                MyReport.Pages.Add(pageContent)

                ' PageNo is shared state and keeps counting across calls, since this method never
                ' resets it.
                PageNo += 1

                If ReverseRep Then
                    ' The next reverse block ends just below this one. With TotSec of 50 the
                    ' blocks are 50 to 29, 28 to 7, then 6 to 1 after clamping.
                    NextTS = FirstSec - 1
                    FirstSec = NextTS - PgLines + 1
                    If FirstSec < 1 Then FirstSec = 1
                Else
                    ' The next forward block starts after this one and ends at (i + 2) * PgLines,
                    ' clamped to TotSec. With TotSec of 50 the blocks are 1 to 22, 23 to 44, then
                    ' 45 to 50.
                    NextTS = FirstSec + 1
                    FirstSec = (i + 1) * PgLines + PgLines
                    If FirstSec > TotSec Then FirstSec = TotSec
                End If

            Next

        Catch ex As Exception
            ' Any failure is shown only as a message box. Pages added before the error stay in
            ' MyReport.
            MsgBox(ex.Message)

        Finally

        End Try

    End Sub

End Class
