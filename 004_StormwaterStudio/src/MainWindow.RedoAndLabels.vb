' Handles redo, adding custom text labels, the label font pickers, line selection highlighting on
' Canvas1, and stepping through lines with the next and previous buttons. Redo and line stepping
' both finish by rebuilding the views that depend on the model: the TIN grounds, profile, surface,
' plan, the results grids and the lines input grid. Selection state lives in LineNo and the shared
' SelSet array, where slots 1 to MaxSelections hold line numbers and 0 marks an empty slot.
' CanvasSelectorMU first changes SelSet according to the Shift and Ctrl keys, then recolours every
' matching canvas shape from it. Shapes are matched by name prefix ("Line", "ChTran", "Weir",
' "Crossing"), and the last three characters of the name are read as the line number.
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Microsoft.Windows.Controls.Ribbon
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports System.Data
Imports System.Deployment.Application

Partial Public Class MainWindow
    Inherits System.Windows.Window


    Private Sub ButRedo_Click(sender As Object, e As RoutedEventArgs) Handles ButRedo.Click
        ' Once a step has been redone it can be undone again, so Undo is enabled straight away and
        ' its tooltip describes the step at urIndex.
        Redo()
        ButUndo.IsEnabled = True
        ButUndo.ToolTip = undoToolTip(urIndex)
        ' When urIndex reaches urStored, no stored steps are left to redo; otherwise the tooltip
        ' previews step urIndex + 1.
        If urIndex = urStored Then
            ButRedo.IsEnabled = False
        Else
            ButRedo.IsEnabled = True
            ButRedo.ToolTip = redoToolTip(urIndex + 1)
        End If
        ' The model has changed, so any computed results are stale and the surfaces must be
        ' rebuilt before anything is drawn.
        ResultsAreCurrent = False
        If SurfaceON Then UpdateTINGround()
        If SurfaceONEx Then UpdateTINGroundEx()
        ' refresh the drawing area
        If ProfileTab.IsSelected Then
            IsEditingProfile = False
            YTicks = 0
            DrawProfile()
        ElseIf PlanTab.IsSelected Then
            RefreshPlan()
        ElseIf SurfaceTab.IsSelected Then
            IsEditingSurface = False
            DrawSurface()
        ElseIf ResultsTab.IsSelected Then
            UpdateResultsGrids()
        End If

        ' The input tabs and the lines grid are reset whichever tab is showing, because redo can
        ' change any line's data.
        SetInputTabs(0)
        UpdateLinesInputGrid()

    End Sub


    Private Sub ButAddLabel_Click(sender As Object, e As RoutedEventArgs) Handles ButAddLabel.Click
        ' add a text box to the canvas
        If Crossing.Exist And ImEditingCrossing Then SetInputTabs(0)
        ' LbIndex counts the labels already placed; the canvas only enters rectangle-drag mode
        ' while there is room for another.
        If LbIndex < MaxLabels Then
            ImAddingTextBox = True
            Canvas1.Cursor = Cursors.Cross
            Canvas1.ToolTip = "Drag rectangle to insert text into"
        Else
            Msg = "Total number of custom labels cannot exceed " & MaxLabels.ToString
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End If

    End Sub


    Private Sub FontSizecmb_DropDownClosed(sender As Object, e As EventArgs) Handles FontSizecmb.DropDownClosed
        ' Val reads the leading number from the combo text, so a size such as "12 pt" gives 12.
        SelectedFontSize = Val(FontSizecmb.Text)
        EditTextBox.FontSize = SelectedFontSize
    End Sub

    Private Sub FontNamecmb_DropDownClosed(sender As Object, e As EventArgs) Handles FontNamecmb.DropDownClosed
        SelectedFontName = FontNamecmb.Text
        EditTextBox.FontFamily = New System.Windows.Media.FontFamily(SelectedFontName)
    End Sub

    Private Sub FontColorcmb_DropDownClosed(sender As Object, e As EventArgs) Handles FontColorcmb.DropDownClosed
        SelectedFontColor = FontColorcmb.Text
        ' ColorConverter accepts the colour text as a name or a hex string and returns a boxed
        ' Color, which is why the CType is needed.
        EditTextBox.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString(SelectedFontColor), Color))
    End Sub

    ''' <summary>
    ''' Updates SelSet from the keyboard state and the clicked LineNo, then repaints lines, channel
    ''' transitions, weirs and the crossing to show the selection. When FromResultsGrid is True,
    ''' SelSet is left as the caller set it and only the repaint runs.
    ''' </summary>
    Private Sub CanvasSelectorMU(ByVal FromResultsGrid As Boolean)
        ' updates selections
        Dim myLine As System.Windows.Shapes.Line

        Dim myLine2 As System.Windows.Shapes.Line
        Dim myPolyLine As System.Windows.Shapes.Path
        Dim LineName As String
        Dim LineNum As Integer

        ' Shift-click clears the set and selects a chain running downstream from the clicked line.
        If My.Computer.Keyboard.ShiftKeyDown And DragSelector = False And FromResultsGrid = False Then
            For ColumnIndex = 1 To MaxSelections
                SelSet(ColumnIndex) = 0
            Next
            If SelSet(MaxSelections) > 0 Then
                Beep()
                Exit Sub
            End If
            For ColumnIndex = 1 To MaxSelections
                If SelSet(ColumnIndex) = LineNo Then Exit Sub
            Next
            If SelSet(1) = 0 Then
                ConnectingScanIndex = 1
                SelSet(ConnectingScanIndex) = LineNo
                ' Each pass finds the lower-numbered line that DnsLn names as downstream of the
                ' current one and appends it. The walk stops once that line's own DnsLn is 0.
                ' Example: LineNo 5 with DnsLn(5)=3, DnsLn(3)=1 and DnsLn(1)=0 gives SelSet 5,3,1.
                Do
                    CursorX = SelSet(ConnectingScanIndex)
                    For ColumnIndex = 1 To CursorX - 1
                        If DnsLn(CursorX) = ColumnIndex Then
                            ConnectingScanIndex += 1
                            SelSet(ConnectingScanIndex) = ColumnIndex
                            Exit For
                        End If
                    Next
                    If DnsLn(ColumnIndex) = 0 Then Exit Do
                Loop
            Else
                '   start selections from last array member being populated
                Dim SelStart As Integer = SelSet(1)
                For CursorX = MaxSelections To 1 Step -1
                    If SelSet(CursorX) > 0 Then
                        SelStart = SelSet(CursorX)
                        Exit For
                    End If
                Next
                ConnectingScanIndex = 0
                For ColumnIndex = CursorX + 1 To MaxSelections
                    ConnectingScanIndex += 1
                    SelSet(ColumnIndex) = SelStart + ConnectingScanIndex
                    If SelSet(ColumnIndex) = LineNo Then Exit For
                Next

            End If
        ElseIf My.Computer.Keyboard.CtrlKeyDown And FromResultsGrid = False Then
            If SelSet(MaxSelections) > 0 Then
                Beep()
                Exit Sub
            End If
            For CursorX = 1 To MaxSelections
                If SelSet(CursorX) = 0 Then
                    For ColumnIndex = 1 To MaxSelections
                        If SelSet(ColumnIndex) = LineNo Then
                            Beep()
                            Exit Sub
                        End If
                    Next
                    SelSet(CursorX) = LineNo
                    Exit For
                End If
            Next
        ElseIf Not DragSelector And FromResultsGrid = False Then
            ' A plain click replaces the whole selection with the clicked line; Array.Clear also
            ' zeroes slot 0.
            Array.Clear(SelSet, 0, MaxSelections + 1)
            SelSet(1) = LineNo
        End If
        IsEditingProfile = False
        IsEditingSurface = False
        LeaderLabEdited = False

        ' sorts selected lines numerically in ascending order (Bubble Sort) 
        If Not DragSelector And SelSet(2) > 0 Then
            Dim i, j, tmp As Integer
            For i = 1 To MaxSelections - 1
                For j = i + 1 To MaxSelections
                    If SelSet(i) > SelSet(j) And SelSet(j) > 0 Then
                        tmp = SelSet(i)
                        SelSet(i) = SelSet(j)
                        SelSet(j) = tmp
                    End If
                Next j
            Next i
        End If

        For Each myLine In Canvas1.Children.OfType(Of System.Windows.Shapes.Line)()
            LineName = myLine.GetValue(NameProperty) 'traps each line name in the canvas
            If Microsoft.VisualBasic.Left(LineName, 4) = "Line" Then
                ' The last three characters of the name are the line number, so line names must
                ' end in a three-digit suffix such as "Line012".
                LineNum = CInt(Microsoft.VisualBasic.Right(LineName, 3))
                myLine.Opacity = 1
                ' With the surface shown, every line except type 3 is greyed out. Otherwise type 1
                ' lines take a colour matched to the current LineBrush material, and all other
                ' non-type-3 lines use LineBrush itself.
                If ShowSurface Then
                    If LType(LineNum) = 3 Then
                        myLine.Stroke = Brushes.YellowGreen
                    Else
                        myLine.Stroke = Brushes.LightGray
                    End If
                Else
                    If LType(LineNum) = 3 Then
                        myLine.Stroke = Brushes.YellowGreen
                    ElseIf LType(LineNum) = 1 Then
                        If LineBrush Is MetalBrush Then
                            myLine.Stroke = Brushes.LightSteelBlue
                        ElseIf LineBrush Is ConcreteBrush Then
                            myLine.Stroke = Brushes.LightGray
                        Else
                            myLine.Stroke = Brushes.DimGray
                        End If
                    Else
                        myLine.Stroke = LineBrush
                    End If
                    ' Caution colours apply only when results are current and only outside surface
                    ' view, and type 3 lines are never flagged.
                    If ResultsAreCurrent And Microsoft.VisualBasic.Left(LineName, 4) = "Line" Then
                        LineNum = CInt(Microsoft.VisualBasic.Right(LineName, 3))
                        If LType(LineNum) <> 3 Then
                            ' Flags a line whose mean velocity is below VD: the average of the
                            ' upstream and downstream values is compared with VD.
                            If (VUp(LineNum) + VDn(LineNum)) * 0.5 < VD And NotifyVD.IsChecked Then
                                If LType(LineNum) = 1 Then
                                    myLine.Stroke = Brushes.Gold
                                Else
                                    myLine.Stroke = CautionLineBrush
                                End If

                            End If
                            If QCh(LineNum) > QCap(LineNum) And NotifyCap.IsChecked Then
                                If LType(LineNum) = 1 Then
                                    myLine.Stroke = Brushes.Gold
                                Else
                                    myLine.Stroke = CautionLineBrush
                                End If
                            End If
                            ' SLInv is a fraction and MinSlope/MaxSlope are percent, with a 0.01
                            ' tolerance. Example: SLInv 0.004 gives 0.4%, which is below MinSlope
                            ' 0.5 minus 0.01, so the line is flagged.
                            If (SLInv(LineNum) * 100 < MinSlope - 0.01 Or SLInv(LineNum) * 100 > MaxSlope + 0.01) And NotifySlope.IsChecked Then
                                If LType(LineNum) = 1 Then
                                    myLine.Stroke = Brushes.Gold
                                Else
                                    myLine.Stroke = CautionLineBrush
                                End If
                            End If


                        End If
                    End If
                End If
                ' Selection colouring runs last, so it overrides the base and caution colours for
                ' any line whose number is in SelSet.
                Dim Selnum As Integer = 0
                For ConnectingScanIndex = 1 To MaxSelections
                    Selnum = SelSet(ConnectingScanIndex)
                    If CType(Microsoft.VisualBasic.Right(LineName, 3), Integer) = Selnum And Microsoft.VisualBasic.Left(LineName, 4) = "Line" Then
                        If ShowSurface Then
                            If LType(Selnum) = 3 Then
                                myLine.Stroke = Brushes.DarkRed
                                myLine.Opacity = 1.0
                            Else
                                myLine.Stroke = Brushes.DarkRed
                                myLine.Opacity = 0.7
                            End If
                        Else
                            If LType(Selnum) = 3 Or LType(Selnum) = 1 Then
                                myLine.Stroke = Brushes.DarkRed
                                myLine.Opacity = 0.6
                            Else
                                myLine.Stroke = EditLineBrush
                                myLine.Opacity = 1.0
                            End If
                            myLine.Cursor = System.Windows.Input.Cursors.Hand
                        End If
                    End If
                Next
            End If
        Next

        ' All channel transitions are reset to YellowGreen first, so the second pass only has to
        ' mark the selected ones dark red.
        For Each myPolyLine In Canvas1.Children.OfType(Of System.Windows.Shapes.Path)()
            LineName = myPolyLine.GetValue(NameProperty) 'traps each path name in the canvas
            If LineName.StartsWith("ChTran") Then
                myPolyLine.Stroke = Brushes.YellowGreen
                myPolyLine.Fill = myPolyLine.Stroke
            End If
        Next

        ' highlight selected transition lines
        For Each myPolyLine In Canvas1.Children.OfType(Of System.Windows.Shapes.Path)()
            LineName = myPolyLine.GetValue(NameProperty) 'traps each path name in the canvas
            If LineName.StartsWith("ChTran") Then
                Dim SelChTran As Integer = CType(Microsoft.VisualBasic.Right(LineName, 3), Integer)
                Dim selnum As Integer = 0
                For ConnectingScanIndex = 1 To MaxSelections
                    selnum = SelSet(ConnectingScanIndex)
                    If SelChTran = selnum Then
                        myPolyLine.Stroke = Brushes.DarkRed
                        myPolyLine.Fill = Brushes.DarkRed
                    End If
                Next
            End If
        Next

        'reverts weir lines to grey, then highlights the selected ones
        Dim SelWeir As New Path
        Dim WeirNum As Integer = 0
        Dim Lname As String = ""
        ' Same reset-then-highlight pattern for weirs, matched by the three-digit suffix of their
        ' names.
        For Each SelWeir In Canvas1.Children.OfType(Of System.Windows.Shapes.Path)()
            Lname = SelWeir.GetValue(NameProperty)
            If Lname.StartsWith("Weir") Then
                SelWeir.Stroke = Brushes.DarkGray
            End If
        Next
        For Each SelWeir In Canvas1.Children.OfType(Of System.Windows.Shapes.Path)()
            Lname = SelWeir.GetValue(NameProperty)
            If Lname.StartsWith("Weir") Then
                WeirNum = CType(Microsoft.VisualBasic.Right(Lname, 3), Integer)
                Dim selnum As Integer = 0
                For ConnectingScanIndex = 1 To MaxSelections
                    selnum = SelSet(ConnectingScanIndex)
                    If WeirNum = selnum Then SelWeir.Stroke = Brushes.DarkRed
                Next

            End If
        Next

        'restores the crossing line colour
        If Crossing.Exist Then
            ' Only the first line named "Crossing" is recoloured; any click on a line also ends
            ' crossing editing.
            For Each myLine2 In Canvas1.Children.OfType(Of System.Windows.Shapes.Line)()
                If myLine2.GetValue(NameProperty) = "Crossing" Then
                    myLine2.Stroke = CrossingColor
                    ImEditingCrossing = False
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub ButLinesNext_Click(sender As Object, e As RoutedEventArgs) Handles ButLinesNext.Click
        ' Advances only while below Max; at the end the button does nothing at all, with no
        ' refresh.
        If LineNo < Max Then
            LineNo += 1
            ' Only slot 1 of SelSet is overwritten, so any other selected slots stay as they were.
            SelSet(1) = LineNo
            UpdateLinesInputGrid()
            If ResultsTab.IsSelected Then
                If Not ReverseRep Then
                    ResultsGrid.Select(LineNo + 1, -1)
                Else
                    ResultsGrid.Select(LastLineNo - LineNo + 2, -1)
                End If
            Else
                ' If the results tab is not showing, the grids are rebuilt instead of having a row
                ' selected.
                UpdateResultsGrids()
            End If
            HighlightDrainageArea(LineNo)
            IsEditingProfile = False
            LeaderLabEdited = False
            YTicks = 0
            ' Both the profile and the surface are redrawn whichever tab is visible, with their
            ' edit modes cleared first.
            DrawProfile()
            IsEditingSurface = False
            DrawSurface()
            StatusBarNoLines.Text = "Line No. = " & Format(LineNo, "##0")
        End If
    End Sub

    Private Sub ButLinesPrev_Click(sender As Object, e As RoutedEventArgs) Handles ButLinesPrev.Click
        ' Steps back one line. When no line is current (LineNo 0), it jumps to the last line, as
        ' long as LastLineNo is between 1 and Max.
        If LineNo > 1 Then
            LineNo -= 1
            SelSet(1) = LineNo
        ElseIf LineNo = 0 And LastLineNo > 0 And LastLineNo <= Max Then
            LineNo = LastLineNo
            SelSet(1) = LineNo
        End If
        UpdateLinesInputGrid()
        If ResultsTab.IsSelected Then
            If Not ReverseRep Then
                ResultsGrid.Select(LineNo + 1, -1)
            Else
                ResultsGrid.Select(LastLineNo - LineNo + 2, -1)
            End If
        Else
            UpdateResultsGrids()
        End If
        HighlightDrainageArea(LineNo)
        IsEditingProfile = False
        LeaderLabEdited = False
        YTicks = 0
        DrawProfile()
        IsEditingSurface = False
        DrawSurface()
        StatusBarNoLines.Text = "Line No. = " & Format(LineNo, "##0")
    End Sub


End Class
