' Writes the crossing's fields into its input grid, keeps the three drawing canvases sized to
' their scroll viewers as the window resizes, and stops in-place editing of line grid cells that
' hold a control or a Boolean. UpdateCrossingInputGrid fills rows 0 to 6, 8 and 9 and leaves row 7
' untouched, matching the rows that CrossInputGrid_CellEditEnded reads back.
Imports System.Data.OleDb
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports C1.WPF.FlexGrid
Imports StormwaterStudio.MainMod
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Public Sub UpdateCrossingInputGrid()
        CrossShape.SelectedIndex = Crossing.Shape
        CrossInputGrid(0, 0) = Crossing.Id
        CrossInputGrid(1, 0) = Format(Crossing.X1, UnitFormat)
        CrossInputGrid(2, 0) = Format(Crossing.Y1, UnitFormat)
        CrossInputGrid(3, 0) = Format(Crossing.Z1, UnitFormat)
        CrossInputGrid(4, 0) = Format(Crossing.X2, UnitFormat)
        CrossInputGrid(5, 0) = Format(Crossing.Y2, UnitFormat)
        CrossInputGrid(6, 0) = Format(Crossing.Z2, UnitFormat)
        ' Rise and span are stored divided by InchesPerFt, so they are multiplied back here and
        ' shown as whole numbers by "##0"; an edit divides the typed value again.
        CrossInputGrid(8, 0) = Format(Crossing.Ht * InchesPerFt, "##0")
        CrossInputGrid(9, 0) = Format(Crossing.Wid * InchesPerFt, "##0")
    End Sub

    Private Sub MainWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        ' Reset size of Canvas objects so that scroll bars appear (presumably a bug in ScollViewer)
        Canvas1.Height = ScrollViewer1.ActualHeight
        Canvas1.Width = ScrollViewer1.ActualWidth
        Canvas2.Height = ScrollViewer2.ActualHeight
        Canvas2.Width = ScrollViewer2.ActualWidth
        Canvas3.Height = ScrollViewer3.ActualHeight
        Canvas3.Width = ScrollViewer3.ActualWidth
    End Sub

    Private Sub LinesInputGrid_BeginningEdit(ByVal sender As Object, ByVal e As C1.WPF.FlexGrid.CellEditEventArgs) Handles LinesInputGrid.BeginningEdit
        ' A cell whose value is a control or a Boolean gets no text editor, because either check
        ' cancels the edit.
        Dim c As Control = TryCast(Me.LinesInputGrid(e.Row, e.Column), Control)
        If Not IsNothing(c) Then
            e.Cancel = True
        End If
        If TypeOf Me.LinesInputGrid(e.Row, e.Column) Is Boolean Then
            e.Cancel = True
        End If
    End Sub

End Class
