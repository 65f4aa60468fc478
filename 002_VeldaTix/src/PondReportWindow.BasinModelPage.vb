' Builds one letter-size fixed page for the pond report that shows the basin model schematic, and
' appends it to the report's saved page list. Header labels, a rectangular frame and the schematic
' image are placed on a Canvas. Positions come from the shared margins and _gridScale. The routine
' reads and overwrites shared fields (gridLines, sData, X1–Y2) and advances pagecounter and
' PageNo. Each call therefore adds exactly one page and numbers it after any pages built before
' it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class PondReportWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Builds and stores the page. If any step throws, the message is shown and the page is not
    ''' appended, because storing the page and advancing the counters are the last steps in the Try
    ''' block.
    ''' </summary>
    Sub BuildBasinModel()
        Try
            'BASIN MODEL SCHEMATIC IMAGE
            'Set size of first page to 8.5 x 11 inches			
            Dim pSize = New Size(816, 1056)
            ' WPF works in device-independent units of 1/96 inch, so 816 x 1056 is 8.5 x 11
            ' inches.
            MyReport.DocumentPaginator.PageSize = pSize
            Dim newPage = New FixedPage

            'Set size of actual images drawing area
            newPage.Width = pSize.Width
            newPage.Height = pSize.Height

            ' The canvas takes the paginator's page size so that right-aligned labels can be
            ' measured against the full page width.
            Dim m_canvas = New Canvas
            m_canvas.Width = MyReport.DocumentPaginator.PageSize.Width
            m_canvas.Height = MyReport.DocumentPaginator.PageSize.Height

            newPage.Children.Add(m_canvas)

            'Draw page titles - Basin Model Schematic
            Dim lblTitle As New Label
            lblTitle.Foreground = Brushes.Black
            lblTitle.FontFamily = New FontFamily("Arial")
            lblTitle.FontSize = 24
            lblTitle.Content = "Basin Model"
            Canvas.SetTop(lblTitle, MarginT)
            ' Shifting left by a quarter grid unit lines the label text up with the frame edge at
            ' MarginL.
            Canvas.SetLeft(lblTitle, MarginL - 0.25 * _gridScale)
            m_canvas.Children.Add(lblTitle)

            Dim sizTitle As Size

            'Project name - top right of page
            If ProjTitle <> "" Then
                lblTitle = New Label
                lblTitle.FontSize = 10
                lblTitle.Content = "Project Name: " & ProjTitle
                ' Measuring with unlimited space fills DesiredSize before layout, which is needed
                ' to right-align the label.
                lblTitle.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sizTitle = lblTitle.DesiredSize
                Canvas.SetTop(lblTitle, MarginT)
                ' The label's right edge ends a quarter unit past MarginR. For example, with
                ' MarginR 48, _gridScale 20 and a label 100 wide: 816 - 48 - 100 + 5 = 673.
                Canvas.SetLeft(lblTitle, m_canvas.Width - MarginR - sizTitle.Width + 0.25 * _gridScale)
                m_canvas.Children.Add(lblTitle)
            End If

            'App version
            lblTitle = New Label
            lblTitle.FontSize = 8
            lblTitle.Content = "VeldaTix " & AppVersion
            lblTitle.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sizTitle = lblTitle.DesiredSize
            ' Subtracting half the label height centres the text on the 1.6-unit line, the same
            ' row used by the date.
            Canvas.SetTop(lblTitle, MarginT + 1.6 * _gridScale - sizTitle.Height * 0.5)
            Canvas.SetLeft(lblTitle, MarginL - 0.25 * _gridScale)
            m_canvas.Children.Add(lblTitle)

            'Project file name - top right
            If HysFilename <> "" Then
                lblTitle = New Label
                lblTitle.FontSize = 10
                lblTitle.Content = "File: " & HysFilename
                lblTitle.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sizTitle = lblTitle.DesiredSize
                ' The file name is centred on the 1-unit line, above the date row.
                Canvas.SetTop(lblTitle, MarginT + 1 * _gridScale - sizTitle.Height * 0.5)
                Canvas.SetLeft(lblTitle, m_canvas.Width - MarginR - sizTitle.Width + 0.25 * _gridScale)
                m_canvas.Children.Add(lblTitle)
            End If

            'Date - top right of page
            lblTitle = New Label
            lblTitle.FontSize = 10
            lblTitle.Content = DateString
            lblTitle.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sizTitle = lblTitle.DesiredSize
            Canvas.SetTop(lblTitle, MarginT + 1.6 * _gridScale - sizTitle.Height * 0.5)
            Canvas.SetLeft(lblTitle, m_canvas.Width - MarginR - sizTitle.Width + 0.25 * _gridScale)
            m_canvas.Children.Add(lblTitle)

            'Insert frame lines around the image area
            gridLines = New Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1


            'Insert basin model image
            sData = ""
            X1 = MarginL
            ' The frame starts 2.25 grid units below the top margin, leaving room for the header
            ' rows. It is 30 units wide and 37.75 units tall.
            Y1 = MarginT + 2.25 * _gridScale
            X2 = X1 + 30 * _gridScale
            Y2 = Y1 + 37.75 * _gridScale

            'Draw chart area
            sData = sData & " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
            sData = sData & " H " & X2.ToString(CultureInfo.InvariantCulture)
            sData = sData & " V " & Y2.ToString(CultureInfo.InvariantCulture)
            sData = sData & " H " & X1.ToString(CultureInfo.InvariantCulture)
            sData = sData & " V " & Y1.ToString(CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)

            'Create an Image and set its width and height
            Dim MyImage As Image = New Image()
            MyImage.Width = BasinModelImage.Width
            MyImage.Height = BasinModelImage.Height
            ' The height is capped at the frame height minus one grid unit, because the image is
            ' placed one unit below the frame top.
            If MyImage.Height >= Y2 - Y1 - 1 * _gridScale Then
                MyImage.Height = Y2 - Y1 - 1 * _gridScale
            End If
            ' The width is capped at the page width minus three left margins.
            If MyImage.Width >= MyReport.DocumentPaginator.PageSize.Width - MarginL * 3 Then
                MyImage.Width = MyReport.DocumentPaginator.PageSize.Width - MarginL * 3
            End If


            MyImage.Source = BasinModelImage.Source

            'Center image on page
            X1 = MyReport.DocumentPaginator.PageSize.Width * 0.5 - MyImage.Width * 0.5

            Canvas.SetTop(MyImage, Y1 + 1 * _gridScale)
            Canvas.SetLeft(MyImage, X1)
            m_canvas.Children.Add(MyImage)
            'Add the frame to the report
            m_canvas.Children.Add(gridLines)

            'Add page # to bottom center of page

            If Report.PageNos = True Then
                lblTitle = New Label
                lblTitle.FontFamily = New FontFamily("Arial Bold")
                lblTitle.FontSize = 12
                ' The format "##0" always prints at least one digit.
                lblTitle.Content = Report.Prefix & Format(PageNo, "##0")
                lblTitle.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sizTitle = lblTitle.DesiredSize
                ' The number is placed 40.5 units below the top margin, under the frame. It is
                ' centred at MarginL + 15 units, the frame's midpoint.
                Canvas.SetTop(lblTitle, MarginT + 40.5 * _gridScale - sizTitle.Height * 0.5)
                Canvas.SetLeft(lblTitle, MarginL + 15 * _gridScale - sizTitle.Width * 0.5)
                m_canvas.Children.Add(lblTitle)
            End If

            Dim thispage As New PageContent
            CType(thispage, IAddChild).AddChild(newPage)
            pagecounter = pagecounter + 1
            ' Preserve keeps the earlier pages while the array grows by one slot. The new page is
            ' stored at the index equal to the updated counter.
            ReDim Preserve savedpagecontent(pagecounter)
            savedpagecontent(pagecounter) = thispage
            PageNo = PageNo + 1
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally

        End Try
    End Sub

End Class
