' Edits the station/elevation points of the current section SecNo in a two-column grid, loaded
' from the shared array StaEl. OK writes the grid back to StaEl with stations made relative to the
' first row, then derives ChInvEl, ChDepth and CLSta; Cancel closes without writing StaEl.
' Clearing, inserting, deleting, pasting or editing cells sets IveBeenEdited, which enables ButTIN
' to refill the grid after GetGroundProfPts(SecNo, False). Remove Duplicate Points also writes the
' grid into StaEl before compacting it and rebuilding the grid.
Imports System.Windows
Imports C1.WPF.FlexGrid

Public Class DefineChannel
    Dim SelRow As Integer
	''' <summary>
	''' Always copied into ButTIN.IsEnabled right after being set, so the button is enabled exactly
	''' while this is True.
	''' </summary>
	Dim IveBeenEdited As Boolean = False
	'
	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		Dim intScrnHeight, intScrnWidth As Double
		intScrnHeight = SystemParameters.WorkArea.Height
		intScrnWidth = SystemParameters.WorkArea.Width

		Me.WindowState = WindowState.Normal
		' Centres horizontally and puts the window 30% down the work area, e.g. height 1000 and
		' window 400 gives Top = 180.
		Me.Left = (intScrnWidth - Me.Width) * 0.5 '
		Me.Top = (intScrnHeight - Me.Height) * 0.3  '
		' A window larger than the work area gives a negative offset, so placement falls back to
		' centring on screen.
		If Me.Top < 0 Or Me.Left < 0 Then
			Me.WindowStartupLocation = WindowStartupLocation.CenterScreen
		End If
	End Sub
	Private Sub CancelBut_Click(sender As Object, e As RoutedEventArgs) Handles CancelBut.Click
		Me.Close()
	End Sub
	Private Sub DefineChannel_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		Dim strS, strE, ch As String
		' Everything is cleared first so that loading again does not stack extra columns or rows
		' on earlier ones.
		StaElGrid.ItemsSource = Nothing
		StaElGrid.RowHeaders.Rows.Clear()
		StaElGrid.ColumnHeaders.Columns.Clear()
		StaElGrid.Rows.Clear()
		StaElGrid.Columns.Clear()
        '
        '
        ' Build layout header section
        For X = 1 To 2
            Dim col As New C1.WPF.FlexGrid.Column()
            StaElGrid.Columns.Add(col)
        Next X
		' Adds the second header row that SetupStaElGrid fills with units through
		' ColumnHeaders.Rows(1).
		StaElGrid.ColumnHeaders.Rows.Add(New Row())
		SetupStaElGrid()

		IveBeenEdited = False
		ButTIN.IsEnabled = IveBeenEdited
		If SurfaceON Then
			ButTIN.Visibility = Visibility.Visible
			Call GetGroundProfPts(SecNo, True)
			' GrndEl is 0-based and StaEl 1-based, so ground point X is compared with grid row
			' X+1; ground points with elevation 0 or below are skipped.
			For X = 0 To UBound(GrndSta)
				If GrndEl(X) > 0 Then
					' Any elevation differing by more than 0.5 * SIFt enables ButTIN so the ground
					' points can be reloaded.
					If Math.Abs(StaEl(X + 1, 1, SecNo) - GrndEl(X)) > 0.5 * SIFt Then
						IveBeenEdited = True
						ButTIN.IsEnabled = IveBeenEdited
						Exit For
					End If
				End If
			Next X
		Else
			ButTIN.Visibility = Visibility.Collapsed
		End If

		Me.Title = "Define Channel | Section " + SecNo.ToString + " | River Station " + Format(RiverSta(SecNo), "0")
	End Sub
	Sub SetupStaElGrid()
		Const fntName As String = "Arial"
		Const hdrHt As String = "22"
		Const secHdrHt As String = "17"
		'
		Dim grdEl As Double
		'

		StaElGrid.Rows.Clear()
        '
        '   Row Headers
        '
        StaElGrid.RowHeaders.Columns(0).Width = New System.Windows.GridLength(30)
        StaElGrid.RowHeaders.Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        '
        For X As Integer = 1 To MaxSecPts
			' One grid row per StaEl index, with 1-based labels matching that index.
			StaElGrid.Rows.Add(New Row())
			StaElGrid.RowHeaders(X - 1, 0) = Format(X, "0")
		Next X
		StaElGrid.Marquee.StrokeThickness = 1
		StaElGrid.IsReadOnly = False
		With StaElGrid
            '
            '   Column Headers
            .ColumnHeaders.Rows(0).Height = hdrHt
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "Station"
            .ColumnHeaders(0, 1) = "Elevation"
            .ColumnHeaders.Rows(1).Height = hdrHt
            .ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(1, 0) = "(" + UnitFeet + ")"
            .ColumnHeaders(1, 1) = "(" + UnitFeet + ")"
            '
            '   Centre data in cells
            For X = 0 To StaElGrid.Columns.Count - 1
                .Columns(X).Width = New System.Windows.GridLength(163)
                .Columns(X).HorizontalAlignment = HorizontalAlignment.Center
            Next X
			'
		End With
		' The last column takes the remaining width but never shrinks below 50.
		StaElGrid.Columns(StaElGrid.Columns.Count - 1).MinWidth = 50
		StaElGrid.Columns(StaElGrid.Columns.Count - 1).Width = New System.Windows.GridLength(1, GridUnitType.Star)
		Call UpdateStaElGrid()
		StaElGrid.Select(0, 0, False)
		StaElGrid.SelectionMode = C1.WPF.FlexGrid.SelectionMode.Cell
	End Sub
	Sub UpdateStaElGrid()
		For X = 1 To MaxSecPts
			' Only rows with a positive station or a nonzero elevation are written, so other rows
			' keep their current cell text.
			If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) <> 0 Then
				StaElGrid(X - 1, 0) = Format(StaEl(X, 0, SecNo), UnitFormat)
				StaElGrid(X - 1, 1) = Format(StaEl(X, 1, SecNo), UnitFormat)
			End If
		Next X
		' The first cell is formatted even when empty, because ParseCell returns 0 for blank text.
		StaElGrid(0, 0) = Format(ParseCell(StaElGrid(0, 0)), UnitFormat)
	End Sub
	Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click
		Dim ZL As Single
		' Stations are stored relative to the first row, e.g. grid stations 100, 110, 125 become
		' 0, 10, 25.
		Dim RefSta As Single = ParseCell(StaElGrid(0, 0))
        For X = 1 To MaxSecPts
            StaEl(X, 0, SecNo) = ParseCell(StaElGrid(X - 1, 0)) - RefSta
            StaEl(X, 1, SecNo) = ParseCell(StaElGrid(X - 1, 1))
        Next X
        CLSta(SecNo) = 0
		' 1000000 is a sentinel; only rows with a positive station or positive elevation can lower
		' it.
		ZL = 1000000
		For X = 1 To MaxSecPts
			If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) > 0 Then
				If StaEl(X, 1, SecNo) < ZL Then ZL = StaEl(X, 1, SecNo)
			End If
		Next X
		' With no qualifying rows the sentinel stays and the invert becomes 0.
		If ZL < 1000000 Then ChInvEl(SecNo) = ZL
		If ZL = 1000000 Then ChInvEl(SecNo) = 0
		CLSta(SecNo) = FindMaxSta(SecNo) * 0.5
		' Depth is the first point's elevation above the invert, e.g. elevations 5, 2, 4 give
		' invert 2 and depth 3; a negative result is clamped to 0.
		ChDepth(SecNo) = StaEl(1, 1, SecNo) - ChInvEl(SecNo)
		If ChDepth(SecNo) < 0 Then ChDepth(SecNo) = 0
		Me.Close()
	End Sub

	''' <summary>
	''' Tries the current culture first, then Val, which reads leading digits with "." as the
	''' decimal point, so "12abc" gives 12 and blank text gives 0.
	''' </summary>
	Friend Shared Function ParseCell(Text As Object) As Double
		Dim Result As Double
		If Double.TryParse(Convert.ToString(Text), Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, Result) Then Return Result
		Return Val(Text)
	End Function

	Private Sub StaElGrid_Click(sender As Object, e As Input.MouseButtonEventArgs) Handles StaElGrid.Click
		' SelRow is kept for the insert and delete handlers, and the context menu headers are
		' relabelled to name the clicked row.
		SelRow = StaElGrid.Selection.TopRow
		If SelRow < 0 Then Exit Sub
		'
		If SelRow + 1 < StaElGrid.Rows.Count Then
			MenuInsertRow.Header = "Insert new row above Row " + Format(SelRow + 1, "0")
		Else
			MenuInsertRow.Header = "Cannot Insert"
		End If
		MenuDeleteRow.Header = "Delete Row " + Format(SelRow + 1, "0")
	End Sub

	Private Sub StaElGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles StaElGrid.SelectionChanged
		Dim Col, Row As Integer
		'
		Row = StaElGrid.Selection.TopRow
		Col = StaElGrid.Selection.Column
	End Sub

	''' <summary>
	''' Only the grid and CLSta are cleared here; StaEl is left unchanged until OK.
	''' </summary>
	Private Sub ClearBut_Click(sender As Object, e As RoutedEventArgs) Handles ClearBut.Click
		For X = 0 To StaElGrid.Rows.Count - 1
			StaElGrid(X, 0) = ""
			StaElGrid(X, 1) = ""
		Next X
		CLSta(SecNo) = 0
		StaElGrid(0, 0) = Format(Val(StaElGrid(0, 0)), UnitFormat)
        '
        StaElGrid.Select(0, 0, False)
        '
        IveBeenEdited = True
		ButTIN.IsEnabled = IveBeenEdited
	End Sub

	Private Sub MenuInsertRow_Click(sender As Object, e As RoutedEventArgs) Handles MenuInsertRow.Click
		Dim id1, id2 As String
		'
		Z = SelRow
		If Z + 1 >= StaElGrid.Rows.Count Then Exit Sub
		' Shifts down from the bottom so each row is copied before it is overwritten; the last
		' row's values are lost.
		For X = StaElGrid.Rows.Count - 1 To Z + 1 Step -1
			id1 = StaElGrid(X - 1, 0)
			id2 = StaElGrid(X - 1, 1)
			StaElGrid(X, 0) = id1
			StaElGrid(X, 1) = id2
		Next X
		StaElGrid(Z, 0) = ""
		StaElGrid(Z, 1) = ""
        '
        StaElGrid.Select(Z, 0, False)
        '
        IveBeenEdited = True
		ButTIN.IsEnabled = IveBeenEdited
	End Sub

	Private Sub MenuDeleteRow_Click(sender As Object, e As RoutedEventArgs) Handles MenuDeleteRow.Click
		Dim id1, id2 As String
		'
		Z = SelRow + 1
		For X = Z To StaElGrid.Rows.Count - 1
			id1 = StaElGrid(X, 0)
			id2 = StaElGrid(X, 1)
			StaElGrid(X - 1, 0) = id1
			StaElGrid(X - 1, 1) = id2
		Next X
		Z = StaElGrid.Rows.Count - 1
		StaElGrid(Z, 0) = ""
		StaElGrid(Z, 1) = ""
        '
        StaElGrid.Select(Math.Max(SelRow - 1, 0), 0, False)
        '
        IveBeenEdited = True
		ButTIN.IsEnabled = IveBeenEdited
	End Sub

	Private Sub MenuCopyUDefGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyUDefGrid.Click
        '   Copy selected cells
		StaElGrid.Select(0, 0, StaElGrid.Rows.Count - 1, StaElGrid.Columns.Count - 1, False)
		StaElGrid.Copy()
    End Sub

	Private Sub MenuPasteUDefGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuPasteUDefGrid.Click
        '
        '   Paste rectangulare region of cells
        StaElGrid.Paste()
		' The pasted first cell is reformatted, as on load.
		StaElGrid(0, 0) = Format(ParseCell(StaElGrid(0, 0)), UnitFormat)
		IveBeenEdited = True
		ButTIN.IsEnabled = IveBeenEdited
	End Sub

	Private Sub ButTIN_Click(sender As Object, e As RoutedEventArgs) Handles ButTIN.Click
		If IveBeenEdited Then
			Call GetGroundProfPts(SecNo, False)
			' Cells are blanked first because UpdateStaElGrid writes only rows holding data, so
			' rows past the new data would otherwise keep old text.
			For X = 0 To StaElGrid.Rows.Count - 1
				StaElGrid(X, 0) = ""
				StaElGrid(X, 1) = ""
			Next X
			Call UpdateStaElGrid()
			IveBeenEdited = False
			ButTIN.IsEnabled = IveBeenEdited
		End If
	End Sub

	Private Sub StaElGrid_CellEditEnded(sender As Object, e As CellEditEventArgs) Handles StaElGrid.CellEditEnded
        '
        '   Finished editing cell contents
        IveBeenEdited = True
		ButTIN.IsEnabled = IveBeenEdited
	End Sub

	Private Sub MenuRemoveDupPts_Click(sender As Object, e As RoutedEventArgs) Handles MenuRemoveDupPts.Click
        '   Remove Duplicate Points
        '   A duplicate point is a point whose X and Y values are within 0.01 of the X and Y values on the preceding point
        '
        Dim DupCount As Integer = 0
		' The grid is read first, as on OK, so edits not yet saved are kept.
		Dim RefSta As Single = ParseCell(StaElGrid(0, 0))
		' StaEl is overwritten here even if the window is later cancelled.
		For X = 1 To MaxSecPts
			StaEl(X, 0, SecNo) = ParseCell(StaElGrid(X - 1, 0)) - RefSta
			StaEl(X, 1, SecNo) = ParseCell(StaElGrid(X - 1, 1))
		Next X
	    Do
			' Y stays 0 through a pass with no removal; a removal runs the For Y loop, which
			' leaves Y nonzero, so scanning restarts from the top until a clean pass.
			Y = 0
			For X = 1 To MaxSecPts - 1
				If (StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) > 0) And (StaEl(X + 1, 0, SecNo) > 0 Or StaEl(X + 1, 1, SecNo) > 0) Then
					' Both coordinates must be within 0.01 * SIFt of the previous point, e.g. with
					' SIFt 1, (10, 5) followed by (10.005, 5.004) is removed; three identical
					' points count as 2 removals.
					If Math.Abs(StaEl(X + 1, 0, SecNo) - StaEl(X, 0, SecNo)) <= 0.01 * SIFt And Math.Abs(StaEl(X + 1, 1, SecNo) - StaEl(X, 1, SecNo)) <= 0.01 * SIFt Then
						DupCount = DupCount + 1
                        For Y = X To MaxSecPts - 1
                            StaEl(Y, 0, SecNo) = StaEl(Y + 1, 0, SecNo)
                            StaEl(Y, 1, SecNo) = StaEl(Y + 1, 1, SecNo)
                        Next Y
                        ' The last slot is zeroed after the shift so it reads as empty.
                        StaEl(MaxSecPts, 0, SecNo) = 0
                        StaEl(MaxSecPts, 1, SecNo) = 0
                        Exit For
					End If
				End If
			Next X
        Loop Until Y = 0 'No deleted points
        ' Rebuilds every row so the grid shows the compacted points.
        Call SetupStaElGrid()
		Select Case DupCount
			Case 0
				Msg = "No duplicate points were found"
			Case 1
				Msg = "1 duplicate point was removed"
			Case Else
				Msg = DupCount.ToString + " duplicate points were removed"
		End Select
		MessageBox.Show(Msg, "Remove Duplicate Points", MessageBoxButton.OK, MessageBoxImage.Information)
	End Sub
End Class
