' Dialog that edits the composite runoff coefficient for line LineNo from up to MaxComposite
' surfaces, each with a description, area and coefficient kept in the shared CompDesc, CompA and
' CompRC arrays at indices 1 to MaxComposite. Loaded rebuilds the grid's columns, then
' SetupInputGrid fills rows from those arrays and adds a bold totals row. ComputeC reads the rows
' back and recomputes the area-weighted coefficient into RC(LineNo); it runs on OK and after edits
' in the coefficient column, while Clear resets the entries. Every change goes straight to shared
' state, so closing keeps whatever was last computed.
Option Explicit On

Imports System.Windows
Imports C1.WPF
Imports C1.WPF.FlexGrid

Class CompositeCoefficientDialog

    Public Sub New()
        InitializeComponent()
        Me.WindowState = WindowState.Normal
        WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen

    End Sub

    Private Sub CloseBut_Click(sender As Object, e As RoutedEventArgs) Handles CloseBut.Click
        Me.Close()
    End Sub

    Public Sub SetupInputGrid()
        Dim C As String
        Dim RC As String

        With CompCGrid.RowHeaders
            .Columns(0).Width = New GridLength(30)
            CType(.Columns(0), RowCol).HorizontalAlignment = HorizontalAlignment.Center
        End With
        ' Rows are rebuilt from scratch: rows 0 to MaxComposite-1 hold entries, row MaxComposite
        ' is a read-only spacer and row MaxComposite+1 holds the totals.
        CompCGrid.Rows.Clear()
        For CursorX = 1 To MaxComposite + 2
            CompCGrid.Rows.Add(New Row)
        Next
        With CompCGrid
            .ColumnHeaders.Rows(0).Height = "37"
            CType(.ColumnHeaders.Rows(0), RowCol).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).Width = New GridLength(150)
            CType(.Columns(0), RowCol).HorizontalAlignment = HorizontalAlignment.Left

            .Columns(1).Width = New GridLength(75)
            CType(.Columns(1), RowCol).HorizontalAlignment = HorizontalAlignment.Center
            CType(.Columns(2), RowCol).HorizontalAlignment = HorizontalAlignment.Center

            .ColumnHeaders(0, 0) = "Surface Description"

            .ColumnHeaders(0, 1) = "Area" & vbCr & "(" & UnitAcre & ")"
            .ColumnHeaders(0, 2) = "Coefficient" & vbCr & "(C)"
        End With

        CompCGrid.Marquee.StrokeThickness = 1
        ColumnIndex = 0
        ' Grid row CursorX maps to array index CursorX+1; CursorX and ColumnIndex are not locals,
        ' so their shared values are overwritten here.
        For CursorX = 0 To MaxComposite - 1
            ColumnIndex += 1
            CompCGrid.RowHeaders(CursorX, 0) = Format(ColumnIndex, "#0")
            CompCGrid(CursorX, 0) = CompDesc(LineNo, ColumnIndex)
            ' An area of zero or less shows as a blank cell.
            If CompA(LineNo, ColumnIndex) > 0 Then CompCGrid(CursorX, 1) = Format(CompA(LineNo, ColumnIndex), "0.000") Else CompCGrid(CursorX, 1) = ""
            CompCGrid(CursorX, 2) = Format(CompRC(LineNo, ColumnIndex), "#.##")
        Next CursorX

        CompCGrid.CellFactory = New MyCellFactory
        ' The totals row shows the stored Area and RC for the line, not a sum of the rows above.
        C = Format(Area(LineNo), "0.000")
        RC = ""
        RC = Format(MainMod.RC(LineNo), "0.00")
        CompC.Title = "Composite Runoff Coefficient, C"
        CompCGrid.Rows(MaxComposite + 1).Height = "26"
        CompCGrid.Rows(MaxComposite).IsReadOnly = True
        CompCGrid.Rows(MaxComposite + 1).IsReadOnly = True
        CompCGrid.Rows(MaxComposite + 1).FontWeight = FontWeights.Bold
        CompCGrid(MaxComposite + 1, 0) = "Composite"
        CompCGrid(MaxComposite + 1, 1) = C
        CompCGrid(MaxComposite + 1, 2) = RC

        CompCGrid.Columns(CompCGrid.Columns.Count - 1).MinWidth = 20
        CompCGrid.Columns(CompCGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
        CompCGrid.Select(-1, -1, False)
    End Sub

    Private Sub CompC_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        IncludeCompCChk.IsChecked = IncludeCompC
        CompCGrid.ItemsSource = Nothing
        CompCGrid.RowHeaders.Rows.Clear()
        CompCGrid.ColumnHeaders.Columns.Clear()
        CompCGrid.Rows.Clear()
        CompCGrid.Columns.Clear()
        For CursorX = 1 To 3
            CompCGrid.Columns.Add(New Column)
        Next
        For CursorX = 1 To 5
            CompCGrid.Rows.Add(New Row)
        Next CursorX
        SetupInputGrid()
    End Sub

    Private Sub ComputeC()

        TotalA = 0

        For CursorX = 0 To MaxComposite - 1
            CompA(LineNo, CursorX + 1) = Val(CompCGrid(CursorX, 1))
            TotalA += CompA(LineNo, CursorX + 1)
            CompRC(LineNo, CursorX + 1) = Val(CompCGrid(CursorX, 2))
            CompDesc(LineNo, CursorX + 1) = CompCGrid(CursorX, 0)
        Next

        Comp = 0
        If TotalA > 0 Then
            ' This is the area-weighted mean rounded to two decimals: areas 2 and 1 with
            ' coefficients 0.9 and 0.35 give 2.15 / 3 = 0.7167, and CInt(71.67) = 72, so the
            ' result is 0.72. With no area the coefficient stays 0.
            For CursorX = 1 To MaxComposite
                Comp += CompA(LineNo, CursorX) * CompRC(LineNo, CursorX)
            Next
            Comp = Comp / TotalA
            Comp = CInt(Comp * 100)
            Comp *= 0.01
        End If
        RC(LineNo) = Comp

    End Sub

    Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click
        Dim SumAreas As Single
        Dim Diff As Single

        ComputeC()
        ' When DrainArea(LineNo, 0).X exceeds 2, the entered areas must agree with GetDrainageArea
        ' to within 0.001; a mismatch only warns, leaving RC(LineNo) already updated and Area
        ' unchanged.
        If DrainArea(LineNo, 0).X > 2 Then
            SumAreas = GetDrainageArea(LineNo)
            Diff = Math.Abs(TotalA - SumAreas)
            If Diff >= 0.001 Then
                Msg = "Sum of Composite Areas must match drawn drainage area of " & Format(SumAreas, "0.000")
                Msg = Msg & vbCr & vbCr & "Difference = " & Diff.ToString
                MessageBox.Show(Msg, "Drainage Area Error", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        Else
            Area(LineNo) = TotalA
        End If

        SetupInputGrid()

    End Sub

    Private Sub ClearBut_Click(sender As Object, e As RoutedEventArgs) Handles ClearBut.Click
        Dim Status As Object

        Msg = "Clear this table?"
        Status = MessageBox.Show(Msg, "Clear Table", MessageBoxButton.OKCancel, MessageBoxImage.Question)
        If Status = MessageBoxResult.Cancel Then Exit Sub

        Comp = 0
        ' Clearing keeps the drawn drainage area when one applies; otherwise the area drops to 0.
        If DrainArea(LineNo, 0).X > 2 Then
            TotalA = GetDrainageArea(LineNo)
        Else
            TotalA = 0
        End If
        For CursorX = 1 To MaxComposite
            CompDesc(LineNo, CursorX) = ""
            CompA(LineNo, CursorX) = 0
            CompRC(LineNo, CursorX) = 0
        Next
        RC(LineNo) = Comp
        Area(LineNo) = TotalA

        SetupInputGrid()

    End Sub

    Private Sub CompCGrid_CellEditEnded(sender As Object, e As CellEditEventArgs) Handles CompCGrid.CellEditEnded
        Dim X As Integer

        X = CompCGrid.Selection.Column
        ' Only edits in the coefficient column refresh the totals row, so area edits wait for the
        ' next coefficient edit or for OK. Area(LineNo) is not changed here.
        If X <> 2 Then Exit Sub

        ComputeC()
        CompCGrid(MaxComposite + 1, 1) = Format(TotalA, "0.000")
        CompCGrid(MaxComposite + 1, 2) = Format(Comp, "0.00")

    End Sub

    Private Sub IncludeCompCChk_Click(sender As Object, e As RoutedEventArgs) Handles IncludeCompCChk.Click
        ' Loaded reads IncludeCompC back into the checkbox.
        IncludeCompC = IncludeCompCChk.IsChecked
    End Sub

End Class
