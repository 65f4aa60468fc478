' Prepares the pond design window when it loads and fills its estimated storage table. The Loaded
' handler rebuilds each flex grid (estimation, pond contours, outlets input and output, trial
' routing) from empty, then calls the Setup routines that fill them, resets the outlet toggle
' buttons and builds three frozen gradient brushes. SetupEstStorTable reads the shared arrays Vol,
' Qpk, QTarget and ReqStor for the current pond Rno, choosing columns through EstStorInflow(Rno)
' and EstStorTarget(Rno). The two combo handlers write the user's choice into those per-pond
' arrays and rebuild the table.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports System.Windows.Ink
Imports System.Windows.Controls.Primitives
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class PondDesignWindow
    Inherits Window

    Friend WithEvents RibbonPond As Ribbon
    Friend WithEvents EstStorBut As Button
    Friend WithEvents EDGrid As C1FlexGrid
    Friend WithEvents OutletsUserBut As ToggleButton
    Friend WithEvents OutletsInputGrid As C1FlexGrid
    Friend WithEvents TrialRoutGrid As C1FlexGrid
    Friend WithEvents StructHGCheck As CheckBox
    Friend WithEvents AllStrucCheck As CheckBox
    Friend WithEvents TargetQCheck As CheckBox
    Friend WithEvents TotalQCheck As CheckBox
    Friend WithEvents ShowVolCheck As CheckBox
    Friend WithEvents OutletsOutputGrid As C1FlexGrid
   
    Private Sub PondWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Takes the ribbon's first visual child as a Grid and gives its first row zero height,
        ' collapsing that row of the ribbon's layout.
        Dim g As System.Windows.Controls.Grid = Media.VisualTreeHelper.GetChild(RibbonPond, 0)
        If Not g Is DBNull.Value Then
            g.RowDefinitions(0).Height = New GridLength(0)
        End If
        ' IIncr depends on the unit system: 0.001 when GoMetric is set, 0.01 otherwise.
        If GoMetric = True Then
            IIncr = 0.001
        Else
            IIncr = 0.01
        End If
        ' ReDim without Preserve discards any earlier contents of HyStor and sizes it 0..Pts by
        ' 0..Idf.
        ReDim HyStor(Pts, Idf)
        EDGrid.ItemsSource = Nothing
        EDGrid.RowHeaders.Rows.Clear()
        EDGrid.ColumnHeaders.Columns.Clear()
        EDGrid.Rows.Clear()
        EDGrid.Columns.Clear()
        ' EDGrid gets one column header row, two columns and two rows, which must exist before
        ' SetupEDGrid addresses them.
        EDGrid.ColumnHeaders.Rows.Add(New Row())
        EDGrid.Columns.Add(New Column())
        EDGrid.Columns.Add(New Column())
        EDGrid.Rows.Add(New Row())
        EDGrid.Rows.Add(New Row())
        SetupEDGrid()
        EstStorGrid.ItemsSource = Nothing
        EstStorGrid.RowHeaders.Rows.Clear()
        EstStorGrid.ColumnHeaders.Columns.Clear()
        EstStorGrid.Rows.Clear()
        EstStorGrid.Columns.Clear()
        For X = 1 To 4
            EstStorGrid.Columns.Add(New Column())
        Next X
        ' One row per active storm plus one extra row, but SetupEstStorTable clears these and adds
        ' Idf + 1 rows; with Idf = 6 and four active storms, 5 rows are made here and 7 remain
        ' afterwards.
        For X = 1 To Idf
            If ActiveP(X) = True Then
                EstStorGrid.Rows.Add(New Row())
            End If
        Next X
        EstStorGrid.Rows.Add(New Row())
        SetupEstStorTable()
        PlotEstStorHyd()
        StorageWarning.Visibility = Visibility.Hidden
        StorageWarning2.Visibility = Visibility.Hidden
        SetupYearRadButs()
        ' HNo is reset to 1 when it is 0 or above MaxHyd, and Rno is kept at 1 or more so that
        ' SelectedIndex = Rno - 1 is never negative.
        If HNo = 0 Or HNo > MaxHyd Then HNo = 1
        If Rno < 1 Then Rno = 1
        ReloadPondCombo()
        PondNocmb.SelectedIndex = Rno - 1
        PondGrid.ItemsSource = Nothing
        PondGrid.RowHeaders.Rows.Clear()
        PondGrid.ColumnHeaders.Columns.Clear()
        PondGrid.Rows.Clear()
        PondGrid.Columns.Clear()
        PondGrid.Columns.Add(New Column())
        PondContoursGrid.ItemsSource = Nothing
        PondContoursGrid.RowHeaders.Rows.Clear()
        PondContoursGrid.ColumnHeaders.Columns.Clear()
        PondContoursGrid.Rows.Clear()
        PondContoursGrid.Columns.Clear()
        ' Six columns and 21 rows (0 to 20), each row headed by its own index.
        For X = 0 To 5
            PondContoursGrid.Columns.Add(New Column())
        Next X
        With PondContoursGrid.RowHeaders
            .Columns(0).Width = New GridLength(25)
            CType(.Columns(0), C1.WPF.FlexGrid.Column).HorizontalAlignment = Windows.HorizontalAlignment.Center
        End With
        For X = 0 To 5
            PondContoursGrid.Columns(X).Width = New GridLength(100)
            CType(PondContoursGrid.Columns(X), C1.WPF.FlexGrid.Column).HorizontalAlignment = Windows.HorizontalAlignment.Center
        Next X
        PondContoursGrid.Rows.Clear()
        For X = 0 To 20
            PondContoursGrid.Rows.Add(New Row())
        Next X
        With PondContoursGrid
            CType(.ColumnHeaders.Rows(0), C1.WPF.FlexGrid.Row).Height = "40"
            CType(.ColumnHeaders.Rows(0), C1.WPF.FlexGrid.Row).HorizontalAlignment = Windows.HorizontalAlignment.Center
            For X = 0 To 5
                CType(.Columns(X), C1.WPF.FlexGrid.Column).HorizontalAlignment = Windows.HorizontalAlignment.Center
                CType(.Columns(X), C1.WPF.FlexGrid.Column).IsReadOnly = False
            Next X
            ' vbCr breaks each header into a name line and a unit line, which is why the header
            ' row is 40 high.
            .ColumnHeaders(0, 0) = "Stage" & vbCr & "(" & UnitFeet & ")"
            .ColumnHeaders(0, 1) = "Elevation" & vbCr & "(" & UnitFeet & ")"
            .ColumnHeaders(0, 2) = "Contour Area" & vbCr & "(" & UnitArea & ")"
            .ColumnHeaders(0, 3) = "Incr Stor" & vbCr & "(" & UnitVol & ")"
            .ColumnHeaders(0, 4) = "Total Stor" & vbCr & "(" & UnitVol & ")"
            For X = 0 To PondContoursGrid.Rows.Count - 1
                .RowHeaders(X, 0) = Format(X, "#0")
                .Rows(X).Height = "25"
            Next X
        End With
        ' Raises CurrentTopOfPond(Rno) to the highest Ele over points 0..PondPts but never lowers
        ' it; a stored 100 with a highest Ele of 104.5 becomes 104.5, while a stored 110 stays
        ' 110.
        If Rno > 0 Then
            For X = 0 To PondPts
                If Ele(X, Rno) > CurrentTopOfPond(Rno) Then CurrentTopOfPond(Rno) = Ele(X, Rno)
            Next X
        End If
        SetupPondTab()
        OutletsInputGrid.ItemsSource = Nothing
        OutletsInputGrid.RowHeaders.Rows.Clear()
        OutletsInputGrid.ColumnHeaders.Columns.Clear()
        OutletsInputGrid.Rows.Clear()
        OutletsInputGrid.Columns.Clear()
        OutletsInputGrid.Columns.Add(New Column())
        ' Unlike the other grids, OutletsOutputGrid is not cleared here; it only receives a column
        ' header row before SetupOutletsOutputGrid runs.
        OutletsOutputGrid.ColumnHeaders.Rows.Add(New Row())
        SetupOutletsOutputGrid()
        TrialRoutGrid.ItemsSource = Nothing
        TrialRoutGrid.RowHeaders.Rows.Clear()
        TrialRoutGrid.ColumnHeaders.Columns.Clear()
        TrialRoutGrid.Rows.Clear()
        TrialRoutGrid.Columns.Clear()
        For X = 1 To 4
            TrialRoutGrid.Columns.Add(New Column())
        Next X
        For X = 1 To Idf
            If ActiveP(X) = True Then
                TrialRoutGrid.Rows.Add(New Row())
            End If
        Next X
        ' All five outlet toggle buttons are unchecked so the outlet lookup and highlighting calls
        ' below start with no button checked.
        OutletsCulvBut.IsChecked = False
        OutletsRiserBut.IsChecked = False
        OutletsExfilBut.IsChecked = False
        OutletsPerfBut.IsChecked = False
        OutletsUserBut.IsChecked = False
        LabelOrificeWeirDropDowns()
        FindFirstExistingOutlet()
        HighlightOutletsButs()
        SetupOutletsInput()
        ' These plot option check boxes start collapsed, taking no layout space.
        AllStrucCheck.Visibility = Windows.Visibility.Collapsed
        TotalQCheck.Visibility = Windows.Visibility.Collapsed
        StructHGCheck.Visibility = Windows.Visibility.Collapsed
        EDLinesCheck.Visibility = Windows.Visibility.Collapsed
        TargetQCheck.Visibility = Windows.Visibility.Collapsed
        ShowVolCheck.Visibility = Windows.Visibility.Collapsed
        ' Set up embankment plot brush
        DarkColorEx1.Color = Colors.LightSkyBlue
        DarkColorEx1.Offset = 0.0
        LightColorEx1.Color = Colors.Goldenrod
        LightColorEx1.Offset = 1.0
        ' StartPoint (0,0) to EndPoint (0,1) gives a top-to-bottom gradient: sky blue at the top,
        ' goldenrod at the bottom.
        ExfilBrush.StartPoint = New Point(0.0, 0.0)
        ExfilBrush.EndPoint = New Point(0.0, 1.0)
        ExfilBrush.GradientStops.Add(DarkColorEx1)
        ExfilBrush.GradientStops.Add(LightColorEx1)
        ' Freeze makes the brush read-only, so its stops must all be added before this call.
        ExfilBrush.Freeze()

        DarkColorGrnd.Color = Color.FromRgb(218, 155, 32)
        DarkColorGrnd.Offset = 0.0
        LightColorGrnd.Color = Color.FromRgb(218, 185, 32)
        LightColorGrnd.Offset = 1.0
        EmbankBrush.StartPoint = New Point(0.0, 0.0)
        EmbankBrush.EndPoint = New Point(0.0, 1.0)
        EmbankBrush.GradientStops.Add(DarkColorGrnd)
        EmbankBrush.GradientStops.Add(LightColorGrnd)
        EmbankBrush.Freeze()

        YellowGreenColor.Color = Colors.YellowGreen
        YellowGreenColor.Offset = 0.0
        DarkGreenColor.Color = Colors.DarkGreen
        DarkGreenColor.Offset = 1.0
        EmbankBrushSec.StartPoint = New Point(0.0, 0.0)
        EmbankBrushSec.EndPoint = New Point(0.0, 1.0)
        ' Stop positions come from Offset, not from the order of adding, so yellow-green (offset
        ' 0) is at the top and dark green (offset 1) at the bottom.
        EmbankBrushSec.GradientStops.Add(DarkGreenColor)
        EmbankBrushSec.GradientStops.Add(YellowGreenColor)
        EmbankBrushSec.Freeze()
    End Sub

    ''' <summary>
    ''' Fills the four-column estimate for pond Rno: volume and peak flow of the chosen inflow
    ''' hydrograph, target flow and required storage, one row per storm X at row X - 1, headed by
    ''' its return period.
    ''' </summary>
    Sub SetupEstStorTable()
        With EstStorGrid.RowHeaders
            .Columns(0).Width = New GridLength(48)
            CType(.Columns(0), C1.WPF.FlexGrid.Column).HorizontalAlignment = Windows.HorizontalAlignment.Right
        End With
        For X = 0 To 3
            EstStorGrid.Columns(X).Width = New GridLength(57)
            CType(EstStorGrid.Columns(X), C1.WPF.FlexGrid.Column).HorizontalAlignment = Windows.HorizontalAlignment.Center
        Next X
        ' Idf + 1 rows are made, so the final row has no row header.
        EstStorGrid.Rows.Clear()
        For X = 1 To Idf + 1
            EstStorGrid.Rows.Add(New Row())
        Next X
        With EstStorGrid
            CType(.ColumnHeaders.Rows(0), C1.WPF.FlexGrid.Row).Height = "37"
            CType(.ColumnHeaders.Rows(0), C1.WPF.FlexGrid.Row).HorizontalAlignment = Windows.HorizontalAlignment.Center
            CType(.Columns(0), C1.WPF.FlexGrid.Column).HorizontalAlignment = Windows.HorizontalAlignment.Center
            CType(.Columns(1), C1.WPF.FlexGrid.Column).HorizontalAlignment = Windows.HorizontalAlignment.Center
            CType(.Columns(2), C1.WPF.FlexGrid.Column).HorizontalAlignment = Windows.HorizontalAlignment.Center
            CType(.Columns(3), C1.WPF.FlexGrid.Column).HorizontalAlignment = Windows.HorizontalAlignment.Center
            ' Only the Q target column can be edited; the other three show computed values.
            CType(.Columns(0), C1.WPF.FlexGrid.Column).IsReadOnly = True
            CType(.Columns(1), C1.WPF.FlexGrid.Column).IsReadOnly = True
            CType(.Columns(2), C1.WPF.FlexGrid.Column).IsReadOnly = False
            CType(.Columns(3), C1.WPF.FlexGrid.Column).IsReadOnly = True
            .ColumnHeaders(0, 0) = "Vol Post" & vbCr & "(" & UnitVol & ")"
            .ColumnHeaders(0, 1) = "Qp Post" & vbCr & "(" & UnitQ & ")"
            .ColumnHeaders(0, 2) = "Q target" & vbCr & "(" & UnitQ & ")"
            .ColumnHeaders(0, 3) = "Req Stor" & vbCr & "(" & UnitVol & ")"
            Y = 0
            For X = 1 To Idf
                .RowHeaders(X - 1, 0) = GetReturnPeriod(X) & "-yr"
                .Rows(X - 1).Height = "24"
            Next X
        End With
        ' An EstStorInflow of 0 is treated as unset and becomes 1; the stored value is 1-based
        ' while the combo index is 0-based.
        If EstStorInflow(Rno) = 0 Then EstStorInflow(Rno) = 1
        EstStorInflowcmb.SelectedIndex = EstStorInflow(Rno) - 1
        Y = 0
        ' Inactive storms keep their row and return-period header but leave all four cells blank.
        For X = 1 To Idf
            If ActiveP(X) = True Then
                ' FormatVol picks the format string from the value being shown.
                EstStorGrid(X - 1, 0) = Format(Vol(EstStorInflow(Rno), X), FormatVol(Vol(EstStorInflow(Rno), X)))
                EstStorGrid(X - 1, 1) = Format(Qpk(EstStorInflow(Rno), X), UnitFormat)
                ' A target of 0 takes flows from QTarget; any other value is a hydrograph index
                ' whose peak becomes the target. With EstStorTarget = 2 and Qpk(2, 3) = 15, row 2
                ' shows 15; a peak of 0 or less blanks both target and required storage.
                Select Case EstStorTarget(Rno)
                    Case 0
                        EstStorGrid(X - 1, 2) = Format(QTarget(X, Rno), UnitFormat)
                        EstStorGrid(X - 1, 3) = Format(ReqStor(X, Rno), FormatVol(ReqStor(X, Rno)))
                    Case Else
                        If Qpk(EstStorTarget(Rno), X) > 0 Then
                            EstStorGrid(X - 1, 2) = Format(Qpk(EstStorTarget(Rno), X), UnitFormat)
                            EstStorGrid(X - 1, 3) = Format(ReqStor(X, Rno), FormatVol(ReqStor(X, Rno)))
                        Else
                            EstStorGrid(X - 1, 2) = ""
                            EstStorGrid(X - 1, 3) = ""
                        End If
                End Select
            End If
        Next X
        ' Column 3 is auto-sized and then set to a star width, so it fills whatever width is left,
        ' never narrower than 20.
        EstStorGrid.AutoSizeColumns(3, EstStorGrid.Columns.Count - 1, 0)
        EstStorGrid.Columns(3).MinWidth = 20
        EstStorGrid.Columns(3).Width = New GridLength(1, GridUnitType.Star)
        ' Selects the Q target cell of the first active storm; when no storm is active, no cell is
        ' selected.
        For X = 1 To Idf
            If ActiveP(X) = True Then
                EstStorGrid.Select(X - 1, 2, True)
                Exit For
            End If
        Next X
    End Sub

    Private Sub EstStorInflowcmb_DropDownClosed(sender As Object, e As System.EventArgs) Handles EstStorInflowcmb.DropDownClosed
        ' Adds 1 because the stored inflow index is 1-based.
        EstStorInflow(Rno) = EstStorInflowcmb.SelectedIndex + 1
        SetupEstStorTable()
    End Sub

    Private Sub EstStorTargetcmb_DropDownClosed(sender As Object, e As System.EventArgs) Handles EstStorTargetcmb.DropDownClosed
        ' Stored without an offset, since index 0 means the QTarget flows and higher indexes name
        ' a hydrograph.
        EstStorTarget(Rno) = EstStorTargetcmb.SelectedIndex
        SetupEstStorTable()
        ' Moves focus off the closed combo to EstStorBut after the table is rebuilt.
        EstStorBut.Focus()
    End Sub

End Class
