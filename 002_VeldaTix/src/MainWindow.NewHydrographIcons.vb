' Finishes canvas mouse-up gestures and rebuilds the hydrograph icons on the canvas. The mouse-up
' handler ends whichever interaction is under way: editing or placing a user text label, dragging
' or selecting a label, rubber-band selecting icons, or a plain click that opens input. Reset and
' add both rebuild the layout the same way: they zero coordinates when required, call
' ArrangeIcons, remove every icon image, add an image and label for each slot with a type, then
' redraw connections and resize the canvas. HydType, XCoord and YCoord are shared arrays indexed 1
' to MaxHyd that tie these steps together. AddNewIcon gets each picture from IconImage.
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports System.ComponentModel.DataAnnotations
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes

Partial Public Class MainWindow

    Inherits Window


    'parameters for input window stuff


    'parameters for annotation

    Private Sub Canvas1_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Canvas1.MouseUp
        ' When an already selected label is being edited, its TextBlock is removed and replaced by
        ' a TextBox at the label's stored position, carrying its text, font and colour. This block
        ' does not exit, so the branches below still run on the same mouse-up.
        If ImEditingText And SelectedLabelNo > 0 Then
            For Each lbl As TextBlock In Canvas1.Children.OfType(Of TextBlock)()
                Dim lblName As String = CStr(lbl.GetValue(FrameworkElement.NameProperty))
                If lblName.StartsWith("User") Then
                    ' The label number is the last two characters of the name, so "UserLab07"
                    ' gives 7; CInt throws if those two characters are not numeric.
                    X = CInt(Right(lblName, 2))
                    If X = SelectedLabelNo Then
                        Canvas1.Children.Remove(lbl)
                        Exit For
                    End If
                End If
            Next
            EditTextBox = New TextBox
            EditTextBox.Text = MyLabel(SelectedLabelNo).Text
            ' "NewTb" is the name the text-box placement branch below searches for to give the box
            ' focus.
            EditTextBox.Name = "NewTb"
            EditTextBox.ToolTip = "Press [Esc] or [Enter] when done"
            EditTextBox.Foreground = MyLabel(SelectedLabelNo).FColor
            EditTextBox.FontFamily = MyLabel(SelectedLabelNo).FName
            EditTextBox.FontSize = MyLabel(SelectedLabelNo).FSize
            StartX = MyLabel(SelectedLabelNo).X
            StartY = MyLabel(SelectedLabelNo).Y
            ' With AcceptsReturn off, Enter does not add a new line inside the box.
            EditTextBox.AcceptsReturn = False
            EditTextBox.AcceptsTab = True
            EditTextBox.BorderThickness = New Thickness(2)
            EditTextBox.SetValue(Canvas.LeftProperty, StartX)
            EditTextBox.SetValue(Canvas.TopProperty, StartY)
            Canvas1.Children.Add(EditTextBox)
            FontSizecmb.Text = SelectedFontSize.ToString
            FontNamecmb.Text = SelectedFontName
            FontColorcmb.Text = SelectedFontColor
        End If

        ' Only one of these branches runs, so finishing a text-box drop takes precedence over
        ' ending a label move, selecting a label or selecting icons.
        If ImAddingTextBox And IsDragging Then
            IsDragging = False
            ImAddingTextBox = False
            ' ImAddingText stays set after the drop, so a later click in the last branch commits
            ' the label through AcceptLabel.
            ImAddingText = True
            For Each box As TextBox In Canvas1.Children.OfType(Of TextBox)()
                Dim boxName As String = CStr(box.GetValue(FrameworkElement.NameProperty))
                If boxName = "NewTb" Then
                    box.Focus()
                    Exit For
                End If
            Next
            Canvas1.Cursor = Cursors.Arrow
        ElseIf ImMovingText Then
            ' Ends a label drag by storing the last pointer position xPos/yPos as the label's
            ' coordinates and clearing both the dragged and the selected label numbers.
            ImMovingText = False
            MyLabel(LabelNo).X = xPos
            MyLabel(LabelNo).Y = yPos
            LabelNo = 0
            SelectedLabelNo = 0
        ElseIf LabelNo > 0 And e.ClickCount = 1 Then
            For Each lbl As TextBlock In Canvas1.Children.OfType(Of TextBlock)()
                Dim lblName As String = CStr(lbl.GetValue(FrameworkElement.NameProperty))
                ' Val returns 0 for a non-numeric suffix, so such names fail the 1 to MaxLabels
                ' range check and are skipped.
                Dim lblNo As Integer = CInt(Val(Right(lblName, 2)))
                If lblNo > 0 And lblNo <= MaxLabels And lblName.StartsWith("UserLab") Then lbl.Foreground = MyLabel(lblNo).FColor
            Next
            SelectedLabelNo = LabelNo
            ImMovingText = False
            LabelNo = 0
            result.VisualHit.SetValue(Control.ForegroundProperty, Brushes.Red)
        Else
            ' With LbIndex above zero, a pending new or selected label is committed through
            ' AcceptLabel and the handler stops. Otherwise the label selection is cleared and all
            ' label colours are restored.
            If LbIndex > 0 Then
                If ImAddingText Or SelectedLabelNo > 0 Then
                    ImEditingText = True
                    AcceptLabel()
                    Exit Sub
                End If
                SelectedLabelNo = 0
                For Each lbl As TextBlock In Canvas1.Children.OfType(Of TextBlock)()
                    Dim lblName As String = CStr(lbl.GetValue(FrameworkElement.NameProperty))
                    Dim lblNo As Integer = CInt(Val(Right(lblName, 2)))
                    If lblNo > 0 And lblNo <= MaxLabels And lblName.StartsWith("UserLab") Then lbl.Foreground = MyLabel(lblNo).FColor
                Next
            End If
            ' A rubber-band selection completes only when the drag rectangle has a nonzero size.
            ' Each hydrograph whose centre lies inside X1..X2 and Y1..Y2 is then recorded in index
            ' order, up to MaxSelections.
            If DragSelector And SelRectDrag.Width > 0 And SelRectDrag.Height > 0 Then
                DragSelector = False
                SelRectDrag.Width = 0
                SelRectDrag.Height = 0
                SelRectDrag.Visibility = Visibility.Hidden
                Y = 0
                ' X and Y are shared fields reused here: X walks the hydrograph slots and Y counts
                ' how many have been picked so far.
                For X = 1 To MaxHyd
                    If XCoord(X) >= X1 And XCoord(X) <= X2 Then
                        If YCoord(X) >= Y1 And YCoord(X) <= Y2 Then
                            If Y < MaxSelections Then
                                Y = Y + 1
                                HydSelections(Y) = X
                                ' Selection slots 1 to 6 each have their own highlight rectangle,
                                ' placed over the picked icon.
                                Select Case Y
                                    Case 1
                                        ' The rectangle's left is the icon centre minus half the
                                        ' icon width minus RectOffsetX. For example, a centre of
                                        ' 200, IconWid 40 and offset 4 give a left of 176.
                                        SelRect1.SetValue(Canvas.LeftProperty, XCoord(X) - IconWid * 0.5 - RectOffsetX)
                                        SelRect1.SetValue(Canvas.TopProperty, YCoord(X) - IconHt * 0.5 - RectOffsetY)
                                        SelRect1.Visibility = Visibility.Visible
                                    Case 2
                                        SelRect2.SetValue(Canvas.LeftProperty, XCoord(X) - IconWid * 0.5 - RectOffsetX)
                                        SelRect2.SetValue(Canvas.TopProperty, YCoord(X) - IconHt * 0.5 - RectOffsetY)
                                        SelRect2.Visibility = Visibility.Visible
                                    Case 3
                                        SelRect3.SetValue(Canvas.LeftProperty, XCoord(X) - IconWid * 0.5 - RectOffsetX)
                                        SelRect3.SetValue(Canvas.TopProperty, YCoord(X) - IconHt * 0.5 - RectOffsetY)
                                        SelRect3.Visibility = Visibility.Visible
                                    Case 4
                                        SelRect4.SetValue(Canvas.LeftProperty, XCoord(X) - IconWid * 0.5 - RectOffsetX)
                                        SelRect4.SetValue(Canvas.TopProperty, YCoord(X) - IconHt * 0.5 - RectOffsetY)
                                        SelRect4.Visibility = Visibility.Visible
                                    Case 5
                                        SelRect5.SetValue(Canvas.LeftProperty, XCoord(X) - IconWid * 0.5 - RectOffsetX)
                                        SelRect5.SetValue(Canvas.TopProperty, YCoord(X) - IconHt * 0.5 - RectOffsetY)
                                        SelRect5.Visibility = Visibility.Visible
                                    Case 6
                                        SelRect6.SetValue(Canvas.LeftProperty, XCoord(X) - IconWid * 0.5 - RectOffsetX)
                                        SelRect6.SetValue(Canvas.TopProperty, YCoord(X) - IconHt * 0.5 - RectOffsetY)
                                        SelRect6.Visibility = Visibility.Visible
                                End Select
                            End If
                        End If
                    End If
                Next
            Else
                ' A click without a sized drag works as follows. With nothing selected, the next
                ' free hydrograph number is prepared and the New tab is opened. With a selection,
                ' a single click opens the input tab for it.
                DragSelector = False
                CanvasSelectorMU()
                IsDragging = False
                ImHit = False
                If HydSelections(1) = 0 Then
                    GetNextHydrograph()
                    TabNew.IsSelected = True
                    ChooseInputTab()
                ElseIf e.ClickCount = 1 Then
                    ChooseInputTab()
                End If
                SizeCanvas()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scans down from MaxHyd for the highest slot with a type and sets HNo one above it, so if
    ''' slots 1 to 5 are used, HNo becomes 6. If slot MaxHyd is used, HNo becomes MaxHyd and the
    ''' caption is not updated. If no slot has a type, HNo and the caption are left unchanged.
    ''' </summary>
    Public Sub GetNextHydrograph()
        For X = MaxHyd To 1 Step -1
            ' Comparing a String with Nothing treats Nothing as "", so an empty type counts as an
            ' unused slot.
            If HydType(X) <> Nothing Then
                HNo = X + 1
                If HNo > MaxHyd Then
                    HNo = MaxHyd
                    Exit For
                End If
                HydroNo.Text = "Hyd. No. = " + HNo.ToString + " - New"
                Exit For
            End If
        Next
    End Sub

    Private Sub ZoomReset_Click(sender As Object, e As RoutedEventArgs) Handles ZoomReset.Click
        ' The layout reset is refused while a background image is shown, and it asks for
        ' confirmation only when the layout has been modified.
        If BGImageOn Then
            Msg = "Cannot reset while background image is on."
            MessageBox.Show(Msg, "Reset to default layout", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        Dim MB As Object
        If ModelHasBeenModified Then
            Msg = "This will reset your Basin Model to the default layout." + vbCr
            Msg = Msg + vbCr + "Click Ok to continue."
            MB = MessageBox.Show(Msg, "Reset to Default Layout", MessageBoxButton.OKCancel, MessageBoxImage.Warning)
            If MB = MessageBoxResult.Cancel Then
                Exit Sub
            End If
        End If

        ModelHasBeenModified = False
        ' Array.Clear from index 0 with length MaxHyd + 1 zeroes indices 0 to MaxHyd, so
        ' ArrangeIcons starts from blank coordinates.
        Array.Clear(XCoord, 0, MaxHyd + 1)
        Array.Clear(YCoord, 0, MaxHyd + 1)

        ArrangeIcons()
        ' Every icon image is removed before images are re-added for slots that have a type, so
        ' each hydrograph ends up with a single image and label.
        For X = MaxHyd To 1 Step -1
            RemoveIconImage(X)
        Next

        For X = 1 To MaxHyd
            If HydType(X) = "" Then Continue For
            AddNewIcon(X)
        Next
        DrawConnections()
        TurnOffSelectorRect()
        SizeCanvas()


    End Sub

    Public Sub AddNewHydrograph()
        ' Unlike the reset, user-placed coordinates are kept when the layout has been modified;
        ' only an unmodified layout is cleared before arranging.
        If Not ModelHasBeenModified Then
            Array.Clear(XCoord, 0, MaxHyd + 1)
            Array.Clear(YCoord, 0, MaxHyd + 1)
        End If


        ArrangeIcons()
        Dim X As Integer
        For X = MaxHyd To 1 Step -1
            RemoveIconImage(X)
        Next

        For X = 1 To MaxHyd
            If HydType(X) = "" Then Continue For
            AddNewIcon(X)
        Next
        DrawConnections()
        TurnOffSelectorRect()
        SizeCanvas()
        ' Flags the project file as needing to be saved after the rebuild.
        INeedSaved.ProjectFile = True
    End Sub

    Public Sub AddNewIcon(XX As Integer)
        Dim newLeft As Double = 0.0
        Dim newTop As Double = 0.0

        If HydType(XX) = "" Then Exit Sub 'no hydrograph assigned to this position
        ' XCoord/YCoord hold the icon centre, so the top-left corner is the centre minus half the
        ' icon size. For example, a centre of (100, 60) with a 40×30 icon gives left 80 and top
        ' 45. If neither coordinate is positive, the icon goes at (0, 0) and both coordinates are
        ' reset to 0.
        If XCoord(XX) > 0 Or YCoord(XX) > 0 Then
            newTop = YCoord(XX) - 0.5 * IconHt
            newLeft = XCoord(XX) - 0.5 * IconWid
        Else 'if no coordinate assigned, then place at the top left of the canvas
            XCoord(XX) = 0
            YCoord(XX) = 0
        End If

        HydroImage = New Image
        ' The name is "H" plus the zero-padded index, such as "H007"; the label below is given the
        ' same name.
        HydroImage.Name = "H" + Format(XX, "000")
        HydroImage.Width = IconWid
        HydroImage.Height = IconHt
        HydroImage.Source = IconImage(XX)
        HydroImage.Cursor = Cursors.Hand
        HydroImage.ToolTip = "Hyd. No. " & XX.ToString
        HydroImage.SetValue(Canvas.LeftProperty, newLeft)
        HydroImage.SetValue(Canvas.TopProperty, newTop)
        Canvas1.Children.Add(HydroImage)

        IconLabel = New Label
        IconLabel.Name = HydroImage.Name
        ' The label shows the number alone when there is no name or the mode is "Number". "Number
        ' and Label" gives the number, a dash, then the optional prefix and the name. Any other
        ' mode shows the prefixed name only.
        If HydName(XX) Is Nothing Or labelContent = "Number" Then
            IconLabel.Content = XX.ToString
        ElseIf labelContent = "Number and Label" Then
            IconLabel.Content = HydName(XX)
            If HydNamePrefix(XX) > 0 Then IconLabel.Content = GetHydNamePrefix(HydNamePrefix(XX)) & " " & IconLabel.Content
            IconLabel.Content = XX.ToString & " - " & IconLabel.Content
        Else
            IconLabel.Content = HydName(XX)
            If HydNamePrefix(XX) > 0 Then IconLabel.Content = GetHydNamePrefix(HydNamePrefix(XX)) & " " & IconLabel.Content
        End If

        IconLabel.Foreground = Brushes.Black
        IconLabel.FontFamily = New FontFamily("Arial")
        IconLabel.FontSize = 12
        ' Measuring against unlimited space gives the label's natural size before it is added,
        ' which the placement below needs.
        IconLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim labsize As Size = IconLabel.DesiredSize

        ' A value of 1 puts the label left of the icon, centred on the icon's top edge. A value of
        ' 2 puts it left of the icon and -1 or -2 puts it right, all centred on the icon's middle.
        ' Any other value leaves the label without a canvas position.
        Select Case LabelAdjustX(XX)
            Case 1
                IconLabel.SetValue(Canvas.LeftProperty, newLeft - labsize.Width * 1.0F)
                IconLabel.SetValue(Canvas.TopProperty, newTop - labsize.Height * 0.5F)
            Case -1
                IconLabel.SetValue(Canvas.LeftProperty, newLeft + IconWid)
                IconLabel.SetValue(Canvas.TopProperty, newTop + IconHt * 0.5F - labsize.Height * 0.5F)
            Case 2
                IconLabel.SetValue(Canvas.LeftProperty, newLeft - labsize.Width * 1.0F)
                IconLabel.SetValue(Canvas.TopProperty, newTop + IconHt * 0.5F - labsize.Height * 0.5F)
            Case -2
                IconLabel.SetValue(Canvas.LeftProperty, newLeft + IconWid)
                IconLabel.SetValue(Canvas.TopProperty, newTop + IconHt * 0.5F - labsize.Height * 0.5F)
        End Select

        ' The label is added whatever ShowPlanLabels says; only its visibility follows that
        ' setting.
        If ShowPlanLabels Then
            IconLabel.Visibility = Visibility.Visible
        Else
            IconLabel.Visibility = Visibility.Hidden
        End If

        Canvas1.Children.Add(IconLabel)

    End Sub

    ''' <summary>
    ''' Maps a slot's type string to its icon bitmap: both rational kinds share RatImage, and an
    ''' unknown or empty type falls back to SCSImage.
    ''' </summary>
    Public Function IconImage(J As Integer) As BitmapImage
        Select Case HydType(J)
            Case "NRCS Runoff" : Return SCSImage
            Case "Rational" : Return RatImage
            Case "Mod Rational" : Return RatImage
            Case "Malcom" : Return MalcomImage
            Case "Manual" : Return ManualImage
            Case "Junction" : Return AddImage
            Case "Reach" : Return ReachImage
            Case "Pond Route" : Return PondImage
            Case "Diversion1" : Return Divert1Image
            Case "Diversion2" : Return Divert2Image
            Case Else : Return SCSImage
        End Select

    End Function


End Class
