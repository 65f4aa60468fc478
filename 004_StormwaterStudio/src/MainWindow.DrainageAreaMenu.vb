' Handles drainage-area actions from the plan view and flips the profile's direction. Converting a
' drainage area saves an undo state, clears every boundary point of line LineNo, then redraws the
' plan. Highlighting restyles the drainage polygons drawn on Canvas1. Reversing the profile
' toggles ProfReversed, swaps the arrow-button tooltips and redraws.
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Controls.Primitives
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports Microsoft.Windows.Controls.Ribbon

Partial Class MainWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    'Allow user to convert this DA to an Icon
    Private Sub dacmMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles dacmMenuItem.Click
        Msg = "Convert this drainage area boundary to an Icon?" & vbCr &
            "Drainage Area value is preserved."

        Select Case (MessageBox.Show(Msg, "Convert Drainage Area",
            MessageBoxButton.YesNo, MessageBoxImage.Question))
            Case MessageBoxResult.Yes
                ' Undo state is saved before the boundary points are cleared, so undo can bring
                ' the boundary back.
                SaveUndo()
                ButRedo.IsEnabled = False
                ButUndo.IsEnabled = True
                ButUndo.ToolTip = "Undo Convert Drainage Area"
                ButRedo.ToolTip = "Redo Convert Drainage Area"
                ' Keeping the tooltips in the urIndex slot lets later undo and redo steps show the
                ' matching labels.
                undoToolTip(urIndex) = ButUndo.ToolTip
                redoToolTip(urIndex) = ButRedo.ToolTip
                'Erase drainage area boundary
                For ConnectingScanIndex = 0 To MaxDAPts
                    ' Every point from 0 through MaxDAPts is set to (0,0). Only the coordinates
                    ' are cleared, so the area value stays as the message says.
                    DrainArea(LineNo, ConnectingScanIndex).X = 0
                    DrainArea(LineNo, ConnectingScanIndex).Y = 0
                Next
                'Draw DA Icon
                RefreshPlan()
            Case MessageBoxResult.No
                Exit Sub
        End Select

    End Sub

    'Set drainage area of Line LNo to the edit color
    Public Sub HighlightDrainageArea(LNo As Integer)
        ' When drainage display is unchecked, no polygon is restyled.
        If MenuShowDrainage.IsChecked.GetValueOrDefault() Then
            For Each attachedLines In Canvas1.Children.OfType(Of Polygon)
                If attachedLines.Name.StartsWith("DrainArea") Then
                    CursorX = Right(attachedLines.Name, 3)
                    If CursorX = LNo Then
                        attachedLines.Stroke = EditLineColor
                    Else
                        ' Other lines turn blue only when results are current and they have
                        ' inflow. Otherwise the stroke takes the fill colour.
                        If ResultsAreCurrent And QIn(CursorX) > 0 Then
                            attachedLines.Stroke = Brushes.DodgerBlue
                        Else
                            attachedLines.Stroke = attachedLines.Fill
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub BtnReverseProf_Click(sender As Object, e As RoutedEventArgs) Handles BtnReverseProf.Click
        'ProfReversed cycles between True and False each time the button is clicked
        ProfReversed = Not ProfReversed

        Select Case ProfReversed
            Case False
                ButIDn.ToolTip = "Go to next downstream Line"
                ButIUp.ToolTip = "Go to next upstream Line"
            Case True
                ' In a reversed profile the buttons step the other way, so their tooltips are
                ' swapped.
                ButIDn.ToolTip = "Go to next upstream Line"
                ButIUp.ToolTip = "Go to next downstream Line"
        End Select

        DrawProfile()
    End Sub
End Class
