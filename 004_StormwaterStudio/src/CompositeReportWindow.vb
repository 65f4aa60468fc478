' Builds the plan-view and profile-view pages of a printable report as fixed pages appended to
' MyReport, each showing a captured image under a header of labels. Both methods pick the page
' size and _gridScale from the paper flags on Report, lay everything out on a Canvas filling a
' FixedPage, draw a rectangular border from path markup, then wrap the page in PageContent and
' increment PageNo. Landscape output is laid out in a frame whose width is the page height and
' then rotated onto the portrait sheet. The profile page always takes that route, the plan page
' only when Report.Portrait is false. Both methods write the same class-level layout fields, so
' each call overwrites what the previous one left there.
Imports System.IO.Packaging
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Documents
Imports System.Globalization

Partial Public Class CompositeReportWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Adds one plan-view page to MyReport, in portrait or landscape as Report.Portrait says; if
    ''' anything throws part-way, the message is shown and no page is added.
    ''' </summary>
    Public Sub BuildPlanView()
        Try
            Dim NewPageSize As New Size
            ' Sizes are in WPF device-independent units, 96 per inch, so Letter is 816 by 1056. If
            ' no paper flag is set the size stays 0 by 0 and _gridScale keeps whatever value it
            ' had before.
            If Report.Tabloid Then
                NewPageSize = New Size(11 * 96, 17 * 96)
                _gridScale = 38.4
            ElseIf Report.Letter Then
                NewPageSize = New Size(8.5 * 96, 11 * 96)
                _gridScale = 24
            ElseIf Report.Legal Then
                NewPageSize = New Size(8.5 * 96, 14 * 96)
                _gridScale = 28.8
            End If
            ' The canvas below reads its size back from the paginator, so this must be set first.
            MyReport.DocumentPaginator.PageSize = NewPageSize

            Dim newPage As FixedPage = New FixedPage()
            newPage.Width = NewPageSize.Width
            newPage.Height = NewPageSize.Height

            ' The canvas always has the portrait size; in landscape the content is laid out in a
            ' height-by-width frame and brought back onto the sheet by the transform at the end.
            Dim pageCanvas As New Canvas
            pageCanvas.Width = MyReport.DocumentPaginator.PageSize.Width
            pageCanvas.Height = MyReport.DocumentPaginator.PageSize.Height
            newPage.Children.Add(pageCanvas)

            'plan view page
            Dim lab As New Label
            lab.Foreground = Brushes.Black
            lab.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lab.FontSize = 24
            lab.Content = "Plan View"
            Canvas.SetTop(lab, MarginT)            'set position
            Canvas.SetLeft(lab, MarginL - 6)
            pageCanvas.Children.Add(lab)

            lab = New Label
            lab.FontSize = 10
            lab.Content = ProdName & AppVersion
            ' Measuring with unbounded space gives the label's natural size before any layout
            ' pass; that size is used to centre or right-align labels.
            lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim labSize As Size = lab.DesiredSize
            Canvas.SetTop(lab, MarginL + 41 - (labSize.Height * 0.5))
            Canvas.SetLeft(lab, MarginT - 6)
            pageCanvas.Children.Add(lab)

            lab = New Label
            lab.FontSize = 10
            lab.Content = "Project Name: " & ProjTitle
            lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            labSize = lab.DesiredSize
            Canvas.SetTop(lab, MarginT)
            ' In landscape the horizontal extent of the drawing frame is the page height, because
            ' the canvas is rotated later, so right alignment is measured from there and shifted 6
            ' units further right.
            If Report.Portrait Then
                Canvas.SetLeft(lab, newPage.Width - MarginL - labSize.Width + 0)
            Else
                Canvas.SetLeft(lab, newPage.Height - MarginT - labSize.Width + 6)
            End If
            pageCanvas.Children.Add(lab)

            lab = New Label
            lab.FontSize = 10
            lab.Content = DateString
            lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            labSize = lab.DesiredSize
            ' The top is set so the label's vertical centre sits at MarginT + 36.
            Canvas.SetTop(lab, MarginT + 36 - (labSize.Height * 0.5))
            If Report.Portrait Then
                Canvas.SetLeft(lab, newPage.Width - MarginL - labSize.Width + 0)
            Else
                Canvas.SetLeft(lab, newPage.Height - MarginT - labSize.Width + 6)
            End If
            pageCanvas.Children.Add(lab)

            gridLines = New Path()
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            ' The border is path markup: move to the top-left, then horizontal, vertical,
            ' horizontal and vertical lines back to the start, giving a closed rectangle.
            ' Invariant culture keeps '.' as the decimal point, which the parser needs; a comma
            ' decimal would collide with the comma between x and y.
            sData = ""
            If Report.Portrait Then
                ' Portrait puts the top border 2.25 grid units below MarginT, e.g. 54 on Letter
                ' (2.25 × 24) and 86.4 on Tabloid (2.25 × 38.4); landscape always uses a fixed 54.
                CurrentX = MarginL : CurrentY = MarginT + (2.25 * _gridScale)
                EndX = newPage.Width - MarginL : EndY = newPage.Height - MarginT
            Else
                CurrentX = MarginL : CurrentY = MarginT + 54
                EndX = newPage.Height - MarginT : EndY = newPage.Width - MarginL
            End If
            sData = sData + " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData + " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            sData = sData + " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            sData = sData + " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
            sData = sData + " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)

            Dim pImage As New Image
            If Report.Portrait Then
                ' The image is inset 4 units inside the border on every side (8 in total) and kept
                ' below the 2.25-grid-unit header band.
                pImage.Width = newPage.Width - (2 * MarginT) - 8
                pImage.Height = newPage.Height - (2 * MarginL) - 8 - (2.25 * _gridScale)
            Else
                pImage.Width = newPage.Height - (2 * MarginT) - 8
                pImage.Height = newPage.Width - (2 * MarginL) - 8 - 54
            End If
            ' Takes the current Source of BasinModelImage, so the page shows whatever that image
            ' holds when this runs.
            pImage.Source = BasinModelImage.Source
            ' The top starts 4 below the border's top edge, matching the inset subtracted from the
            ' size above.
            Canvas.SetTop(pImage, If(Report.Portrait, MarginT + (2.25 * _gridScale), MarginT + 54) + 4)
            Canvas.SetLeft(pImage, MarginL + 4)
            pageCanvas.Children.Add(pImage)

            ' Added after the image so the border is drawn on top of it.
            pageCanvas.Children.Add(gridLines)

            If SwsFilename <> "" Then
                lab = New Label
                lab.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                lab.FontSize = 8
                lab.Content = "Project File: " & SwsFilename
                lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                labSize = lab.DesiredSize
                ' Placed with its top on the bottom border line and its right edge 6 units past
                ' the right border.
                Canvas.SetTop(lab, EndY)
                Canvas.SetLeft(lab, EndX - labSize.Width + 6)
                pageCanvas.Children.Add(lab)
            End If

            ' A -90 rotation maps a point (x, y) to (y, -x); translating by the canvas height H
            ' then gives (y, H - x). The frame's width H therefore runs up the sheet and its
            ' height runs across it, filling the portrait page.
            If Not Report.Portrait Then
                Dim group As New TransformGroup()
                Dim rt As New RotateTransform()
                rt.Angle = -90
                group.Children.Add(rt)
                Dim tt As New TranslateTransform()
                tt.X = 0
                tt.Y = pageCanvas.Height
                group.Children.Add(tt)
                pageCanvas.RenderTransform = group
            End If

            Dim pageContent As New PageContent
            ' A FixedPage is attached to its PageContent through IAddChild when building in code.
            CType(pageContent, System.Windows.Markup.IAddChild).AddChild(newPage)
            MyReport.Pages.Add(pageContent)
            ' PageNo is incremented only once the page is actually in MyReport.
            PageNo = PageNo + 1

        Catch ex As Exception
            ' Errors are shown to the user and not rethrown, so callers go on to build later
            ' pages.
            MsgBox(ex.Message)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Adds one profile-view page, always in landscape: unlike BuildPlanView it ignores
    ''' Report.Portrait, always rotates the canvas and uses a fixed 54-unit header band whatever the
    ''' paper size.
    ''' </summary>
    Public Sub BuildProfile()
        Try
            Dim NewPageSize As New Size
            If Report.Tabloid Then
                NewPageSize = New Size(11 * 96, 17 * 96)
                _gridScale = 38.4
            ElseIf Report.Letter Then
                NewPageSize = New Size(8.5 * 96, 11 * 96)
                _gridScale = 24
            ElseIf Report.Legal Then
                NewPageSize = New Size(8.5 * 96, 14 * 96)
                _gridScale = 28.8
            End If
            MyReport.DocumentPaginator.PageSize = NewPageSize

            Dim newPage As FixedPage = New FixedPage()
            newPage.Width = NewPageSize.Width
            newPage.Height = NewPageSize.Height

            Dim pageCanvas As New Canvas
            pageCanvas.Width = MyReport.DocumentPaginator.PageSize.Width
            pageCanvas.Height = MyReport.DocumentPaginator.PageSize.Height
            newPage.Children.Add(pageCanvas)

            'profile view page
            Dim lab As New Label
            lab.Foreground = Brushes.Black
            lab.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lab.FontSize = 24
            lab.Content = "Profile View"
            Canvas.SetTop(lab, MarginT)
            Canvas.SetLeft(lab, MarginL - 6)
            pageCanvas.Children.Add(lab)

            lab = New Label
            lab.FontSize = 10
            lab.Content = ProdName & AppVersion
            lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim labSize As Size = lab.DesiredSize
            Canvas.SetTop(lab, MarginL + 41 - (labSize.Height * 0.5))
            Canvas.SetLeft(lab, MarginT - 6)
            pageCanvas.Children.Add(lab)

            lab = New Label
            lab.FontSize = 10
            lab.Content = "Project Name: " & ProjTitle
            lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            labSize = lab.DesiredSize
            Canvas.SetTop(lab, MarginT)
            ' Always right-aligned against the page height, because this frame is always
            ' landscape.
            Canvas.SetLeft(lab, newPage.Height - MarginT - labSize.Width + 6)
            pageCanvas.Children.Add(lab)

            lab = New Label
            lab.FontSize = 10
            lab.Content = DateString
            lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            labSize = lab.DesiredSize
            Canvas.SetTop(lab, MarginT + 36 - (labSize.Height * 0.5))
            Canvas.SetLeft(lab, newPage.Height - MarginT - labSize.Width + 6)
            pageCanvas.Children.Add(lab)

            gridLines = New Path()
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            ' The 54 is fixed here; the _gridScale set above takes no part in this page's layout.
            CurrentX = MarginL : CurrentY = MarginT + 54
            EndX = newPage.Height - MarginT : EndY = newPage.Width - MarginL
            sData = sData + " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData + " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            sData = sData + " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            sData = sData + " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
            sData = sData + " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)

            Dim pImage As New Image
            ' Unlike the plan view, the image has no 4-unit inset, so it fills the border exactly
            ' and the border stroke is drawn over its edges.
            pImage.Width = newPage.Height - (2 * MarginT)
            pImage.Height = newPage.Width - (2 * MarginL) - 54
            ' Takes the current Source of ProfileImage.
            pImage.Source = ProfileImage.Source
            Canvas.SetTop(pImage, MarginT + 54)
            Canvas.SetLeft(pImage, MarginL)
            pageCanvas.Children.Add(pImage)
            pageCanvas.Children.Add(gridLines)

            If SwsFilename <> "" Then
                lab = New Label
                lab.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                lab.FontSize = 8
                lab.Content = "Project File: " & SwsFilename
                lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                labSize = lab.DesiredSize
                Canvas.SetTop(lab, EndY)
                Canvas.SetLeft(lab, EndX - labSize.Width + 6)
                pageCanvas.Children.Add(lab)
            End If

            ' The same rotate-and-translate as in BuildPlanView, applied every time here.
            Dim group As New TransformGroup()
            Dim rt As New RotateTransform()
            rt.Angle = -90
            group.Children.Add(rt)
            Dim tt As New TranslateTransform()
            tt.X = 0
            tt.Y = pageCanvas.Height
            group.Children.Add(tt)
            pageCanvas.RenderTransform = group

            Dim pageContent As New PageContent
            CType(pageContent, System.Windows.Markup.IAddChild).AddChild(newPage)
            MyReport.Pages.Add(pageContent)
            ' As in BuildPlanView, PageNo moves only after the page is added.
            PageNo = PageNo + 1

        Catch ex As Exception
            ' Failures are reported and swallowed in the same way as in BuildPlanView.
            MsgBox(ex.Message)
        Finally

        End Try

    End Sub

End Class
