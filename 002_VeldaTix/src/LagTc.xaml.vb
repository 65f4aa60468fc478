Imports System.Math
Public Class LagTc
    Dim CNo As Integer
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.WindowState = WindowState.Normal
        Me.WindowStartupLocation = WindowStartupLocation.CenterScreen
    End Sub

    Private Sub LagTc_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Select Case MyOrigin
            Case "Lag"
                Title = "Tc by Lag Method"
            Case "Kirpich"
                Title = "Tc by Kirpich Method"
        End Select
        ' Rebuild from an empty grid so it holds exactly one column and four rows, which
        ' SetupInputGrid addresses by index.
        LagGrid.ItemsSource = Nothing
        LagGrid.RowHeaders.Rows.Clear()
        LagGrid.ColumnHeaders.Columns.Clear()
        LagGrid.Rows.Clear()
        LagGrid.Columns.Clear()
        'Add 1 column and 4 rows to the Lag grid
        LagGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        For X = 1 To 4
            LagGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next X
        SetupInputGrid()
    End Sub
    Sub SetupInputGrid()
        'Set the column width and format of the grid
        With LagGrid.RowHeaders
            .Columns(0).Width = New GridLength(172)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With
        LagGrid.Columns(0).Width = New GridLength(85)
        LagGrid.Columns(0).HorizontalAlignment = HorizontalAlignment.Center

        'Set the column header and row headers for the grid
        With LagGrid
            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "Input"
            .RowHeaders(0, 0) = "Basin Slope (%)"
            .RowHeaders(1, 0) = "Hydraulic Length (" & UnitFeet & ")"
            .RowHeaders(2, 0) = ""
            .RowHeaders(3, 0) = "Travel Time, Tc (min)"
        End With
        'Set up font type for the Lag grid and load array data to grid cells
        LagGrid.Rows(3).IsReadOnly = True
        LagGrid.Rows(3).FontWeight = FontWeights.Bold
        LagGrid.Rows(3).Background = New Windows.Media.SolidColorBrush(Windows.Media.Colors.WhiteSmoke)
        LagGrid.GridLinesVisibility = C1.WPF.FlexGrid.GridLinesVisibility.All
        LagGrid.Item(0, 0) = Format(BS(HNo), "0.###")
        LagGrid.Item(1, 0) = Format(Hyl(HNo), "0.##")
        LagGrid.Item(2, 0) = ""
        LagGrid.Item(3, 0) = Format(Tc(HNo), "0.00")
        'Allow last column in Lag grid to resize to fit window
        LagGrid.Columns(LagGrid.Columns.Count - 1).MinWidth = 1
        LagGrid.Columns(LagGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
        'Clear the selection
        LagGrid.Select(-1, -1, False)
    End Sub
    Private Sub ComputeTc()
        'Estimate Tc by the Lag or Kirpich method
        Dim Metric As Boolean = True
        ' Potential retention from the curve number. CNo must be above zero, which OkBut_Click
        ' checks first. For CNo = 80, S1 = 12.5 - 10 = 2.5.
        Dim S1 As Single = 1000 / CNo - 10
        Dim Lag As Single
        Select Case MyOrigin
            Case "Lag"
                ' Lag comes out in hours. BS(HNo) must be above zero because its square root is
                ' the divisor.
                ' The formula takes the hydraulic length in feet, so metres are converted first.
                Lag = (If(GoMetric = Metric, Hyl(HNo) / 0.3048, Hyl(HNo)) ^ 0.8 * (S1 + 1) ^ 0.7) / (1900 * BS(HNo) ^ 0.5)
                Tc(HNo) = 1.67 * Lag 'Lagtime = 0.6Tc so Tc=1.67*Lag
                Tc(HNo) = Tc(HNo) * 60 'Convert hrs to min
                ' Fix truncates rather than rounds, so 12.37 becomes 12.3.
                Tc(HNo) = Fix(Tc(HNo) * 10) / 10 'Use only 1 number beyond the decimal
            Case "Kirpich"
                ' Metric is always True, so the 0.0195 coefficient is used only when GoMetric is
                ' True.
                If GoMetric = Metric Then
                    ' Slope is entered in percent and used as a fraction. A zero slope fails under
                    ' the negative exponent.
                    Tc(HNo) = 0.0195 * Hyl(HNo) ^ 0.77 * (BS(HNo) * 0.01) ^ -0.385
                Else
                    Tc(HNo) = 0.0078 * Hyl(HNo) ^ 0.77 * (BS(HNo) * 0.01) ^ -0.385
                End If
        End Select
    End Sub

    Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click
        ' Reset first so that, if no MainWindow is open, the range check rejects the entry. Val
        ' gives 0 for text not starting with a number.
        CNo = 0
        For Each CNWindow As Window In Application.Current.Windows
            If CNWindow.GetType Is GetType(MainWindow) Then
                Dim OwnerWindow1 As Window = CNWindow
                CNo = Val(CType(OwnerWindow1, MainWindow).ScsCurveNumber.Text)
                Exit For
            End If
        Next
        If CNo <= 0 Or CNo > 100 Then
            MessageBox.Show("Curve Number must be between 0 and 100", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End If

        BS(HNo) = Val(LagGrid.Item(0, 0))
        If BS(HNo) <= 0 Then
            MessageBox.Show("Basin Slope must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            LagGrid.Select(0, 0, True)
            LagGrid.StartEditing(True)
            Exit Sub
        End If
        Hyl(HNo) = Val(LagGrid.Item(1, 0))
        If Hyl(HNo) <= 0 Then
            MessageBox.Show("Hydraulic Length must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            LagGrid.Select(1, 0, True)
            LagGrid.StartEditing(True)
            Exit Sub
        End If
        ' SetupInputGrid reloads all four cells from the shared arrays, so it must follow the
        ' computation.
        ComputeTc()
        SetupInputGrid()
    End Sub

    Private Sub ClearBut_Click(sender As Object, e As RoutedEventArgs) Handles ClearBut.Click
        Msg = "Clear this table?"
        Dim Ans = MessageBox.Show(Msg, "Clear Table", MessageBoxButton.OKCancel, MessageBoxImage.Question)
        If Ans = MessageBoxResult.Cancel Then
            Exit Sub
        End If
        LagGrid.Item(0, 0) = ""
        LagGrid.Item(1, 0) = ""
        LagGrid.Item(2, 0) = ""
        LagGrid.Item(3, 0) = ""
        ' SetupInputGrid then shows these zeros, so cleared inputs appear as 0 rather than blank.
        BS(HNo) = 0
        Hyl(HNo) = 0
        CNo = 0
        Tc(HNo) = 0
        SetupInputGrid()
    End Sub

    Private Sub CloseBut_Click(sender As Object, e As RoutedEventArgs) Handles CloseBut.Click
        Me.Close()
    End Sub
End Class
