' Builds the inline weir table as printable landscape pages and appends them to the fixed document
' MyReport. Sections are walked in blocks of 22 indices, in ascending order or in descending order
' when ReverseRep is set. Each block becomes one page: a header, the table frame and column
' titles, one row per weir section in the block, and a footer. The page is then watermarked and
' rotated. Layout reads shared state: the margins MarginL and MarginT, the grid unit gs, and the
' per-section arrays indexed 1 to TotSec. It also reuses the shared drawing fields gridLines,
' sData and x1 to y2, and advances PageNo once for every page added.
Imports System.ComponentModel
Imports Microsoft.Win32
Imports Microsoft.VisualBasic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports C1.WPF.FlexGrid
Imports System.Deployment.Application
Imports System.Windows.Controls.Primitives
Imports System.Globalization

Partial Public Class ReportViewer
    Inherits Window

    ''' <summary>
    ''' The table spans 40 gs units horizontally. Columns and rows are placed in gs units measured
    ''' from the margins, so changing gs scales the whole layout.
    ''' </summary>
    Public Sub BuildWeirReport()
        Try
            Dim pgSize As Size
            ' At 96 device-independent pixels per inch this is a letter page of 816 by 1056.
            ' Content is laid out as if the page were landscape and is rotated onto it near the
            ' end of each page.
            pgSize = New Size(8.5 * 96, 11 * 96)
            Dim ii As Integer
            Dim ixstart As Integer
            Dim ixend As Integer
            Dim RowCnt As Integer
            Dim PgCnt As Integer
            Dim PgInc As Integer
            ' Each page covers 22 section indices, not 22 weirs. Only the weir sections within
            ' that index range are printed, so a page can carry fewer than 22 rows.
            PgInc = 22
            PgCnt = 0
            ixstart = 1
            ixend = PgInc
            If ixend > TotSec Then ixend = TotSec
            ' In reverse order the first page starts at the last section and runs down 22 indices.
            ' For example, TotSec = 50 gives 50 down to 29, and the lower bound is clamped to
            ' section 1.
            If ReverseRep = True Then
                ixstart = TotSec
                ixend = TotSec - PgInc + 1
                If ixend < 1 Then ixend = 1
            End If
            ' This is a ceiling division. For example, TotSec = 50 gives Fix(50/22) = 2, and since
            ' 44 < 50 the count becomes 3 pages. TotSec = 0 gives no pages at all.
            PgCnt = Fix(TotSec / PgInc)
            If (PgCnt * PgInc) < TotSec Then PgCnt = PgCnt + 1
            For ii = 0 To PgCnt - 1
                Dim page As New FixedPage()
                MyReport.DocumentPaginator.PageSize = pgSize
                page.Width = pgSize.Width
                page.Height = pgSize.Height
                Dim pageCanvas As New Canvas
                pageCanvas.Width = MyReport.DocumentPaginator.PageSize.Width
                pageCanvas.Height = MyReport.DocumentPaginator.PageSize.Height
                page.Children.Add(pageCanvas)

                '------------------------------------------------
                ' Header Stuff
                '------------------------------------------------
                Dim lbl As Label
                lbl = New Label
                lbl.Foreground = Brushes.Black
                lbl.FontFamily = New FontFamily("Arial")
                lbl.FontSize = 24
                lbl.Content = "Inline Weir Tabulation"
                ' The trailing asterisk marks output whose results are not current. The footer
                ' only names the flow profile when results are current.
                If ResultsAreCurrent = False Then lbl.Content = lbl.Content & "*"
                Canvas.SetTop(lbl, MarginT)
                Canvas.SetLeft(lbl, MarginL - 0.25 * gs)
                pageCanvas.Children.Add(lbl)
                lbl = New Label
                lbl.FontSize = 10
                lbl.Content = "Project Name: " & ProjTitle
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim size1 As Size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT)
                Canvas.SetLeft(lbl, MarginL + 40 * gs - size1.Width + 0.25 * gs)
                pageCanvas.Children.Add(lbl)
                lbl = New Label
                lbl.FontSize = 10
                lbl.Content = "Channel Studio " & AppVersion
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                size1 = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 1.7 * gs - size1.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL - 0.25 * gs)
                pageCanvas.Children.Add(lbl)
                If My.Settings.License <> "" Then
                    lbl = New Label
                    lbl.FontSize = 12
                    lbl.Content = My.Settings.License
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    size1 = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 1.6 * gs - size1.Height * 0.5)
                    ' Canvas height is used to centre the license line horizontally because the
                    ' canvas is rotated to landscape. Its 1056 height becomes the visible width,
                    ' so the text centres around 528.
                    Canvas.SetLeft(lbl, pageCanvas.Height * 0.5 - size1.Width * 0.5)
                    pageCanvas.Children.Add(lbl)
                End If
                lbl = New Label
                lbl.FontSize = 10
                lbl.Content = DateString
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                size1 = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 1.5 * gs - size1.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 40 * gs - size1.Width + 0.25 * gs)
                pageCanvas.Children.Add(lbl)

                '------------------------------------------------
                ' Draw the Grid lines between sections
                '------------------------------------------------
                gridLines = New Path()
                gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
                gridLines.StrokeThickness = gs
                sData = ""
                For X = 2 To PgInc Step 2
                    If (ii * PgInc + X <= TotSec) Then
                        x1 = MarginL
                        y1 = MarginT + (5.5 + X) * gs
                        x2 = x1 + 40 * gs
                        ' Coordinates are written with the invariant culture so that
                        ' Geometry.Parse always sees a period as the decimal mark. A comma decimal
                        ' would collide with the comma that separates X from Y.
                        sData = sData & " M " & Convert.ToString(x1, CultureInfo.InvariantCulture) & "," & Convert.ToString(y1, CultureInfo.InvariantCulture)
                        sData = sData & " H " & Convert.ToString(x2, CultureInfo.InvariantCulture)
                    End If
                Next
                gridLines.Data = Geometry.Parse(sData)
                pageCanvas.Children.Add(gridLines)
                '-------------------------------------------
                ' Draw Main Table Grid
                '-------------------------------------------
                gridLines = New Path()
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                'Outline Box
                x1 = MarginL
                y1 = MarginT + 2.25 * gs
                x2 = x1 + 40 * gs
                y2 = y1 + 27.75 * gs
                sData = sData & " M " & Convert.ToString(x1, CultureInfo.InvariantCulture) & "," & Convert.ToString(y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(x2, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(y2, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(x1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(y1, CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                pageCanvas.Children.Add(gridLines)
                '
                gridLines = New Path()
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                x1 = MarginL
                ' This rule closes the header block, which spans 3.75 to 6 gs and holds the column
                ' titles and units. The rule at 3.75 gs lies under the group titles.
                y1 = MarginT + 6 * gs
                x2 = x1 + 40 * gs
                y2 = y1
                sData = sData & " M " & Convert.ToString(x1, CultureInfo.InvariantCulture) & "," & Convert.ToString(y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(x2, CultureInfo.InvariantCulture)
                x1 = MarginL
                y1 = MarginT + 3.75 * gs
                x2 = x1 + 40 * gs
                y2 = y1
                sData = sData & " M " & Convert.ToString(x1, CultureInfo.InvariantCulture) & "," & Convert.ToString(y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(x2, CultureInfo.InvariantCulture)
                '
                x1 = MarginL
                ' This rule at 29 gs separates the data rows from the footer line, which is drawn
                ' at 29.5 gs.
                y1 = MarginT + 29 * gs
                x2 = x1 + 40 * gs
                y2 = y1
                sData = sData & " M " & Convert.ToString(x1, CultureInfo.InvariantCulture) & "," & Convert.ToString(y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(x2, CultureInfo.InvariantCulture)
                '
                Dim ColBreak() As Single = New Single() {9, 15, 27}
                For X = 0 To UBound(ColBreak)
                    x1 = MarginL + ColBreak(X) * gs
                    y1 = MarginT + 2.25 * gs
                    y2 = y1 + 26.75 * gs
                    sData = sData & " M " & Convert.ToString(x1, CultureInfo.InvariantCulture) & "," & Convert.ToString(y1, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(y2, CultureInfo.InvariantCulture)
                Next
                Dim ColBreak2() As Single = New Single() {2, 4, 11, 13, 17, 19, 21, 23, 25, 27}
                For X = 0 To UBound(ColBreak2)
                    x1 = MarginL + ColBreak2(X) * gs
                    y1 = MarginT + 3.75 * gs
                    y2 = y1 + 25.25 * gs
                    sData = sData & " M " & Convert.ToString(x1, CultureInfo.InvariantCulture) & "," & Convert.ToString(y1, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(y2, CultureInfo.InvariantCulture)
                Next
                gridLines.Data = Geometry.Parse(sData)
                pageCanvas.Children.Add(gridLines)
                '
                Dim lbl_x_Loc() As Single = New Single() {4.5, 12, 21}
                Dim lblName() As String = New String() {"SECTION", "SUMMARY", "INLINE WEIR"}
                For X = 0 To UBound(lbl_x_Loc)
                    lbl = New Label()
                    lbl.FontFamily = New FontFamily("Arial Bold")
                    lbl.FontSize = 11
                    lbl.Content = lblName(X)
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    size1 = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 3 * gs - size1.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + lbl_x_Loc(X) * gs - size1.Width * 0.5)
                    pageCanvas.Children.Add(lbl)
                Next
                ' Each header label is centred on its x position by subtracting half its measured
                ' width. The same positions are reused for data in ColPos, so header and value
                ' columns line up.
                Dim lbl2_x_Loc() As Single = New Single() {1, 3, 5, 10, 12, 14, 16, 18, 20, 22, 24, 26}
                Dim lblName2() As String = New String() {"No.", "River", "Name", "Crest", "Weir", "Crest", "Q", "WSE", "Vel", "EGL", "Depth", "Top"}
                For X = 0 To UBound(lbl2_x_Loc)
                    lbl = New Label()
                    lbl.FontFamily = New FontFamily("Arial Bold")
                    lbl.FontSize = 10
                    lbl.Content = lblName2(X)
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    size1 = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 4.25 * gs - size1.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + lbl2_x_Loc(X) * gs - size1.Width * 0.5)
                    pageCanvas.Children.Add(lbl)
                Next
                Dim lbl21_x_Loc() As Single = New Single() {3, 10, 12, 14, 26}
                Dim lblName21() As String = New String() {"Sta", "Elev", "Width", "Width", "Width"}
                For X = 0 To UBound(lbl21_x_Loc)
                    lbl = New Label()
                    lbl.FontFamily = New FontFamily("Arial Bold")
                    lbl.FontSize = 10
                    lbl.Content = lblName21(X)
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    size1 = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 4.75 * gs - size1.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + lbl21_x_Loc(X) * gs - size1.Width * 0.5)
                    pageCanvas.Children.Add(lbl)
                Next
                ' The units row follows the unit strings of the current project, so feet, flow and
                ' velocity labels change with the unit system.
                Dim lbl22_x_Loc() As Single = New Single() {3, 10, 12, 14, 16, 18, 20, 22, 24, 26}
                Dim lblName22() As String = New String() {"(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")",
                                                     "(" & UnitQ & ")", "(" & UnitFeet & ")", "(" & UnitVel & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")"}
                For X = 0 To UBound(lbl22_x_Loc)
                    lbl = New Label()
                    lbl.FontFamily = New FontFamily("Arial Bold")
                    lbl.FontSize = 10
                    lbl.Content = lblName22(X)
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    size1 = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 5.5 * gs - size1.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + lbl22_x_Loc(X) * gs - size1.Width * 0.5)
                    pageCanvas.Children.Add(lbl)
                Next
                '-------------------------------------------------------------
                ' end fo the table.. now begin writing the data
                '-------------------------------------------------------------
                Dim ChkFlagString As String
                ChkFlagString = ""
                If ProfileName <> "" And ResultsAreCurrent = True Then ChkFlagString = ChkFlagString & "Flow Profile: " & ProfileName & ".  "
                Dim HasSharp As Boolean
                HasSharp = False
                ' ColPos and the ResString array built below each hold 12 entries. Index 10 in
                ' both is the Depth column that the sharp-crest test checks.
                Dim ColPos() As Single = New Single() {1, 3, 5, 10, 12, 14, 16, 18, 20, 22, 24, 26}
                Dim WeirCount As Integer
                WeirCount = 0
                Dim WeirString As String
                WeirString = ""
                Dim myStep As Integer
                myStep = 1
                ' In reverse order ixstart is above ixend, so the loop must step downward. With
                ' Step 1 it would not run at all.
                If ReverseRep = True Then myStep = -1
                For Z = ixstart To ixend Step myStep
                    If SectionType(Z) = "Weir" Then
                        WeirCount = WeirCount + 1
                        ' A weir without an ID is listed by its section index, for example
                        ' "Section 7".
                        If SecId(Z) = "" Then
                            WeirString = "Section " & Z.ToString
                        Else
                            WeirString = SecId(Z)
                        End If
                        '--------------------------------------------------
                        ' Get Result Strings Here
                        '--------------------------------------------------
                        Dim StaTemp As String
                        StaTemp = ""
                        Dim StaX As Single
                        StaX = RiverSta(Z)
                        Dim xx As Integer
                        Dim remainder As Single
                        ' Stationing is printed in hundreds-plus form. For example, 1234.7 gives
                        ' xx = 12 with remainder 34.7, shown as "12+35". A remainder of 99.5 or
                        ' more would round to "100", so it rolls over instead: 1299.6 prints as
                        ' "13+00".
                        xx = Fix(StaX / 100)
                        remainder = StaX - xx * 100
                        If remainder >= 99.5 Then
                            xx = xx + 1
                            remainder = 0
                        End If
                        StaTemp = Format(xx, "0") & "+" & Format(remainder, "00")
                        Dim Floodplain As Single
                        ' Depth over the crest is the channel water surface less the crest
                        ' elevation. It is clamped to zero when the water is below the crest.
                        Floodplain = ChHGL(Z) - HCrdEl(Z)
                        If Floodplain < 0 Then Floodplain = 0
                        Dim ResString() As String = {Z.ToString, StaTemp, WeirString, Format(HCrdEl(Z), UnitFormat), Format(BrWid(Z), UnitFormat), Format(CrestLen(Z), UnitFormat), Format(QTot(Z), UnitFormat),
                                                      Format(ChHGL(Z), UnitFormat), Format(VelCh(Z), UnitFormat), Format(ChEGL(Z), UnitFormat), Format(Floodplain, UnitFormat), Format(TopWid(Z), UnitFormat)}
                        '
                        For X = 0 To UBound(ColPos)
                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 10
                            lbl.Content = ResString(X)
                            ' A weir is flagged sharp crested when its width is under half the
                            ' depth over the crest. For example, a depth of 4 with a width of 1.5
                            ' is flagged because 1.5 < 2. The flag adds an asterisk to the Depth
                            ' value and a note to the footer.
                            If X = 10 And BrWid(Z) < Floodplain * 0.5 Then
                                lbl.Content = lbl.Content & "*"
                                HasSharp = True
                            End If
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            size1 = lbl.DesiredSize
                            ' The row position comes from the count of weirs placed so far, not
                            ' from the section index. This packs weirs into consecutive rows even
                            ' when other section types lie between them.
                            Canvas.SetTop(lbl, MarginT + (5.5 + WeirCount) * gs - size1.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + ColPos(X) * gs - size1.Width * 0.5)
                            pageCanvas.Children.Add(lbl)
                        Next
                    End If
                Next

                If HasSharp Then
                    ChkFlagString = ChkFlagString & "* Sharp Crested."
                    ' The flag is reset so that the next page only footnotes its own sharp-crested
                    ' weirs.
                    HasSharp = False
                End If

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Italic")
                lbl.FontSize = 10
                lbl.Content = ChkFlagString
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                size1 = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 29.5 * gs - size1.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 1)
                pageCanvas.Children.Add(lbl)

                If CSFilename <> "" Then
                    lbl = New Label
                    lbl.FontFamily = New FontFamily("Arial Italic")
                    lbl.FontSize = 8
                    lbl.Content = "Project File: " & CSFilename
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    size1 = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 29.5 * gs - size1.Height * 0.5)
                    ' The file name is right-aligned to the frame's right edge, on the same footer
                    ' line as the flag notes.
                    Canvas.SetLeft(lbl, MarginL + 40 * gs - size1.Width)
                    pageCanvas.Children.Add(lbl)
                End If
                '------------------------------------------------
                ' Add Watermark
                '------------------------------------------------
                AddWatermark(pageCanvas)
                '------------------------------------------------
                ' Rotate by 90 degree
                '------------------------------------------------
                Dim rtLS As New TransformGroup
                Dim rt As New RotateTransform

                ' Rotating by -90 maps a point (x, y) to (y, -x). Translating down by the canvas
                ' height (1056) then gives (y, 1056 - x). The landscape layout therefore fills the
                ' portrait page, with its top edge along the page's left side.
                rt.Angle = -90
                rtLS.Children.Add(rt)

                Dim tt As New TranslateTransform
                tt.X = 0
                tt.Y = pageCanvas.Height
                rtLS.Children.Add(tt)

                pageCanvas.RenderTransform = rtLS

                '------------------------------------------------
                ' End of page
                '------------------------------------------------
                Dim pc As New PageContent
                ' A FixedPage must be wrapped in a PageContent before it can join the fixed
                ' document's page collection.
                CType(pc, IAddChild).AddChild(page)
                MyReport.Pages.Add(pc)
                PageNo = PageNo + 1

                ' Reverse paging continues downward from just below the previous page's end. With
                ' TotSec = 50 the next pages cover 28 to 7 and then 6 to 1.
                If ReverseRep = True Then
                    ixstart = ixend - 1
                    ixend = ixstart - PgInc + 1
                    If ixend < 1 Then ixend = 1
                Else
                    ' Forward paging continues from the next index up to 22 beyond the previous
                    ' page's end. For example, after ii = 0 the range becomes 23 to 44, clamped to
                    ' TotSec.
                    ixstart = ixend + 1
                    ixend = (ii + 1) * PgInc + PgInc
                    If ixend > TotSec Then ixend = TotSec
                End If
            Next

        Catch ex As Exception
            ' On any error the message is shown and building stops. Pages already added to
            ' MyReport stay in the document.
            MsgBox(ex.Message)
        Finally
        End Try
    End Sub

End Class
