' Lays out the "Hydrograph by Return Period" recap as letter-size fixed pages. Each page lists the
' used hydrograph slots with their number, type, name and peak outflow for every active return
' period. A first pass over HydType finds the highest used slot and splits the slots into blocks
' of 36, one block per page, for at most three pages. A second pass draws each page onto a Canvas,
' placing everything from the margins in _gridScale units. Each finished page is wrapped in
' PageContent and appended to savedpagecontent, and the class-level PageNo and pagecounter advance
' once per page, so later calls carry the numbering on.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class PondReportWindow
    Inherits Window

    ''' <summary>
    ''' Pages built by BuildRtnPdRecap, stored at index pagecounter after that counter is
    ''' incremented, so the slot numbering follows pagecounter rather than starting at this method.
    ''' </summary>
    Dim savedpagecontent() As Windows.Documents.PageContent
    ''' <summary>
    ''' Number printed on the next page when Report.PageNos is set; it is bumped after every page
    ''' and never reset here, so it keeps counting across calls.
    ''' </summary>
    Dim PageNo As Integer
    ''' <summary>
    ''' Builds one page per block of up to 36 hydrograph slots and saves each page into
    ''' savedpagecontent; if no slot has a HydType, nPg stays 0 and no page is made.
    ''' </summary>
    Sub BuildRtnPdRecap()
        Try
            ' 8.5 by 11 inches at 96 device-independent units per inch gives 816 by 1056.
            Dim PgSize As Object = New Size(8.5 * 96, 11 * 96)
            Dim Title As Size
            Dim xPg, nPg, iPg, ra, rj As Integer
            Dim maxRts As Object
            ' rPg(1) to rPg(3) hold how many rows pages 1 to 3 must draw; index 0 is unused.
            Dim rPg(3) As Integer
            Dim pg As System.Windows.Documents.FixedPage
            ' Rows per page, so hydrograph slots 1-36, 37-72 and 73 onward fall on pages 1, 2 and
            ' 3.
            maxRts = 36
            nPg = 0
            xPg = 0
            '~~~
            For x = 1 To MaxHyd
                If HydType(x) <> "" Then
                    xPg = x
                    ' The loop runs upward, so each block's count ends as the highest used slot in
                    ' that block, and nPg ends as the block of the highest used slot. For example,
                    ' slots 1-5 and 40 used give rPg(1)=5, rPg(2)=4, nPg=2. Unused slots below the
                    ' highest are still given rows, which stay blank.
                    Select Case xPg
                        Case <= maxRts
                            rPg(1) = xPg
                            nPg = 1
                        Case maxRts + 1 To 2 * maxRts
                            rPg(2) = xPg - maxRts
                            nPg = 2
                        Case Is > maxRts * 2
                            rPg(3) = xPg - 2 * maxRts
                            nPg = 3
                    End Select
                End If
            Next
            '~~~
            For iPg = 1 To nPg
                ' The canvas size below is read back from the paginator, so the page size must be
                ' set before the canvas is sized.
                MyReport.DocumentPaginator.PageSize = PgSize
                pg = New System.Windows.Documents.FixedPage()
                '~~~
                pg.Width = PgSize.Width
                pg.Height = PgSize.Height
                ' create the Canvas
                Dim myCanvas As New Canvas()
                myCanvas.Width = MyReport.DocumentPaginator.PageSize.Width
                myCanvas.Height = MyReport.DocumentPaginator.PageSize.Height
                pg.Children.Add(myCanvas)
                ' add a Label
                Dim myLabel As New Label()
                myLabel.Foreground = System.Windows.Media.Brushes.Black
                myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                myLabel.FontSize = 24
                myLabel.Content = "Hydrograph by Return Period"
                ' The header text is laid out in grid units below MarginT: the title at 0, the
                ' file name at 1 and the version and date at 1.6. Left-hand items sit a quarter
                ' unit left of MarginL.
                Canvas.SetTop(myLabel, MarginT)
                Canvas.SetLeft(myLabel, MarginL - 0.25 * _gridScale)
                myCanvas.Children.Add(myLabel)
                '~~~
                If ProjTitle <> "" Then
                    myLabel = New Label()
                    myLabel.FontSize = 10
                    myLabel.Content = "Project Name: " & ProjTitle
                    ' Measuring with unlimited space fills DesiredSize before layout, so the
                    ' label's width can be subtracted to right-align it. Its right edge lands a
                    ' quarter unit past MarginR.
                    myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Title = myLabel.DesiredSize
                    Canvas.SetTop(myLabel, MarginT)
                    Canvas.SetLeft(myLabel, myCanvas.Width - MarginR - Title.Width + 0.25 * _gridScale)
                    myCanvas.Children.Add(myLabel)
                End If
                '~~~
                myLabel = New Label()
                myLabel.FontSize = 8
                myLabel.Content = "VeldaTix " & AppVersion
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Title = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + 1.6 * _gridScale - Title.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL - 0.25 * _gridScale)
                myCanvas.Children.Add(myLabel)
                '~~~
                If HysFilename <> "" Then
                    myLabel = New Label()
                    myLabel.FontSize = 10
                    myLabel.Content = "File: " & HysFilename
                    myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Title = myLabel.DesiredSize
                    Canvas.SetTop(myLabel, MarginT + 1 * _gridScale - Title.Height * 0.5)
                    Canvas.SetLeft(myLabel, myCanvas.Width - MarginR - Title.Width + 0.25 * _gridScale)
                    myCanvas.Children.Add(myLabel)
                End If
                '~~~
                myLabel = New Label()
                myLabel.FontSize = 10
                ' DateString is Visual Basic's current system date as text.
                myLabel.Content = DateString
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Title = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + 1.6 * _gridScale - Title.Height * 0.5)
                Canvas.SetLeft(myLabel, myCanvas.Width - MarginR - Title.Width + 0.25 * _gridScale)
                myCanvas.Children.Add(myLabel)
                '~~~
                gridLines = New Windows.Shapes.Path
                gridLines.Stroke = New SolidColorBrush(System.Windows.Media.Color.FromRgb(235, 235, 235))
                gridLines.StrokeThickness = _gridScale
                sData = ""
                For X = 2 To rPg(iPg) Step 2
                    X1 = MarginL
                    Y1 = MarginT + (3.5 + X) * _gridScale
                    X2 = X1 + 30 * _gridScale
                    ' InvariantCulture keeps "." as the decimal mark, which Geometry.Parse needs
                    ' because "," separates the coordinates. A comma-decimal culture would break
                    ' the path string.
                    sData &= " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData &= " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                Next
                gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
                myCanvas.Children.Add(gridLines)
                '~~~
                gridLines = New Windows.Shapes.Path
                gridLines.Stroke = System.Windows.Media.Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                'horiz. lines
                X1 = MarginL
                Y1 = MarginT + 2 * _gridScale
                X2 = X1 + 30 * _gridScale
                Y2 = Y1 + 2 * _gridScale
                sData &= " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData &= " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                sData &= " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                sData &= " H " & Convert.ToString(X1, CultureInfo.InvariantCulture)
                sData &= " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                'vert. lines
                X1 = MarginL + 2 * _gridScale
                Y1 = MarginT + 2 * _gridScale
                Y2 = Y1 + 38 * _gridScale
                sData &= " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData &= " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                X1 = MarginL + 6 * _gridScale
                Y1 = MarginT + 2 * _gridScale
                Y2 = Y1 + 38 * _gridScale
                sData &= " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData &= " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                X1 = MarginL + 14 * _gridScale
                Y1 = MarginT + 2 * _gridScale
                Y2 = Y1 + 38 * _gridScale
                sData &= " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData &= " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                ' Dividers every 2 units from 14 to 28 start at row 3, below the "Peak Outflow"
                ' caption. This gives eight two-unit return-period columns ending at the 30-unit
                ' right border.
                Y1 = MarginT + 3 * _gridScale
                Y2 = Y1 + 37 * _gridScale
                For X = 14 To 28 Step 2
                    X1 = MarginL + X * _gridScale
                    sData &= " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData &= " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Next
                'horiz. lines part2
                X1 = MarginL + 14 * _gridScale
                Y1 = MarginT + 3 * _gridScale
                X2 = X1 + 16 * _gridScale
                sData &= " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData &= " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
                myCanvas.Children.Add(gridLines)
                ' add headings
                myLabel = New Label
                myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                myLabel.FontSize = 10
                myLabel.Content = "Hyd."
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Title = myLabel.DesiredSize
                ' The two-line headings are centred at rows 2.65 and 3.25 inside the two-unit
                ' heading band.
                Canvas.SetTop(myLabel, MarginT + 2.65 * _gridScale - Title.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 0.2 * _gridScale)
                myCanvas.Children.Add(myLabel)
                myLabel = New Label
                myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                myLabel.FontSize = 10
                myLabel.Content = "No."
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Title = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + 3.25 * _gridScale - Title.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 0.2 * _gridScale)
                myCanvas.Children.Add(myLabel)
                myLabel = New Label
                myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                myLabel.FontSize = 10
                myLabel.Content = "Hydrograph"
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Title = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + 2.65 * _gridScale - Title.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 2.2 * _gridScale)
                myCanvas.Children.Add(myLabel)
                myLabel = New Label
                myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                myLabel.FontSize = 10
                myLabel.Content = "Type"
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Title = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + 3.25 * _gridScale - Title.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 2.2 * _gridScale)
                myCanvas.Children.Add(myLabel)
                myLabel = New Label
                myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                myLabel.FontSize = 10
                myLabel.Content = "Hydrograph"
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Title = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + 2.65 * _gridScale - Title.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 6.2 * _gridScale)
                myCanvas.Children.Add(myLabel)
                myLabel = New Label
                myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                myLabel.FontSize = 10
                myLabel.Content = "Name"
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Title = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + 3.25 * _gridScale - Title.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 6.2 * _gridScale)
                myCanvas.Children.Add(myLabel)
                myLabel = New Label
                myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                myLabel.FontSize = 10
                ' UnitQ supplies the flow unit shown in the caption, which is centred over the
                ' outflow area at unit 22, midway between 14 and 30.
                myLabel.Content = "Peak Outflow" & " (" & UnitQ & ")"
                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Title = myLabel.DesiredSize
                Canvas.SetTop(myLabel, MarginT + 2.5 * _gridScale - Title.Height * 0.5)
                Canvas.SetLeft(myLabel, MarginL + 22 * _gridScale - Title.Width * 0.5)
                myCanvas.Children.Add(myLabel)
                ' Heading X is centred at unit 13+2X, the middle of its two-unit column. For
                ' example, X=1 sits at 15 between dividers 14 and 16, and X=8 sits at 29. Every
                ' return period up to Idf gets a heading, whether active or not.
                For X = 1 To Idf
                    myLabel = New Label()
                    myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    myLabel.FontSize = 10
                    myLabel.Content = GetReturnPeriod(X) & "-yr"
                    myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Title = myLabel.DesiredSize
                    Canvas.SetTop(myLabel, MarginT + 3.5 * _gridScale - Title.Height * 0.5)
                    Canvas.SetLeft(myLabel, MarginL + 13 * _gridScale + 2 * X * _gridScale - Title.Width * 0.5)
                    myCanvas.Children.Add(myLabel)
                Next
                '---------------------
                ' lines for row 1
                gridLines = New Windows.Shapes.Path
                gridLines.Stroke = System.Windows.Media.Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                X1 = MarginL
                Y1 = MarginT + 2 * _gridScale
                X2 = X1 + 30 * _gridScale
                Y2 = Y1 + 38 * _gridScale
                sData &= " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData &= " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                sData &= " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                sData &= " H " & Convert.ToString(X1, CultureInfo.InvariantCulture)
                sData &= " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
                myCanvas.Children.Add(gridLines)
                '-----------------------
                ' list items
                ra = ((iPg * maxRts) - maxRts) + 1
                For X = ra To ra + rPg(iPg) - 1
                    rj = X - ra + 1
                    ' Empty slots inside the page's range are skipped, which leaves a blank row
                    ' but keeps every other row at its slot position.
                    If HydType(X) <> "" Then
                        'list hydrograph number
                        myLabel = New Label()
                        myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                        myLabel.FontSize = 10
                        ' Slot numbers are centred in the first column at unit 1.
                        myLabel.Content = Format(X, "##0")
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Title = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + (3.5 + rj) * _gridScale - Title.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 1 * _gridScale - Title.Width * 0.5)
                        myCanvas.Children.Add(myLabel)
                        'list hydrograph type
                        myLabel = New Label()
                        myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                        myLabel.FontSize = 10
                        ' A Pond Route slot with PondConnect set is shown as "Pond Route(i)" to
                        ' tell it apart from a plain pond route.
                        If HydType(X) = "Pond Route" And PondConnect(X) Then
                            myLabel.Content = "Pond Route(i)"
                        Else
                            myLabel.Content = HydType(X)
                        End If
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Title = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + (3.5 + rj) * _gridScale - Title.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 2.2 * _gridScale)
                        myCanvas.Children.Add(myLabel)
                        'list hydrograph name
                        myLabel = New Label()
                        myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                        myLabel.FontSize = 10
                        Dim MyHyd As String = HydName(X)
                        ' The prefix is added only when HydNamePrefix is above 0. It is looked up
                        ' with GetHydNamePrefix and joined to the name with a space.
                        If HydNamePrefix(X) > 0 Then MyHyd = GetHydNamePrefix(HydNamePrefix(X)) & " " & MyHyd
                        myLabel.Content = MyHyd
                        myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Title = myLabel.DesiredSize
                        Canvas.SetTop(myLabel, MarginT + (3.5 + rj) * _gridScale - Title.Height * 0.5)
                        Canvas.SetLeft(myLabel, MarginL + 6.2 * _gridScale)
                        myCanvas.Children.Add(myLabel)
                        'list qpk
                        For y = 1 To Idf
                            ' Only active return periods get a value, so an inactive period's
                            ' column keeps its heading but stays blank. Each value is centred
                            ' under its heading at unit 13+2y.
                            If ActiveP(y) Then
                                myLabel = New Label()
                                myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                                myLabel.FontSize = 10
                                ' FormatQ chooses the format string from the value itself, so
                                ' different magnitudes can show different numbers of decimal
                                ' places.
                                myLabel.Content = Format(Qpk(X, y), FormatQ(Qpk(X, y)))
                                myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Title = myLabel.DesiredSize
                                Canvas.SetTop(myLabel, MarginT + (3.5 + rj) * _gridScale - Title.Height * 0.5)
                                Canvas.SetLeft(myLabel, MarginL + (13 + y * 2) * _gridScale - Title.Width * 0.5)
                                myCanvas.Children.Add(myLabel)
                            End If
                        Next
                    End If
                Next
                'add page number
                If Report.PageNos Then
                    myLabel = New Label()
                    myLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    myLabel.FontSize = 12
                    myLabel.Content = Report.Prefix & Format(PageNo, "##0")
                    myLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Title = myLabel.DesiredSize
                    Canvas.SetTop(myLabel, MarginT + 40.5 * _gridScale - Title.Height * 0.5)
                    Canvas.SetLeft(myLabel, MarginL + 15 * _gridScale - Title.Width * 0.5)
                    myCanvas.Children.Add(myLabel)
                End If
                ' A watermark is drawn over the finished canvas whenever the IsReg setting is
                ' False.
                If My.Settings.IsReg = False Then AddWatermark(myCanvas)
                ' add the page to the document
                Dim pageContent As Object = New System.Windows.Documents.PageContent()
                ' The FixedPage becomes the PageContent's child through IAddChild. The PageContent
                ' is only stored in savedpagecontent here and is not added to MyReport by this
                ' method.
                CType(pageContent, System.Windows.Markup.IAddChild).AddChild(pg)
                pagecounter += 1
                ' ReDim Preserve grows the array by one slot per page, keeping the pages already
                ' saved.
                ReDim Preserve savedpagecontent(pagecounter)
                savedpagecontent(pagecounter) = pageContent
                PageNo += 1
            Next
        Catch ex As Exception
            ' Any error ends the build with a message box. Pages saved before the error stay in
            ' savedpagecontent, and PageNo and pagecounter keep their advanced values.
            MsgBox(ex.Message)
        Finally
        End Try
    End Sub

End Class
