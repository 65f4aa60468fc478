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
    Dim EmbankBrush As New System.Windows.Media.LinearGradientBrush

    Dim EmbankBrushSec As New System.Windows.Media.LinearGradientBrush

    Dim ExfilBrush As New System.Windows.Media.LinearGradientBrush

    ''' <summary>
    ''' These arrays have Grows+1 elements, indexed 0 to Grows.
    ''' </summary>
    Dim PondScaleIncr As Integer() = New Integer(Grows) {}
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
    Dim TotChStorage As Single() = New Single(MaxPonds) {}

    Dim ChamberBrush As New System.Windows.Media.LinearGradientBrush
    Dim EndCapBrush As New System.Windows.Media.RadialGradientBrush

    Dim CurrentOutlet As Integer = 0
    Dim MouseX As Double = 0
    Dim MouseY As Double = 0
    Dim StartX As Double = 0
    Dim StartY As Double = 0

    Public Sub New()
        InitializeComponent()
        Dim ScreenHeight2 As Double = System.Windows.SystemParameters.WorkArea.Height
        Dim ScreenWidth2 As Double = System.Windows.SystemParameters.WorkArea.Width


        ' A zero row number is treated as row 1 before it indexes QTarget and ReqStor.
        If Rno = 0 Then Rno = 1

        ' Required storage is cleared wherever no flow target is set.
        For X = 1 To Idf
            If QTarget(X, Rno) = 0 Then ReqStor(X, Rno) = 0
        Next

        'Set Size and Coordinates of Pond Window
        Try
            Dim ro As Rect = My.Settings.PondWindowPosition
            ' A rect with zero width and zero height means no position was ever saved, so the
            ' default layout is used instead.
            If ro.Width > 0 Or ro.Height > 0 Then
                Top = ro.Top
                Left = ro.Left

                ' The saved size is applied only when the window is not sized to its content.
                If SizeToContent = System.Windows.SizeToContent.Manual Then
                    Width = ro.Width
                    Height = ro.Height
                End If
            Else
                ' Both sides take 90% of the work area. For a 1600x1000 area: Height 900, Width
                ' 900*1600*0.9/1000 = 1296, Left 152, Top 40 (a little above centre).
                Height = ScreenHeight2 * 0.9
                Width = Height * ScreenWidth2 * 0.9 / ScreenHeight2
                Left = (ScreenWidth2 - Width) * 0.5
                Top = (ScreenHeight2 - Height) * 0.4
                If Top < 0 Then Top = 5
                If Left < 0 Then Left = 5
            End If
        Catch ex As Exception
            Height = ScreenHeight2 * 0.9
            Width = Height * ScreenWidth2 * 0.9 / ScreenHeight2
            Left = (ScreenWidth2 - Width) * 0.5
            Top = (ScreenHeight2 - Height) * 0.4
            If Top < 0 Then Top = 5
            If Left < 0 Then Left = 5
        End Try
    End Sub

    Private Sub PondWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' RestoreBounds holds the normal-state bounds even when the window closes maximized or
        ' minimized, so the next opening restores a normal-sized window rather than a full-screen
        ' one.
        My.Settings.PondWindowPosition = RestoreBounds
        My.Settings.Save()
    End Sub

    Private Sub UpdateScrollbars()
        Dim Sfac As Double = EstStorChart.View.AxisX.Scale
        Dim control As AxisScrollBar = EstStorChart.View.AxisX.ScrollBar
        ' A scale of 1 or more shows the whole axis range, so the scrollbar only appears when
        ' zoomed in.
        If Sfac >= 1 Then
            control.Visibility = Visibility.Collapsed
        Else
            control.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    Private Sub UpdateStgDisScrollbars()
        Dim Sfac As Double = StageVQChart.View.AxisX.Scale
        Dim control As AxisScrollBar = StageVQChart.View.AxisX.ScrollBar
        If Sfac >= 1 Then
            control.Visibility = Visibility.Collapsed
        Else
            control.Visibility = Windows.Visibility.Visible
        End If
    End Sub

End Class
