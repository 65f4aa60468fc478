' Adds a gray "TRIAL VERSION" label to a print canvas when the IsReg setting is off, and rebuilds
' the report when the user picks a paper size. The three paper-size handlers follow the same
' pattern: keep exactly one toggle checked, and set the Report.Letter/Legal/Tabloid flags so only
' one is True. They then make a new FixedDocument in MyReport, run the builder for each selected
' section, and give that document to documentViewer1. AddWatermark reads Report.Tabloid, so its
' placement depends on the paper size chosen here.
Option Explicit On
Option Strict On
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents

Partial Public Class CompositeReportWindow
    Inherits Window

    ''' <summary>
    '''Adds the TRIAL VERSION watermark to the print out.
    ''' </summary>
    Public Sub AddWatermark(ByVal targetCanvas As Canvas)
        ' bTrailVersion is always True, so the second Case matches when Report.Tabloid is True;
        ' Letter and Legal both take the False branch.
        Dim bTrailVersion As Boolean = True

        If My.Settings.IsReg = False Then
            Dim lblWatermark As New Label
            lblWatermark.Foreground = Media.Brushes.Gray
            lblWatermark.Opacity = 0.5
            lblWatermark.FontFamily = New Media.FontFamily("Arial Bold")
            lblWatermark.FontSize = 100
            lblWatermark.Content = "TRIAL VERSION"

            ' Measuring against unbounded space makes DesiredSize the label's natural text size,
            ' which the half-width offset below needs before the label is placed.
            lblWatermark.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim renderSize As Size = lblWatermark.DesiredSize

            '------------------ Move it to the Center ----------------------
            Select Case Report.Tabloid
                Case False

                    Canvas.SetTop(lblWatermark, MarginT + 240)
                    ' Subtracting half the measured width centres the text on MarginL + 480; for
                    ' example, a label 900 wide gets a left edge of MarginL + 30.
                    Canvas.SetLeft(lblWatermark, (MarginL + 480) - (renderSize.Width * 0.5))

                Case Is = bTrailVersion

                    Canvas.SetTop(lblWatermark, MarginT + 240)
                    Canvas.SetLeft(lblWatermark, (MarginL + 740) - (renderSize.Width * 0.5))

            End Select

            targetCanvas.Children.Add(lblWatermark)
        End If

    End Sub

    Private Sub BtnLetter_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnLetter.Click
        ' Clicking the size that is already active only re-checks its toggle, since the click may
        ' have unchecked it; the report is not rebuilt.
        If Report.Letter Then
            BtnLetter.IsChecked = True
            BtnLegal.IsChecked = False
            BtnTabloid.IsChecked = False
        Else
            BtnLetter.IsChecked = True
            BtnLegal.IsChecked = False
            BtnTabloid.IsChecked = False
            ' The size flags are set before any builder runs, so every section is built for the
            ' newly chosen paper size.
            Report.Letter = True
            Report.Legal = False
            Report.Tabloid = False
            ' A new document replaces the previous one, so pages built for the old size are not
            ' shown together with the new ones.
            MyReport = New FixedDocument()
            If Report.PlanView Then BuildPlanView()
            If Report.ProfileView Then BuildProfile()
            If Report.Lines Then BuildLinesReport()
            ' PaperSize's row height changes only when the custom report is among the selected
            ' sections.
            If Report.Custom1 Then
                PaperSize.Height = New GridLength(34)
                BuildCustomReport()
            End If
            documentViewer1.Document = MyReport
        End If
    End Sub

    Private Sub BtnTabloid_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnTabloid.Click
        ' Tabloid version of the same pattern; this flag also sends AddWatermark to its wider
        ' centre position.
        If Report.Tabloid Then
            BtnLetter.IsChecked = False
            BtnLegal.IsChecked = False
            BtnTabloid.IsChecked = True
        Else
            BtnLetter.IsChecked = False
            BtnLegal.IsChecked = False
            BtnTabloid.IsChecked = True
            Report.Letter = False
            Report.Legal = False
            Report.Tabloid = True
            MyReport = New FixedDocument()
            If Report.PlanView Then BuildPlanView()
            If Report.ProfileView Then BuildProfile()
            If Report.Lines Then BuildLinesReport()
            If Report.Custom1 Then
                PaperSize.Height = New GridLength(34)
                BuildCustomReport()
            End If
            documentViewer1.Document = MyReport
        End If
    End Sub

    Private Sub BtnLegal_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnLegal.Click
        ' Legal version of the same pattern; AddWatermark places Legal pages the same way as
        ' Letter pages.
        If Report.Legal Then
            BtnLetter.IsChecked = False
            BtnLegal.IsChecked = True
            BtnTabloid.IsChecked = False
        Else
            BtnLetter.IsChecked = False
            BtnLegal.IsChecked = True
            BtnTabloid.IsChecked = False
            Report.Letter = False
            Report.Legal = True
            Report.Tabloid = False
            MyReport = New FixedDocument()
            If Report.PlanView Then BuildPlanView()
            If Report.ProfileView Then BuildProfile()
            If Report.Lines Then BuildLinesReport()
            If Report.Custom1 Then
                PaperSize.Height = New GridLength(34)
                BuildCustomReport()
            End If
            documentViewer1.Document = MyReport
        End If
    End Sub

End Class
