' Rebuilds the ResultsGrid layout for one of two result tables: an HGL table with downstream,
' upstream, pipe and junction values per line, and an AASHTO junction-loss table. Each method
' clears the grid's source, columns and rows, then adds 24 columns and enough rows for every line
' plus two label rows. The first two grid rows carry field names and unit labels built from the
' current unit strings, and the column header row holds merged group titles. A method has to run
' again after the units or the line count change, because it reads them only when it builds the
' grid.
Imports System.Windows

Partial Public Class MainWindow
    Inherits Window

    Sub SetupResultsGridHGL()
        ' Detaches any bound source so the grid runs unbound and the columns and rows added below
        ' define its shape.
        ResultsGrid.ItemsSource = Nothing
        ResultsGrid.ColumnHeaders.Columns.Clear()
        ResultsGrid.Columns.Clear()
        ' Adds 24 columns, indexes 0 to 23. Labels go up to 22, so column 23 stays blank as a
        ' filler that the star width at the end stretches.
        For CursorX = 0 To 23
            ResultsGrid.Columns.Add(New C1.WPF.FlexGrid.Column())
        Next CursorX

        For CursorX = 0 To ResultsGrid.Columns.Count - 1
            ResultsGrid.Columns(CursorX).HorizontalAlignment = HorizontalAlignment.Center
            ResultsGrid.Columns(CursorX).Width = New GridLength(48)

        Next CursorX

        ' Widens the Size column to 75 as soon as any line has an LType above zero, and Exit For
        ' stops at the first match. If LastLineNo is zero, the loop never runs and the column
        ' stays 48 wide.
        For CursorX = 1 To LastLineNo
            If LType(CursorX) > 0 Then
                ResultsGrid.Columns(1).Width = New GridLength(75)
                Exit For
            End If
        Next
        ' Columns 3, 6, 9, 11, 14 and 17 hold the invert, HGL and EGL elevations, which get 54
        ' instead of 48.
        ResultsGrid.Columns(3).Width = New GridLength(54)
        ResultsGrid.Columns(6).Width = New GridLength(54)
        ResultsGrid.Columns(9).Width = New GridLength(54)
        ResultsGrid.Columns(11).Width = New GridLength(54)
        ResultsGrid.Columns(14).Width = New GridLength(54)
        ResultsGrid.Columns(17).Width = New GridLength(54)

        ' With ICCheck on, the HGLa column gets 76. Otherwise it matches the other elevation
        ' columns at 54.
        If ICCheck = True Then
            ResultsGrid.Columns(20).Width = New GridLength(76)
        Else
            ResultsGrid.Columns(20).Width = New GridLength(54)
        End If
        ResultsGrid.Columns(21).Width = New GridLength(54)

        ' A zero-width row header column hides that column, so the visible grid starts at the line
        ' number column.
        With ResultsGrid.RowHeaders
            .Columns(0).Width = New GridLength(0)
        End With

        ' Merging is enabled for the whole grid, so adjacent header cells with identical text join
        ' into one group title.
        ResultsGrid.AllowMerging = C1.WPF.FlexGrid.AllowMerging.All

        ResultsGrid.Rows.Clear()
        ' The row count is LA + 3, with LA at least 10. A LastLineNo of 4 gives 13 rows, and a
        ' LastLineNo of 25 gives 28 rows. Two of these rows become label rows, which leaves LA + 1
        ' rows for line data.
        Dim LA As Integer = LastLineNo
        If LA < 10 Then LA = 10

        For CursorX = 1 To LA + 3
            ResultsGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
        Next CursorX
        For CursorX = 0 To ResultsGrid.Rows.Count - 1
            ResultsGrid.Rows(CursorX).Height = 23

        Next CursorX
        With ResultsGrid.ColumnHeaders
            ' Lets repeated titles in the column header row merge, for example "Line" across
            ' columns 0 to 2 and "Downstream" across columns 3 to 9.
            .Rows(0).AllowMerging = True
        End With
        With ResultsGrid
            .ColumnHeaders.Rows(0).Height = "25"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "Line"
            .ColumnHeaders(0, 1) = "Line"
            .ColumnHeaders(0, 2) = "Line"
            .ColumnHeaders(0, 3) = "Downstream"
            .ColumnHeaders(0, 4) = "Downstream"
            .ColumnHeaders(0, 5) = "Downstream"
            .ColumnHeaders(0, 6) = "Downstream"
            .ColumnHeaders(0, 7) = "Downstream"
            .ColumnHeaders(0, 8) = "Downstream"
            .ColumnHeaders(0, 9) = "Downstream"
            ' Length sits under a blank title, so it belongs to neither the Downstream group nor
            ' the Upstream group.
            .ColumnHeaders(0, 10) = ""
            .ColumnHeaders(0, 11) = "Upstream"
            .ColumnHeaders(0, 12) = "Upstream"
            .ColumnHeaders(0, 13) = "Upstream"
            .ColumnHeaders(0, 14) = "Upstream"
            .ColumnHeaders(0, 15) = "Upstream"
            .ColumnHeaders(0, 16) = "Upstream"
            .ColumnHeaders(0, 17) = "Upstream"
            .ColumnHeaders(0, 18) = "Pipe"
            .ColumnHeaders(0, 19) = "Pipe"
            .ColumnHeaders(0, 20) = "Junction"
            .ColumnHeaders(0, 21) = "Junction"
            .ColumnHeaders(0, 22) = "Junction"
        End With

        ' Row 0 is the first grid row, not a header row, and it holds the field names. Its height
        ' of 50 fits the two-line labels that vbCr splits.
        ResultsGrid.Rows(0).Height = 50
        ResultsGrid(0, 0) = "No"
        ResultsGrid(0, 1) = "Size"
        ResultsGrid(0, 2) = "Q"
        ResultsGrid(0, 3) = "Invert" & vbCr & "Elev"
        ResultsGrid(0, 4) = "Depth"
        ResultsGrid(0, 5) = "Area"
        ResultsGrid(0, 6) = "HGL" & vbCr & "Elev"
        ResultsGrid(0, 7) = "Vel"
        ResultsGrid(0, 8) = "Vel" & vbCr & "Head"
        ResultsGrid(0, 9) = "EGL" & vbCr & "Elev"
        ResultsGrid(0, 10) = "Length"
        ResultsGrid(0, 11) = "Invert" & vbCr & "Elev"
        ResultsGrid(0, 12) = "Depth"
        ResultsGrid(0, 13) = "Area"
        ResultsGrid(0, 14) = "HGL" & vbCr & "Elev"
        ResultsGrid(0, 15) = "Vel"
        ResultsGrid(0, 16) = "Vel" & vbCr & "Head"
        ResultsGrid(0, 17) = "EGL" & vbCr & "Elev"
        ResultsGrid(0, 18) = "n" & vbCr & "Value"
        ResultsGrid(0, 19) = "Energy" & vbCr & "Loss"
        ResultsGrid(0, 20) = "HGLa" & vbCr & "Elev"
        ResultsGrid(0, 21) = "EGLa" & vbCr & "Elev"
        ResultsGrid(0, 22) = "Energy" & vbCr & "Loss"
        ' Row 1 shows units in parentheses built from the current unit strings, so these labels
        ' change only when the setup runs again.
        ResultsGrid(1, 0) = ""
        ResultsGrid(1, 1) = "(" & UnitIn & ")"
        ResultsGrid(1, 2) = "(" & UnitQ & ")"
        ResultsGrid(1, 3) = "(" & UnitFeet & ")"
        ResultsGrid(1, 4) = "(" & UnitFeet & ")"
        ResultsGrid(1, 5) = "(" & UnitArea & ")"
        ResultsGrid(1, 6) = "(" & UnitFeet & ")"
        ResultsGrid(1, 7) = "(" & UnitVel & ")"
        ResultsGrid(1, 8) = "(" & UnitFeet & ")"
        ResultsGrid(1, 9) = "(" & UnitFeet & ")"
        ResultsGrid(1, 10) = "(" & UnitFeet & ")"
        ResultsGrid(1, 11) = "(" & UnitFeet & ")"
        ResultsGrid(1, 12) = "(" & UnitFeet & ")"
        ResultsGrid(1, 13) = "(" & UnitArea & ")"
        ResultsGrid(1, 14) = "(" & UnitFeet & ")"
        ResultsGrid(1, 15) = "(" & UnitVel & ")"
        ResultsGrid(1, 16) = "(" & UnitFeet & ")"
        ResultsGrid(1, 17) = "(" & UnitFeet & ")"
        ResultsGrid(1, 18) = ""
        ResultsGrid(1, 19) = "(" & UnitFeet & ")"
        ResultsGrid(1, 20) = "(" & UnitFeet & ")"
        ResultsGrid(1, 21) = "(" & UnitFeet & ")"
        ResultsGrid(1, 22) = "(" & UnitFeet & ")"

        ' Giving rows 0 and 1 the header background and freezing them makes them look like header
        ' rows and stay in place when the grid scrolls.
        ResultsGrid.Rows(0).Background = ResultsGrid.ColumnHeaderBackground
        ResultsGrid.Rows(1).Background = ResultsGrid.ColumnHeaderBackground
        ResultsGrid.Rows.Frozen = 2
        ' The last column takes all leftover width through a star size, and MinWidth 1 keeps it
        ' from collapsing to nothing.
        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).MinWidth = 1
        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

    End Sub
    ''' <summary>
    ''' Builds the AASHTO junction-loss layout in the same steps as the HGL setup, using 54 as the
    ''' base width and its own labels.
    ''' </summary>
    Sub SetupResultsGridAASHTO()
        ResultsGrid.ItemsSource = Nothing
        ResultsGrid.ColumnHeaders.Columns.Clear()
        ResultsGrid.Columns.Clear()
        ' This loop runs from 1 to 24 rather than from 0 to 23, but it adds the same 24 columns.
        For CursorX = 1 To 24
            ResultsGrid.Columns.Add(New C1.WPF.FlexGrid.Column())
        Next CursorX
        For CursorX = 0 To ResultsGrid.Columns.Count - 1
            ResultsGrid.Columns(CursorX).HorizontalAlignment = HorizontalAlignment.Center
            ResultsGrid.Columns(CursorX).Width = New GridLength(54)
        Next CursorX
        ' Uses the same LType scan as the HGL setup, except that here column 2 is the one widened
        ' to 75.
        For CursorX = 1 To LastLineNo
            If LType(CursorX) > 0 Then
                ResultsGrid.Columns(2).Width = New GridLength(75)
                Exit For
            End If
        Next
        With ResultsGrid.RowHeaders
            .Columns(0).Width = New GridLength(0)
        End With

        ResultsGrid.Rows.Clear()
        ' Applies the same row rule as the HGL grid: at least 13 rows, or LastLineNo + 3 rows when
        ' there are more than 10 lines.
        Dim LA As Integer = LastLineNo
        If LA < 10 Then LA = 10

        For CursorX = 1 To LA + 3
            ResultsGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
        Next CursorX
        For CursorX = 0 To ResultsGrid.Rows.Count - 1
            ResultsGrid.Rows(CursorX).Height = 23

        Next CursorX

        With ResultsGrid.ColumnHeaders
            .Rows(0).AllowMerging = True
        End With
        With ResultsGrid
            .ColumnHeaders.Rows(0).Height = "25"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            ' Columns 0 to 7 and 20 to 22 get a single space, while columns 8 to 19 share the
            ' spaced junction loss title. With row merging on, that title spans those twelve
            ' columns.
            .ColumnHeaders(0, 0) = " "
            .ColumnHeaders(0, 1) = " "
            .ColumnHeaders(0, 2) = " "
            .ColumnHeaders(0, 3) = " "
            .ColumnHeaders(0, 4) = " "
            .ColumnHeaders(0, 5) = " "
            .ColumnHeaders(0, 6) = " "
            .ColumnHeaders(0, 7) = " "
            .ColumnHeaders(0, 8) = "J U N C T I O N   L O S S"
            .ColumnHeaders(0, 9) = "J U N C T I O N   L O S S"
            .ColumnHeaders(0, 10) = "J U N C T I O N   L O S S"
            .ColumnHeaders(0, 11) = "J U N C T I O N   L O S S"
            .ColumnHeaders(0, 12) = "J U N C T I O N   L O S S"
            .ColumnHeaders(0, 13) = "J U N C T I O N   L O S S"
            .ColumnHeaders(0, 14) = "J U N C T I O N   L O S S"
            .ColumnHeaders(0, 15) = "J U N C T I O N   L O S S"
            .ColumnHeaders(0, 16) = "J U N C T I O N   L O S S"
            .ColumnHeaders(0, 17) = "J U N C T I O N   L O S S"
            .ColumnHeaders(0, 18) = "J U N C T I O N   L O S S"
            .ColumnHeaders(0, 19) = "J U N C T I O N   L O S S"
            .ColumnHeaders(0, 20) = " "
            .ColumnHeaders(0, 21) = " "
            .ColumnHeaders(0, 22) = " "
        End With

        ' Row 0 is doubled in height so that the labels split by vbCr show on two lines.
        ResultsGrid.Rows(0).Height = 50
        ResultsGrid(0, 0) = "Line" & vbCr & "No."
        ResultsGrid(0, 1) = "Inlet" & vbCr & "Id"
        ResultsGrid(0, 2) = "Outlet" & vbCr & "WS Elev"
        ResultsGrid(0, 3) = "Do"
        ResultsGrid(0, 4) = "Qo"
        ResultsGrid(0, 5) = "Lo"
        ResultsGrid(0, 6) = "Sf"
        ResultsGrid(0, 7) = "Hf"
        ResultsGrid(0, 8) = "Vo"
        ResultsGrid(0, 9) = "Ho"
        ResultsGrid(0, 10) = "Qi"
        ResultsGrid(0, 11) = "Vi"
        ResultsGrid(0, 12) = "QiVi"
        ResultsGrid(0, 13) = "Vel" & vbCr & "Hd"
        ResultsGrid(0, 14) = "Hi"
        ResultsGrid(0, 15) = "Angle"
        ResultsGrid(0, 16) = "Hb"
        ResultsGrid(0, 17) = "Ht"
        ResultsGrid(0, 18) = "1.3" & vbCr & "Ht"
        ResultsGrid(0, 19) = "0.5" & vbCr & "Ht"
        ResultsGrid(0, 20) = "Final" & vbCr & "H"
        ResultsGrid(0, 21) = "Inlet" & vbCr & "WS Elev"
        ResultsGrid(0, 22) = "Rim" & vbCr & "Elev"

        ' In the units row, Line No., Inlet Id and QiVi have no unit, Sf is a percent and Angle is
        ' in degrees. The rest use the current unit strings.
        ResultsGrid(1, 0) = ""
        ResultsGrid(1, 1) = ""
        ResultsGrid(1, 2) = "(" & UnitFeet & ")"
        ResultsGrid(1, 3) = "(" & UnitIn & ")"
        ResultsGrid(1, 4) = "(" & UnitQ & ")"
        ResultsGrid(1, 5) = "(" & UnitFeet & ")"
        ResultsGrid(1, 6) = "(%)"
        ResultsGrid(1, 7) = "(" & UnitFeet & ")"
        ResultsGrid(1, 8) = "(" & UnitVel & ")"
        ResultsGrid(1, 9) = "(" & UnitFeet & ")"
        ResultsGrid(1, 10) = "(" & UnitQ & ")"
        ResultsGrid(1, 11) = "(" & UnitVel & ")"
        ResultsGrid(1, 12) = ""
        ResultsGrid(1, 13) = "(" & UnitFeet & ")"
        ResultsGrid(1, 14) = "(" & UnitFeet & ")"
        ResultsGrid(1, 15) = "(deg)"
        ResultsGrid(1, 16) = "(" & UnitFeet & ")"
        ResultsGrid(1, 17) = "(" & UnitFeet & ")"
        ResultsGrid(1, 18) = "(" & UnitFeet & ")"
        ResultsGrid(1, 19) = "(" & UnitFeet & ")"
        ResultsGrid(1, 20) = "(" & UnitFeet & ")"
        ResultsGrid(1, 21) = "(" & UnitFeet & ")"
        ResultsGrid(1, 22) = "(" & UnitFeet & ")"

        ' As in the HGL grid, freezing these two styled rows keeps the labels visible while line
        ' data scrolls beneath them.
        ResultsGrid.Rows(0).Background = ResultsGrid.ColumnHeaderBackground
        ResultsGrid.Rows(1).Background = ResultsGrid.ColumnHeaderBackground
        ResultsGrid.Rows.Frozen = 2
        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).MinWidth = 1
        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

    End Sub

End Class
