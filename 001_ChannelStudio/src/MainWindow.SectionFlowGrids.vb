' Loads the current section's data and the per-section flows into two FlexGrid editors and a
' section list, all from shared arrays indexed by section number 1 to MaxSec (RiverSta, SecId,
' ChType, ChFlow and others), with SecNo as the selected section and TotSec as the count in use.
' UpdateSecInputGrid copies one section into the single-column input grid and shows or hides rows
' by channel type and starting condition, then refreshes the status bar and list.
' SetupFlowInputGrid builds the flow grid once and hands off to UpdateFlowInputGrid, which fills
' it. Changing the channel shape or starting a cell edit turns off section navigation until the
' edit is confirmed.
Option Strict Off

Imports C1.WPF.FlexGrid
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading


Partial Public Class MainWindow
    Inherits System.Windows.Window


''' <summary>
''' Refreshes the section input grid from the arrays at index SecNo, one row per property, with
''' column 0 holding the value. Any exception ends the refresh quietly, so rows after the failing
''' step keep their previous contents.
''' </summary>
Public Sub UpdateSecInputGrid()

        Try

            ChInputGrid.ColumnHeaders(0, 0) = Format(SecNo, "#0")
            ChInputGrid(0, 0) = Format(RiverSta(SecNo), "0.##")
            ChInputGrid(1, 0) = SecId(SecNo)

            ' The grid is hidden when no section is selected or no reaches or sections exist, but
            ' the button logic below still runs.
            If SecNo = 0 Or TotRch = 0 Or TotSec = 0 Then
                ChInputGrid.Visibility = Windows.Visibility.Hidden
            Else
                ChInputGrid.Visibility = Windows.Visibility.Visible
            End If

            If TotSec > 0 Then
                ButNextSec.IsEnabled = True
                ButPrevSec.IsEnabled = True
            Else
                ButNextSec.IsEnabled = False
                ButPrevSec.IsEnabled = False
                ButChSectOk.IsEnabled = False
            End If
            ' When SecNo is 0, the routine stops here after setting the buttons, so the lookups
            ' below never run with index 0.
            If SecNo > 0 Then
                ButChSectOk.IsEnabled = False
            Else
                ButChSectOk.IsEnabled = False
                Exit Sub
            End If


            ' The first section shows "n/a" for rows 3 to 5 and collapses the group row at index
            ' 2. Every other section collapses only the group row at index 23 and expands the
            ' rest.
            If SecNo = 1 Then    'Left out banks/Cross Section now
                ChInputGrid(3, 0) = "n/a"
                ChInputGrid(4, 0) = "n/a"
                ChInputGrid(5, 0) = "n/a"

                For Each r As GroupRow In ChInputGrid.Rows.OfType(Of GroupRow)()
                    If r.Index = 2 Then
                        r.IsCollapsed = True
                    End If      'Collapse LOB etc.
                    If r.Index = 23 Then
                        r.IsCollapsed = False
                    End If      'Expand ToeLeft etc.
                Next

            Else        'Show ToeLeft etc.
                For Each es As GroupRow In ChInputGrid.Rows.OfType(Of GroupRow)()
                    If es.Index = 23 Then       'Collapse ToeLeft etc.
                        es.IsCollapsed = True
                    Else
                        es.IsCollapsed = False
                    End If

                Next

                ChInputGrid(3, 0) = Format(RlLOB(SecNo), "#.##")
                ChInputGrid(4, 0) = Format(RlCh(SecNo), "#.##")
                ChInputGrid(5, 0) = Format(RlROB(SecNo), "#.##")

            End If

            ' Type 0 (trapezoidal) shows the width, slope, depth and invert rows as editable
            ' values. Type 1 (station-elevation) puts a newly created "Define" button into row 8
            ' on every refresh and hides and locks rows 9 to 12.
            ChShape.SelectedIndex = ChType(SecNo)
            Select Case ChType(SecNo)
                Case 0                                       'Trapezoidal
                    ChInputGrid.RowHeaders(8, 0) = "Bottom Width (" & UnitFeet & ") "
                    ChInputGrid.RowHeaders(11, 0) = "Total Depth (" & UnitFeet & ") "
                    ChInputGrid.Rows(8).Visible = True
                    ChInputGrid(8, 0) = Format(ChBWidth(SecNo), UnitFormat)
                    ChInputGrid.Rows(9).Visible = True      'Side Slopes
                    ChInputGrid.Rows(10).Visible = True      'Side Slopes
                    ' A zero or negative slope is shown as "0" rather than left blank.
                    If SideSlopeL(SecNo) > 0 Then
                        ChInputGrid(9, 0) = Format(SideSlopeL(SecNo), "0.0#")
                    Else
                        ChInputGrid(9, 0) = "0"
                    End If
                    If SideSlopeR(SecNo) > 0 Then
                        ChInputGrid(10, 0) = Format(SideSlopeR(SecNo), "0.0#")
                    Else
                        ChInputGrid(10, 0) = "0"
                    End If
                    If ChDepth(SecNo) > 0 Then
                        ChInputGrid(11, 0) = Format(ChDepth(SecNo), UnitFormat)
                    Else
                        ChInputGrid(11, 0) = ""
                    End If
                    ChInputGrid.Rows(11).Visible = True       'Depth
                    ChInputGrid.Rows(12).Visible = True      'Invert El
                    ChInputGrid.Rows(12).IsReadOnly = False      'Invert El

                Case 1                                       'Station-Elev
                    ChInputGrid.Rows(8).Visible = True
                    ChInputGrid.RowHeaders(8, 0) = "Station-Elev Data "
                    ChInputGrid.RowHeaders(11, 0) = "Total Depth (" & UnitFeet & ") "
                    ChStaEl = New Button()
                    ChStaEl.Margin = New Thickness(-2, 1.5, -2, 1.5)
                    ChStaEl.Padding = New Thickness(5, 0, 0, 1)
                    ChStaEl.IsTabStop = False
                    ChStaEl.VerticalContentAlignment = System.Windows.VerticalAlignment.Top
                    ChStaEl.Content = "Define"

                    ChInputGrid(8, 0) = ChStaEl
                    ChInputGrid.Rows(9).Visible = False      'Side Slopes
                    ChInputGrid.Rows(10).Visible = False      'Side Slopes

                    ChInputGrid.Rows(11).Visible = False       'Depth
                    ChInputGrid.Rows(12).Visible = False      'Invert El
                    ChInputGrid.Rows(12).IsReadOnly = True      'Invert El

            End Select

            ' A value above 10000 * SIFt is reset to 0 in the shared array itself, not only in the
            ' display. It then falls through to the blank cell below.
            If ChInvEl(SecNo) > 10000 * SIFt Then       'The default is 0.  This was to detect a bad read (so an average could be used)
                ChInvEl(SecNo) = 0
            End If
            If ChInvEl(SecNo) > 0 Then
                ChInputGrid(12, 0) = Format(ChInvEl(SecNo), UnitFormat)
            Else
                ChInputGrid(12, 0) = ""
            End If

            ' Roughness values of zero or less show as empty cells, leaving the grid blank for
            ' unset data.
            If NvLOB(SecNo) > 0 Then
                ChInputGrid(14, 0) = Format(NvLOB(SecNo), "0.000")
            Else
                ChInputGrid(14, 0) = ""
            End If
            If NvCh(SecNo) > 0 Then
                ChInputGrid(15, 0) = Format(NvCh(SecNo), "0.000")
            Else
                ChInputGrid(15, 0) = ""
            End If
            If NvROB(SecNo) > 0 Then
                ChInputGrid(16, 0) = Format(NvROB(SecNo), "0.000")
            Else
                ChInputGrid(16, 0) = ""
            End If

            ' An unset left value is shown as "0". The right value below gets a fallback taken
            ' from the point data instead.
            If BStaL(SecNo) > 0 Then
                ChInputGrid(18, 0) = Format(BStaL(SecNo), "0.#")
            Else
                ChInputGrid(18, 0) = Format(0, "0")
            End If
            If BStaR(SecNo) > 0 Then
                ChInputGrid(19, 0) = Format(BStaR(SecNo), "0.#")
            Else    'Grab elev and stat from Sta Elev array
                Select Case ChType(SecNo)
                    Case 0      'Trapezoidal
                        ' Trapezoidal sections read the fifth point's index-0 value directly.
                        ChInputGrid(19, 0) = Format(StaEl(4, 0, SecNo), "0.#")
                    Case 1      'Sta-El
                        Dim Elev As Single = 0
                        ' Takes the largest index-0 value among points whose index-1 value is
                        ' positive. For example, points (10, 5), (40, 3) and (25, 0) give 40,
                        ' because the third point is skipped.
                        For Z = 1 To MaxSecPts
                            If StaEl(Z, 1, SecNo) > 0 Then
                                If StaEl(Z, 0, SecNo) > Elev Then
                                    Elev = StaEl(Z, 0, SecNo)
                                End If
                            End If
                        Next
                        ChInputGrid(19, 0) = Format(Elev, "0.#")
                End Select
            End If

            ' The defaults DefCContr and DefCExp are substituted only for display. The arrays keep
            ' their zero values.
            If CContr(SecNo) > 0 Then
                ChInputGrid(21, 0) = Format(CContr(SecNo), "0.0")
            Else
                ChInputGrid(21, 0) = Format(DefCContr, "0.0")
            End If
            If CExp(SecNo) > 0 Then
                ChInputGrid(22, 0) = Format(CExp(SecNo), "0.0")
            Else
                ChInputGrid(22, 0) = Format(DefCExp, "0.0")
            End If

            ' An empty StartHG is taken from the combo box, so the combo box and StartHG agree
            ' afterwards.
            If StartHG = "" Then StartHG = ChTw.SelectedItem

            ChTw.SelectedItem = StartHG
            ' Only "Known Elevation" shows rows 25 to 27 and makes them editable, filled from
            ' KnownEl(1) to KnownEl(3). These values are not indexed by section, so they are the
            ' same for every section.
            If StartHG = "Known Elevation" Then
                ChInputGrid.Rows(25).Visible = True
                ChInputGrid.Rows(25).IsReadOnly = False
                If KnownEl(1) > 0 Then
                    ChInputGrid(25, 0) = Format(KnownEl(1), UnitFormat)
                Else
                    ChInputGrid(25, 0) = ""
                End If

                ChInputGrid.Rows(26).Visible = True
                ChInputGrid.Rows(26).IsReadOnly = False
                If KnownEl(2) > 0 Then
                    ChInputGrid(26, 0) = Format(KnownEl(2), UnitFormat)
                Else
                    ChInputGrid(26, 0) = ""
                End If

                ChInputGrid.Rows(27).Visible = True
                ChInputGrid.Rows(27).IsReadOnly = False
                If KnownEl(3) > 0 Then
                    ChInputGrid(27, 0) = Format(KnownEl(3), UnitFormat)
                Else
                    ChInputGrid(27, 0) = ""
                End If
            Else
                ChInputGrid.Rows(25).Visible = False
                ChInputGrid.Rows(25).IsReadOnly = True
                ChInputGrid.Rows(26).Visible = False
                ChInputGrid.Rows(26).IsReadOnly = True
                ChInputGrid.Rows(27).Visible = False
                ChInputGrid.Rows(27).IsReadOnly = True
            End If

            StatusbarReachDistance()    '01-14-2018
            StatusbarSection()   'Update status bar

            ' The list is zero-based while sections start at 1, which is why SecNo - 1 is used as
            ' the list index.
            ChInputGrid.Select(1, 0, False)
            UpdateSecList()
            SecList.SelectedIndex = SecNo - 1

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds the flow grid with MaxSec rows, headed 1 to MaxSec, and two header rows for names and
    ''' units. Column 0 is a read-only station column, and columns 1 to 3 hold the three profiles.
    ''' The routine then fills the grid and places the selection on the first flow cell.
    ''' </summary>
    Public Sub SetupFlowInputGrid()

        FlowInputGrid.Rows.Clear()

        With FlowInputGrid.RowHeaders
            .Columns(0).Width = New GridLength(46)
            .Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
        End With

        For X = 1 To MaxSec
            FlowInputGrid.Rows.Add(New Row())
            FlowInputGrid.RowHeaders(X - 1, 0) = Format(X, "0")
        Next

        FlowInputGrid.Marquee.StrokeThickness = 1
        FlowInputGrid.IsReadOnly = False

        FlowInputGrid.TopLeftCells(0, 0) = "Sec"
        FlowInputGrid.TopLeftCells(1, 0) = "No."
        FlowInputGrid.TopLeftCells.Columns(0).HeaderHorizontalAlignment = Windows.HorizontalAlignment.Center

        With FlowInputGrid
            .ColumnHeaders.Rows(0).Height = "22"
            .ColumnHeaders.Rows(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "River Sta"
            .ColumnHeaders(0, 1) = "Prof 1"
            .ColumnHeaders(0, 2) = "Prof 2"
            .ColumnHeaders(0, 3) = "Prof 3"
            .ColumnHeaders.Rows(1).Height = "22"
            .ColumnHeaders.Rows(1).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .ColumnHeaders(1, 0) = "(" & UnitFeet & ")"
            .ColumnHeaders(1, 1) = "(" & UnitQ & ")"
            .ColumnHeaders(1, 2) = "(" & UnitQ & ")"
            .ColumnHeaders(1, 3) = "(" & UnitQ & ")"

            .Columns(0).Width = New GridLength(56)
            .Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .Columns(0).IsReadOnly = True

            ' This second width of 59 replaces the 56 set above for column 0.
            .Columns(0).Width = New GridLength(59)
            .Columns(1).Width = New GridLength(59)
            .Columns(2).Width = New GridLength(59)
            .Columns(1).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .Columns(2).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .Columns(3).HorizontalAlignment = Windows.HorizontalAlignment.Center

        End With

        ' The last column stretches to fill the remaining width but never goes below 50.
        FlowInputGrid.Columns(FlowInputGrid.Columns.Count - 1).MinWidth = 50
        FlowInputGrid.Columns(FlowInputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
        UpdateFlowInputGrid()

        FlowInputGrid.Select(0, 1, False)

    End Sub

    ''' <summary>
    ''' Writes station and flows for sections 1 to TotSec and blanks every row after that.
    ''' </summary>
    Public Sub UpdateFlowInputGrid()

        Dim River As Single
        Dim MStation As Integer
        Dim RStation As Single

        For X = 1 To MaxSec
            River = RiverSta(X)
            ' Stations are split into hundreds and remainder, with Fix truncating. For example,
            ' 1234.6 gives 12 and 34.6, which displays as "12+35". A remainder of 99.5 or more
            ' carries over, so 1299.7 displays as "13+00" instead of "12+100".
            MStation = Fix(River / 100)
            RStation = River - (MStation * 100)

            If X <= TotSec Then         ''''' Populate all rows and enable filled cells
                If RStation >= 99.5! Then
                    MStation = MStation + 1
                    RStation = 0!
                End If
                FlowInputGrid(X - 1, 0) = Format(MStation, "0") & "+" & Format(RStation, "00")

                For Y = 1 To 3
                    ' Flows of zero or less are shown as empty cells.
                    If ChFlow(Y, X) > 0 Then
                        FlowInputGrid(X - 1, Y) = Format(ChFlow(Y, X), "0.###")
                    Else
                        FlowInputGrid(X - 1, Y) = ""
                    End If
                Next
            Else            ''''' Populate rows and clear cells only *********************************        For rows greater than TotSec
                ' Rows past TotSec are cleared in the grid and also zeroed in RiverSta and ChFlow,
                ' so calling this after lowering TotSec discards the data of the removed sections.
                FlowInputGrid(X - 1, 0) = ""
                FlowInputGrid(X - 1, 1) = ""
                FlowInputGrid(X - 1, 2) = ""
                FlowInputGrid(X - 1, 3) = ""
                RiverSta(X) = 0
                ChFlow(1, X) = 0
                ChFlow(2, X) = 0
                ChFlow(3, X) = 0

            End If

        Next

        ' The OK button starts disabled after every refresh.
        ButFlowsOk.IsEnabled = False

        ' Moves the selection to the current section's row, in the Prof 1 column.
        If SecNo > 0 And SecNo <= TotSec Then       'Crosshairs in Input Grid
            FlowInputGrid.Select(SecNo - 1, 1, False)
        End If
    End Sub

    ''' <summary>
    ''' Builds a two-line entry for each slot, "number - id" followed by a carriage return and "Sta
    ''' m+rr", using the same station split and carry as the flow grid. The list is then rebound.
    ''' </summary>
    Public Sub UpdateSecList()

        Dim xList As New ArrayList()
        Dim dispBuffer As String = ""
        xList.Clear()
        For X = 1 To MaxSec
            ' Section 1 is listed even with a station of 0, as long as any section exists. Other
            ' slots without a station get a placeholder entry so that list positions still match
            ' section numbers.
            If RiverSta(X) > 0 Or (X = 1 And TotSec > 0) Then
                dispBuffer = Format(X, "#0") & " - " & SecId(X) & Chr(13)
                Dim River As Single
                Dim MStation As Integer
                Dim RStation As Single
                River = RiverSta(X)
                MStation = Fix(River / 100)
                RStation = River - (MStation * 100)
                If RStation >= 99.5! Then
                    MStation = MStation + 1
                    RStation = 0!
                End If
                dispBuffer = dispBuffer & "Sta " & Format(MStation, "0") & "+" & Format(RStation, "00")
            Else
                dispBuffer = Format(X, "0") & " -" & Chr(13) & " "
            End If
            xList.Add(dispBuffer)
        Next

        SecList.ItemsSource = xList
        SecList.SelectedIndex = SecNo - 1

    End Sub

    ''' <summary>
    ''' Picking the type the section already has does nothing, so no undo entry is made and results
    ''' stay current.
    ''' </summary>
    Private Sub ChShape_DropDownClosed(sender As Object, e As EventArgs) Handles ChShape.DropDownClosed
        If ChType(SecNo) = ChShape.SelectedIndex Then Exit Sub

        ' An undo step is recorded only once per editing session, guarded by StillGridEditing, and
        ' is taken before ChType changes so it captures the old shape.
        If StillGridEditing = False And SecNo > 0 Then
            SetUndoRedo("Edit " & SectionType(SecNo) & " Section", True)
            StillGridEditing = True
        End If

        ChType(SecNo) = ChShape.SelectedIndex

        ' Marks results out of date, then rebuilds the grid so the row layout matches the new
        ' type, redraws the section plot and refreshes the list.
        ResultsAreCurrent = False
        UpdateSecInputGrid()
        PlotChSec()
        UpdateSecList()

        ' Both types move the selection to row 8, which holds either the bottom width or the
        ' Define button.
        Select Case ChType(SecNo)
            Case 0
                ChInputGrid.Select(8, 0, False)        'Row, Column
            Case 1
                ChInputGrid.Select(8, 0, False)        'Row, Column
        End Select
    End Sub


    ''' <summary>
    ''' While a cell edit is open, moving to another section is blocked and the OK button is
    ''' enabled, so the edit must be confirmed first.
    ''' </summary>
    Private Sub ChInputGrid_BeginningEdit(sender As Object, e As CellEditEventArgs) Handles ChInputGrid.BeginningEdit
        ButNextSec.IsEnabled = False
        ButPrevSec.IsEnabled = False
        ButChSectOk.IsEnabled = True

        ImEditingSection = False        'Test
        Me.Canvas1.Cursor = Cursors.Arrow

    End Sub
End Class
