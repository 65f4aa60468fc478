' Handles a mouse press on the plan canvas by checking mode flags in a fixed priority order, with
' each earlier branch returning before later ones are looked at. The modes are control-point
' adding, text editing, section adding, user-label hits, double-click toggles for reach or section
' editing, drag set-up in those edit modes, reach adding, panning and text-box placement. Most
' branches do not draw anything. Instead they record start coordinates, the current view extents
' and flags such as IsDragging or IsPanning in shared fields of the class, then return.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports C1.WPF.FlexGrid
Imports System.Windows.Threading
Imports System.Deployment.Application
Imports System.Windows.Shell
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window


    ''' <summary>
    ''' MousePoint is used as already set when the press arrives; only the label and reach-adding
    ''' branches re-read it from Mouse.GetPosition.
    ''' </summary>
    Private Sub Canvas1_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Canvas1.MouseDown 'Let user select a reach or a section during layout for processing

        ' Snapshots the press point and the current view extents, and zeroes the Dx/Dy offsets, so
        ' later movement can be measured from this state.
        If ImAddingControlPt Then
            StartX = MousePoint.X
            StartY = MousePoint.Y
            OrigxMax = xMax
            OrigxMin = xMin
            OrigyMax = yMax
            OrigyMin = yMin
            Dx = 0.0
            Dy = 0.0
            Exit Sub
        End If

        ' A press while editing a label only ends the edit; nothing else in this method runs.
        If ImEditingText Then 'Editing text and finishing here
            ImEditingText = False
            Exit Sub
        End If

        ' While sections are being added, presses are ignored here, before any hit test.
        If ImAddingSections Then
            Exit Sub
        End If

        ' result is a shared field; the pan branch below overwrites it with a second hit test at
        ' the same point.
        result = VisualTreeHelper.HitTest(Canvas1, MousePoint) 'see if you clicked in a shape

        If result.VisualHit.GetType() = GetType(TextBlock) Then
            LabelNo = 0
            MousePoint = Mouse.GetPosition(Canvas1)
            Dim sObjectName As String = result.VisualHit.GetValue(FrameworkElement.NameProperty)
            ' Only TextBlocks named with a "User" prefix count as labels, and every such hit
            ' returns below. The last two characters are converted to the label number, so
            ' "User05" gives 5. Other TextBlocks fall through to the reach and section checks.
            If Strings.Left(sObjectName, 4) = "User" Then
                LabelNo = Right(sObjectName, 2) '05 Returns "05" when name is "User..05"
                ' A double-click enters label text editing, clears the drag and add flags, and
                ' copies the label's font size, colour and name into the Selected* fields.
                If e.ClickCount >= 2 And LabelNo > 0 Then

                    ImEditingText = True
                    IsDragging = False
                    ImAddingTextBox = False
                    ImAddingText = False
                    IsDragging = False

                    SelectedLabelNo = LabelNo
                    SelectedFontSize = MyLabel(LabelNo).FSize
                    SelectedFontColor = MyLabel(LabelNo).FColor.ToString
                    SelectedFontName = MyLabel(LabelNo).FName.ToString

                    ' Color.ToString gives "#AARRGGBB", which is mapped back to a colour name. Any
                    ' colour not listed becomes "Black", so that name is what a new text box would
                    ' get.
                    Select Case MyLabel(LabelNo).FColor.ToString
                        Case "#FF000000"
                            SelectedFontColor = "Black"
                        Case "#FF8B0000"
                            SelectedFontColor = "DarkRed"
                        Case "#FF008000"
                            SelectedFontColor = "Green"
                        Case "#FF006400"
                            SelectedFontColor = "DarkGreen"
                        Case "#FF000080"
                            SelectedFontColor = "Navy"
                        Case "#FF8B4513"
                            SelectedFontColor = "SaddleBrown"
                        Case "#FF808080"
                            SelectedFontColor = "Gray"
                        Case Else
                            SelectedFontColor = "Black"
                    End Select
                ElseIf LabelNo > 0 Then 'Click down
                    ' A single click stores the pointer's offset from the label's Canvas.Left/Top
                    ' corner.
                    OffsetX = MousePoint.X - result.VisualHit.GetValue(Canvas.LeftProperty)
                    OffsetY = MousePoint.Y - result.VisualHit.GetValue(Canvas.TopProperty)
                End If
                Exit Sub
            End If
        End If

        ' A double-click with a reach selected enters reach editing and marks results as stale.
        ' Because this needs ImEditingReach to be False, presses made while already editing fall
        ' through to the drag branch below.
        If e.ClickCount >= 2 And RchNo > 0 And ImEditingText = False And ImEditingReach = False Then 'Edit reach profile if double click
            ImEditingReach = True
            RefreshPlan()
            SetUndoRedo("Edit Reach", False)
            ResultsAreCurrent = False
            Canvas1.Cursor = Cursors.Cross
            Exit Sub
        End If

        ' The section double-click works as a toggle: this test needs ImEditingSection False, and
        ' the next one needs it True and leaves the mode.
        If e.ClickCount >= 2 And SecNo > 0 And ImEditingText = False And ImEditingSection = False Then 'Edit cross-section if double click
            ImEditingSection = True
            SetUndoRedo("Edit Cross-section", False)
            ResultsAreCurrent = False
            Canvas1.Cursor = Cursors.Cross
            RefreshPlan()
            Exit Sub
        End If

        If e.ClickCount >= 2 And SecNo > 0 And ImEditingText = False And ImEditingSection = True Then 'Finish editing cross-section if double click
            ImEditingSection = False
            Canvas1.Cursor = Cursors.Arrow
            RefreshPlan()
            Exit Sub
        End If

        ' The drag starts from the canvas position of the reach's stored XcrdR/YcrdR point, not
        ' from the pointer.
        If ImEditingReach Then
            StartX = XCanvas(XcrdR(RchNo))
            StartY = YCanvas(YcrdR(RchNo))
            IsDragging = True
            Exit Sub
        End If

        ' Walks RGeometry in fractional steps of RInc and sums chord lengths as an approximate arc
        ' length. This finds the fraction window [BeginSta, EndSta] that lies clear of the
        ' neighbouring sections.
        If ImEditingSection And SecNo > 0 Then
            IsDragging = True

            Dim PrevMousePt As System.Windows.Point
            Dim CurMousePt As System.Windows.Point
            Dim CurTanD As System.Windows.Point
            Dim I As Double
            Dim Dist As Single
            Dist = 0.0F

            ' 0 and 1 mean the whole geometry, and they also act as "not yet found" markers in the
            ' tests below.
            BeginSta = 0.0F
            EndSta = 1.0F

            'Compute arc length
            RGeometry.GetPointAtFractionLength(0.0, PrevMousePt, CurTanD)

            For I = 0.0F + RInc To 1.0 Step RInc
                RGeometry.GetPointAtFractionLength(I, CurMousePt, CurTanD)
                Dist = Dist + GetDistBetweenTwoPts(CurMousePt, PrevMousePt)
                PrevMousePt = CurMousePt 'Reset to PrevX and PrevY to current location

                If SectionType(SecNo) = "Bridge" Or SectionType(SecNo) = "Culvert" Or SectionType(SecNo) = "Weir" Then
                    ' For a Bridge, Culvert or Weir, the clearance uses the section's own BrWid;
                    ' other sections use the neighbour's. For example, with RiverSta(SecNo-1)=100
                    ' and a width of 20, BeginSta becomes the first fraction where Dist exceeds
                    ' 110. Section 1 has no upstream neighbour, so its BeginSta stays 0.
                    If Dist > RiverSta(SecNo - 1) + BrWid(SecNo) * 0.5 And BeginSta = 0.0F And SecNo > 1 Then
                        'This checks to make sure the mouse pointer is after the US section
                        BeginSta = I
                    End If
                Else
                    If Dist > (RiverSta(SecNo - 1) + BrWid(SecNo - 1) * 0.5) And BeginSta = 0.0F And SecNo > 1 Then
                        'This checks to make sure the mouse pointer is after the US section
                        BeginSta = I
                    End If
                End If

                If SectionType(SecNo) = "Bridge" Or SectionType(SecNo) = "Culvert" Or SectionType(SecNo) = "Weir" Then
                    If SecNo < TotSec AndAlso Dist > (RiverSta(SecNo + 1) - BrWid(SecNo) * 0.5) And EndSta = 1.0F Then
                        'This checks to make sure the mouse pointer is before the DS section
                        EndSta = I
                        Exit For
                    End If
                Else
                    ' And binds tighter than Or, so this reads as the downstream-neighbour test,
                    ' or section 1 reaching ChRlc(1). For these sections EndSta is stepped back
                    ' one increment, while structures keep I.
                    If Dist >= (RiverSta(SecNo + 1) - BrWid(SecNo + 1) * 0.5) And EndSta = 1.0F And SecNo < TotSec Or SecNo = 1 And Dist >= ChRlc(1) And EndSta = 1.0F Then
                        'This checks to make sure the mouse pointer is before the DS section
                        EndSta = I - RInc
                        Exit For
                    End If
                End If

            Next I
            Exit Sub
        End If

        ' Once reaches exist, a press with the snap circle hidden ends reach adding, so every
        ' later reach must start on an existing one.
        If ImAddingReach Then 'Add a reach
            If SnapCir.Visibility = Visibility.Hidden And TotRch > 0 Then  'Mouse is too far from reach to snap = end
                ImAddingReach = False
                Canvas1.Cursor = Cursors.Arrow
                Exit Sub
            End If
            IsDragging = True 'Allows user to see end of reach before it is actually added to the schematic
            ' The new reach takes number TotRch+1, and its path is named with three digits, for
            ' example "Reach007". TotRch is only incremented after the path is on the canvas.
            RchNo = TotRch + 1
            MousePoint = Mouse.GetPosition(Canvas1)
            Dim PathU As New Path
            PathU.Stroke = ReachColor
            PathU.StrokeThickness = 4
            PathU.Name = "Reach" + Format(RchNo, "000")
            PathU.Cursor = Cursors.Cross
            PathU.ToolTip = PathU.Name
            Canvas1.Cursor = PathU.Cursor
            ' SnapToLine (0,0) is the "no snap" marker, and both coordinates must be non-zero to
            ' snap. The snapped point replaces the pointer position, SnapDnsRn is recorded for the
            ' new reach, and the marker is cleared.
            If SnapToLine.X <> 0 And SnapToLine.Y <> 0 Then 'snap to line and place point on reach centerline instead of mouse location
                MousePoint.X = SnapToLine.X
                MousePoint.Y = SnapToLine.Y
                DnsRn(RchNo) = SnapDnsRn
                SnapToLine.X = 0
                SnapToLine.Y = 0
                SnapCir.Visibility = Visibility.Hidden
            End If

            StartX = MousePoint.X
            StartY = MousePoint.Y
            sData = ""
            ' Start and end are the same point, giving a zero-length segment. Invariant culture
            ' keeps "." as the decimal mark, so locale commas cannot clash with the coordinate
            ' separator in Geometry.Parse.
            X1 = StartX
            Y1 = StartY
            X2 = MousePoint.X
            Y2 = MousePoint.Y
            sData = sData + " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            PathU.Data = Geometry.Parse(sData)
            Canvas1.Children.Add(PathU) 'Place reach start geometry on screen
            TotRch = TotRch + 1
            ' The reach's start is stored in world coordinates through XWorld/YWorld.
            XcrdRD(RchNo) = XWorld(StartX)
            YcrdRD(RchNo) = YWorld(StartY)
            'Add tangent line
            Dim PathT As New Path
            ' A dashed "Tangent" path is added from the same zero-length segment as the reach.
            PathT.Name = "Tangent"
            PathT.StrokeThickness = 1.0
            PathT.StrokeDashArray = LineDashArray
            PathT.Stroke = Brushes.Black
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            PathT.Data = Geometry.Parse(sData)
            Canvas1.Children.Add(PathT) 'Place tangent geometry on screen
        ElseIf TotRch > 0 Or BackMapOn = True Or SurfaceON = True And ImAddingSections = False Then 'Pan whole plan
            result = VisualTreeHelper.HitTest(Canvas1, MousePoint)
            If result.VisualHit.GetType() = GetType(Canvas) Then
                Canvas1.Cursor = Cursors.ScrollAll
                IsPanning = True
                StartX = MousePoint.X
                StartY = MousePoint.Y
                OrigxMax = xMax
                OrigxMin = xMin
                OrigyMax = yMax
                OrigyMin = yMin
                Dx = 0.0
                Dy = 0.0
            End If
        End If

        ' This branch is reached after the reach and pan branches without returning.
        ' SelectedFontColor must be a string ColorConverter can parse, which the colour names
        ' above are.
        If ImAddingTextBox Then 'Add text box to screen
            Dim textBrush As New SolidColorBrush(CType(ColorConverter.ConvertFromString(SelectedFontColor), Color))
            Dim textSize As Double = SelectedFontSize
            Tb = New TextBox()
            Tb.Text = ""
            Tb.Name = "NewTb"
            Tb.ToolTip = "Press [Esc] when done"
            Tb.Foreground = textBrush
            Tb.FontFamily = New FontFamily(SelectedFontName)
            Tb.FontSize = textSize
            'Position the textbox to the mouse pointer location
            StartX = MousePoint.X
            StartY = MousePoint.Y
            ' With AcceptsReturn off, Enter does not add a line; the tooltip tells the user to
            ' finish with Esc.
            Tb.AcceptsReturn = False 'Disable the enter key for this textbox
            Tb.AcceptsTab = True
            Tb.BorderThickness = New Thickness(2)
            Tb.SetValue(Canvas.LeftProperty, StartX)
            Tb.SetValue(Canvas.TopProperty, StartY)
            Canvas1.Children.Add(Tb)
            IsDragging = True 'Allow user to drag textbox
            Exit Sub
        End If

    End Sub


End Class
