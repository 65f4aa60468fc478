' Builds and fills the inlet results table on the FlexGrid, maps clicks in that table back to line
' selections, and handles the report-type, report-order, benching, option and save commands around
' it. UpdateResultsInletsGrid first calls SetupResultsGridInlets to rebuild the columns, title
' rows and empty rows. It then writes one row per line from RepFirst to RepLast, starting at grid
' row 2. The report buttons set ReportNumber and redraw through UpdateResultsGrids.
' ResultsGrid_Click reverses the row numbering using ReverseRep and fills SelSet, which the
' benching handler later reads to apply its value to every selected line.
Imports System.IO
Imports Microsoft.Win32
Imports C1.WPF.FlexGrid
Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Windows.Input

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ' fields for displaying results on flex grid

    Public Sub SetupResultsGridInlets()
        'Resets results grid when report type is changed so that column widths adjust to results
        ResultsGrid.ItemsSource = Nothing
        ResultsGrid.RowHeaders.Rows.Clear()
        ResultsGrid.ColumnHeaders.Columns.Clear()
        ResultsGrid.Rows.Clear()
        ResultsGrid.Columns.Clear()

        'Add Columns
        For CursorX = 1 To 13
            ' Thirteen columns: 0 holds the line number, 1 and 2 hold id and type, 3 to 6 hold
            ' flows, 7 to 10 hold spreads and depths, and 11 holds efficiency. Column 12 has no
            ' heading and is stretched at the end to fill the remaining width.
            ResultsGrid.Columns.Add(New C1.WPF.FlexGrid.Column())
        Next
        ResultsGrid.RowHeaders.Columns(0).Width = New GridLength(0) 'remove row header column
        ResultsGrid.AllowMerging = C1.WPF.FlexGrid.AllowMerging.All

        'Add Rows
        Dim LineH As Integer = LastLineNo
        ' The grid gets at least 10 line rows plus three more, two of them for the title and unit
        ' rows. For example, LastLineNo 4 gives 13 rows and LastLineNo 25 gives 28.
        If LastLineNo < 10 Then LineH = 10
        For CursorX = 1 To LineH + 3
            ResultsGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
        Next
        For CursorX = 0 To ResultsGrid.Rows.Count - 1
            ResultsGrid.Rows(CursorX).Height = 23
        Next

        'Configure Grid Headers
        With ResultsGrid.ColumnHeaders
            CType(.Rows(0), RowCol).AllowMerging = True
            ResultsGrid.Columns(0).Width = New GridLength(50)
            CType(ResultsGrid.Columns(0), RowCol).HorizontalAlignment = HorizontalAlignment.Center
            ' Columns 1 to 11 get a default width of 75 and are centred. Columns 1 and 2 are then
            ' overridden to be wider and left aligned for text. The last column is left for the
            ' star sizing below.
            For CursorX = 1 To ResultsGrid.Columns.Count - 2
                ResultsGrid.Columns(CursorX).Width = New GridLength(75)
                CType(ResultsGrid.Columns(CursorX), RowCol).HorizontalAlignment = HorizontalAlignment.Center
            Next
            ResultsGrid.Columns(1).Width = New GridLength(120)
            CType(ResultsGrid.Columns(1), RowCol).HorizontalAlignment = HorizontalAlignment.Left

            ResultsGrid.Columns(2).Width = New GridLength(135)
            CType(ResultsGrid.Columns(2), RowCol).HorizontalAlignment = HorizontalAlignment.Left

            For CursorX = 0 To ResultsGrid.Rows.Count - 1
                ResultsGrid.Rows(CursorX).Height = 23
            Next
            With ResultsGrid
                .ColumnHeaders.Rows(0).Height = "25"
                CType(.ColumnHeaders.Rows(0), RowCol).HorizontalAlignment = HorizontalAlignment.Center
                ' Adjacent headings carry the same text, such as "Q" over columns 3 to 6, so that
                ' with merging allowed on this row they show as one label spanning the group.
                .ColumnHeaders(0, 0) = "Line"
                .ColumnHeaders(0, 1) = "Inlet"
                .ColumnHeaders(0, 2) = "Inlet"
                .ColumnHeaders(0, 3) = "Q"
                .ColumnHeaders(0, 4) = "Q"
                .ColumnHeaders(0, 5) = "Q"
                .ColumnHeaders(0, 6) = "Q"
                .ColumnHeaders(0, 7) = "Spread"
                .ColumnHeaders(0, 8) = "Spread"
                .ColumnHeaders(0, 9) = "Depth"
                .ColumnHeaders(0, 10) = "Depth"
                .ColumnHeaders(0, 11) = "Efficiency"
            End With
        End With

        'Add Titles
        ResultsGrid(0 + 0, 0) = "No"
        ResultsGrid(0 + 0, 1) = "Id"
        ResultsGrid(0 + 0, 2) = "Type"
        ResultsGrid(0 + 0, 3) = "Catchment"
        ' These character codes are '+', '-' and '='. Columns 3 to 6 therefore read as catchment
        ' plus carryover minus captured equals bypassed.
        ResultsGrid(0 + 0, 4) = ChrW(&H2B) + " " + "Carryover"
        ResultsGrid(0 + 0, 5) = ChrW(&H2D) + " Captured"
        ResultsGrid(0 + 0, 6) = ChrW(&H3D) + " Bypassed"
        ResultsGrid(0 + 0, 7) = "Gutter"
        ResultsGrid(0 + 0, 8) = "Inlet"
        ResultsGrid(0 + 0, 9) = "Gutter"
        ResultsGrid(0 + 0, 10) = "Inlet"
        ResultsGrid(0 + 0, 11) = ""

        ResultsGrid(1, 0) = ""
        ResultsGrid(1, 1) = ""
        ResultsGrid(1, 2) = ""
        ' Row 1 holds units, taken from the current unit strings at the time the grid is built.
        ResultsGrid(1, 3) = "(" + UnitQ + ")"
        ResultsGrid(1, 4) = "(" + UnitQ + ")"
        ResultsGrid(1, 5) = "(" + UnitQ + ")"
        ResultsGrid(1, 6) = "(" + UnitQ + ")"
        ResultsGrid(1, 7) = "(" + UnitFeet + ")"
        ResultsGrid(1, 8) = "(" + UnitFeet + ")"
        ResultsGrid(1, 9) = "(" + UnitFeet + ")"
        ResultsGrid(1, 10) = "(" + UnitFeet + ")"
        ResultsGrid(1, 11) = "(%)"

        ' Both title rows take the header colour, and freezing them keeps them visible while the
        ' line rows scroll.
        CType(ResultsGrid.Rows(0), RowCol).Background = ResultsGrid.ColumnHeaderBackground
        CType(ResultsGrid.Rows(1), RowCol).Background = ResultsGrid.ColumnHeaderBackground

        ResultsGrid.Rows.Frozen = 2
        ' The last column takes all leftover width through star sizing, and MinWidth 1 lets it
        ' shrink almost to nothing when space runs out.
        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).MinWidth = 1
        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).Width = New GridLength(1.0, GridUnitType.Star)
    End Sub

    ''' <summary>
    ''' Rebuilds the grid on every call, so no stale rows survive from a previous report or line
    ''' count.
    ''' </summary>
    Public Sub UpdateResultsInletsGrid()

        SetupResultsGridInlets()
        ' The notes are cleared so a legend remains only if some row in this pass sets it again,
        ' as the headwall overtopping case does.
        Notes = ""
        Notes2 = ""
        Notes3 = ""
        Notes4 = ""
        Notes5 = ""
        Notes6 = ""
        Notes7 = ""
        Notes8 = ""

        ' ResIndex is incremented before each write, so the first reported line lands in row 2,
        ' just under the two title rows.
        Dim ResIndex As Integer = 1
        For CursorX = RepFirst To RepLast Step RepStep
            ResIndex = ResIndex + 1
            ResultsGrid(ResIndex, 0) = Format(CursorX, "##0")
            ResultsGrid(ResIndex, 1) = InLid(CursorX)

            'Type
            Select Case Inltype(CursorX)
                Case 8
                    ' Type 8 shows "Open Channel" when the line type is 3, and otherwise shows its
                    ' normal name.
                    If LType(CursorX) = 3 Then ResultsGrid(ResIndex, 2) = "Open Channel" Else ResultsGrid(ResIndex, 2) = GetInletName(Inltype(CursorX))
                Case 0, 4, 6
                    ResultsGrid(ResIndex, 2) = GetInletName(Inltype(CursorX))
                Case 7
                    ResultsGrid(ResIndex, 2) = GetInletName(Inltype(CursorX)) + " - " + GetHeadwallEdge(InlEdge(CursorX))
                Case 1, 2, 3, 5
                    Select Case InlSag(CursorX)
                        Case 0
                            ResultsGrid(ResIndex, 2) = GetInletName(Inltype(CursorX)) + " on Grade"

                            ' Efficiency is captured flow divided by total arriving flow. For
                            ' example, Qc 2 with QIn 3 and QCo 1 gives 2 / 4 × 100 = "50". It is
                            ' left blank when that total is zero or the results are not current.
                            If QIn(CursorX) + QCo(CursorX) <> 0 And ResultsAreCurrent And CursorX > 0 Then
                                ResultsGrid(ResIndex, 11) = Format((Qc(CursorX) / (QIn(CursorX) + QCo(CursorX))) * 100, "0")
                            Else
                                ResultsGrid(ResIndex, 11) = ""
                            End If

                        Case 1
                            ResultsGrid(ResIndex, 2) = GetInletName(Inltype(CursorX)) + " in Sag"
                            ' Sag inlets show dashes for efficiency. Types outside 1, 2, 3 and 5
                            ' never write column 11, so it stays empty from the fresh grid.
                            ResultsGrid(ResIndex, 11) = "----"
                    End Select
            End Select

            ' For line type 3, columns 3 to 10 are filled with dashes and the rest of the row is
            ' skipped. The row has already used its ResIndex, so the following lines keep their
            ' places.
            If LType(CursorX) = 3 Then
                For Y As Integer = 3 To 10
                    ResultsGrid(ResIndex, Y) = "-"
                Next Y
                Continue For
            End If

            ResultsGrid(ResIndex, 3) = Format(QIn(CursorX), UnitFormat)
            ResultsGrid(ResIndex, 4) = Format(QCo(CursorX), UnitFormat)
            ResultsGrid(ResIndex, 5) = Format(Qc(CursorX), UnitFormat)

            ' Headwall inlets flagged for overtopping mark their bypass value, and this sets the
            ' legend text that explains the superscript markers.
            If Inltype(CursorX) = 7 And WeirOvertop(CursorX) = 1 Then
                ResultsGrid(ResIndex, 6) = Format(Qby(CursorX), UnitFormat) + " ᴼᵀ"
                Notes = "ᴼᵀ" + " Overtopping flow - No inlet carryover,  " + "ᵂ" + " Headwall Weir"
            Else
                ResultsGrid(ResIndex, 6) = Format(Qby(CursorX), UnitFormat)
            End If

            Select Case Inltype(CursorX)
                Case 0, 6, 8 'Curb, Drop, Open Channel
                    ResultsGrid(ResIndex, 7) = "-"
                    ResultsGrid(ResIndex, 8) = "-"
                    ResultsGrid(ResIndex, 9) = "-"
                    ResultsGrid(ResIndex, 10) = "-"

                Case 7 'Headwall
                    ' Spread and depth values appear for a headwall only when overtopping is
                    ' flagged and weir length, weir elevation and bypass are all positive. In that
                    ' case they are shown as gutter values tagged with the weir and overtopping
                    ' markers.
                    If WeirOvertop(CursorX) = 1 And WeirLen(CursorX) > 0 And WeirElev(CursorX) > 0 And Qby(CursorX) > 0 Then
                        ResultsGrid(ResIndex, 7) = Format(GutterSpread(CursorX), UnitFormat) + " " + "ᵂ"
                        ResultsGrid(ResIndex, 8) = "-"
                        ResultsGrid(ResIndex, 9) = Format(GutterDepth(CursorX), UnitFormat) + " ᴼᵀ"
                        ResultsGrid(ResIndex, 10) = "-"
                    Else
                        ResultsGrid(ResIndex, 7) = "-"
                        ResultsGrid(ResIndex, 8) = "-"
                        ResultsGrid(ResIndex, 9) = "-"
                        ResultsGrid(ResIndex, 10) = "-"
                    End If

                ' All remaining inlet types show both gutter and inlet spread and depth.
                Case Else
                    ResultsGrid(ResIndex, 7) = Format(GutterSpread(CursorX), UnitFormat)
                    ResultsGrid(ResIndex, 8) = Format(InletSpread(CursorX), UnitFormat)
                    ResultsGrid(ResIndex, 9) = Format(GutterDepth(CursorX), UnitFormat)
                    ResultsGrid(ResIndex, 10) = Format(InletDepth(CursorX), UnitFormat)
            End Select
        Next CursorX
    End Sub

    Private Sub ResultsGrid_Click(sender As Object, e As MouseButtonEventArgs) Handles ResultsGrid.Click
        SavedProfList.SelectedIndex = 0
        DragSelector = False
        Array.Clear(SelSet, 0, MaxSelections + 1)
        ColumnIndex = 0
        For Each R As C1.WPF.FlexGrid.Row In ResultsGrid.Rows.Selected
            ColumnIndex = ColumnIndex + 1
            If ReverseRep = False Then LineNo = R.Index - 1 Else LineNo = LastLineNo - R.Index + 2
            If LineNo > LastLineNo Then LineNo = LastLineNo
            If LineNo < 1 Then LineNo = 1
            SelSet(ColumnIndex) = LineNo
        Next
        CanvasSelectorMU(True)
        UpdateLinesInputGrid()
        ' Marking the event handled stops the click from being processed further after the
        ' selection has been taken over here.
        e.Handled = True
        HighlightDrainageArea(LineNo)
    End Sub

    Private Sub BtnResultsStd_Click(sender As Object, e As RoutedEventArgs) Handles BtnResultsStd.Click
        ' ReportNumber 0, 1, 2 and 5 are the fixed reports and hide the custom-report controls.
        ' Values 3 and 4 show the custom-report controls. UpdateResultsGrids then redraws for the
        ' chosen report.
        ReportNumber = 0
        CustomSeparator.Visibility = Visibility.Collapsed
        BtnResultsCustomEdit.Visibility = Visibility.Collapsed
        BtnShareReport.Visibility = Visibility.Collapsed
        UpdateResultsGrids()
    End Sub

    Private Sub BtnResultsHGL_Click(sender As Object, e As RoutedEventArgs) Handles BtnResultsHGL.Click
        ReportNumber = 1
        CustomSeparator.Visibility = Visibility.Collapsed
        BtnResultsCustomEdit.Visibility = Visibility.Collapsed
        BtnShareReport.Visibility = Visibility.Collapsed
        UpdateResultsGrids()
    End Sub

    Private Sub BtnResultsHGLAASHTO_Click(sender As Object, e As RoutedEventArgs) Handles BtnResultsHGLAASHTO.Click
        ReportNumber = 5
        CustomSeparator.Visibility = Visibility.Collapsed
        BtnResultsCustomEdit.Visibility = Visibility.Collapsed
        BtnShareReport.Visibility = Visibility.Collapsed
        UpdateResultsGrids()
    End Sub

    Private Sub BtnResultsInlets_Click(sender As Object, e As RoutedEventArgs) Handles BtnResultsInlets.Click
        ReportNumber = 2
        CustomSeparator.Visibility = Visibility.Collapsed
        BtnResultsCustomEdit.Visibility = Visibility.Collapsed
        BtnShareReport.Visibility = Visibility.Collapsed
        UpdateResultsGrids()
    End Sub

    Private Sub BtnResultsCustom_Click(sender As Object, e As RoutedEventArgs) Handles BtnResultsCustom.Click
        ' The two custom reports are the only ones that show the separator, the edit button and
        ' the share button.
        ReportNumber = 3
        CustomSeparator.Visibility = Visibility.Visible
        BtnResultsCustomEdit.Visibility = Visibility.Visible
        BtnShareReport.Visibility = Visibility.Visible
        UpdateResultsGrids()
    End Sub

    Private Sub BtnResultsCustom2_Click(sender As Object, e As RoutedEventArgs) Handles BtnResultsCustom2.Click
        ReportNumber = 4
        CustomSeparator.Visibility = Visibility.Visible
        BtnResultsCustomEdit.Visibility = Visibility.Visible
        BtnShareReport.Visibility = Visibility.Visible
        UpdateResultsGrids()
    End Sub

    Private Sub BtnResultsOrder_Click(sender As Object, e As RoutedEventArgs) Handles BtnResultsOrder.Click
        ' Reversing the order changes which line each row stands for, so every current selection
        ' is dropped rather than left pointing at the wrong lines.
        If ReverseRep = False Then ReverseRep = True Else ReverseRep = False

        Array.Clear(SelSet, 0, MaxSelections + 1) 'Clear sellection set
        ResultsGrid.Rows.Selected.Clear() 'Clear the selections on the results grid

        ' Rows 0 and 1 are title rows, so only line rows are unselected.
        For CursorX = 2 To ResultsGrid.Rows.Count - 1
            ResultsGrid.Rows(CursorX).Selected = False
        Next CursorX

        LineNo = 0
        SelSet(1) = LineNo
        UpdateLinesInputGrid()

        UpdateResultsGrids()
        RefreshPlan()
    End Sub

    Private Sub Benchcmb_DropDownClosed(sender As Object, e As EventArgs) Handles Benchcmb.DropDownClosed
        ' Only the first change in an editing run saves an undo state and resets the undo and redo
        ' buttons. StillGridEditing then stays True, so further changes in the same run do not
        ' push more states.
        If StillGridEditing = False Then
            SaveUndo()
            ButRedo.IsEnabled = False
            ButUndo.IsEnabled = True
            ButUndo.ToolTip = "Undo Line Edit"
            ButRedo.ToolTip = "Redo Line Edit"
            undoToolTip(urIndex) = ButUndo.ToolTip
            redoToolTip(urIndex) = ButRedo.ToolTip
            StillGridEditing = True
        End If

        ' Changing benching makes the shown results stale, which also blanks the on-grade
        ' efficiency column on the next fill.
        ResultsAreCurrent = False

        ' The chosen benching text is written to every selected line, with empty slots skipped.
        For CursorX = 1 To MaxSelections
            If SelSet(CursorX) > 0 Then
                Benching(SelSet(CursorX)) = Benchcmb.Text
            End If
        Next

        SetLineHelpImage(21)
    End Sub

    Private Sub Benchcmb_DropDownOpened(sender As Object, e As EventArgs) Handles Benchcmb.DropDownOpened
        SetLineHelpImage(21)
    End Sub

    Private Sub CAP1Rad_Checked(sender As Object, e As RoutedEventArgs) Handles CAP1Rad.Checked
        ' The IsLoaded guard skips these changes while the window is still loading, when Checked
        ' and Unchecked can fire from the initial XAML values.
        If Me.IsLoaded = True Then
            CAP2Chk.IsEnabled = True
        End If
    End Sub

    Private Sub CAP1Rad_Unchecked(sender As Object, e As RoutedEventArgs) Handles CAP1Rad.Unchecked
        If Me.IsLoaded = True Then
            CAP2Chk.IsEnabled = False
        End If
    End Sub

    Private Sub CAP3Rad_Checked(sender As Object, e As RoutedEventArgs) Handles CAP3Rad.Checked
        If Me.IsLoaded = True Then
            ' Choosing option 3 enables follow-ground and disables both reset options. Unchecking
            ' it reverses all three.
            FollowGrndChk.IsEnabled = True
            ResetInvChk.IsEnabled = False
            ResetPipeSizeChk.IsEnabled = False
        End If
    End Sub

    Private Sub CAP3Rad_Unchecked(sender As Object, e As RoutedEventArgs) Handles CAP3Rad.Unchecked
        If Me.IsLoaded = True Then
            FollowGrndChk.IsEnabled = False
            ResetInvChk.IsEnabled = True
            ResetPipeSizeChk.IsEnabled = True
        End If
    End Sub

    Private Sub MenuSaveAs_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveAs.Click
        ' Saving is blocked until registration is done. The setting is checked again after the
        ' modal Register window closes, and the save is abandoned if it is still false.
        If My.Settings.IsReg = False Then
            Dim regWin As New Register()
            regWin.ShowDialog()
            If My.Settings.IsReg = False Then
                Exit Sub
            End If
        End If

        SaveDialog()
    End Sub

    Private Sub MenuSave_Click(sender As Object, e As RoutedEventArgs) Handles MenuSave.Click
        If My.Settings.IsReg = False Then
            Dim regWin As New Register()
            regWin.ShowDialog()
            If My.Settings.IsReg = False Then
                Exit Sub
            End If
        End If

        'If the file has not yet been saved, display the saveas menu
        If SwsFilename <> Nothing And SwsFilePath <> Nothing Then
            SaveProjectFile()
        Else
            SaveDialog()
        End If
    End Sub

    Sub SaveDialog()
        Dim saveDlg As New Microsoft.Win32.SaveFileDialog

        ' If the user types a name with no extension, the dialog appends .sws, so that name
        ' follows the project-file branch below.
        saveDlg.DefaultExt = ".sws"
        saveDlg.Filter = "Stormwater Studio file (.sws)|*.sws|Storm Sewers file (.stm)|*.stm"

        ' ShowDialog returns a nullable Boolean, and only an explicit True means the user
        ' confirmed a file name. Cancelling writes nothing.
        Dim result As Boolean? = saveDlg.ShowDialog()

        If result = True Then
            ' The match ignores case; any other name is saved as a project file. Saving as
            ' .stm leaves the project file name and path unchanged, so a later Save still writes
            ' the last project file.
            If saveDlg.FileName.EndsWith(".stm", StringComparison.OrdinalIgnoreCase) Then
                StmFilename = System.IO.Path.GetFileName(saveDlg.FileName)
                StmFilePath = saveDlg.FileName
                SaveSTMFile()

            Else
                SwsFilename = System.IO.Path.GetFileName(saveDlg.FileName)
                SwsFilePath = saveDlg.FileName
                SaveProjectFile()
            End If
        End If
    End Sub

End Class
