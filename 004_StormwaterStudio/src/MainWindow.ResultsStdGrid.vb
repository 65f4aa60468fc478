' Builds and fills the standard storm-sewer results table in a C1 FlexGrid, and does a lighter
' fill for the custom reports chosen by ReportNumber 3 and 4. SetupResultsGridStd lays out a fixed
' 28-column grid with merged captions, then a sub-caption row and a units row that are both
' frozen. UpdateResultsStdGrid calls it before writing one row per line from the shared per-line
' arrays. Both fill routines first clear the shared Notes strings and then set footnotes only as
' rows call for them, so the footnotes match the most recent fill. Data always starts at grid row
' 2, below the two frozen rows.
Imports System.Windows.Controls

Imports System.Windows
Imports C1.WPF.FlexGrid


Partial Public Class MainWindow

    Inherits System.Windows.Window

    ''' <summary>
    ''' Rebuilds the layout from nothing: ItemsSource is detached and every column and row is
    ''' removed, so no widths or cells carry over from an earlier report.
    ''' </summary>
    Public Sub SetupResultsGridStd()
        ResultsGrid.ItemsSource = Nothing
        ResultsGrid.ColumnHeaders.Columns.Clear()
        ResultsGrid.Columns.Clear()

        'Add 28 columns to FlexGrid
        For CursorX = 1 To 28
            ' Columns 0 to 26 carry the report, while column 27 stays blank and is given star
            ' width at the end to soak up leftover space.
            ResultsGrid.Columns.Add(New Column())
        Next CursorX

        For CursorX = 0 To ResultsGrid.Columns.Count - 1
            ResultsGrid.Columns(CursorX).HorizontalAlignment = HorizontalAlignment.Center
            ResultsGrid.Columns(CursorX).Width = New GridLength(48)
        Next

        ' The scan stops at the first line with LType above 0, because those lines write "rise x
        ' span" or "bottom x top" text into the size column, which needs 75 instead of 48.
        For CursorX = 1 To LastLineNo
            If LType(CursorX) > 0 Then
                ResultsGrid.Columns(18).Width = New GridLength(75)
                Exit For
            End If
        Next

        ' Columns 20 to 25 hold the Up/Dn invert, HGL and surface elevations.
        For CursorX = 20 To 25
            ResultsGrid.Columns(CursorX).Width = New GridLength(54)
        Next

        ResultsGrid.Columns(26).Width = New GridLength(120)
        ResultsGrid.Columns(26).HorizontalAlignment = HorizontalAlignment.Left

        ' A width of 1 all but hides the row header.
        ResultsGrid.RowHeaders.Columns(0).Width = New GridLength(1)

        ' AllowMerging.All joins adjacent cells with equal text, which is how a caption repeated
        ' in two columns, such as "Station" in 0 and 1, shows as one spanning header.
        ResultsGrid.AllowMerging = AllowMerging.All

        ResultsGrid.Rows.Clear()

        ' Keeps at least 10 data rows, then adds the two caption rows and one spare row. For
        ' example, LastLineNo 4 gives T = 10 and 13 rows, while LastLineNo 25 gives 28 rows.
        Dim T = LastLineNo : If T < 10 Then T = 10
        For CursorX = 1 To T + 3
            ResultsGrid.Rows.Add(New Row())
        Next CursorX

        For CursorX = 0 To ResultsGrid.Rows.Count - 1
            ResultsGrid.Rows(CursorX).Height = 23
        Next

        ResultsGrid.ColumnHeaders.Rows(0).AllowMerging = True

        Dim CapH = "C x Area"
        ' Uses the same test as the Cf note in UpdateResultsStdGrid, so the caption mentions Cf
        ' only when a return period is set and its coefficient differs from 1.
        If Coefficients(GetReturnPeriodIndex(RtnP)) <> 1 And RtnP > 0 Then CapH = "C x Cf x A"
        With ResultsGrid
            .ColumnHeaders.Rows(0).Height = "50"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            ' Each pair of equal captions merges over two columns, and body row 0 below names the
            ' split, such as Incr/Total or Up/Dn.
            .ColumnHeaders(0, 0) = "Station"
            .ColumnHeaders(0, 1) = "Station"
            .ColumnHeaders(0, 2) = "Length"
            .ColumnHeaders(0, 3) = "Drainage Area"
            .ColumnHeaders(0, 4) = "Drainage Area"
            .ColumnHeaders(0, 5) = "Runoff" & vbCr & "Coeff"
            .ColumnHeaders(0, 6) = CapH
            .ColumnHeaders(0, 7) = CapH
            .ColumnHeaders(0, 8) = "Tc"
            .ColumnHeaders(0, 9) = "Tc"
            .ColumnHeaders(0, 10) = "Intensity"
            .ColumnHeaders(0, 11) = "Intensity"
            .ColumnHeaders(0, 12) = "Runoff"
            .ColumnHeaders(0, 13) = "Runoff"
            .ColumnHeaders(0, 14) = "Addnl" & vbCr & "Flow"
            .ColumnHeaders(0, 15) = "Total" & vbCr & "Flow"
            .ColumnHeaders(0, 16) = "Cap" & vbCr & "Full"
            .ColumnHeaders(0, 17) = "Ave" & vbCr & "Vel"
            .ColumnHeaders(0, 18) = "Line"
            .ColumnHeaders(0, 19) = "Line"
            .ColumnHeaders(0, 20) = "Invert Elev"
            .ColumnHeaders(0, 21) = "Invert Elev"
            .ColumnHeaders(0, 22) = "HGL Elev"
            .ColumnHeaders(0, 23) = "HGL Elev"
            .ColumnHeaders(0, 24) = "Surface Elev"
            .ColumnHeaders(0, 25) = "Surface Elev"
            .ColumnHeaders(0, 26) = "Line Id"

            ' Body row 0 holds the sub-captions and row 1 the units; both are painted in the
            ' header colour and frozen, so they stay visible while the data scrolls.
            .Item(0, 0) = "Line"
            .Item(0, 1) = "To Line"
            .Item(0, 2) = ""
            .Item(0, 3) = "Incr"
            .Item(0, 4) = "Total"
            .Item(0, 5) = ""
            .Item(0, 6) = "Incr"
            .Item(0, 7) = "Total"
            .Item(0, 8) = "Inlet"
            .Item(0, 9) = "System"
            .Item(0, 10) = "Incr"
            .Item(0, 11) = "Total"
            .Item(0, 12) = "Incr"
            .Item(0, 13) = "Total"
            .Item(0, 14) = ""
            .Item(0, 15) = ""
            .Item(0, 16) = ""
            .Item(0, 17) = ""
            .Item(0, 18) = "Size"
            .Item(0, 19) = "Slope"
            .Item(0, 20) = "Up"
            .Item(0, 21) = "Dn"
            .Item(0, 22) = "Up"
            .Item(0, 23) = "Dn"
            .Item(0, 24) = "Up"
            .Item(0, 25) = "Dn"

            .Item(1, 0) = ""
            .Item(1, 1) = ""
            ' Units come from shared fields, so one layout serves both unit systems.
            .Item(1, 2) = ("(" & UnitFeet & ")")
            .Item(1, 3) = ("(" & UnitAcre & ")")
            .Item(1, 4) = ("(" & UnitAcre & ")")
            .Item(1, 5) = "(C)"
            .Item(1, 6) = ""
            .Item(1, 7) = ""
            .Item(1, 8) = "(min)"
            .Item(1, 9) = "(min)"
            .Item(1, 10) = ("(" & UnitIntensity & ")")
            .Item(1, 11) = ("(" & UnitIntensity & ")")
            .Item(1, 12) = ("(" & UnitQ & ")")
            .Item(1, 13) = ("(" & UnitQ & ")")
            .Item(1, 14) = ("(" & UnitQ & ")")
            .Item(1, 15) = ("(" & UnitQ & ")")
            .Item(1, 16) = ("(" & UnitQ & ")")
            .Item(1, 17) = ("(" & UnitVel & ")")
            .Item(1, 18) = ("(" & UnitIn & ")")
            .Item(1, 19) = "(%)"
            .Item(1, 20) = ("(" & UnitFeet & ")")
            .Item(1, 21) = ("(" & UnitFeet & ")")
            .Item(1, 22) = ("(" & UnitFeet & ")")
            .Item(1, 23) = ("(" & UnitFeet & ")")
            .Item(1, 24) = ("(" & UnitFeet & ")")
            .Item(1, 25) = ("(" & UnitFeet & ")")

            .Rows(0).Background = .ColumnHeaderBackground
            .Rows(1).Background = .ColumnHeaderBackground

            .Rows.Frozen = 2

            ' The spare last column takes all remaining width.
            .Columns(.Columns.Count - 1).MinWidth = 1
            .Columns(.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
        End With

    End Sub


    Public Sub UpdateResultsCustomGrid()

        ' The custom layout is set up first, then only the line column and the custom value
        ' columns are written.
        SetupResultsGridCustom()

        Dim C As Integer
        Dim S As String

        'Set CustomCols/Name based on repnum
        Select Case ReportNumber
            ' Report 3 uses custom set 1 with CustomCols1, and report 4 uses set 2 with
            ' CustomCols2. The button caption is read at index CustomCols + 1, and the default
            ' name is used when that entry is Nothing or empty, since VB's "= Nothing" test is
            ' true for both.
            Case 3
                C = 1
                CustomCols = CustomCols1
                S = CustomColName(C, CustomCols + 1, 0)
                If S = Nothing Then S = "Custom1"
                BtnResultsCustom.Content = "   " & S & "   "

            Case 4
                C = 2
                CustomCols = CustomCols2
                S = CustomColName(C, CustomCols + 1, 0)
                If S = Nothing Then S = "Custom2"
                BtnResultsCustom2.Content = "   " & S & "   "
        End Select

        ' All footnotes are reset, so none survive from a previous report.
        Notes = ""
        Notes2 = ""
        Notes3 = ""
        Notes4 = ""
        Notes5 = ""
        Notes6 = ""
        Notes7 = ""
        Notes8 = ""
        Asterisk = ""

        Dim RR = 1
        ' RR starts at 1 and is raised before each write, so the line at RepFirst lands in grid
        ' row 2.
        For CursorX = RepFirst To RepLast Step (RepStep)
            RR = RR + 1

            ' A diverting line gets a "d" suffix, and Notes7 keeps the mate of the last diverting
            ' line written.
            If IsDiversion(CursorX) And DivExist Then
                ResultsGrid(RR, 0) = (CursorX.ToString & "d")
                Notes7 = "d - Diverts to Line " & DivMateLine(CursorX).ToString
            Else
                ResultsGrid(RR, 0) = (CursorX.ToString)
            End If

            ' Cells past CustomCols are left as SetupResultsGridCustom made them.
            For ColumnIndex = 1 To CustomCols
                ResultsGrid(RR, ColumnIndex) = GetCustomRepValue(C, ColumnIndex, CursorX)
            Next

        Next

        ' This footnote is set after every custom fill, whatever the rows contain.
        Notes8 = "** Critical depth"
    End Sub

    Public Sub UpdateResultsStdGrid()
        SetupResultsGridStd()

        Notes = ""
        Notes2 = ""
        Notes3 = ""
        Notes4 = ""
        Notes5 = ""
        Notes6 = ""
        Notes7 = ""
        Notes8 = ""
        Asterisk = ""

        ' CC is the frequency correction factor for the current return period, and it is noted
        ' only when it changes runoff.
        Dim CC = Coefficients(GetReturnPeriodIndex(RtnP))
        If CC <> 1 And RtnP > 0 Then
            Notes = " Frequency Correction Factor (Cf) of " & Format(CC, "0.00") & " applied to runoff. "

        End If

        Dim RR = 1
        Dim Q As Single = 0
        For CursorX = RepFirst To RepLast Step (RepStep)
            RR = RR + 1

            If IsDiversion(CursorX) And DivExist Then
                ResultsGrid(RR, 0) = (CursorX.ToString & "d")
                Notes7 = "d - Diverts to Line " & DivMateLine(CursorX).ToString
            Else
                ResultsGrid(RR, 0) = (CursorX.ToString)
            End If

            ' A downstream line of 0 marks the outfall.
            If DnsLn(CursorX) = 0 Then
                ResultsGrid(RR, 1) = "Outfall"
            Else
                ResultsGrid(RR, 1) = Format(DnsLn(CursorX), "##0")
            End If

            ' FormatL picks the format string from the length value itself.
            ResultsGrid(RR, 2) = Format(ReachLengths(CursorX), FormatL(ReachLengths(CursorX)))
            ResultsGrid(RR, 3) = Format(Area(CursorX), "0.000")
            ResultsGrid(RR, 4) = Format(SumA(CursorX), "0.000")
            ResultsGrid(RR, 5) = Format(RC(CursorX), "0.00")

            ' C x Cf is capped at 1. For example, C = 0.9 and Cf = 1.25 give 1.125, which is cut
            ' to 1, so an area of 2.0 reports 2.0 in the C x Cf x A column, marked with the
            ' Chr(185) sign that Notes2 explains.
            Q = RC(CursorX) * Coefficients(GetReturnPeriodIndex(RtnP))
            ' Asterisk is cleared for each row so only capped rows carry the mark, yet Notes2
            ' stays set once any row has been capped.
            Asterisk = ""
            If Q > 1 Then
                Q = 1
                Asterisk = Chr(185)
                Notes2 = Chr(185) & " C x Cf = 1.0. "
            End If
            ResultsGrid(RR, 6) = Format(Area(CursorX) * Q, UnitFormat) & Asterisk
            ResultsGrid(RR, 7) = Format(SumCA(CursorX), UnitFormat)
            ResultsGrid(RR, 8) = Format(InTm(CursorX), "0.0")
            ResultsGrid(RR, 9) = Format(TcTable(CursorX), "0.0")
            ' Inlet intensity is shown only when inlet time, area and C are all positive;
            ' otherwise "0.00" is shown.
            If InTm(CursorX) > 0 And Area(CursorX) > 0 And RC(CursorX) > 0 Then
                ResultsGrid(RR, 10) = Format(Intensity(GetReturnPeriodIndex(RtnP), InTm(CursorX)), "0.00")
            Else
                ResultsGrid(RR, 10) = "0.00"
            End If

            ' System intensity needs current results as well as a positive Tc and a positive
            ' summed C x A.
            If ResultsAreCurrent And TcTable(CursorX) > 0 And SumCA(CursorX) > 0 Then
                ResultsGrid(RR, 11) = Format(Intensity(GetReturnPeriodIndex(RtnP), TcTable(CursorX)), "0.00")
            Else
                ResultsGrid(RR, 11) = "0.00"
            End If

            ' Incremental runoff is RationalK x intensity at inlet time x area x capped C x Cf,
            ' while total runoff uses the intensity at system Tc times SumCA.
            Q = RC(CursorX) * Coefficients(GetReturnPeriodIndex(RtnP))
            If Q > 1 Then Q = 1
            ResultsGrid(RR, 12) = Format(RationalK * Intensity(GetReturnPeriodIndex(RtnP), InTm(CursorX)) * Area(CursorX) * Q, UnitFormat)
            ResultsGrid(RR, 13) = Format(RationalK * Intensity(GetReturnPeriodIndex(RtnP), TcTable(CursorX)) * SumCA(CursorX), UnitFormat)

            ResultsGrid(RR, 14) = Format(DQ(CursorX), UnitFormat)

            'Include overtopping flows if reporting weir flow in combination with orifice flow
            If Inltype(CursorX) = 7 And WeirOvertop(CursorX) = 1 And WeirLen(CursorX) > 0 And Qby(CursorX) > 0 Then
                ' Total flow then shows channel flow plus bypass flow, tagged with the superscript
                ' T that Notes4 explains.
                ResultsGrid(RR, 15) = Format(QCh(CursorX) + Qby(CursorX), UnitFormat) & " ᵀ"
                Notes4 = " ᵀ Includes overtopping flow"
            Else
                ResultsGrid(RR, 15) = Format(QCh(CursorX), UnitFormat)
            End If

            ' Capacity is recalculated here only when results are stale and the rise, span and
            ' slope are all positive.
            If PRise(CursorX) > 0 And PSpan(CursorX) > 0 And SLInv(CursorX) > 0 And ResultsAreCurrent = False Then
                Call CapacityCalc(CursorX)
            End If

            ' A negative slope shows no capacity.
            If SLInv(CursorX) < 0 Then
                ResultsGrid(RR, 16) = "n/a"
            Else
                ResultsGrid(RR, 16) = Format(QCap(CursorX), UnitFormat)
            End If

            ' Average velocity is the mean of the upstream and downstream velocities.
            ResultsGrid(RR, 17) = Format((VUp(CursorX) + VDn(CursorX)) * 0.5, UnitFormat)

            If LType(CursorX) = 0 Then 'Ltype = 0 means pipe  - show inside diam
                ' Pipe size is the rise converted by InchesPerFt and rounded to a whole number.
                ResultsGrid(RR, 18) = Format(PRise(CursorX) * InchesPerFt, "0")
            ElseIf LType(CursorX) = 3 Then 'Ltype = 3 means open channel 
                If GoMetric Then
                    ' Top width is the bottom width plus the side slope times depth on each side.
                    ' For example, a span of 4, InSx of 2 and rise of 1.5 give 4 + 2·1.5·2 = 10,
                    ' shown as "4.0 x 10.0" with the Chr(134) mark.
                    ResultsGrid(RR, 18) = Format(PSpan(CursorX), "0.0##") & " x " & Format(PSpan(CursorX) + InSx(CursorX) * PRise(CursorX) * 2, "0.0##") & Chr(134)
                Else
                    ResultsGrid(RR, 18) = Format(PSpan(CursorX), "0.0#") & " x " & Format(PSpan(CursorX) + InSx(CursorX) * PRise(CursorX) * 2, "0.0#") & Chr(134)
                End If

                Notes3 = Chr(134) & " Open Channel Size (btm x top) in (" & UnitFeet & ")"
            Else 'box section
                ' Other sections show rise x span in converted units, with a letter added for
                ' LType 1, 2 or 4 and no letter for other values.
                ResultsGrid(RR, 18) = Format(PRise(CursorX) * InchesPerFt, "0") & " x " & Format(PSpan(CursorX) * InchesPerFt, "0")

                Select Case LType(CursorX)
                    Case 1
                        ResultsGrid(RR, 18) &= "r"
                    Case 2
                        ResultsGrid(RR, 18) &= "e"
                    Case 4
                        ResultsGrid(RR, 18) &= "a"
                End Select
            End If


            ' When a line has more than one barrel, the count is appended, for example "(3b)".
            If BaseNodeCount(CursorX) > 1 Then
                ResultsGrid(RR, 18) = ResultsGrid(RR, 18) & " (" & Format(BaseNodeCount(CursorX), "0") & "b)"
            End If

            ' The slope is stored as a ratio and shown as a percent, so 0.005 appears as 0.50.
            ResultsGrid(RR, 19) = Format(SLInv(CursorX) * 100, "0.00")
            ResultsGrid(RR, 20) = Format(InvU(CursorX), UnitFormat)
            ResultsGrid(RR, 21) = Format(InvD(CursorX), UnitFormat)
            ResultsGrid(RR, 22) = Format(HgUp(CursorX), UnitFormat)
            ResultsGrid(RR, 23) = Format(HgDn(CursorX), UnitFormat)
            ResultsGrid(RR, 24) = Format(EndElevations(CursorX), UnitFormat)
            ResultsGrid(RR, 25) = Format(GroundElevationDown(CursorX), UnitFormat)

            ' The Line Id fills the wide, left-aligned column 26.
            ResultsGrid(RR, 26) = (LId(CursorX))

        Next

    End Sub
End Class
