' Builds one report page holding a surface image and a results table for the inlet on line LineNo,
' then appends that page to MyReport. The layout is drawn in landscape coordinates, in grid units
' of _gridScale measured from MarginL and MarginT. The whole canvas is then rotated -90 degrees to
' fit the 816 by 1056 portrait page. The drawing state (gridLines, sData, CurrentX, CurrentY,
' EndX, EndY) and the per-line arrays indexed by LineNo are declared outside this method, so the
' arrays, SurfaceImage and the margins must already hold values when it runs. Each successful call
' adds one page and increments PageNo, while a failure shows a message box and adds nothing.
Imports C1.WPF
Imports C1.C1Excel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Controls.Grid
Imports System.Windows.Documents
Imports System.Windows.Printing
Imports System.Windows.Annotations.Storage
Imports System.Windows.Xps
Imports System.IO
Imports System.IO.Packaging
Imports System
Imports System.Globalization

Partial Public Class CompositeReportWindow
    Inherits Window

    ''' <summary>
    ''' Counts the pages this method has appended to MyReport. It is incremented only after
    ''' Pages.Add succeeds, so a build that throws leaves it unchanged.
    ''' </summary>
    Dim PageNo As Integer

    ''' <summary>
    ''' Has no return value: its only effect is that MyReport gains a page whose contents depend on
    ''' LineNo, Inltype and the result arrays for that line.
    ''' </summary>
    Public Sub BuildSurface()
        Try
            ' 816 by 1056 device-independent units is 8.5 by 11 inches at 96 units per inch, a
            ' portrait letter page. The paginator, the FixedPage and the canvas all take this
            ' size.
            Dim pageSize = New Size(816, 1056)
            MyReport.DocumentPaginator.PageSize = pageSize

            Dim page As FixedPage = New FixedPage()
            page.Width = pageSize.Width
            page.Height = pageSize.Height

            ' create canvas object as a container to hold text lines
            Dim pageCanvas As Canvas = New Canvas()
            ' The canvas matches the page exactly, so the translate at the end, which uses
            ' pageCanvas.Height, moves the rotated content flush with the page edge.
            pageCanvas.Width = MyReport.DocumentPaginator.PageSize.Width
            pageCanvas.Height = MyReport.DocumentPaginator.PageSize.Height
            page.Children.Add(pageCanvas)

            'create text labels and attach to canvas
            Dim title As Label = New Label
            title.Foreground = Brushes.Black
            title.FontFamily = New FontFamily("Arial")
            title.FontSize = 24
            title.Content = "Surface View"
            ' The title's left edge sits a quarter grid unit left of the border at MarginL. This
            ' mirrors the quarter unit that the right-aligned labels overhang on the right.
            Canvas.SetTop(title, MarginT)
            Canvas.SetLeft(title, MarginL - 0.25 * _gridScale)
            pageCanvas.Children.Add(title)

            Dim txt As Label = New Label()
            txt.FontSize = 10
            txt.Content = "Project Name: " & ProjTitle
            ' Measure with unbounded space must run before DesiredSize is read. Without it,
            ' DesiredSize stays zero and the right-alignment below would push the label's left
            ' edge past the border's right edge.
            txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim textSize As Size = txt.DesiredSize
            Canvas.SetTop(txt, MarginT)
            ' Right-aligns the label: left = right border (MarginL + 40 units) minus the measured
            ' width, plus a quarter unit outward. With _gridScale 20, MarginL 40 and a 150-wide
            ' label, left = 40 + 800 - 150 + 5 = 695.
            Canvas.SetLeft(txt, MarginL + (40) * _gridScale - textSize.Width + 0.25 * _gridScale)
            pageCanvas.Children.Add(txt)

            txt = New Label
            txt.FontSize = 10
            txt.Content = ProdName & AppVersion
            txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = txt.DesiredSize
            ' Centred vertically on MarginT + 1.7 units by subtracting half the measured height.
            ' The date label is centred a little higher, at 1.5 units.
            Canvas.SetTop(txt, MarginT + 1.7 * _gridScale - 0.5 * textSize.Height)
            Canvas.SetLeft(txt, MarginL - 0.25 * _gridScale)
            pageCanvas.Children.Add(txt)

            txt = New Label
            txt.FontSize = 10
            txt.Content = DateString
            txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = txt.DesiredSize
            Canvas.SetTop(txt, MarginT + 1.5 * _gridScale - 0.5 * textSize.Height)
            Canvas.SetLeft(txt, MarginL + (40) * _gridScale - textSize.Width + 0.25 * _gridScale)
            pageCanvas.Children.Add(txt)

            ' The outer border is a closed rectangle 40 units wide that starts 2.25 units below
            ' MarginT and is 27.75 units tall. Its bottom therefore lies at 30 units, just above
            ' the project-file note at 30.5.
            gridLines = New System.Windows.Shapes.Path()
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            CurrentX = MarginL
            CurrentY = MarginT + 2.25 * _gridScale
            EndX = CurrentX + 40 * _gridScale
            EndY = CurrentY + 27.75 * _gridScale
            ' Coordinates use InvariantCulture so the decimal mark is always a period. A culture
            ' that writes decimals with a comma would clash with the comma separating x from y,
            ' and Geometry.Parse would misread the path.
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            ' The H, V, H, V sequence traces right, down, left and back up, ending at the start
            ' point to close the rectangle.
            sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

            gridLines.Data = System.Windows.Media.Geometry.Parse(sData)

            Dim DrawImage As Image
            'Create surface image
            DrawImage = New Image()
            ' The width is taken from the page height and the height from the page width because
            ' the content is laid out landscape and rotated later. With both margins at 48, the
            ' image is 1056 - 96 = 960 wide and 816 - 96 = 720 tall.
            DrawImage.Width = page.Height - 2 * MarginT
            DrawImage.Height = page.Width - 2 * MarginL
            DrawImage.Source = SurfaceImage.Source
            ' Offset by a fixed 54 units below MarginT; this offset does not scale with
            ' _gridScale.
            Canvas.SetTop(DrawImage, MarginT + 54)
            Canvas.SetLeft(DrawImage, MarginL)
            pageCanvas.Children.Add(DrawImage)

            ' The border is added after the image so it paints on top of it, because Canvas
            ' children draw in insertion order.
            pageCanvas.Children.Add(gridLines)

            ' Only inlet types 1 to 7 get the results table. Type 0, type 8 and any unmatched
            ' value leave the page with just the heading, image and border.
            Select Case Inltype(LineNo)
                Case 0

                Case 1, 2, 3, 4, 5, 6, 7 'standard inlet types
                    ' Shading is drawn first, as lines one grid unit thick, so the black rules
                    ' added afterwards stay visible on top. The stroke centred at 25.5 fills the
                    ' header row (25 to 26) across units 1 to 39. The stroke at 26.5 fills the
                    ' caption row (26 to 27) across units 3 to 39, leaving the Line column
                    ' unshaded.
                    gridLines = New System.Windows.Shapes.Path()
                    sData = ""
                    'light gray fill
                    gridLines.Stroke = New SolidColorBrush(System.Windows.Media.Color.FromRgb(235, 235, 235))
                    gridLines.StrokeThickness = _gridScale
                    CurrentX = MarginL + 1 * _gridScale
                    CurrentY = MarginT + 25.5 * _gridScale
                    EndX = CurrentX + (38) * _gridScale
                    EndY = CurrentY
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    CurrentX = MarginL + 3 * _gridScale
                    CurrentY = MarginT + 26.5 * _gridScale
                    EndX = CurrentX + (36) * _gridScale
                    EndY = CurrentY
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
                    pageCanvas.Children.Add(gridLines)

                    ' Black table frame running from 25 to 29 vertically and from 1 to 39
                    ' horizontally, with a full-width rule at 26 under the header row.
                    gridLines = New System.Windows.Shapes.Path()
                    gridLines.Stroke = Brushes.Black
                    gridLines.StrokeThickness = 1
                    sData = ""
                    CurrentX = MarginL + 1 * _gridScale
                    CurrentY = MarginT + 25 * _gridScale
                    EndX = CurrentX + (38) * _gridScale
                    EndY = CurrentY + (4) * _gridScale
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    CurrentX = MarginL + 1 * _gridScale
                    CurrentY = MarginT + 26 * _gridScale
                    EndX = CurrentX + (38) * _gridScale
                    EndY = CurrentY
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    ' The rules at 27 and 28 start at unit 3, so the Line column (1 to 3) stays
                    ' one merged cell from 26 to 29 for the large line number.
                    For CursorX = 27 To 28
                        CurrentX = MarginL + 3 * _gridScale
                        CurrentY = MarginT + CursorX * _gridScale
                        EndX = CurrentX + 36 * _gridScale
                        EndY = CurrentY
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    Next
                    For CursorX = 3 To 27 Step 12
                        CurrentX = MarginL + CursorX * _gridScale
                        CurrentY = MarginT + 25 * _gridScale
                        EndX = CurrentX
                        EndY = CurrentY + (4) * _gridScale
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    Next
                    CurrentX = MarginL + 21 * _gridScale
                    CurrentY = MarginT + 25 * _gridScale
                    EndX = CurrentX
                    EndY = CurrentY + (4) * _gridScale
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    ' Sub-column dividers every 3 units from 3 to 33 run below the header row.
                    ' Skipping 30 makes the Id cell span 27 to 33, and the Type cell spans 33 to
                    ' 39.
                    For CursorX = 3 To 33 Step 3
                        If CursorX <> 30 Then
                            CurrentX = MarginL + CursorX * _gridScale
                            CurrentY = MarginT + 26 * _gridScale
                            EndX = CurrentX
                            EndY = CurrentY + (3) * _gridScale
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        End If
                    Next
                    gridLines.Data = System.Windows.Media.Geometry.Parse(sData)
                    pageCanvas.Children.Add(gridLines)

                    'write row titles
                    txt = New Label
                    txt.FontFamily = New FontFamily("Arial Bold")
                    txt.FontSize = 12
                    txt.Content = "Line"
                    txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    textSize = txt.DesiredSize
                    Canvas.SetTop(txt, MarginT + 25.5 * _gridScale - 0.5 * textSize.Height)
                    Canvas.SetLeft(txt, MarginL + 1.25 * _gridScale)
                    pageCanvas.Children.Add(txt)

                    ' Each group header is centred by subtracting half its measured width from the
                    ' group's midpoint. The Q header uses 9, the middle of the 3–15 group that
                    ' holds the four flow columns.
                    txt = New Label
                    txt.FontFamily = New FontFamily("Arial Bold")
                    txt.FontSize = 12
                    txt.Content = "Q (" & UnitQ & ")"
                    txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    textSize = txt.DesiredSize
                    Canvas.SetTop(txt, MarginT + 25.5 * _gridScale - 0.5 * textSize.Height)
                    Canvas.SetLeft(txt, MarginL + 9 * _gridScale - 0.5 * textSize.Width)
                    pageCanvas.Children.Add(txt)

                    txt = New Label
                    txt.FontFamily = New FontFamily("Arial Bold")
                    txt.FontSize = 12
                    txt.Content = "Spread (" & UnitFeet & ")"
                    txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    textSize = txt.DesiredSize
                    Canvas.SetTop(txt, MarginT + 25.5 * _gridScale - 0.5 * textSize.Height)
                    Canvas.SetLeft(txt, MarginL + 18 * _gridScale - 0.5 * textSize.Width)
                    pageCanvas.Children.Add(txt)

                    txt = New Label
                    txt.FontFamily = New FontFamily("Arial Bold")
                    txt.FontSize = 12
                    txt.Content = "Depth (" & UnitFeet & ")"
                    txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    textSize = txt.DesiredSize
                    Canvas.SetTop(txt, MarginT + 25.5 * _gridScale - 0.5 * textSize.Height)
                    Canvas.SetLeft(txt, MarginL + 24 * _gridScale - 0.5 * textSize.Width)
                    pageCanvas.Children.Add(txt)

                    txt = New Label
                    txt.FontFamily = New FontFamily("Arial Bold")
                    txt.FontSize = 12
                    txt.Content = "Inlet"
                    txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    textSize = txt.DesiredSize
                    Canvas.SetTop(txt, MarginT + 25.5 * _gridScale - 0.5 * textSize.Height)
                    Canvas.SetLeft(txt, MarginL + 33 * _gridScale - 0.5 * textSize.Width)
                    pageCanvas.Children.Add(txt)

                    ' RowVal(0 to 11) is filled twice: first with caption text, then with the data
                    ' row. Slot 0 holds the line number, slots 1–10 the cells and slot 11 the
                    ' efficiency text.
                    Dim RowVal(11) As String
                    RowVal(1) = "Catchment"
                    RowVal(2) = "+ Carryover"
                    RowVal(3) = "- Captured"
                    ' VB's And evaluates both operands. A weir counts only when it is flagged and
                    ' its length is positive; then the gutter columns are labelled as weir flow
                    ' and the inlet columns are dashed out.
                    If WeirOvertop(LineNo) = 1 And WeirLen(LineNo) > 0 Then
                        RowVal(4) = "= Weir Flow"
                        RowVal(5) = "Weir Flow"
                        RowVal(6) = "---"
                        RowVal(7) = "Weir Flow"
                        RowVal(8) = "---"
                    Else
                        RowVal(4) = "= Bypass"
                        RowVal(5) = "Gutter"
                        RowVal(6) = "Inlet"
                        RowVal(7) = "Gutter"
                        RowVal(8) = "Inlet"
                    End If
                    RowVal(9) = "Id"
                    RowVal(10) = "Type"
                    ' Columns 1 to 8 are centred at (CursorX*3 + 1.5) units, the middle of each
                    ' 3-unit cell: column 1 at 4.5 (cell 3–6) and column 8 at 25.5 (cell 24–27).
                    ' Id is placed at 30 and Type at 36, the centres of the two wider Inlet cells.
                    For CursorX = 1 To 10
                        txt = New Label
                        txt.FontFamily = New FontFamily("Arial")
                        txt.FontSize = 12
                        txt.Content = RowVal(CursorX)
                        txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        textSize = txt.DesiredSize
                        Canvas.SetTop(txt, MarginT + 26.5 * _gridScale - 0.5 * textSize.Height)
                        If CursorX <= 8 Then
                            Canvas.SetLeft(txt, MarginL + (CursorX * 3 + 1.5) * _gridScale - 0.5 * textSize.Width)
                        ElseIf CursorX = 9 Then
                            Canvas.SetLeft(txt, MarginL + (30) * _gridScale - 0.5 * textSize.Width)
                        Else
                            Canvas.SetLeft(txt, MarginL + (36) * _gridScale - 0.5 * textSize.Width)
                        End If
                        pageCanvas.Children.Add(txt)
                    Next

                    ' Cleared before the data pass so the efficiency row stays blank unless the
                    ' on-grade branch below sets it.
                    RowVal(11) = ""
                    ' Numbers appear only when results are current and a line is selected.
                    ' Otherwise columns 1 to 8 show dashes.
                    If ResultsAreCurrent And LineNo > 0 Then
                        RowVal(0) = Format(LineNo, "##0")
                        RowVal(1) = Format(QIn(LineNo), UnitFormat)
                        RowVal(2) = Format(QCo(LineNo), UnitFormat)
                        RowVal(3) = Format(Qc(LineNo), UnitFormat)
                        RowVal(4) = Format(Qby(LineNo), UnitFormat)
                        ' Combination inlets (6) show n/a in all four spread and depth cells. Curb
                        ' inlets (7) show values only with a weir. The Case Else here covers types
                        ' 1 to 5, which fill all four cells.
                        Select Case Inltype(LineNo)
                            Case 6 'Combination
                                'values are not applicable
                                RowVal(5) = "n/a"
                                RowVal(6) = "n/a"
                                RowVal(7) = "n/a"
                                RowVal(8) = "n/a"

                            Case 7 'Curb
                                'for curb, need to ascertain if weir
                                If WeirOvertop(LineNo) = 1 And WeirLen(LineNo) > 0 Then
                                    ' For a curb with a weir, gutter spread and depth go into the
                                    ' two "Weir Flow" columns, matching the captions chosen
                                    ' earlier.
                                    RowVal(5) = Format(GutterSpread(LineNo), UnitFormat)
                                    RowVal(6) = "---"
                                    RowVal(7) = Format(GutterDepth(LineNo), UnitFormat)
                                    RowVal(8) = "---"
                                Else
                                    RowVal(5) = "n/a"
                                    RowVal(6) = "n/a"
                                    RowVal(7) = "n/a"
                                    RowVal(8) = "n/a"
                                End If

                            Case Else 'standard inlets, just fill the table elements
                                RowVal(5) = Format(GutterSpread(LineNo), UnitFormat)
                                RowVal(6) = Format(InletSpread(LineNo), UnitFormat)
                                RowVal(7) = Format(GutterDepth(LineNo), UnitFormat)
                                RowVal(8) = Format(InletDepth(LineNo), UnitFormat)
                        End Select
                    Else
                        If LineNo > 0 Then
                            RowVal(0) = Format(LineNo, "##0")
                        Else
                            ' A LineNo of 0 prints "None" in the line cell.
                            RowVal(0) = "None"
                        End If
                        For ConnectingScanIndex = 1 To 8
                            RowVal(ConnectingScanIndex) = "----"
                        Next
                    End If

                    ' Id and type are filled whether or not the results are current.
                    RowVal(9) = InLid(LineNo)
                    ' Types 4 and 6 get the bare inlet name. Types 1, 2, 3 and 5 add "on Grade" or
                    ' "in Sag" according to InlSag. Any other InlSag value leaves slot 10 holding
                    ' the "Type" caption from the caption pass.
                    Select Case Inltype(LineNo)
                        Case 0, 4, 6, 8 'exceptions, do not use sag computations
                            RowVal(10) = GetInletName(Inltype(LineNo))
                        Case 1, 2, 3, 5 'standard intlets, first deal with grade versus sag
                            Select Case InlSag(LineNo)
                                Case 0 'on grade
                                    RowVal(10) = GetInletName(Inltype(LineNo)) & " on Grade"
                                    ' Efficiency is captured flow divided by catchment plus
                                    ' carryover, as a whole percent. For example, QIn 4, QCo 1 and
                                    ' Qc 3 give 3/5*100 = 60, shown as "60% Efficiency". The
                                    ' non-zero test keeps the division from being reached when the
                                    ' total is zero.
                                    If (QIn(LineNo) + QCo(LineNo) <> 0) And ResultsAreCurrent And LineNo > 0 Then
                                        RowVal(11) = Format((Qc(LineNo) / (QIn(LineNo) + QCo(LineNo))) * 100, "0") & "% Efficiency"
                                    Else
                                        RowVal(11) = ""
                                    End If
                                Case 1 'in sag
                                    RowVal(10) = GetInletName(Inltype(LineNo)) & " in Sag"
                            End Select
                        Case 7 'curb 
                            If WeirOvertop(LineNo) = 1 And WeirLen(LineNo) > 0 Then
                                ' A curb inlet gets the " w/ Weir" suffix under the same
                                ' flag-and-length test used for the captions.
                                RowVal(10) = GetInletName(Inltype(LineNo)) & " w/ Weir"
                            Else
                                RowVal(10) = GetInletName(Inltype(LineNo))
                            End If
                    End Select
                    ' The line number is set in larger bold type, centred at unit 2 in the merged
                    ' Line cell and on the data row centre of 27.5.
                    txt = New Label
                    txt.FontFamily = New FontFamily("Arial Bold")
                    txt.FontSize = 16
                    txt.Content = RowVal(0)
                    txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    textSize = txt.DesiredSize
                    Canvas.SetTop(txt, MarginT + 27.5 * _gridScale - 0.5 * textSize.Height)
                    Canvas.SetLeft(txt, MarginL + 2 * _gridScale - 0.5 * textSize.Width)
                    pageCanvas.Children.Add(txt)

                    ' Uses the same column positions as the caption pass, one row lower, so each
                    ' value sits under its caption.
                    For CursorX = 1 To 10
                        txt = New Label
                        txt.FontFamily = New FontFamily("Arial")
                        txt.FontSize = 12
                        txt.Content = RowVal(CursorX)
                        txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        textSize = txt.DesiredSize
                        Canvas.SetTop(txt, MarginT + 27.5 * _gridScale - 0.5 * textSize.Height)
                        If CursorX <= 8 Then
                            Canvas.SetLeft(txt, MarginL + (CursorX * 3 + 1.5) * _gridScale - 0.5 * textSize.Width)
                        ElseIf CursorX = 9 Then
                            Canvas.SetLeft(txt, MarginL + (30) * _gridScale - 0.5 * textSize.Width)
                        Else
                            Canvas.SetLeft(txt, MarginL + (36) * _gridScale - 0.5 * textSize.Width)
                        End If
                        pageCanvas.Children.Add(txt)
                    Next

                    'now add efficiency
                    txt = New Label
                    txt.FontFamily = New FontFamily("Arial")
                    txt.FontSize = 12
                    txt.Content = RowVal(11)
                    txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    textSize = txt.DesiredSize
                    ' Efficiency sits on the last row (28.5), centred under the Type column at 36.
                    Canvas.SetTop(txt, MarginT + 28.5 * _gridScale - 0.5 * textSize.Height)
                    Canvas.SetLeft(txt, MarginL + 36 * _gridScale - 0.5 * textSize.Width)
                    pageCanvas.Children.Add(txt)

                    ' "Sweeper" appears only for type 3 when GtL and InL are both non-zero and GtL
                    ' is shorter than InL. It is placed at the Id column position on the last row.
                    If Inltype(LineNo) = 3 And GtL(LineNo) < InL(LineNo) And GtL(LineNo) <> 0 And InL(LineNo) <> 0 Then
                        'display sweeper if used
                        txt = New Label
                        txt.FontFamily = New FontFamily("Arial")
                        txt.FontSize = 12
                        txt.Content = "Sweeper"
                        txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        textSize = txt.DesiredSize
                        Canvas.SetTop(txt, MarginT + 28.5 * _gridScale - 0.5 * textSize.Height)
                        Canvas.SetLeft(txt, MarginL + 30 * _gridScale - 0.5 * textSize.Width)
                        pageCanvas.Children.Add(txt)
                    End If

                Case 8 'sump

            End Select

            ' The project-file note is right-aligned like the project name, at 30.5 units, just
            ' below the border's bottom edge at 30. It is skipped when no file name is set.
            If SwsFilename <> "" Then
                txt = New Label
                txt.FontFamily = New FontFamily("Arial Italic")
                txt.FontSize = 8
                txt.Content = "Project File: " & SwsFilename
                txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                textSize = txt.DesiredSize
                Canvas.SetTop(txt, MarginT + 30.5 * _gridScale - 0.5 * textSize.Height)
                Canvas.SetLeft(txt, MarginL + (40) * _gridScale - textSize.Width + 0.25 * _gridScale)
                pageCanvas.Children.Add(txt)
            End If

            'rotate canvas
            Dim group As TransformGroup = New TransformGroup()
            Dim ret As RotateTransform = New RotateTransform()
            ret.Angle = -90
            group.Children.Add(ret)
            Dim st As TranslateTransform = New TranslateTransform()
            st.X = 0
            st.Y = pageCanvas.Height
            group.Children.Add(st)
            pageCanvas.RenderTransform = group

            ' MyReport's Pages collection takes PageContent, so the FixedPage is attached as its
            ' child through IAddChild.
            Dim content As PageContent = New PageContent()
            CType(content, System.Windows.Markup.IAddChild).AddChild(page)
            MyReport.Pages.Add(content)
            ' Incremented only after the page is in MyReport, so PageNo matches the number of
            ' pages this method has added.
            PageNo += 1

        Catch ex As Exception
            ' Any exception, such as an index outside an array's bounds, shows its message and
            ' skips Pages.Add, so no partial page is appended. The paginator page size set at the
            ' start stays as set.
            MsgBox(ex.Message)
        Finally

        End Try

    End Sub

End Class
