' Handles grid work in the pond design window: exporting a named grid to a file, keeping the
' EstStorGrid selection in one column, labelling the orifice and weir menu items, checking a count
' typed into PondGrid and remembering a row index for copying. Each routine reads or writes arrays
' indexed by the current Rno, so it acts on whichever entry Rno points to when it runs.
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.IO

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Set to the current Rno when PondCopyBut is clicked.
    ''' </summary>
    Private RnoCopy As Integer


    Public Sub ExportGrid(Gridname As String)
        ' DirectCast throws if the named element is not a C1FlexGrid.
        Dim grid As C1.WPF.FlexGrid.C1FlexGrid = DirectCast(MainGrid.FindName(Gridname), C1.WPF.FlexGrid.C1FlexGrid)
        Dim dlg As New SaveFileDialog
        dlg.Filter = "Csv files (*.csv)|*.csv|Txt files (*.txt)|*.txt|Html files (*.html)|*.html"

        If dlg.ShowDialog = True Then

            ' The format follows the ending typed in the file name, not the chosen filter, and
            ' cancelling the dialog writes nothing.
            Using stream = dlg.OpenFile()
                ' Any ending other than .csv or .txt is saved as HTML.
                If (dlg.SafeFileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase)) Then
                    grid.Save(stream, C1.WPF.FlexGrid.FileFormat.Csv)
                ElseIf (dlg.SafeFileName.EndsWith(".txt", StringComparison.OrdinalIgnoreCase)) Then
                    grid.Save(stream, C1.WPF.FlexGrid.FileFormat.Text)
                Else
                    grid.Save(stream, C1.WPF.FlexGrid.FileFormat.Html)
                End If
            End Using
        End If
    End Sub


    Private Sub EstStorGrid_SelectionChanged(sender As Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles EstStorGrid.SelectionChanged
        Dim C As Integer
        Dim R As Integer

        C = EstStorGrid.Selection.Column
        R = EstStorGrid.Selection.TopRow
        ' Only column 3 of EstStorGrid can take the selection. A click in column 0, 1, 2 or 4 moves
        ' it to column 3 of the same top row. The re-selection raises this event again, but it
        ' then stops because the column is 3.
        If C = 0 Or C = 1 Or C = 2 Or C = 4 Then
            C = 3
            EstStorGrid.Select(R, C)
        End If

    End Sub

    Private Sub LabelOrificeWeirDropDowns()
        MenuOrif1.Header = "Orifice 1"
        MenuOrif2.Header = "Orifice 2"
        MenuOrif3.Header = "Orifice 3"
        ' The headers are reset first so that labels from an earlier Rno do not remain. Only
        ' outlets 2 to 4 map to menu items, and a size of 12.5 gives "12.5-", then UnitIn, a space
        ' and the type.
        For CI = 2 To MaxOutlets - 1
            Dim X As String = ""
            If CSR(CI, Rno) > 0 And CulvType(CI, Rno) <> Nothing Then
                X = Format((CSR(CI, Rno)), "0.#") & "-" & UnitIn & " "
                Select Case CI
                    Case 2
                        MenuOrif1.Header = X & (CulvType(CI, Rno))
                    Case 3
                        MenuOrif2.Header = X & (CulvType(CI, Rno))
                    Case 4
                        MenuOrif3.Header = X & (CulvType(CI, Rno))
                End Select
            End If
        Next
        CI = 2
        MenuWeir1.Header = "Weir 1"
        MenuWeir2.Header = "Weir 2"
        MenuWeir3.Header = "Weir 3"
        ' This loop runs up to MaxOutlets, one further than the orifice loop, and weir types are
        ' shown as they are.
        For WI = 2 To MaxOutlets
            If WType(WI, Rno) <> Nothing Then

                Select Case WI
                    Case 2
                        MenuWeir1.Header = (WType(WI, Rno))
                    Case 3
                        MenuWeir2.Header = (WType(WI, Rno))
                    Case 4
                        MenuWeir3.Header = (WType(WI, Rno))
                End Select
            End If
        Next

        WI = 2

    End Sub

    Private Sub PondGrid_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles PondGrid.CellEditEnded
        ' Any edit disables the next-step button.
        NextStep3But.IsEnabled = False
        If UGByManuf(Rno) And StorageIndex = 2 Then
            Dim R As Integer
            R = PondGrid.Selection.Row
            If R <> 5 Then
                Exit Sub
            End If
            ' Val turns non-numeric text into 0, which the range check then resets to 1.
            Nb(Rno) = Val(PondGrid(5, 0))
            If Nb(Rno) <= 0 Or Nb(Rno) > 100000 Then
                Nb(Rno) = 1
                PondGrid(5, 0) = Format((Nb(Rno)), "0.##")
            End If
            ' Row 6 shows the total, so Nb 4 times UGChStor 50 gives 200, formatted with the
            ' pattern from FormatVol.
            PondGrid(6, 0) = Format((Nb(Rno) * UGChStor(Rno)), FormatVol((Nb(Rno) * UGChStor(Rno))))
            PondGrid.Select(6, 0, True)
        End If


    End Sub


    Private Sub PondCopyBut_Click(sender As Object, e As RoutedEventArgs) Handles PondCopyBut.Click
        RnoCopy = Rno

    End Sub

End Class
