' Fills the weir input and output grids for the weir selected by WrNo, reading the per-weir arrays
' indexed by it and in places writing defaults back into them. UpdateWrInputGrid lays out the
' input rows by shape (WrType) and calculation method (WrMethod). SetupWeirOutputGrid sets the
' output headers and column widths, and UpdateWrOutputGrid writes the computed results into them.
' The shape combo handler changes the shape and resets its defaults. It then runs the refresh
' chain: input grid, cleared output grid, plots through PlotDirectorWr, then the weir list. All of
' these read WrNo (and HyNo for discharge), so those must be set before any call.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports StudioExpress.MainMod
Imports System.Math

Partial Public Class MainWindow
    Inherits System.Windows.Window

''' <summary>
''' Rebuilds the input grid for weir WrNo from the stored arrays, showing, relabelling or hiding
''' rows 3 to 8 by shape and filling row 11 by calculation method. Some branches write defaults back
''' into the arrays, so calling it can change stored data as well as the display. It ends by
''' refreshing and selecting the weir list.
''' </summary>
Public Sub UpdateWrInputGrid()

    ' Inputs the settings stored under the current weir number
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    WrInputGrid.ColumnHeaders(0, 0) = Format(WrNo, "#0")
    WrInputGrid.Item(0, 0) = WrId(WrNo)
    ' Row 7 is hidden here and turned back on only in the Case 5 branch, where it carries the
    ' total depth that the other shapes show in row 5.
    WrInputGrid.Rows(7).Visible = False
    WrShapecmb.SelectedIndex = WrType(WrNo)
    ' Every group row is expanded first so that a previous shape-0 weir, which collapses them all,
    ' does not leave the next weir's rows hidden.
    For Each R As GroupRow In WrInputGrid.Rows.OfType(Of GroupRow)
        R.IsCollapsed = False
    Next
    ' The label is hidden by default and shown again only by the branches that lock the crest
    ' length.
    WrTvLabel.Visibility = Visibility.Collapsed

    Select Case WrType(WrNo)

        ' Shape 0 collapses every group row and fills no shape-specific fields.
        Case 0
            For Each R As GroupRow In WrInputGrid.Rows.OfType(Of GroupRow)
                R.IsCollapsed = True
            Next

        Case 1, 2
            WrInputGrid.Rows(3).Visible = True                                                                          ' Crest length
            WrInputGrid.RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") "
            ' A zero or negative stored length shows as a blank cell rather than 0; depth and
            ' elevations below follow the same pattern.
            If WrCrestLen(WrNo) > 0 Then
                WrInputGrid.Item(3, 0) = Format(WrCrestLen(WrNo), UnitFormat)
            Else
                WrInputGrid.Item(3, 0) = ""
            End If

            ' When unregistered, the stored crest length itself is overwritten, not just the
            ' display: 1 in metric units or 5 otherwise, and an asterisk is appended to the cell.
            If Not My.Settings.IsReg Then
                If GoMetric Then WrCrestLen(WrNo) = 1 Else WrCrestLen(WrNo) = 5 ' Lock length to be 5 feet if not registered
                WrInputGrid.Item(3, 0) = Format(WrCrestLen(WrNo), UnitFormat) & "*"
                WrTvLabel.Visibility = Visibility.Visible
            End If

            WrInputGrid.Rows(4).Visible = False
            WrInputGrid.Rows(5).Visible = True                                                                       ' Total depth
            WrInputGrid.RowHeaders(5, 0) = "Total Depth (" & UnitFeet & ") "
            If WrdepthDia(WrNo) > 0 Then
                WrInputGrid.Item(5, 0) = Format(WrdepthDia(WrNo), UnitFormat)
            Else
                WrInputGrid.Item(5, 0) = ""
            End If

            WrInputGrid.RowHeaders(6, 0) = "Crest Elevation (" & UnitFeet & ") "           ' Crest elevation
            WrInputGrid.Rows(6).Visible = True
            If WrCrestEl(WrNo) > 0 Then
                WrInputGrid.Item(6, 0) = Format(WrCrestEl(WrNo), UnitFormat)
            Else
                WrInputGrid.Item(6, 0) = ""
            End If

            ' A positive stored coefficient wins. Zero falls back to the shape default:
            ' sharp-crested for type 1, broad-crested for type 2. A negative value writes nothing,
            ' leaving whatever row 8 already held.
            If WrCoeff(WrNo) > 0 Then
                WrInputGrid.Item(8, 0) = Format(WrCoeff(WrNo), UnitFormat)
            ElseIf WrCoeff(WrNo) = 0 Then
                If WrType(WrNo) = 1 Then
                    WrInputGrid.Item(8, 0) = Format(SharpCrestedWeirCoeff, UnitFormat)
                Else
                    WrInputGrid.Item(8, 0) = Format(BroadCrestedWeirCoeff, UnitFormat)
                End If
            End If

        Case 3
            WrInputGrid.Rows(3).Visible = True                                                                          ' Crest length
            WrInputGrid.RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") "
            If WrCrestLen(WrNo) > 0 Then
                WrInputGrid.Item(3, 0) = Format(WrCrestLen(WrNo), UnitFormat)
            Else
                WrInputGrid.Item(3, 0) = ""
            End If

            If Not My.Settings.IsReg Then
                If GoMetric Then WrCrestLen(WrNo) = 1 Else WrCrestLen(WrNo) = 5 ' Lock length to be 5 feet if not registered
                WrInputGrid.Item(3, 0) = Format(WrCrestLen(WrNo), UnitFormat) & "*"
                WrTvLabel.Visibility = Visibility.Visible
            End If

            WrInputGrid.RowHeaders(4, 0) = "Side Slope, z:1 "                           ' Side slope
            WrInputGrid.Rows(4).Visible = True
            If WrSideSlope(WrNo) > 0 Then
                ' Only an exact slope of 0.25 gets the Cipoletti tag and the Ccip coefficient; the
                ' comparison is exact, so 0.2500001 gets the plain label.
                If WrSideSlope(WrNo) = 0.25 Then
                    WrInputGrid.Item(4, 0) = Format(WrSideSlope(WrNo), "0.0#") & " Cipoletti"
                    WrInputGrid.Item(8, 0) = Format(Ccip, "0.000")
                Else
                    WrInputGrid.Item(4, 0) = Format(WrSideSlope(WrNo), "0.0#")
                End If
            Else
                ' With no slope stored, the display assumes 0.25, but WrSideSlope itself stays
                ' zero here.
                WrInputGrid.Item(4, 0) = "0.25 Cipoletti"
                WrInputGrid.Item(8, 0) = Format(Ccip, "0.000")
            End If

            WrInputGrid.RowHeaders(5, 0) = "Total Depth (" & UnitFeet & ") "        ' Total depth
            WrInputGrid.Rows(5).Visible = True
            If WrdepthDia(WrNo) > 0 Then
                WrInputGrid.Item(5, 0) = Format(WrdepthDia(WrNo), UnitFormat)
            Else
                WrInputGrid.Item(5, 0) = ""
            End If

            WrInputGrid.RowHeaders(6, 0) = "Crest Elevation (" & UnitFeet & ") "           ' Crest elevation
            WrInputGrid.Rows(6).Visible = True
            If WrCrestEl(WrNo) > 0 Then
                WrInputGrid.Item(6, 0) = Format(WrCrestEl(WrNo), UnitFormat)
            Else
                WrInputGrid.Item(6, 0) = ""
            End If

            ' These checks run after the slope block and overwrite row 8 again. First comes the
            ' stored coefficient, or the sharp-crested default for zero. Then, for a slope of
            ' exactly 0.25, Ccip is shown and also stored as the weir's coefficient.
            If WrCoeff(WrNo) > 0 Then WrInputGrid.Item(8, 0) = Format(WrCoeff(WrNo), UnitFormat)
            If WrCoeff(WrNo) = 0 Then WrInputGrid.Item(8, 0) = Format(SharpCrestedWeirCoeff, UnitFormat)
            If WrSideSlope(WrNo) = 0.25 Then
                WrInputGrid.Item(8, 0) = Format(Ccip, "0.000")
                WrCoeff(WrNo) = Ccip
            End If

        Case 4
            WrInputGrid.Rows(3).Visible = False                                         ' Turn off the crest length row
            WrInputGrid.Rows(4).Visible = True
            WrInputGrid.RowHeaders(4, 0) = "Total Angle (deg) "                          ' This is the V-weir angle
            ' A missing angle defaults to 90 degrees, and that default is stored, not just shown.
            If WrAngle(WrNo) > 0 Then
                WrInputGrid.Item(4, 0) = Format(WrAngle(WrNo), "0")
            Else
                WrInputGrid.Item(4, 0) = "90"
                WrAngle(WrNo) = 90
            End If

            WrInputGrid.RowHeaders(5, 0) = "Total Depth (" & UnitFeet & ") "
            WrInputGrid.Rows(5).Visible = True                                        ' Turn on and fill in the total depth
            If WrdepthDia(WrNo) > 0 Then
                WrInputGrid.Item(5, 0) = Format(WrdepthDia(WrNo), UnitFormat)
            Else
                WrInputGrid.Item(5, 0) = ""
            End If

            WrInputGrid.RowHeaders(6, 0) = "Crest Elevation (" & UnitFeet & ") "
            WrInputGrid.Rows(6).Visible = True
            If WrCrestEl(WrNo) > 0 Then
                WrInputGrid.Item(6, 0) = Format(WrCrestEl(WrNo), UnitFormat)
            Else
                WrInputGrid.Item(6, 0) = ""
            End If
            ' Worked example: the 90-degree default gives tan(45°) = 1, so the cell shows 2.54; a
            ' 60-degree notch gives 2.54 × tan(30°) ≈ 1.466. The value is recomputed from the
            ' angle on every refresh, so any stored coefficient is ignored for this shape.
            WrInputGrid.Item(8, 0) = Format(2.54 * Tan((WrAngle(WrNo) / 2) * PI / 180), UnitFormat) ' This formula is Q=(2.54tan(Theta/2)*H^(5/2))

        ' Here row 4 holds the lower crest length, rows 5 and 6 the upstream and downstream crest
        ' elevations, and row 7 the depth.
        Case 5 ' Trapezoidal
            WrInputGrid.RowHeaders(3, 0) = "Total Crest Length (" & UnitFeet & ") " ' Total crest length
            WrInputGrid.Rows(3).Visible = True
            If WrCrestLen(WrNo) > 0 Then
                WrInputGrid.Item(3, 0) = Format(WrCrestLen(WrNo), UnitFormat)
            Else
                WrInputGrid.Item(3, 0) = ""
            End If

            If Not My.Settings.IsReg Then
                If GoMetric Then WrCrestLen(WrNo) = 1 Else WrCrestLen(WrNo) = 5 ' Lock length to be 5 feet if not registered
                WrInputGrid.Item(3, 0) = Format(WrCrestLen(WrNo), UnitFormat) & "*"
                WrTvLabel.Visibility = Visibility.Visible
            End If

            WrInputGrid.Rows(4).Visible = True                                                                 ' Lower crest length
            WrInputGrid.RowHeaders(4, 0) = "Lower Crest Length (" & UnitFeet & ") "
            If WrLenX(WrNo) > 0 Then
                WrInputGrid.Item(4, 0) = Format(WrLenX(WrNo), UnitFormat)
            Else
                WrInputGrid.Item(4, 0) = ""
            End If

            WrInputGrid.Rows(5).Visible = True                                                                ' Crest elevation
            WrInputGrid.RowHeaders(5, 0) = "Crest Elev Up (" & UnitFeet & ") "
            If WrCrestElUp(WrNo) > 0 Then
                WrInputGrid.Item(5, 0) = Format(WrCrestElUp(WrNo), UnitFormat)
            Else
                WrInputGrid.Item(5, 0) = ""
            End If

            WrInputGrid.Rows(6).Visible = True                         ' Crest elevation
            WrInputGrid.RowHeaders(6, 0) = "Crest Elev Dn (" & UnitFeet & ") "
            If WrCrestEl(WrNo) > 0 Then
                WrInputGrid.Item(6, 0) = Format(WrCrestEl(WrNo), UnitFormat)
            Else
                WrInputGrid.Item(6, 0) = ""
            End If

            WrInputGrid.Rows(7).Visible = True
            If WrdepthDia(WrNo) > 0 Then
                WrInputGrid.Item(7, 0) = Format(WrdepthDia(WrNo), UnitFormat)
            Else
                WrInputGrid.Item(7, 0) = ""
            End If

            ' Unlike shapes 1 to 3, any non-positive coefficient, negative included, falls back to
            ' the sharp-crested default.
            If WrCoeff(WrNo) > 0 Then
                WrInputGrid.Item(8, 0) = Format(WrCoeff(WrNo), UnitFormat)
            Else
                WrInputGrid.Item(8, 0) = Format(SharpCrestedWeirCoeff, UnitFormat)
            End If

    End Select

    WrMethodcmb.SelectedIndex = WrMethod(WrNo)
    ' Row 11 is made editable first because the Case 3 branch may have locked it for a previous
    ' weir.
    WrInputGrid.Rows(11).IsReadOnly = False
    Select Case WrMethod(WrNo)
        Case 0
            WrInputGrid.RowHeaders(11, 0) = "No. Increments "
            WrInputGrid.Item(11, 0) = Format(WrQIncr(WrNo), "0")
            ' Fewer than one increment shows 10 in the cell, but WrQIncr itself is left unchanged.
            If WrQIncr(WrNo) < 1 Then WrInputGrid.Item(11, 0) = "10"
        Case 1
            WrInputGrid.RowHeaders(11, 0) = "Q (" & UnitQ & ") "
            ' With no minimum discharge stored and a positive peak on hydrograph HyNo, both
            ' minimum and maximum take that peak. For example, Qpk(HyNo) = 12.5 stores 12.5 in
            ' both and shows the hydrograph number beside it.
            If (WrQMin(WrNo) = 0) And (Qpk(HyNo) > 0) Then
                WrQMax(WrNo) = Qpk(HyNo)
                WrQMin(WrNo) = Qpk(HyNo)
                WrInputGrid.Item(11, 0) = Format(WrQMax(WrNo), UnitFormat) & " - Hydrograph " & HyNo.ToString
            Else
                WrInputGrid.Item(11, 0) = Format(WrQMax(WrNo), UnitFormat)
            End If
        Case 2
            WrInputGrid.RowHeaders(11, 0) = "Depth (" & UnitFeet & ") "
            WrInputGrid.Item(11, 0) = Format(WrKnownD(WrNo), UnitFormat)
        Case 3
            WrInputGrid.RowHeaders(11, 0) = "Discharge Table"
            ' A new Button is created on every refresh and placed in the cell. The row is then
            ' made read-only so the cell is not edited as text.
            WrUserDefQ = New Button
            WrUserDefQ.Margin = New Thickness(-2, 1.5, -2, 1.5)
            WrUserDefQ.Padding = New Thickness(5, 0, 0, 1)
            WrUserDefQ.IsTabStop = False
            WrUserDefQ.VerticalContentAlignment = VerticalAlignment.Top
            WrUserDefQ.Content = "Define..."
            WrInputGrid.Item(11, 0) = WrUserDefQ
            WrInputGrid.Rows(11).IsReadOnly = True
    End Select

    ' A zero or negative tailwater shows the word Optional instead of a number.
    If WrTw(WrNo) > 0 Then
        WrInputGrid.Item(13, 0) = Format(WrTw(WrNo), UnitFormat)
    Else
        WrInputGrid.Item(13, 0) = "Optional"
    End If

    WrInputGrid.Select(0, 0, False)
    UpdateWrList()
    ' Weir numbers start at 1 while list indexes start at 0, so weir 1 selects list item 0.
    WrList.SelectedIndex = WrNo - 1

