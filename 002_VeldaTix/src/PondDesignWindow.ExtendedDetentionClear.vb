' Clears the extended-detention entries for row Rno: its four FSpVol volumes and descriptions,
' then the grid's four cells, before SetupEDGrid rebuilds the grid.
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Partial Public Class PondDesignWindow
    Inherits Window


    Private Sub EDClearBut_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles EDClearBut.Click
        ' Only index Rno is reset, so other rows keep their values.
        FSpVol(1, Rno) = 0
        FSpVol(2, Rno) = 0
        FSpVol(3, Rno) = 0
        FSpVol(4, Rno) = 0
        ' Clearing leaves all four descriptions empty. The defaults are applied only by
        ' EDApplyBut_Click.
        FSpDescr(1, Rno) = ""
        FSpDescr(2, Rno) = ""
        FSpDescr(3, Rno) = ""
        FSpDescr(4, Rno) = ""
        EDGrid(0, 0) = ""
        EDGrid(0, 1) = ""
        EDGrid(1, 0) = ""
        EDGrid(1, 1) = ""
        SetupEDGrid()
        ' Row and column -1 leave no cell selected.
        EDGrid.Select(-1, -1, False)
    End Sub


End Class
