' Builds one of two user-defined custom tabular reports as landscape fixed pages and appends them
' to MyReport. Each pass of the page loop draws a canvas with the page header, shaded alternate
' rows, cell frames, column separators, headings, unit captions, the data rows for the current
' block of line numbers, a notes line and the project filename. It then rotates the canvas so the
' portrait-sized page shows the content in landscape. HKPw and LopPw hold the first and last line
' numbers of the current page and are moved on after each page, forwards or backwards depending on
' ReverseRep. Column widths come from CustomColName(ReportNum, column, 3) in grid units scaled by
' _gridScale. gridLines, sData, CurrentX, CurrentY, EndX, EndY and PageNo are class state shared
' with this method.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class CompositeReportWindow
    Inherits Window

    ''' <summary>
    ''' Because the canvas is later rotated by -90 degrees, horizontal positions run along the page
    ''' height and vertical positions along the page width. That is why right edges use
    ''' pageContent.Height - MarginT and bottom edges use pageContent.Width - MarginL.
    ''' </summary>
    Public Sub BuildCustomReport()
        ' creates the custom report
        Select Case ReportNum
            ' Picks the column count of the selected report. A ReportNum other than 1 or 2 leaves
            ' CustomCols as it was.
            Case 1
                CustomCols = CustomCols1
            Case 2
                CustomCols = CustomCols2
        End Select

        Dim NoLineNums As Boolean = False
        Select Case ReportNum
            Case 1
                ' The saved report setting ends with "True" when the line-number column is to be
                ' hidden.
                If My.Settings.SettingCustomReport1.EndsWith("True") Then NoLineNums = True
            Case 2
                If My.Settings.SettingCustomReport2.EndsWith("True") Then NoLineNums = True
        End Select

        Try
            ' PageSpan is the usable table width in grid units, FromPw is the number of data rows
            ' per page, and PageSz is the portrait page size. If no paper flag is set, the
            ' defaults 40 and 24 are kept with an empty Size.
            Dim PageSpan As Integer = 40
            Dim FromPw As Object = 24
            Dim PageSz As Object = New Size()
            If Report.Tabloid Then
                PageSpan = 64
                FromPw = 34
                PageSz = New Size(1056, 1632)
            ElseIf Report.Letter Then
                PageSpan = 40
                FromPw = 24
                PageSz = New Size(816, 1056)
            ElseIf Report.Legal Then
                PageSpan = 52
                FromPw = 24
                PageSz = New Size(816, 1344)
            End If

            ' X1 is the page count
            Dim X1 As Integer = 0
            ' PageStartLine is the page loop counter
            Dim PageStartLine As Integer = 0
            Dim HKPw As Integer = 1
            Dim LopPw As Integer = FromPw
            ' First page ends at row FromPw, clipped when the project has fewer lines.
            If LopPw > LastLineNo Then LopPw = LastLineNo
            If ReverseRep = True Then
                HKPw = LastLineNo
                LopPw = LastLineNo - FromPw + 1
                If LopPw < 1 Then LopPw = 1
            End If
            ' Rounds the page count up: 50 / 24 gives 2, and 2 * 24 = 48 < 50 adds a third page.
            ' With LastLineNo = 0 no page is built.
            X1 = Fix(LastLineNo / FromPw)
            If X1 * FromPw < LastLineNo Then X1 += 1
            For PageStartLine = 0 To X1 - 1

                ' Every page gets the same size, so the paginator and canvas match the FixedPage
                ' dimensions.
                MyReport.DocumentPaginator.PageSize = PageSz
                Dim pageContent As New FixedPage
                pageContent.Width = PageSz.Width
                pageContent.Height = PageSz.Height

                Dim PageCanvas As New Canvas
                PageCanvas.Width = MyReport.DocumentPaginator.PageSize.Width
                PageCanvas.Height = MyReport.DocumentPaginator.PageSize.Height
                pageContent.Children.Add(PageCanvas)

                ' add the report title
                Dim oLbl1 As New Label
                oLbl1.Foreground = Brushes.Black
                oLbl1.FontFamily = New FontFamily("Arial")
                oLbl1.FontSize = 24
                ' The entry one past the last column holds the report's name.
                oLbl1.Content = CustomColName(ReportNum, CustomCols + 1, 0) & " Report"
                ' The asterisk ties in with the notes line, which then says the results are out of
                ' date.
                If ResultsAreCurrent = False Then oLbl1.Content = oLbl1.Content & "*"
                Canvas.SetTop(oLbl1, MarginT)
                Canvas.SetLeft(oLbl1, MarginL - 6)
                PageCanvas.Children.Add(oLbl1)

                ' add the project name label
                Dim oLbl As Label
                oLbl = New Label
                oLbl.FontSize = 10
                oLbl.Content = "Project Name: " & ProjTitle
                ' Measuring with infinite space gives the natural text size, used here to
                ' right-align the label against the rotated right edge.
                oLbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim sz As Size = oLbl.DesiredSize
                Canvas.SetTop(oLbl, MarginT)
                Canvas.SetLeft(oLbl, pageContent.Height - MarginT - sz.Width + 6)
                PageCanvas.Children.Add(oLbl)

                ' add the product name label
                oLbl = New Label
                oLbl.FontSize = 10
                oLbl.Content = ProdName & AppVersion
                oLbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = oLbl.DesiredSize
                ' Centred on a point 41 units down from the margin.
                Canvas.SetTop(oLbl, MarginL + 41 - sz.Height * 0.5)
                Canvas.SetLeft(oLbl, MarginT - 6)
                PageCanvas.Children.Add(oLbl)

                ' add the date label
                oLbl = New Label
                oLbl.FontSize = 10
                oLbl.Content = DateString
                oLbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = oLbl.DesiredSize
                ' Placed under the project name and right-aligned the same way.
                Canvas.SetTop(oLbl, MarginT + 36 - sz.Height * 0.5)
                Canvas.SetLeft(oLbl, pageContent.Height - MarginT - sz.Width + 6)
                PageCanvas.Children.Add(oLbl)

                ' add light gray grid lines
                gridLines = New Path()
                gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
                gridLines.StrokeThickness = _gridScale
                sData = ""
                ' Draws a band one grid unit thick through the centre of every second row,
                ' matching the row centres at 4.5 + row used below. Bands stop at the last real
                ' line, so a short final page is not shaded past its data.
                For CursorX = 2 To FromPw Step 2
                    If (PageStartLine * FromPw) + CursorX <= LastLineNo Then
                        CurrentX = MarginL
                        CurrentY = MarginT + (4.5 + CursorX) * _gridScale
                        EndX = pageContent.Height - MarginT
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                    End If
                Next
                ' Geometry.Parse reads the path mini-language; invariant culture keeps decimal
                ' points from turning into commas.
                gridLines.Data = Geometry.Parse(sData)
                PageCanvas.Children.Add(gridLines)

                ' add header cell frames
                gridLines = New Path()
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                ' Traces a closed rectangle from 54 units below the top margin to the bottom-right
                ' corner and back.
                CurrentX = MarginL
                CurrentY = MarginT + 54
                EndX = pageContent.Height - MarginT
                EndY = pageContent.Width - MarginL
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                PageCanvas.Children.Add(gridLines)

                ' add data cell frames
                gridLines = New Path()
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                CurrentX = MarginL
                ' Horizontal rule under the heading and units rows, 5 grid units down.
                CurrentY = MarginT + 5 * _gridScale
                EndX = pageContent.Height - MarginT
                EndY = CurrentY
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                CurrentX = MarginL
                ' Horizontal rule 24 units above the bottom, separating the table from the notes
                ' line.
                CurrentY = pageContent.Width - MarginL - 24
                EndX = pageContent.Height - MarginT
                EndY = CurrentY
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                Dim ColPos As Single = 0
                ' Accumulates each column's right edge and draws a vertical separator there. The
                ' line-number column is 1.5 units wide. Edges at 0, which happens when line
                ' numbers are hidden, and edges at or beyond PageSpan are skipped. Columns that do
                ' not fit on the page are dropped rather than wrapped.
                For CursorX = 0 To CustomCols
                    If CursorX = 0 And NoLineNums = False Then
                        ColPos += 1.5
                    ElseIf CursorX > 0 Then
                        ColPos += CustomColName(ReportNum, CursorX, 3)
                    End If
                    If ColPos > 0 And ColPos < PageSpan Then
                        CurrentX = MarginL + ColPos * _gridScale
                        CurrentY = MarginT + 2.25 * _gridScale
                        EndY = pageContent.Width - MarginL - 24
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    End If
                Next
                gridLines.Data = Geometry.Parse(sData)
                PageCanvas.Children.Add(gridLines)

                ' add the column headings
                ColPos = 0
                If NoLineNums = False Then
                    oLbl = New Label
                    oLbl.FontFamily = New FontFamily("Arial Bold")
                    oLbl.FontSize = 11
                    ' The vbCr splits the caption into two lines.
                    oLbl.Content = "Line" & vbCr & "No."
                    oLbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = oLbl.DesiredSize
                    Canvas.SetTop(oLbl, MarginT + 3.125 * _gridScale - sz.Height * 0.5)
                    Canvas.SetLeft(oLbl, MarginL + 0.75 * _gridScale - sz.Width * 0.5)
                    PageCanvas.Children.Add(oLbl)
                    ColPos += 1.5
                End If
                ' Each heading is centred in its column: right edge minus half the width. For a
                ' column 4 units wide ending at 7.5, the centre is 5.5 grid units.
                For CursorX = 1 To CustomCols
                    ColPos = ColPos + CustomColName(ReportNum, CursorX, 3)
                    If ColPos < PageSpan Then
                        oLbl = New Label
                        oLbl.FontFamily = New FontFamily("Arial Bold")
                        oLbl.FontSize = 11
                        oLbl.Content = CustomColName(ReportNum, CursorX, 1)
                        oLbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz = oLbl.DesiredSize
                        Canvas.SetTop(oLbl, MarginT + 3.125 * _gridScale - sz.Height * 0.5)
                        ' The same ColPos < PageSpan test as the separators keeps headings, units
                        ' and values aligned to the drawn columns.
                        Canvas.SetLeft(oLbl, MarginL + ((ColPos - (CustomColName(ReportNum, CursorX, 3) * 0.5)) * _gridScale) - sz.Width * 0.5)
                        PageCanvas.Children.Add(oLbl)
                    End If
                Next
                ' Second pass over the columns for the unit captions, shown in parentheses on the
                ' row 4.5 units down.
                ColPos = 0
                If NoLineNums = False Then ColPos += 1.5
                For CursorX = 1 To CustomCols
                    ColPos = ColPos + CustomColName(ReportNum, CursorX, 3)
                    If ColPos < PageSpan Then
                        oLbl = New Label
                        oLbl.FontFamily = New FontFamily("Arial Bold")
                        oLbl.FontSize = 11
                        ' String comparison with Nothing also treats an empty string as Nothing,
                        ' so blank units produce no label.
                        If CustomColName(ReportNum, CursorX, 2) <> Nothing Then
                            oLbl.Content = "(" & CustomColName(ReportNum, CursorX, 2) & ")"
                            oLbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz = oLbl.DesiredSize
                            Canvas.SetTop(oLbl, MarginT + 4.5 * _gridScale - sz.Height * 0.5)
                            Canvas.SetLeft(oLbl, MarginL + ((ColPos - (CustomColName(ReportNum, CursorX, 3) * 0.5)) * _gridScale) - sz.Width * 0.5)
                            PageCanvas.Children.Add(oLbl)
                        End If
                    End If
                Next

                ' add data columns starting with line no. column
                Dim LineCnt As Integer = 0
                Dim IsCriticalDepth As Boolean = False
                Dim AtStep As Integer = 1
                If ReverseRep Then AtStep = -1
                For ConnectingScanIndex = HKPw To LopPw Step AtStep
                    LineCnt += 1
                    ColPos = 0
                    If NoLineNums = False Then
                        oLbl = New Label
                        oLbl.FontFamily = New FontFamily("Arial")
                        oLbl.FontSize = 11
                        ' Diverting lines get a "d" suffix, explained by the diversion note
                        ' further down.
                        If IsDiversion(ConnectingScanIndex) = True Then
                            oLbl.Content = ConnectingScanIndex.ToString & "d"
                        Else
                            oLbl.Content = ConnectingScanIndex.ToString
                        End If
                        oLbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz = oLbl.DesiredSize
                        Canvas.SetTop(oLbl, MarginT + (4.5 + LineCnt) * _gridScale - sz.Height * 0.5)
                        Canvas.SetLeft(oLbl, MarginL + 0.75 * _gridScale - sz.Width * 0.5)
                        PageCanvas.Children.Add(oLbl)
                        ColPos += 1.5
                    End If
                    For CursorX = 1 To CustomCols
                        ColPos = ColPos + CustomColName(ReportNum, CursorX, 3)
                        If ColPos < PageSpan Then
                            oLbl = New Label
                            oLbl.FontFamily = New FontFamily("Arial")
                            oLbl.FontSize = 11
                            oLbl.Content = GetCustomRepValue(ReportNum, CursorX, ConnectingScanIndex)
                            oLbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz = oLbl.DesiredSize
                            Canvas.SetTop(oLbl, MarginT + (4.5 + LineCnt) * _gridScale - sz.Height * 0.5)
                            ' Identifier columns are left-aligned at the column's left edge. All
                            ' other values are centred like their headings.
                            If CustomColName(ReportNum, CursorX, 0).StartsWith("Line ID") Or
                                    CustomColName(ReportNum, CursorX, 0).StartsWith("Inlet ID") Or
                                    CustomColName(ReportNum, CursorX, 0) = "Area Id" Or
                                    CustomColName(ReportNum, CursorX, 0) = "Runoff Id" Then
                                Canvas.SetLeft(oLbl, MarginL + ((ColPos - CustomColName(ReportNum, CursorX, 3)) * _gridScale))
                            Else
                                Canvas.SetLeft(oLbl, MarginL + ((ColPos - (CustomColName(ReportNum, CursorX, 3) * 0.5)) * _gridScale) - sz.Width * 0.5)
                            End If
                            PageCanvas.Children.Add(oLbl)
                            ' A value ending in "**" marks a critical-depth result and turns on
                            ' the matching note for this page.
                            If oLbl.Content.ToString.EndsWith("**") Then IsCriticalDepth = True
                        End If
                    Next
                Next

                ' add the notes label
                Dim RepNotes As String = "Notes:"
                ' Notes describe the rainfall settings used. The frequency factor is read for the
                ' current return period and only mentioned when it differs from 1.
                If RtnP > 0 Then
                    RepNotes += " IDF File = " & IdfFilename & ", Return Period = " & RtnP.ToString & "-yrs."
                End If
                Dim Factor As Single = Coefficients(GetReturnPeriodIndex(RtnP))
                If Factor <> 1 And Val(RtnP) > 0 Then
                    RepNotes += "  Frequency Correction Factor of " & Format(Factor, "0.00") & " applied to runoff."
                End If
                If UseInletCaptured Then RepNotes += "  Total Qs limited to inlet captured flows."
                If SupressTc Then RepNotes += "  Pipe travel time suppressed."
                ' Stale results replace all earlier notes with the single warning that matches the
                ' title's asterisk.
                If ResultsAreCurrent = False Then
                    RepNotes = "* Results are not current with inputs."
                End If
                If LastLineNo = 0 Then RepNotes = ""
                ' Adds the shape legend once if any line on this page has a rectangular,
                ' elliptical or arch section.
                For CursorX = HKPw To LopPw Step AtStep
                    Select Case LType(CursorX)
                        Case ShapeType.Rectangle, ShapeType.Elliptical, ShapeType.Arch
                            RepNotes += "  r = rectangular e = elliptical a = arch"
                            Exit For
                    End Select
                Next
                If IsCriticalDepth Then RepNotes += "  ** Critical Depth"
                ' Only the first diverting line on the page gets its target line named.
                For CursorX = HKPw To LopPw Step AtStep
                    If IsDiversion(CursorX) = True Then
                        RepNotes += "  d - Diverts to Line " & DivMateLine(CursorX).ToString
                        Exit For
                    End If
                Next
                oLbl = New Label
                oLbl.FontFamily = New FontFamily("Arial")
                oLbl.FontSize = 10
                oLbl.Content = RepNotes
                oLbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = oLbl.DesiredSize
                ' Notes sit in the 24-unit strip below the bottom rule, left-aligned.
                Canvas.SetTop(oLbl, pageContent.Width - MarginL - 12 - sz.Height * 0.5)
                Canvas.SetLeft(oLbl, MarginL + 1)
                PageCanvas.Children.Add(oLbl)

                ' add the project filename
                If SwsFilename <> "" Then
                    oLbl = New Label
                    oLbl.FontFamily = New FontFamily("Arial Italic")
                    oLbl.FontSize = 8
                    oLbl.Content = "Project File: " & SwsFilename
                    oLbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = oLbl.DesiredSize
                    ' Same strip as the notes, right-aligned to the rotated right edge.
                    Canvas.SetTop(oLbl, pageContent.Width - MarginL - 12 - sz.Height * 0.5)
                    Canvas.SetLeft(oLbl, pageContent.Height - MarginT - sz.Width)
                    PageCanvas.Children.Add(oLbl)
                End If

                If My.Settings.IsReg = False Then AddWatermark(PageCanvas)

                ' Rotating by -90 degrees about the origin moves the content into negative y.
                ' Translating down by the canvas height, the portrait page height, brings it back
                ' onto the page in landscape orientation.
                Dim MyGT As New TransformGroup
                Dim MyRT As New RotateTransform
                MyRT.Angle = -90
                MyGT.Children.Add(MyRT)
                Dim MyTT As New TranslateTransform
                MyTT.X = 0
                MyTT.Y = PageCanvas.Height
                MyGT.Children.Add(MyTT)
                PageCanvas.RenderTransform = MyGT

                Dim pageContent1 As New PageContent()
                ' A FixedPage must be wrapped in a PageContent before it can join the document's
                ' page list.
                CType(pageContent1, IAddChild).AddChild(pageContent)
                MyReport.Pages.Add(pageContent1)
                PageNo += 1
                If ReverseRep Then
                    HKPw = LopPw - 1
                    LopPw = HKPw - FromPw + 1
                    If LopPw < 1 Then LopPw = 1
                Else
                    HKPw = LopPw + 1
                    LopPw = (PageStartLine + 1) * FromPw + FromPw
                    If LopPw > LastLineNo Then LopPw = LastLineNo
                End If

            Next

        Catch ex As Exception
            ' Any failure stops page building with a message box. Pages already added stay in
            ' MyReport.
            MsgBox(ex.Message)
        Finally

        End Try

    End Sub

End Class