End Sub

''' <summary>
''' Clears the output grid and recreates its rows, two header rows and column widths. It adds
''' NPointsWr + 1 rows, one more than UpdateWrOutputGrid creates when it rebuilds the rows.
''' </summary>
Public Sub SetupWeirOutputGrid()

    WrOutputGrid.Rows.Clear()                                                                                                   ' Start output table at the beginning
    For SharedIndex = 1 To NPointsWr(WrNo) + 1
        WrOutputGrid.Rows.Add(New Row)
    Next                                                                                                                        ' sets row number as number of points

    WrOutputGrid.ColumnHeaders.Rows(0).AllowMerging = True

    WrOutputGrid.Marquee.StrokeThickness = 1
    WrOutputGrid.IsReadOnly = True

    With WrOutputGrid
        .ColumnHeaders.Rows(0).Height = "22"
        .ColumnHeaders.Rows(0).AllowMerging = True
        .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        ' Columns 0 and 1 share the text Discharge in header row 0, so with merging enabled they
        ' show as one heading above Descr and the discharge unit.
        .ColumnHeaders(0, 0) = "Discharge"
        .ColumnHeaders(0, 1) = "Discharge"
        .ColumnHeaders(0, 2) = "WS Elev"
        .ColumnHeaders(0, 3) = "Depth"
        .ColumnHeaders(0, 4) = "Area"
        .ColumnHeaders(0, 5) = "Velocity"
        .ColumnHeaders(0, 6) = "Top Width"
        .ColumnHeaders(0, 7) = "Vel Head"
        .ColumnHeaders(0, 8) = "Yc"

        .ColumnHeaders.Rows(1).Height = "22"
        .ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
        .ColumnHeaders(1, 0) = "Descr"
        .ColumnHeaders(1, 1) = "(" & UnitQ & ")"
        .ColumnHeaders(1, 2) = "(" & UnitFeet & ")"
        .ColumnHeaders(1, 3) = "(" & UnitFeet & ")"
        .ColumnHeaders(1, 4) = "(" & UnitArea & ")"
        .ColumnHeaders(1, 5) = "(" & UnitVel & ")"
        .ColumnHeaders(1, 6) = "(" & UnitFeet & ")"
        .ColumnHeaders(1, 7) = "(" & UnitFeet & ")"
        .ColumnHeaders(1, 8) = "(" & UnitFeet & ")"

        ' Every column is set to 75 units wide and centred, then columns 6 and 7 are widened to
        ' 100.
        For SharedIndex = 0 To WrOutputGrid.Columns.Count - 1
            .Columns(SharedIndex).Width = New GridLength(75)
            .Columns(SharedIndex).HorizontalAlignment = HorizontalAlignment.Center
        Next
        WrOutputGrid.Columns(6).Width = New GridLength(100)
        WrOutputGrid.Columns(7).Width = New GridLength(100)
    End With

    ' The last column is star-sized so it stretches to fill any remaining width, never below 10
    ' units.
    WrOutputGrid.Columns(WrOutputGrid.Columns.Count - 1).MinWidth = 10
    WrOutputGrid.Columns(WrOutputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

End Sub

''' <summary>
''' Writes the computed results for weir WrNo into the output grid, one row per point. The result
''' arrays are indexed from 1 and the grid rows from 0, hence RowNumMinusOne. With no points the
''' grid is simply emptied.
''' </summary>
Public Sub UpdateWrOutputGrid()

    Dim RowNumMinusOne As Integer

    If NPointsWr(WrNo) > 0 Then

        ' The Yc column is shown only for shape 2, matching the cells written at the end of each
        ' row.
        If WrType(WrNo) = 2 Then
            WrOutputGrid.Columns(8).Visible = True
        Else
            WrOutputGrid.Columns(8).Visible = False
        End If

        WrOutputGrid.Rows.Clear()
        For SharedIndex = 1 To NPointsWr(WrNo)
            WrOutputGrid.Rows.Add(New Row)
        Next

        For SharedIndex = 1 To NPointsWr(WrNo)
            RowNumMinusOne = SharedIndex - 1
            ' A point gets cells only if it has a positive discharge or the weir has a tailwater;
            ' other rows stay blank.
            If (WrQ(WrNo, SharedIndex) > 0) Or (WrTw(WrNo) > 0) Then
                If WrMethod(WrNo) = 3 Then
                    WrOutputGrid.Item(RowNumMinusOne, 0) = WrUserQsID(SharedIndex, WrNo)
                End If
                If WrQ(WrNo, SharedIndex) > 0 Then
                    WrOutputGrid.Item(RowNumMinusOne, 1) = Format(WrQ(WrNo, SharedIndex), UnitFormat)
                Else
                    ' A non-positive discharge puts the UnitFormat text itself in the cell instead
                    ' of a formatted number; the velocity and velocity-head columns do the same.
                    WrOutputGrid.Item(RowNumMinusOne, 1) = UnitFormat
                End If
                ' Water-surface elevation is crest elevation plus depth, e.g. 100.00 + 1.25 =
                ' 101.25.
                WrOutputGrid.Item(RowNumMinusOne, 2) = Format(WrCrestEl(WrNo) + WrDepth(WrNo, SharedIndex), UnitFormat)
                WrOutputGrid.Item(RowNumMinusOne, 3) = Format(WrDepth(WrNo, SharedIndex), UnitFormat)
                WrOutputGrid.Item(RowNumMinusOne, 4) = Format(WrArea(WrNo, SharedIndex), UnitFormat)
                If WrVel(WrNo, SharedIndex) > 0 Then
                    WrOutputGrid.Item(RowNumMinusOne, 5) = Format(WrVel(WrNo, SharedIndex), UnitFormat)
                Else
                    WrOutputGrid.Item(RowNumMinusOne, 5) = UnitFormat
                End If
                WrOutputGrid.Item(RowNumMinusOne, 6) = Format(WrTopWid(WrNo, SharedIndex), UnitFormat)
                If WrEGL(WrNo, SharedIndex) > 0 Then
                    ' The velocity head is the energy grade value minus depth, e.g. 2.10 − 1.75 =
                    ' 0.35, and is filled only when WrEGL is positive.
                    WrOutputGrid.Item(RowNumMinusOne, 7) = Format(WrEGL(WrNo, SharedIndex) - WrDepth(WrNo, SharedIndex), UnitFormat)
                Else
                    WrOutputGrid.Item(RowNumMinusOne, 7) = UnitFormat
                End If
                If WrType(WrNo) = 2 Then WrOutputGrid.Item(RowNumMinusOne, 8) = Format(WrYc(WrNo, SharedIndex), UnitFormat)
            End If
        Next

        ' The description column, which holds the user discharge labels, is shown only for method
        ' 3.
        If WrMethod(WrNo) = 3 Then
            WrOutputGrid.Columns(0).Visible = True
        Else
            WrOutputGrid.Columns(0).Visible = False
        End If

        WrOutputGrid.Select(0, 0)
    Else
        WrOutputGrid.Rows.Clear()
    End If

End Sub

    ''' <summary>
    ''' Applies a new shape chosen in the combo box. If the index equals the stored shape it returns
    ''' at once, so closing the list without a change keeps the coefficient and results intact.
    ''' </summary>
    Private Sub WrShapecmb_DropDownClosed(sender As Object, e As EventArgs) Handles WrShapecmb.DropDownClosed
        If WrType(WrNo) = WrShapecmb.SelectedIndex Then Exit Sub
        WrType(WrNo) = WrShapecmb.SelectedIndex

        ' Each shape overwrites the stored coefficient with its default. Shape 3 with no slope
        ' becomes a 0.25 slope with Ccip. Shape 4 zeroes the crest length, since its input grid
        ' hides that row. Shape 0 changes nothing here.
        Select Case WrType(WrNo)
            Case 1
                WrCoeff(WrNo) = SharpCrestedWeirCoeff
            Case 2
                WrCoeff(WrNo) = BroadCrestedWeirCoeff
            Case 3
                If WrSideSlope(WrNo) = 0 Then
                    WrSideSlope(WrNo) = 0.25
                    WrCoeff(WrNo) = Ccip
                Else
                    WrCoeff(WrNo) = SharpCrestedWeirCoeff
                End If
            Case 4
                WrCrestLen(WrNo) = 0
            Case 5                                                                                                              ' set equal to trap hydraulics and Bentley input manual
                WrCoeff(WrNo) = SharpCrestedWeirCoeff
        End Select

        ' Order matters: the input grid is rebuilt from the new defaults, then NPointsWr is
        ' zeroed. That sends UpdateWrOutputGrid down its clearing branch, so the plots find no old
        ' points.
        WrCurrentCalc(WrNo) = False                                                                                               ' Flag calculations as needing recalculation

        UpdateWrInputGrid()
        NPointsWr(WrNo) = 0
        UpdateWrOutputGrid()
        PlotDirectorWr()
        UpdateWrList()

        ' Selection moves to the first shape input: row 3 for crest length, or row 4 for the angle
        ' on shape 4, where row 3 is hidden.
        Select Case WrType(WrNo)
            Case 1, 2
                WrInputGrid.Select(3, 0, False)
            Case 3
                WrInputGrid.Select(3, 0, False)
            Case 4
                WrInputGrid.Select(4, 0, False)
            Case 5
                WrInputGrid.Select(3, 0, False)
        End Select

    End Sub

''' <summary>
''' Redraws whichever plots are toggled on; both run if both buttons are checked, and a Nothing
''' state counts as unchecked because it is not equal to True.
''' </summary>
Public Sub PlotDirectorWr()
    If BtnWeirSection.IsChecked = True Then PlotWrSec()
    If BtnWeirRating.IsChecked = True Then PlotWrRating()
End Sub

End Class
