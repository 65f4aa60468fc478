Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

#Region "Populate Underground Storage Tables"

    ''' <summary>
    ''' Rebuilds the incremental and total volumes from the typed-in rows for contours (index 0) or
    ''' manual entry (index 3), then stacks all storage types into one curve and refreshes the grid
    ''' and plot.
    ''' </summary>
    Private Sub DoneBut_Click(sender As Object, e As RoutedEventArgs) Handles DoneBut.Click

        Dim lastrow As Integer
        Dim VolSum As Single
        Dim VolumeMet As String

        Select Case StorageIndex
            Case 0
                ' While scaling, the scaled areas replace the current contour areas before volumes
                ' are recomputed.
                If ImScaling = True Then
                    For X = 0 To Grows
                        Cnt(StorageIndex, X, Rno) = NewContour(X)
                    Next
                End If
                For X = 1 To Grows
                    ' A row with no positive stage or no positive area is blanked rather than
                    ' used, so it adds no volume.
                    If Stg(StorageIndex, X, Rno) > 0! And Cnt(StorageIndex, X, Rno) > 0! Then
                        VolSum = Stg(StorageIndex, X, Rno) - Stg(StorageIndex, X - 1, Rno)
                        VolumeMet = CVolumeBy(Rno)
                        Select Case VolumeMet
                            ' Conic method: (A1 + A2 + sqrt(A1*A2)) * h / 3. Example: areas 100
                            ' and 400 over 2 ft give (100 + 400 + 200) * 2 / 3 = about 467.
                            Case "Conic"
                                Ins(StorageIndex, X, Rno) = (Cnt(StorageIndex, X - 1, Rno) * Cnt(StorageIndex, X, Rno)) ^ 0.5
                                Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) + Cnt(StorageIndex, X - 1, Rno) + Cnt(StorageIndex, X, Rno)
                                Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) * 0.3333 * VolSum
                            ' Average end area. Example: areas 100 and 400 over 2 ft give 250 * 2
                            ' = 500.
                            Case Else
                                Ins(StorageIndex, X, Rno) = (Cnt(StorageIndex, X - 1, Rno) + Cnt(StorageIndex, X, Rno)) * 0.5
                                Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) * VolSum
                        End Select
                        ' Voids are entered in percent, so 40 keeps 40% of the geometric volume.
                        Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) * CVoids(Rno) * 0.01

                        Ts(StorageIndex, X, Rno) = Ts(StorageIndex, X - 1, Rno) + Ins(StorageIndex, X, Rno)
                        lastrow = X
                    Else
                        Stg(StorageIndex, X, Rno) = 0!
                        Elev(StorageIndex, X, Rno) = 0!
                        Cnt(StorageIndex, X, Rno) = 0!
                        Ins(StorageIndex, X, Rno) = 0!
                        Ts(StorageIndex, X, Rno) = 0!
                    End If
                Next
                For X = 0 To Grows
                    If Elev(StorageIndex, X, Rno) > 0 And Cnt(StorageIndex, X, Rno) <= 0! Then
                        MessageBox.Show("Contour Areas should be > zero." & vbCr &
                                      "Pond Profile plots may not render properly.",
                                      "Data Warning", MessageBoxButton.OK, MessageBoxImage.Warning)
                        Exit For
                    End If
                Next
            Case 3
                ' While scaling, the scaled total storages replace the typed-in totals before the
                ' increments are recomputed.
                If ImScaling = True Then
                    For X = 0 To Grows
                        Ts(StorageIndex, X, Rno) = NewTotStor(X)
                    Next
                End If
                Ins(StorageIndex, 0, Rno) = 0
                Ts(StorageIndex, 0, Rno) = 0
                For X = 1 To Grows
                    If Val(Stg(StorageIndex, X, Rno)) > 0 And Val(Ts(StorageIndex, X, Rno)) > 0 Then
                        VolSum = Stg(StorageIndex, X, Rno) - Stg(StorageIndex, X - 1, Rno)
                        ' For manual entry the totals are the input, and each increment is the
                        ' difference from the row below.
                        Ins(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) - Ts(StorageIndex, X - 1, Rno)
                        lastrow = X
                    Else
                        Stg(StorageIndex, X, Rno) = 0!
                        Elev(StorageIndex, X, Rno) = 0!
                        Cnt(StorageIndex, X, Rno) = 0!
                        Ins(StorageIndex, X, Rno) = 0!
                        Ts(StorageIndex, X, Rno) = 0!
                    End If
                Next
        End Select
        ' Everything from the first row with zero stage, elevation or total storage is cleared, so
        ' the table always ends at its first gap.
        For X = 1 To Grows
            If Stg(StorageIndex, X, Rno) = 0! Or Elev(StorageIndex, X, Rno) = 0 Or Ts(StorageIndex, X, Rno) = 0! Then
                For Y = X To Grows
                    Stg(StorageIndex, Y, Rno) = 0!
                    Elev(StorageIndex, Y, Rno) = 0!
                    Cnt(StorageIndex, Y, Rno) = 0!
                    Ins(StorageIndex, Y, Rno) = 0!
                    Ts(StorageIndex, Y, Rno) = 0!
                Next
                Exit For
            End If
        Next

        ComputeIntermediate()
        FillPondTable()
        PlotStageStorage()

        ' Rows are counted from 0, so a last valid row of 2 means three rows.
        If lastrow < 2 Then
            MessageBox.Show("At least three (3) rows of data are required for accurate results", "Data Warning", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            SetupPondInput()
            PondContoursGrid.ShowMarquee = False
            PondContoursGrid.Select(1, 0, True)
            NextStep3But.IsEnabled = True
        End If

        ' Each scale step is 1% of the current area or total storage, stored as a whole number.
        ' Example: an area of 12,345 gives a step of 123.
        For X = 0 To Grows
            If StorageIndex = 0 Then
                PondScaleIncr(X) = Cnt(StorageIndex, X, Rno) * 0.01
            ElseIf StorageIndex = 3 Then
                PondScaleIncr(X) = Ts(StorageIndex, X, Rno) * 0.01
            End If
        Next
        ImScaling = False
        ButScalePondUp.Visibility = Visibility.Visible
        ButScalePondDn.Visibility = Visibility.Visible
    End Sub

    Public Sub FillPondTable()

        Dim numrows As Integer

        ' Every cell is blanked first so rows from a longer earlier table do not stay on screen.
        numrows = PondContoursGrid.Rows.Count - 1
        For X = 0 To numrows
            For Y = 0 To PondContoursGrid.Columns.Count - 1
                PondContoursGrid(X, Y) = ""
            Next
        Next

        For X = 0 To Grows
            ' The table ends at the first row with zero elevation.
            If Elev(StorageIndex, X, Rno) = 0 Then Exit For
            If StorageIndex = 2 And UGByManuf(Rno) = True Then
                ' Stage for manufacturer chambers is shown multiplied by InchesPerFt, with no
                ' decimals in metric and one decimal otherwise.
                If GoMetric = True Then PondContoursGrid(X, 0) = Format(Stg(StorageIndex, X, Rno) * InchesPerFt, "0")
                If GoMetric = False Then PondContoursGrid(X, 0) = Format(Stg(StorageIndex, X, Rno) * InchesPerFt, "0.0")
            Else
                PondContoursGrid(X, 0) = Format(Stg(StorageIndex, X, Rno), UnitFormat)
            End If
            PondContoursGrid(X, 1) = Format(Elev(StorageIndex, X, Rno), UnitFormat)
            If (StorageIndex = 2 And UGEncasement(Rno) = False) Or StorageIndex = 3 Then
                PondContoursGrid(X, 2) = "n/a"
            Else
                PondContoursGrid(X, 2) = Format(Cnt(StorageIndex, X, Rno), "#,##0")
            End If
            PondContoursGrid(X, 3) = Format(Ins(StorageIndex, X, Rno), FormatVol(Ins(StorageIndex, X, Rno)))
            PondContoursGrid(X, 4) = Format(Ts(StorageIndex, X, Rno), FormatVol(Ts(StorageIndex, X, Rno)))
        Next

        PondContoursGrid.Columns(PondContoursGrid.Columns.Count - 1).MinWidth = 20
        PondContoursGrid.Columns(PondContoursGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

    End Sub

    ''' <summary>
    ''' Gives the input tip for a row of the current storage type's entry panel. Row 0 gets Nothing;
    ''' a row with no tip gets an empty string.
    ''' </summary>
    Public Function GetTipsStorage(Row As Integer) As String

        Dim TipsStorage As String = ""

        Select Case StorageIndex
            Case 0
                Select Case Row
                    Case 0
                        TipsStorage = Nothing
                    Case 1
                        TipsStorage = "Selected storage type is Contours."
                        If StorageType(StorageIndex, Rno) = False Then TipsStorage += " Start by entering the Bottom Elevation."
                    Case 2 : TipsStorage = "Enter the elevation for the first or lowest contour. Note: Contours must be above existing Trapezoid or UG Chamber storage types."
                    Case 3 : TipsStorage = "Enter the clear voids in percent."
                    Case 4 : TipsStorage = "Select the volume calculation method."
                End Select
            Case 1
                Select Case Row
                    Case 0
                        TipsStorage = Nothing
                    Case 1
                        TipsStorage = "Selected storage type is Trapezoid."
                        If StorageType(StorageIndex, Rno) = False Then TipsStorage += " Start by entering the Bottom Elevation."
                    Case 2 : TipsStorage = "Enter the elevation of the trapezoid bottom. Note: Trapezoids will automatically be inserted below any existing Contour or Manual storage types."
                    Case 3 : TipsStorage = "Enter the bottom length in feet."
                    Case 4 : TipsStorage = "Enter the bottom width in feet."
                    Case 5 : TipsStorage = "Enter the side slope as z:1, (z-horiz. to 1-foot vert)."
                    Case 6 : TipsStorage = "Enter the total depth of the basin."
                    Case 7 : TipsStorage = "Enter the clear voids in percent."
                End Select
            Case 2
                Select Case Row
                    Case 0
                        TipsStorage = Nothing
                    Case 1
                        TipsStorage = "Selected storage type is Underground Chambers."
                        If StorageType(StorageIndex, Rno) = False Then TipsStorage += " Start by entering the Downstream Invert Elevation."
                    Case 2 : TipsStorage = "Enter the downstream invert elevation of the chamber. Note: UG Chambers will automatically be inserted below any existing Contour or Manual storage types."
                    Case 3 : TipsStorage = "Enter the chamber height in feet."
                    Case 4 : TipsStorage = "Select the chamber shape."
                    Case 5 : TipsStorage = "Enter the chamber width in feet."
                    Case 6 : TipsStorage = "Enter the length of the chamber barrel. If using multiple chambers, enter single barrel length."
                    Case 7 : TipsStorage = "Enter the total number of chamber barrels."
                    Case 8 : TipsStorage = "Enter the slope of the chamber(s) in percent."
                    Case 9 : TipsStorage = "Will headers or manifolds be used to connect adjacent barrels?"
                    Case 10 : TipsStorage = "Are these chambers embedded in a stone encasement?"
                    Case 11 : TipsStorage = "Enter the elevation of the encasement bottom. Must be equal to or below the chamber invert elevation."
                    Case 12 : TipsStorage = "Enter the encasement width in feet. Must be greater than or equal to chamber Span."
                    Case 13 : TipsStorage = "Enter the encasement depth in feet."
                    Case 14 : TipsStorage = "Enter the clear voids in percent."
                End Select
            Case 3
                Select Case Row
                    Case 0
                        TipsStorage = Nothing
                    Case 1
                        TipsStorage = "Selected storage type is Manual Entry."
                        If StorageType(StorageIndex, Rno) = False Then TipsStorage += " Start by entering the Bottom Elevation."
                    Case 2 : TipsStorage = "Enter the elevation for the first or lowest storage value. Note: Manual storages must be above existing Trapezoid or UG Chamber storage types."
                End Select
        End Select
        Return TipsStorage

    End Function

#End Region

#Region "Post-Processing Subs"

    ''' <summary>
    ''' Merges the four storage types into one curve ordered by bottom elevation, with table rows
    ''' every 10 points and nine interpolated points between them.
    ''' </summary>
    Public Sub ComputeIntermediate()

        Dim ElevArray(3) As Single
        Dim SortIndex(3) As Integer
        Dim changey As Single

        For X = 0 To 3
            ElevArray(X) = Elev(X, 0, Rno)
        Next

        ' Sorting the bottom elevations lets the types be stacked from lowest to highest.
        Array.Sort(ElevArray)
        For Y = 0 To 3
            For X = 0 To 3
                If Elev(X, 0, Rno) = ElevArray(Y) Then SortIndex(Y) = X
            Next
        Next

        For X = 0 To PondPts
            Acst(X, Rno) = 0!
            Ele(X, Rno) = 0!
            Inst(X, Rno) = 0!
            Cta(X, Rno) = 0!
            Stag(X, Rno) = 0!
        Next
        CurrentTopOfPond(Rno) = 0!

        Dim i, Pt As Integer
        Dim AcstT, StagT As Single
        Dim cs, ct As Single
        ' Pt starts at -10 so the first row written lands on point 0.
        i = 0 : Pt = -10 : AcstT = 0! : StagT = 0!

        For Y = 0 To 3
            i = SortIndex(Y)
            If StorageType(i, Rno) = True Then
                For X = 0 To Grows
                    Pt += 10
                    ' Stage and total storage are offset by the totals of the types already
                    ' stacked below.
                    Stag(Pt, Rno) = Stg(i, X, Rno) + StagT
                    Ele(Pt, Rno) = Elev(i, X, Rno)
                    Cta(Pt, Rno) = Cnt(i, X, Rno)
                    Inst(Pt, Rno) = Ins(i, X, Rno)
                    Acst(Pt, Rno) = Ts(i, X, Rno) + AcstT
                    If Stg(i, X, Rno) = 0! And X > 0 Then
                        ' A zero stage on the row after the last valid one marks the end of the
                        ' curve for the checks below.
                        Stag(Pt, Rno) = 0!
                        Exit For
                    End If
                Next
                ' Pt is stepped back so the next type's row 0 overwrites the top row of this one,
                ' since both share that level.
                If X > Grows Then
                    AcstT = Acst(Pt, Rno)
                    StagT = Stag(Pt, Rno)
                    Pt -= 10
                Else
                    ' Pt first backs up from the blank row to the last valid row to read the
                    ' running totals.
                    Pt -= 10
                    AcstT = Acst(Pt, Rno)
                    StagT = Stag(Pt, Rno)
                    Pt -= 10
                End If
            End If
        Next

        ' Stage must rise between table rows; the first row that does not ends the curve and
        ' everything after it is cleared.
        For X = 10 To PondPts Step 10
            ct = Stag(X, Rno) - Stag(X - 10, Rno)
            If ct <= 0 Then
                ' The message is skipped for the normal zero row that ends the table.
                If Stag(X, Rno) > 0! And Stag(X - 10, Rno) > 0 Then
                    MessageBox.Show("Invalid Stage values exist. Please correct.", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
                For Y = X - 9 To PondPts
                    Stag(Y, Rno) = 0!
                    Ele(Y, Rno) = 0!
                    Acst(Y, Rno) = 0!
                    Inst(Y, Rno) = 0!
                Next
                Exit For
            End If
            cs = Acst(X, Rno) - Acst(X - 10, Rno)
            ' Example: stages 0 and 1.0 with storages 0 and 500 give steps of 0.1 and 50 on each
            ' of the nine points between.
            changey = ct / 10!
            cs = cs / 10!
            For Y = X - 9 To X - 1
                Acst(Y, Rno) = Acst(Y - 1, Rno) + cs
                Ele(Y, Rno) = Ele(Y - 1, Rno) + changey
                Stag(Y, Rno) = Stag(Y - 1, Rno) + changey
            Next
        Next

        ' Only table rows are checked; the interpolated points between lie within their range.
        For X = 0 To PondPts Step 10
            If Ele(X, Rno) > CurrentTopOfPond(Rno) Then CurrentTopOfPond(Rno) = Ele(X, Rno)
        Next

        ComputeStageTarget()

    End Sub

    ''' <summary>
    ''' Builds the trapezoid table from bottom length, width, side slope z:1, depth and voids, in
    ''' Grows equal depth steps.
    ''' </summary>
    Public Sub CalcBBSSStorage()

        Dim Hincr, R1 As Single

        Hincr = 0!
        X1 = 0! : X2 = 0! : Y1 = 0! : Y2 = 0!

        Hincr = BtmDepth(Rno) / Grows

        Cnt(StorageIndex, 0, Rno) = BtmLength(Rno) * BtmWidth(Rno)
        Elev(StorageIndex, 0, Rno) = BtmBtmElev(Rno)

        For X = 1 To Grows
            ' Each side grows by z per unit of rise on both ends, so the plan size adds 2 * z * h.
            X1 = BtmLength(Rno) + 2 * X * Hincr * BtmSS(Rno)
            Y1 = BtmWidth(Rno) + 2 * X * Hincr * BtmSS(Rno)
            Cnt(StorageIndex, X, Rno) = X1 * Y1

            Ts(StorageIndex, X, Rno) = BtmLength(Rno) * BtmWidth(Rno) * X
            ' A zero or negative bottom length or width stops the table here.
            If Ts(StorageIndex, X, Rno) <= 0! Then Exit Sub

            R1 = X * Hincr
            ' Volume of a basin with z:1 sides to depth h is L*W*h + (L+W)*z*h^2 + 4/3*z^2*h^3.
            ' Example: L=10, W=5, z=2, h=1 gives 50 + 30 + 5.33 = 85.33 before voids.
            Ts(StorageIndex, X, Rno) = BtmLength(Rno) * BtmWidth(Rno) * R1 + (BtmLength(Rno) + BtmWidth(Rno)) * BtmSS(Rno) * R1 ^ 2
            Ts(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) + 1.3333 * BtmSS(Rno) ^ 2 * R1 ^ 3
            Ts(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) * BtmVoids(Rno) * 0.01

            Ins(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) - Ts(StorageIndex, X - 1, Rno)
            Stg(StorageIndex, X, Rno) = Stg(StorageIndex, X - 1, Rno) + Hincr
            Elev(StorageIndex, X, Rno) = Elev(StorageIndex, 0, Rno) + Stg(StorageIndex, X, Rno)
        Next

    End Sub

#End Region

End Class
