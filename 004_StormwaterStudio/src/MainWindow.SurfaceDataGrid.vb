' Builds and refreshes the grids in the main window's results area: a small fixed surface-flow
' grid with two-level headings, a report selector that fills ResultsGrid, and the column layout
' for user-defined reports. UpdateResultsGrids reads ReportNumber to pick one report updater. It
' then reselects the rows matching the selected lines and rewrites the status text in NotesBox.
' Line numbers map to ResultsGrid rows with an offset, or a reversed offset when ReverseRep is
' set, matching the row layout SetupResultsGridCustom builds: row 0 for units and row 1 hidden.
' Shared window state such as LastLineNo, ReverseRep, SelSet and the Notes strings drives all of
' this.
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Creates 11 columns and 3 rows; the fixed column indices below assume these are the grid's
    ''' only columns, with column 10 becoming the stretched filler set at the end.
    ''' </summary>
    Sub SetupSurfaceDataGrid()
        'set up columns and column headings
        For CursorX = 1 To 11
            SurfaceDataGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next

        'set up Row headings
        SurfaceDataGrid.Rows.Clear()
        For CursorX = 1 To 3
            SurfaceDataGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next
        SurfaceDataGrid.RowHeaders.Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        ' Merging is enabled on the row-header column, the grid and the column-header row so that
        ' neighbouring cells with equal text merge; the three identical "---" row headers and the
        ' repeated captions below rely on this.
        SurfaceDataGrid.RowHeaders.Columns(0).AllowMerging = True
        SurfaceDataGrid.RowHeaders.Columns(0).Width = New GridLength(60)
        SurfaceDataGrid.AllowMerging = AllowMerging.All
        SurfaceDataGrid.RowHeaders(0, 0) = "---"
        SurfaceDataGrid.RowHeaders(1, 0) = "---"
        SurfaceDataGrid.RowHeaders(2, 0) = "---"

        'set cell size and alignment
        For CursorX = 0 To 3
            SurfaceDataGrid.Columns(CursorX).Width = New GridLength(75)
            SurfaceDataGrid.Columns(CursorX).HorizontalAlignment = HorizontalAlignment.Center

        Next
        For CursorX = 4 To 7
            SurfaceDataGrid.Columns(CursorX).Width = New GridLength(65)
            SurfaceDataGrid.Columns(CursorX).HorizontalAlignment = HorizontalAlignment.Center
        Next
        SurfaceDataGrid.Columns(8).Width = New GridLength(120)
        SurfaceDataGrid.Columns(8).HorizontalAlignment = HorizontalAlignment.Center
        SurfaceDataGrid.Columns(9).Width = New GridLength(135)
        SurfaceDataGrid.Columns(9).HorizontalAlignment = HorizontalAlignment.Center
        ' Labels the row-header column, which shows the line numbers.
        SurfaceDataGrid.TopLeftCells(0, 0) = "Line No. "
        SurfaceDataGrid.TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Right
        SurfaceDataGrid.TopLeftCells.Columns(0).HeaderFontFamily = New FontFamily("Arial")

        'set results grid row heights
        For CursorX = 0 To SurfaceDataGrid.Rows.Count - 1
            SurfaceDataGrid.Rows(CursorX).Height = 23
        Next

        'set up column headers
        With SurfaceDataGrid
            With .ColumnHeaders
                .Rows(0).AllowMerging = True
            End With
            With .ColumnHeaders
                .Rows(0).Height = "28"
                .Rows(0).HorizontalAlignment = HorizontalAlignment.Center
                ' Equal captions in adjacent header cells merge, so columns 0–3 show one Q
                ' caption, 4–5 one Spread caption, 6–7 one Depth caption and 8–9 one Inlet
                ' caption; the unit strings are read only when this setup runs.
                .Item(0, 0) = "Q (" + UnitQ + ")"
                .Item(0, 1) = "Q (" + UnitQ + ")"
                .Item(0, 2) = "Q (" + UnitQ + ")"
                .Item(0, 3) = "Q (" + UnitQ + ")"
                .Item(0, 4) = "Spread (" + UnitFeet + ")"
                .Item(0, 5) = "Spread (" + UnitFeet + ")"
                .Item(0, 6) = "Depth (" + UnitIn + ")"
                .Item(0, 7) = "Depth (" + UnitIn + ")"
                .Item(0, 8) = "Inlet"
                .Item(0, 9) = "Inlet"
            End With
            ' These sub-captions go into data row 0, not the column header, forming a second, gray
            ' heading line under the merged captions and leaving rows 1 and 2 for values.
            .Item(0, 0) = "Catchment"
            .Item(0, 1) = "+ Carryover"
            .Item(0, 2) = "- Captured"
            .Item(0, 3) = "= Bypassed"
            .Item(0, 4) = "Gutter"
            .Item(0, 5) = "Inlet"
            .Item(0, 6) = "Gutter"
            .Item(0, 7) = "Inlet"
            .Item(0, 8) = "Id"
            .Item(0, 9) = "Type"
            .Rows(0).Background = Brushes.LightGray
        End With

        'stretch last column to fill the remaining width
        SurfaceDataGrid.Columns(SurfaceDataGrid.Columns.Count - 1).MinWidth = 1
        ' Column 10 has no caption and a star width, so it takes up whatever width the fixed
        ' columns leave.
        SurfaceDataGrid.Columns(SurfaceDataGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

    End Sub

    Private Sub BtnSurfWater_Click(sender As Object, e As RoutedEventArgs) Handles BtnSurfWater.Click
        ' IsChecked is a nullable Boolean read through .Value; DrawSurface then redraws using the
        ' new SurfWaterOn flag.
        SurfWaterOn = BtnSurfWater.IsChecked.Value
        DrawSurface()

    End Sub


    Sub UpdateResultsGrids()

        ' RepFirst, RepLast and RepStep give the order in which reports list lines; with
        ' ReverseRep and LastLineNo = 5 the order is 5 down to 1 in steps of -1.
        If ReverseRep = True Then
            RepFirst = LastLineNo
            RepLast = 1
            RepStep = -1
        Else
            RepFirst = 1
            RepLast = LastLineNo
            RepStep = 1
        End If


        'reset report buttons
        BtnResultsStd.Foreground = LineColor
        BtnResultsHGL.Foreground = LineColor
        BtnResultsHGLAASHTO.Foreground = LineColor
        BtnResultsInlets.Foreground = LineColor
        BtnResultsCustom.Foreground = LineColor
        BtnResultsCustom2.Foreground = LineColor

        'update all results grids
        Select Case ReportNumber
            Case 0 'standard
                BtnResultsStd.Foreground = Brushes.DarkRed
                UpdateResultsStdGrid()
            Case 1  'HGL
                BtnResultsHGL.Foreground = Brushes.DarkRed
                UpdateResultsHGLGrid()
            Case 2 'Inlet Hydraulics
                BtnResultsInlets.Foreground = Brushes.DarkRed
                UpdateResultsInletsGrid()
            Case 3 'Custom 1
                BtnResultsCustom.Foreground = Brushes.DarkRed
                UpdateResultsCustomGrid()
                ' Both custom reports share one updater; only the highlighted button and the
                ' ReportNum value set after the call differ.
                ReportNum = 1
            Case 4 'Custom 2
                BtnResultsCustom2.Foreground = Brushes.DarkRed
                UpdateResultsCustomGrid()
                ReportNum = 2
            Case 5 'HGL AASHTO
                BtnResultsHGLAASHTO.Foreground = Brushes.DarkRed
                UpdateResultsAASHTOGrid()
            ' An out-of-range ReportNumber is reset to 0 and the standard report is shown, so
            ' later calls see a valid report number.
            Case Else
                ReportNumber = 0
                BtnResultsStd.Foreground = Brushes.DarkRed
                UpdateResultsStdGrid()
        End Select


        ' select line number on results grid with currently selected line
        If SelSet(2) = 0 And LineNo > 0 Then 'only when one line is selected
            If ReverseRep = False Then
                ResultsGrid.Select(LineNo + 1, -1) 'Select column 0, row number linetypes (depends on orientation.)
                ResultsGrid.Rows(LineNo + 1).Selected = True
            Else
                ResultsGrid.Select(LastLineNo - LineNo + 2, -1)
                ResultsGrid.Rows(LastLineNo - LineNo + 2).Selected = True
            End If

        ElseIf SelSet(2) > 0 And LineNo > 0 Then
            ' With several lines selected, the old selection is cleared and each nonzero SelSet
            ' slot from 1 to MaxSelections marks its row, using the same row mapping as the
            ' single-line case.
            ResultsGrid.Select(-1, -1) 'clear selection on Results grid
            For CursorX = 1 To MaxSelections
                If SelSet(CursorX) > 0 Then
                    If ReverseRep = False Then
                        ResultsGrid.Rows(SelSet(CursorX) + 1).Selected = True
                    Else
                        ResultsGrid.Rows(LastLineNo - SelSet(CursorX) + 2).Selected = True
                    End If

                End If
            Next
        Else
            ' Reached when LineNo is 0, including when SelSet still lists lines, and then the grid
            ' selection is cleared.
            If LineNo = 0 Then ResultsGrid.Select(-1, -1)
        End If

        ' Stale results or an empty project blank the first note, so it never appears in the
        ' not-current message.
        If ResultsAreCurrent = False Or LastLineNo = 0 Then Notes = ""

        ResultsGrid.Marquee.Visibility = Visibility.Visible
        ResultsGrid.Marquee.StrokeThickness = 1
        ' The notes box is rebuilt on every call; with LastLineNo = 0 neither branch below runs
        ' and it stays empty.
        NotesBox.Document.Blocks.Clear()

        If ResultsAreCurrent = True And LastLineNo > 0 Then
            Dim PartOne As New Run
            PartOne.Text = "Results "
            Dim PartTwo As New Bold
            PartTwo.Inlines.Add("are current")
            Dim PartThree As New Run
            PartThree.Text = " with inputs. "
            Dim PartFour As New Run
            ' Notes4 is placed before Notes3 here, and the not-current message below omits Notes8.
            PartFour.Text = Notes + " " + Notes2 + " " + Notes4 + " " + Notes3 + " " + Notes5 + " " + Notes6 + " " + Notes7 + " " + Notes8
            Dim Para As New Paragraph
            Para.Inlines.Add(PartOne)
            Para.Inlines.Add(PartTwo)
            Para.Inlines.Add(PartThree)
            Para.Inlines.Add(PartFour)
            NotesBox.Document.Blocks.Add(Para)
        ElseIf ResultsAreCurrent = False And LastLineNo > 0 Then
            Dim PartOne As New Run
            PartOne.Text = "Results "
            Dim PartTwo As New Bold
            PartTwo.Inlines.Add("are not current")
            Dim PartThree As New Run
            PartThree.Text = " with inputs."
            Dim PartFour As New Run
            PartFour.Text = Notes + " " + Notes2 + " " + Notes4 + " " + Notes3 + " " + Notes5 + " " + Notes6 + " " + Notes7
            Dim Para As New Paragraph
            Para.Inlines.Add(PartOne)
            Para.Inlines.Add(PartTwo)
            Para.Inlines.Add(PartThree)
            Para.Inlines.Add(PartFour)
            NotesBox.Document.Blocks.Add(Para)
        End If


    End Sub

    ''' <summary>
    ''' Lays out ResultsGrid for custom report 1 or 2 (rows, columns, captions, units and widths)
    ''' from the stored CustomColName table; cell values are written elsewhere.
    ''' </summary>
    Sub SetupResultsGridCustom()

        Dim A As Integer 'report number
        ' Any ReportNumber other than 3 or 4 leaves A at 0 and CustomCols unchanged.
        Select Case ReportNumber
            Case 3
                A = 1
                CustomCols = CustomCols1
            Case 4
                A = 2
                CustomCols = CustomCols2
        End Select
        ' ItemsSource is detached before clearing, so the rows and columns added below are
        ' unbound.
        ResultsGrid.ItemsSource = Nothing
        ResultsGrid.ColumnHeaders.Columns.Clear()

        ResultsGrid.Columns.Clear()
        ResultsGrid.Rows.Clear()

        Dim T As Integer
        T = LastLineNo
        ' At least 10 line rows are built even for shorter projects.
        If T < 10 Then T = 10

        'set up results grid with "blank" rows for the current line count (at least 10).
        'These will then be populated with respective data.
        For CursorX = 1 To T + 3
            ResultsGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next

        ResultsGrid.Rows(1).Height = 0 ' hide the empty row.
        For CursorX = 2 To ResultsGrid.Rows.Count - 1 'set results grid row heights
            ResultsGrid.Rows(CursorX).Height = 23
        Next

        'add columns and column headings
        For CursorX = 0 To CustomCols + 1
            ' CustomCols + 2 columns: column 0 for the line number, 1 to CustomCols for the chosen
            ' fields, and a trailing filler stretched at the end.
            ResultsGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next

        For CursorX = 0 To ResultsGrid.Columns.Count - 1
            ResultsGrid.Columns(CursorX).HorizontalAlignment = HorizontalAlignment.Center
        Next

        With ResultsGrid
            With .ColumnHeaders
                .Rows(0).Height = "50"
                .Rows(0).HorizontalAlignment = HorizontalAlignment.Center
                ' vbCr splits the caption over two lines inside the 50-high header row.
                .Item(0, 0) = "Line" + vbCr + "No."
            End With
            .Columns(0).Width = New GridLength(50)

            For CursorX = 1 To CustomCols
                .ColumnHeaders(0, CursorX) = CustomColName(A, CursorX, 1)
                ' Index 1 holds the caption, 3 a width factor multiplied by 25 pixels (a stored
                ' "3" gives 75), and 0 the field key tested below.
                .Columns(CursorX).Width = New GridLength(Val(CustomColName(A, CursorX, 3) * 25))
                ' Identifier columns are left-aligned; all others keep the centring set by the
                ' earlier loop.
                If CustomColName(A, CursorX, 0).StartsWith("Line ID") Or CustomColName(A, CursorX, 0).StartsWith("Inlet ID") Or CustomColName(A, CursorX, 0) = "Area Id" Or CustomColName(A, CursorX, 0) = "Runoff Id" Then
                    .Columns(CursorX).HorizontalAlignment = HorizontalAlignment.Left
                End If


            Next

            .Item(0, 0) = ""
            For CursorX = 1 To CustomCols
                ' For a String, comparing with Nothing also matches the empty string, so fields
                ' without a unit leave their units cell blank.
                If CustomColName(A, CursorX, 2) <> Nothing Then
                    .Item(0, CursorX) = "(" + CustomColName(A, CursorX, 2) + ")"
                End If
            Next
            ' Freezing row 0 keeps the units line in view while the line rows scroll.
            .Rows.Frozen = 1
        End With

        'stretch last column to fill the remaining width
        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).MinWidth = 1
        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

    End Sub

End Class
