' Builds one printed page per selected section and appends each to the report document. A
' 0-terminated list in SecSelections picks the sections. Each page is drawn in landscape on the
' shared canvas field CanvasCh. The section plot comes first, then header labels, a bordered text
' cell and a section note. The canvas is then rotated onto a portrait FixedPage and added to
' MyReport, and PageNo is incremented. gs and the page size are set before any plot routine is
' called.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class ReportViewer
    Inherits Window




    Public Sub BuildSectionsReport()
        Try
            ' PageSize is typed Object, so the later reads of PageSize.Width and PageSize.Height
            ' are late-bound.
            Dim PageSize As Object = New Size
            ' Sizes are in 96-per-inch units: letter gives 816 x 1056 with gs 24, and tabloid
            ' gives 1056 x 1632 with gs 38.4.
            Select Case Report.Tabloid
                Case False
                    PageSize = New Size(8.5 * 96, 11 * 96)
                    gs = 24
                Case True
                    PageSize = New Size(11 * 96, 17 * 96)
                    gs = 38.4
            End Select

            Dim CanvasFrame As FixedPage
            Dim TextLabel As Label
            Dim PageCounter As Object

            Dim PageColumn, PageRow As Integer
            Dim ColWidth As Integer

            Dim SectionNo, EndSect As Integer


            PageColumn = 0
            ColWidth = 0
            PageRow = 0

            EndSect = 1

            ' SecSelections holds section numbers in slots 1 to TotSec, and the first 0 or
            ' out-of-range value ends the list. For example, slots {3, 5, 0} produce pages for
            ' sections 3 and 5 only.
            For SectionNo = 1 To TotSec
                EndSect = SecSelections(SectionNo)
                If EndSect = 0 Or EndSect > TotSec Then Exit For

                MyReport.DocumentPaginator.PageSize = PageSize

                CanvasFrame = New FixedPage With {.Width = PageSize.Width, .Height = PageSize.Height}
                ' Width and height are swapped so the canvas is laid out in landscape. For letter,
                ' the canvas is 1056 wide and 816 tall, and it is rotated into place at the end.
                CanvasCh = New Canvas With {.Width = MyReport.DocumentPaginator.PageSize.Height, .Height = MyReport.DocumentPaginator.PageSize.Width}
                CanvasFrame.Children.Add(CanvasCh)

                ' The bridge scour profile is drawn only when that view is on and results are
                ' current. Every other case falls back to the ordinary section plot.
                If ScourProfView And SectionType(EndSect) = "Bridge" Then
                    If ResultsAreCurrent Then
                        PlotScourProfBr(EndSect)
                    Else
                        PlotChSec(EndSect, PlotSecEGL, PlotSecCL, PlotScourSec)
                    End If
                Else
                    PlotChSec(EndSect, PlotSecEGL, PlotSecCL, PlotScourSec)
                End If

                TextLabel = New Label With {.Foreground = Brushes.Black, .FontFamily = New FontFamily("Arial"), .FontSize = 24}
                TextLabel.Content = SectionType(EndSect) & " Section " & EndSect.ToString
                Canvas.SetTop(TextLabel, MarginT)
                Canvas.SetLeft(TextLabel, MarginL - 6)
                CanvasCh.Children.Add(TextLabel)

                TextLabel = New Label With {.FontSize = 10}
                TextLabel.Content = "Project Name: " & ProjTitle
                TextLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Canvas.SetTop(TextLabel, MarginT)
                Canvas.SetLeft(TextLabel, CanvasFrame.Height - MarginT - TextLabel.DesiredSize.Width + 6)
                ' This right-aligns the project name so its right edge sits at MarginL + 40.25 *
                ' gs.
                Canvas.SetLeft(TextLabel, MarginL + 40 * gs - TextLabel.DesiredSize.Width + 0.25 * gs)
                CanvasCh.Children.Add(TextLabel)

                TextLabel = New Label With {.FontSize = 10}
                TextLabel.Content = "Channel Studio " & AppVersion
                TextLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Canvas.SetTop(TextLabel, MarginL + 41 - 0.5 * TextLabel.DesiredSize.Height)
                Canvas.SetLeft(TextLabel, MarginT - 6)
                CanvasCh.Children.Add(TextLabel)

                If My.Settings.License <> "" Then
                    TextLabel = New Label With {.FontSize = 12}
                    TextLabel.Content = My.Settings.License
                    TextLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Canvas.SetTop(TextLabel, MarginT + 36 - 0.5 * TextLabel.DesiredSize.Height)
                    ' CanvasFrame.Height is the landscape width, so this centres the licence text
                    ' across the page.
                    Canvas.SetLeft(TextLabel, CanvasFrame.Height / 2 - TextLabel.DesiredSize.Width / 2)
                    CanvasCh.Children.Add(TextLabel)
                End If

                TextLabel = New Label With {.FontSize = 10}
                TextLabel.Content = DateString
                TextLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Canvas.SetTop(TextLabel, MarginT + 36 - 0.5 * TextLabel.DesiredSize.Height)
                ' The date is right-aligned to the same right margin used by the text cell border.
                Canvas.SetLeft(TextLabel, CanvasFrame.Height - MarginT - TextLabel.DesiredSize.Width + 6)
                CanvasCh.Children.Add(TextLabel)

                gridLines = New Path With {.Stroke = Brushes.Black}
                gridLines.StrokeThickness = 1
                sData = ""

                ' ************** begin text cell gridlines 
                X1 = MarginL
                ' The path traces a rectangle from (MarginL, MarginT + 54) to (landscape width -
                ' MarginT, landscape height - MarginL). The divider drawn below splits off a
                ' 24-unit strip along its bottom edge.
                Y1 = MarginT + 54
                X2 = CanvasFrame.Height - MarginT
                Y2 = CanvasFrame.Width - MarginL
                ' Invariant culture keeps "." as the decimal mark, so a comma never collides with
                ' the coordinate separator Geometry.Parse expects.
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                ' Y1 and Y2 become the top of the bottom strip, which the section note and file
                ' name below use as their vertical position.
                Y1 = CanvasFrame.Width - MarginL - 24
                Y2 = Y1
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                CanvasCh.Children.Add(gridLines)

                Dim SectNote As String = ""

                If ResultsAreCurrent Then
                    Select Case SectionType(EndSect)
                        Case "Channel"
                            SectNote = "Alpha = " & Format(Alpha(EndSect), UnitFormat)
                        Case "Culvert"
                            If InlControl(EndSect) Then
                                SectNote = "Culvert flowing under Inlet Control.  "
                            Else
                                SectNote = "Culvert flowing under Outlet Control.  "
                            End If
                            ' Hw/D is the headwater depth above the upstream invert divided by the
                            ' rise. For example, HgJ 105, InvU 100 and PRise 4 give 1.25.
                            SectNote = SectNote & " Hw/D = " & Format((HgJ(EndSect) - InvU(EndSect)) / PRise(EndSect), UnitFormat)
                        Case "Bridge"
                        ' Bridge and weir sections, and any run without current results, leave the
                        ' note empty. The empty label is still added.
                        Case "Weir"
                    End Select
                End If

                TextLabel = New Label With {.FontFamily = New FontFamily("Arial Italic"), .FontSize = 10}
                TextLabel.Content = SectNote
                TextLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Canvas.SetTop(TextLabel, Y2)
                Canvas.SetLeft(TextLabel, MarginL + 2)
                CanvasCh.Children.Add(TextLabel)

                If CSFilename <> "" Then
                    TextLabel = New Label With {.FontFamily = New FontFamily("Arial Italic"), .FontSize = 8}
                    TextLabel.Content = "Project File: " & CSFilename
                    TextLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Canvas.SetTop(TextLabel, Y2)
                    Canvas.SetLeft(TextLabel, X2 - TextLabel.DesiredSize.Width - 2)
                    CanvasCh.Children.Add(TextLabel)
                End If

                AddWatermark(CanvasCh)

                ' Rotating -90 sends (x, y) to (y, -x), and the translate by CanvasCh.Width adds
                ' that width to y, giving (y, W - x). For letter, W is 1056, so the canvas
                ' top-left lands at the page's bottom-left (0, 1056).
                Dim myTransformGroup As New TransformGroup
                Dim myRotateTransform As New RotateTransform With {.Angle = -90.0}
                myTransformGroup.Children.Add(myRotateTransform)
                Dim TranslateTF As New TranslateTransform With {.X = 0, .Y = CanvasCh.Width}
                myTransformGroup.Children.Add(TranslateTF)
                CanvasCh.RenderTransform = myTransformGroup
                ' The FixedPage is wrapped in a PageContent through IAddChild before it is added
                ' to the document's pages.
                PageCounter = New PageContent
                CType(PageCounter, IAddChild).AddChild(CanvasFrame)

                MyReport.Pages.Add(PageCounter)
                PageNo += 1
            Next
        Catch ex As Exception
            ' Any exception stops the loop and shows its message. Pages already added stay in
            ' MyReport.
            MsgBox(ex.Message)
        Finally
        End Try
    End Sub

End Class
