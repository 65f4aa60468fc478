' Fills and refreshes the window's result and input grids, responds to chart, table and ribbon
' controls, and manages the custom text labels drawn on the basin canvas. Grid rows come from
' walking storm indices 1 to Idf and keeping only those with ActiveP set, so grid row y-1 holds
' the y-th active storm. UpdateFPOptGrid depends on the rows that SetupFPOptGrid creates. Label
' work runs through the shared flags ImAddingTextBox, ImAddingText and ImEditingText and the
' MyLabel array counted by LbIndex. AcceptLabel and DeleteLable commit their changes and then call
' RefreshBasinModel, which clears the canvas and redraws everything.
Imports C1.WPF.FlexGrid
Imports System.Windows.Shapes
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class MainWindow
    Inherits System.Windows.Window








    ''' <summary>
    ''' Zz indexes HydType, Qpk, Tpk and Vol for one element. Any exception is swallowed, which can
    ''' leave the grid partly updated.
    ''' </summary>
    Public Sub UpdateQuickResultsGrid(Zz As Integer)
        Try
            Dim Prefix As String = "Quick Results"
            ' A blank HydType keeps the plain "Quick Results" header; otherwise the type text is
            ' put in front of it, followed by " - ".
            If HydType(Zz) <> vbNullString Then Prefix = HydType(Zz) & " - " & Prefix
            GridQuickResults.ColumnHeaders(0, 0) = Prefix
            GridQuickResults.ColumnHeaders(0, 1) = Prefix
            GridQuickResults.ColumnHeaders(0, 2) = Prefix
            'change units for time
            tFormat = TimeFormat(CInt(StmDur(StormIndex)))
            ' The time unit comes from the duration of the storm at StormIndex. Chr(13) puts the
            ' unit on a second header line.
            GridQuickResults.ColumnHeaders(1, 1) = "Tpk" & Chr(13) & tFormat

            'reset all the row headers to the storm throughout the sors file
            y = 0
            With GridQuickResults
                For x = 1 To Idf
                    If ActiveP(x) Then
                        y = y + 1
                        .RowHeaders(y - 1, 0) = GetReturnPeriod(x)
                        ' A negative peak, or a blank HydType, is treated as "no result" and
                        ' clears the cell. FormatQ picks the number pattern from the value itself.
                        If Qpk(Zz, x) >= 0 And HydType(Zz) <> vbNullString Then .Item(y - 1, 0) = Format(Qpk(Zz, x), FormatQ(Qpk(Zz, x))) Else .Item(y - 1, 0) = Nothing

                        ' Tpk is held in minutes. In hours mode it is divided by 60, so 90 becomes
                        ' "1.50". A tFormat other than the two cases leaves the cell untouched.
                        If Tpk(Zz, x) >= 0 And HydType(Zz) <> vbNullString Then
                            'Time to Peak
                            Select Case tFormat
                                Case "(min)"
                                    .Item(y - 1, 1) = Format(Tpk(Zz, x), "0")
                                Case "(hrs)"
                                    .Item(y - 1, 1) = Format((Tpk(Zz, x) / 60), "0.00")
                            End Select
                        Else
                            .Item(y - 1, 1) = Nothing
                        End If

                        If Vol(Zz, x) >= 0 And HydType(Zz) <> vbNullString Then .Item(y - 1, 2) = Format(Vol(Zz, x), FormatVol(Vol(Zz, x))) Else .Item(y - 1, 2) = Nothing
                    End If
                Next
            End With
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds one row per active storm and adds up FPOptGridHt: the header height, plus 40 for
    ''' the second header row, plus 24 per row, plus 20. For a 30-high header and 3 active storms
    ''' that gives 30+40+72+20=162. The rows must exist before UpdateFPOptGrid writes into them.
    ''' </summary>
    Public Sub SetupFPOptGrid()
        'Sets up the freeze project optimizer grid
        FPOptGridHt = FPOptGrid.ColumnHeaders.Rows(0).Height
        'first lets clear all entries
        FPOptGrid.Rows.Clear()
        'but don't clear the column headers - this makes it crap
        For X = 1 To Idf
            ' Row count must equal the number of active storms so that the header and value loops
            ' below line up with these rows.
            If ActiveP(X) Then FPOptGrid.Rows.Add(New Row)
        Next

        'now add the freeze project options so that the input fixed tw can be stored there
        With FPOptGrid
            .ColumnHeaders.Rows(1).Height = "40"
            FPOptGridHt = FPOptGridHt + 40
            .ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).IsReadOnly = False
            .ColumnHeaders(1, 0) = "Tailwater Elevation" & Chr(13) & "(" & UnitFeet & ")"
            .TopLeftCells(1, 0) = "Return Period" & Chr(13) & "(yrs)"
            .TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Center
            y = 0
            For X = 1 To Idf
                If ActiveP(X) Then
                    y = y + 1
                    .RowHeaders(y - 1, 0) = GetReturnPeriod(X)
                    .Rows(y - 1).Height = "24"
                    FPOptGridHt = FPOptGridHt + 24
                End If
            Next
        End With
        FPOptGridHt = FPOptGridHt + 20
        FPOptGrid.AutoSizeColumns(0, GridQuickResults.Columns.Count - 1, 0)
        FPOptGrid.Columns(0).MinWidth = 20
        ' A star width lets column 0 take the grid's remaining width, and MinWidth 20 keeps it
        ' from collapsing.
        FPOptGrid.Columns(0).Width = New GridLength(1, GridUnitType.Star)
        FPOptGrid.Marquee.StrokeThickness = 1

        UpdateFPOptGrid()
    End Sub

    ''' <summary>
    ''' Uses the same active-storm walk as SetupFPOptGrid, so row y-1 gets the fixed tailwater of
    ''' the y-th active storm for the current element HNo.
    ''' </summary>
    Public Sub UpdateFPOptGrid()
        'goes through and updates the FP Opt Grid with values
        y = 0
        For X = 1 To Idf
            If ActiveP(X) Then
                y = y + 1
                FPOptGrid.Item(y - 1, 0) = Format(FPFixedTW(HNo, X), UnitFormat)
            End If
        Next
    End Sub

    ''' <summary>
    ''' When collapsed, InputBorder spans both grid rows and reclaims the space the expander gave
    ''' up. Expanding restores a span of 1 and a height of 214.
    ''' </summary>
    Private Sub Expander1_Collapsed(sender As Object, e As RoutedEventArgs) Handles Expander1.Collapsed
        Grid.SetRowSpan(InputBorder, 2)
        Expander1.Height = 25
    End Sub

    Private Sub Expander1_Expanded(sender As Object, e As RoutedEventArgs) Handles Expander1.Expanded
        Grid.SetRowSpan(InputBorder, 1)
        Expander1.Height = 214
    End Sub

    Private Sub C1ChartButRain_Click(sender As Object, e As RoutedEventArgs) Handles C1ChartButRain.Click
        PlotHyd()
    End Sub

    Private Sub ModRatTrialsChk_Click(sender As Object, e As RoutedEventArgs) Handles ModRatTrialsChk.Click
        PlotHyd()
    End Sub

    ''' <summary>
    ''' In pond mode the selected row picks an elevation from the routing table and redraws the
    ''' outlets at that level. DoNotRefresh stays set while plotting. Zz is one-based, so index Zz-1
    ''' is the selected row itself.
    ''' </summary>
    Private Sub ChartGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles ChartGrid.SelectionChanged
        If ChartButPond.IsChecked Then
            DoNotRefresh = True
            'I presume the list chart displays increasing elevation
            Dim Zz As Integer = ChartGrid.Selection.BottomRow + 1

            ' A connected pond uses IEvT and Rn for the upper view, and EvT and LowerRn for the
            ' lower view. An unconnected pond uses EvT with Rno.
            If PondConnect(HNo) And UpperPondView Then
                PlotElev = IEvT(Zz - 1, HNo, IdfIndex)
                If PlanViewPond Then PlotPondOutletsPlan(HNo, Rn(HNo), PlotElev) Else PlotPondOutletsProfile(HNo, Rn(HNo), PlotElev)
            ElseIf PondConnect(HNo) And Not UpperPondView Then
                PlotElev = EvT(Zz - 1, HNo, IdfIndex)
                If PlanViewPond Then PlotPondOutletsPlan(HNo, LowerRn(HNo), PlotElev) Else PlotPondOutletsProfile(HNo, LowerRn(HNo), PlotElev)
            Else
                PlotElev = EvT(Zz - 1, HNo, IdfIndex)
                If PlanViewPond Then PlotPondOutletsPlan(HNo, Rno, PlotElev) Else PlotPondOutletsProfile(HNo, Rno, PlotElev)
            End If
            DoNotRefresh = False
        Else
            ' Outside pond mode the selected row is stored for the modified rational plot, and the
            ' plot is redrawn unless DoNotPlot suppresses it.
            ModRatRow = ChartGrid.Selection.BottomRow + 1
            If DoNotPlot = False Then PlotHyd()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the two columns consistent and reads the edited cell from the current selection. A
    ''' positive column 0 forces column 1 to "TBD". Typing 1.5 in column 1 turns column 0 into
    ''' "n/a". Typing 0.8 while column 0 holds 10 resets column 1 to "TBD". With column 0 zero or
    ''' blank, column 1 becomes "1.00".
    ''' </summary>
    Private Sub RatModTable_CellEditEnded(sender As Object, e As CellEditEventArgs) Handles RatModTable.CellEditEnded
        Dim cc As Integer = RatModTable.Selection.Column
        Dim rr As Integer = RatModTable.Selection.TopRow

        Select Case cc
            Case 0
                If Val(RatModTable(rr, 0)) > 0 Then
                    RatModTable(rr, 1) = "TBD"
                Else
                    RatModTable(rr, 1) = "1.00"
                End If
            Case 1
                If Val(RatModTable(rr, 1)) > 1 Then
                    RatModTable(rr, 0) = "n/a"
                ElseIf Val(RatModTable(rr, 0)) > 0 Then
                    RatModTable(rr, 1) = "TBD"
                Else
                    RatModTable(rr, 1) = "1.00"
                End If
        End Select

    End Sub

    Private Sub Model_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Model.MouseUp
        'this is called when the object is clicked 
        'when clicking, this is needed to activate unhide the ribbon items
        GroupFont.Visibility = Visibility.Visible
        GridSettings.Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' Only switches into placement mode and shows a cross cursor. The label itself is stored later
    ''' by AcceptLabel. The MaxLabels check here stops LbIndex from growing past the MyLabel slots.
    ''' </summary>
    Private Sub CustLableBut_Click(sender As Object, e As RoutedEventArgs) Handles CustLableBut.Click
        If LbIndex < MaxLabels Then
            ImAddingTextBox = True
            Canvas1.Cursor = Cursors.Cross
            Canvas1.ToolTip = "Drag rectangle to insert text into"
        Else
            Msg = "Total number of custom labels cannot exceed " & MaxLabels.ToString
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
        End If
    End Sub

    ''' <summary>
    ''' Clear removes every child, including the selection rectangles, so they are added back each
    ''' time and then hidden. Draw order sets stacking: grid, then element icons and labels, then
    ''' connections, then the selector rectangles, and custom labels last so they sit on top. An
    ''' exception stops the redraw partway through.
    ''' </summary>
    Public Sub RefreshBasinModel(resizecanvas As Boolean)
        'this sub redraws all canvas objects
        Canvas1.Children.Clear() 'clear the canvas
        If ShowGridCheck.IsChecked Then DrawGrid()
        'redraw all canvas objects
        Try
            For X = 1 To MaxHyd
                If HydType(X) <> "" Then
                    AddNewIcon(X)
                    DrawPlanLabels(X)
                End If
            Next
            DrawConnections()
            Canvas1.Children.Add(SelRectDrag)
            SelRectDrag.Visibility = Visibility.Hidden
            Canvas1.Children.Add(SelRect1)
            Canvas1.Children.Add(SelRect2)
            Canvas1.Children.Add(SelRect3)
            Canvas1.Children.Add(SelRect4)
            Canvas1.Children.Add(SelRect5)
            Canvas1.Children.Add(SelRect6)
            TurnOffSelectorRect()
            If resizecanvas Then SizeCanvas()

            ' Create and add a TextBlock to the Canvas
            For X = 1 To LbIndex
                Dim canvasElement As New TextBlock
                With canvasElement
                    ' Names are zero-padded to two digits, so label 7 becomes "UserLab07".
                    .Name = "UserLab" & Format(X, "00")
                    .Text = MyLabel(X).Text
                    .FontFamily = MyLabel(X).FName
                    .FontSize = MyLabel(X).FSize
                    .Foreground = MyLabel(X).FColor
                    .ToolTip = "Double-click to edit"
                    Canvas.SetLeft(canvasElement, CDbl(MyLabel(X).X))
                    Canvas.SetTop(canvasElement, CDbl(MyLabel(X).Y))
                    Canvas1.Children.Add(canvasElement)
                    .Cursor = Cursors.Hand
                End With
            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ButOk_Click(sender As Object, e As RoutedEventArgs) Handles ButOk.Click
        AcceptLabel()
    End Sub

    ''' <summary>
    ''' Finds the TextBox named "NewTb" with non-empty text. In add mode it is appended at
    ''' LbIndex+1; in edit mode it overwrites slot SelectedLabelNo. Empty text stores nothing, yet
    ''' the flags below are still reset and the canvas is redrawn, which drops the temporary
    ''' TextBox.
    ''' </summary>
    Public Sub AcceptLabel()
        Canvas1.ToolTip = Nothing
        If ImAddingText = True Or ImEditingText = True Then
            Dim i As TextBox = New TextBox
            For Each i In Canvas1.Children.OfType(Of TextBox)()
                Dim str As String = i.GetValue(FrameworkElement.NameProperty)
                If str = "NewTb" And i.Text <> vbNullString Then
                    If ImAddingText Then
                        LbIndex = LbIndex + 1
                        MyLabel(LbIndex).X = i.GetValue(Window.LeftProperty)
                        MyLabel(LbIndex).Y = i.GetValue(Window.TopProperty)
                        MyLabel(LbIndex).Text = i.Text
                        MyLabel(LbIndex).FName = i.FontFamily
                        MyLabel(LbIndex).FSize = i.FontSize
                        MyLabel(LbIndex).FColor = i.Foreground
                    Else
                        MyLabel(SelectedLabelNo).X = i.GetValue(Window.LeftProperty)
                        MyLabel(SelectedLabelNo).Y = i.GetValue(Window.TopProperty)
                        MyLabel(SelectedLabelNo).Text = i.Text
                        MyLabel(SelectedLabelNo).FName = i.FontFamily
                        MyLabel(SelectedLabelNo).FSize = i.FontSize
                        MyLabel(SelectedLabelNo).FColor = i.Foreground
                    End If
                    ' Only the first matching TextBox is stored.
                    Exit For
                End If
            Next
        End If
        'reset add and move label variables
        ImAddingTextBox = False
        ImAddingText = False
        ImEditingText = False
        IsDragging = False
        DragSelector = False
        SelRectDrag.Visibility = Visibility.Hidden
        'redraw the basin model
        RefreshBasinModel(True)
        LabelNo = 0
        SelectedLabelNo = 0
        Canvas1.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Shifts every slot after SelectedLabelNo down by one, overwriting the deleted label. For
    ''' labels 1 to 4, deleting 2 copies 3 into 2 and 4 into 3, and LbIndex drops to 3.
    ''' SelectedLabelNo must already point at the label to remove.
    ''' </summary>
    Public Sub DeleteLable()
        'this sub moves all labels
        For X = SelectedLabelNo To MaxLabels - 1
            MyLabel(X).Text = MyLabel(X + 1).Text
            MyLabel(X).FName = MyLabel(X + 1).FName
            MyLabel(X).FSize = MyLabel(X + 1).FSize
            MyLabel(X).FColor = MyLabel(X + 1).FColor
            MyLabel(X).X = MyLabel(X + 1).X
            MyLabel(X).Y = MyLabel(X + 1).Y
        Next
        LbIndex = LbIndex - 1
        RefreshBasinModel(True)
    End Sub

    'custom label ribbon items
    Private Sub FontSizecmb_DropDownClosed(sender As Object, e As EventArgs) Handles FontSizecmb.DropDownClosed
        ' Val gives 0 for non-numeric text. While editing, a change is committed at once through
        ' AcceptLabel, which also ends edit mode.
        SelectedFontSize = Val(FontSizecmb.Text)
        EditTextBox.FontSize = SelectedFontSize
        If ImEditingText = True Then AcceptLabel()
    End Sub

    Private Sub FontNamecmb_DropDownClosed(sender As Object, e As EventArgs) Handles FontNamecmb.DropDownClosed
        SelectedFontName = FontNamecmb.Text
        EditTextBox.FontFamily = New System.Windows.Media.FontFamily(SelectedFontName)
        If ImEditingText = True Then AcceptLabel()
    End Sub

    Private Sub FontColorcmb_DropDownClosed(sender As Object, e As EventArgs) Handles FontColorcmb.DropDownClosed
        SelectedFontColor = FontColorcmb.Text
        ' ColorConverter accepts named colours or hex strings such as "#FF0000".
        EditTextBox.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(SelectedFontColor))
        If ImEditingText = True Then AcceptLabel()
    End Sub

    'grid ribbon items
    Private Sub GridSizecmb_DropDownClosed(sender As Object, e As EventArgs) Handles GridSizecmb.DropDownClosed
        ' The canvas is redrawn with a resize so the background grid uses the new spacing.
        gridsize = Val(GridSizecmb.Text)
        RefreshBasinModel(True)
    End Sub

    Private Sub ButLookUp_Click(sender As Object, e As RoutedEventArgs) Handles ButLookUp.Click
        ' UsefulTblIndex tells the modal dialog which table to open. ButLookUp and
        ' ButLookUpMalcomcn both use 0, and ButLookUpRat and ButLookUpMalcom both use 1.
        UsefulTblIndex = 0
        Dim UsefulTables As New UsefulTables
        UsefulTables.ShowDialog()
    End Sub

    Private Sub ButLookUpRat_Click(sender As Object, e As RoutedEventArgs) Handles ButLookUpRat.Click
        UsefulTblIndex = 1
        Dim UsefulTables As New UsefulTables
        UsefulTables.ShowDialog()
    End Sub

    Private Sub ButLookUpMalcom_Click(sender As Object, e As RoutedEventArgs) Handles ButLookUpMalcom.Click
        UsefulTblIndex = 1
        Dim UsefulTables As New UsefulTables
        UsefulTables.ShowDialog()
    End Sub

    Private Sub ButLookUpMalcomcn_Click(sender As Object, e As RoutedEventArgs) Handles ButLookUpMalcomcn.Click
        UsefulTblIndex = 0
        Dim UsefulTables As New UsefulTables
        UsefulTables.ShowDialog()
    End Sub

    Private Sub ButLookUpNv_Click(sender As Object, e As RoutedEventArgs) Handles ButLookUpNv.Click
        UsefulTblIndex = 2
        Dim UsefulTables As New UsefulTables
        UsefulTables.ShowDialog()
    End Sub
    Private Sub RadRouteOptNone_Click(sender As Object, e As RoutedEventArgs) Handles RadRouteOptNone.Click
        ' The routing option codes 0 to 3 are stored per element HNo. SetupPondRouteInput then
        ' rebuilds the input controls for the chosen option.
        RoutOpt(HNo) = 0
        SetupPondRouteInput()
    End Sub
    Private Sub RadRouteOptInter_Click(sender As Object, e As RoutedEventArgs) Handles RadRouteOptInter.Click
        RoutOpt(HNo) = 1
        SetupPondRouteInput()
    End Sub
    Private Sub RadRouteOptWet_Click(sender As Object, e As RoutedEventArgs) Handles RadRouteOptWet.Click
        RoutOpt(HNo) = 2
        SetupPondRouteInput()
    End Sub
    Private Sub RadRouteOptTw_Click(sender As Object, e As RoutedEventArgs) Handles RadRouteOptTw.Click
        RoutOpt(HNo) = 3
        SetupPondRouteInput()
    End Sub

    Private Sub ChartButPond_Click(sender As Object, e As RoutedEventArgs) Handles ChartButPond.Click
        PlotHyd()
    End Sub

End Class
