Imports System.Windows
Imports C1.WPF.FlexGrid
''' <summary>
''' The varied roadway-top dialog (on the model of DefineChannel): edits the station/elevation
''' points TopStaEl(i, 0 = station | 1 = elevation, CulvNo) of the selected culvert. On OK the
''' road low point becomes TopElev and the profile's length CrestLength, which the overtopping
''' search starts from and checks.
''' </summary>
Public Class DefineRoadway

    Public Sub New()
        InitializeComponent()
        Me.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
    End Sub

    Private Sub DefineRoadway_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        StaElGrid.Columns.Add(New Column)
        StaElGrid.Columns.Add(New Column)
        StaElGrid.ColumnHeaders.Rows.Add(New Row)
        For ItemIndex = 1 To MaxSecPts
            StaElGrid.Rows.Add(New Row)
            StaElGrid.RowHeaders(ItemIndex - 1, 0) = Format(ItemIndex, "0")
        Next
        StaElGrid.ColumnHeaders(0, 0) = "Station"
        StaElGrid.ColumnHeaders(0, 1) = "Elevation"
        StaElGrid.ColumnHeaders(1, 0) = "(" & UnitFeet & ")"
        StaElGrid.ColumnHeaders(1, 1) = "(" & UnitFeet & ")"
        For ItemIndex = 0 To 1
            StaElGrid.Columns(ItemIndex).Width = New GridLength(110)
        Next
        For ItemIndex = 1 To MaxSecPts
            If TopStaEl(ItemIndex, 0, CulvNo) > 0 Or TopStaEl(ItemIndex, 1, CulvNo) > 0 Then
                StaElGrid(ItemIndex - 1, 0) = Format(TopStaEl(ItemIndex, 0, CulvNo), UnitFormat)
                StaElGrid(ItemIndex - 1, 1) = Format(TopStaEl(ItemIndex, 1, CulvNo), UnitFormat)
            End If
        Next
        StaElGrid.Select(0, 0, False)
        StaElGrid.SelectionMode = C1.WPF.FlexGrid.SelectionMode.Cell
    End Sub

    Private Sub OkBut_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles OkBut.Click
        Dim LowEl As Single = 100000, MinSta As Single = 100000, MaxSta As Single = 0
        For ItemIndex = 1 To MaxSecPts
            TopStaEl(ItemIndex, 0, CulvNo) = UserDefQs.ParseFlow(StaElGrid(ItemIndex - 1, 0))
            TopStaEl(ItemIndex, 1, CulvNo) = UserDefQs.ParseFlow(StaElGrid(ItemIndex - 1, 1))
            ' Blank rows are stored as zero and, as everywhere the profile is read, skipped.
            If TopStaEl(ItemIndex, 0, CulvNo) > 0 Or TopStaEl(ItemIndex, 1, CulvNo) > 0 Then
                LowEl = Math.Min(LowEl, TopStaEl(ItemIndex, 1, CulvNo))
                MinSta = Math.Min(MinSta, TopStaEl(ItemIndex, 0, CulvNo))
                MaxSta = Math.Max(MaxSta, TopStaEl(ItemIndex, 0, CulvNo))
            End If
        Next
        ' With no point both stay zero, and the caller restores the constant-elevation top.
        TopElev(CulvNo) = If(LowEl < 100000, LowEl, 0)
        CrestLength(CulvNo) = If(MaxSta > MinSta, MaxSta - MinSta, 0)
        INeedSaved = True
        Me.Close()
    End Sub

    Private Sub CancelBut_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles CancelBut.Click
        Me.Close()
    End Sub

    Private Sub ClearBut_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles ClearBut.Click
        For ItemIndex = 0 To StaElGrid.Rows.Count - 1
            StaElGrid(ItemIndex, 0) = ""
            StaElGrid(ItemIndex, 1) = ""
        Next
    End Sub

    Private Sub MenuCopyGrid_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuCopyGrid.Click
        StaElGrid.Select(0, 0, StaElGrid.Rows.Count - 1, StaElGrid.Columns.Count - 1, False)
        StaElGrid.Copy()
    End Sub

    Private Sub MenuPasteGrid_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuPasteGrid.Click
        StaElGrid.Paste()
    End Sub

End Class
