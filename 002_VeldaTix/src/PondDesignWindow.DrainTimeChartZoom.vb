' Handles mouse interaction on the DT chart: a double-click restores the unzoomed view, and the
' hand cursor is shown while a chart action runs, with the scrollbars refreshed after either.
Imports System.Math
Imports C1.WPF.C1Chart
Imports C1.WPF
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Ink
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports Microsoft.VisualBasic
Imports C1.WPF.FlexGrid

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window


    Private Sub DTChart_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles DTChart.MouseDoubleClick
        ' BeginUpdate and EndUpdate batch the four axis changes into one redraw; Scale 1 shows
        ' each full axis and Value 0.5 centres it.
        DTChart.BeginUpdate()
        DTChart.View.AxisX.Scale = 1
        DTChart.View.AxisX.Value = 0.5
        DTChart.View.AxisY.Scale = 1
        DTChart.View.AxisY.Value = 0.5
        UpdateDTScrollbars()
        DTChart.EndUpdate()
    End Sub


    Private Sub DTChart_ActionEnter(sender As Object, e As EventArgs) Handles DTChart.ActionEnter
        DTChart.Cursor = Cursors.Hand
    End Sub
    Private Sub DTChart_ActionLeave(sender As Object, e As EventArgs) Handles DTChart.ActionLeave
        DTChart.Cursor = Cursors.Arrow
        ' Refreshed when the action ends, since a zoom or pan may have moved the axes.
        UpdateDTScrollbars()
    End Sub

End Class
