' Builds the bridge tabulation pages of MyReport, one fixed page for each block of 22 consecutive
' section numbers, so TotSec sections give TotSec/22 pages rounded up. Each page gets a title
' block, shaded and dark grid lines, three header rows, one data row per section whose type is
' "Bridge", and a footer. Then the page is appended to MyReport and PageNo is advanced. Everything
' is drawn on a portrait canvas using landscape coordinates and rotated at the end. When
' ReverseRep is set, blocks and rows run from the last section down to the first.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Globalization

Partial Public Class ReportViewer
    Inherits Window

    ' Declarations for the Report Pages

    Public Sub BuildBridgeReport()
        ' Any exception shows its message in a box and ends the build, while pages already
        ' appended to MyReport stay in it.
        Try
            ' 816 x 1056 units is 8.5 x 11 inches at WPF's 96 units per inch.
            Dim PS = New Size(816, 1056)         ' 11 x 8.5 landscape portrait
            Dim i, j As Integer
            Dim FirstSec As Integer = 1
            ' A page covers 22 section numbers, not 22 bridges, so sections of other types in the
            ' block leave no row and the page can show fewer rows.
            Dim SectionsPerPage = 22
            Dim LastSec As Integer = SectionsPerPage
            Dim BrPage As Integer
            If LastSec > TotSec Then LastSec = TotSec
            ' Reverse order starts at the last section and counts down 21 more, clamped at 1, so
            ' TotSec = 30 gives a first block of 30 down to 9.
            If ReverseRep = True Then
                FirstSec = TotSec
                LastSec = TotSec - SectionsPerPage + 1
                If LastSec < 1 Then LastSec = 1
            End If
            ' Ceiling division: TotSec = 50 gives Fix(2.27) = 2, and since 2 * 22 = 44 < 50 the
            ' count becomes 3 pages.
            BrPage = Fix(TotSec / SectionsPerPage)
            If BrPage * SectionsPerPage < TotSec Then BrPage = BrPage + 1

            For i = 0 To BrPage - 1

                ' The paginator's page size is set on every pass, and the canvas below reads its
                ' width and height back from it.
                Dim PageSize As DocumentPaginator = MyReport.DocumentPaginator
                PageSize.PageSize = PS
                Dim page As New FixedPage
                page.Width = PS.Width
                page.Height = PS.Height

                Dim c1 As New Canvas
                c1.Width = MyReport.DocumentPaginator.PageSize.Width
                c1.Height = MyReport.DocumentPaginator.PageSize.Height
                page.Children.Add(c1)
                Dim CLab As New Label
                CLab.Foreground = Brushes.Black
                CLab.FontFamily = New FontFamily("Arial")
                CLab.FontSize = 24
                CLab.Content = "Bridge Tabulation"
                ' A trailing asterisk on the title marks results that are not current.
                If ResultsAreCurrent = False Then CLab.Content = CLab.Content & "*"
                Canvas.SetTop(CLab, MarginT)
                Canvas.SetLeft(CLab, MarginL - 0.25 * gs)
                c1.Children.Add(CLab)
                CLab = New Label
                CLab.FontSize = 10
                CLab.Content = "Project Name: " & ProjTitle
                ' Measuring against an unbounded size gives the label's natural DesiredSize, used
                ' to right-align it so its right edge sits 0.25 grid units past the table edge at
                ' 40 * gs.
                CLab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim Lsize As Size = CLab.DesiredSize
                Canvas.SetTop(CLab, MarginT)
                Canvas.SetLeft(CLab, MarginL + 40 * gs - Lsize.Width + 0.25 * gs)
                c1.Children.Add(CLab)
                CLab = New Label
                CLab.FontSize = 10
                CLab.Content = "Channel Studio " & AppVersion
                CLab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Lsize = CLab.DesiredSize
                Canvas.SetTop(CLab, MarginT + 1.7 * gs - Lsize.Height * 0.5)
                Canvas.SetLeft(CLab, MarginL - 0.25 * gs)
                c1.Children.Add(CLab)
                If My.Settings.License <> "" Then
                    CLab = New Label
                    CLab.FontSize = 12
                    CLab.Content = My.Settings.License
                    CLab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Lsize = CLab.DesiredSize
                    Canvas.SetTop(CLab, MarginT + 1.6 * gs - Lsize.Height * 0.5)
                    ' Centred on half of c1.Height because, after the rotation, the canvas's
                    ' horizontal axis runs along the page's 1056-unit side.
                    Canvas.SetLeft(CLab, c1.Height * 0.5 - Lsize.Width * 0.5)
                    c1.Children.Add(CLab)
                End If
                CLab = New Label
                CLab.FontSize = 10
                CLab.Content = DateString
                CLab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Lsize = CLab.DesiredSize
                Canvas.SetTop(CLab, MarginT + 1.5 * gs - Lsize.Height * 0.5)
                Canvas.SetLeft(CLab, MarginL + 40 * gs - Lsize.Width + 0.25 * gs)
                c1.Children.Add(CLab)

                ' Draw gray grid lighines
                gridLines = New Windows.Shapes.Path
                ' Each segment is stroked gs thick, so one horizontal line shades a whole row
                ' height as a gray band.
                gridLines.Stroke = New SolidColorBrush(System.Windows.Media.Color.FromRgb(235, 235, 235))
                gridLines.StrokeThickness = gs

                sData = ""
                ' Even row slots 2 to 22 are shaded, centred at (5.5 + X) * gs like the data rows.
                ' A slot is skipped once i * 22 + X passes TotSec, so TotSec = 30 on the second
                ' page shades slots 2 to 8 only.
                For X = 2 To SectionsPerPage Step 2
                    If i * SectionsPerPage + X <= TotSec Then
                        X1 = MarginL
                        Y1 = MarginT + (5.5 + X) * gs
                        X2 = X1 + 40 * gs
                        ' Invariant culture keeps a period as the decimal separator, so the path
                        ' text parses the same under locales that write commas.
                        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                    End If
                Next

                gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
                c1.Children.Add(gridLines)

                ' Draw outer border of Grid and redo darker line below headers
                gridLines = New Windows.Shapes.Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1

                sData = ""
                X1 = MarginL
                Y1 = MarginT + 2.25 * gs
                X2 = X1 + 40 * gs
                ' The closed frame is 40 gs wide and runs from 2.25 gs to 30 gs below the top
                ' margin, enclosing headers, rows and the footer line.
                Y2 = Y1 + 27.75 * gs
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
                c1.Children.Add(gridLines)

                ' Now draw darker line just below header groups and left and top of others
                gridLines = New Windows.Shapes.Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1

                sData = ""
                X1 = MarginL
                ' The line at 6 gs separates the units row at 5.5 gs from the first data row at
                ' 6.5 gs.
                Y1 = MarginT + 6 * gs
                X2 = X1 + 40 * gs
                Y2 = Y1
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                'darker line for header groups
                X1 = MarginL
                ' The line at 3.75 gs separates the group labels at 3 gs from the column labels at
                ' 4.25 gs.
                Y1 = MarginT + 3.75 * gs
                X2 = X1 + 40 * gs
                Y2 = Y1
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                'darker line for header columns
                X1 = MarginL
                ' The line at 29 gs closes the data area above the footer text at 29.5 gs.
                Y1 = MarginT + 29 * gs
                X2 = X1 + 40 * gs
                Y2 = Y1
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                ' These full-height dividers bound the five header groups, e.g. BRIDGE lies
                ' between 8 and 14 with its label at 11.
                Dim bXpositions() As Single = {8, 14, 20, 30}
                For X = 0 To UBound(bXpositions)
                    X1 = MarginL + bXpositions(X) * gs
                    Y1 = MarginT + 2.25 * gs
                    Y2 = Y1 + 26.75 * gs
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Next
                ' Column dividers start at the group line rather than the frame top, so they never
                ' cut through group labels; each column's text is centred between two of them,
                ' e.g. Deck at 9 between 8 and 10.
                Dim uXpositions() As Single = {1.25, 3.25, 10, 12, 16, 18, 22, 24, 26, 28, 32, 34, 36, 38}
                For X = 0 To UBound(uXpositions)
                    X1 = MarginL + uXpositions(X) * gs
                    Y1 = MarginT + 3.75 * gs
                    Y2 = Y1 + 25.25 * gs
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Next
                gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
                c1.Children.Add(gridLines)


                ' Now add header group labels
                Dim bXHDposition() As Single = {3.5, 11, 17, 25, 35}
                ' Labels are paired with bXHDposition by index, so both arrays must keep the same
                ' length and order.
                Dim HD() As String = {"SECTION", "BRIDGE", "DISCHARGE", "INSIDE DOWNSTREAM", "INSIDE UPSTREAM"}
                For X = 0 To UBound(bXHDposition)
                    CLab = New Label
                    CLab.FontFamily = New FontFamily("Arial Bold")
                    CLab.FontSize = 11
                    CLab.Content = HD(X)
                    CLab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Lsize = CLab.DesiredSize
                    Canvas.SetTop(CLab, MarginT + 3 * gs - Lsize.Height * 0.5)
                    Canvas.SetLeft(CLab, MarginL + bXHDposition(X) * gs - Lsize.Width * 0.5)
                    c1.Children.Add(CLab)
                Next

                ' Now add header column labels
                Dim bXcolposition() As Single = {0.625, 2.25, 5.625, 9, 11, 13, 15, 17, 19, 21, 23, 25, 27, 29, 31, 33, 35, 37, 39}
                ' The 19 column positions are paired by index with these 19 labels and match the
                ' 19 values built for each data row.
                Dim HDC() As String = {"No.", "River", "Name", "Deck", "High", "Low", "Total", "Bridge", "Over", "WSE", "EGL", "Area", "Vel", "Top", "WSE", "EGL", "Area", "Vel", "Top"}
                For X = 0 To UBound(bXcolposition)
                    CLab = New Label
                    CLab.FontFamily = New FontFamily("Arial Bold")
                    CLab.FontSize = 10
                    CLab.Content = HDC(X)
                    CLab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Lsize = CLab.DesiredSize
                    Canvas.SetTop(CLab, MarginT + 4.25 * gs - Lsize.Height * 0.5)
                    Canvas.SetLeft(CLab, MarginL + bXcolposition(X) * gs - Lsize.Width * 0.5)
                    c1.Children.Add(CLab)
                Next

                ' Now add sub heading labels
                bXcolposition = {2.25, 9, 11, 13, 19, 29, 39}
                HDC = {"Sta", "Width", "Chord", "Chord", "Top", "Width", "Width"}
                For X = 0 To UBound(bXcolposition)
                    CLab = New Label
                    CLab.FontFamily = New FontFamily("Arial Bold")
                    CLab.FontSize = 10
                    CLab.Content = HDC(X)
                    CLab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Lsize = CLab.DesiredSize
                    Canvas.SetTop(CLab, MarginT + 4.75 * gs - Lsize.Height * 0.5)
                    Canvas.SetLeft(CLab, MarginL + bXcolposition(X) * gs - Lsize.Width * 0.5)
                    c1.Children.Add(CLab)
                Next

                ' Now add unit lables
                bXcolposition = {2.25, 9, 11, 13, 15, 17, 19, 21, 23, 25, 27, 29, 31, 33, 35, 37, 39}
                ' Seventeen unit labels follow the column order but skip the No. and Name columns,
                ' which have no unit.
                HDC = {"(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitQ & ")", "(" & UnitQ & ")", "(" & UnitQ & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitArea & ")", "(" & UnitVel & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitArea & ")", "(" & UnitVel & ")", "(" & UnitFeet & ")"}
                For X = 0 To UBound(bXcolposition)
                    CLab = New Label
                    CLab.FontFamily = New FontFamily("Arial Bold")
                    CLab.FontSize = 10
                    CLab.Content = HDC(X)
                    CLab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Lsize = CLab.DesiredSize
                    Canvas.SetTop(CLab, MarginT + 5.5 * gs - Lsize.Height * 0.5)
                    Canvas.SetLeft(CLab, MarginL + bXcolposition(X) * gs - Lsize.Width * 0.5)
                    c1.Children.Add(CLab)
                Next

                ' Build info text for the bottom of the page
                Dim InfoText As String = "Friction Loss Method: "
                ' A value other than 0, 1 or 2 leaves nothing after the colon.
                Select Case FrSlMethod
                    Case 0
                        InfoText = InfoText & "Ave Conveyance.  "
                    Case 1
                        InfoText = InfoText & "Ave Friction Slope.  "
                    Case 2
                        InfoText = InfoText & "Geometric Mean.  "
                End Select
                ' Add Flow profile name if it exists
                If ProfileName <> "" And ResultsAreCurrent = True Then
                    InfoText = InfoText & "Flow Profile: " & ProfileName & ".  "
                End If

                ' Now add a row for each bridge section on this page
                Dim bXrowposition() As Single = {0.625, 2.25, 5.625, 9, 11, 13, 15, 17, 19, 21, 23, 25, 27, 29, 31, 33, 35, 37, 39}
                Dim RowNo As Integer = 0
                Dim SecName As String = ""
                Dim StepDir As Integer = 1
                If ReverseRep Then StepDir = -1
                ' With Step -1 in reverse mode, the loop walks FirstSec down to LastSec, and in
                ' both modes it covers exactly the page's block.
                For Z = FirstSec To LastSec Step StepDir
                    If SectionType(Z) = "Bridge" Then
                        ' RowNo counts only bridge rows, so bridges pack together without gaps for
                        ' skipped sections and row n is centred at (5.5 + n) * gs.
                        RowNo = RowNo + 1
                        If SecId(Z) = "" Then
                            SecName = "Section " & Z.ToString()
                        Else
                            SecName = SecId(Z)
                        End If
                        Dim StaText As String = ""
                        Dim Sta As Single = RiverSta(Z)
                        ' The station is rounded half away from zero to a whole number and then
                        ' split into hundreds and remainder: 1234.5 becomes 1235, giving 12+35,
                        ' and 1205 gives 12+05 through the 00 format.
                        Dim StaHundreds As Integer = CInt(Fix(Math.Round(Sta, MidpointRounding.AwayFromZero) / 100))
                        Dim StaRemainder As Single = CSng(Math.Round(Sta, MidpointRounding.AwayFromZero)) - StaHundreds * 100
                        StaText = Format(StaHundreds, "0") & "+" & Format(StaRemainder, "00")
                        ' All numeric values pass through the shared UnitFormat string.
                        Dim RowText() As String = {Z.ToString(), StaText, SecName, Format(BrWid(Z), UnitFormat), Format(HCrdEl(Z), UnitFormat), Format(LCrdEl(Z), UnitFormat), Format(QTot(Z), UnitFormat), Format(QBrCu(Z), UnitFormat), Format(QOT(Z), UnitFormat), Format(HgDn(Z), UnitFormat), Format(EgD(Z), UnitFormat), Format(ArDn(Z), UnitFormat), Format(VDn(Z), UnitFormat), Format(TopWDn(Z), UnitFormat), Format(HgUp(Z), UnitFormat), Format(EgU(Z), UnitFormat), Format(ArUp(Z), UnitFormat), Format(VUp(Z), UnitFormat), Format(TopWUp(Z), UnitFormat)}
                        For X = 0 To UBound(bXrowposition)
                            CLab = New Label
                            CLab.FontFamily = New FontFamily("Arial")
                            CLab.FontSize = 10
                            CLab.Content = RowText(X)
                            CLab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Lsize = CLab.DesiredSize
                            Canvas.SetTop(CLab, MarginT + (5.5 + RowNo) * gs - Lsize.Height * 0.5)
                            Canvas.SetLeft(CLab, MarginL + bXrowposition(X) * gs - Lsize.Width * 0.5)
                            c1.Children.Add(CLab)
                        Next
                    End If
                Next

                ' Add info text box at bottom
                CLab = New Label
                CLab.FontFamily = New FontFamily("Arial Italic")
                CLab.FontSize = 10
                CLab.Content = InfoText
                CLab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Lsize = CLab.DesiredSize
                ' Centred at 29.5 gs, between the dark line at 29 gs and the frame bottom at 30
                ' gs.
                Canvas.SetTop(CLab, MarginT + 29.5 * gs - Lsize.Height * 0.5)
                Canvas.SetLeft(CLab, MarginL + 1)
                c1.Children.Add(CLab)

                If CSFilename <> "" Then
                    CLab = New Label
                    CLab.FontFamily = New FontFamily("Arial Italic")
                    CLab.FontSize = 8
                    CLab.Content = "Project File: " & CSFilename
                    CLab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Lsize = CLab.DesiredSize
                    Canvas.SetTop(CLab, MarginT + 29.5 * gs - Lsize.Height * 0.5)
                    ' Right-aligned to the table's right edge on the same line as the info text.
                    Canvas.SetLeft(CLab, MarginL + 40 * gs - Lsize.Width)
                    c1.Children.Add(CLab)
                End If

                ' Called before the transform is attached, so whatever it places on c1 is rotated
                ' with the rest.
                AddWatermark(c1)

                Dim transformGroup As New TransformGroup()
                Dim myRotateTransform As New RotateTransform()
                ' A -90 degree turn about the origin maps (x, y) to (y, -x), and the shift by
                ' c1.Height then gives (y, 1056 - x). Canvas x therefore runs up the sheet from
                ' the bottom and canvas y runs across it, which makes the table landscape.
                myRotateTransform.Angle = -90
                transformGroup.Children.Add(myRotateTransform)
                Dim myTranslateTransform As New TranslateTransform()
                myTranslateTransform.X = 0
                myTranslateTransform.Y = c1.Height
                transformGroup.Children.Add(myTranslateTransform)

                ' The RenderTransform property is defined on the UIElement class,
                ' so any element that derives from UIElement (such as Button)
                ' can be rotated.
                c1.RenderTransform = transformGroup

                Dim pageContent = New PageContent()
                ' The FixedPage is placed inside a PageContent through IAddChild before being
                ' added to the document's pages.
                CType(pageContent, IAddChild).AddChild(page)
                MyReport.Pages.Add(pageContent)
                ' PageNo is shared report state that grows by one per page and is not reset here.
                PageNo = PageNo + 1


                If ReverseRep Then
                    ' The next block starts just below the last one: TotSec = 50 gives 50 to 29,
                    ' then 28 to 7, then 6 to 1.
                    FirstSec = LastSec - 1
                    LastSec = FirstSec - SectionsPerPage + 1
                    If LastSec < 1 Then LastSec = 1
                Else
                    FirstSec = LastSec + 1
                    ' (i + 1) * 22 + 22 is the last number of the next block, so TotSec = 50 gives
                    ' 1 to 22, then 23 to 44, then 45 to 50 after clamping.
                    LastSec = (i + 1) * SectionsPerPage + SectionsPerPage
                    If LastSec > TotSec Then LastSec = TotSec
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
        End Try
    End Sub

End Class
