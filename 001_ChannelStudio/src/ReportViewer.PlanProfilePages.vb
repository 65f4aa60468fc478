' Builds the printable report pages shown in this window's document viewer: a plan or schematic
' page and a profile or 3D page, each a FixedPage holding one Canvas with a title block, a framed
' plot image, footer labels and an optional watermark. Every page starts as a canvas of the chosen
' paper size; landscape content is laid out in a frame using page.Height as its width and
' page.Width as its height, then the whole canvas is rotated. The builders share state: gs and the
' page size must be set first, gridLines and sData are reused per page, and MainMod.X1 to Y2 carry
' the frame corners from the border step to the footer labels. The paper and orientation toggles
' replace MyReport and rerun the builders.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Shapes

Partial Public Class ReportViewer
    Inherits System.Windows.Window


    ''' <summary>
    ''' Appends one page for the schematic or plan view to MyReport, portrait or landscape according
    ''' to Report.Portrait, showing the plot already held in MainMod.ReportImage.
    ''' </summary>
    Public Sub BuildPlanView()

        Try
            Dim sz1 As New Size
            ' Both If lines together cover every Tabloid value; gs is set here because the header
            ' band height below and AddWatermark both scale with it.
            If MainMod.Report.Tabloid = False Then sz1 = New Size(816, 1056) : gs = 24! 'Letter page size at 96 dpi
            If MainMod.Report.Tabloid = True Then sz1 = New Size(1056, 1632) : gs = 38.4! 'Ledger or Tabloid page size at 96 dpi
            MyReport.DocumentPaginator.PageSize = sz1

            Dim page As New FixedPage With {
                .Width = sz1.Width,
                .Height = sz1.Height
                }
            ' The canvas always keeps the portrait paper size, even for landscape output; the
            ' landscape look comes only from the transform applied near the end.
            Dim surface As New Canvas With {
                .Width = MyReport.DocumentPaginator.PageSize.Width,
                .Height = MyReport.DocumentPaginator.PageSize.Height}
            page.Children.Add(surface)

            'Report title
            Dim ReportTitle As New Label
            With ReportTitle
                .Foreground = Brushes.Black
                .FontFamily = New FontFamily("Arial")
                .FontSize = 24
                If MainMod.Report.ModelView = True Then
                    .Content = "Open Channel Schematic"
                ElseIf MainMod.Report.PlanView = True Then
                    .Content = "Open Channel Plan"
                End If
            End With
            Canvas.SetTop(ReportTitle, MarginT) : Canvas.SetLeft(ReportTitle, MarginL - 6)
            surface.Children.Add(ReportTitle)

            Dim ms As Size 'label desired size
            'Project title 
            Dim ProjectTitle As New Label()
            With ProjectTitle
                .FontSize = 10
                .Content = "Project Name: " + MainMod.ProjTitle
                ' Measuring with unlimited space gives the label's natural text size, needed to
                ' right-align it against the frame.
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                ms = .DesiredSize
            End With
            Canvas.SetTop(ProjectTitle, MarginT)
            ' Right-aligns the label: portrait letter puts its right edge at 816 - MarginL, the
            ' frame's right side; landscape uses the rotated layout width, so letter gives 1056 -
            ' MarginT + 6.
            If MainMod.Report.Portrait = True Then Canvas.SetLeft(ProjectTitle, page.Width - MarginL - ms.Width) Else Canvas.SetLeft(ProjectTitle, page.Height - MarginT - ms.Width + 6)
            surface.Children.Add(ProjectTitle)

            'Program identification
            Dim ProgramID As New Label
            With ProgramID
                .FontSize = 10
                .Content = "Channel Studio " + MainMod.AppVersion
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                ms = .DesiredSize
            End With
            ' Subtracting half the measured height centres the label vertically on the line
            ' MarginL + 41.
            Canvas.SetTop(ProgramID, MarginL + 41 - ms.Height * 0.5) : Canvas.SetLeft(ProgramID, CDbl(MarginT - 6))
            surface.Children.Add(ProgramID)

            'Print Date
            Dim PrintDate As New Label
            With PrintDate
                .FontSize = 10
                .Content = DateString
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                ms = .DesiredSize
            End With
            ' Centred on the second header row at MarginT + 36, level with the program label on
            ' the left.
            Canvas.SetTop(PrintDate, MarginT + 36 - ms.Height * 0.5)
            If MainMod.Report.Portrait = True Then Canvas.SetLeft(PrintDate, page.Width - MarginL - ms.Width) Else Canvas.SetLeft(PrintDate, page.Height - MarginT - ms.Width + 6)
            surface.Children.Add(PrintDate)

            'Draw page border
            gridLines = New Path() With {
                    .Stroke = Brushes.Black, 'Line color
                    .StrokeThickness = 1.0 'Line thickness
                }

            ' sData and gridLines are shared fields reused by every builder, so the path string
            ' must be cleared before each page.
            sData = ""
            If MainMod.Report.Portrait = True Then
                ' X1 to Y2 hold the frame corners and stay set after this step, because the
                ' project file and notes labels read Y2 and X2 for their placement. With gs = 24
                ' the portrait band 2.25 * gs is 54, the same as landscape; tabloid portrait gives
                ' 86.4.
                MainMod.X1 = MarginL : MainMod.Y1 = MarginT + 2.25 * gs : MainMod.X2 = page.Width - MarginL : MainMod.Y2 = page.Height - MarginT
            Else
                MainMod.X1 = MarginL : MainMod.Y1 = MarginT + 54 : MainMod.X2 = page.Height - MarginT : MainMod.Y2 = page.Width - MarginL
            End If
            ' Y1 can be fractional (86.4 for tabloid portrait), and Geometry.Parse only reads a
            ' period as the decimal mark, so the invariant culture keeps the path text valid where
            ' the system uses a comma.
            sData &= " M " & MainMod.X1 & "," & Convert.ToString(MainMod.Y1, Globalization.CultureInfo.InvariantCulture) 'Top border
            sData &= " H " & MainMod.X2
            sData &= " V " & MainMod.Y2
            sData &= " H " & MainMod.X1
            sData &= " V " & Convert.ToString(MainMod.Y1, Globalization.CultureInfo.InvariantCulture)
            ' Here Y2 is the frame bottom, so this stroke lies over the edge just drawn; in
            ' BuildProfile the same step draws a separate footer line.
            sData &= " M " & MainMod.X1 & "," & MainMod.Y2 'Bottom border
            sData &= " H " & MainMod.X2
            gridLines.Data = Geometry.Parse(sData)
            surface.Children.Add(gridLines)  'Add lines to page

            'Project file name
            If Not MainMod.CSFilename = "" Then
                Dim ProjFile As New Label With {
                    .FontFamily = New FontFamily("Arial Italic"),
                    .FontSize = 8,
                    .Content = "Project File: " + MainMod.CSFilename
                }
                ProjFile.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                ms = ProjFile.DesiredSize
                ' A top of Y2 places the label just below the frame bottom, right-aligned to the
                ' frame's right edge X2.
                Canvas.SetTop(ProjFile, MainMod.Y2) : Canvas.SetLeft(ProjFile, MainMod.X2 - ms.Width)
                surface.Children.Add(ProjFile)
            End If

            'Notes
            Dim Notes As New Label With {
               .FontFamily = New FontFamily("Arial Italic"),
               .FontSize = 10
           }
            ' The label is added even when its content is empty, so it still reserves its place at
            ' the bottom-left.
            If MainMod.Report.ModelView = True Then
                Notes.Content = ""
            ElseIf MainMod.Report.ProfileView = True Then
                If MainMod.ResultsAreCurrent = True Then
                    Notes.Content = "Notes: Flows from" + MainMod.ProfileName
                Else
                    Notes.Content = "Notes: Results not computed"
                End If
            ElseIf MainMod.Report.PlanView = True Then
                Notes.Content = ""
            End If
            Notes.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            ms = Notes.DesiredSize
            Canvas.SetTop(Notes, MainMod.Y2) : Canvas.SetLeft(Notes, MarginL + 2)
            surface.Children.Add(Notes)

            'Plot image
            Dim plt As New Image()
            If MainMod.Report.Portrait = True Then
                ' The 8 leaves a 4 inset on each side of the image, and 2.25 * gs is the header band
                ' above the frame.
                plt.Width = page.Width - 2 * MarginT - 8
                plt.Height = page.Height - 2 * MarginL - 8 - 2.25 * gs
            Else
                plt.Width = page.Height - 2 * MarginT - 8
                plt.Height = page.Width - 2 * MarginL - 54 - 8
            End If
            plt.Source = MainMod.ReportImage.Source
            ' The top offset matches the frame top chosen earlier for each orientation, plus a
            ' 4-unit inset.
            Canvas.SetTop(plt, If(MainMod.Report.Portrait = True, MarginT + 2.25 * gs, MarginT + 54) + 4) : Canvas.SetLeft(plt, MarginL + 4)
            surface.Children.Add(plt)

            'Watermark
            AddWatermark(surface)
            If MainMod.Report.Portrait = False Then
                Dim transformGroup = New TransformGroup
                ' Rotating by -90 maps a layout point (x, y) to (y, -x), and the translation by
                ' surface.Height then gives (y, surface.Height - x). On letter paper a point at
                ' layout x = 1056 lands at page y = 0, so the 1056-wide landscape layout fills the
                ' 1056-tall page, read from bottom to top.
                Dim rotateTransform As New RotateTransform(-90)
                transformGroup.Children.Add(rotateTransform)
                Dim translateTransform As New TranslateTransform(0, surface.Height)
                transformGroup.Children.Add(translateTransform)
                surface.RenderTransform = transformGroup
            End If

            'Add page and update page count
            Dim reportPage = New PageContent()
            ' PageContent takes its FixedPage through IAddChild when built in code.
            DirectCast(reportPage, IAddChild).AddChild(page)
            MyReport.Pages.Add(reportPage)
            ' Reached only when nothing above threw; on any exception the catch shows the message,
            ' no page is appended and PageNo is unchanged.
            PageNo = PageNo + 1
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            'DO NOTHING
        End Try

    End Sub

    ''' <summary>
    ''' Appends the profile or 3D page; unlike BuildPlanView it always uses the landscape layout and
    ''' rotation, whatever Report.Portrait holds.
    ''' </summary>
    Public Sub BuildProfile()

        Try
            Dim sz1 As New Size
            If MainMod.Report.Tabloid = False Then sz1 = New Size(816, 1056) : gs = 24! 'Letter page size at 96 dpi
            If MainMod.Report.Tabloid = True Then sz1 = New Size(1056, 1632) : gs = 38.4! 'Ledger or Tabloid page size at 96 dpi
            MyReport.DocumentPaginator.PageSize = sz1

            Dim page As New FixedPage With {
                .Width = sz1.Width,
                .Height = sz1.Height
                }
            Dim surface As New Canvas With {
                .Width = MyReport.DocumentPaginator.PageSize.Width,
                .Height = MyReport.DocumentPaginator.PageSize.Height}
            page.Children.Add(surface)

            'Report title
            Dim ReportTitle As New Label
            With ReportTitle
                .Foreground = Brushes.Black
                .FontFamily = New FontFamily("Arial")
                .FontSize = 24
                If MainMod.Report.ModelView = True Then
                    .Content = "Open Channel Schematic"
                ElseIf MainMod.Report.ProfileView = True Then
                    .Content = "Open Channel Profile"
                ElseIf MainMod.Report.PlanView = True Then
                    .Content = "Open Channel Plan"
                ElseIf MainMod.Report.View3D = True Then
                    .Content = "Open Channel 3D Perspective"
                End If
            End With
            Canvas.SetTop(ReportTitle, MarginT) : Canvas.SetLeft(ReportTitle, MarginL - 6)
            surface.Children.Add(ReportTitle)

            Dim ms As Size 'label desired size
            'Project title 
            Dim ProjectTitle As New Label()
            With ProjectTitle
                .FontSize = 10
                .Content = "Project Name: " + MainMod.ProjTitle
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                ms = .DesiredSize
            End With
            ' Right-aligned to the landscape layout width page.Height, e.g. letter 1056 - MarginT
            ' + 6 - label width.
            Canvas.SetTop(ProjectTitle, MarginT) : Canvas.SetLeft(ProjectTitle, page.Height - MarginT - ms.Width + 6)
            surface.Children.Add(ProjectTitle)

            'Program identification
            Dim ProgramID As New Label
            With ProgramID
                .FontSize = 10
                .Content = "Channel Studio " + MainMod.AppVersion
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                ms = .DesiredSize
            End With
            Canvas.SetTop(ProgramID, MarginL + 41 - ms.Height * 0.5) : Canvas.SetLeft(ProgramID, CDbl(MarginT - 6))
            surface.Children.Add(ProgramID)

            'License
            If Not My.Settings.License = "" Then
                Dim License As New Label
                With License
                    .FontSize = 12
                    .Content = My.Settings.License
                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    ms = .DesiredSize
                End With
                ' Centred horizontally in the landscape layout: on letter paper page.Height * 0.5
                ' is 528, so the label's midpoint sits at 528.
                Canvas.SetTop(License, MarginT + 36 - ms.Height * 0.5) : Canvas.SetLeft(License, page.Height * 0.5 - ms.Width * 0.5)
                surface.Children.Add(License)
            End If

            'Print Date
            Dim PrintDate As New Label
            With PrintDate
                .FontSize = 10
                .Content = DateString
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                ms = .DesiredSize
            End With
            Canvas.SetTop(PrintDate, MarginT + 36 - ms.Height * 0.5) : Canvas.SetLeft(PrintDate, page.Height - MarginT - ms.Width + 6)
            surface.Children.Add(PrintDate)

            'Draw page border
            gridLines = New Path() With {
                            .Stroke = Brushes.Black, 'Line color
                            .StrokeThickness = 1.0 'Line thickness
                        }

            sData = ""
            ' Same landscape frame as BuildPlanView, with the header band fixed at 54.
            MainMod.X1 = MarginL : MainMod.Y1 = MarginT + 54 : MainMod.X2 = page.Height - MarginT : MainMod.Y2 = page.Width - MarginL
            sData &= " M " & MainMod.X1 & "," & MainMod.Y1 'Top border
            sData &= " H " & MainMod.X2
            sData &= " V " & MainMod.Y2
            sData &= " H " & MainMod.X1
            sData &= " V " & MainMod.Y1
            MainMod.Y1 = page.Width - MarginL - 24
            MainMod.Y2 = MainMod.Y1
            sData &= " M " & MainMod.X1 & "," & MainMod.Y1 'Bottom border
            sData &= " H " & MainMod.X2
            gridLines.Data = Geometry.Parse(sData)
            surface.Children.Add(gridLines)  'Add lines to page

            'Project file name
            If Not MainMod.CSFilename = "" Then
                Dim ProjFile As New Label With {
                    .FontFamily = New FontFamily("Arial Italic"),
                    .FontSize = 8,
                    .Content = "Project File: " + MainMod.CSFilename
                }
                ProjFile.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                ms = ProjFile.DesiredSize
                ' The extra 2 keeps the text off the frame's right edge.
                Canvas.SetTop(ProjFile, MainMod.Y2) : Canvas.SetLeft(ProjFile, MainMod.X2 - ms.Width - 2)
                surface.Children.Add(ProjFile)
            End If

            'Notes
            Dim Notes As New Label With {
                .FontFamily = New FontFamily("Arial Italic"),
                .FontSize = 10
            }
            If MainMod.Report.ModelView = True Then
                Notes.Content = ""
            ElseIf MainMod.Report.ProfileView = True Then
                If MainMod.ResultsAreCurrent = True Then
                    Notes.Content = "Notes: Flows from" + MainMod.ProfileName
                Else
                    Notes.Content = "Notes: Results not computed"
                End If
            ElseIf MainMod.Report.PlanView = True Then
                Notes.Content = ""
            End If
            Notes.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            ms = Notes.DesiredSize
            Canvas.SetTop(Notes, MainMod.Y2) : Canvas.SetLeft(Notes, MarginL + 2)
            surface.Children.Add(Notes)

            'Plot image
            Dim plt As New Image()
            plt.Width = page.Height - 2 * MarginT - 8
            ' Subtracts the header band 54, the footer strip 24 and 12 for a 6-unit inset above
            ' and below the image, matching the top offset of 54 + 6 below.
            plt.Height = page.Width - 2 * MarginL - 54 - 24 - 12
            plt.Source = MainMod.ReportImage.Source
            Canvas.SetTop(plt, MarginT + 54 + 6) : Canvas.SetLeft(plt, MarginL + 4)
            surface.Children.Add(plt)

            'Watermark
            AddWatermark(surface)

            ' Always applied here, since the profile page is laid out only in landscape.
            Dim transformGroup = New TransformGroup
            Dim rotateTransform As New RotateTransform(-90)
            transformGroup.Children.Add(rotateTransform)
            Dim translateTransform As New TranslateTransform(0, surface.Height)
            transformGroup.Children.Add(translateTransform)
            surface.RenderTransform = transformGroup

            'Add page and update page count
            Dim reportPage = New PageContent()
            DirectCast(reportPage, IAddChild).AddChild(page)
            MyReport.Pages.Add(reportPage)
            PageNo = PageNo + 1
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            'DO NOTHING
        End Try

    End Sub

    ''' <summary>
    ''' Adds a large faded trial label to the given canvas only when the registration setting is
    ''' False; it reads the current gs, so it must run after a builder has set the page size.
    ''' </summary>
    Public Sub AddWatermark(canvas As Canvas)

        If My.Settings.IsReg = False Then
            Dim Watermark As New Label()
            With Watermark
                .Foreground = Brushes.Gray : .Opacity = 0.5 : .FontFamily = New FontFamily("Arial Bold") : .FontSize = 100
                .Content = "TRIAL VERSION"
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            End With
            Dim ms As Size = Watermark.DesiredSize
            ' The label is centred on x = MarginL + 20 * gs and topped at MarginT + 10 * gs:
            ' letter (gs = 24) gives MarginL + 480 and MarginT + 240, tabloid (gs = 38.4) gives
            ' MarginL + 768 and MarginT + 384.
            Canvas.SetTop(Watermark, MarginT + 10 * gs) : Canvas.SetLeft(Watermark, MarginL + 20 * gs - ms.Width * 0.5)
            canvas.Children.Add(Watermark)
        End If

    End Sub

    ''' <summary>
    ''' Switches to tabloid paper and rebuilds every page of the current report with the new size.
    ''' </summary>
    Private Sub BtnTabloid_Click(sender As Object, e As Windows.RoutedEventArgs) Handles BtnTabloid.Click
        If MainMod.Report.Tabloid = True Then
            ' Clicking an already checked toggle unchecks it, so it is checked again and nothing
            ' is rebuilt.
            BtnTabloid.IsChecked = True
            Exit Sub
        End If
        MainMod.Report.Tabloid = True
        BtnLetter.IsChecked = False : BtnTabloid.IsChecked = True
        ' A fresh document drops the old pages; the builders then append new ones at the tabloid
        ' size.
        MyReport = New FixedDocument
        ' The call order sets the page order: profile or 3D first, then schematic or plan, then
        ' sections.
        If (MainMod.Report.ProfileView = True) Or (MainMod.Report.View3D = True) Then
            BuildProfile()
        End If
        If (MainMod.Report.ModelView = True) Or (MainMod.Report.PlanView = True) Then
            BuildPlanView()
        End If
        If MainMod.Report.Sections Then
            BuildSectionsReport()
        End If
        documentViewer1.Document = MyReport
    End Sub

    ''' <summary>
    ''' Mirror of the tabloid handler: restores letter paper and rebuilds the same pages in the same
    ''' order.
    ''' </summary>
    Private Sub BtnLetter_Click(sender As Object, e As Windows.RoutedEventArgs) Handles BtnLetter.Click
        If MainMod.Report.Tabloid = False Then
            BtnLetter.IsChecked = True
            Exit Sub
        End If
        BtnLetter.IsChecked = True : BtnTabloid.IsChecked = False
        MainMod.Report.Tabloid = False
        MyReport = New FixedDocument
        If (MainMod.Report.ProfileView = True) Or (MainMod.Report.View3D = True) Then
            BuildProfile()
        End If
        If (MainMod.Report.ModelView = True) Or (MainMod.Report.PlanView = True) Then
            BuildPlanView()
        End If
        If MainMod.Report.Sections Then
            BuildSectionsReport()
        End If
        documentViewer1.Document = MyReport
    End Sub

    ''' <summary>
    ''' Orientation only affects BuildPlanView, so only the schematic or plan page is rebuilt into
    ''' the new document.
    ''' </summary>
    Private Sub BtnPortrait_Click(sender As Object, e As Windows.RoutedEventArgs) Handles BtnPortrait.Click
        If MainMod.Report.Portrait = True Then
            BtnPortrait.IsChecked = True
            Exit Sub
        End If
        BtnPortrait.IsChecked = True : BtnLandscape.IsChecked = False
        MainMod.Report.Portrait = True
        MyReport = New FixedDocument
        If (MainMod.Report.ModelView = True) Or (MainMod.Report.PlanView = True) Then
            BuildPlanView()
        End If
        documentViewer1.Document = MyReport
    End Sub

    ''' <summary>
    ''' Mirror of the portrait handler, switching the plan or schematic page to the rotated
    ''' landscape layout.
    ''' </summary>
    Private Sub BtnLandscape_Click(sender As Object, e As Windows.RoutedEventArgs) Handles BtnLandscape.Click
        If MainMod.Report.Portrait = False Then
            BtnLandscape.IsChecked = True
            Exit Sub
        End If
        BtnPortrait.IsChecked = False : BtnLandscape.IsChecked = True
        MainMod.Report.Portrait = False
        MyReport = New FixedDocument
        If (MainMod.Report.ModelView = True) Or (MainMod.Report.PlanView = True) Then
            BuildPlanView()
        End If
        documentViewer1.Document = MyReport
    End Sub

End Class
