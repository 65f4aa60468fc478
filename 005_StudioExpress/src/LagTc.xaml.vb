' Shows and edits the time-of-concentration inputs for one hydrograph, the one indexed by the
' shared HyNo. It computes Tc by either the Lag or the Kirpich formula, chosen by the shared
' MyOrigin. On load the grid is built as one column of four rows. SetupInputGrid then styles it
' and fills it from the shared slope, length and Tc arrays. OK validates the typed values, writes
' them back to those arrays, runs ComputeTc and redraws the grid. Clear zeroes the arrays for this
' hydrograph.
Imports System.Windows
Imports System.Windows.Media

Public Class LagTc
    ''' <summary>
    ''' Curve number for the hydrograph being edited. OkBut_Click loads it from RunoffCoefficients
    ''' before ComputeTc divides by it, and Clear resets it to 0.
    ''' </summary>
    Dim CNo As Integer
    Public Sub New()
        InitializeComponent()
        Me.WindowState = WindowState.Normal
        Me.WindowStartupLocation = WindowStartupLocation.CenterScreen
    End Sub

    ''' <summary>
    ''' The window title follows MyOrigin. Any other value leaves the default title, but the grid is
    ''' still built.
    ''' </summary>
    Private Sub LagTc_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Select Case MyOrigin
            Case "Lag" : Me.Title = "Tc by Lag Method"
            Case "Kirpich" : Me.Title = "Tc by Kirpich Method"
        End Select

        ' Everything is cleared first so that rows and columns from earlier use are not kept.
        LagGrid.ItemsSource = Nothing
        LagGrid.RowHeaders.Rows.Clear()
        LagGrid.ColumnHeaders.Columns.Clear()
        LagGrid.Rows.Clear()
        LagGrid.Columns.Clear()
        LagGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        SharedIndex = 1
        ' Adds rows for SharedIndex 1 to 4, which gives grid rows 0 to 3.
        Do Until SharedIndex > 4
            LagGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            SharedIndex = SharedIndex + 1
        Loop
        SetupInputGrid()
    End Sub

    ''' <summary>
    ''' Rebuilds the labels and styling and reloads every cell from the arrays, so any unsaved edit
    ''' is overwritten. OK and Clear call it to show the stored results.
    ''' </summary>
    Sub SetupInputGrid()
        With LagGrid.RowHeaders
            .Columns(0).Width = New GridLength(172)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With
        LagGrid.Columns(0).Width = New GridLength(85)
        LagGrid.Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        LagGrid.TopLeftCells(0, 0) = "Hydrograph Number "
        '-- Style the cell header
        LagGrid.TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Right
        LagGrid.TopLeftCells.Columns(0).HeaderFontFamily = New FontFamily("Arial Bold")
        LagGrid.Marquee.StrokeThickness = 1

        '-- ColumnHeaders Setup (ROW 0)
        With LagGrid
            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .RowHeaders(0, 0) = "Basin Slope (%)"
            .RowHeaders(1, 0) = "Hydraulic Length (" & UnitFeet & ")"
            ' Row 2 is an empty spacer between the inputs and the result.
            .RowHeaders(2, 0) = ""
            .RowHeaders(3, 0) = "Travel Time, Tc (min)"
        End With

        With LagGrid.ColumnHeaders
            .Rows(0).Height = 25.0
            .Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Rows(0).FontFamily = New FontFamily("Arial Bold")
            .Item(0, 0) = Format(HyNo, "#0")
        End With

        ' Row 3 shows the computed Tc, so it is made read-only.
        LagGrid.Rows(3).IsReadOnly = True
        LagGrid.Rows(3).FontWeight = FontWeights.Bold
        LagGrid.Rows(3).Background = New SolidColorBrush(Colors.WhiteSmoke)
        LagGrid.GridLinesVisibility = C1.WPF.FlexGrid.GridLinesVisibility.Vertical Or C1.WPF.FlexGrid.GridLinesVisibility.Horizontal

        LagGrid(0, 0) = Format(BasinStorage(HyNo), "0.###")
        LagGrid(1, 0) = Format(HydrographLength(HyNo), "0.##")
        LagGrid(2, 0) = ""
        LagGrid(3, 0) = Format(TimeOfConcentration(HyNo), "0.00")
        ' The last column is given star width, so it fills the space left over.
        LagGrid.Columns(LagGrid.Columns.Count - 1).MinWidth = 1
        LagGrid.Columns(LagGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

        ' Leaves no cell selected when the grid opens.
        LagGrid.Select(-1, -1, False)

    End Sub

    ''' <summary>
    ''' Writes Tc in minutes to TimeOfConcentration(HyNo). It needs CNo, the slope and the length to
    ''' be set first, as OkBut_Click does.
    ''' </summary>
    Private Sub ComputeTc()
        Dim ENextTostr As Single
        Dim ETcmin As Single
        Dim NoTc As Boolean = True

        ' Potential retention from the curve number. For example, CN 80 gives 1000/80 - 10 = 2.5.
        ENextTostr = 1000 / CNo - 10
        Select Case MyOrigin
            Case "Lag"
                ' The SCS lag equation, giving lag in hours. A metric length is converted to feet
                ' first, by dividing by 0.3048, because the equation is written in feet.
                ETcmin = If(GoMetric, HydrographLength(HyNo) / 0.3048, HydrographLength(HyNo)) ^ 0.8 * (ENextTostr + 1) ^ 0.7 / (1900 * BasinStorage(HyNo) ^ 0.5)
                TimeOfConcentration(HyNo) = 1.67 * ETcmin
                TimeOfConcentration(HyNo) = TimeOfConcentration(HyNo) * 60
                ' Tc is lag times 1.67, turned into minutes and then truncated to one decimal, not
                ' rounded: 23.47 becomes 23.4.
                TimeOfConcentration(HyNo) = Fix(TimeOfConcentration(HyNo) * 10) / 10

            Case "Kirpich"

                ' NoTc is always True here, so this selects on whether GoMetric is True.
                Select Case GoMetric
                    Case NoTc
                        ' Kirpich in minutes. The slope is turned from a percent into a fraction,
                        ' and the coefficient is 0.0195 for metric lengths and 0.0078 otherwise.
                        ' This result is not truncated.
                        TimeOfConcentration(HyNo) = 0.0195 * HydrographLength(HyNo) ^ 0.77 * (BasinStorage(HyNo) * 0.01) ^ -0.385
                    Case Else
                        TimeOfConcentration(HyNo) = 0.0078 * HydrographLength(HyNo) ^ 0.77 * (BasinStorage(HyNo) * 0.01) ^ -0.385
                End Select
        End Select

    End Sub
    Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click
        CNo = RunoffCoefficients(HyNo)
        ' Val reads the leading number, so text that is not numeric gives 0 and fails the check
        ' below.
        BasinStorage(HyNo) = Val(LagGrid(0, 0))
        If BasinStorage(HyNo) <= 0 Then
            MessageBox.Show("Basin Slope must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            LagGrid.Select(0, 0, True)
            LagGrid.StartEditing(True)
            Exit Sub
        End If
        ' Slope has already been stored by the time length is checked, so a rejected length leaves
        ' the new slope saved.
        HydrographLength(HyNo) = Val(LagGrid(1, 0))
        If HydrographLength(HyNo) <= 0 Then
            MessageBox.Show("Hydraulic Length must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            LagGrid.Select(1, 0, True)
            LagGrid.StartEditing(True)
            Exit Sub
        End If

        ComputeTc()
        SetupInputGrid()

    End Sub
    ''' <summary>
    ''' After confirmation, the inputs and Tc for this hydrograph are zeroed. The redraw then shows
    ''' 0, 0 and 0.00 rather than blanks.
    ''' </summary>
    Private Sub ClearBut_Click(sender As Object, e As RoutedEventArgs) Handles ClearBut.Click
        Msg = "Clear this table?"
        Dim result = MessageBox.Show(Msg, "Clear Table", MessageBoxButton.OKCancel, MessageBoxImage.Question)
        If result = MessageBoxResult.Cancel Then Exit Sub
        LagGrid(0, 0) = ""
        LagGrid(1, 0) = ""
        LagGrid(2, 0) = ""
        LagGrid(3, 0) = ""
        BasinStorage(HyNo) = 0.0
        HydrographLength(HyNo) = 0.0
        CNo = 0
        TimeOfConcentration(HyNo) = 0.0
        SetupInputGrid()
    End Sub
    Private Sub CloseBut_Click(sender As Object, e As RoutedEventArgs) Handles CloseBut.Click
        Me.Close()
    End Sub

End Class
