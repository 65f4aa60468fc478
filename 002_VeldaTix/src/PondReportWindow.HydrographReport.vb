Imports C1.WPF.C1Chart
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class PondReportWindow
    Inherits Window

    ''' <summary>
    ''' Builds the report for one hydrograph at the current frequency FIndex. The first page holds
    ''' the header, the summary, an optional composite worksheet and notes, and an optional chart.
    ''' Optional discharge table pages follow. Each finished page is appended to savedpagecontent
    ''' and advances pagecounter and PageNo.
    ''' </summary>
    Sub BuildHydReport(HydNo As Integer)
        ' Everything below runs inside one Try block, so an exception at any step ends the rest of
        ' this hydrograph's report. That includes a layout call, a Format call or an index into
        ' the shared arrays. The margins and _gridScale are only read here. By contrast,
        ' gridLines, sData, X1, Y1, X2 and Y2 are declared outside this method and are overwritten
        ' as scratch space for every path on the page.
        Try
            ' PreFlowLabel collects the italic footnote printed under the summary box. The Malcom,
            ' Reach and Pond Route branches set it. For every other type it stays empty, and the
            ' footnote row is then drawn only if fl has text.
            Dim PreFlowLabel As String = ""
            ' fl holds the right-hand half of the footnote row. Only the single-pond branch fills
            ' it, with the centre-of-mass detention time. The interconnected-pond branch clears it
            ' again, so NRCS, Rational, Reach, Junction and the other types leave it empty.
            Dim fl As String = ""
            ' At WPF's 96 units per inch, 816 × 1056 is an 8.5 × 11 inch page. It is typed Object,
            ' so .Width and the PageSize assignment are late-bound and compile only with Option
            ' Strict Off.
            Dim PageDims As Object = New Size(816, 1056)
            ' n counts summary rows for the shading bands, and m is the current vertical position
            ' in grid units below MarginT. m is Single because rows are addressed by their
            ' centres, such as 8.5, and the worksheet steps by 0.75, 0.5 and 0.35. Fix and CInt
            ' later turn m back into whole rows.
            Dim n As Integer, m As Single
            ' Page and myCanvas always refer to the page being built. They are replaced when a
            ' fresh table page starts, so anything added to myCanvas lands on whichever page is
            ' current at that moment, not on the summary page.
            Dim Page As FixedPage
            Dim myCanvas As Canvas
            Dim lbl As Label
            ' compFlag records whether any composite entry exists for this hydrograph. It is set
            ' in the coefficient row and read twice more: once to decide whether the composite
            ' worksheet is drawn, and once to decide whether the footnote row moves down for User
            ' Tc.
            Dim compFlag As Boolean

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Hydrograph Information
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

            MyReport.DocumentPaginator.PageSize = PageDims
            ' The FixedPage gets the same 816 × 1056 size as the paginator. The canvas added to it
            ' is the single surface on which every label and path of this page is placed with
            ' Canvas.SetTop and Canvas.SetLeft, so nothing relies on WPF layout panels.
            Page = New FixedPage
            Page.Width = PageDims.Width
            Page.Height = PageDims.Height
            myCanvas = New Canvas
            ' The canvas size is read back from the paginator, so the PageSize assignment just
            ' above must run first. Later positions such as myCanvas.Width - MarginR and
            ' myCanvas.Height - MarginB all depend on this width and height.
            myCanvas.Width = MyReport.DocumentPaginator.PageSize.Width
            myCanvas.Height = MyReport.DocumentPaginator.PageSize.Height
            Page.Children.Add(myCanvas)

            ' The report title is placed by its top edge at MarginT and shifted a quarter grid
            ' unit left of MarginL. Most later labels are instead centred on a row line by
            ' subtracting half their measured height.
            lbl = New Label
            With lbl
                .Foreground = Brushes.Black
                .FontFamily = New FontFamily("Arial")
                .FontSize = 24
                .Content = "Hydrograph Report"
            End With
            Canvas.SetTop(lbl, MarginT)
            Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
            myCanvas.Children.Add(lbl)

            ' An empty ProjTitle skips the project name line and leaves the top-right corner
            ' blank. The file name and date rows below are positioned independently, so they do
            ' not move up to fill the gap.
            If ProjTitle <> "" Then
                lbl = New Label
                With lbl
                    .FontSize = 10
                    .Content = "Project Name: " & ProjTitle
                    ' DesiredSize is only set by Measure. Measuring against an infinite size gives
                    ' the label's natural width and height, which is needed to right-align it or
                    ' centre it on a row before any layout pass.
                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim size As Size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT)
                    ' This right-aligns the label so that its right edge sits a quarter grid unit
                    ' beyond the right margin.
                    Canvas.SetLeft(lbl, myCanvas.Width - MarginR - size.Width + 0.25 * _gridScale)
                End With
                myCanvas.Children.Add(lbl)
            End If

            ' The program label with AppVersion sits on the left at row 1.6, the same row as the
            ' date on the right. Subtracting half the measured height centres the 8-point text on
            ' that row line rather than hanging it from it.
            lbl = New Label
            With lbl
                .FontSize = 8
                .Content = "VeldaTix " & AppVersion
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim size As Size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 1.6 * _gridScale - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
            End With
            myCanvas.Children.Add(lbl)

            ' The file line is right-aligned at row 1, between the project name at the top and the
            ' date at row 1.6. It is omitted when HysFilename is empty, and that leaves an empty
            ' band rather than moving the date up.
            If HysFilename <> "" Then
                lbl = New Label
                With lbl
                    .FontSize = 10
                    .Content = "File: " & HysFilename
                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim size As Size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 1 * _gridScale - size.Height * 0.5)
                    Canvas.SetLeft(lbl, myCanvas.Width - MarginR - size.Width + 0.25 * _gridScale)
                End With
                myCanvas.Children.Add(lbl)

            End If

            ' DateString is the Visual Basic system-date string, so the printed date is the day
            ' the report is built, not a date stored with the data. It is right-aligned with the
            ' same quarter-unit overhang as the file and project labels.
            lbl = New Label
            With lbl
                .FontSize = 10
                .Content = DateString
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim size As Size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 1.6 * _gridScale - size.Height * 0.5)
                Canvas.SetLeft(lbl, myCanvas.Width - MarginR - size.Width + 0.25 * _gridScale)
            End With
            myCanvas.Children.Add(lbl)

            ' gridLines is reassigned to a new Path for each rule or band set. Paths already added
            ' to the canvas keep their own geometry, because only the field changes and the
            ' earlier children stay in the canvas.
            gridLines = New Path
            With gridLines
                .Stroke = Brushes.Black
                .StrokeThickness = 1
                ' sData is cleared before each path, because it is shared and would otherwise
                ' carry segments from the previous path into this geometry.
                sData = ""
                ' The rule under the header sits at row 2 and spans 30 grid units, the same width
                ' as every frame and band on the page.
                X1 = MarginL : Y1 = MarginT + 2 * _gridScale : X2 = X1 + 30 * _gridScale : Y2 = Y1
                ' sData uses path mini-language, in which "M x,y" moves to a point and "H x" draws
                ' a horizontal line to x at the current y. InvariantCulture keeps the decimal
                ' separator a point. In a culture whose separator is a comma, Geometry.Parse would
                ' read it as a coordinate separator.
                sData = sData & " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                sData = sData & " H " & X2.ToString(CultureInfo.InvariantCulture)
                .Data = Geometry.Parse(sData)
            End With
            myCanvas.Children.Add(gridLines)

            ' The hydrograph name is printed in 18-point bold at row 3, left side, opposite the
            ' "Hyd. No." label, which shares the same top.
            lbl = New Label
            With lbl
                .Foreground = Brushes.Black
                .FontFamily = New FontFamily("Arial Bold")
                .FontSize = 18
                Dim HydName1 As String = HydName(HydNo)
                ' A prefix is looked up and put before the name only when HydNamePrefix is
                ' positive.
                If HydNamePrefix(HydNo) > 0 Then HydName1 = GetHydNamePrefix(HydNamePrefix(HydNo)) + " " + HydName1
                .Content = HydName1
            End With
            Canvas.SetTop(lbl, MarginT + 3 * _gridScale)
            Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
            myCanvas.Children.Add(lbl)


            'Measure and display the HydType No
            lbl = New Label
            With lbl
                .Foreground = Brushes.Black
                .FontFamily = New FontFamily("Arial Bold")
                .FontSize = 18
                .Content = "Hyd. No. " + HydNo.ToString
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim size As Size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 3 * _gridScale)
                Canvas.SetLeft(lbl, myCanvas.Width - MarginR - size.Width)
            End With
            myCanvas.Children.Add(lbl)

            ' n is the offset of the last summary row from the first row at 5.5, and only odd
            ' offsets get a band. Example: NRCS with TR55 ends on row 11.5 (offset 6), and n = 5
            ' shades offsets 1, 3 and 5, which are rows 6.5, 8.5 and 10.5. Adding or removing a
            ' row in the blocks below requires matching n here.
            n = 3 'Min Number of Data Label Rows
            ' Junction, Diversion1, Diversion2 and any type not listed match no case and keep the
            ' base of 3. A junction has one row at 8.5, and a diversion has rows at 8.5 and 9.5,
            ' so bands fall only on 6.5 and 8.5 for them.
            Select Case HydType(HydNo)
                Case Is = "NRCS Runoff"
                    Select Case TcMethod(HydNo)
                        Case Is = "TR55", "User" : n += 2
                        Case Is = "Lag", "Kirpich" : n += 4
                    End Select
                ' Rational and Malcom both end on row 11.5, like NRCS with TR55, so they add 2.
                ' Mod Rational has one extra row for Target Q and Required Storage, ending on 12.5
                ' with an offset of 7, so it adds 4 and n becomes 7.
                Case Is = "Rational" : n += 2
                Case Is = "Mod Rational" : n += 4
                Case Is = "Malcom" : n += 2
                Case Is = "Pond Route"
                    ' Interconnected ponds show a heading row plus four paired rows, ending on row
                    ' 12.5 (offset 7).
                    If PondConnect(HydNo) Then
                        n += 4
                    Else
                        ' Option 1 ends on row 9.5 with the pond name and storage, so n stays 3
                        ' and the bands fall on 6.5 and 8.5. Options 2 and 3 add the
                        ' routing-option row at 10.5, so n becomes 5. Any other RoutOpt value
                        ' leaves n at 3.
                        Select Case RoutOpt(HydNo)
                            Case Is = 2, 3 : n += 2
                        End Select
                    End If
                Case Is = "Reach"
                    ' A known x/m reach has four rows after the fixed three: inflow, length,
                    ' rating X and rating m, ending on 11.5 with n = 5. The other section types
                    ' add two geometry rows and end on 13.5. With n = 7 the shading stops at 12.5,
                    ' because offset 8 is even and gets no band.
                    If ReachType(HydNo) = "Known x/m" Then n += 2 Else n += 4
                ' Manual replaces the base count rather than adding to it, because it shows only
                ' the three fixed rows (offsets 0 to 2).
                Case Is = "Manual" : n = 2
            End Select

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Horizontal Lines
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            gridLines = New Path
            With gridLines
                ' The bands are light grey strokes one grid unit thick, so each stroke paints a
                ' whole row. They are added to the canvas before the summary labels, so the text
                ' is drawn on top of the shading.
                .Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
                .StrokeThickness = _gridScale
                sData = ""
                ' Each band is one grid unit thick and centred on MarginT + (5.5 + X) *
                ' _gridScale, so it covers exactly one label row.
                For X = 1 To n Step 2
                    X1 = MarginL : Y1 = MarginT + (5.5 + X) * _gridScale : X2 = X1 + 30 * _gridScale
                    sData = sData & " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                    sData = sData & " H " & X2.ToString(CultureInfo.InvariantCulture)
                Next X
                .Data = Geometry.Parse(sData)
            End With
            myCanvas.Children.Add(gridLines)

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Hydrograph Summary Left Hand Column
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            lbl = New Label
            ' Summary rows start at 5.5, half a unit below the top of the box at row 5. Each row
            ' puts a caption at column 0.25 and its "= value" at column 6 on the left half, and
            ' uses columns 19 and 25 the same way on the right half.
            With lbl
                .Foreground = Brushes.Black
                .FontFamily = New FontFamily("Arial")
                .FontSize = 14
                .Content = "Hydrograph Type"
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim size As Size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 5.5 * _gridScale - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
            End With
            myCanvas.Children.Add(lbl)

            lbl = New Label
            With lbl
                .Foreground = Brushes.Black
                .FontFamily = New FontFamily("Arial")
                .FontSize = 14
                ' Both halves of a diversion are labelled "Diversion".
                If HydType(HydNo) = "Diversion1" Or HydType(HydNo) = "Diversion2" Then
                    .Content = "= Diversion"
                Else
                    ' Any other type is printed under its stored name, so a type this method does
                    ' not otherwise handle still gets a readable first row.
                    .Content = "= " & HydType(HydNo)
                End If
                ' The "(i)*" marker pairs with the footnote printed below for interconnected
                ' ponds.
                If PondConnect(HydNo) Then .Content &= "(i)*"
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim size As Size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 5.5 * _gridScale - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
            End With
            myCanvas.Children.Add(lbl)


            lbl = New Label
            With lbl
                .Foreground = Brushes.Black
                .FontFamily = New FontFamily("Arial")
                .FontSize = 14
                .Content = "Peak Flow"
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim size As Size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 5.5 * _gridScale - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
            End With
            myCanvas.Children.Add(lbl)

            lbl = New Label
            With lbl
                .Foreground = Brushes.Black
                .FontFamily = New FontFamily("Arial")
                .FontSize = 14
                ' Qpk is indexed by hydrograph and frequency. FormatQ receives the same value and
                ' its result is used as the format pattern, so the number of decimals follows the
                ' flow itself, and UnitQ appends the flow unit. The same pattern reappears below
                ' the chart and in the discharge table.
                .Content = "= " + Format(Qpk(HydNo, FIndex), FormatQ(Qpk(HydNo, FIndex))) + " " + UnitQ
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim size As Size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 5.5 * _gridScale - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
            End With
            myCanvas.Children.Add(lbl)

            lbl = New Label
            With lbl
                .Foreground = Brushes.Black
                .FontFamily = New FontFamily("Arial")
                .FontSize = 14
                .Content = "Storm Frequency"
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim size As Size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 6.5 * _gridScale - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
            End With
            myCanvas.Children.Add(lbl)

            lbl = New Label
            With lbl
                .Foreground = Brushes.Black
                .FontFamily = New FontFamily("Arial")
                .FontSize = 14
                ' GetReturnPeriod turns the frequency index FIndex into the text that precedes
                ' "-yr", so a return period of 25 prints "= 25-yr".
                .Content = "= " + GetReturnPeriod(FIndex) + "-yr"
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim size As Size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 6.5 * _gridScale - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
            End With
            myCanvas.Children.Add(lbl)

            lbl = New Label
            With lbl
                .Foreground = Brushes.Black
                .FontFamily = New FontFamily("Arial")
                .FontSize = 14
                ' Time to Peak sits in the right half of row 6.5, beside the storm frequency, and
                ' its value cell follows the TFormat rule in the next block.
                .Content = "Time to Peak"
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim size As Size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 6.5 * _gridScale - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
            End With
            myCanvas.Children.Add(lbl)

            lbl = New Label
            With lbl
                .Foreground = Brushes.Black
                .FontFamily = New FontFamily("Arial")
                .FontSize = 14
                ' Tpk is in minutes, so the hours form divides by 60: 735 becomes "12.25 hrs". Any
                ' TFormat other than these two leaves the value cell blank.
                Select Case TFormat
                    Case Is = "(min)"
                        .Content = "= " + Format(Tpk(HydNo, FIndex), "0") + " min"
                    Case Is = "(hrs)"
                        .Content = "= " + Format(Tpk(HydNo, FIndex) / 60, "0.00") + " hrs"
                End Select
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim size As Size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 6.5 * _gridScale - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
            End With
            myCanvas.Children.Add(lbl)

            ' The caption label gets its font before the branch. Each branch then sets its text,
            ' places it at column 0.25 of row 7.5 and adds it. The value label is created inside
            ' the branch, but its measuring and positioning wait until after End If.
            lbl = New Label
            With lbl
                .Foreground = Brushes.Black
                .FontFamily = New FontFamily("Arial")
                .FontSize = 14
            End With
            ' A critical volume window is valid only when it starts at or after 0 and ends after
            ' it starts. Otherwise the row shows the time interval Dur instead.
            If CriticalTimeFrom >= 0 And CriticalTimeTo > CriticalTimeFrom Then
                With lbl
                    .Content = "Critical Volume"
                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim size As Size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - size.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                End With
                myCanvas.Children.Add(lbl)

                lbl = New Label
                With lbl
                    .Foreground = Brushes.Black
                    .FontFamily = New FontFamily("Arial")
                    .FontSize = 14
                    ' This X1 is a local declared inside the With block. It shadows the X1 used
                    ' for path points, so later rules are unaffected. The value returned by
                    ' GetCritHydVolume is formatted with FormatVol and UnitVol, the same way as
                    ' the total volume on the right.
                    Dim X1 As Single = GetCritHydVolume(HydNo, FIndex)
                    .Content = "= " + Format(X1, FormatVol(X1)) + " " + UnitVol
                End With

            Else
                With lbl
                    .Content = "Time Interval"
                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim size As Size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - size.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                End With
                myCanvas.Children.Add(lbl)

                lbl = New Label
                With lbl
                    .Foreground = Brushes.Black
                    .FontFamily = New FontFamily("Arial")
                    .FontSize = 14
                    ' Dur is printed as whole minutes with "#0", so a time step of 5 prints "= 5
                    ' min". The same Dur later converts point indexes into times for the discharge
                    ' table.
                    .Content = "= " + Format(Dur, "#0") + " min"
                End With
            End If
            ' Positions whichever value label the branch above created, at column 6 of row 7.5.
            With lbl
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim size As Size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
            End With
            myCanvas.Children.Add(lbl)

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Hydrograph Summary Right Hand Column
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            lbl = New Label
            With lbl
                .Foreground = Brushes.Black
                .FontFamily = New FontFamily("Arial")
                .FontSize = 14
                ' This caption goes on the right half of row 7.5. Rational, Mod Rational and
                ' Malcom always read Runoff Volume. Junction, Reach, Manual, both diversion halves
                ' and any unknown type fall to Hydrograph Volume.
                Select Case HydType(HydNo)
                    Case Is = "Rational", "Mod Rational" : .Content = "Runoff Volume"
                    Case Is = "Malcom" : .Content = "Runoff Volume"
                    Case Is = "NRCS Runoff"
                        ' The same window test switches the right-hand label to "Total Volume",
                        ' matching the critical volume shown on the left.
                        If CriticalTimeFrom >= 0 And CriticalTimeTo > CriticalTimeFrom Then
                            .Content = "Total Volume"
                        Else
                            .Content = "Runoff Volume"
                        End If
                    Case Is = "Pond Route"
                        If CriticalTimeFrom >= 0 And CriticalTimeTo > CriticalTimeFrom Then
                            .Content = "Total Volume"
                        Else
                            .Content = "Hydrograph Volume"
                        End If
                    Case Else : .Content = "Hydrograph Volume"
                End Select
                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim size As Size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
            End With
            myCanvas.Children.Add(lbl)

            lbl = New Label
            With lbl
                .Foreground = Brushes.Black
                .FontFamily = New FontFamily("Arial")
                .FontSize = 14
                ' The value is Vol for every type, so only the caption changes. When the critical
                ' window is valid, the left column holds the critical volume and this column holds
                ' the whole hydrograph volume.
                .Content = "= " + Format(Vol(HydNo, FIndex), FormatVol(Vol(HydNo, FIndex))) + " " + UnitVol
            End With
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            ' The measured size is held in size1 because it is declared directly in the Try block.
            ' A plain size here would clash with the size locals declared inside the nested With
            ' blocks, since Visual Basic does not let a block variable hide one in an enclosing
            ' block.
            Dim size1 As Size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - size1.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
            myCanvas.Children.Add(lbl)

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Label Contributing Area Parameters
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            m = 8.5 : compFlag = False
            Select Case HydType(HydNo)
                ' Only these four runoff types show area, coefficient and Tc rows. They share rows
                ' 8.5 and 9.5, and the branches further down differ only by Tc method and by where
                ' the rainfall comes from.
                Case Is = "NRCS Runoff", "Rational", "Mod Rational", "Malcom"

                    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                    'Drainage Area
                    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "Drainage Area"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size2 As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size2.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        ' AR is printed with "0.0##", which gives one to three decimals, so 12
                        ' prints "12.0" and 3.14159 prints "3.142". UnitAcre supplies the area
                        ' unit.
                        .Content = "= " + Format(AR(HydNo), "0.0##") + " " + UnitAcre
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size2 As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size2.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    '~~~~~~~~~~~~~~~~~~~~~~~
                    'CN, C, CN/C
                    '~~~~~~~~~~~~~~~~~~~~~~~
                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        ' The caption follows the type: Curve Number for NRCS, Runoff Coeff. for
                        ' both rational types, and CN, C for Malcom. For Malcom the value cell
                        ' then holds two numbers.
                        Select Case HydType(HydNo)
                            Case Is = "NRCS Runoff" : .Content = "Curve Number"
                            Case Is = "Rational", "Mod Rational" : .Content = "Runoff Coeff."
                            Case Is = "Malcom" : .Content = "CN, C"
                        End Select
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size2 As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size2.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        ' For Malcom the value is MalcomCN, then CN, both with two decimals, so 72
                        ' and 0.45 print "= 72.00, 0.45". Every other type shows only CN, under
                        ' whichever caption was chosen above.
                        If HydType(HydNo) = "Malcom" Then
                            .Content = "= " + Format(MalcomCN(HydNo), "0.00") + ", " + Format(CN(HydNo), "0.00")
                        Else
                            .Content = "= " + Format(CN(HydNo), "0.00")
                        End If

                        ' compFlag is set when any composite entry has both a positive area and a
                        ' positive coefficient. It adds the asterisk here and later triggers the
                        ' worksheet. Only the four runoff types reach this point, so compFlag
                        ' stays False for every other type.
                        compFlag = False
                        For X = 1 To MaxComposite
                            If CompA(HydNo, X) > 0 And CompCN(HydNo, X) > 0 Then
                                .Content &= "*"
                                compFlag = True
                                Exit For
                            End If
                        Next X
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                    'Tc Method
                    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                    m += 1
                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "Tc Method"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size2 As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size2.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "= " + TcMethod(HydNo)
                        ' The worksheet note appears only for TR55 when Tc worksheets are part of
                        ' the report.
                        If TcMethod(HydNo) = "TR55" And Report.TcWorksheets Then .Content = .Content & " (See Worksheet)"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size2 As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size2.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "Time of Conc. (Tc)"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size2 As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size2.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        ' Tc prints with one or two decimals, so 12 gives "12.0" and 7.456 gives
                        ' "7.46". It is always labelled in minutes, whatever TFormat says for the
                        ' time to peak.
                        .Content = "= " + Format(Tc(HydNo), "0.0#") + " min"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size2 As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size2.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                    'Tc Paramaters
                    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                    m += 1
                    Select Case TcMethod(HydNo)
                        Case Is = "Lag", "Kirpich"

                            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                            'BS
                            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                .Content = "Basin Slope"
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)

                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                ' BS is printed with "0.0##" and a percent sign, so a slope of 2
                                ' shows "2.0 %" and 1.2345 shows "1.235 %".
                                .Content = "= " + Format(BS(HydNo), "0.0##") + " %"
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)

                            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                            'CL
                            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                .Content = "Hydraulic Length"
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)

                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                ' Hyl with "0.##" drops trailing zeros, so 1500 prints "1500" and
                                ' 812.5 prints "812.5", followed by UnitFeet. For reaches the same
                                ' array is printed under a different caption further down.
                                .Content = "= " + Format(Hyl(HydNo), "0.##") + " " + UnitFeet
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)

                            m += 1

                        Case Is = "User"

                        Case Is = "TR55"

                    End Select

                    ' NRCS fills two rows with rainfall, storm, duration and shape factor. Malcom
                    ' fills two rows with IDF file, storm, intensity and rainfall. Rational and
                    ' Mod Rational take the last branch, which adds the frequency correction row
                    ' and their own extra rows.
                    If HydType(HydNo) = "NRCS Runoff" Then

                        '~~~~~~~~~~~~~~~~~~~~~~
                        'Total Rainfall
                        '~~~~~~~~~~~~~~~~~~~~~~
                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "Total Rainfall"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            Dim X1 As Single
                            ' A synthetic storm's depth is the intensity for a duration of StmDur
                            ' * 60 minutes multiplied by StmDur hours. Example: 0.25 in/hr over 24
                            ' h gives 6.00. Metric prints whole units and US units print two
                            ' decimals.
                            If DistName(StormIndex) = "Synthetic" Then
                                X1 = 0
                                X1 = Intensity(FIndex, StmDur(StormIndex) * 60) * StmDur(StormIndex)
                                If GoMetric Then
                                    .Content = "= " + Format(X1, "0") + " " + UnitIn
                                Else
                                    .Content = "= " + Format(X1, "0.00") + " " + UnitIn
                                End If
                            Else
                                ' For other distributions the stored depth for this storm and
                                ' frequency is printed, with the same metric and US formats.
                                If GoMetric Then
                                    .Content = "= " + Format(Precip(StormIndex, FIndex), "0") + " " + UnitIn
                                Else
                                    .Content = "= " + Format(Precip(StormIndex, FIndex), "0.00") + " " + UnitIn
                                End If
                            End If
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        '~~~~~~~~~~~~~~~~~~~~~~
                        'Storm
                        '~~~~~~~~~~~~~~~~~~~~~~
                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "Design Storm"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            ' GetShortenedStormName gives the text for the storm at StormIndex.
                            ' StormIndex is not indexed by HydNo here, so every hydrograph report
                            ' names the same storm and duration.
                            .Content = "= " + GetShortenedStormName(StormIndex)
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        m += 1
                        '~~~~~~~~~~~~~~~~~~~~~~
                        'Storm Duration
                        '~~~~~~~~~~~~~~~~~~~~~~
                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "Storm Duration"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            ' StmDur is in hours and printed with "#0.##", so 24 prints "24" and
                            ' 6.5 prints "6.5". The same StmDur feeds the synthetic rainfall depth
                            ' above.
                            .Content = "= " + Format(StmDur(StormIndex), "#0.##") + " hrs"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                        'ShapeFactor
                        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "Shape Factor"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            ' ShapeFactor is a single value, not indexed by hydrograph, and prints
                            ' with up to three decimals, so 484 appears as "484" and 0.3125 as
                            ' "0.313".
                            .Content = "= " + Format(ShapeFactor, "0.###")
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        m += 1

                    ElseIf HydType(HydNo) = "Malcom" Then

                        '~~~~~~~~~~~~~~~~~~~~~~
                        'IDF CURVE
                        '~~~~~~~~~~~~~~~~~~~~~~
                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            ' Malcom's row 10.5 shows the IDF file name on the left and the design
                            ' storm on the right. The file name is printed as stored, so an empty
                            ' IdfFilename leaves just "= ".
                            .Content = "IDF Curve"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "= " + IdfFilename
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                        'Storm Duration
                        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "Design Storm"
                            ' Malcom puts the storm duration in the caption, for example "Design
                            ' Storm (24 hrs)", because this branch has no separate duration row.
                            .Content = .Content & " (" & Format(StmDur(StormIndex), "#0.##") & " hrs)"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "= " + GetShortenedStormName(StormIndex)
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        m += 1

                        '~~~~~~~~~~~~~~~~~~~~~~
                        'PEAK INTENSITY
                        '~~~~~~~~~~~~~~~~~~~~~~
                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "Intensity"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            Dim X1 As Single = 0
                            If GoMetric Then
                                ' Intens holds the intensity for this hydrograph and frequency,
                                ' with the unit built from UnitIn plus "/hr". Metric prints whole
                                ' numbers and US units print two decimals, as for rainfall.
                                .Content = "= " + Format(Intens(HydNo, FIndex), "0") + " " + UnitIn + "/hr"
                            Else
                                .Content = "= " + Format(Intens(HydNo, FIndex), "0.00") + " " + UnitIn + "/hr"
                            End If
                            ' The correction factor is appended only when it differs from 1.
                            If Cf(FIndex) <> 1 Then .Content = .Content & " (Cf = " & Format(Cf(FIndex), "0.00") & ")"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        '~~~~~~~~~~~~~~~~~~~~~~
                        'Total Rainfall
                        '~~~~~~~~~~~~~~~~~~~~~~
                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "Total Rainfall"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            ' Uses the same rainfall rule as the NRCS branch, including the
                            ' synthetic depth from Intensity times StmDur. Here the value goes in
                            ' the right column of row 11.5 and uses a differently named local.
                            If DistName(StormIndex) = "Synthetic" Then
                                Dim TotalRain As Single = 0
                                TotalRain = Intensity(FIndex, StmDur(StormIndex) * 60) * StmDur(StormIndex)
                                If GoMetric Then
                                    .Content = "= " + Format(TotalRain, "0") + " " + UnitIn
                                Else
                                    .Content = "= " + Format(TotalRain, "0.00") + " " + UnitIn
                                End If
                            Else
                                If GoMetric Then
                                    .Content = "= " + Format(Precip(StormIndex, FIndex), "0") + " " + UnitIn
                                Else
                                    .Content = "= " + Format(Precip(StormIndex, FIndex), "0.00") + " " + UnitIn
                                End If
                            End If
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        ' The footnote names the Malcom method, and no detention note is set, so
                        ' only the left half of the footnote row has text.
                        PreFlowLabel = "Malcom - Small Watershed Hydrograph Method"
                        m += 1
                    Else

                        '~~~~~~~~~~~~~~~~~~~~~~
                        'IDF CURVE
                        '~~~~~~~~~~~~~~~~~~~~~~
                        lbl = New Label
                        ' Rational and Mod Rational reach this branch. Row 10.5 pairs the IDF file
                        ' on the left with the intensity on the right, with no Cf suffix, because
                        ' Cf gets its own row next.
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "IDF Curve"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "= " + IdfFilename
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        '~~~~~~~~~~~~~~~~~~~~~~
                        'PEAK INTENSITY
                        '~~~~~~~~~~~~~~~~~~~~~~
                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "Intensity"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            Dim X1 As Single = 0
                            If GoMetric Then
                                .Content = "= " + Format(Intens(HydNo, FIndex), "0") + " " + UnitIn + "/hr"
                            Else
                                .Content = "= " + Format(Intens(HydNo, FIndex), "0.00") + " " + UnitIn + "/hr"
                            End If
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        m += 1

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "Freq. Corr. Factor"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            ' Cf is printed here even when it equals 1, unlike the Malcom
                            ' intensity, where the factor is appended only when it differs from 1.
                            .Content = "= " + Format(Cf(FIndex), "0.00")
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        ' Rational puts the limb factors beside Cf and closes the row. Mod
                        ' Rational puts the storm duration beside Cf and then adds a row with the
                        ' target Q and the required storage.
                        Select Case HydType(HydNo)

                            Case Is = "Rational"

                                lbl = New Label
                                With lbl
                                    .Foreground = Brushes.Black
                                    .FontFamily = New FontFamily("Arial")
                                    .FontSize = 14
                                    .Content = "Asc/Rec Limb Factors"
                                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    Dim size As Size = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                                End With
                                myCanvas.Children.Add(lbl)

                                lbl = New Label
                                With lbl
                                    .Foreground = Brushes.Black
                                    .FontFamily = New FontFamily("Arial")
                                    .FontSize = 14
                                    ' ALF and RLF print as one pair with up to two decimals each,
                                    ' so 1 and 1.67 give "= 1/1.67".
                                    .Content = "= " + Format(ALF(HydNo), "0.##") + "/" + Format(RLF(HydNo), "0.##")
                                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    Dim size As Size = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                                End With
                                myCanvas.Children.Add(lbl)

                                m += 1

                            Case Is = "Mod Rational"

                                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                                'Storm Duration
                                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                                lbl = New Label
                                With lbl
                                    .Foreground = Brushes.Black
                                    .FontFamily = New FontFamily("Arial")
                                    .FontSize = 14
                                    .Content = "Storm Duration"
                                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    Dim size As Size = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                                End With
                                myCanvas.Children.Add(lbl)

                                lbl = New Label
                                With lbl
                                    .Foreground = Brushes.Black
                                    .FontFamily = New FontFamily("Arial")
                                    .FontSize = 14
                                    ' The duration is shown as a multiple of Tc; for example 1.5
                                    ' prints "= 1.5 x Tc".
                                    .Content = "= " + Format(MRSDF(HydNo, FIndex), "0.##") + " x Tc"
                                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    Dim size As Size = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                                End With
                                myCanvas.Children.Add(lbl)

                                m += 1

                                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                                'Required Storage
                                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                                lbl = New Label
                                With lbl
                                    .Foreground = Brushes.Black
                                    .FontFamily = New FontFamily("Arial")
                                    .FontSize = 14
                                    .Content = "Target Q"
                                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    Dim size As Size = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                                End With
                                myCanvas.Children.Add(lbl)

                                lbl = New Label
                                With lbl
                                    .Foreground = Brushes.Black
                                    .FontFamily = New FontFamily("Arial")
                                    .FontSize = 14
                                    ' MRQT, the target flow, takes the left half of the last Mod
                                    ' Rational row. It is formatted with FormatQ and UnitQ, while
                                    ' MRStor on the right uses FormatVol and UnitVol, so each
                                    ' follows its own unit.
                                    .Content = "= " + Format(MRQT(HydNo, FIndex), FormatQ(MRQT(HydNo, FIndex))) + " " + UnitQ
                                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    Dim size As Size = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                                End With
                                myCanvas.Children.Add(lbl)

                                lbl = New Label
                                With lbl
                                    .Foreground = Brushes.Black
                                    .FontFamily = New FontFamily("Arial")
                                    .FontSize = 14
                                    .Content = "Required Storage"
                                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    Dim size As Size = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                                End With
                                myCanvas.Children.Add(lbl)

                                lbl = New Label
                                With lbl
                                    .Foreground = Brushes.Black
                                    .FontFamily = New FontFamily("Arial")
                                    .FontSize = 14
                                    .Content = "= " + Format(MRStor(HydNo, FIndex), FormatVol(MRStor(HydNo, FIndex))) + " " + UnitVol
                                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    Dim size As Size = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                                End With
                                myCanvas.Children.Add(lbl)

                                m += 1

                        End Select

                    End If

                ' Manual adds nothing, so m stays at 8.5, and the summary box closes at the
                ' truncated row 8, right under the three fixed rows.
                Case Is = "Manual"

                ' Reach rows: inflow and section type on 8.5, length and slope on 9.5, then the
                ' two geometry rows for sections other than known x/m, and finally the two
                ' rating-curve rows.
                Case Is = "Reach"

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "Inflow Hydrograph"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        ' The inflow is shown as its number, then the name found at
                        ' HydName(InflowA). An index outside HydName raises an exception, which
                        ' ends the report in the Catch.
                        .Content = "= " + Format(InflowA(HydNo), "#0") + " - " + HydName(InflowA(HydNo))
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)


                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "Section Type"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "= " + ReachType(HydNo)
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    m += 1
                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "Reach Length"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        ' Cl is the reach length, rounded to whole units with "0", so 1250.6
                        ' prints "1251".
                        .Content = "= " + Format(Cl(HydNo), "0") + " " + UnitFeet
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "Channel Slope"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        ' A known x/m reach has no channel geometry, so the slope shows n/a and
                        ' the geometry rows below are skipped.
                        If ReachType(HydNo) = "Known x/m" Then
                            .Content = "= n/a"
                        Else
                            ' BS holds the basin slope for runoff types, and here the channel
                            ' slope, both in percent.
                            .Content = "= " + Format(BS(HydNo), "0.00#") + " %"
                        End If
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    m += 1
                    If ReachType(HydNo) <> "Known x/m" Then
                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "Manning's n"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            ' ReachNv prints with exactly three decimals, so 0.013 prints "0.013"
                            ' and 0.1 prints "0.100".
                            .Content = "= " + Format(ReachNv(HydNo), "0.000")
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            ' Hyl holds the hydraulic length for runoff types, but for a reach it
                            ' holds the pipe diameter or the bottom width.
                            If ReachType(HydNo) = "Circular" Then
                                .Content = "Pipe Diameter"
                            Else
                                .Content = "Bottom Width"
                            End If

                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            ' UnitFormat is a format pattern kept outside this method. The same
                            ' pattern formats widths, side slopes, depths, velocities and pond
                            ' elevations in this report, so changing it affects all of them.
                            .Content = "= " + Format(Hyl(HydNo), UnitFormat) + " " + UnitFeet
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        m += 1
                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "Side Slope (h:v)"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            If ReachType(HydNo) = "Circular" Then
                                .Content = "= n/a"
                            Else
                                ' Side slope is shown as a ratio to 1, so Cv = 2 prints "2:1" with
                                ' the digits UnitFormat allows. A circular section prints n/a
                                ' because it has no side slope.
                                .Content = "= " + Format(Cv(HydNo), UnitFormat) + ":1"
                            End If
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "Maximum Depth"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            ' AR holds the drainage area for runoff types, but for a reach it
                            ' holds the maximum depth. The depth is shown only for non-circular,
                            ' non-triangular sections routed by Modified Att-Kin.
                            If ReachType(HydNo) = "Circular" Or ReachType(HydNo) = "Triangular" Or ReachMethod(HydNo) <> "Modified Att-Kin" Then
                                .Content = "= n/a"
                            Else
                                .Content = "= " + Format(AR(HydNo), UnitFormat) + " " + UnitFeet
                            End If
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        m += 1
                    End If

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "Rating Curve X"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        ' ReachX and ReachM print with three decimals for every section type,
                        ' including known x/m, where they are the only routing data shown.
                        .Content = "= " + Format(ReachX(HydNo), "0.000")
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "Average Velocity"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        ' AveVelocity is indexed by frequency like the peaks, so the velocity
                        ' shown follows FIndex. UnitVel supplies its unit.
                        .Content = "= " + Format(AveVelocity(HydNo, FIndex), UnitFormat) + " " + UnitVel
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    m += 1

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "Rating Curve m"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "= " + Format(ReachM(HydNo), "0.000")
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "Routing Coeff."
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        ' The routing coefficient applies only to Modified Att-Kin; other reach
                        ' methods show n/a.
                        If ReachMethod(HydNo) <> "Modified Att-Kin" Then
                            .Content = "= n/a"
                        Else
                            ' "0.000#" prints three or four decimals, so 0.25 becomes "0.250" and
                            ' 0.12346 becomes "0.1235".
                            .Content = "= " + Format(Rcf(HydNo, FIndex), "0.000#")
                        End If
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    m += 1

                    ' Names the reach method in the footnote row, for example "Modified Att-Kin
                    ' routing method".
                    PreFlowLabel = ReachMethod(HydNo) + " routing method"

                Case Is = "Pond Route"

                    ' A single pond shows its inflow, the pond's peak elevation and storage, and
                    ' the routing option rows.
                    If Not PondConnect(HydNo) Then
                        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                        'Inflow Hydrograph
                        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "Inflow Hydrograph"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            ' The inflow row matches the Reach and diversion layout: the number,
                            ' then the name from HydName at that index.
                            .Content = "= " + Format(InflowA(HydNo), "#0") + " - " + HydName(InflowA(HydNo))
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                        'Upstream Detention Pond Elevation
                        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "Max. Elevation"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            ' Mel is the peak pond elevation for this frequency. For
                            ' interconnected ponds the same array holds the lower pond's value,
                            ' shown in the right column.
                            .Content = "= " + Format(Mel(HydNo, FIndex), UnitFormat) + " " + UnitFeet
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                        'Upstream Detention Pond Storage
                        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                        m += 1
                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "Pond Name"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            ' Rn gives the pond index for this hydrograph, and Rv gives that
                            ' pond's name. Either index out of range raises an exception that is
                            ' caught at the end of the method.
                            .Content = "= " + Rv(Rn(HydNo))
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            .Content = "Max. Storage"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 14
                            ' Mstor is the peak storage at this frequency, formatted by FormatVol
                            ' like the other volumes on the page.
                            .Content = "= " + Format(Mstor(HydNo, FIndex), FormatVol(Mstor(HydNo, FIndex))) + " " + UnitVol
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        ' Option 1 adds no row. Options 2 and 3 each add one row showing the
                        ' option and its elevation.
                        Select Case RoutOpt(HydNo)
                            Case Is = 1
                            Case Is = 2
                                m += 1
                                lbl = New Label
                                With lbl
                                    .Foreground = Brushes.Black
                                    .FontFamily = New FontFamily("Arial")
                                    .FontSize = 14
                                    .Content = "Routing Option"
                                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    Dim size As Size = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                                End With
                                myCanvas.Children.Add(lbl)

                                lbl = New Label
                                With lbl
                                    .Foreground = Brushes.Black
                                    .FontFamily = New FontFamily("Arial")
                                    .FontSize = 14
                                    .Content = "= Wet Pond"
                                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    Dim size As Size = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                                End With
                                myCanvas.Children.Add(lbl)

                                lbl = New Label
                                With lbl
                                    .Foreground = Brushes.Black
                                    .FontFamily = New FontFamily("Arial")
                                    .FontSize = 14
                                    .Content = "Wet Pond Elevation"
                                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    Dim size As Size = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                                End With
                                myCanvas.Children.Add(lbl)

                                lbl = New Label
                                With lbl
                                    .Foreground = Brushes.Black
                                    .FontFamily = New FontFamily("Arial")
                                    .FontSize = 14
                                    ' The wet pond elevation is read from the pond's elevation
                                    ' table at index StartElev, not stored as an elevation.
                                    .Content = "= " + Format(Ele(StartElev(HydNo), Rn(HydNo)), UnitFormat) + " " + UnitFeet
                                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    Dim size As Size = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                                End With
                                myCanvas.Children.Add(lbl)

                            Case Is = 3
                                m += 1
                                lbl = New Label
                                With lbl
                                    .Foreground = Brushes.Black
                                    .FontFamily = New FontFamily("Arial")
                                    .FontSize = 14
                                    .Content = "Routing Option"
                                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    Dim size As Size = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                                End With
                                myCanvas.Children.Add(lbl)

                                lbl = New Label
                                With lbl
                                    .Foreground = Brushes.Black
                                    .FontFamily = New FontFamily("Arial")
                                    .FontSize = 14
                                    .Content = "= Fixed Tailwater"
                                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    Dim size As Size = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                                End With
                                myCanvas.Children.Add(lbl)

                                lbl = New Label
                                With lbl
                                    .Foreground = Brushes.Black
                                    .FontFamily = New FontFamily("Arial")
                                    .FontSize = 14
                                    .Content = "Tailwater Elevation"
                                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    Dim size As Size = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                                End With
                                myCanvas.Children.Add(lbl)

                                lbl = New Label
                                With lbl
                                    .Foreground = Brushes.Black
                                    .FontFamily = New FontFamily("Arial")
                                    .FontSize = 14
                                    ' FPFixedTW holds the fixed tailwater elevation for each
                                    ' hydrograph and frequency, printed with UnitFormat and
                                    ' UnitFeet.
                                    .Content = "= " + Format(FPFixedTW(HydNo, FIndex), UnitFormat) + " " + UnitFeet
                                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    Dim size As Size = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                                End With
                                myCanvas.Children.Add(lbl)
                        End Select
                        ' Closes the last pond row so the footnote and frame start below it.
                        m += 1
                        ' The footnote names the single-pond routing method, and the detention
                        ' note computed next goes on the right of the same row.
                        PreFlowLabel = "Pond Routing by Storage Indication Method"

                        fl = ""
                        Dim avgTcTp As Single
                        ' Detention time is the shift, in minutes, between the centres of mass of
                        ' this outflow and of its inflow hydrograph. Above 60 it is shown in
                        ' hours, for example 95 becomes 1.58 hrs. From just over 0 to 60 it is
                        ' shown in whole minutes. Zero or a negative value produces no note.
                        avgTcTp = CenterOfMass(HydNo, FIndex, 0) - CenterOfMass(InflowA(HydNo), FIndex, 0)
                        If avgTcTp > 60 Then
                            avgTcTp = avgTcTp / 60
                            fl = "Center of mass detention time = " & Format(avgTcTp, "0.00") & " hrs"
                        Else
                            If avgTcTp > 0 Then
                                fl = "Center of mass detention time = " & Format(avgTcTp, "0") & " min"
                            End If
                        End If

                    Else
                        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                        'PONd ROUTING
                        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                        If True Then

                            ' Interconnected layout: the left column describes the upper pond (Rn,
                            ' InMEL, InMSTOR) and the right column the lower pond (LowerRn, Mel,
                            ' Mstor).
                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial Bold")
                                .FontSize = 14
                                .Content = "Upper Pond"
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)

                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial Bold")
                                .FontSize = 14
                                .Content = "Lower Pond"
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)

                            m += 1
                            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                            'Detention Pond Storage
                            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                .Content = "Pond Name"
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)

                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                ' The left column uses Rn for the upper pond's name and the right
                                ' column uses LowerRn for the lower pond's name. Both are read
                                ' from the same Rv list.
                                .Content = "= " + Rv(Rn(HydNo))
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)

                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                .Content = "Pond Name"
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)

                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                .Content = "= " + Rv(LowerRn(HydNo))
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)

                            m += 1
                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                .Content = "Inflow Hyd"
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)
                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                ' CStr writes the inflow number plainly, where the single-pond
                                ' branch uses Format with "#0". For whole numbers both give the
                                ' same digits.
                                .Content = "= " + CStr(InflowA(HydNo)) + " - " + HydName(InflowA(HydNo))
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)

                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                .Content = "Addnl Inflow Hyd"
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)
                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                ' An InflowB of 0 means there is no additional inflow, so HydName
                                ' is not read for it.
                                If InflowB(HydNo) = 0 Then
                                    .Content = "= None"
                                Else
                                    .Content = "= " + CStr(InflowB(HydNo)) + " - " + HydName(InflowB(HydNo))
                                End If
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)

                            m += 1
                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                .Content = "Max. Elevation"
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)

                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                ' InMEL and InMSTOR hold the upper pond's peak elevation and
                                ' storage. Mel and Mstor in the right column hold the lower
                                ' pond's, the same arrays a single pond reports.
                                .Content = "= " + Format(InMEL(HydNo, FIndex), UnitFormat) + " " + UnitFeet
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)
                            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                            'Detention Pond Storage
                            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                .Content = "Max. Elevation"
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)

                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                .Content = "= " + Format(Mel(HydNo, FIndex), UnitFormat) + " " + UnitFeet
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)

                            m += 1
                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                .Content = "Max. Storage"
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)

                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                .Content = "= " + Format(InMSTOR(HydNo, FIndex), FormatVol(InMSTOR(HydNo, FIndex))) + " " + UnitVol
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)
                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                .Content = "Max. Storage"
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)

                            lbl = New Label
                            With lbl
                                .Foreground = Brushes.Black
                                .FontFamily = New FontFamily("Arial")
                                .FontSize = 14
                                .Content = "= " + Format(Mstor(HydNo, FIndex), FormatVol(Mstor(HydNo, FIndex))) + " " + UnitVol
                                .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                Dim size As Size = lbl.DesiredSize
                                Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                                Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                            End With
                            myCanvas.Children.Add(lbl)
                            ' After the storage row m points to 13.5. That matches the n of 7 set
                            ' for interconnected ponds, whose last shaded row is 12.5.
                            m += 1

                            ' The asterisk matches the "(i)*" marker on the type row. fl is
                            ' cleared so no detention note is printed for interconnected ponds.
                            PreFlowLabel = "*Interconnected Pond Routing by Storage Indication Method."
                            fl = ""
                        End If
                    End If

                ' A junction fills one row: the numbers of its contributing runoff inputs on the
                ' left and the total of their areas on the right.
                Case "Junction"
                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "Inflow Hydrographs"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    Dim AreaSum As Single = 0
                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "= "
                        ' Only hydrographs numbered below HydNo are checked. Only selected inputs
                        ' of a runoff type, the ones with a drainage area, are listed and added to
                        ' the area. Other selected inputs, such as routed hydrographs, appear in
                        ' neither.
                        For Y = 1 To HydNo - 1
                            If ComboSel(HydNo, Y) And (HydType(Y) = "NRCS Runoff" Or HydType(Y) = "Rational" Or HydType(Y) = "Mod Rational" Or HydType(Y) = "Malcom") Then
                                AreaSum += AR(Y)
                                .Content = .Content & Format(Y, "#0") & ", "
                            End If
                        Next Y
                        ' Content starts with "= ", so it is never empty. Cutting the last two
                        ' characters drops the trailing ", ", so "= 2, 5, " becomes "= 2, 5". With
                        ' no qualifying inputs the cut removes the "= " itself and the label is
                        ' blank.
                        If .Content <> "" Then
                            .Content = Microsoft.VisualBasic.Left(.Content, Len(.Content) - 2)
                        End If
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "Total Contrib. Area"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        ' With no qualifying inputs AreaSum stays 0, so the right cell prints "=
                        ' 0.0" while the left value cell is blank.
                        .Content = "= " + Format(AreaSum, "0.0##") + " " + UnitAcre
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)
                    m += 1

                ' A diversion fills two rows: inflow and method name on 8.5, then companion
                ' hydrograph and method setting on 9.5.
                Case "Diversion1", "Diversion2"
                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "Inflow Hydrograph"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "= " + Format(InflowA(HydNo), "#0") + " - " + HydName(InflowA(HydNo))
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "Diversion Method"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    Dim txt As String = ""
                    Dim txt2 As String = ""
                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        ' Method codes 1 to 4 set the method name in txt and its setting in txt2.
                        ' Any other code leaves txt empty and txt2 as "= ". Outlet codes 1 to 10
                        ' name the structure; any other code leaves the value blank.
                        Select Case DivertMethod(HydNo)
                            Case Is = 1
                                txt = "Constant Q"
                                ' Constant Q uses the flow format and unit. Flow Ratio prints with
                                ' one or two decimals, so 0.5 gives "0.5". 1st Flush Vol uses the
                                ' volume format and unit.
                                txt2 = Format(DivertQ(HydNo), FormatQ(DivertQ(HydNo))) + " " + UnitQ
                            Case Is = 2
                                txt = "Flow Ratio"
                                txt2 = Format(DivertRatio(HydNo), "0.0#")
                            Case Is = 3
                                txt = "1st Flush Vol"
                                txt2 = Format(DivertVol(HydNo), FormatVol(DivertVol(HydNo))) + " " + UnitVol
                            Case Is = 4
                                txt = "Pond Outlet"
                                Select Case DivertStruct(HydNo)
                                    Case Is = 1 : txt2 = "Culvert"
                                    Case Is = 2 : txt2 = "Orifice 1"
                                    Case Is = 3 : txt2 = "Orifice 2"
                                    Case Is = 4 : txt2 = "Orifice 3"
                                    Case Is = 5 : txt2 = "Weir 1"
                                    Case Is = 6 : txt2 = "Weir 2"
                                    Case Is = 7 : txt2 = "Weir 3"
                                    Case Is = 8 : txt2 = "User"
                                    Case Is = 9 : txt2 = "Exfiltration"
                                    Case Is = 10 : txt2 = "Perf Riser"
                                End Select
                        End Select
                        ' The method name is shown in the right column of the first row, and again
                        ' with its setting in the second row.
                        txt2 = "= " + txt2
                        .Content = "= " + txt
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)
                    m += 1

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = "Companion Hyd"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        ' The two halves of a diversion are adjacent numbers: Diversion1 points
                        ' forward to HydNo + 1, and Diversion2 points back to HydNo - 1.
                        If HydType(HydNo) = "Diversion1" Then
                            .Content = "= " + Format(HydNo + 1, "#0") + " - " + HydName(HydNo + 1)
                        Else
                            .Content = "= " + Format(HydNo - 1, "#0") + " - " + HydName(HydNo - 1)
                        End If
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 6 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = txt
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 19 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 14
                        .Content = txt2
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)
                    m += 1

                ' A type named in none of the cases adds no rows, so m stays at 8.5 and the box
                ' closes at row 8, as for Manual.
                Case Else
            End Select

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Vertical Lines
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            gridLines = New Path
            With gridLines
                .Stroke = Brushes.Black
                .StrokeThickness = 1
                sData = ""
                ' Fix(m) lands on the lower edge of the last summary row. Rows are centred on half
                ' rows, so with m = 12.5 the last row sits at 11.5, spans 11 to 12, and the box
                ' closes at 12. A second box runs from there to the bottom margin and holds the
                ' worksheet, the notes and the chart.
                X1 = MarginL : Y1 = MarginT + 5 * _gridScale : X2 = X1 + 30 * _gridScale : Y2 = MarginT + Fix(m) * _gridScale
                sData = sData & " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                sData = sData & " H " & X2.ToString(CultureInfo.InvariantCulture)
                sData = sData & " V " & Y2.ToString(CultureInfo.InvariantCulture)
                sData = sData & " H " & X1.ToString(CultureInfo.InvariantCulture)
                sData = sData & " V " & Y1.ToString(CultureInfo.InvariantCulture)

                ' The lower box starts where the summary box ends and runs to the bottom margin.
                ' It shares the upper box's bottom edge, so the second subpath draws only the
                ' left, bottom and right sides.
                Y1 = Y2 : Y2 = myCanvas.Height - MarginB
                sData = sData & " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                sData = sData & " V " & Y2.ToString(CultureInfo.InvariantCulture)
                sData = sData & " H " & X2.ToString(CultureInfo.InvariantCulture)
                sData = sData & " V " & Y1.ToString(CultureInfo.InvariantCulture)
                .Data = Geometry.Parse(sData)
            End With
            myCanvas.Children.Add(gridLines)

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Contributin Area Composite Worksheet
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If compFlag Then
                lbl = New Label
                With lbl
                    .Foreground = Brushes.Black
                    .FontFamily = New FontFamily("Arial Bold")
                    .FontSize = 10
                    If HydType(HydNo) = "NRCS Runoff" Then
                        .Content = "* Composite CN Worksheet"
                    Else
                        .Content = "* Composite C Worksheet"
                    End If

                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim size As Size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                End With
                myCanvas.Children.Add(lbl)
                ' The title takes 0.75 of a row, and each header line and entry then takes 0.5.
                ' That keeps a two-entry worksheet within about three rows below the summary box.
                m += 0.75


                ' NRCS labels the coefficient column CN. Rational, Mod Rational and Malcom label
                ' it C. Otherwise the two header sets are identical, with columns at 0.25, 2.25
                ' and 4.25.
                If HydType(HydNo) = "NRCS Runoff" Then
                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 8
                        .Content = "AREA (" + UnitAcre + ")"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 8
                        .Content = "CN"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 2.25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 8
                        .Content = "DESCRIPTION"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 4.25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    m += 0.5
                Else
                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 8
                        .Content = "AREA (" + UnitAcre + ")"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 8
                        .Content = "C"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 2.25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    lbl = New Label
                    With lbl
                        .Foreground = Brushes.Black
                        .FontFamily = New FontFamily("Arial")
                        .FontSize = 8
                        .Content = "DESCRIPTION"
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 4.25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    m += 0.5
                End If
                ' Uses the same test as compFlag, so every entry that raised the asterisk is
                ' listed, and entries with a zero area or coefficient are skipped.
                For X = 1 To MaxComposite
                    If CompA(HydNo, X) > 0 And CompCN(HydNo, X) > 0 Then
                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 8
                            ' Each listed entry prints its area with "0.0##" and its coefficient
                            ' with two decimals, so an area of 1.5 with CN 98 prints "1.5" and
                            ' "98.00".
                            .Content = Format(CompA(HydNo, X), "0.0##")
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 8
                            .Content = Format(CompCN(HydNo, X), "0.00")
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 2.25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        lbl = New Label
                        With lbl
                            .Foreground = Brushes.Black
                            .FontFamily = New FontFamily("Arial")
                            .FontSize = 8
                            .Content = CompDesc(HydNo, X)
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 4.25 * _gridScale)
                        End With
                        myCanvas.Children.Add(lbl)

                        m += 0.5
                    End If
                Next X
                ' Totals row: the hydrograph's own area and coefficient, in bold, under the area
                ' and coefficient columns.
                lbl = New Label
                With lbl
                    .Foreground = Brushes.Black
                    .FontFamily = New FontFamily("Arial Bold")
                    .FontSize = 8
                    ' The totals row uses AR and CN of the hydrograph itself, not a sum of the
                    ' entries above, so it shows whatever area and coefficient are stored for the
                    ' hydrograph.
                    .Content = Format(AR(HydNo), "0.0##")
                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim size As Size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                End With
                myCanvas.Children.Add(lbl)

                lbl = New Label
                With lbl
                    .Foreground = Brushes.Black
                    .FontFamily = New FontFamily("Arial Bold")
                    .FontSize = 8
                    .Content = Format(CN(HydNo), "0.00")
                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim size As Size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 2.25 * _gridScale)
                End With
                myCanvas.Children.Add(lbl)


                lbl = New Label
                With lbl
                    .Foreground = Brushes.Black
                    .FontFamily = New FontFamily("Arial")
                    .FontSize = 8
                    ' The method note applies only to NRCS. Other types get an empty label in that
                    ' cell.
                    If HydType(HydNo) = "NRCS Runoff" Then
                        If UseWeightedVol(HydNo) Then
                            .Content = "Weighted Volume Method Employed"
                        Else
                            .Content = "Weighted CN Method Employed"
                        End If
                    Else
                        .Content = ""
                    End If

                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim size As Size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 4.25 * _gridScale)
                End With
                myCanvas.Children.Add(lbl)

                m += 0.35

                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                'Horizontal grid line at bottom of composite CN worksheet
                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                gridLines = New Path
                With gridLines
                    .Stroke = Brushes.Black
                    .StrokeThickness = 1
                    sData = ""
                    ' The closing rule sits at m after the 0.35 step and spans the same 30 units
                    ' as the frames, separating the worksheet from the footnote and chart below.
                    X1 = MarginL : X2 = X1 + 30 * _gridScale : Y1 = MarginT + m * _gridScale
                    sData = sData & " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                    sData = sData & " H " & X2.ToString(CultureInfo.InvariantCulture)
                    .Data = Geometry.Parse(sData)
                End With
                myCanvas.Children.Add(gridLines)


                ' Returns m to a whole row one step past the worksheet. Example: starting at 12.5,
                ' + 0.75 + 0.5 for headers + 2 × 0.5 for two entries + 0.35 gives 15.1, which
                ' becomes 16.
                m = Fix(m) + 1
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Tc Note for Tc 'User' Method
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If HydType(HydNo) = "NRCS Runoff" And TcMethod(HydNo) = "User" And Not compFlag Then
                ' Neither NRCS nor a diversion sets a footnote, so this step only moves the chart
                ' top or the table start. For example, an NRCS hydrograph with User Tc and no
                ' worksheet ending at 12.5 moves to 13, and a diversion at 10.5 moves to 11.
                m = Fix(m) + 1
            ElseIf HydType(HydNo) = "Diversion1" Or HydType(HydNo) = "Diversion2" Then
                m = Fix(m) + 1
            End If

            ' PreFlowLabel goes at the left margin and fl is right-aligned on the same row. Both
            ' labels are added even if one is empty.
            If PreFlowLabel <> "" Or fl <> "" Then
                ' The footnote row is centred on m, then m advances one row so that the chart or
                ' table starts below it. For example, a single pond ending at 10.5 prints its
                ' footnote there and leaves m at 11.5.
                lbl = New Label
                With lbl
                    .Foreground = Brushes.Black
                    .FontFamily = New FontFamily("Arial Italic")
                    .FontSize = 10
                    .Content = PreFlowLabel
                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim size As Size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                End With
                myCanvas.Children.Add(lbl)

                lbl = New Label
                With lbl
                    .Foreground = Brushes.Black
                    .FontFamily = New FontFamily("Arial Italic")
                    .FontSize = 10
                    .Content = fl
                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim size As Size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + m * _gridScale - size.Height * 0.5)
                    ' fl is right-aligned with its right edge a quarter unit inside the right
                    ' margin, the opposite offset from the header labels, which overhang it.
                    Canvas.SetLeft(lbl, myCanvas.Width - MarginR - size.Width - 0.25 * _gridScale)
                End With
                myCanvas.Children.Add(lbl)
                m += 1
            End If

            ' When the chart is drawn, or no table follows, the summary page is saved after the
            ' chart block. Otherwise the summary canvas stays open and is saved with the first
            ' discharge table page, which reuses it.
            If Report.Graphic Then
                Dim TmpY As Single = m + 1
                ''~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                ''Create Hydrograph
                ''~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                HydroLegend = New C1ChartLegend
                ' HydroChart and HydroLegend are fields given new objects on each report, so a
                ' chart already placed on an earlier page keeps its own instance.
                HydroChart = New C1Chart
                ' The chart starts a quarter unit right of MarginL, and its width is shortened by
                ' half a unit, so its right edge sits a quarter unit inside the right margin.
                HydroChart.Width = myCanvas.Width - MarginR - MarginL - _gridScale * 0.5
                ' The chart fills everything from row m + 1 to the bottom margin. Its top works
                ' out to MarginT + (m + 0.5) * _gridScale, which is half a row below the last
                ' summary line. Example: m = 13 puts the top at row 13.5.
                HydroChart.Height = myCanvas.Height - MarginT - MarginB - TmpY * _gridScale
                Canvas.SetLeft(HydroChart, MarginL + 0.25 * _gridScale)
                Canvas.SetTop(HydroChart, myCanvas.Height - HydroChart.Height - MarginB - 0.5 * _gridScale)
                ' PlotHyd runs after the chart has its size and position and before the legend and
                ' chart join the canvas. It is given the same hydrograph and frequency that the
                ' summary rows show.
                PlotHyd(HydNo, FIndex)

                ' The legend is docked to the bottom, centred and laid out horizontally, then
                ' added as a child of the chart rather than of the canvas.
                DockPanel.SetDock(HydroLegend, Dock.Bottom)
                HydroLegend.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
                HydroLegend.Orientation = System.Windows.Controls.Orientation.Horizontal

                HydroChart.Children.Add(HydroLegend)

                myCanvas.Children.Add(HydroChart)

                'report Qp value below the figure
                TmpY = myCanvas.Height - HydroChart.Height - MarginB - 0.5 * _gridScale
                lbl = New Label
                With lbl
                    .Foreground = Brushes.Black
                    .FontFamily = New FontFamily("Arial Bold")
                    .FontSize = 16
                    .Content = "Qp = " + Format(Qpk(HydNo, FIndex), FormatQ(Qpk(HydNo, FIndex))) + " " + UnitQ
                    .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim size As Size = lbl.DesiredSize
                    ' Setting the top three quarters of the label's height above the chart's top
                    ' leaves the lower quarter over the chart edge. The left offset centres the
                    ' text on the chart's horizontal midpoint.
                    Canvas.SetTop(lbl, TmpY - size.Height * 0.75)
                    Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale + HydroChart.Width * 0.5 - size.Width * 0.5)
                End With
                myCanvas.Children.Add(lbl)

            End If
            If Report.Graphic Or Not Report.Numeric Then
                ' The chart page is closed here, so m drops to 0. The sizing below then treats
                ' every table page as a full page of 36 rows, and the page loop resets m to 1 on
                ' each new canvas.
                m = 0
                ' The page number is Report.Prefix plus PageNo. "##0" always prints at least one
                ' digit, so page 7 prints as the prefix followed by "7".
                If Report.PageNos Then
                    lbl = New Label
                    With lbl
                        .FontFamily = New FontFamily("Arial Bold")
                        .FontSize = 12
                        .Content = Report.Prefix & Format(PageNo, "##0")
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        ' The page number sits at row 40.5, centred on column 15, the middle of
                        ' the 30-unit frame.
                        Canvas.SetTop(lbl, MarginT + 40.5 * _gridScale - size.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 15 * _gridScale - size.Width * 0.5)
                    End With
                    myCanvas.Children.Add(lbl)
                End If
                ' The watermark is added after all other content on this canvas, so when the
                ' registration setting is False it is drawn over everything else on the page.
                If My.Settings.IsReg = False Then AddWatermark(myCanvas)

                ' A FixedPage has to be wrapped in a PageContent before it can join a fixed
                ' document. pagecounter is incremented before the ReDim, so this method never
                ' fills index 0 of savedpagecontent.
                Dim pastecontent = New PageContent
                DirectCast(pastecontent, IAddChild).AddChild(Page)
                pagecounter += 1
                ReDim Preserve savedpagecontent(pagecounter)
                savedpagecontent(pagecounter) = pastecontent
                ' PageNo is the printed page number, counted separately from pagecounter.
                PageNo += 1
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Print Discharge Table
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If Report.Numeric Then
                ' The summary usually leaves m on a half row such as 12.5. CInt rounds halves to
                ' even, so 12.5 becomes 12 and 13.5 becomes 14. The table header, rules and data
                ' rows are then laid out from that whole-row offset.
                m = CInt(m)
                ' i counts table pages from 1 to iMax. iMax starts at 1 and is recomputed below
                ' from the number of points to print.
                Dim i As Integer = 0
                Dim iMax As Integer = 1
                Dim q1 As Single
                Dim p As Integer
                Dim Row As Integer
                ' PtCheck is declared here rather than by the For statement, so its final value
                ' survives the loop and feeds the choice of time unit.
                Dim PtCheck As Integer
                ' Finds the first point after the peak where the flow has ended. For Rational, Mod
                ' Rational and Manual that means exactly zero; for the other types it means below
                ' 0.5% of Qpk. If no point qualifies, the loop leaves PtCheck at Pts + 1. The
                ' result is used only to choose the time unit of the table.
                For PtCheck = 1 To Pts
                    Select Case HydType(HydNo)
                        Case Is = "Rational", "Mod Rational", "Manual"
                            If PtCheck * Dur > Tpk(HydNo, FIndex) And Hyd(PtCheck, HydNo, FIndex) = 0 Then Exit For
                        Case Else
                            If PtCheck * Dur > Tpk(HydNo, FIndex) And Hyd(PtCheck, HydNo, FIndex) < 0.005 * Qpk(HydNo, FIndex) Then Exit For
                    End Select
                Next PtCheck

                ' fmt becomes the unit text under every Time header, and timediv divides each
                ' printed time, so both must be chosen together.
                Dim fmt As String, timediv As Integer
                ' Point X lies at X * Dur minutes. Up to 2 hours of flow prints times in whole
                ' minutes, and anything longer prints them in hours. Example: Dur = 2 and PtCheck
                ' = 50 give 100 min, about 1.67 h, so minutes are used.
                Select Case PtCheck * Dur / 60
                    Case Is <= 2 : timediv = 1 : fmt = "(min)"
                    Case Else : timediv = 60 : fmt = "(hrs)"
                End Select

                Dim StartIndex As Integer = 0
                Dim PrintPts As Integer = 0
                ' Counts the sampled points (every PrintInt-th) whose flow exceeds QGThan percent
                ' of the peak, and records the first one. Example: QGThan = 1 and Qpk = 50 set the
                ' threshold at 0.5. Only the count and the first index are kept, so the table
                ' later prints a contiguous run of PrintPts sampled points starting at StartIndex.
                For X = 1 To Pts Step Report.PrintInt
                    If Hyd(X, HydNo, FIndex) > Report.QGThan * 0.01 * Qpk(HydNo, FIndex) Then
                        PrintPts += 1
                        If StartIndex = 0 Then StartIndex = X
                    End If
                Next X
                ' Holds the printed count at no more than Pts - 2 points.
                If PrintPts >= Pts - 2 Then PrintPts = Pts - 2
                ' iz is the number of points left over after the first page is full. A zero or
                ' negative value means everything fits on one page.
                Dim iz As Integer = 0
                ' Page count. The first page shares the summary when m > 0 and is sized as (37 -
                ' m) rows by 5 columns. Each later page holds 36 rows by 5 columns, or 180 points.
                ' Example: m = 14 and PrintPts = 400 give iz = 400 - 115 = 285, so iMax = 1 +
                ' Fix(285 / 180) + 1 = 3. With m = 0, after the chart page, the same 400 points
                ' give Fix(400 / 180) + 1 = 3.
                If m > 0 Then
                    iz = PrintPts - (37 - m) * 5
                    If iz <= 0 Then
                        iMax = 1
                    Else
                        iMax = 1 + Fix(iz / (36 * 5)) + 1
                    End If
                Else
                    iMax = Fix(PrintPts / (36 * 5)) + 1
                End If
                ' If no point beats the threshold, StartIndex is still 0, so printing starts at
                ' the first point.
                If StartIndex = 0 Then StartIndex = 1
                ' Last printed index. Example: StartIndex = 5, PrintPts = 100 and PrintInt = 2
                ' give 205. It is then held below Pts, so the final stored point is never printed.
                Dim EndIndex As Integer = StartIndex + PrintPts * Report.PrintInt
                If EndIndex >= Pts Then EndIndex = Pts - 1
                ' Each pass builds one table page. It starts a canvas if needed, then adds the
                ' bands, frame, headers and data cells, and finally the page number, watermark and
                ' the save into savedpagecontent.
                For i = 1 To iMax
                    ' And binds tighter than Or, so this reads as (i > 1 And Not Report.Graphic)
                    ' Or Report.Graphic. With the chart on, every table page starts a fresh canvas
                    ' at row 1. With the chart off, the first table page goes on below the
                    ' summary, on the canvas already built, and only the later pages get a new
                    ' canvas.
                    If i > 1 And Not Report.Graphic Or Report.Graphic Then
                        ' On a fresh canvas the title sits near row 1.5, the frame starts at row
                        ' 2, and data rows run from 4 to 39. Those are the 36 rows the page count
                        ' assumes for later pages.
                        m = 1
                        ' Each new table page repeats the summary page's setup with the same
                        ' PageDims, so all pages share one size.
                        MyReport.DocumentPaginator.PageSize = PageDims
                        Page = New FixedPage
                        Page.Width = PageDims.Width
                        Page.Height = PageDims.Height
                        myCanvas = New Canvas
                        myCanvas.Width = MyReport.DocumentPaginator.PageSize.Width
                        myCanvas.Height = MyReport.DocumentPaginator.PageSize.Height
                        Page.Children.Add(myCanvas)
                    End If

                    gridLines = New Path
                    With gridLines
                        .Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
                        .StrokeThickness = _gridScale
                        sData = ""
                        ' Data rows are centred from m + 3.5 downward. Bands at X + 0.5 for X = m
                        ' + 4, m + 6, … shade every second data row down to row 39.5. With m = 1
                        ' the bands fall on rows 5.5, 7.5 and so on up to 39.5.
                        For X = m + 4 To 39 Step 2
                            X1 = MarginL : Y1 = MarginT + (X + 0.5) * _gridScale : X2 = X1 + 30 * _gridScale
                            sData = sData & " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                            sData = sData & " H " & X2.ToString(CultureInfo.InvariantCulture)
                        Next X
                        .Data = Geometry.Parse(sData)
                    End With
                    myCanvas.Children.Add(gridLines)

                    gridLines = New Path
                    With gridLines
                        .Stroke = Brushes.Black
                        .StrokeThickness = 1
                        sData = ""
                        ' The table frame runs from row m + 1 to the bottom margin. Rules at m + 1
                        ' and m + 3 enclose the two-line header: names at m + 1.65 and units at m
                        ' + 2.25.
                        X1 = MarginL : X2 = X1 + 30 * _gridScale
                        ' The frame's top edge is at row m + 1. With m = 14 on a shared page, the
                        ' frame starts at row 15, the header fills rows 15 to 17, and data rows
                        ' run from 17 to 39, which is the 23 rows the page count gives for the
                        ' first page.
                        Y1 = MarginT + (m + 1) * _gridScale
                        Y2 = myCanvas.Height - MarginB
                        sData = sData & " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                        sData = sData & " V " & Y2.ToString(CultureInfo.InvariantCulture)
                        sData = sData & " H " & X2.ToString(CultureInfo.InvariantCulture)
                        sData = sData & " V " & Y1.ToString(CultureInfo.InvariantCulture)

                        X1 = MarginL : Y1 = MarginT + m * _gridScale : Y1 += 1 * _gridScale : X2 = X1 + 30 * _gridScale : Y2 = Y1
                        sData = sData & " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                        sData = sData & " H " & X2.ToString(CultureInfo.InvariantCulture)

                        Y1 += 2 * _gridScale
                        sData = sData & " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                        sData = sData & " H " & X2.ToString(CultureInfo.InvariantCulture)

                        ' Thin lines at 3, 9, 15, 21 and 27 grid units split each pair into Time
                        ' and Outflow. The heavy lines at 6, 12, 18 and 24 separate the five
                        ' pairs, so each pair is 6 units wide.
                        For X = 1 To 9 Step 2
                            X1 = MarginL + 3 * _gridScale * X
                            Y1 = MarginT + (m + 1) * _gridScale
                            Y2 = myCanvas.Height - MarginB
                            sData = sData & " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                            sData = sData & " V " & Y2.ToString(CultureInfo.InvariantCulture)
                        Next X
                        .Data = Geometry.Parse(sData)
                    End With
                    myCanvas.Children.Add(gridLines)


                    gridLines = New Path
                    With gridLines
                        .Stroke = Brushes.Black
                        .StrokeThickness = 2
                        sData = ""
                        For X = 2 To 8 Step 2
                            X1 = MarginL + 3 * _gridScale * X
                            Y1 = MarginT + (m + 1) * _gridScale
                            Y2 = myCanvas.Height - MarginB
                            sData = sData & " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                            sData = sData & " V " & Y2.ToString(CultureInfo.InvariantCulture)
                        Next X
                        .Data = Geometry.Parse(sData)
                    End With
                    myCanvas.Children.Add(gridLines)

                    lbl = New Label
                    ' Continuation pages use a bold italic "cont'd" title at m + 0.35. The first
                    ' table page uses a plain bold title at m + 0.5.
                    If i > 1 Then
                        With lbl
                            .FontFamily = New FontFamily("Arial Bold Italic")
                            .FontSize = 14
                            .Content = "Hydrograph Discharge Table, cont'd"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + (m + 0.35) * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL)
                        End With
                    Else
                        With lbl
                            .FontFamily = New FontFamily("Arial Bold")
                            .FontSize = 14
                            .Content = "Hydrograph Discharge Table"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + (m + 0.5) * _gridScale - size.Height * 0.5)
                            ' Inside this branch i is always 1, so the test depends on
                            ' Report.Graphic alone. On a fresh chart-mode page the title sits at
                            ' the margin, and on a page shared with the summary it is inset a
                            ' quarter unit.
                            If Report.Graphic And i = 1 Then
                                Canvas.SetLeft(lbl, MarginL)
                            Else
                                Canvas.SetLeft(lbl, MarginL + 0.25 * _gridScale)
                            End If
                        End With
                    End If
                    myCanvas.Children.Add(lbl)

                    ' When the chart is off, the first table page shares the summary page, which
                    ' already shows the hydrograph name in its header. So the name is repeated
                    ' only on chart pages and continuation pages.
                    If Report.Graphic Or i > 1 Then
                        lbl = New Label
                        With lbl
                            .FontFamily = New FontFamily("Arial Bold Italic")
                            .FontSize = 14
                            .Content = HydName(HydNo)
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + (m + 0.35) * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 30 * _gridScale - size.Width)
                        End With
                        myCanvas.Children.Add(lbl)
                    End If

                    lbl = New Label
                    With lbl
                        .FontFamily = New FontFamily("Arial Italic")
                        .FontSize = 8
                        ' QGThan and PrintInt are repeated in the footnote on every page, so the
                        ' sampling rule is stated next to the numbers it produced.
                        .Content = "Printed values > " + Format(Report.QGThan, "0.##") + "% of Qpeak. nth-point print interval = " + Format(Report.PrintInt, "0")
                        .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim size As Size = lbl.DesiredSize
                        ' The footnote sits just below the bottom margin, outside the table frame.
                        Canvas.SetTop(lbl, myCanvas.Height - MarginB)
                        Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
                    End With
                    myCanvas.Children.Add(lbl)

                    ' Time cells are centred at 1.5, 7.5, 13.5, 19.5 and 25.5 units, and Outflow
                    ' cells sit 3 units to the right of each. They must stay in step with the
                    ' column lines drawn above.
                    For X = 1 To 10 Step 2
                        lbl = New Label
                        With lbl
                            .FontFamily = New FontFamily("Arial Bold")
                            .FontSize = 10
                            .Content = "Time"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + (m + 1.65) * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL - 1.5 * _gridScale + 3 * X * _gridScale - size.Width * 0.5)
                        End With
                        myCanvas.Children.Add(lbl)
                    Next X
                    For X = 1 To 10 Step 2
                        lbl = New Label
                        With lbl
                            .FontFamily = New FontFamily("Arial Bold")
                            .FontSize = 10
                            .Content = "Outflow"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + (m + 1.65) * _gridScale - size.Height * 0.5)
                            ' Outflow headers are centred at 4.5, 10.5, 16.5, 22.5 and 28.5 units,
                            ' halfway between each thin line and the next heavy line or frame
                            ' edge.
                            Canvas.SetLeft(lbl, MarginL + 1.5 * _gridScale + 3 * X * _gridScale - size.Width * 0.5)
                        End With
                        myCanvas.Children.Add(lbl)
                    Next X
                    For X = 1 To 10 Step 2
                        lbl = New Label
                        With lbl
                            .FontFamily = New FontFamily("Arial Bold")
                            .FontSize = 10
                            .Content = fmt
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            ' The second header line sits at m + 2.25 and carries the time unit
                            ' chosen earlier and the flow unit, so both columns say what their
                            ' numbers mean.
                            Canvas.SetTop(lbl, MarginT + (m + 2.25) * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL - 1.5 * _gridScale + 3 * X * _gridScale - size.Width * 0.5)
                        End With
                        myCanvas.Children.Add(lbl)
                    Next X
                    For X = 1 To 10 Step 2
                        lbl = New Label
                        With lbl
                            .FontFamily = New FontFamily("Arial Bold")
                            .FontSize = 10
                            .Content = "(" & UnitQ & ")"
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + (m + 2.25) * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 1.5 * _gridScale + 3 * X * _gridScale - size.Width * 0.5)
                        End With
                        myCanvas.Children.Add(lbl)
                    Next X

                    ' q1 records the index whose time equals Tpk, and that row prints in bold. It
                    ' is reset on every page. X starts one interval before StartIndex because each
                    ' row adds PrintInt before printing.
                    q1 = 0
                    X = StartIndex - Report.PrintInt
                    ' The table fills column-major: it runs down rows m + 3 to 39 of one
                    ' Time/Outflow pair, then moves to the next of the five pairs.
                    For p = 1 To 10 Step 2
                        ' The inner loop runs rows m + 3 to 39, and the outer loop steps p over 1,
                        ' 3, 5, 7 and 9. Each p picks the Time/Outflow pair whose cells are
                        ' centred at 3p - 1.5 and 3p + 1.5 units.
                        For Row = m + 3 To 39
                            X = X + Report.PrintInt

                            ' X * Dur is the sample time in minutes, compared with Tpk for exact
                            ' equality. Only a sampled time equal to Tpk gets the bold marking.
                            If X * Dur = Tpk(HydNo, FIndex) Then q1 = X

                            lbl = New Label
                            Select Case X
                                ' While q1 is 0 no row matches it, since X starts at StartIndex,
                                ' which is at least 1. Because Case order decides, a row equal to
                                ' q1 takes the bold font ahead of the italic end font.
                                Case Is = q1 : lbl.FontFamily = New FontFamily("Arial Bold")
                                ' The first index past EndIndex prints "...end" in italics in both
                                ' cells. Both loops then stop, so the table ends at that cell.
                                Case Is > EndIndex : lbl.FontFamily = New FontFamily("Arial Italic")
                                Case Else : lbl.FontFamily = New FontFamily("Arial")
                            End Select
                            lbl.FontSize = 10
                            Select Case timediv
                                ' Example: Dur = 5 and X = 30 print 150 in minutes, or 2.50 in
                                ' hours.
                                Case Is = 1 : lbl.Content = Format(Dur * X / timediv, "0")
                                Case Is = 60 : lbl.Content = Format(Dur * X / timediv, "0.00")
                            End Select
                            ' The end marker replaces the time text after it has been formatted,
                            ' so the cell reads "...end" while still using the italic font chosen
                            ' above.
                            If X > EndIndex Then lbl.Content = "...end"
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + (Row + 0.5) * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL - 1.5 * _gridScale + 3 * p * _gridScale - size.Width * 0.5)
                            myCanvas.Children.Add(lbl)

                            lbl = New Label
                            Select Case X
                                Case Is = q1 : lbl.FontFamily = New FontFamily("Arial Bold")
                                Case Is > EndIndex : lbl.FontFamily = New FontFamily("Arial Italic")
                                Case Else : lbl.FontFamily = New FontFamily("Arial")
                            End Select
                            lbl.FontSize = 10
                            ' The outflow cell reads Hyd at index X and formats it with FormatQ,
                            ' the same rule as the peak in the summary, so the table and summary
                            ' agree on decimals.
                            lbl.Content = Format(Hyd(X, HydNo, FIndex), FormatQ(Hyd(X, HydNo, FIndex)))
                            If X > EndIndex Then lbl.Content = "...end"
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size2 As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + (Row + 0.5) * _gridScale - size2.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 1.5 * _gridScale + 3 * p * _gridScale - size2.Width * 0.5)
                            myCanvas.Children.Add(lbl)
                            ' Leaving both loops at the end marker leaves X at the marker's index.
                            ' The StartIndex update below then points one interval past it.
                            If X > EndIndex Then Exit For
                        Next Row
                        If X > EndIndex Then Exit For
                    Next p

                    ' The next page resumes one interval after the last index printed, because its
                    ' loop adds PrintInt before its first row.
                    StartIndex = X + Report.PrintInt

                    If Report.PageNos Then
                        lbl = New Label
                        With lbl
                            .FontFamily = New FontFamily("Arial Bold")
                            .FontSize = 12
                            .Content = Report.Prefix & Format(PageNo, "##0")
                            .Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            Dim size As Size = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 40.5 * _gridScale - size.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 15 * _gridScale - size.Width * 0.5)
                        End With
                        myCanvas.Children.Add(lbl)
                    End If
                    ' The watermark rule is the same as on the summary page, so a table page that
                    ' shares the summary canvas receives it only once, when that page is saved
                    ' here.
                    If My.Settings.IsReg = False Then AddWatermark(myCanvas)
                    Dim pastecontent = New PageContent
                    DirectCast(pastecontent, IAddChild).AddChild(Page)
                    ' Table pages are appended in order after any summary page already saved, and
                    ' pagecounter and PageNo each advance by one per page.
                    pagecounter += 1
                    ReDim Preserve savedpagecontent(pagecounter)
                    savedpagecontent(pagecounter) = pastecontent
                    PageNo += 1
                Next i
            End If

        Catch ex As Exception
            ' Any exception ends the build with a message box. Pages already appended to
            ' savedpagecontent stay there.
            MsgBox(ex.Message)
        Finally
        End Try

    End Sub

End Class
