' Lays out the report's table of contents as fixed pages, appends previously saved report pages to
' the same document, and stamps a trial watermark onto a page canvas. BuildTableofContents reads
' the Contents array, where index 1 of the first dimension holds the entry text, index 2 the
' right-hand text and index 3 a level code. It splits the entries into pages of 36 and adds each
' page to MyReport.Pages as soon as it is finished. AssemblePages appends savedpagecontent
' afterwards, so page order in the document follows the order in which these two methods are
' called. All positions derive from MarginT, MarginL, MarginR and _gridScale, with each table row
' one grid unit tall.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Documents
Imports System.Windows.Shapes
Imports System.Windows.Annotations
Imports System.Security.Permissions
Imports C1.WPF
Imports C1.WPF.C1Chart
Imports System.Windows.Controls

Partial Public Class PondReportWindow
    Inherits Window


    ''' <summary>
    ''' Builds one FixedPage per block of entries. LastLine to MinLine is the inclusive, 1-based
    ''' range of Contents columns drawn on the current page.
    ''' </summary>
    Public Sub BuildTableofContents()
        Dim fp As FixedPage
        Dim pageCanvas As Canvas
        Dim tb As Label, tb2 As Label
        Dim sz As Size
        Dim ypos As Integer, MinLine As Integer, MaxLine As Integer
        Dim spacer As Single
        Dim MaxPageSpaces As Integer
        Dim LastLine As Integer
        Dim count As Integer
        Dim mulx As Integer
        ' lf is both the number of rows per page and the stride used to move MinLine forward after
        ' each page.
        Dim lf = 36 ' 36 lines per page to be printed
        Dim DataWidth As Double, ContentsWidth As Double, ContLeftPos As Double

        Try
            ' Columns are read from 1 to AllLines, so column 0 is never drawn. If AllLines is 0,
            ' the page count below is 0 and no page is built.
            Dim AllLines As Integer = UBound(Contents, 2)

            spacer = 4
            ypos = 0
            MaxLine = 0
            LastLine = 1
            MinLine = lf
            If MinLine > AllLines Then MinLine = AllLines
            ' Rounds the page count up. With 80 entries, Fix gives 2, and since 72 is less than 80
            ' the count becomes 3.
            MaxPageSpaces = Fix(AllLines / lf)
            If MaxPageSpaces * lf < AllLines Then
                MaxPageSpaces = MaxPageSpaces + 1
            End If
            count = MaxPageSpaces - 1
            For ypos = 0 To count
                'Create a new page
                Dim size1 = New Size(816, 1056)

                ' 816 by 1056 device-independent units at 96 per inch is an 8.5 by 11 inch page.
                MyReport.DocumentPaginator.PageSize = size1

                'This initializes the page object
                fp = New FixedPage()

                fp.Width = size1.Width
                fp.Height = size1.Height

                'This sets that all your future objects are dependant on the page.
                pageCanvas = New Canvas()
                ' The canvas takes its size from the paginator, so it covers the whole fixed page.
                pageCanvas.Width = MyReport.DocumentPaginator.PageSize.Width
                pageCanvas.Height = MyReport.DocumentPaginator.PageSize.Height
                fp.Children.Add(pageCanvas)

                'Create the necessary element. This should be a label
                tb = New Label()

                'Font setup
                tb.Foreground = Brushes.Black
                tb.FontFamily = New FontFamily("Arial")
                tb.FontSize = 24

                tb.Content = "Table of Contents"
                ' LastLine exceeds 1 only after the first page, so later pages get this heading
                ' and skip the header block below.
                If LastLine > 1 Then
                    tb.Content = "Contents continued..."
                End If

                'Fix to how many pixels you want down and how many pixels across you want.
                Canvas.SetTop(tb, MarginT)
                Canvas.SetLeft(tb, MarginL - 0.25 * _gridScale)

                pageCanvas.Children.Add(tb)

                'Add header information to page
                If LastLine = 1 Then
                    ' The header appears only on the first page. Right-hand labels are measured
                    ' first so their width can be subtracted from the right margin, which
                    ' right-aligns them.
                    If ProjTitle <> "" Then
                        tb = New Label()
                        tb.FontSize = 10
                        tb.Content = "Project Name: " & ProjTitle
                        tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz = tb.DesiredSize
                        Canvas.SetTop(tb, MarginT)
                        Canvas.SetLeft(tb, pageCanvas.Width - MarginR - sz.Width + 0.25 * _gridScale)
                        pageCanvas.Children.Add(tb)
                    End If
                    tb = New Label()
                    tb.FontSize = 10
                    tb.Content = "VeldaTix " & AppVersion
                    tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = tb.DesiredSize
                    ' Subtracting half the measured height centres the label vertically on MarginT
                    ' plus 2 grid units, the same row used by the date.
                    Canvas.SetTop(tb, MarginT + 2 * _gridScale - sz.Height * 0.5)
                    Canvas.SetLeft(tb, MarginL - 0.25 * _gridScale)
                    pageCanvas.Children.Add(tb)
                    If HysFilename <> "" Then
                        tb = New Label()
                        tb.FontSize = 10
                        tb.Content = "File: " & HysFilename
                        tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz = tb.DesiredSize
                        Canvas.SetTop(tb, MarginT + 1 * _gridScale - sz.Height * 0.5)
                        Canvas.SetLeft(tb, pageCanvas.Width - MarginR - sz.Width + 0.25 * _gridScale)
                        pageCanvas.Children.Add(tb)
                    End If
                    tb = New Label()
                    tb.FontSize = 10
                    ' DateString is the current system date as text.
                    tb.Content = DateString
                    tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = tb.DesiredSize
                    Canvas.SetTop(tb, MarginT + 2 * _gridScale - sz.Height * 0.5)
                    Canvas.SetLeft(tb, pageCanvas.Width - MarginR - sz.Width + 0.25 * _gridScale)
                    pageCanvas.Children.Add(tb)
                End If

                ' Draws a rule 1.5 grid units below MarginT and 30 grid units long. Coordinates
                ' use the invariant culture so that Geometry.Parse always receives dot decimals,
                ' whatever the user's locale. gridLines, sData and X1 through Y2 are overwritten
                ' on every page.
                gridLines = New Path()
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                X1 = MarginL
                Y1 = MarginT + 1.5 * _gridScale
                X2 = X1 + 30 * _gridScale
                Y2 = Y1
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
                pageCanvas.Children.Add(gridLines)

                ' Each pass draws one entry at MarginT plus spacer grid units. Spacer starts at 4
                ' and steps by 1, so 36 rows span units 4 to 39.
                For X = LastLine To MinLine

                    tb = New Label()
                    tb.Content = Contents(1, X)

                    tb2 = New Label()
                    tb2.Content = Contents(2, X)

                    ' The level code picks the font and the indent mulx, in grid units: 1 and 1.5
                    ' use indent 0, 2 and 0.5 use 2, 3 uses 4, and 4 uses 6. Any other code leaves
                    ' default fonts and keeps mulx from the previous row.
                    Select Case Contents(3, X)
                        Case "1"
                            'Font setup
                            tb.Foreground = Brushes.Black
                            tb.FontFamily = New FontFamily("Arial Bold")
                            tb.FontSize = 14
                            mulx = 0
                        Case "1.5"
                            'Font setup
                            tb.Foreground = Brushes.Black
                            tb.FontFamily = New FontFamily("Arial Bold")
                            tb.FontSize = 14
                            tb2.Foreground = Brushes.Black
                            tb2.FontFamily = New FontFamily("Arial Bold")
                            tb2.FontSize = 14
                            mulx = 0
                        Case "2"
                            'Font setup
                            tb.Foreground = Brushes.Black
                            tb.FontFamily = New FontFamily("Arial Bold")
                            tb.FontSize = 12
                            tb2.Foreground = Brushes.Black
                            tb2.FontFamily = New FontFamily("Arial Bold")
                            tb2.FontSize = 12
                            mulx = 2
                        Case "0.5"
                            'Font setup
                            tb.Foreground = Brushes.Black
                            tb.FontFamily = New FontFamily("Arial Bold")
                            tb.FontSize = 12
                            mulx = 2
                        Case "3"
                            'Font setup
                            tb.Foreground = Brushes.Black
                            tb.FontFamily = New FontFamily("Arial")
                            tb.FontSize = 12
                            tb2.Foreground = Brushes.Black
                            tb2.FontFamily = New FontFamily("Arial")
                            tb2.FontSize = 12
                            mulx = 4
                        Case "4"
                            'Font setup
                            tb.Foreground = Brushes.Black
                            tb.FontFamily = New FontFamily("Arial")
                            tb.FontSize = 12
                            tb2.Foreground = Brushes.Black
                            tb2.FontFamily = New FontFamily("Arial")
                            tb2.FontSize = 12
                            mulx = 6
                    End Select

                    'Measure the text before displaying
                    tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

                    sz = tb.DesiredSize
                    ' Subtracting half the height centres the text on its row line.
                    Canvas.SetTop(tb, MarginT + spacer * _gridScale - sz.Height * 0.5)
                    Canvas.SetLeft(tb, MarginL + mulx * _gridScale)
                    ' DataWidth is the x of the left text's right edge, where the dot leader gap
                    ' begins.
                    DataWidth = MarginL + mulx * _gridScale + sz.Width
                    pageCanvas.Children.Add(tb)

                    ' Val reads the numeric value, so only codes 1.5, 2, 3 and 4 show the
                    ' right-hand text; 1 and 0.5 do not.
                    If Val(Contents(3, X)) > 1 Then
                        tb2.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz = tb2.DesiredSize
                        Canvas.SetTop(tb2, MarginT + spacer * _gridScale - sz.Height * 0.5)
                        Canvas.SetLeft(tb2, pageCanvas.Width - MarginR - sz.Width)
                        ' ContentsWidth holds the x of the right text's left edge, and ContLeftPos
                        ' holds its top y, which the dots reuse.
                        ContentsWidth = pageCanvas.Width - MarginR - sz.Width
                        ContLeftPos = MarginT + spacer * _gridScale - sz.Height * 0.5
                        pageCanvas.Children.Add(tb2)

                        ' Dots are drawn only when there is a positive gap between the two texts.
                        If Val(Contents(3, X)) > 1 And ContentsWidth > DataWidth Then

                            Dim mylin As Integer
                            Dim newstr As String = ""

                            tb = New Label()
                            tb.Foreground = Brushes.Black
                            tb.FontFamily = New FontFamily("Arial")
                            tb.FontSize = 14
                            ' Measuring 30 dots gives the width of one dot, which CInt rounds to a
                            ' whole unit. For example, if 30 dots measure 120, each dot is 4, and
                            ' a gap of 300 then yields 75 dots.
                            tb.Content = ".............................."
                            tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz = tb.DesiredSize
                            mylin = CInt(sz.Width / 30)
                            mylin = CInt((ContentsWidth - DataWidth) / mylin)

                            For Y = 1 To mylin
                                newstr = newstr & "."
                            Next
                            tb = New Label()
                            tb.Foreground = Brushes.Black
                            tb.FontFamily = New FontFamily("Arial")
                            tb.FontSize = 14
                            tb.Content = newstr
                            tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz = tb.DesiredSize
                            Canvas.SetTop(tb, ContLeftPos)
                            ' The dots are right-aligned against the right-hand text, so any
                            ' shortfall from rounding shows at the left end.
                            Canvas.SetLeft(tb, ContentsWidth - sz.Width)
                            pageCanvas.Children.Add(tb)

                        End If

                    End If

                    spacer = spacer + 1

                Next

                Dim newpc As New PageContent()

                ' AddChild places the fixed page inside the PageContent, which is the form the
                ' report's Pages collection accepts.
                CType(newpc, System.Windows.Markup.IAddChild).AddChild(fp)

                MyReport.Pages.Add(newpc)

                ' After 36 rows, spacer resets. The range then advances: with 80 entries the pages
                ' cover 1 to 36, then 37 to 72, then 73 to 80, because MinLine becomes 108 and is
                ' clamped to AllLines.
                spacer = 4
                LastLine = MinLine + 1
                MinLine = lf * (ypos + 1) + lf
                If MinLine > AllLines Then MinLine = AllLines

            Next

        Catch ex As Exception
            ' Any error is shown to the user. Pages added before the failure stay in the report.
            MsgBox(ex.Message)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Appends savedpagecontent(1) through savedpagecontent(pagecounter) in order, so index 0 is
    ''' not used. If pagecounter is 0, nothing is added, and an error stops the loop with the
    ''' earlier pages kept.
    ''' </summary>
    Public Sub AssemblePages()
        Dim pagecount As Integer
        Try
            pagecount = pagecounter
            For X = 1 To pagecount
                MyReport.Pages.Add(savedpagecontent(X))
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Adds the watermark to the supplied canvas only when the IsReg setting is False; otherwise
    ''' the canvas is left unchanged.
    ''' </summary>
    Public Sub AddWatermark(canvas As Canvas)

        Dim tb As Label

        If My.Settings.IsReg = False Then
            'Create the watermark
            tb = New Label()

            'Font setup
            tb.Foreground = Brushes.Gray
            tb.Opacity = 0.6
            tb.FontFamily = New FontFamily("Arial Bold")
            tb.FontSize = 132
            tb.Content = "TRIAL VERSION"
            'Measure the text before displaying
            tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            ' A negative angle rotates counterclockwise in WPF. Around the label's default
            ' top-left origin, the text therefore rises to the right from its anchor at MarginT
            ' plus 36 grid units. A render transform does not change layout, so the label's
            ' placement is unaffected.
            tb.RenderTransform = New RotateTransform(-52)
            'Fix to how many pixels you want down and how many pixels across you want.
            Canvas.SetTop(tb, MarginT + 36 * _gridScale)
            Canvas.SetLeft(tb, MarginL - 1 * _gridScale)

            canvas.Children.Add(tb)
        End If

    End Sub

End Class
