' Lays out the standard open-channel results table as landscape pages of 22 cross sections each
' and appends them to myReport. Each page pass builds the same header, shaded rows, ruled grid,
' group and column headings, then one row per section, then footnotes and a file note. Section
' order runs upstream-first or, when ReverseRep is set, from TotSec downward; the window
' sect..esect is advanced after every page. Drawing uses landscape coordinates in gs units from
' MarginL/MarginT, and the finished canvas is rotated onto a portrait FixedPage. PageNo is a
' shared counter bumped once per page.
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Documents
Imports System.ComponentModel
Imports System.IO
Imports System.Deployment.Application 
Imports System.Windows.Shapes
Imports System.Windows
Imports System.Globalization

Partial Public Class ReportViewer
    Inherits Window



    ''' <summary>
    ''' Reads the per-section arrays (indexed 1..TotSec) and unit strings as they stand when called;
    ''' any exception shows its message and ends the build, leaving the pages already added in
    ''' myReport.
    ''' </summary>
    Public Sub BuildStandardReport()

        Try

            ' WPF units are 1/96 inch, so 816 x 1056 is a portrait letter sheet; the table is
            ' drawn landscape and rotated at the end.
            Dim ps = New Size(816, 1056)           ' 8.5" x 11" please...

            Dim TotPages As Integer = 0
            ' Every array of row positions below assumes at most this many rows fit between the
            ' header rule at 6 gs and the footer rule at 29 gs (row 22 sits at 27.5 gs).
            Dim SectionsPerPage = 22                      ' number of sections on a page

            Dim currPage As Integer = 0
            Dim FirstSec As Integer = 0
            Dim sect As Integer = 1
            ' sect and esect bound the page's section window inclusively; forward order starts at
            ' 1..22, clipped to TotSec so a short run stops at its last section.
            Dim esect As Integer = SectionsPerPage

            If esect > TotSec Then esect = TotSec

            If ReverseRep Then
                sect = TotSec                               ' start with downstream-most

                ' Reverse order counts down, so esect is the lowest number on the page. With
                ' TotSec = 50 page 1 runs 50..29; if fewer than 22 sections exist it clamps to 1.
                esect = TotSec - SectionsPerPage + 1        ' last/highest section # on page 1
                If esect < 1 Then esect = 1
            End If

            ' Ceiling division. TotSec = 50 gives Fix(2.27) = 2, 44 < 50 so 3 pages; TotSec = 44
            ' gives exactly 2; TotSec = 0 gives no pages.
            TotPages = Fix(TotSec / SectionsPerPage)
            If TotPages * SectionsPerPage < TotSec Then TotPages = TotPages + 1             ' need extra page if number of sections doesn't divide evenly

            Dim J As Integer

            ' Each pass builds one complete page from scratch, so per-page flags such as Crit and
            ' Supercrit start false again.
            For currPage = 0 To TotPages - 1

                With myReport.DocumentPaginator
                    .PageSize = ps
                End With
                Dim myFixedPage As New FixedPage
                myFixedPage.Width = ps.Width
                myFixedPage.Height = ps.Height

                Dim myCanvas As New Canvas
                ' The canvas keeps the portrait size; its content is laid out in landscape
                ' coordinates and only looks landscape after the render transform near the end of
                ' the pass.
                myCanvas.Width = MyReport.DocumentPaginator.PageSize.Width
                myCanvas.Height = MyReport.DocumentPaginator.PageSize.Height
                myFixedPage.Children.Add(myCanvas)

                Dim myLabel As New Label
                myLabel.Foreground = System.Windows.Media.Brushes.Black
                myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                myLabel.FontSize = 24
                ' An asterisk is appended below when results are stale, marking the printout as a
                ' draft.
                myLabel.Content = "Open Channel Tabulation"

                ' label result as "draft" if not current

                If Not ResultsAreCurrent Then myLabel.Content = myLabel.Content & "*"

                Canvas.SetTop(myLabel, MarginT)
                Canvas.SetLeft(myLabel, MarginL - 0.25 * gs)
                myCanvas.Children.Add(myLabel)

                ' 2nd Line of Header - project name

                myLabel = New Label
                myLabel.FontSize = 10
                myLabel.Content = "Project Name: " & ProjTitle

                ' Measuring against unlimited space fills DesiredSize before the label is in any
                ' visual tree, which is needed to right-align or center it.
                myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

                Canvas.SetTop(myLabel, MarginT)
                ' Right-aligns the project name so its right edge sits at MarginL + 40.25 gs, just
                ' past the table's right border.
                Canvas.SetLeft(myLabel, MarginL + 40 * gs - myLabel.DesiredSize.Width + 0.25 * gs)
                myCanvas.Children.Add(myLabel)

                ' Line 3 -- Software version, license, date

                myLabel = New Label
                myLabel.FontSize = 10
                myLabel.Content = "Channel Studio " & AppVersion

                myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

                Canvas.SetTop(myLabel, MarginT + 1.7 * gs - myLabel.DesiredSize.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL - 0.25 * gs)
                myCanvas.Children.Add(myLabel)

                If My.Settings.License <> "" Then
                    myLabel = New Label
                    myLabel.FontSize = 12
                    myLabel.Content = My.Settings.License
                    myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

                    Canvas.SetTop(myLabel, MarginT + 1.6 * gs - myLabel.DesiredSize.Height * 0.5)
                    ' The canvas height (1056) is the landscape page width, so half of it minus
                    ' half the label width centers the license text across the rotated sheet.
                    Canvas.SetLeft(myLabel, myCanvas.Height * 0.5 - myLabel.DesiredSize.Width * 0.5)
                    myCanvas.Children.Add(myLabel)
                End If

                myLabel = New Label
                myLabel.FontSize = 10
                myLabel.Content = (DateString)

                myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

                Canvas.SetTop(myLabel, MarginT + 1.5 * gs - myLabel.DesiredSize.Height * 0.5)
                ' Right-aligned the same way as the project name, one header row lower.
                Canvas.SetLeft(myLabel, MarginL + 40 * gs - myLabel.DesiredSize.Width + 0.25 * gs)
                myCanvas.Children.Add(myLabel)

                ' add gridLines

                gridLines = New System.Windows.Shapes.Path()
                ' Light grey strokes one gs thick act as row banding rather than rule lines.
                gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
                gridLines.StrokeThickness = gs

                sData = ""

                ' X steps 2, 4, ..., 22, the same offset a data row gets from J, so every second
                ' row gets a band centered on it; the test drops bands past the last section on
                ' the final page (page 3 of 50 sections holds 6 rows, so only X = 2, 4, 6 are
                ' drawn).
                For X = 2 To SectionsPerPage Step 2
                    If (currPage * SectionsPerPage + X <= TotSec) Then
                        X1 = MarginL
                        Y1 = MarginT + (5.5 + X) * gs
                        X2 = X1 + 40 * gs
                        ' Coordinates are written with the invariant culture so the path string
                        ' always has '.' decimals; a comma decimal would break Geometry.Parse,
                        ' where ',' separates x and y.
                        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                    End If
                Next

                gridLines.Data = Geometry.Parse(sData)
                myCanvas.Children.Add(gridLines)

                gridLines = New System.Windows.Shapes.Path
                gridLines.Stroke = System.Windows.Media.Brushes.Black
                gridLines.StrokeThickness = 1

                sData = ""
                ' Outer border of the table: a closed box 40 gs wide from 2.25 gs down to 30 gs,
                ' drawn as M, H, V, H, V.
                X1 = MarginL : Y1 = MarginT + 2.25 * gs
                X2 = X1 + 40 * gs : Y2 = Y1 + 27.75 * gs
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                gridLines.Data = Geometry.Parse(sData)
                myCanvas.Children.Add(gridLines)

                ' add lines under columns

                gridLines = New System.Windows.Shapes.Path
                gridLines.Stroke = System.Windows.Media.Brushes.Black
                gridLines.StrokeThickness = 1

                sData = ""
                ' Three full-width rules: under the column headings (6 gs), under the group titles
                ' (3.75 gs), and above the footer line (29 gs).
                X1 = MarginL : Y1 = MarginT + 6 * gs
                X2 = X1 + 40 * gs : Y2 = Y1
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                X1 = MarginL : Y1 = MarginT + 3.75 * gs
                X2 = X1 + 40 * gs : Y2 = Y1
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)

                X1 = MarginL : Y1 = MarginT + 29 * gs
                X2 = X1 + 40 * gs : Y2 = Y1
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)

                ' group lines should not include option table

                Dim gl As Single() = {7.0, 19.0, 26.0, 33.0}
                For X = 0 To UBound(gl)
                    X1 = MarginL + gl(X) * gs
                    Y1 = MarginT + 2.25 * gs : Y2 = Y1 + 26.75 * gs
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Next

                ' Column dividers inside each group start below the group titles (3.75 gs) and
                ' also end at 29 gs; each value lies between two neighbouring column centers used
                ' below.
                Dim ga As Single() = {1.25, 3.25, 8.7, 10.5, 12.3, 13.8, 15.6, 17.3, 21.0, 22.5, 24.0, 28.0, 29.5, 31.0, 35.0, 36.5, 38.0}
                For X = 0 To UBound(ga)
                    X1 = MarginL + ga(X) * gs
                    Y1 = MarginT + 3.75 * gs : Y2 = Y1 + 25.25 * gs
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Next

                gridLines.Data = Geometry.Parse(sData)
                myCanvas.Children.Add(gridLines)

                ' lines are done - add labels for groups

                Dim sp As Single() = {3.0, 13.0, 22.5, 29.5, 36.5}
                Dim st As String() = {"SECTION", "SUMMARY", "CHANNEL", "LEFT OVERBANK", "RIGHT OVERBANK"}
                For X = 0 To UBound(sp)
                    myLabel = New Label
                    myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    myLabel.FontSize = 11
                    myLabel.Content = st(X)

                    myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

                    Canvas.SetTop(myLabel, MarginT + 3 * gs - myLabel.DesiredSize.Height * 0.5)
                    ' Subtracting half the measured width centers each label on its x position;
                    ' the same pattern is used for every heading and data cell below.
                    Canvas.SetLeft(myLabel, MarginL + sp(X) * gs - myLabel.DesiredSize.Width * 0.5)
                    myCanvas.Children.Add(myLabel)
                Next

                ' column headers, row 1

                Dim sl As Single() = {0.625, 2.25, 5.125, 7.85, 9.6, 11.4, 13.05, 14.7, 16.45, 18.15, 20.0, 21.75, 23.25, 25.0, 27.0, 28.75, 30.25, 32.0, 34.0, 35.75, 37.25, 39.0}
                Dim sd As String()
                sd = {"No.", "River", "Name", "Total", "Invert", "WSE", "Vel", "EGL", "Top", "Max", "Q", "Vel", "n", "Reach", "Q", "Vel", "n", "Reach", "Q", "Vel", "n", "Reach"}

                For X = 0 To UBound(sl)

                    myLabel = New Label
                    myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    myLabel.FontSize = 10
                    myLabel.Content = sd(X)

                    myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

                    Canvas.SetTop(myLabel, MarginT + 4.25 * gs - myLabel.DesiredSize.Height * 0.5)
                    Canvas.SetLeft(myLabel, MarginL + sl(X) * gs - myLabel.DesiredSize.Width * 0.5)
                    myCanvas.Children.Add(myLabel)
                Next

                ' row 2

                Dim sj As Single() = {2.25, 7.85, 14.7, 16.45, 18.15, 23.25, 30.25, 37.25}
                Dim sr As String()
                sr = {"Sta", "Q", "Total", "Width", "Shear", "Value", "Value", "Value"}

                For X = 0 To UBound(sj)

                    myLabel = New Label
                    myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    myLabel.FontSize = 10
                    myLabel.Content = sr(X)

                    myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

                    Canvas.SetTop(myLabel, MarginT + 4.75 * gs - myLabel.DesiredSize.Height * 0.5)
                    Canvas.SetLeft(myLabel, MarginL + sj(X) * gs - myLabel.DesiredSize.Width * 0.5)
                    myCanvas.Children.Add(myLabel)
                Next

                ' row 3

                Dim sh As Single() = {2.25, 7.85, 9.6, 11.4, 13.05, 14.7, 16.45, 18.15, 20.0, 21.75, 25.0, 27.0, 28.75, 32.0, 34.0, 35.75, 39.0}
                Dim sk As String()

                sk = {"(" & UnitFeet & ")", "(" & UnitQ & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitVel & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitStress & ")", "(" & UnitQ & ")", "(" & UnitVel & ")",
                    "(" & UnitFeet & ")", "(" & UnitQ & ")", "(" & UnitVel & ")", "(" & UnitFeet & ")", "(" & UnitQ & ")", "(" & UnitVel & ")", "(" & UnitFeet & ")"}

                For X = 0 To UBound(sh)

                    myLabel = New Label
                    myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    myLabel.FontSize = 10
                    myLabel.Content = sk(X)

                    myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

                    Canvas.SetTop(myLabel, MarginT + 5.5 * gs - myLabel.DesiredSize.Height * 0.5)
                    Canvas.SetLeft(myLabel, MarginL + sh(X) * gs - myLabel.DesiredSize.Width * 0.5)
                    myCanvas.Children.Add(myLabel)
                Next

                Dim strCrit As String = "Friction Loss Method: "

                ' FrSlMethod values other than 0, 1 or 2 leave only the prefix with no method
                ' named.
                Select Case FrSlMethod
                    Case 0 : strCrit = strCrit & "Ave Conveyance.  "
                    Case 1 : strCrit = strCrit & "Ave Friction Slope.  "
                    Case 2 : strCrit = strCrit & "Geometric Mean.  "
                End Select
                ' The profile name is only shown for current results.
                If ProfileName <> "" And ResultsAreCurrent Then strCrit = strCrit & "Flow Profile: " & ProfileName & ".  "

                Dim Crit As Boolean = False
                Dim Supercrit As Boolean = False

                ' One x center per entry of oa; both hold 22 items and the cell loop indexes them
                ' together.
                Dim OrArray As Single() = {0.625, 2.25, 5.375, 7.85, 9.6, 11.4, 13.05, 14.7, 16.45, 18.15, 20.0, 21.75, 23.25, 25.0, 27.0, 28.75, 30.25, 32.0, 34.0, 35.75, 37.25, 39.0}

                J = 0
                Dim sSectDesc As String = ""
                Dim r2 As Integer = 1
                ' The step sign follows ReverseRep so the same For loop walks sect..esect up or
                ' down, while J always counts rows 1..22 from the top of the page.
                If ReverseRep Then r2 = -1

                For Z = sect To esect Step r2
                    J = J + 1
                    ' Sections with no id are shown by number, such as "Section 7".
                    If SecId(Z) = "" Then sSectDesc = "Section " & Z.ToString Else sSectDesc = SecId(Z)

                    Dim sRiverSta As String = ""
                    Dim rs As Single = RiverSta(Z)
                    ' Splits the river station into hundreds and remainder, e.g. 1234.6 becomes 12
                    ' and 34.6, printed "12+35".
                    Dim irs As Integer = Fix(rs / 100)
                    Dim rs2 As Single = rs - irs * 100
                    ' A remainder of 99.5 or more would round to "100", so it rolls into the next
                    ' hundred: 1299.7 prints as "13+00" rather than "12+100".
                    If rs2 >= 99.5! Then
                        irs = irs + 1
                        rs2 = 0!
                    End If
                    sRiverSta = Format(irs, "0") & "+" & Format(rs2, "00")

                    Dim sRlCh As String, sRlLOB As String, sRlROB As String, sSh As String
                    ' Section 1 has no upstream reach, so its three reach lengths print "n/a".
                    If Z = 1 Then sRlCh = "n/a" Else sRlCh = Format(RlCh(Z), UnitFormat) ' reaches don't apply to crosssection
                    If Z = 1 Then sRlLOB = "n/a" Else sRlLOB = Format(RlLOB(Z), UnitFormat)
                    If Z = 1 Then sRlROB = "n/a" Else sRlROB = Format(RlROB(Z), UnitFormat)

                    sSh = "n/a"
                    ' Shear is printed only where a channel reach exists (Z > 1 and RlCh(Z) > 0);
                    ' otherwise "n/a".
                    If Z > 1 And RlCh(Z) > 0 Then sSh = Format(Shear(Z), UnitFormat)

                    ' Order here must match OrArray and the headings; the Vel column is total
                    ' discharge divided by the summed channel and overbank area.
                    Dim oa As String() = {Z.ToString, sRiverSta, sSectDesc, Format(QTot(Z), UnitFormat),
                        Format(ChInvEl(Z), UnitFormat), Format(ChHGL(Z), UnitFormat), Format(QTot(Z) / (ArCh(Z) + ArLOB(Z) + ArROB(Z)), UnitFormat), Format(ChEGL(Z), UnitFormat),
                        Format(TopWid(Z), UnitFormat), sSh, Format(QCh(Z), UnitFormat), Format(VelCh(Z), UnitFormat), Format(NvCh(Z), "0.000"), sRlCh,
                        Format(QLOB(Z), UnitFormat), Format(VelLOB(Z), UnitFormat), Format(NvLOB(Z), "0.000"), sRlLOB, Format(QROB(Z), UnitFormat), Format(VelROB(Z), UnitFormat), Format(NvROB(Z), "0.000"), sRlROB}

                    ' enter columns

                    For X = 0 To UBound(OrArray)

                        myLabel = New Label
                        myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")

                        myLabel.FontSize = 10

                        myLabel.Content = oa(X)
                        Select Case X
                            ' Non-channel sections replace the name cell with a pointer to their
                            ' own tabulation in italics.
                            Case 2:
                                If SectionType(Z) <> "Channel" Then
                                    myLabel.Content = "See " & SectionType(Z) & " Tabulation"
                                    myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                                End If
                            Case 5
                                ' Depth is ChHGL minus invert. Within 0.01 * SIFt of Cd(Z) the WSE
                                ' gets "*"; with Cd = 2.00 and SIFt = 1, a depth of 2.005 is
                                ' marked, 1.90 falls to the next test.
                                If Math.Abs(ChHGL(Z) - ChInvEl(Z) - Cd(Z)) <= 0.01 * SIFt Then       ' Critical depth?
                                    myLabel.Content = myLabel.Content & "*"
                                    Crit = True
                                ElseIf ChHGL(Z) - ChInvEl(Z) < Cd(Z) Then
                                    myLabel.Content = myLabel.Content & "**"
                                    Supercrit = True
                                End If
                        End Select

                        myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

                        ' Row J sits J gs below the 5.5 gs unit row, so row 1 is at 6.5 gs, just
                        ' under the heading rule at 6 gs.
                        Canvas.SetTop(myLabel, MarginT + (5.5 + J) * gs - myLabel.DesiredSize.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + OrArray(X) * gs - myLabel.DesiredSize.Width * 0.5)
                        myCanvas.Children.Add(myLabel)

                        ' For non-channel sections only No., River Sta and the "See ..." cell are
                        ' drawn; the remaining columns are left empty.
                        If SectionType(Z) <> "Channel" And X = 2 Then Exit For

                    Next X

                Next

                ' Footnotes are added only when at least one row on this page used the matching
                ' mark.
                If Crit = True Then strCrit = strCrit & "* Critical depth assumed.  "
                If Supercrit = True Then strCrit = strCrit & "** Supercritical depth.  "

                ' labels at the bottom of the sheet

                myLabel = New Label
                myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                myLabel.FontSize = 10
                myLabel.Content = strCrit
                myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                ' The footer sits at 29.5 gs, between the rule at 29 gs and the bottom border at
                ' 30 gs.
                Canvas.SetTop(myLabel, MarginT + 29.5 * gs - myLabel.DesiredSize.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 1)
                myCanvas.Children.Add(myLabel)

                If CSFilename <> "" Then
                    myLabel = New Label
                    myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                    myLabel.FontSize = 8
                    myLabel.Content = "Project File: " & CSFilename

                    myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

                    Canvas.SetTop(myLabel, MarginT + 29.5 * gs - myLabel.DesiredSize.Height * 0.5)
                    ' The project file name is right-aligned to the table's right border on the
                    ' same line as the footnotes.
                    Canvas.SetLeft(myLabel, MarginL + 40 * gs - myLabel.DesiredSize.Width)
                    myCanvas.Children.Add(myLabel)
                End If

                ' The watermark is added before the transform is set, so it turns with the rest of
                ' the page content.
                AddWatermark(myCanvas)

                ' rotate 90 degrees counter-clockwise

                Dim group As TransformGroup = New TransformGroup()
                Dim rotate As RotateTransform = New RotateTransform()
                ' Rotation by -90 turns landscape coordinates counter-clockwise, which moves the
                ' content above the page; translating down by the canvas height (1056) brings it
                ' back onto the sheet.
                rotate.Angle = -90
                group.Children.Add(rotate)
                Dim translate As TranslateTransform = New TranslateTransform()
                translate.X = 0
                translate.Y = myCanvas.Height
                group.Children.Add(translate)
                myCanvas.RenderTransform = group

                Dim c As New PageContent

                ' PageContent takes its FixedPage through IAddChild.AddChild.
                DirectCast(c, System.Windows.Markup.IAddChild).AddChild(myFixedPage)

                myReport.Pages.Add(c)

                PageNo = PageNo + 1

                If ReverseRep Then
                    ' Reverse order: the next page starts one below the current lowest section.
                    ' With 50 sections page 2 runs 28..7 and page 3 runs 6..1 after clamping.
                    sect = esect - 1             ' start with next
                    esect = sect - SectionsPerPage + 1

                    If esect < 1 Then esect = 1
                Else
                    sect = esect + 1
                    ' Forward order: after page 0 (1..22) this gives sect 23 and esect 2 * 22 =
                    ' 44; the clamp trims the last page to TotSec.
                    esect = (currPage + 1) * SectionsPerPage + SectionsPerPage
                    If esect > TotSec Then esect = TotSec
                End If

            Next

        Catch ex As Exception
            ' The message box is the only error report; no page for the failed pass is added.
            MsgBox(ex.Message)
        Finally


        End Try
    End Sub

End Class
