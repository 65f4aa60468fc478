' Fills the one-column quick results grid for the current section SecNo from per-section result
' arrays, and builds the larger ResultsGrid table. There is one routine for each section kind:
' weir, open channel, bridge and culvert. Each routine writes SecNo into the column header,
' formats the river station as hundreds plus remainder, and then writes values at fixed row
' indices, so the row order here is tied to how the grid's rows are arranged. The channel routine
' also reads the previous one or two sections to report conveyance change and slope.
' SetupResultsStdGrid clears and rebuilds ResultsGrid with its columns, titles, unit row and body
' rows.
Imports C1.WPF.FlexGrid
Imports Microsoft.Win32
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports C1.WPF
Imports System.Data.OleDb
Imports System.Deployment.Application
Imports System.Windows.Markup
Imports System.Runtime.InteropServices


Partial Public Class MainWindow
    Inherits Window

    Public Sub UpdateQuickResWeirGrid()
        ' The "#0" format always shows at least one digit, so section 0 appears as "0" instead of
        ' an empty header.
        QuickResultsGrid.ColumnHeaders(0, 0) = Format(SecNo, "#0")

        ' Display the Station
        Dim SecSta As Single = RiverSta(SecNo)
        ' Fix truncates toward zero, so the station splits into whole hundreds and a remainder.
        ' For example, 1234.7 gives 12 and 34.7, which displays as "12+35" because the "00" format
        ' rounds the remainder.
        Dim StaThou As Integer = Fix(SecSta / 100)
        Dim StaHun As Single = SecSta - (StaThou * 100)
        ' A remainder of 99.5 or more would round to "100" and display as "12+100" for a station
        ' of 1299.6. It is therefore carried into the hundreds, which displays "13+00".
        If StaHun >= 99.5! Then
            StaThou = StaThou + 1
            StaHun = 0!
        End If
        QuickResultsGrid(0, 0) = Format(StaThou, "0") & "+" & Format(StaHun, "00")

        QuickResultsGrid(1, 0) = SecId(SecNo)
        QuickResultsGrid(2, 0) = Format(ChHGL(SecNo), UnitFormat)
        QuickResultsGrid(3, 0) = Format(VelCh(SecNo), UnitFormat)
        QuickResultsGrid(4, 0) = Format(ChEGL(SecNo), UnitFormat)

        ' Compute Hov
        Dim H0 As Single = ChHGL(SecNo) - HCrdEl(SecNo)        ' H0
        ' When ChHGL is below HCrdEl, the head is shown as zero rather than negative, and the
        ' weir-type test below compares against zero.
        If H0 < 0 Then H0 = 0
        QuickResultsGrid(5, 0) = Format(QTot(SecNo), UnitFormat)
        QuickResultsGrid(6, 0) = Format(H0, UnitFormat)
        QuickResultsGrid(7, 0) = Format(TopWid(SecNo), UnitFormat)
        ' Determine the weir type
        If BrWid(SecNo) < H0 * 0.5 Then
            ' Reached when BrWid is under half of H0. For example, H0 = 4 and BrWid = 1.5 is below
            ' 2, so the sharp crested coefficient Cscw is shown. When H0 is clamped to 0, a
            ' non-negative BrWid always falls to the broad crested branch with Cbcw.
            QuickResultsGrid(8, 0) = "Sharp Crested"
            QuickResultsGrid(9, 0) = Format(Cscw, "0.00")
        Else
            QuickResultsGrid(8, 0) = "Broad Crested"
            QuickResultsGrid(9, 0) = Format(Cbcw, "0.00")
        End If
    End Sub

    ''' <summary>
    ''' Fills the open channel layout. It uses ChHGL and ChEGL for this section, and the
    ''' neighbouring sections for the conveyance change and the energy slope.
    ''' </summary>
    Public Sub UpdateQuickResChGrid()
        Dim SecSta As Single        ' River Station
        Dim StaThou As Integer      ' Rivers Station in 1000's
        Dim StaHun As Single        ' River Station
        Dim B1 As Single
        Dim FndQ As Single          ' Q value at beginning of Section for subsequent Section (Upstream)
        Dim DiffQ As Single         ' Q change percent
        Dim txtHvel As String = ""  ' Velocity text

        QuickResultsGrid.ColumnHeaders(0, 0) = Format(SecNo, "#0")

        ' Display the Station
        SecSta = RiverSta(SecNo)
        StaThou = Fix(SecSta / 100)
        StaHun = SecSta - (StaThou * 100)
        If StaHun >= 99.5! Then
            StaThou = StaThou + 1
            StaHun = 0!
        End If
        QuickResultsGrid(0, 0) = Format(StaThou, "0") & "+" & Format(StaHun, "00")

        QuickResultsGrid(1, 0) = SecId(SecNo)

        QuickResultsGrid(2, 0) = Format(ChHGL(SecNo), UnitFormat)
        ' Row 3 shows the gap between ChEGL and ChHGL for this section, not a stored velocity.
        QuickResultsGrid(3, 0) = Format(ChEGL(SecNo) - ChHGL(SecNo), UnitFormat)
        QuickResultsGrid(4, 0) = Format(ChEGL(SecNo), UnitFormat)
        QuickResultsGrid(5, 0) = Format(ChInvEl(SecNo) + Cd(SecNo), UnitFormat)

        QuickResultsGrid(6, 0) = Format(QTot(SecNo), UnitFormat)
        QuickResultsGrid(7, 0) = Format(TopWid(SecNo), UnitFormat)
        ' Wetted perimeter is summed over the channel and both overbanks so that it matches the
        ' total flow area used on row 9.
        QuickResultsGrid(8, 0) = Format(WpCh(SecNo) + WpLOB(SecNo) + WpROB(SecNo), UnitFormat)

        ' Average velocity is total Q over the summed channel and overbank areas. For example,
        ' QTot 300 over areas 40 + 10 + 10 gives 5.
        QuickResultsGrid(9, 0) = Format(QTot(SecNo) / (ArCh(SecNo) + ArLOB(SecNo) + ArROB(SecNo)), UnitFormat)

        ' Display the Total Q in the Channel and change if this Section is higher than the Section upstream (smaller number)
        QuickResultsGrid.Rows(10).Background = Media.Brushes.White
        ' Row 10 was reset to white first so a highlight left from another section does not carry
        ' over. The change is a percentage of this section's conveyance. For example, 1000 here
        ' and 700 upstream gives FndQ 300 and DiffQ +30. That is not over 30, so it is not
        ' highlighted, while 600 upstream gives +40 and is highlighted.
        If SecNo > 1 And TotConvey(SecNo) > 0 Then
            FndQ = TotConvey(SecNo) - TotConvey(SecNo - 1)
            DiffQ = (FndQ / TotConvey(SecNo)) * 100
            ' Case 0 matches only an exact zero. A small nonzero change still takes the sign
            ' branches and may show as "+0%" after rounding.
            Select Case DiffQ
                Case 0
                    txtHvel = " (No change)"
                Case Is > 0
                    txtHvel = " (+" & Format(DiffQ, "0") & "%)"
                Case Is < 0
                    txtHvel = " (" & Format(DiffQ, "0") & "%)"
            End Select

            ' Highlight the change if Q has changed significantly (over 30%)
            If Math.Abs(DiffQ) > 30 Then
                QuickResultsGrid.Rows(10).Background = Media.Brushes.LightYellow
                txtHvel = txtHvel & " Exceeds 30%"
            End If
        End If
        ' For the first section, or when TotConvey is not positive, txtHvel stays empty and only
        ' the rounded conveyance is shown.
        QuickResultsGrid(10, 0) = Format(TotConvey(SecNo), "0") & txtHvel

        QuickResultsGrid(11, 0) = Format(ChInvEl(SecNo), UnitFormat)

        QuickResultsGrid(12, 0) = Format(Alpha(SecNo), UnitFormat)  ' Alpha for the Section

        ' Compute slope using the section upstream except for the first section
        B1 = RiverSta(SecNo) - RiverSta(SecNo - 1)
        ' B1 is measured to the previous section even on the first section, but it is used only
        ' when SecNo > 1 and the station increases. For example, stations 1500 and 1200 give B1 =
        ' 300, and EGLs of 102.3 and 101.8 then give a slope of 0.5 / 300, shown as 0.001667.
        If SecNo > 1 And B1 > 0 Then
            If SectionType(SecNo - 1) = "Bridge" Or SectionType(SecNo - 1) = "Culvert" Or
            SectionType(SecNo - 1) = "Weir" Then

                ' When computing slope for an ineffective section, use the section upstream of it when computing slope
                ' This is because the energy at the bridge/culvert/weir may be significantly greater than the expansion
                '   section and would throw off the slope of the channel

                B1 = RiverSta(SecNo) - RiverSta(SecNo - 2)
                ' B1 is recomputed here to span two sections back, so the slope, length and EGL
                ' difference all refer to that same pair.
                QuickResultsGrid(13, 0) = Format((ChEGL(SecNo) - ChEGL(SecNo - 2)) / B1, "0.000000")  ' Slope
                QuickResultsGrid(14, 0) = Format(B1, UnitFormat)                           ' Length between sections defined for slope
                QuickResultsGrid(15, 0) = Format(ChEGL(SecNo) - ChEGL(SecNo - 2), "0.0000")  ' EGL difference
            Else
                QuickResultsGrid(13, 0) = Format((ChEGL(SecNo) - ChEGL(SecNo - 1)) / B1, "0.000000")  ' Slope
                QuickResultsGrid(14, 0) = Format(B1, UnitFormat)                          ' Length between sections defined for slope
                QuickResultsGrid(15, 0) = Format(ChEGL(SecNo) - ChEGL(SecNo - 1), "0.0000")  ' EGL difference
                ' Shear stress is written only in this branch. After a bridge, culvert or weir,
                ' row 16 is not updated.
                QuickResultsGrid(16, 0) = Format(Shear(SecNo), UnitFormat)               ' Shear Stress
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills the bridge layout from the upstream values HgUp, VUp, HvUp and EgU, plus the flow
    ''' split into QBrCu and QOT. It also shows or hides the scour rows depending on whether scour
    ''' data exists.
    ''' </summary>
    Public Sub UpdateQuickResBrGrid()
        ' Update the quick results bridge grid
        QuickResultsGrid.ColumnHeaders(0, 0) = Format(SecNo, "#0")

        ' Display the Station
        Dim SecSta As Single = RiverSta(SecNo)
        Dim StaThou As Integer = Fix(SecSta / 100)
        Dim StaHun As Single = SecSta - (StaThou * 100)
        If StaHun >= 99.5! Then
            StaThou = StaThou + 1
            StaHun = 0!
        End If
        QuickResultsGrid(0, 0) = Format(StaThou, "0") & "+" & Format(StaHun, "00")

        QuickResultsGrid(1, 0) = SecId(SecNo)

        QuickResultsGrid(2, 0) = Format(HgUp(SecNo), UnitFormat)
        QuickResultsGrid(3, 0) = Format(VUp(SecNo), UnitFormat)
        QuickResultsGrid(4, 0) = Format(HvUp(SecNo), UnitFormat)
        QuickResultsGrid(5, 0) = Format(EgU(SecNo), UnitFormat)
        QuickResultsGrid(6, 0) = Format(QTot(SecNo), UnitFormat)
        QuickResultsGrid(7, 0) = Format(QBrCu(SecNo), UnitFormat)
        QuickResultsGrid(8, 0) = Format(QOT(SecNo), UnitFormat)
        ' Head over HCrdEl is shown only when HgUp is above it. Otherwise the text "0" is written
        ' directly instead of a formatted number.
        If HgUp(SecNo) > HCrdEl(SecNo) Then
            QuickResultsGrid(9, 0) = Format(HgUp(SecNo) - HCrdEl(SecNo), UnitFormat)
        Else
            QuickResultsGrid(9, 0) = "0"
        End If
        ' When QOT is positive, the crest length is shown in row 10. Otherwise the section top
        ' width is shown.
        If QOT(SecNo) > 0 Then
            QuickResultsGrid(10, 0) = Format(CrestLen(SecNo), UnitFormat)
        Else
            QuickResultsGrid(10, 0) = Format(TopWid(SecNo), UnitFormat)
        End If
        ' Energy loss across the bridge is EgU minus EgD, shown to four decimals regardless of
        ' UnitFormat.
        QuickResultsGrid(11, 0) = Format(EgU(SecNo) - EgD(SecNo), "0.0000")

        ' Show the scour data if there is any
        If ScourD50(SecNo) > 0 Then
            ' A positive ScourD50 is the only signal that scour was computed. Rows 12 to 17 are
            ' unhidden together, and row 12 is shown but not written here.
            QuickResultsGrid.Rows(12).Visible = True
            QuickResultsGrid.Rows(13).Visible = True
            QuickResultsGrid.Rows(14).Visible = True
            QuickResultsGrid.Rows(15).Visible = True
            QuickResultsGrid.Rows(16).Visible = True
            QuickResultsGrid.Rows(17).Visible = True
            ' The "0.####" format shows up to four decimals without trailing zeros, so 0.25
            ' displays as "0.25".
            QuickResultsGrid(13, 0) = Format(ScourD50(SecNo), "0.####")
            QuickResultsGrid(14, 0) = Format(ScourVelCritical(SecNo), UnitFormat)
            QuickResultsGrid(15, 0) = Format(ScourDepthBedLOB(SecNo), UnitFormat)
            QuickResultsGrid(16, 0) = Format(ScourDepthBedCh(SecNo), UnitFormat)
            QuickResultsGrid(17, 0) = Format(ScourDepthBedROB(SecNo), UnitFormat)

            Dim ShpTxt As String = ""
            ' Only codes 0, 1 and 2 have a name. Any other code leaves ShpTxt empty.
            Select Case ScourPierShp(SecNo)
                Case 0
                    ShpTxt = "Rounded"
                Case 1
                    ShpTxt = "Square"
                Case 2
                    ShpTxt = "Triangular"
            End Select

            ' Display the shape only if Pier information has been input
            QuickResultsGrid(18, 0) = ShpTxt
            ' Row 18 starts hidden. The loop below unhides it as soon as one pier has both a
            ' positive PierStaWid and a positive scour depth.
            QuickResultsGrid.Rows(18).Visible = False

            ' Display the scour depth for each pier if there is a value for it
            For X = 1 To MaxPiers             ' Add the Pier rows
                ' Pier X is written to row X + 18, so pier 1 uses row 19 and pier 3 uses row 21.
                ' Piers without both values have their row hidden.
                If PierStaWid(X, 0, SecNo) > 0 And ScourDepthPiers(X, SecNo) > 0 Then
                    QuickResultsGrid(X + 18, 0) = Format(ScourDepthPiers(X, SecNo), UnitFormat)
                    QuickResultsGrid.Rows(X + 18).Visible = True
                    QuickResultsGrid.Rows(18).Visible = True
                Else
                    QuickResultsGrid.Rows(X + 18).Visible = False
                End If
            Next
        Else
            ' Hide the scour resuts
            For X = 12 To 22
                ' Without scour data, rows 12 through 22 are hidden, covering the scour rows, the
                ' shape row and the pier rows from 19 on.
                QuickResultsGrid.Rows(X).Visible = False
            Next
        End If


    End Sub

    ''' <summary>
    ''' Fills the culvert layout. It matches the bridge layout for rows 2 to 8 and 10, but rows 9
    ''' and 11 use HgJ and EgJ instead of the upstream values.
    ''' </summary>
    Public Sub UpdateQuickResCulvGrid()
        ' Update the quick results Culvert grid
        QuickResultsGrid.ColumnHeaders(0, 0) = Format(SecNo, "#0")

        ' Display the Station
        Dim SecSta As Single = RiverSta(SecNo)
        Dim StaThou As Integer = Fix(SecSta / 100)
        Dim StaHun As Single = SecSta - (StaThou * 100)
        If StaHun >= 99.5! Then
            StaThou = StaThou + 1
            StaHun = 0!
        End If
        QuickResultsGrid(0, 0) = Format(StaThou, "0") & "+" & Format(StaHun, "00")

        QuickResultsGrid(1, 0) = SecId(SecNo)

        QuickResultsGrid(2, 0) = Format(HgUp(SecNo), UnitFormat)
        QuickResultsGrid(3, 0) = Format(VUp(SecNo), UnitFormat)
        QuickResultsGrid(4, 0) = Format(HvUp(SecNo), UnitFormat)
        QuickResultsGrid(5, 0) = Format(EgU(SecNo), UnitFormat)
        QuickResultsGrid(6, 0) = Format(QTot(SecNo), UnitFormat)
        QuickResultsGrid(7, 0) = Format(QBrCu(SecNo), UnitFormat)
        QuickResultsGrid(8, 0) = Format(QOT(SecNo), UnitFormat)
        If HgJ(SecNo) > HCrdEl(SecNo) Then
            QuickResultsGrid(9, 0) = Format(HgJ(SecNo) - HCrdEl(SecNo), UnitFormat)
        Else
            QuickResultsGrid(9, 0) = "0"
        End If
        If QOT(SecNo) > 0 Then
            QuickResultsGrid(10, 0) = Format(CrestLen(SecNo), UnitFormat)
        Else
            QuickResultsGrid(10, 0) = Format(TopWid(SecNo), UnitFormat)
        End If
        QuickResultsGrid(11, 0) = Format(EgJ(SecNo) - EgD(SecNo), "0.0000")

        ' If any of Nb, PSpan or PRise is zero, the control type and the ratio are shown as "n/a".
        ' This also keeps the division by PRise below from running with a zero divisor.
        If Nb(SecNo) = 0 Or PSpan(SecNo) = 0 Or PRise(SecNo) = 0 Then
            QuickResultsGrid(12, 0) = "n/a"
            QuickResultsGrid(14, 0) = "n/a"
        Else
            If InlControl(SecNo) = True Then
                QuickResultsGrid(12, 0) = "Inlet"
            Else
                QuickResultsGrid(12, 0) = "Outlet"
            End If
            ' Row 14 is the depth from InvU to HgJ as a multiple of PRise. For example, HgJ 105,
            ' InvU 100 and PRise 4 give 1.25.
            QuickResultsGrid(14, 0) = Format((HgJ(SecNo) - InvU(SecNo)) / PRise(SecNo), UnitFormat)
        End If
        ' HgJ is written to row 13 in both branches above, so it appears even when the other
        ' culvert values are "n/a".
        QuickResultsGrid(13, 0) = Format(HgJ(SecNo), UnitFormat)

    End Sub

    ''' <summary>
    ''' Rebuilds ResultsGrid from scratch. It sets 25 columns, a merged title row in the column
    ''' headers, and two body rows for names and units, followed by at least nine section rows.
    ''' </summary>
    Public Sub SetupResultsStdGrid()
        ' Setup the main results grid
        ResultsGrid.ItemsSource = Nothing
        ' Column headers and columns are both cleared before rebuilding, so repeated calls do not
        ' keep adding columns.
        ResultsGrid.ColumnHeaders.Columns.Clear()
        ResultsGrid.Columns.Clear()
        ' Columns 0 to 24 are created, but only 0 to 23 receive titles below. Column 24 is the one
        ' later set to star width.
        For X = 0 To 24
            ResultsGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next

        ' The column width are automatically sized when setgrid is run after this routine
        For X = 0 To ResultsGrid.Columns.Count - 1
            ResultsGrid.Columns(X).Width = New GridLength(60)
            ResultsGrid.Columns(X).HorizontalAlignment = HorizontalAlignment.Center
        Next
        ' The "No." column is narrowed and the "Name" column is widened and left aligned. All
        ' other columns keep the 60 width set in the loop above.
        ResultsGrid.Columns(0).Width = New GridLength(35)
        ResultsGrid.Columns(2).Width = New GridLength(120)
        ResultsGrid.Columns(2).HorizontalAlignment = HorizontalAlignment.Left

        ' Hide the rowheader column
        With ResultsGrid.RowHeaders
            ' Setting the only row header column to zero width hides it without removing it.
            .Columns(0).Width = New GridLength(0)
        End With
        ResultsGrid.AllowMerging = CType(-1, C1.WPF.FlexGrid.AllowMerging)

        ResultsGrid.Rows.Clear()

        ' Make the maximum section lines 10
        Dim MaxSec As Integer
        ' The body always gets at least 12 rows. TotSec 5 is raised to 9 and gives 12 rows, while
        ' TotSec 20 gives 23 rows.
        MaxSec = TotSec
        If MaxSec < 9 Then MaxSec = 9
        MaxSec = MaxSec + 3       ' Add the number of rows for the table's titles and column names
        For X = 1 To MaxSec
            ResultsGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next
        For X = 0 To ResultsGrid.Rows.Count - 1                     ' Set the default row height
            ' Every body row, including the two label rows, gets the same height of 24.
            ResultsGrid.Rows(X).Height = 24

        Next

        ' Set the first row as text with merged columns for a main title

        With ResultsGrid.ColumnHeaders
            ' With merging allowed on this header row, adjacent cells holding the same text can
            ' display as one span. For example, columns 0 to 2 all hold the section title.
            .Rows(0).AllowMerging = True                                          ' Allow the first (top) row to span
        End With

        With ResultsGrid
            .ColumnHeaders.Rows(0).Height = "30"                            ' Increase the first row slightly
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center                 ' Centered
            .ColumnHeaders(0, 0) = "S E C T I O N"
            .ColumnHeaders(0, 1) = "S E C T I O N"
            .ColumnHeaders(0, 2) = "S E C T I O N"
            .ColumnHeaders(0, 3) = "S U M M A R Y"
            .ColumnHeaders(0, 4) = "S U M M A R Y"
            .ColumnHeaders(0, 5) = "S U M M A R Y"
            .ColumnHeaders(0, 6) = "S U M M A R Y"
            .ColumnHeaders(0, 7) = "S U M M A R Y"
            .ColumnHeaders(0, 8) = "S U M M A R Y"
            .ColumnHeaders(0, 9) = "C H A N N E L"
            .ColumnHeaders(0, 10) = "C H A N N E L"
            .ColumnHeaders(0, 11) = "C H A N N E L"
            .ColumnHeaders(0, 12) = "C H A N N E L"
            .ColumnHeaders(0, 13) = "C H A N N E L"
            .ColumnHeaders(0, 14) = "L E F T  O V E R B A N K"
            .ColumnHeaders(0, 15) = "L E F T  O V E R B A N K"
            .ColumnHeaders(0, 16) = "L E F T  O V E R B A N K"
            .ColumnHeaders(0, 17) = "L E F T  O V E R B A N K"
            .ColumnHeaders(0, 18) = "L E F T  O V E R B A N K"
            .ColumnHeaders(0, 19) = "R I G H T  O V E R B A N K"
            .ColumnHeaders(0, 20) = "R I G H T  O V E R B A N K"
            .ColumnHeaders(0, 21) = "R I G H T  O V E R B A N K"
            .ColumnHeaders(0, 22) = "R I G H T  O V E R B A N K"
            .ColumnHeaders(0, 23) = "R I G H T  O V E R B A N K"
        End With

        ' Set the first two grid rows with column titles and metric units if it is metric
        ResultsGrid(0, 0) = "No."
        ' Body row 0 holds the column names. The three groups of Q, Area, Vel, n-value and Reach
        ' repeat for the channel and the two overbanks.
        ResultsGrid(0, 1) = "Station"
        ResultsGrid(0, 2) = "Name"
        ResultsGrid(0, 3) = "Total Q"
        ResultsGrid(0, 4) = "Invert"
        ResultsGrid(0, 5) = "WSE"
        ResultsGrid(0, 6) = "EGL"
        ResultsGrid(0, 7) = "Top Wid"
        ResultsGrid(0, 8) = "Shear"
        ResultsGrid(0, 9) = "Q"
        ResultsGrid(0, 10) = "Area"
        ResultsGrid(0, 11) = "Vel"
        ResultsGrid(0, 12) = "n-value"
        ResultsGrid(0, 13) = "Reach"
        ResultsGrid(0, 14) = "Q"
        ResultsGrid(0, 15) = "Area"
        ResultsGrid(0, 16) = "Vel"
        ResultsGrid(0, 17) = "n-value"
        ResultsGrid(0, 18) = "Reach"
        ResultsGrid(0, 19) = "Q"
        ResultsGrid(0, 20) = "Area"
        ResultsGrid(0, 21) = "Vel"
        ResultsGrid(0, 22) = "n-value"
        ResultsGrid(0, 23) = "Reach"

        ResultsGrid(1, 0) = ""
        ' Unit labels are wrapped in parentheses. Columns with no unit, such as No., Name and the
        ' n-value columns, are left blank.
        ResultsGrid(1, 1) = "(" & UnitFeet & ")"
        ResultsGrid(1, 2) = ""
        ResultsGrid(1, 3) = "(" & UnitQ & ")"
        ResultsGrid(1, 4) = "(" & UnitFeet & ")"
        ResultsGrid(1, 5) = "(" & UnitFeet & ")"
        ResultsGrid(1, 6) = "(" & UnitFeet & ")"
        ResultsGrid(1, 7) = "(" & UnitFeet & ")"
        ResultsGrid(1, 8) = "(" & UnitStress & ")"
        ResultsGrid(1, 9) = "(" & UnitQ & ")"
        ResultsGrid(1, 10) = "(" & UnitArea & ")"
        ResultsGrid(1, 11) = "(" & UnitVel & ")"
        ResultsGrid(1, 12) = ""
        ResultsGrid(1, 13) = "(" & UnitFeet & ")"
        ResultsGrid(1, 14) = "(" & UnitQ & ")"
        ResultsGrid(1, 15) = "(" & UnitArea & ")"
        ResultsGrid(1, 16) = "(" & UnitVel & ")"
        ResultsGrid(1, 17) = ""
        ResultsGrid(1, 18) = "(" & UnitFeet & ")"
        ResultsGrid(1, 19) = "(" & UnitQ & ")"
        ResultsGrid(1, 20) = "(" & UnitArea & ")"
        ResultsGrid(1, 21) = "(" & UnitVel & ")"
        ResultsGrid(1, 22) = ""
        ResultsGrid(1, 23) = "(" & UnitFeet & ")"


        ' The two label rows take the header background so they read as part of the header.
        ResultsGrid.Rows(0).Background = ResultsGrid.ColumnHeaderBackground
        ResultsGrid.Rows(1).Background = ResultsGrid.ColumnHeaderBackground
        ' Freeze the top two rows and Station and Name Columns
        ResultsGrid.Rows.Frozen = 2
        ' The last column is allowed to shrink to 1 and takes the remaining width as a star
        ' column, which fills any space left of the grid.
        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).MinWidth = 1                     'Dont auto-size the last column
        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

    End Sub

End Class
