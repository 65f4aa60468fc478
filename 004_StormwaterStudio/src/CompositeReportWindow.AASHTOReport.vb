Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Globalization

Partial Class CompositeReportWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' AASHTO junction-loss pages, laid out like BuildHGLReport (22 lines a landscape page), with
    ''' the columns of the AASHTO results grid.
    ''' </summary>
    Sub BuildAASHTOReport()
        Try
            Dim ps As New System.Windows.Size(816, 1056)
            Dim LineCount As Integer = 22
            ' Pages is LastLineNo divided by 22, rounded up. For example, 45 lines gives Fix(2.04)
            ' = 2, and 2 * 22 = 44 < 45 makes it 3. With LastLineNo zero, no page is added.
            Dim Pages As Integer = Fix(LastLineNo / LineCount)
            If Pages * LineCount < LastLineNo Then Pages += 1
            ' CLX holds each column's centre in grid units, 2.5 apart. Heads, Units and Cells each
            ' need the same 16 entries, because every loop runs to UBound(CLX).
            Dim CLX() As Single = {1, 3.5, 6, 8.5, 11, 13.5, 16, 18.5, 21, 23.5, 26, 28.5, 31, 33.5, 36, 38.5}
            Dim Heads() As String = {"Line" & vbCr & "No", "Line" & vbCr & "Size", "Q", "Vel" & vbCr & "Out", "Ho", "Qi", "Vi", "Vi Head", "Hi" & vbCr & "Join",
                                     "Bend" & vbCr & "Angle", "Hb" & vbCr & "Bend", "Total" & vbCr & "Loss", "Plunge" & vbCr & "x1.3", "Shaped" & vbCr & "x0.5", "HGL" & vbCr & "Junct", "EGL" & vbCr & "Junct"}
            Dim Units() As String = {"", "(" & UnitIn & ")", "(" & UnitQ & ")", "(" & UnitVel & ")", "(" & UnitFeet & ")", "(" & UnitQ & ")", "(" & UnitVel & ")", "(" & UnitFeet & ")",
                                     "(" & UnitFeet & ")", "(deg)", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")"}
            For p As Integer = 0 To Pages - 1
                MyReport.DocumentPaginator.PageSize = ps
                Dim page As New FixedPage()
                page.Width = ps.Width
                page.Height = ps.Height
                Dim pagecanvas As New Canvas()
                pagecanvas.Width = ps.Width
                pagecanvas.Height = ps.Height
                page.Children.Add(pagecanvas)

                ' An asterisk after the title marks results that are not current with the inputs.
                AddReportLabel(pagecanvas, "AASHTO Junction Losses" & If(ResultsAreCurrent, "", "*"), 24, "Arial", MarginL, MarginT, False)
                AddReportLabel(pagecanvas, "Project Name: " & ProjTitle, 10, "Arial", MarginL + 30 * _gridScale, MarginT, False)
                AddReportLabel(pagecanvas, ProdName & AppVersion & "   " & DateString, 10, "Arial", MarginL, MarginT + 1.5 * _gridScale, False)

                gridLines = New System.Windows.Shapes.Path()
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                ' The outer box spans 2.25 to 30 units down and 40 across, closed by Z, with a
                ' rule at 6 units under the headings. The invariant culture keeps the decimal
                ' point a period, so the comma inside each x,y pair stays unambiguous for
                ' Geometry.Parse.
                sData = " M " & Convert.ToString(MarginL, CultureInfo.InvariantCulture) & "," & Convert.ToString(MarginT + 2.25 * _gridScale, CultureInfo.InvariantCulture) & " H " & Convert.ToString(MarginL + 40 * _gridScale, CultureInfo.InvariantCulture) & " V " & Convert.ToString(MarginT + 30 * _gridScale, CultureInfo.InvariantCulture) &
                        " H " & Convert.ToString(MarginL, CultureInfo.InvariantCulture) & " Z M " & Convert.ToString(MarginL, CultureInfo.InvariantCulture) & "," & Convert.ToString(MarginT + 6 * _gridScale, CultureInfo.InvariantCulture) & " H " & Convert.ToString(MarginL + 40 * _gridScale, CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                pagecanvas.Children.Add(gridLines)

                For c As Integer = 0 To UBound(CLX)
                    AddReportLabel(pagecanvas, Heads(c), 10, "Arial Bold", MarginL + CLX(c) * _gridScale, MarginT + 3.75 * _gridScale, True)
                    AddReportLabel(pagecanvas, Units(c), 10, "Arial Bold", MarginL + CLX(c) * _gridScale, MarginT + 5.25 * _gridScale, True)
                Next

                Dim Row As Integer = 0
                For L As Integer = p * LineCount + 1 To Math.Min((p + 1) * LineCount, LastLineNo)
                    Row += 1
                    Dim A As MyAASHTO = AASHTOLoss(L)
                    ' ho is the total of outlet, join and bend losses, and the plunge and shaped
                    ' columns both scale it.
                    Dim ho As Single = A.Ho + A.Hi + A.Hb
                    Dim Dsz As String = Format(PRise(L) * InchesPerFt, "0")
                    ' A non-zero LType appends the span to the rise. For example, a rise of 2 ft
                    ' and a span of 3 ft print as "24x36".
                    If LType(L) <> 0 Then Dsz &= "x" & Format(PSpan(L) * InchesPerFt, "0")
                    ' The inlet columns print "-" unless there is inflow and LType is not 3.
                    Dim In1 As Boolean = A.Qi > 0 And LType(L) <> 3
                    ' The velocity head is Vi² / (2 * Gravity). The shaped value applies the 1.3
                    ' plunge factor first when Plunge is set, then halves the result. For example,
                    ' ho 0.40 gives 0.26 with a plunge and 0.20 without.
                    Dim Cells() As String = {L.ToString, Dsz, Format(QCh(L), UnitFormat), Format(VDn(L), UnitFormat), Format(A.Ho, UnitFormat),
                        If(In1, Format(A.Qi, UnitFormat), "-"), If(In1, Format(A.Vi, UnitFormat) & " " & A.ViDepth, "-"),
                        If(In1, Format(A.Vi ^ 2 / (2 * Gravity), UnitFormat), "-"), If(In1, Format(A.Hi, UnitFormat), "-"),
                        If(In1, Format(Math.Abs(Ang(A.BendLossLine)), "0"), "-"), If(In1, Format(A.Hb, UnitFormat), "-"), Format(ho, UnitFormat),
                        If(A.Plunge, Format(ho * 1.3, UnitFormat), "-"), If(A.Shape, Format(ho * If(A.Plunge, 1.3, 1) * 0.5, UnitFormat), "-"),
                        Format(HgJa(L), UnitFormat), Format(EgJa(L), UnitFormat)}
                    For c As Integer = 0 To UBound(CLX)
                        ' Row r is centred at 6.5 + r units, so row 1 sits at 7.5 and row 22 at
                        ' 28.5, which is above the notes at 29.5 and the box bottom at 30.
                        AddReportLabel(pagecanvas, Cells(c), 10, "Arial", MarginL + CLX(c) * _gridScale, MarginT + (6.5 + Row) * _gridScale, True)
                    Next
                Next

                Dim Notes As String = If(RtnP > 0, "Notes: Return Period = " & RtnP.ToString & "-yrs.", "Notes:")
                ' The not-current warning replaces the return-period note entirely.
                If ResultsAreCurrent = False Then Notes = "Results are NOT current with inputs."
                AddReportLabel(pagecanvas, Notes, 10, "Arial", MarginL + 1, MarginT + 29.5 * _gridScale, False)

                If My.Settings.IsReg = False Then AddWatermark(pagecanvas)

                Dim CanvasT As New TransformGroup()
                ' A -90 degree rotation about the top-left corner lifts the drawing above the
                ' page, and the translate by the canvas height brings it back down, so the rows
                ' run along the page's long side.
                CanvasT.Children.Add(New RotateTransform(-90))
                CanvasT.Children.Add(New TranslateTransform(0, pagecanvas.Height))
                pagecanvas.RenderTransform = CanvasT

                Dim pagecontent As New PageContent()
                CType(pagecontent, IAddChild).AddChild(page)
                MyReport.Pages.Add(pagecontent)
                ' PageNo is advanced once for each page added.
                PageNo = PageNo + 1
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ' A report label at X (its centre when Centre is set) and Y (its middle when centred, else its top).
    Private Sub AddReportLabel(C As Canvas, Text As String, Size As Double, Font As String, X As Double, Y As Double, Centre As Boolean)
        Dim l As New Controls.Label()
        l.Foreground = Brushes.Black
        l.FontFamily = New FontFamily(Font)
        l.FontSize = Size
        l.Content = Text
        ' Measuring against infinite space gives the label's natural size. Without it, DesiredSize
        ' would be zero and centring would do nothing.
        l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        If Centre Then
            ' Centring subtracts half the measured size. For example, a 40-wide label at X = 100
            ' starts at 80.
            X -= l.DesiredSize.Width * 0.5
            Y -= l.DesiredSize.Height * 0.5
        End If
        Canvas.SetLeft(l, X)
        Canvas.SetTop(l, Y)
        C.Children.Add(l)
    End Sub

End Class
