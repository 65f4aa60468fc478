' Handles mouse interaction on the stage-duration chart. The cursor turns to a hand while over a
' chart action, the X-axis scrollbar appears only when that axis is zoomed in, and a double-click
' resets both axes to the full view. Leaving an action and the double-click reset both end by
' calling UpdateStgDTScrollbars, so the scrollbar follows the current X scale.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports C1.WPF.C1Chart

Partial Public Class PondDesignWindow
    Inherits Window

    '===============================================================================================
    'SELECT HYDROGRAPH TO PLOT
    '===============================================================================================

#Region "Stage Duration Discharge"
    Private Sub StageVDTChart_ActionEnter(sender As Object, e As EventArgs) Handles StageVDTChart.ActionEnter
        StageVDTChart.Cursor = Cursors.Hand
    End Sub
    Private Sub StageVDTChart_ActionLeave(sender As Object, e As EventArgs) Handles StageVDTChart.ActionLeave
        StageVDTChart.Cursor = Cursors.Arrow
        UpdateStgDTScrollbars()
    End Sub
    ''' <summary>
    ''' A Scale of 1 shows the whole axis range. A value below 1, such as 0.5 for half the range,
    ''' means the axis is zoomed in and needs the scrollbar to pan.
    ''' </summary>
    Private Sub UpdateStgDTScrollbars()
        Dim scale As Double = StageVDTChart.View.AxisX.Scale
        Dim scrollbar As AxisScrollBar = StageVDTChart.View.AxisX.ScrollBar
        If scale >= 1 Then
            scrollbar.Visibility = Windows.Visibility.Collapsed
        Else
            scrollbar.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    Private Sub StageVDTChart_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles StageVDTChart.MouseDoubleClick
        ' BeginUpdate and EndUpdate group the four axis changes into one chart update.
        StageVDTChart.BeginUpdate()
        StageVDTChart.View.AxisX.Scale = 1
        ' A Value of 0.5 centres the axis position, so with Scale 1 the full range is shown.
        StageVDTChart.View.AxisX.Value = 0.5
        StageVDTChart.View.AxisY.Scale = 1
        StageVDTChart.View.AxisY.Value = 0.5
        UpdateStgDTScrollbars()
        StageVDTChart.EndUpdate()
    End Sub
#End Region

End Class
