' Shows a dialog for building an area-weighted composite value for the current entry HNo: each row
' holds a description, an area and a coefficient or curve number, and the bottom row shows total
' area and the weighted result. Row data lives in the shared CompDesc, CompA and CompCN arrays,
' indexed from 1, while grid rows are indexed from 0, so grid row X maps to array index X+1.
' SetupInputGrid copies the arrays into the grid, and ComputeC copies the grid back and
' recalculates TotalA and Comp. MyOrigin picks the column header, the title and whether the SCS
' weighting option is shown.
Imports System.Windows
Public Class CompositeCoefficientDialog
    Private Sub CloseBut_Click(sender As Object, e As RoutedEventArgs) Handles CloseBut.Click
        Me.Close()
    End Sub
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Height = 370
        Me.Width = 388
        Me.WindowState = WindowState.Normal
        Me.WindowStartupLocation = WindowStartupLocation.CenterScreen
    End Sub
    ''' <summary>
    ''' Rebuilds all rows from the shared arrays. It needs the three columns that CompC_Loaded
    ''' creates first. Rows 0 to MaxComposite-1 take input, row MaxComposite is a blank read-only
    ''' spacer, and row MaxComposite+1 is the read-only bold totals row.
    ''' </summary>
    Sub SetupInputGrid()

        With CompCGrid.RowHeaders
            .Columns(0).Width = New GridLength(30)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        End With
        ' Clearing and re-adding rows replaces any rows that were added earlier, such as the eight
        ' added on load.
        CompCGrid.Rows.Clear()

        For X = 1 To MaxComposite + 2
            CompCGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next

        With CompCGrid

            .ColumnHeaders.Rows(0).Height = ("37")
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).Width = New GridLength(150)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Left
            .Columns(1).Width = New GridLength(75)
            .Columns(1).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(2).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "Soil/Surface Description"
            .ColumnHeaders(0, 1) = "Area" & Chr(13) & "(" & UnitAcre & ")"

            Select Case MyOrigin
                Case "Rational", "Malcom"
                    .ColumnHeaders(0, 2) = "Coefficient" & Chr(13) & "(C)"
                Case "SCS"
                    .ColumnHeaders(0, 2) = "Curve Number" & Chr(13) & "(CN)"
            End Select
        End With
        Y = 0
        For X = 0 To MaxComposite - 1
            Y = Y + 1
            CompCGrid.RowHeaders(X, 0) = Format(Y, "#0")
            CompCGrid(X, 0) = CompDesc(HNo, Y)
            ' A zero area shows as a blank cell rather than 0.0.
            If CompA(HNo, Y) > 0 Then
                CompCGrid(X, 1) = Format(CompA(HNo, Y), "0.0##")
            Else
                CompCGrid(X, 1) = ""
            End If
            Select Case MyOrigin
                Case "Rational", "Malcom"
                    ' With the "#.##" pattern, a zero value also shows as blank.
                    CompCGrid(X, 2) = Format(CompCN(HNo, Y), "#.##")
                Case "SCS"
                    CompCGrid(X, 2) = Format(CompCN(HNo, Y), "#.##")
            End Select
        Next X
        CompCGrid.CellFactory = New MyCellFactory()
        Dim SumA As String
        SumA = Format(TotalA, "0.0##")
        Dim CompChr As String
        CompChr = ""
        Select Case MyOrigin
            Case "Rational", "Malcom"
                CompChr = Format((Comp), "0.00")
                CompC.Title = "Composite Runoff Coefficient, C"
            Case "SCS"
                CompChr = Format((Comp), "0.00")
                CompC.Title = "Composite Curve Number, CN"
        End Select

        CompCGrid.Rows(MaxComposite + 1).Height = ("26")
        CompCGrid.Rows(MaxComposite).IsReadOnly = True
        CompCGrid.Rows(MaxComposite + 1).IsReadOnly = True
        CompCGrid.Rows(MaxComposite + 1).FontWeight = FontWeights.Bold
        CompCGrid(MaxComposite + 1, 0) = "Composite"
        CompCGrid(MaxComposite + 1, 1) = SumA
        CompCGrid(MaxComposite + 1, 2) = CompChr
        ' The last column takes a star width, so it fills whatever width is left in the dialog.
        CompCGrid.Columns(CompCGrid.Columns.Count - 1).MinWidth = 20
        CompCGrid.Columns(CompCGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
        ' Clears the selection, so no cell starts highlighted.
        CompCGrid.Select(-1, -1, False)
    End Sub
    Private Sub CompC_Loaded(ByVal sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Detaches any bound source and empties the grid before three columns are added.
        ' SetupInputGrid indexes columns 0 to 2 and would fail without them.
        CompCGrid.ItemsSource = Nothing
        CompCGrid.RowHeaders.Rows.Clear()
        CompCGrid.ColumnHeaders.Columns.Clear()
        CompCGrid.Rows.Clear()
        CompCGrid.Columns.Clear()
        For X = 1 To 3
            CompCGrid.Columns.Add(New C1.WPF.FlexGrid.Column())
        Next
        For X = 1 To 8
            CompCGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
        Next

        SetupInputGrid()
        Select Case MyOrigin
            Case "Rational", "Malcom"
                'Rational eq uses 'C' (coeff) only to determine the composite 'C'
                'SCS Q eq uses CN, determines Composite CN to calc weighted (area) value
                StackMethod.Visibility = Visibility.Hidden
            Case "SCS"
                'Need to offer weighted value for A or W, null
                StackMethod.Visibility = Visibility.Visible
                ' For SCS, the stored UseWeightedVol flag for this entry decides which of the two
                ' radio buttons starts checked.
                If UseWeightedVol(HNo) Then
                    RadWVMethod.IsChecked = True
                    RadWAMethod.IsChecked = False
                Else
                    RadWVMethod.IsChecked = False
                    RadWAMethod.IsChecked = True
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Reads every input row back into the arrays, using Val, so text that is not numeric counts as
    ''' 0. It then sets Comp to sum(area × value) / total area and truncates that to two decimals
    ''' through CInt. For example, areas 1.5 and 0.5 with CN 80 and 61 give 150.5 / 2 = 75.25, then
    ''' 7525, then 75.25.
    ''' </summary>
    Private Sub ComputeC()
        TotalA = 0
        For X = 0 To MaxComposite - 1
            CompDesc(HNo, X + 1) = CompCGrid(X, 0)
            CompA(HNo, X + 1) = Val(CompCGrid(X, 1))
            TotalA = TotalA + CompA(HNo, X + 1)
            CompCN(HNo, X + 1) = Val(CompCGrid(X, 2))
        Next X
        Comp = 0
        ' When the total area is zero, Comp stays 0, so there is no division by zero.
        If TotalA > 0 Then
            For X = 1 To MaxComposite
                Comp = Comp + (CompA(HNo, X) * CompCN(HNo, X))
            Next X
            Comp = Comp / TotalA
            Comp = CInt(Comp * 100)
            Comp = Comp * 0.01
        End If

    End Sub
    Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click

        ' Saves the grid and recomputes, then redraws it with the values reformatted. The dialog
        ' stays open.
        ComputeC()
        SetupInputGrid()
        If MyOrigin <> "SCS" Then
            Exit Sub
        End If
        If RadWVMethod.IsChecked Then
            UseWeightedVol(HNo) = True
        Else
            ' If neither option is checked, area weighting is forced and stored.
            RadWAMethod.IsChecked = True
            UseWeightedVol(HNo) = False
        End If

    End Sub
    Private Sub ClearBut_Click(sender As Object, e As RoutedEventArgs) Handles ClearBut.Click
        Msg = "Clear this table?"
        Dim Response As Object = MessageBox.Show(Msg, "Clear Table", Windows.MessageBoxButton.OKCancel, MessageBoxImage.Question)
        ' Cancel leaves the arrays and the grid unchanged.
        If Response = vbCancel Then Exit Sub
        Comp = 0
        TotalA = 0
        ' Only the current entry HNo is cleared. Other entries in the arrays keep their data.
        For X = 1 To MaxComposite
            CompDesc(HNo, X) = ""
            CompA(HNo, X) = 0
            CompCN(HNo, X) = 0
        Next X
        SetupInputGrid()
        If MyOrigin <> ("SCS") Then Exit Sub
        '   SCS only
        RadWAMethod.IsChecked = True
        RadWVMethod.IsChecked = False
        UseWeightedVol(HNo) = False

    End Sub

    Private Sub CompCGrid_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles CompCGrid.CellEditEnded
        Dim CSel = CompCGrid.Selection.Column
        ' Totals are recomputed only after an edit in the coefficient column. Area edits show up
        ' after the next coefficient edit or OK.
        If CSel <> 2 Then Exit Sub
        ComputeC()
        CompCGrid(MaxComposite + 1, 1) = Format(TotalA, "0.0##")

        Select Case MyOrigin
            Case "Rational", "Malcom"
                CompCGrid(MaxComposite + 1, 2) = Format(Comp, "0.00")
            Case "SCS"
                CompCGrid(MaxComposite + 1, 2) = Format(Comp, "0.00")
        End Select
    End Sub

    Private Sub ButLookUp_Click(sender As Object, e As RoutedEventArgs) Handles ButLookUp.Click
        Select Case MyOrigin
            Case "SCS"
                ' The shared table index is set before the modal lookup window opens, so that
                ' window can choose the table for this method.
                UsefulTblIndex = 0
            Case "Rational", "Malcom"
                UsefulTblIndex = 1
        End Select

        Dim LookWin As New UsefulTables
        LookWin.ShowDialog()

    End Sub
End Class
