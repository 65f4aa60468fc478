' Refreshes the inlet input grid and its combo boxes from the per-inlet arrays at index InNo, so
' InNo must be set before the call. Each refresh first makes groups and rows visible. It then
' writes the values and hides the rows that do not apply to the inlet type (Inltype), location
' (InlSag) and method (InMethod). Some values are written back into the arrays along the way:
' defaults for GutterNv and InQIncr, InlSag for medians, and InSw/InSx when My.Settings.IsReg is
' False. It ends by rebuilding the inlet list and selecting the matching entry.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits Window




    ''' <summary>
    ''' Grid rows are addressed by fixed index. Row 4 holds InL, 5 InTh, 7 GArea, 8 GtW, 9 GtL, 11
    ''' InSx, 12 InSw, 13 InGw, 14 DepInl, 15 InGs, 16 GutterNv, 18 Clog and 21 the method-dependent
    ''' value.
    ''' </summary>
    Public Sub UpdateInInputGrid()
        InInputGrid.ColumnHeaders(0, 0) = Format(InNo, "#0")
        InInputGrid(0, 0) = InId(InNo)

        ' Expands every group first, because only type 0 collapses them and other types rely on
        ' them being open.
        For Each row As GroupRow In InInputGrid.Rows.OfType(Of GroupRow)
            row.IsCollapsed = False
        Next

        ' Item 1's text includes the current curb opening setting, for example "Curb - Inclined";
        ' combo indexes equal the stored Inltype and InlSag codes.
        InlTypecmb.Items(1) = "Curb - " & DCurbOpening
        InlTypecmb.SelectedIndex = Inltype(InNo)
        InlLoccmb.SelectedIndex = InlSag(InNo)
        InInputGrid(4, 0) = Format(InL(InNo), UnitFormat)
        InInputGrid(5, 0) = Format(InTh(InNo), InchmmFormat)

        InInputGrid(7, 0) = Format(GArea(InNo), UnitFormat)
        InInputGrid(8, 0) = Format(GtW(InNo), UnitFormat)
        InInputGrid(9, 0) = Format(GtL(InNo), UnitFormat)
        ' When IsReg is False, InSw is overwritten with 0.1 and InSx with 0.023 for types 1, 2, 3
        ' and 5, or 0.3 for type 4, on every refresh. Type 0 keeps its stored InSx.
        If Not My.Settings.IsReg Then
            InSw(InNo) = 0.1
            Select Case Inltype(InNo)
                Case 1, 2, 3, 5
                    InSx(InNo) = 0.023
                Case 4
                    InSx(InNo) = 0.3
            End Select
            InInputGrid(11, 0) = Format(InSx(InNo), "0.000") & "*"
            InTvLabel.Visibility = Visibility.Visible
        Else
            InInputGrid(11, 0) = Format(InSx(InNo), "0.000")
            InTvLabel.Visibility = Visibility.Hidden
        End If
        ' Rows 3 and 6 are reset to visible here; type 0 leaves these flags alone and relies on
        ' collapsed groups instead.
        InInputGrid.Rows(3).Visible = True
        InInputGrid.Rows(6).Visible = True

        Select Case Inltype(InNo)
            ' Collapsing the group rows hides their children without changing each row's own
            ' Visible flag.
            Case 0 'None
                For Each row As GroupRow In InInputGrid.Rows.OfType(Of GroupRow)
                    row.IsCollapsed = True
                Next
            Case 1 'Curb
                InInputGrid.Rows(3).Visible = True
                InInputGrid.Rows(4).Visible = True
                InInputGrid.Rows(5).Visible = True

                InInputGrid.Rows(6).Visible = False
                InInputGrid.Rows(7).Visible = False
                InInputGrid.Rows(8).Visible = False
                InInputGrid.Rows(9).Visible = False

                InInputGrid.Rows(12).Visible = True
                InInputGrid.Rows(13).Visible = True
                InInputGrid(12, 0) = Format(InSw(InNo), "0.000")
                InInputGrid(13, 0) = Format(InGw(InNo), UnitFormat)

                ' An "Inclined" curb opening has no DepInl row; any other setting shows and fills
                ' it.
                If DCurbOpening = "Inclined" Then
                    InInputGrid.Rows(14).Visible = False
                Else
                    InInputGrid.Rows(14).Visible = True
                    InInputGrid(14, 0) = Format(DepInl(InNo), InchmmFormat)
                End If

                ' A zero or negative roughness is replaced by DGutterNv and stored back, so the
                ' array never keeps a non-positive value once the inlet is shown.
                If GutterNv(InNo) <= 0 Then GutterNv(InNo) = DGutterNv
                InInputGrid(16, 0) = Format(GutterNv(InNo), "0.000")
                InInputGrid.Rows(16).Visible = True

                ' InlSag 0 shows InGs and GutterNv; any other value hides both. This overrides the
                ' row 16 visibility set just above.
                If InlSag(InNo) = 0 Then
                    InInputGrid(15, 0) = Format(InGs(InNo), "0.000")
                    InInputGrid.Rows(15).Visible = True
                    InInputGrid.Rows(16).Visible = True
                Else
                    InInputGrid.Rows(15).Visible = False
                    InInputGrid.Rows(16).Visible = False
                End If
            Case 2 'Gutter
                InInputGrid.Rows(3).Visible = False
                InInputGrid.Rows(4).Visible = False
                InInputGrid.Rows(5).Visible = False

                InInputGrid.Rows(6).Visible = True
                InInputGrid.Rows(7).Visible = True
                InInputGrid.Rows(8).Visible = True
                InInputGrid.Rows(9).Visible = True

                InInputGrid(12, 0) = Format(InSw(InNo), "0.000")
                InInputGrid(13, 0) = Format(InGw(InNo), UnitFormat)
                InInputGrid.Rows(14).Visible = True
                InInputGrid(14, 0) = Format(DepInl(InNo), InchmmFormat)


                If GutterNv(InNo) <= 0 Then GutterNv(InNo) = DGutterNv
                InInputGrid(16, 0) = Format(GutterNv(InNo), "0.000")
                InInputGrid.Rows(12).Visible = True
                InInputGrid.Rows(13).Visible = True
                InInputGrid.Rows(16).Visible = True

                ' InlSag 0 also hides row 7 (GArea), while other values show it; rows 8 and 9 stay
                ' visible either way.
                If InlSag(InNo) = 0 Then
                    InInputGrid(15, 0) = Format(InGs(InNo), "0.000")
                    InInputGrid.Rows(15).Visible = True
                    InInputGrid.Rows(7).Visible = False
                    InInputGrid.Rows(16).Visible = True
                Else
                    InInputGrid.Rows(15).Visible = False
                    InInputGrid.Rows(7).Visible = True
                    InInputGrid.Rows(16).Visible = False
                End If
            ' Shows the rows of both the curb and gutter types; row 7 is decided by InlSag below,
            ' as for type 2.
            Case 3 'Curb & Gutter
                InInputGrid.Rows(3).Visible = True
                InInputGrid.Rows(4).Visible = True
                InInputGrid.Rows(5).Visible = True
                InInputGrid.Rows(6).Visible = True
                InInputGrid.Rows(8).Visible = True
                InInputGrid.Rows(9).Visible = True
                InInputGrid(12, 0) = Format(InSw(InNo), "0.000")
                InInputGrid(13, 0) = Format(InGw(InNo), UnitFormat)
                InInputGrid.Rows(14).Visible = True
                InInputGrid(14, 0) = Format(DepInl(InNo), InchmmFormat)

                If GutterNv(InNo) <= 0 Then GutterNv(InNo) = DGutterNv
                InInputGrid(16, 0) = Format(GutterNv(InNo), "0.000")
                InInputGrid.Rows(12).Visible = True
                InInputGrid.Rows(13).Visible = True
                InInputGrid.Rows(16).Visible = True
                If InlSag(InNo) = 0 Then
                    InInputGrid(15, 0) = Format(InGs(InNo), "0.000")
                    InInputGrid.Rows(15).Visible = True
                    InInputGrid.Rows(7).Visible = False
                    InInputGrid.Rows(16).Visible = True
                Else
                    InInputGrid.Rows(15).Visible = False
                    InInputGrid.Rows(7).Visible = True
                    InInputGrid.Rows(16).Visible = False
                End If
            Case 4 'Median
                ' A median is always treated as InlSag 1 and stored that way, so rows 15 and 16
                ' stay hidden, together with rows 6 to 9 and 12 to 14.
                InlSag(InNo) = 1
                InInputGrid.Rows(3).Visible = True
                InInputGrid.Rows(4).Visible = True
                InInputGrid.Rows(5).Visible = True
                InInputGrid.Rows(6).Visible = False
                InInputGrid.Rows(7).Visible = False
                InInputGrid.Rows(8).Visible = False
                InInputGrid.Rows(9).Visible = False
                InInputGrid.Rows(12).Visible = False
                InInputGrid.Rows(13).Visible = False
                InInputGrid.Rows(14).Visible = False
                InInputGrid.Rows(15).Visible = False
                InInputGrid.Rows(16).Visible = False
            ' A shoulder shows InGw but neither InSw (row 12) nor DepInl (row 14); row 7 and rows
            ' 15 and 16 follow InlSag as for the gutter types.
            Case 5 'Shoulder
                InInputGrid.Rows(3).Visible = False
                InInputGrid.Rows(4).Visible = False
                InInputGrid.Rows(5).Visible = False
                InInputGrid.Rows(6).Visible = True
                InInputGrid.Rows(8).Visible = True
                InInputGrid.Rows(9).Visible = True
                InInputGrid.Rows(12).Visible = False
                InInputGrid.Rows(13).Visible = True
                InInputGrid.Rows(14).Visible = False
                InInputGrid.Rows(16).Visible = True
                InInputGrid(13, 0) = Format(InGw(InNo), UnitFormat)
                If GutterNv(InNo) <= 0 Then GutterNv(InNo) = DGutterNv
                InInputGrid(16, 0) = Format(GutterNv(InNo), "0.000")
                If InlSag(InNo) = 0 Then
                    InInputGrid(15, 0) = Format(InGs(InNo), "0.000")
                    InInputGrid.Rows(15).Visible = True
                    InInputGrid.Rows(7).Visible = False
                    InInputGrid.Rows(16).Visible = True
                Else
                    InInputGrid.Rows(15).Visible = False
                    InInputGrid.Rows(7).Visible = True
                    InInputGrid.Rows(16).Visible = False
                End If
        End Select

        ' When IsReg is False, row 12 is rewritten with two decimals and a marker, for example 0.1
        ' becomes "0.10*", even if that row is hidden.
        If Not My.Settings.IsReg Then InInputGrid(12, 0) = Format(InSw(InNo), "0.00") & "*"
        InInputGrid(18, 0) = Format(Clog(InNo), "0")
        InMethodcmb.SelectedIndex = InMethod(InNo)
        ' Row 21 is made editable again before the switch, because method 2 makes it read-only and
        ' the flag would otherwise stay set after a method change.
        InInputGrid.Rows(21).IsReadOnly = False
        Select Case InMethod(InNo)
            Case 0
                InInputGrid.RowHeaders(21, 0) = "Maximum Depth (" & UnitIn & ") "
                InInputGrid(21, 0) = Format(InQIncr(InNo), "0")
                ' A value below 1 is replaced and stored back: 150 when GoMetric, otherwise 6. So
                ' 0.5 displays "6.0" instead of the "1" written just above.
                If InQIncr(InNo) < 1 Then
                    If GoMetric Then
                        InInputGrid(21, 0) = "150"
                        InQIncr(InNo) = 150
                    Else
                        InInputGrid(21, 0) = "6.0"
                        InQIncr(InNo) = 6
                    End If
                End If
            Case 1
                InInputGrid.RowHeaders(21, 0) = "Q (" & UnitQ & ") "
                ' A zero InQMax is seeded from the peak of the current hydrograph HyNo, if that
                ' peak is positive. InQMin is set to the same value, and the cell text names the
                ' source, for example "<value> - Hydrograph 2".
                If (InQMax(InNo) = 0) And (Qpk(HyNo) > 0) Then
                    InQMax(InNo) = Qpk(HyNo)
                    InQMin(InNo) = Qpk(HyNo)
                    InInputGrid(21, 0) = Format(InQMax(InNo), UnitFormat) & " - Hydrograph " & HyNo.ToString
                Else
                    InInputGrid(21, 0) = Format(InQMax(InNo), UnitFormat)
                End If
            Case 2 'Discharge Table
                InInputGrid.RowHeaders(21, 0) = "Discharge Table"
                ' A new button is built on each refresh and placed in the cell; InUserDefQ refers
                ' to the latest one.
                InUserDefQ = New Button With {
                    .Margin = New Thickness(-2, 1.5, -2, 1.5),
                    .Padding = New Thickness(5, 0, 0, 1),
                    .IsTabStop = False,
                    .VerticalContentAlignment = VerticalAlignment.Top,
                    .Content = "Define..."
                }
                InInputGrid(21, 0) = InUserDefQ
                ' Read-only keeps the cell from being edited as text while it holds the button.
                InInputGrid.Rows(21).IsReadOnly = True
        End Select

        ' Moves the grid selection back to the top-left cell after the rebuild.
        InInputGrid.Select(0, 0, False)
        ' The list index is InNo - 1, so the list is zero-based while the arrays are read at InNo
        ' directly.
        UpdateInList()
        InlList.SelectedIndex = InNo - 1
    End Sub


End Class
