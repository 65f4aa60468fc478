' Handles pointer work on the channel section canvas and a default-fill rule in the flow input
' grid. A press either starts a drag or, by hit-testing shape names, selects a ChInputGrid row or
' switches ScourProfView. Dragging spans the handlers: a release over an ineffective-flow shape
' arms one side, the next press sets IsDragging, moves update SecNo's values and redraw via
' PlotChSec, and the final release clears every flag.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports Microsoft.Win32
Imports System.IO
Imports C1.WPF.FlexGrid
Imports C1.WPF
Imports System.Windows.Media.Effects
Imports System
Imports System.Xaml

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' A selected cell in columns 1 to 3 that reads as zero or blank copies the cell above it. Row
    ''' 0 has no row above and is skipped, and rows from TotSec on are left alone. Example:
    ''' selecting an empty row 4, column 2 while row 3 holds 0.035 fills in 0.035.
    ''' </summary>
    Private Sub FlowInputGrid_SelectionChanged(sender As System.Object, e As CellRangeEventArgs) Handles FlowInputGrid.SelectionChanged
        Dim Col As Integer = FlowInputGrid.Selection.Column
        If Col >= 1 And Col <= 3 Then
            Dim CurrentRow As Integer = FlowInputGrid.Selection.TopRow
            If Val(FlowInputGrid.Item(CurrentRow, Col)) = 0 And CurrentRow > 0 And CurrentRow <= TotSec - 1 Then
                FlowInputGrid.Item(CurrentRow, Col) = FlowInputGrid.Item(CurrentRow - 1, Col)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the button's context menu on a plain click.
    ''' </summary>
    Private Sub ButAddBridge_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButAddBridge.Click
        ButAddBridge.ContextMenu.IsEnabled = True
        ButAddBridge.ContextMenu.IsOpen = True
    End Sub

    Private Sub CanvasCh_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles CanvasCh.MouseDown
        ' With a side armed, this press only begins the drag; positions are read in MouseMove.
        If ImAddingIneffL = True Or ImAddingIneffR = True Then
            IsDragging = True
            CanvasCh.Cursor = Cursors.Cross
        Else
            MousePoint = Mouse.GetPosition(CanvasCh)
            result = VisualTreeHelper.HitTest(CanvasCh, MousePoint)

            ' Only Path and TextBlock hits are acted on, matched by their Name value.
            If result.VisualHit.GetType = GetType(System.Windows.Shapes.Path) Or result.VisualHit.GetType = GetType(TextBlock) Then
                Select Case CStr(result.VisualHit.GetValue(System.Windows.Shapes.Path.NameProperty))
                    ' Each named element moves the ChInputGrid selection to its own row.
                    Case "BridgeDeck"
                        ChInputGrid.Select(5, 0)
                    Case "LeftAbut"
                        ChInputGrid.Select(9, 0)
                    Case "RightAbut"
                        ChInputGrid.Select(10, 0)
                    Case "Pier1"
                        ChInputGrid.Select(12, 0)
                    Case "Pier2"
                        ChInputGrid.Select(14, 0)
                    Case "Pier3"
                        ChInputGrid.Select(16, 0)
                    Case "Pier4"
                        ChInputGrid.Select(18, 0)

                    Case "Centerline"
                        IsDragging = True
                        CanvasCh.Cursor = Cursors.Hand
                        TotalX = 0
                        ' TotalX is the upper limit for the centerline drag. For ChType 0 it is
                        ' StaEl(4,0,SecNo), and for ChType 1 it comes from FindMaxSta. Any other
                        ' type leaves it at 0, which pins CLSta at 0.
                        Select Case ChType(SecNo)
                            Case 0
                                TotalX = StaEl(4, 0, SecNo)
                            Case 1
                                TotalX = FindMaxSta(SecNo)
                        End Select

                    Case "Section"
                        ScourProfView = False
                    Case "Profile"
                        ScourProfView = True

                End Select
            End If
        End If

    End Sub
    Private Sub CanvasCh_MouseMove(sender As Object, e As MouseEventArgs) Handles CanvasCh.MouseMove
        If IsDragging = True And (ImAddingIneffL = True Or ImAddingIneffR = True) Then
            Dim MaxSta As Single = FindMaxSta(SecNo)

            MousePoint = Mouse.GetPosition(CanvasCh)
            X2 = MousePoint.X
            Y2 = MousePoint.Y

            If ImAddingIneffL Then
                ' A station outside 0 to MaxSta falls back to 0. An elevation at or below ChInvEl
                ' becomes 0 and is then capped at StaEl(1,1,SecNo).
                StaInEffL(0, SecNo) = XWorldCh(X2) - Scx
                If StaInEffL(0, SecNo) < 0 Or StaInEffL(0, SecNo) > MaxSta Then StaInEffL(0, SecNo) = 0.0
                StaInEffL(1, SecNo) = YWorldCh(Y2)
                If StaInEffL(1, SecNo) <= ChInvEl(SecNo) Then StaInEffL(1, SecNo) = 0
                If StaInEffL(1, SecNo) > StaEl(1, 1, SecNo) Then StaInEffL(1, SecNo) = StaEl(1, 1, SecNo)

            Else
                ' Same as the left side, but the station limit excludes FindMaxSta itself and the
                ' elevation cap is MaxElevRt.
                StaInEffR(0, SecNo) = XWorldCh(X2) - Scx
                If StaInEffR(0, SecNo) < 0 Or StaInEffR(0, SecNo) >= FindMaxSta(SecNo) Then StaInEffR(0, SecNo) = 0.0
                StaInEffR(1, SecNo) = YWorldCh(Y2)
                If StaInEffR(1, SecNo) <= ChInvEl(SecNo) Then StaInEffR(1, SecNo) = 0

                If StaInEffR(1, SecNo) > MaxElevRt Then StaInEffR(1, SecNo) = MaxElevRt

            End If
            PlotChSec()

        ElseIf IsDragging = True Then
            ' Example: with TotalX = 200, a pointer that maps to 230 is stored as 200, and one
            ' that maps to -5 is stored as 0.
            CLSta(SecNo) = XWorldCh(Mouse.GetPosition(CanvasCh).X) - Scx
            If CLSta(SecNo) < 0 Then CLSta(SecNo) = 0
            If CLSta(SecNo) > TotalX Then CLSta(SecNo) = TotalX
            PlotChSec()
        End If

        ' The coordinate readout needs at least one section and SecNo above 0. Otherwise both
        ' labels are cleared.
        If TotSec > 0 And SecNo > 0 Then
            MousePoint = Mouse.GetPosition(CanvasCh)
            XText.Text = "X = " + Format$(XWorldCh(MousePoint.X) - Scx, "0.00") + " " + UnitFeet
            YText.Text = "Y = " + Format$(YWorldCh(MousePoint.Y), "0.00") + " " + UnitFeet
        Else
            XText.Text = ""
            YText.Text = ""
        End If
    End Sub

    Private Sub CanvasCh_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles CanvasCh.MouseUp
        Dim HitItem As String

        ' The release after any drag has changed data, so results are flagged stale and the
        ' project unsaved.
        If IsDragging = True Then
            IsDragging = False
            ImAddingIneffL = False
            ImAddingIneffR = False
            CanvasCh.Cursor = Cursors.Arrow
            ResultsAreCurrent = False
            INeedSaved = True
            PlotChSec()

        Else

            ' A release with no drag only arms a side for the next press, based on the shape under
            ' the pointer.
            MousePoint = Mouse.GetPosition(CanvasCh)
            result = VisualTreeHelper.HitTest(CanvasCh, MousePoint)

            If result.VisualHit.GetType = GetType(System.Windows.Shapes.Path) Then
                HitItem = result.VisualHit.GetValue(System.Windows.Shapes.Path.NameProperty)
                Select Case HitItem
                    Case "IneffectiveFlowLeft"
                        IsDragging = False
                        ImAddingIneffL = True
                    Case "IneffectiveFlowRight"
                        IsDragging = False
                        ImAddingIneffR = True
                End Select

            End If

        End If

    End Sub

End Class
