' Builds the printed line-profile pages of a composite report and switches the report's
' orientation. Two helpers append WPF path-markup segments ("L" lines and "C" cubic curves) to the
' shared sData string. They draw the hydraulic grade line and the energy grade line at a manhole,
' and draw a U-bend when a later line drains into the current one. BuildLinesReport adds one fixed
' page per selected line, drawing on a fresh landscape Canvas2 that is rotated onto the portrait
' page. The orientation buttons replace MyReport and rebuild the plan view before giving it to the
' viewer.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Documents.Serialization
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class CompositeReportWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Appends to sData with "L" first, so sData must already hold an open figure started by an
    ''' earlier "M". All x positions are offsets to the left of XCord(CursorX).
    ''' </summary>
    Private Sub UpstreamChnTrans(ByVal MHRad As Single, ByVal LNo As Integer)
        'Downstream end of drop manhole
        Dim InRun As Boolean
        Dim UpSlope As Single
        InRun = False
        ' Grade drop per unit length. For example, HgUp 102, HgDn 100 and ReachLengths 50 give
        ' 0.04. With PRise 1.5, the next point lands 1.5 left of the cursor x at height 102 - 0.06
        ' = 101.94. Because this is Single division, a zero reach length gives an infinite slope
        ' rather than an exception.
        UpSlope = (HgUp(LNo) - HgDn(LNo)) / ReachLengths(LNo)

        EndX = XCanvas2(XCord(CursorX) - PRise(LNo) - 0)
        EndY = YCanvas2(HgUp(LNo) - UpSlope * PRise(LNo))
        sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

        ' Searches only lines numbered after LNo for one whose downstream line is LNo. The first
        ' match wins, and ConnectingScanIndex keeps that index after Exit For for use below.
        For ConnectingScanIndex = LNo + 1 To LastLineNo
            If DnsLn(ConnectingScanIndex) = LNo Then
                InRun = True
                Exit For
            End If
        Next ConnectingScanIndex
        If InRun Then
            'if it is got downstream side slope bend back
            'Draw U shaped bend
            Dim Y21 As Single = YCanvas2(HgUp(LNo) - UpSlope * PRise(LNo) * 0.5)

            Dim X22 As Single = XCanvas2(XCord(CursorX) - PRise(LNo) * 0.5 - 0)
            Dim Y22 As Single = YCanvas2(HgDn(ConnectingScanIndex) - UpSlope * PRise(LNo) * 0.5)

            Dim X23 As Single = X22

            EndX = XCanvas2(XCord(CursorX) - MHRad - 0)
            EndY = YCanvas2(HgDn(ConnectingScanIndex))
            sData &= " C " & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X23, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        Else
            'Last run in
            'Draw A down slope pipe
            EndX = XCanvas2(XCord(CursorX) - MHRad - 0)
            EndY = YCanvas2(HgUp(LNo))
            sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        End If
    End Sub
    ''' <summary>
    ''' Traces the same path as UpstreamChnTrans but uses EgU/EgD, so the energy grade line gets the
    ''' same drop and bend as the hydraulic grade line.
    ''' </summary>
    Private Sub UpstreamChnTransEGL(ByVal MHRad As Single, ByVal LNo As Integer)
        'Downstream end of drop manhole
        Dim InRun As Boolean
        Dim UpSlope As Single
        InRun = False
        UpSlope = (EgU(LNo) - EgD(LNo)) / ReachLengths(LNo)

        EndX = XCanvas2(XCord(CursorX) - PRise(LNo) - 0)
        EndY = YCanvas2(EgU(LNo) - UpSlope * PRise(LNo))
        sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

        For ConnectingScanIndex = LNo + 1 To LastLineNo
            If DnsLn(ConnectingScanIndex) = LNo Then
                InRun = True
                Exit For
            End If
        Next ConnectingScanIndex
        If InRun Then
            'if it is got downstream side slope bend back
            'Draw U shaped bend
            Dim Y21 As Single = YCanvas2(EgU(LNo) - UpSlope * PRise(LNo) * 0.5)

            Dim X22 As Single = XCanvas2(XCord(CursorX) - PRise(LNo) * 0.5 - 0)
            Dim Y22 As Single = YCanvas2(EgD(ConnectingScanIndex) - UpSlope * PRise(LNo) * 0.5)

            Dim X23 As Single = X22

            EndX = XCanvas2(XCord(CursorX) - MHRad - 0)
            EndY = YCanvas2(EgD(ConnectingScanIndex))
            sData &= " C " & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X23, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        Else
            'Last run in
            'Draw A down slope pipe
            EndX = XCanvas2(XCord(CursorX) - MHRad - 0)
            EndY = YCanvas2(EgU(LNo))
            sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        End If
    End Sub
    Public Sub BuildLinesReport()
        Try
            Dim i, k, n, LineNo, SelIndex As Integer
            Dim PaperPageSize As Object = New Size
            Dim labelSize As Size

            ' Sizes are in WPF units of 96 per inch: 1056x1632 is 11x17 in, 816x1056 is 8.5x11 in,
            ' and 816x1344 is 8.5x14 in. If no paper flag is set, the page stays 0x0 and
            ' _gridScale keeps its previous value.
            If Report.Tabloid Then 'Tabloid
                PaperPageSize = New System.Windows.Size(1056, 1632)
                _gridScale = 38.4
            ElseIf Report.Letter Then
                PaperPageSize = New System.Windows.Size(816, 1056)
                _gridScale = 24
            ElseIf Report.Legal Then
                PaperPageSize = New System.Windows.Size(816, 1344)
                _gridScale = 28.8
            End If
            i = 0
            k = 0
            n = 0
            LineNo = 1
            ' LineSelections is read from index 1 and the first zero ends the list, so each
            ' non-zero entry before it yields one page.
            For SelIndex = 1 To MaxSelections
                LineNo = LineSelections(SelIndex)
                If LineNo = 0 Then Exit For

                'Create a printed page as an instance of FixedPage.
                MyReport.DocumentPaginator.PageSize = PaperPageSize
                Dim a4 As New FixedPage()
                a4.Width = PaperPageSize.Width
                a4.Height = PaperPageSize.Height

                ' Add a vector drawing to the page. 
                Canvas2 = New Canvas
                ' Width and height are swapped so the profile is drawn in landscape. The rotation
                ' applied at the end turns it onto the portrait page.
                Canvas2.Width = MyReport.DocumentPaginator.PageSize.Height
                Canvas2.Height = MyReport.DocumentPaginator.PageSize.Width

                DrawLineProfile(LineNo)
                a4.Children.Add(Canvas2)

                'Add the page title
                Dim lbl As New Label
                lbl.Foreground = Brushes.Black
                lbl.FontFamily = New FontFamily("Arial")
                lbl.FontSize = 24
                ' The "##0" format prints the number without leading zeros. The line's identifier
                ' is appended only when it is non-empty.
                lbl.Content = "Line " & Format(LineNo, "##0")
                If Not LId(LineNo) = "" Then lbl.Content &= " - " & LId(LineNo)
                Canvas.SetTop(lbl, MarginT)
                Canvas.SetLeft(lbl, MarginL - 6)
                Canvas2.Children.Add(lbl)

                lbl = New Label
                lbl.FontSize = 10
                lbl.Content = ProdName & AppVersion
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                labelSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginL + 41 - labelSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginT - 6)
                Canvas2.Children.Add(lbl)

                lbl = New Label
                lbl.FontSize = 10
                lbl.Content = "Project Name: " & ProjTitle
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                labelSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT)
                ' The label's right edge lands at a4.Height - MarginT + 6, where a4.Height is the
                ' landscape canvas width, so the label is right-aligned to the border.
                Canvas.SetLeft(lbl, a4.Height - MarginT - labelSize.Width + 6)
                Canvas2.Children.Add(lbl)

                lbl = New Label
                lbl.FontSize = 10
                lbl.Content = DateString
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                labelSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 36 - labelSize.Height * 0.5)
                Canvas.SetLeft(lbl, a4.Height - MarginT - labelSize.Width + 6)
                Canvas2.Children.Add(lbl)

                'Draw grid page structure
                gridLines = New Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""

                ' Outlines the border rectangle from (MarginL, MarginT + 54) to (landscape width -
                ' MarginT, landscape height - MarginL). The top 54 units are left for the title
                ' labels.
                CurrentX = MarginL
                CurrentY = MarginT + 54
                EndX = a4.Height - MarginT
                EndY = a4.Width - MarginL
                sData &= " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData &= " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                sData &= " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                sData &= " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
                sData &= " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

                ' Draws a horizontal rule 24 units above the bottom border, marking a footer band.
                CurrentY = a4.Width - MarginL - 24
                EndY = CurrentY
                sData &= " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData &= " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                Canvas2.Children.Add(gridLines)
                'Add project file name
                If Not SwsFilename = "" Then
                    lbl = New Label
                    lbl.FontFamily = New FontFamily("Arial Italic")
                    lbl.FontSize = 8
                    lbl.Content = "Project File: " & SwsFilename
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    labelSize = lbl.DesiredSize
                    ' EndY still holds the footer rule's y, so the file name sits just below that
                    ' rule, right-aligned to the border.
                    Canvas.SetTop(lbl, EndY)
                    Canvas.SetLeft(lbl, EndX - labelSize.Width - 6)
                    Canvas2.Children.Add(lbl)
                End If

                'Watermark the page
                AddWatermark(Canvas2)

                ' Rotating by -90 maps (x, y) to (y, -x). The translation by Canvas2.Width then
                ' lifts the result onto the page. On Letter, canvas point (0,0) lands at page
                ' (0,1056) and canvas point (1056,0) lands at page (0,0), so the canvas top edge
                ' becomes the page's left edge.
                Dim Grp As TransformGroup = New TransformGroup
                Dim rot As RotateTransform = New RotateTransform
                rot.Angle = -90

                'Rotate -90 degrees for P size
                Grp.Children.Add(rot)
                Dim trans As TranslateTransform = New TranslateTransform
                trans.X = 0
                trans.Y = Canvas2.Width
                Grp.Children.Add(trans)

                Canvas2.RenderTransform = Grp
                'Add the page to the document.
                Dim pageItem As PageContent = New PageContent()
                DirectCast(pageItem, System.Windows.Markup.IAddChild).AddChild(a4)
                MyReport.Pages.Add(pageItem)
                ' PageNo is incremented for each page and is not reset here, so it carries over
                ' from earlier builds.
                PageNo += 1

            Next SelIndex
        Catch ex As Exception
            ' On any error the message is shown, and pages already added stay in MyReport.
            MsgBox(ex.Message)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Clicking while already in portrait only re-sets the checked state, so the button still shows
    ''' the active mode and nothing is rebuilt. Otherwise a new empty FixedDocument replaces
    ''' MyReport, and it gets pages only when Report.PlanView is set.
    ''' </summary>
    Private Sub BtnPortrait_Click(sender As Object, e As RoutedEventArgs) Handles BtnPortrait.Click
        If Report.Portrait Then
            BtnPortrait.IsChecked = True
            Exit Sub
        End If
        BtnPortrait.IsChecked = True
        BtnLandscape.IsChecked = False
        Report.Portrait = True
        MyReport = New FixedDocument
        If Report.PlanView Then
            BuildPlanView()
        End If
        documentViewer1.Document = MyReport
    End Sub

    ''' <summary>
    ''' Mirrors the portrait handler: it exits early when already in landscape, and otherwise clears
    ''' Report.Portrait, replaces MyReport and rebuilds only the plan view.
    ''' </summary>
    Private Sub BtnLandscape_Click(sender As Object, e As RoutedEventArgs) Handles BtnLandscape.Click
        If Not Report.Portrait Then
            BtnLandscape.IsChecked = True
            Exit Sub
        End If
        BtnPortrait.IsChecked = False
        BtnLandscape.IsChecked = True
        Report.Portrait = False
        MyReport = New FixedDocument
        If Report.PlanView Then
            BuildPlanView()
        End If
        documentViewer1.Document = MyReport
    End Sub
End Class
