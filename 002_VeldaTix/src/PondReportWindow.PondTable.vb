' Builds one portrait page that tabulates, for pond PNo, each sampled stage with its elevation,
' storage and every outflow component, and adds that page to the report's saved page list.
' Everything is drawn on a Canvas inside a FixedPage: Labels carry the text, and Path geometries
' built from mini-language strings in sData carry the rules and shading. Positions are in units of
' _gridScale from MarginL and MarginT; the table is 30 units wide, and its fifteen 2-unit columns
' are centred at odd units 1 to 29. Shared fields (gridLines, sData, X1..Y2, PageCounter, PageNo,
' savedpagecontent) are overwritten or advanced here. When RoutOpt for PHNo is 3 and MyOrigin is
' empty, discharge is recomputed before any drawing so the table reads fresh values.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Controls

Partial Public Class PondReportWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Draws every element in z-order, with shading first and rules and text after, because later
    ''' Canvas children paint over earlier ones. The page is stored only if no exception occurs
    ''' before the end of the Try block.
    ''' </summary>
    Sub BuildPondTable(PNo As Integer)

        ' An empty TWCalcs also acts as a flag: when it is not empty, the Total header gets an
        ' asterisk and this text is placed in front of the footnote.
        Dim TWCalcs As String = ""

        If (RoutOpt(PHNo) = 3) And (MyOrigin = "") Then
            ' This runs before any label is built, so every discharge array read below already
            ' holds the results of this call.
            PondCalcs.ComputeDischarge(PNo, 0)
            TWCalcs = "* No Tailwater. See Stage-Discharge plot for Tw effects.  "
        End If

        ' WPF uses 96 units per inch, so letter portrait becomes 816 x 1056. The value is typed
        ' Object, so .Width and .Height on it are late-bound.
        Dim PageSize As Object = New System.Windows.Size(8.5 * 96, 11 * 96) 'Portrait Page
        Dim Message As String = ""
        ' Sets both the row pitch and the stripe thickness. 41 pitches of 33/41 grid units exactly
        ' fill the 33 units between the header underline at 7 and the frame bottom at 40, so 41
        ' rows (X = 0 to 40) fit inside the frame.
        Dim GridLineThickness As Single = _gridScale * 33 / 41

        Try

            MyReport.DocumentPaginator.PageSize = PageSize

            Dim MyPage As New FixedPage
            MyPage.Width = PageSize.Width
            MyPage.Height = PageSize.Height

            Dim MyCanvas As New Canvas
            ' The canvas takes its size from the paginator's page size set just above, so the
            ' right-aligned labels measure from the true page edge.
            MyCanvas.Width = MyReport.DocumentPaginator.PageSize.Width
            MyCanvas.Height = MyReport.DocumentPaginator.PageSize.Height

            Dim MyText As Label

            MyPage.Children.Add(MyCanvas)

            'Header
            '******************************************************

            MyText = New Label
            MyText.Foreground = Brushes.Black
            MyText.FontFamily = New FontFamily("Arial")
            MyText.FontSize = 24
            MyText.Content = "Pond Report"
            Canvas.SetTop(MyText, MarginT)
            ' Shifted a quarter grid unit left of the margin. The right-aligned labels below are
            ' shifted a quarter unit right by the same amount.
            Canvas.SetLeft(MyText, MarginL - 0.25 * _gridScale)
            MyCanvas.Children.Add(MyText)

            'Send project name
            If Not (ProjTitle = "") Then
                MyText = New Label
                MyText.FontSize = 10
                MyText.Content = "Project Name: " & ProjTitle
                ' Measuring with unlimited space is what fills DesiredSize. Without it the width
                ' reads 0 and the label would start at the right margin instead of ending there.
                MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim oSize As System.Windows.Size = MyText.DesiredSize
                Canvas.SetTop(MyText, MarginT)
                ' Right-aligns the label: left = canvas width minus right margin minus label
                ' width, plus the quarter-unit offset.
                Canvas.SetLeft(MyText, MyCanvas.Width - MarginR - oSize.Width + 0.25 * _gridScale)
                MyCanvas.Children.Add(MyText)
            End If

            MyText = New Label
            MyText.FontSize = 10
            MyText.Content = "VeldaTix " & AppVersion
            MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim oSize2 As System.Windows.Size = MyText.DesiredSize
            Canvas.SetTop(MyText, MarginT + 2 * _gridScale - oSize2.Height * 0.5)
            Canvas.SetLeft(MyText, MarginL - 0.25 * _gridScale)
            MyCanvas.Children.Add(MyText)

            If Not (HysFilename = "") Then
                MyText = New Label
                MyText.FontSize = 10
                MyText.Content = "File: " & HysFilename
                MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim oSize3 As System.Windows.Size = MyText.DesiredSize
                Canvas.SetTop(MyText, MarginT + 1 * _gridScale - oSize3.Height * 0.5)
                Canvas.SetLeft(MyText, MyCanvas.Width - MarginR - oSize3.Width + 0.25 * _gridScale)
                MyCanvas.Children.Add(MyText)
            End If

            MyText = New Label
            MyText.FontSize = 10
            MyText.Content = DateString
            MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim oSize4 As System.Windows.Size = MyText.DesiredSize
            Canvas.SetTop(MyText, MarginT + 2 * _gridScale - oSize4.Height * 0.5)
            Canvas.SetLeft(MyText, MyCanvas.Width - MarginR - oSize4.Width + 0.25 * _gridScale)
            MyCanvas.Children.Add(MyText)

            'Header
            gridLines = New System.Windows.Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            X1 = MarginL
            ' A rule the full 30-unit table width, placed 1.5 units down, between the two header
            ' text lines.
            Y1 = MarginT + 1.5 * _gridScale
            X2 = X1 + 30 * _gridScale
            Y2 = Y1
            ' InvariantCulture forces a period as the decimal separator. In a comma-decimal locale
            ' the number itself would contain a comma, and Geometry.Parse would read it as a
            ' coordinate separator.
            sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Media.Geometry.Parse(sData)
            MyCanvas.Children.Add(gridLines)

            MyText = New Label
            MyText.Foreground = Brushes.Black
            MyText.FontFamily = New FontFamily("Arial Bold")
            MyText.FontSize = 18
            MyText.Content = Rv(PNo)
            Canvas.SetTop(MyText, MarginT + 3 * _gridScale)
            Canvas.SetLeft(MyText, MarginL - 0.25 * _gridScale)
            MyCanvas.Children.Add(MyText)

            MyText = New Label
            MyText.Foreground = Brushes.Black
            MyText.FontFamily = New FontFamily("Arial Bold")
            MyText.FontSize = 18
            MyText.Content = "Stage-Storage-Discharge Summary"
            MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim oSize6 As System.Windows.Size = MyText.DesiredSize
            Canvas.SetTop(MyText, MarginT + 3 * _gridScale)
            ' Right edge aligned to the table's right side at 30 units, on the same line as the
            ' pond name at the left.
            Canvas.SetLeft(MyText, MarginL + 30 * _gridScale - oSize6.Width)
            MyCanvas.Children.Add(MyText)

            gridLines = New System.Windows.Shapes.Path
            ' A 2-unit stroke centred at 6 units shades the whole header band from 5 to 7 in light
            ' grey.
            gridLines.StrokeThickness = _gridScale * 2
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            X1 = MarginL : Y1 = MarginT + 6 * _gridScale : X2 = X1 + 30 * _gridScale
            sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Media.Geometry.Parse(sData)
            MyCanvas.Children.Add(gridLines)

            ' White 1-unit strokes centred at 5.5 cover the top half of the grey header over units
            ' 8-14 and 16-22. This leaves the Orifices and Weirs group titles on white, while
            ' their numbered sub-column row stays grey.
            gridLines = New System.Windows.Shapes.Path
            gridLines.StrokeThickness = _gridScale * 1
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Colors.White)
            X1 = MarginL + 8 * _gridScale : Y1 = MarginT + 5.5 * _gridScale : X2 = X1 + 6 * _gridScale
            sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            X1 = MarginL + 16 * _gridScale : Y1 = MarginT + 5.5 * _gridScale : X2 = X1 + 6 * _gridScale
            sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Media.Geometry.Parse(sData)
            MyCanvas.Children.Add(gridLines)

            'Data lines
            For X = 1 To Grows * 2 Step 2

                ' Data arrays are read every tenth index, so row X shows entry X*10. For example,
                ' row 3 shows entry 30.
                Y = X * 10

                ' Striping stops at the first odd row whose elevation is zero. Rows after that
                ' stay unshaded.
                If (Ele(Y, PNo) = 0) Then Exit For

                gridLines = New System.Windows.Shapes.Path
                gridLines.StrokeThickness = GridLineThickness
                sData = ""
                gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
                X1 = MarginL : Y1 = MarginT + 7 * _gridScale + 0.5 * GridLineThickness + X * GridLineThickness : X2 = X1 + 30 * _gridScale
                sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData + " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                gridLines.Data = Media.Geometry.Parse(sData)
                MyCanvas.Children.Add(gridLines)

            Next X


            'Header for table
            gridLines = New System.Windows.Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            ' The outer frame runs from the top of the header band (5) to the bottom of the table
            ' (40), drawn as one closed path.
            X1 = MarginL : Y1 = MarginT + 5 * _gridScale : X2 = X1 + 30 * _gridScale : Y2 = MarginT + 40 * _gridScale
            sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            sData = sData + " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData + " H " & Convert.ToString(X1, CultureInfo.InvariantCulture)
            sData = sData + " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            gridLines.Data = Media.Geometry.Parse(sData)
            MyCanvas.Children.Add(gridLines)

            ' X takes only 8 and 16. These short rules at 6 units split each group title from its
            ' sub-column numbers over units 8-14 and 16-22.
            For X = 8 To 16 Step 8
                gridLines = New System.Windows.Shapes.Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                ' Row-height rule under the group titles; the spans match the white strokes drawn
                ' earlier.
                X1 = MarginL + X * _gridScale : Y1 = MarginT + 6 * _gridScale : X2 = X1 + 6 * _gridScale
                sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData + " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                gridLines.Data = Media.Geometry.Parse(sData)
                MyCanvas.Children.Add(gridLines)
            Next X

            gridLines = New System.Windows.Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            ' Underline separating the headers from the first data row. Row pitches are counted
            ' from this line.
            X1 = MarginL : Y1 = MarginT + 7 * _gridScale : X2 = X1 + 30 * _gridScale
            sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Media.Geometry.Parse(sData)
            MyCanvas.Children.Add(gridLines)

            gridLines = New System.Windows.Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            ' 14 vertical rules at even units 2 to 28 make fifteen 2-unit columns, all in one
            ' path. The rules at 10, 12, 18 and 20 start at 6 instead of 5 so they do not cut
            ' through the Orifices and Weirs titles.
            For X = 2 To 28 Step 2
                X1 = MarginL + X * _gridScale
                Select Case X
                    Case 10, 12, 18, 20 : Y1 = MarginT + 6 * _gridScale
                    Case Else : Y1 = MarginT + 5 * _gridScale
                End Select
                X2 = X1 : Y2 = MarginT + 40 * _gridScale
                sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData + " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next X
            gridLines.Data = Media.Geometry.Parse(sData)
            MyCanvas.Children.Add(gridLines)

            ' Only indices 1 to 4 are used; the array is refilled below for the last four columns.
            ' vbCr splits each header into a name line and a units line.
            Dim Units(4) As String
            Units(1) = "Stage" & vbCr & "(" & UnitFeet & ")"
            Units(2) = "Elev." & vbCr & "(" & UnitFeet & ")"
            Units(3) = "Storage" & vbCr & "(" & UnitVol & ")"
            Units(4) = "Culvert" & vbCr & "(" & UnitQ & ")"

            'Headers
            For X = 1 To 4

                MyText = New Label
                MyText.FontFamily = New FontFamily("Arial Bold")
                MyText.FontSize = 10
                MyText.Content = Units(X)
                MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim oSize10 As System.Windows.Size = MyText.DesiredSize
                Canvas.SetTop(MyText, MarginT + 6 * _gridScale - oSize10.Height * 0.5)
                ' Column X is centred at 2X - 1 units, giving centres 1, 3, 5 and 7 for Stage,
                ' Elev., Storage and Culvert.
                Canvas.SetLeft(MyText, MarginL - _gridScale + 2 * X * _gridScale - oSize10.Width * 0.5)
                MyCanvas.Children.Add(MyText)

            Next X

            'Headers
            MyText = New Label
            MyText.Foreground = Brushes.Black
            MyText.FontFamily = New FontFamily("Arial Bold")
            MyText.FontSize = 10
            MyText.Content = "Orifices, " & UnitQ
            MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim oSize11 As System.Windows.Size = MyText.DesiredSize
            Canvas.SetTop(MyText, MarginT + 5.5 * _gridScale - oSize11.Height * 0.5)
            ' Centred at 11, the middle of the three orifice columns at 9, 11 and 13.
            Canvas.SetLeft(MyText, MarginL + 11 * _gridScale - oSize11.Width * 0.5)
            MyCanvas.Children.Add(MyText)

            'Headers
            For X = 1 To 3

                MyText = New Label
                MyText.FontFamily = New FontFamily("Arial Bold")
                MyText.FontSize = 10
                MyText.Content = Format(X, "0")
                MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim oSize12 As System.Windows.Size = MyText.DesiredSize
                Canvas.SetTop(MyText, MarginT + 6.5 * _gridScale - oSize12.Height * 0.5)
                ' Sub-column numbers 1 to 3 are centred at 7 + 2X units, that is 9, 11 and 13, on
                ' the lower half of the header band at 6.5.
                Canvas.SetLeft(MyText, MarginL + 7 * _gridScale + 2 * X * _gridScale - oSize12.Width * 0.5)
                MyCanvas.Children.Add(MyText)

            Next X

            MyText = New Label
            MyText.Foreground = Brushes.Black
            MyText.FontFamily = New FontFamily("Arial Bold")
            MyText.FontSize = 10
            MyText.Content = "Riser" & vbCr & "(" & UnitQ & ")"
            MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim oSize13 As System.Windows.Size = MyText.DesiredSize
            Canvas.SetTop(MyText, MarginT + 6 * _gridScale - oSize13.Height * 0.5)
            ' Centred at 15, a single column, so this header takes the full two-line height like
            ' the others.
            Canvas.SetLeft(MyText, MarginL + 15 * _gridScale - oSize13.Width * 0.5)
            MyCanvas.Children.Add(MyText)

            'Headers
            MyText = New Label
            MyText.Foreground = Brushes.Black
            MyText.FontFamily = New FontFamily("Arial Bold")
            MyText.FontSize = 10
            MyText.Content = "Weirs, " & UnitQ
            MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim oSize14 As System.Windows.Size = MyText.DesiredSize
            Canvas.SetTop(MyText, MarginT + 5.5 * _gridScale - oSize14.Height * 0.5)
            Canvas.SetLeft(MyText, MarginL + 19 * _gridScale - oSize14.Width * 0.5)
            MyCanvas.Children.Add(MyText)

            'Headers
            For X = 1 To 3

                MyText = New Label
                MyText.FontFamily = New FontFamily("Arial Bold")
                MyText.FontSize = 10
                MyText.Content = Format(X, "0")
                MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim oSize15 As System.Windows.Size = MyText.DesiredSize
                Canvas.SetTop(MyText, MarginT + 6.5 * _gridScale - oSize15.Height * 0.5)
                ' Weir sub-numbers are centred at 15 + 2X units, that is 17, 19 and 21.
                Canvas.SetLeft(MyText, MarginL + 15 * _gridScale + 2 * X * _gridScale - oSize15.Width * 0.5)
                MyCanvas.Children.Add(MyText)

            Next X

            Units(1) = "Pf Riser" & vbCr & "(" & UnitQ & ")"
            Units(2) = "Exfil" & vbCr & "(" & UnitQ & ")"
            Units(3) = "User" & vbCr & "(" & UnitQ & ")"
            ' The asterisk on Total points readers to the footnote, which then starts with
            ' TWCalcs.
            If (TWCalcs <> "") Then
                Units(4) = "Total*" & vbCr & "(" & UnitQ & ")"
            Else
                Units(4) = "Total" & vbCr & "(" & UnitQ & ")"
            End If

            'Headers
            For X = 1 To 4

                MyText = New Label
                MyText.FontFamily = New FontFamily("Arial Bold")
                MyText.FontSize = 10
                MyText.Content = Units(X)
                MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim oSize16 As System.Windows.Size = MyText.DesiredSize
                Canvas.SetTop(MyText, MarginT + 6 * _gridScale - oSize16.Height * 0.5)
                ' Centres 23, 25, 27 and 29 fill the last four columns.
                Canvas.SetLeft(MyText, MarginL + 21 * _gridScale + 2 * X * _gridScale - oSize16.Width * 0.5)
                MyCanvas.Children.Add(MyText)

            Next X

            'Data
            For X = 0 To 2 * Grows

                Y = X * 10

                ' A row is printed when any of storage, total discharge or elevation is positive.
                ' A row that is all zero is skipped, but its position stays reserved.
                If (Acst(Y, PNo) > 0 Or Dis(Y, PNo) > 0 Or Ele(Y, PNo) > 0) Then

                    MyText = New Label
                    MyText.FontFamily = New FontFamily("Arial")
                    MyText.FontSize = 10
                    MyText.Content = Format(Stag(Y, PNo), UnitFormat)
                    MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim oSize18 As System.Windows.Size = MyText.DesiredSize
                    Canvas.SetTop(MyText, MarginT + 7 * _gridScale + 0.5 * GridLineThickness + X * GridLineThickness - oSize18.Height * 0.5)
                    Canvas.SetLeft(MyText, MarginL + _gridScale - oSize18.Width * 0.5)
                    MyCanvas.Children.Add(MyText)

                    MyText = New Label
                    MyText.FontFamily = New FontFamily("Arial")
                    MyText.FontSize = 10
                    MyText.Content = Format(Ele(Y, PNo), UnitFormat)
                    MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim oSize19 As System.Windows.Size = MyText.DesiredSize
                    Canvas.SetTop(MyText, MarginT + 7 * _gridScale + 0.5 * GridLineThickness + X * GridLineThickness - oSize19.Height * 0.5)
                    Canvas.SetLeft(MyText, MarginL + 3 * _gridScale - oSize19.Width * 0.5)
                    MyCanvas.Children.Add(MyText)

                    MyText = New Label
                    MyText.FontFamily = New FontFamily("Arial")
                    MyText.FontSize = 10
                    ' The format string comes from FormatVol given the same value, so the number
                    ' of decimals can vary from row to row.
                    MyText.Content = Format(Acst(Y, PNo), FormatVol(Acst(Y, PNo)))
                    MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim oSize20 As System.Windows.Size = MyText.DesiredSize
                    Canvas.SetTop(MyText, MarginT + 7 * _gridScale + 0.5 * GridLineThickness + X * GridLineThickness - oSize20.Height * 0.5)
                    Canvas.SetLeft(MyText, MarginL + 5 * _gridScale - oSize20.Width * 0.5)
                    MyCanvas.Children.Add(MyText)

                    Dim Z As Integer

                    'Culvert flow
                    For Z = 1 To MaxOutlets
                        MyText = New Label
                        MyText.FontFamily = New FontFamily("Arial")
                        MyText.FontSize = 10
                        ' An outlet with CSR not above zero still gets an empty label, so the loop
                        ' always adds one child per index.
                        If (CSR(Z, PNo) > 0) Then
                            MyText.Content = Format(QCulv(Y, Z, PNo), FormatQ(QCulv(Y, Z, PNo)))
                            ' Only outlet 1 gets a Regime suffix, matching the ic/oc codes in the
                            ' footnote key.
                            If (Z = 1) Then MyText.Content = MyText.Content & " " & Regime(Y, Z, PNo)
                        Else
                            MyText.Content = ""
                        End If
                        MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim oSize21 As System.Windows.Size = MyText.DesiredSize
                        Canvas.SetTop(MyText, MarginT + 7 * _gridScale + 0.5 * GridLineThickness + X * GridLineThickness - oSize21.Height * 0.5)
                        If (Z = MaxOutlets) Then
                            Canvas.SetLeft(MyText, MarginL + 23 * _gridScale - oSize21.Width * 0.5)
                        Else
                            Canvas.SetLeft(MyText, MarginL + 5 * _gridScale + 2 * Z * _gridScale - oSize21.Width * 0.5)
                        End If
                        MyCanvas.Children.Add(MyText)
                    Next Z

                    ' Weir index Z is centred at 13 + 2Z. Z = 1 fills the Riser column at 15, and
                    ' Z = 2 to 4 fill weir columns 1 to 3 at 17, 19 and 21.
                    For Z = 1 To 4
                        MyText = New Label
                        MyText.FontFamily = New FontFamily("Arial")
                        MyText.FontSize = 10
                        If (WSEL(Z, PNo) > 0) Then
                            ' The weir flow is followed by its WeirRegime suffix, which the
                            ' footnote key reads as s for a submerged weir.
                            MyText.Content = Format(QWeir(Y, Z, PNo), FormatQ(QWeir(Y, Z, PNo))) & " " & WeirRegime(Y, Z, PNo)
                        Else
                            MyText.Content = ""
                        End If
                        MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim oSize21 As System.Windows.Size = MyText.DesiredSize
                        Canvas.SetTop(MyText, MarginT + 7 * _gridScale + 0.5 * GridLineThickness + X * GridLineThickness - oSize21.Height * 0.5)
                        Canvas.SetLeft(MyText, MarginL + 13 * _gridScale + 2 * Z * _gridScale - oSize21.Width * 0.5)
                        MyCanvas.Children.Add(MyText)
                    Next Z

                    MyText = New Label
                    MyText.FontFamily = New FontFamily("Arial")
                    MyText.FontSize = 10
                    ' The exfiltration column stays blank unless the pond has a positive
                    ' ExfilRate.
                    If ExfilRate(PNo) > 0 Then
                        MyText.Content = Format(QExfil(Y, PNo), FormatQ(QExfil(Y, PNo)))
                    Else
                        MyText.Content = ""
                    End If
                    MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim oSize22 As System.Windows.Size = MyText.DesiredSize
                    Canvas.SetTop(MyText, MarginT + 7 * _gridScale + 0.5 * GridLineThickness + X * GridLineThickness - oSize22.Height * 0.5)
                    Canvas.SetLeft(MyText, MarginL + 25 * _gridScale - oSize22.Width * 0.5)
                    MyCanvas.Children.Add(MyText)

                    MyText = New Label
                    MyText.FontFamily = New FontFamily("Arial")
                    MyText.FontSize = 10
                    ' Unlike the other columns, the test here is on the row's own value, so a zero
                    ' entry prints blank rather than as a formatted zero.
                    If (KnownQ(Y, PNo) > 0) Then
                        MyText.Content = Format(KnownQ(Y, PNo), FormatQ(KnownQ(Y, PNo)))
                    Else
                        MyText.Content = ""
                    End If
                    MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim oSize23 As System.Windows.Size = MyText.DesiredSize
                    Canvas.SetTop(MyText, MarginT + 7 * _gridScale + 0.5 * GridLineThickness + X * GridLineThickness - oSize23.Height * 0.5)
                    Canvas.SetLeft(MyText, MarginL + 27 * _gridScale - oSize23.Width * 0.5)
                    MyCanvas.Children.Add(MyText)

                    MyText = New Label
                    MyText.FontFamily = New FontFamily("Arial")
                    MyText.FontSize = 10
                    ' Total discharge is always printed for a shown row, even when it is zero.
                    MyText.Content = Format(Dis(Y, PNo), FormatQ(Dis(Y, PNo)))
                    MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim oSize24 As System.Windows.Size = MyText.DesiredSize
                    Canvas.SetTop(MyText, MarginT + 7 * _gridScale + 0.5 * GridLineThickness + X * GridLineThickness - oSize24.Height * 0.5)
                    Canvas.SetLeft(MyText, MarginL + 29 * _gridScale - oSize24.Width * 0.5)
                    MyCanvas.Children.Add(MyText)

                End If

            Next X

            MyText = New Label
            MyText.FontFamily = New FontFamily("Arial Italic")
            MyText.FontSize = 8
            MyText.Content = TWCalcs & "Suffix key: ic = inlet control, oc = outlet control, s = submerged weir"
            MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim oSize26 As System.Windows.Size = MyText.DesiredSize
            ' Placed at the frame's bottom edge, left-aligned with the table.
            Canvas.SetTop(MyText, MarginT + 40 * _gridScale)
            Canvas.SetLeft(MyText, MarginL)
            MyCanvas.Children.Add(MyText)

            If (Report.PageNos = True) Then

                MyText = New Label
                MyText.FontFamily = New FontFamily("Arial Bold")
                MyText.FontSize = 12
                ' "##0" prints the number with no leading zeros or decimals, after Report.Prefix.
                MyText.Content = Report.Prefix & Format(PageNo, "##0")
                MyText.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim oSize27 As System.Windows.Size = MyText.DesiredSize
                ' Centred at 15 units, the table's midline, half a unit below the frame.
                Canvas.SetTop(MyText, MarginT + 40.5 * _gridScale - oSize27.Height * 0.5)
                Canvas.SetLeft(MyText, MarginL + 15 * _gridScale - oSize27.Width * 0.5)
                MyCanvas.Children.Add(MyText)

            End If

            ' Added last, so the watermark paints over the table.
            If My.Settings.IsReg = False Then AddWatermark(MyCanvas)
            Dim myPageContent As New PageContent
            ' The FixedPage becomes the PageContent's child through IAddChild.
            CType(myPageContent, System.Windows.Markup.IAddChild).AddChild(MyPage)

            ' PageCounter is advanced before use, so the new page goes into the slot equal to the
            ' updated count.
            PageCounter += 1

            ' ReDim Preserve grows the array by one and keeps every page stored earlier.
            ReDim Preserve savedpagecontent(PageCounter)
            savedpagecontent(PageCounter) = myPageContent

            ' PageNo is advanced after the number is printed, so the next page built shows the
            ' next number.
            PageNo += 1 'Increased the number of pages

        Catch ex As Exception
            ' Any failure only shows a message. The page is not stored and neither PageCounter nor
            ' PageNo is advanced, but labels already added and any discharge recomputation stay as
            ' they are.
            MsgBox(ex.Message)

        Finally


        End Try

    End Sub


End Class
