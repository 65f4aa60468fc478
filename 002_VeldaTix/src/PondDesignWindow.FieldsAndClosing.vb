' Holds the pond window's row-sized storage arrays, combo boxes and view flags, saves the window's
' bounds when it closes, and shows the chart's X-axis scrollbar only while the axis is zoomed in.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports VeldaTix.PondDesignWindow
Imports System.ComponentModel
Imports C1.WPF.C1Chart

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Dim SelRow As Integer = 0
    Dim IsEligible As Boolean = False

    'Pond Graphic Variables


    Dim PondScaleIncr As Integer() = New Integer(Grows) {}
    ''' <summary>
    ''' The upper bound is Grows, so each array holds Grows + 1 entries, indexed 0 through Grows.
    ''' </summary>
    Dim NewContour As Single() = New Single(Grows) {}
    Dim NewIncrStor As Single() = New Single(Grows) {}
    Dim NewTotStor As Single() = New Single(Grows) {}

    Dim WithEvents OutletTypeCombo As New ComboBox()
    Dim WithEvents cmbUGDef As New ComboBox()
    Dim WithEvents cmbShape As New ComboBox()
    Dim WithEvents cmbCulvShape As New ComboBox()

    Dim PondPlanview As Boolean = True
    Dim PlanViewStep3 As Boolean = True

    'Pond Graphic Variables


    Dim CurrentOutlet As Integer = 0


    Private Sub PondWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' RestoreBounds gives the normal-state bounds even when the window closes maximized or
        ' minimized.
        My.Settings.PondWindowPosition = RestoreBounds
        My.Settings.Save()
    End Sub

    Private Sub UpdateScrollbars()
        Dim Sfac As Double = EstStorChart.View.AxisX.Scale
        Dim control As AxisScrollBar = EstStorChart.View.AxisX.ScrollBar
        ' A scale of 1 or more shows the full X range, so no scrollbar is needed; at 0.5 only half
        ' is visible and the scrollbar appears.
        If Sfac >= 1 Then
            control.Visibility = Visibility.Collapsed
        Else
            control.Visibility = Windows.Visibility.Visible
        End If
    End Sub


End Class
