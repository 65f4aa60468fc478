Imports System.Windows
Imports System.Windows.Media
Imports C1.WPF.FlexGrid

Public Class EquivalentLW
    ' True while the length and width shown are results for this pond: those stored with it, or
    ' those of the last OK.
    Private EqComputed As Boolean = GwEqL(GwNo) > 0
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        WindowState = WindowState.Normal
        WindowStartupLocation = WindowStartupLocation.CenterScreen
        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Private Sub EquivalentLW_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Empties the grid first so it always ends up with exactly 1 column and 6 rows.
        EquivLWGrid.ItemsSource = Nothing
        EquivLWGrid.RowHeaders.Rows.Clear()
        EquivLWGrid.ColumnHeaders.Columns.Clear()
        EquivLWGrid.Rows.Clear()
        EquivLWGrid.Columns.Clear()
        ' Sets to 1 column & 6 rows for the equivalent length and width table
        EquivLWGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        For SharedIndex = 1 To 6
            EquivLWGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next
        ' Set up row headings, set column and row heights, and set colors
        SetupInputGrid()
    End Sub
    Public Sub SetupInputGrid()
        With EquivLWGrid.RowHeaders
            .Columns(0).Width = New GridLength(172, GridUnitType.Pixel)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With
        EquivLWGrid.Columns(0).Width = New GridLength(85, GridUnitType.Pixel)
        EquivLWGrid.Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        EquivLWGrid.TopLeftCells(0, 0) = "Pond Number "
        EquivLWGrid.TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Right
        EquivLWGrid.TopLeftCells.Columns(0).HeaderFontFamily = New FontFamily("Arial Bold")
        EquivLWGrid.Marquee.StrokeThickness = 1

        With EquivLWGrid
            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .RowHeaders(0, 0) = "Pond Bottom Area (" + UnitArea + ")" : .RowHeaders(1, 0) = "Pond Depth (" + UnitFeet + ")"
            .RowHeaders(2, 0) = "Pond Perimeter (" + UnitFeet + ")" : .RowHeaders(3, 0) = ""
            .RowHeaders(4, 0) = "Equivalent Length (" + UnitFeet + ")" : .RowHeaders(5, 0) = "Equivalent Width (" + UnitFeet + ")"
        End With
        With EquivLWGrid.ColumnHeaders
            .Rows(0).Height = 25
            .Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Rows(0).FontFamily = New FontFamily("Arial Bold")
            .Item(0, 0) = Format(GwNo, "#0")
        End With
        ' Row 3 is a blank separator and rows 4 and 5 are filled by OK, so none of them take
        ' typing.
        EquivLWGrid.Rows(3).IsReadOnly = True : EquivLWGrid.Rows(3).Background = New SolidColorBrush(Colors.LightYellow)
        EquivLWGrid.Rows(4).IsReadOnly = True : EquivLWGrid.Rows(4).FontWeight = FontWeights.Bold
        EquivLWGrid.Rows(5).IsReadOnly = True : EquivLWGrid.Rows(5).FontWeight = FontWeights.Bold
        EquivLWGrid.GridLinesVisibility = GridLinesVisibility.All
        ' Set Equivalent Length and width - display values stored in MainMod
        EquivLWGrid(0, 0) = Format(GwEqArea(GwNo), "0.###")
        EquivLWGrid(1, 0) = Format(GwEqDepth(GwNo), UnitFormat)
        EquivLWGrid(2, 0) = Format(GwEqPerim(GwNo), "0.##")
        EquivLWGrid(3, 0) = ""
        EquivLWGrid(4, 0) = Format(GwEqL(GwNo), UnitFormat)
        EquivLWGrid(5, 0) = Format(GwEqW(GwNo), UnitFormat)
        ' Set minimum width for last visible column
        EquivLWGrid.Columns(EquivLWGrid.Columns.Count - 1).MinWidth = 1
        ' The star width lets the single value column fill the rest of the window.
        EquivLWGrid.Columns(EquivLWGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
        ' Puts the cursor on the bottom area cell, the first input.
        EquivLWGrid.Select(0, 0, False)
    End Sub

    Private Sub ClearBut_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ClearBut.Click
        Dim ToClose As MessageBoxResult
        ' Clear input and allow user to re-input values
        Msg = "Clear this table?"
        ToClose = MessageBox.Show(Msg, "Clear Table", MessageBoxButton.OKCancel, MessageBoxImage.Question)
        If ToClose = MessageBoxResult.Cancel Then
            Exit Sub
        Else
            EquivLWGrid(0, 0) = "" : EquivLWGrid(1, 0) = "" : EquivLWGrid(2, 0) = "" : EquivLWGrid(3, 0) = ""
            GwEqArea(GwNo) = 0 : GwEqDepth(GwNo) = 0 : GwEqPerim(GwNo) = 0 : GwEqL(GwNo) = 0 : GwEqW(GwNo) = 0
            EqComputed = False
            ' Sets up input grid
            SetupInputGrid()
        End If
    End Sub

    Private Sub CloseBut_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CloseBut.Click
        ' Copy equivalent length and width to pond
        If GwEqCheck.IsChecked AndAlso EqComputed Then
            ' Copies the results shown (stored with the pond or computed by OK), and also replaces
            ' the pond depth.
            GwBtmLen(GwNo) = GwEqL(GwNo) : GwBtmWid(GwNo) = GwEqW(GwNo) : GwPondDepth(GwNo) = GwEqDepth(GwNo)
        End If
        Me.Close()
    End Sub

    Private Sub OkBut_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles OkBut.Click
        Dim A As Single, D As Single, P As Single, L As Single, Wid As Single
        EqComputed = False
        ' Checks for input errors in first column in InputGrid - validity tests checks for blanks
        GwEqArea(GwNo) = Val(EquivLWGrid(0, 0))
        If GwEqArea(GwNo) <= 0 Then
            MessageBox.Show("Bottom Area must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            EquivLWGrid.Select(0, 0, True)
            Exit Sub
        End If
        GwEqDepth(GwNo) = Val(EquivLWGrid(1, 0))
        If GwEqDepth(GwNo) <= 0 Then
            MessageBox.Show("Pond Depth must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            EquivLWGrid.Select(1, 0, True) : Exit Sub
        End If
        GwEqPerim(GwNo) = Val(EquivLWGrid(2, 0))
        If GwEqPerim(GwNo) <= 0 Then
            MessageBox.Show("Pond Perimeter must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            EquivLWGrid.Select(2, 0, True) : Exit Sub
        End If

        ' Input values are valid - compute equivalent length and width
        A = 0 : D = 0 : P = 0 : L = 0 : Wid = 0
        P = GwEqPerim(GwNo) : D = GwEqDepth(GwNo)
        A = GwEqArea(GwNo) * D
        ' With L + W = P/2 and L * W = area, L is the larger root of the quadratic. Since A = area
        ' * D, the depth cancels in 4*A/D, so only area and perimeter matter. Example: area 600,
        ' perimeter 100 gives sqrt(2500 - 2400) = 10 and L = (50 + 10)/2 = 30.
        L = (P ^ 2) / 4 - 4 * A / D
        If L < 0 Then
            MessageBox.Show("Pond Perimeter is too small for the Bottom Area", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            EquivLWGrid.Select(2, 0, True) : Exit Sub
        End If
        L = L ^ 0.5
        L = P / 2 + L : L = L / 2
        ' Using the larger root makes L the long side, so here Wid = 600 / 30 = 20.
        Wid = GwEqArea(GwNo) / L
        GwEqL(GwNo) = L : GwEqW(GwNo) = Wid
        EqComputed = True
        ' Sets up input grid with equiv length and width
        SetupInputGrid()
    End Sub

End Class
