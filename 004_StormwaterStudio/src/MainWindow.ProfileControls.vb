' Draws and handles the profile view on Canvas2. It builds the rotated size-and-slope label for
' each pipe segment, with a leader line when the label is too wide for its segment. It also
' handles mouse panning, dragging of leader labels, picking a line and wheel zoom. Toolbar
' handlers switch display flags or step tick and scale overrides. Each handler changes shared
' fields (world extents xMin2..yMax2, the Orig* copies, IsPanningProfile, ImMovingProfLdr,
' IsEditingProfile) and then calls DrawProfile to rebuild the canvas, and mouse-down must run
' before move and up for a pan or drag to work.
Imports C1.WPF

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Microsoft.Win32
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window



    ''' <summary>
    ''' JNo is a position along the drawn profile, and SelSet(JNo) maps it to the line whose arrays
    ''' are read. The segment runs from XCord(JNo - 1) to XCord(JNo), so JNo must be at least 1. The
    ''' label goes along the pipe when it fits, and otherwise to a parked spot with a leader. NLines
    ''' above 1 starts from a 10 point base font instead of 12.
    ''' </summary>
    Private Sub DrawProfileLineLabel(JNo As Integer, NLines As Integer)
        ' BW is never reassigned, so the metric Select Case below matches whenever GoMetric is
        ' True.
        Dim BW As Boolean = True
        Dim JRise As Single
        ' A zero rise means no size is set yet, so MnPS is converted with InchesPerFt to give a
        ' rise for placing the label above the pipe.
        If PRise(SelSet(JNo)) = 0 Then
            JRise = MnPS / InchesPerFt
        Else
            JRise = PRise(SelSet(JNo))
        End If

        Dim sHGL As System.Windows.Controls.Label
        Dim s1, s2 As System.Windows.Size
        Dim labstring As String = ""
        Dim ScaledFontSize As Double
        Dim YLab1 As Single

        If Not GoMetric Then
            ' LType picks the shape. 0 shows rise only, 1 Rect, 2 Ell and 4 Arch show rise x span,
            ' and 3 shows the span in feet as an open channel. Rise and span are scaled by
            ' InchesPerFt and rounded to whole numbers.
            Select Case LType(SelSet(JNo))
                Case 0
                    labstring = Format(PRise(SelSet(JNo)) * InchesPerFt, "0") & Chr(34) 'format to guarantee display of inches
                Case 1
                    labstring = Format(PRise(SelSet(JNo)) * InchesPerFt, "0") & Chr(34) & " x " &
                                    Format(PSpan(SelSet(JNo)) * InchesPerFt, "0") & Chr(34)
                    labstring &= " Rect"
                Case 2
                    labstring = Format(PRise(SelSet(JNo)) * InchesPerFt, "0") & Chr(34) & " x " &
                            Format(PSpan(SelSet(JNo)) * InchesPerFt, "0") & Chr(34)
                    labstring &= " Ell"
                Case 3
                    labstring = Format(PSpan(SelSet(JNo)), UnitFormatB) & UnitFeet & " open channel"
                Case 4
                    labstring = Format(PRise(SelSet(JNo)) * InchesPerFt, "0") & Chr(34) & " x " _
                            & Format(PSpan(SelSet(JNo)) * InchesPerFt, "0") & Chr(34)
                    labstring &= " Arch"
            End Select
            ' A zero rise replaces the whole text with TBD, including the open channel text.
            If PRise(SelSet(JNo)) = 0 Then labstring = "TBD" & Chr(34)
        Else
            ' The metric labels match the imperial ones but end in UnitIn with spaces instead of
            ' the inch mark.
            Select Case GoMetric
                Case BW
                    Select Case LType(SelSet(JNo))
                        Case 0
                            labstring = Format(PRise(SelSet(JNo)) * InchesPerFt, "0") & UnitIn 'format to guarantee display of inches
                        Case 1
                            labstring = Format(PRise(SelSet(JNo)) * InchesPerFt, "0") & " x " &
                                    Format(PSpan(SelSet(JNo)) * InchesPerFt, "0") & " " & UnitIn
                            labstring &= " Rect"
                        Case 2
                            labstring = Format(PRise(SelSet(JNo)) * InchesPerFt, "0") & " x " &
                            Format(PSpan(SelSet(JNo)) * InchesPerFt, "0") & " " & UnitIn
                            labstring &= " Ell"
                        Case 3
                            labstring = Format(PSpan(SelSet(JNo)), UnitFormatB) & " " & UnitFeet & " open channel"
                        Case 4
                            labstring = Format(PRise(SelSet(JNo)) * InchesPerFt, "0") & " x " _
                            & Format(PSpan(SelSet(JNo)) * InchesPerFt, "0") & " " & UnitIn
                            labstring &= " Arch"
                    End Select
                    If PRise(SelSet(JNo)) = 0 Then
                        labstring = "TBD " & UnitIn
                    End If
            End Select
        End If

        ' Multiple barrels add a count suffix, so a BaseNodeCount of 3 appends " (3b)".
        If BaseNodeCount(SelSet(JNo)) > 1 Then
            labstring &= " (" & Format(BaseNodeCount(SelSet(JNo)), "0") & "b)"
        End If
        ' The slope is stored as a fraction and shown as a percent, so SLInv 0.005 shows as 0.5
        ' (digits per UnitFormat). The reach length is put in front afterwards, giving text such
        ' as 250Lf - 18" @ 0.50%.
        labstring &= " @ " & Format(SLInv(SelSet(JNo)) * 100, UnitFormat) & "%"
        If Not GoMetric Then
            labstring = Format(ReachLengths(SelSet(JNo)), "0") & "Lf - " & labstring
        Else
            labstring = Format(ReachLengths(SelSet(JNo)), "0.00") & "m - " & labstring
        End If
        sHGL = New System.Windows.Controls.Label
        sHGL.Content = labstring
        sHGL.Foreground = Brushes.Black

        sHGL.FontFamily = New System.Windows.Media.FontFamily("Arial")

        If NLines > 1 Then
            sHGL.FontSize = 10
        Else
            sHGL.FontSize = 12
        End If

        ' ProfFontScale is added to the point size and the result is clamped to 4..36, so a base
        ' of 12 with a scale of -10 gives 4, not 2.
        ScaledFontSize = sHGL.FontSize     'effective font size on screen 
        ScaledFontSize += ProfFontScale
        If ScaledFontSize < 4 Then ScaledFontSize = 4
        If ScaledFontSize > 36 Then ScaledFontSize = 36
        sHGL.FontSize = ScaledFontSize

        ' Measuring with unbounded space gives the label's natural DesiredSize, which the fit test
        ' and every offset below rely on.
        sHGL.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        s1 = sHGL.DesiredSize
        YLab1 = 0
        ' The label needs 10% more room than its width, measured between the node edges. If it
        ' doesn't fit, YLab1 parks it away from the pipe: above the downstream invert by Scy and
        ' raised 5 pixels per position so neighbours don't overlap, or 1.5 label heights off
        ' BeginY when the invert is too low.
        If s1.Width * 1.1 > Math.Abs(XCanvas2(XCord(JNo) - DStrLen * 0.5) - XCanvas2(XCord(JNo - 1) + DStrLen)) Then
            If InvD(SelSet(JNo)) > BeginY + Scy Then
                YLab1 = YCanvas2(InvD(SelSet(JNo)) - Scy) - JNo * 5
            Else
                YLab1 = YCanvas2(BeginY) + 1.5 * s1.Height
            End If
        Else
            YLab1 = 0
        End If

        CurrentX = XCanvas2(XCord(JNo - 1) + 0.5 * (XCord(JNo) - XCord(JNo - 1)))     'capture rotation point at middle of pipe section
        ' In-line placement picks the vertical anchor. With HGL or EGL shown on current results,
        ' the label sits half a height past the mid-invert. Open channels sit one height off the
        ' channel midpoint, and pipes sit at the midpoint raised by half the rise, near the crown.
        ' Subtracting half the width then centres it on the segment.
        If YLab1 = 0 Then
            If (ProfHGLOn = True Or ProfEGLOn = True) And ResultsAreCurrent Then       'this involves mroe than just tehselected line
                CurrentY = YCanvas2(InvD(SelSet(JNo)) + 0.5 * (InvU(SelSet(JNo)) - InvD(SelSet(JNo))))
                CurrentY += 0.5 * s1.Height
            Else
                If LType(SelSet(JNo)) = 3 Then
                    CurrentY = YCanvas2(InvD(SelSet(JNo)) + (InvU(SelSet(JNo)) - InvD(SelSet(JNo))) * 0.5)      'midpoint of pipe section
                    CurrentY -= s1.Height
                Else
                    CurrentY = YCanvas2(InvD(SelSet(JNo)) + (InvU(SelSet(JNo)) - InvD(SelSet(JNo))) * 0.5 + JRise * 0.5)
                End If
            End If
            CurrentX -= s1.Width * 0.5
        Else
            ' A parked label sits at YLab1, nudged right of the segment midpoint by 10% of its
            ' width to leave room for the leader's tick.
            CurrentY = YLab1
            CurrentX += 0.1 * s1.Width
        End If

        Dim DStrLenJ, DStrLenJm1 As Single
        ' Nodes with Inltype 7 or above get no width, so the slope is measured to their centre
        ' line instead of to their edge.
        DStrLenJ = DStrLen                'plot at midpoint of nodes unless stubs connect
        DStrLenJm1 = DStrLen
        If Inltype(DnsLn(SelSet(JNo))) >= 7 Then DStrLenJm1 = 0
        If Inltype(SelSet(JNo)) >= 7 Then DStrLenJ = 0

        Dim dlx, dly As Double
        ' The slope angle comes from the canvas deltas between inverts. CurrentY is shifted by
        ' half the width times the tangent so the middle of the rotated text, not its corner,
        ' lands on the anchor.
        dlx = XCanvas2(XCord(JNo) - DStrLenJ * 0.5) - XCanvas2(XCord(JNo - 1) + DStrLenJm1 * 0.5)
        dly = YCanvas2(InvU(SelSet(JNo))) - YCanvas2(InvD(SelSet(JNo)))
        Dim Xangle As Double
        Xangle = Math.Atan(dly / dlx)
        CurrentY -= s1.Width * 0.5 * Math.Tan(Xangle)     'adjust for rotation

        Xangle = Xangle * 180 / Math.PI
        ' Slopes flatter than 2 degrees are drawn level, so 1.5 becomes 0. Parked labels are
        ' always level.
        If Math.Abs(Xangle) < 2 Or YLab1 <> 0 Then Xangle = 0

        ' Rotation turns about the top-left corner, which is the point set by SetLeft and SetTop.
        sHGL.RenderTransformOrigin = New System.Windows.Point(0, 0)
        sHGL.RenderTransform = New System.Windows.Media.RotateTransform(Xangle)
        Canvas.SetLeft(sHGL, CurrentX)                'this places the bottom left corner near X,Y. Very tricky!
        ' Open channel labels with current results use CurrentY as their top. All others are
        ' raised half a height to centre on it.
        If LType(SelSet(JNo)) = 3 And ResultsAreCurrent Then
            Canvas.SetTop(sHGL, CurrentY)
        Else
            Canvas.SetTop(sHGL, CurrentY - s1.Height * 0.5)
        End If


        Canvas2.Children.Add(sHGL)   'make sure you  &  adjust the x value above 

        'draw the leader
        If YLab1 <> 0 Then
            ' The leader runs from the pipe anchor to the parked label and ends in a short
            ' horizontal tick under it.
            Dim l3 As New Path
            sData = ""
            l3.Stroke = Brushes.Black
            l3.StrokeThickness = 1
            ' Taking back the 10% nudge starts the leader at the segment midpoint X.
            CurrentX -= 0.1 * s1.Width            'leader start =  midpt of leader line
            ' The start Y repeats the in-line anchor, at the channel midpoint or near the pipe
            ' crown. The label's top is reset so the label centres on YLab1, replacing the SetTop
            ' above.
            If LType(SelSet(JNo)) = 3 Then
                CurrentY = YCanvas2(InvD(SelSet(JNo)) + (InvU(SelSet(JNo)) - InvD(SelSet(JNo))) * 0.5)      'midpoint of pipe section
                Canvas.SetTop(sHGL, YLab1 - s1.Height * 0.5)
            Else
                CurrentY = YCanvas2(InvD(SelSet(JNo)) + (InvU(SelSet(JNo)) - InvD(SelSet(JNo))) * 0.5 + JRise * 0.5)      'midpoint of pipe section
                Canvas.SetTop(sHGL, YLab1 - s1.Height * 0.5)
            End If
            EndX = CurrentX                                        'leader end
            EndY = YLab1
            ' Coordinates use the invariant culture so the path markup always has period decimals
            ' for Geometry.Parse.
            sData &= " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)                 'draw line
            sData &= " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            EndX += 0.1 * s1.Width
            sData &= " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)                             'draw horz line
            l3.Data = Geometry.Parse(sData)
            Canvas2.Children.Add(l3)            'line
        End If
    End Sub

    ''' <summary>
    ''' A press on bare canvas while IsEditingProfile is set starts a pan. The handler captures the
    ''' mouse and saves the start point and world extents. The wheel handler also reads those saved
    ''' extents.
    ''' </summary>
    Private Sub Canvas2_MouseDown(ByVal sender As Object,
                                  ByVal e As System.Windows.Input.MouseButtonEventArgs) _
            Handles Canvas2.MouseDown
        Dim Msg As String
        MousePoint = Mouse.GetPosition(Canvas2)
        result = VisualTreeHelper.HitTest(Canvas2, MousePoint)

        If result.VisualHit.GetType() Is GetType(Canvas) And IsEditingProfile = True Then
            Canvas2.Cursor = Cursors.ScrollAll
            IsPanningProfile = True
            Canvas2.CaptureMouse()
            StartX = MousePoint.X
            StartY = MousePoint.Y
            OrigxMax = xMax2
            OrigxMin = xMin2
            OrigyMax = yMax2
            OrigyMin = yMin2
        End If

        If result.VisualHit.GetType() Is GetType(TextBlock) Then
            Msg = result.VisualHit.GetValue(FrameworkElement.NameProperty)
            ' Leader text blocks are named ProfLdrText plus a three-digit index. The offsets keep
            ' the grab point under the cursor during the drag.
            If Msg.StartsWith("ProfLdrText") Then
                ' Only the last three characters are taken and converted to the index, so
                ' ProfLdrText007 gives 7.
                PendingLabelNo = Right(Msg, 3)
                ImMovingProfLdr = True
                OffsetX = Me.MousePoint.X - result.VisualHit.GetValue(Canvas.LeftProperty)
                OffsetY = Me.MousePoint.Y - result.VisualHit.GetValue(Canvas.TopProperty)
            Else
            End If
        Else
        End If
    End Sub

    Private Sub Canvas2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) _
            Handles Canvas2.MouseMove 'handles move mouse with button down

        ' The coordinate readout below updates on every move, pressed or not.
        MousePoint = Mouse.GetPosition(Canvas2)

        If IsPanningProfile Then
            IsEditingProfile = True
            ' The pan delta is measured in world units from the press point and subtracted from
            ' the saved extents, so content follows the cursor. Dragging 10 units right sets xMin2
            ' to OrigxMin - 10. Every move triggers a full redraw.
            DragDeltaX = XWorld2(MousePoint.X) - XWorld2(StartX)
            DragDeltaY = YWorld2(MousePoint.Y) - YWorld2(StartY)
            xMin2 = OrigxMin - DragDeltaX
            xMax2 = OrigxMax - DragDeltaX
            yMin2 = OrigyMin - DragDeltaY
            yMax2 = OrigyMax - DragDeltaY
            DrawProfile()
        End If

        If ImMovingProfLdr Then
            ' Leader positions are stored in world coordinates so they keep their place after pan
            ' and zoom.
            LeaderLabX(PendingLabelNo) = XWorld2(MousePoint.X - OffsetX)
            LeaderLabY(PendingLabelNo) = YWorld2(MousePoint.Y - OffsetY)
            DrawProfile()
        End If
        ' Both readouts are labelled with UnitFeet in either unit mode.
        XText.Text = "X = " & Format$(XWorld2(MousePoint.X), UnitFormat) & " " & UnitFeet
        YText.Text = "Y = " & Format$(YWorld2(MousePoint.Y), UnitFormat) & " " & UnitFeet
    End Sub

    Private Sub Canvas2_MouseUp(ByVal sender As Object,
                                ByVal e As System.Windows.Input.MouseButtonEventArgs) _
            Handles Canvas2.MouseUp
        IsPanningProfile = False
        Canvas2.ReleaseMouseCapture()
        ' LeaderLabEdited records that a leader was moved, and BtnProfRefresh_Click clears it.
        If ImMovingProfLdr Then
            LeaderLabEdited = True
            ImMovingProfLdr = False
        End If
        Canvas2.Cursor = Cursors.Arrow
        Dim LineNum As Integer
        Dim ID As String = ""

        ' This hit test uses the last position saved by the move or down handler, not the event
        ' arguments.
        result = VisualTreeHelper.HitTest(Canvas2, MousePoint)

        ' Selection needs a Path hit and SelSet(2) above zero. Path names end in a three-digit
        ' line number, so Line012 gives 12.
        If result IsNot Nothing AndAlso result.VisualHit.GetType() Is GetType(Path) And SelSet(2) > 0 Then
            ID = result.VisualHit.GetValue(FrameworkElement.NameProperty)

            If Strings.Left(ID, 4) = "Line" Or ID.StartsWith("Line") Then
                LineNum = Val(Right(ID, 3))  'convert last 3 characters to integer
                StatusBarNoLines.Text = "Line No. = " & Format$(LineNum, "##0")
            End If
            ' Line numbers outside 1..LastLineNo, including 0 when the name wasn't a line, leave
            ' the selection unchanged.
            If LineNum > 0 And LineNum <= LastLineNo Then
                LineNo = LineNum
                IsEditingProfile = True
                DrawProfile()
                StatusBarNoLines.Text = "Line No. = " & Format$(LineNo, "##0")
                ' The results grid is refreshed before UndoISave records the new selection.
                UpdateResultsInputGrid()
                UndoISave()
            End If

        Else
            ' A click that selects no line shows the total line count instead.
            StatusBarNoLines.Text = "Total Lines = " & Format$(LastLineNo, "##0")


        End If
        e.Handled = True
    End Sub

    Private Sub Canvas2_MouseWheel(ByVal sender As Object, ByVal e As MouseWheelEventArgs) _
            Handles Canvas2.MouseWheel

        IsEditingProfile = True
        ' Each wheel notch moves every side by 5% of the current world range. A 200-unit x range
        ' grows to 220 on zoom out or shrinks to 180 on zoom in.
        DragDeltaX = xMax2 - xMin2      'world range
        DragDeltaY = yMax2 - yMin2
        If e.Delta < 0 Then     'zoom out
            xMin2 -= 0.05 * DragDeltaX
            xMax2 += 0.05 * DragDeltaX
            yMin2 -= 0.05 * DragDeltaY
            yMax2 += 0.05 * DragDeltaY
            If xMax2 > OrigxMax Or xMin2 < OrigxMin Or yMax2 > OrigyMax Or yMin2 < OrigyMin Then
            End If
        ElseIf e.Delta > 0 Then     'zoom in
            ' Zoom in stops at a range of 1 or less, so the range can never reach zero or go
            ' negative.
            If DragDeltaX <= 1 Or DragDeltaY <= 1 Then
                Beep()
                Exit Sub    'reverse zoom produced zero or negative world range!
            End If
            xMin2 += 0.05 * DragDeltaX
            xMax2 -= 0.05 * DragDeltaX
            yMin2 += 0.05 * DragDeltaY
            yMax2 -= 0.05 * DragDeltaY
        End If
        DrawProfile()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The tick count and both scale overrides go back to zero, the same value the stepper buttons
    ''' fall back to on an unlisted scale. The editing and leader flags are cleared so DrawProfile
    ''' rebuilds the default view.
    ''' </summary>
    Private Sub BtnProfRefresh_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) _
            Handles BtnProfRefresh.Click
        IsEditingProfile = False
        ImMovingProfLdr = False
        LeaderLabEdited = False
        YTicks = 0
        XTicks = 0
        UserScx = 0
        UserScy = 0
        DrawProfile()
    End Sub

    Private Sub YTicksUp_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) _
            Handles YTicksUp.Click
        ' The three toggles are checked one after another, so every checked one acts on the same
        ' click. The tick count stops at 16.
        If ButProfYTicks.IsChecked = True Then
            If YTicks < 16 Then
                YTicks += 1
                IsEditingProfile = False
                DrawProfile()
            Else
                Beep()
            End If
        End If

        If ButProfVScale.IsChecked = True Then
            ' The step is chosen from the drawn scale Scy: 0.5, 1, 2, 3, 4, 5, 10. At 10 it stays
            ' and beeps. Any other value resets the override to 0 and beeps.
            Select Case Scy
                Case 0.5
                    UserScy = 1.0
                Case 1.0
                    UserScy = 2.0
                Case 2.0
                    UserScy = 3.0
                Case 3.0
                    UserScy = 4.0
                Case 4.0
                    UserScy = 5
                Case 5.0
                    UserScy = 10.0
                Case 10.0
                    UserScy = 10.0
                    Beep()
                Case Else
                    UserScy = 0
                    Beep()
            End Select
            IsEditingProfile = False
            ' Changing the vertical scale also resets the tick count to zero.
            YTicks = 0
            DrawProfile()
        End If

        If ButProfHScale.IsChecked = True Then
            ' Imperial horizontal steps run 5 or less to 10, then 20, 25, 30, 40, 50, 60, 100 and
            ' 500. At 500 the override is left as it is. Unlisted values such as 15 reset it to 0.
            If GoMetric = False Then
                Select Case Scx
                    Case Is <= 5
                        UserScx = 10
                    Case 10
                        UserScx = 20
                    Case 20
                        UserScx = 25
                    Case 25
                        UserScx = 30
                    Case 30
                        UserScx = 40
                    Case 40
                        UserScx = 50
                    Case 50
                        UserScx = 60
                    Case 60
                        UserScx = 100
                    Case 100
                        UserScx = 500
                    Case 500
                        Beep()
                    Case Else
                        UserScx = 0
                        Beep()
                End Select
            Else
                If GoMetric = True Then
                    ' Metric steps run 1 or less to 2, then 5, 10, 20, 25 and 50, with 50 as the
                    ' top.
                    Select Case Scx
                        Case Is <= 1
                            UserScx = 2
                        Case 2
                            UserScx = 5
                        Case 5
                            UserScx = 10
                        Case 10
                            UserScx = 20
                        Case 20
                            UserScx = 25
                        Case 25
                            UserScx = 50
                        Case 50
                            Beep()
                        Case Else
                            UserScx = 0
                            Beep()
                    End Select
                End If
            End If

            IsEditingProfile = False
            DrawProfile()
        End If
    End Sub

    Private Sub YTicksDn_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) _
            Handles YTicksDn.Click
        If ButProfYTicks.IsChecked = True Then
            ' The tick count won't go below 2.
            If YTicks > 2 Then
                YTicks -= 1
                IsEditingProfile = False
                DrawProfile()
            Else
                Beep()
            End If
        End If

        If ButProfVScale.IsChecked = True Then
            ' Stepping down mirrors the up list, with 0.5 as the floor.
            Select Case Scy
                Case 0.5
                    UserScy = 0.5
                    Beep()
                Case 1.0
                    UserScy = 0.5
                Case 2.0
                    UserScy = 1
                Case 3.0
                    UserScy = 2
                Case 4
                    UserScy = 3
                Case 5.0
                    UserScy = 4
                Case 10.0
                    UserScy = 5.0
                Case Else
                    UserScy = 0
                    Beep()
            End Select
            IsEditingProfile = False
            YTicks = 0
            DrawProfile()
        End If

        If ButProfHScale.IsChecked = True Then
            If GoMetric = False Then
                ' Imperial stepping down ends at 2. Unlike the up list there is no range case, so
                ' a drawn scale below 2 resets to 0.
                Select Case Scx
                    Case 2
                        Beep()
                    Case 5
                        UserScx = 2
                    Case 10
                        UserScx = 5
                    Case 20
                        UserScx = 10
                    Case 25
                        UserScx = 20
                    Case 30
                        UserScx = 25
                    Case 40
                        UserScx = 30
                    Case 50
                        UserScx = 40
                    Case 60
                        UserScx = 50
                    Case 100
                        UserScx = 60
                    Case 500
                        UserScx = 100
                    Case Else
                        UserScx = 0
                        Beep()
                End Select
            Else
                If GoMetric = True Then
                    ' Metric stepping down ends at 1, and any drawn scale above 50 snaps to 50.
                    Select Case Scx
                        Case 1
                            Beep()
                        Case 2
                            UserScx = 1
                        Case 5
                            UserScx = 2
                        Case 10
                            UserScx = 5
                        Case 20
                            UserScx = 10
                        Case 25
                            UserScx = 20
                        Case 50
                            UserScx = 25
                        Case Is > 50
                            UserScx = 50
                        Case Else
                            UserScx = 0
                            Beep()
                    End Select
                End If
            End If
            IsEditingProfile = False

            DrawProfile()
        End If
    End Sub
    Private Sub BtnProfJncLab_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) _
            Handles BtnProfJncLab.Click
        ' Turning junction labels on or off also clears the tick override before the full rebuild.
        If ProfLeadersOn = True Then ProfLeadersOn = False Else ProfLeadersOn = True
        YTicks = 0
        IsEditingProfile = False    'inits jnc & sum labels
        DrawProfile()
    End Sub

    Private Sub BtnProfLineLab_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) _
            Handles BtnProfLineLab.Click
        If ProfLineLabOn = True Then ProfLineLabOn = False Else ProfLineLabOn = True
        DrawProfile()
    End Sub

    Private Sub BtnProfIntLines_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) _
            Handles BtnProfIntLines.Click
        If ProfIntLinesOn = True Then ProfIntLinesOn = False Else ProfIntLinesOn = True
        DrawProfile()
    End Sub

    Private Sub BtnProfVertLines_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) _
            Handles BtnProfVertLines.Click
        If ProfVertLinesOn = True Then ProfVertLinesOn = False Else ProfVertLinesOn = True
        DrawProfile()
    End Sub

    Private Sub BtnProf3D_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) _
            Handles BtnProf3D.Click
        ' The flag is copied from the toggle's checked state, so it can't drift out of step with
        ' the button.
        Prof3DOn = BtnProf3D.IsChecked.Value
        DrawProfile()
    End Sub

    Private Sub BtnProfGrnd_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) _
            Handles BtnProfGrnd.Click
        If ProfGrndOn = True Then ProfGrndOn = False Else ProfGrndOn = True
        DrawProfile()
    End Sub

    Private Sub BtnProfHGL_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) _
            Handles BtnProfHGL.Click
        ' Turning the HGL off is always allowed. Turning it on needs current results, otherwise a
        ' message appears and nothing is redrawn.
        If ProfHGLOn = True Then
            ProfHGLOn = False
        Else
            If ResultsAreCurrent = False Then
                Msg = "Please update calculations"
                System.Windows.MessageBox.Show(Msg, Caption:="Draw HGL Profile", button:=MessageBoxButton.OK)
                Exit Sub
            End If
            ProfHGLOn = True
        End If
        DrawProfile()
    End Sub

    Private Sub BtnProfEGL_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) _
            Handles BtnProfEGL.Click
        ' Same rule as the HGL toggle: turning it on needs current results.
        If ProfEGLOn = True Then
            ProfEGLOn = False
        Else
            If ResultsAreCurrent = False Then
                Msg = "Please update calculations"
                System.Windows.MessageBox.Show(Msg, Caption:="Draw EGL Profile", button:=MessageBoxButton.OK)
                Exit Sub
            End If
            ProfEGLOn = True
        End If
        DrawProfile()
    End Sub

    Private Sub DXFProfOutDialog()
        ' The dialog opens with the last export name filled in. On OK it stores the bare name and
        ' the full path, and SaveDXFProf writes to that path.
        Dim MyDXFProfDialog As New Microsoft.Win32.SaveFileDialog()      ' Create the dialog
        MyDXFProfDialog.DefaultExt = ".dxf"                          ' Use default extension to append
        MyDXFProfDialog.Filter = "Drawing Exchange Format file (.dxf)|*.dxf" 'constrain file types
        MyDXFProfDialog.FileName = DXFProfFilename
        ' ShowDialog returns a nullable Boolean, so both cancel and Nothing skip the save.
        Dim result? As Boolean = MyDXFProfDialog.ShowDialog()        ' Show the dialog
        If result = True Then
            Dim filename1 As String = MyDXFProfDialog.FileName
            DXFProfFilename = System.IO.Path.GetFileName(MyDXFProfDialog.FileName)
            DXFProfPath = MyDXFProfDialog.FileName
            SaveDXFProf()
        End If
    End Sub

End Class
