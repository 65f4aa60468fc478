' Builds and shows the pond storage tables for the current storage type (StorageIndex) and pond
' (Rno). FillPondTable writes stage, elevation, area or count, incremental volume and total volume
' into the contours grid. GetTipsStorage supplies tooltip text for each row of the storage inputs.
' CalcBBSSStorage fills the per-type arrays for a sloped-side rectangular basin.
' ComputeIntermediate stacks the enabled storage types by bottom elevation into a table ten times
' denser, then calls ComputeStageTarget. The methods share fields such as StorageIndex, Rno,
' Grows, X and Y and arrays indexed by storage type, point and pond, so StorageIndex and Rno must
' be set before any call.
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Markup

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Public Sub FillPondTable()

    'Sub to fill the Pond Contours FlexGrid after it is loaded
        Dim lRow As Integer = PondContoursGrid.Rows.Count - 1
        ' Blank every cell first so rows left over from a longer earlier table do not stay
        ' visible.
        X = 0
        Do While X <= lRow
            For Y = 0 To PondContoursGrid.Columns.Count - 1
                PondContoursGrid(X, Y) = " "
            Next Y
            X = X + 1
        Loop

        ' Grows is the last point index. The first row whose elevation is exactly 0 ends the
        ' listing, and the rows after it stay blank.
        Dim End_x As Integer = Grows
        X = 0
        Do While X <= End_x
            If Elev(StorageIndex, X, Rno) = 0 Then Exit Do
            ' For manufacturer-defined underground chambers the stage column is multiplied by
            ' InchesPerFt. It shows no decimals when GoMetric is set and one decimal otherwise.
            If StorageIndex = 2 And UGByManuf(Rno) Then
                If GoMetric Then
                    PondContoursGrid(X, 0) = Format((Stg(StorageIndex, X, Rno) * InchesPerFt), "0")
                Else
                    PondContoursGrid(X, 0) = Format(Stg(StorageIndex, X, Rno) * InchesPerFt, "0.0")
                End If
            Else
                PondContoursGrid(X, 0) = Format(Stg(StorageIndex, X, Rno), UnitFormat)
            End If
            PondContoursGrid(X, 1) = Format(Elev(StorageIndex, X, Rno), UnitFormat)
            ' Column 2 has no meaning for unencased chambers or for manual entry (index 3), so it
            ' shows n/a instead of a number.
            If (StorageIndex = 2 And UGEncasement(Rno) = False) Or StorageIndex = 3 Then
                PondContoursGrid(X, 2) = "n/a"
            Else
                PondContoursGrid(X, 2) = Format(Cnt(StorageIndex, X, Rno), "#,##0")
            End If
            ' FormatVol chooses the format string from each value, so volume cells in the same
            ' column can show different precision.
            PondContoursGrid(X, 3) = Format(Ins(StorageIndex, X, Rno), FormatVol(Ins(StorageIndex, X, Rno)))
            PondContoursGrid(X, 4) = Format(Ts(StorageIndex, X, Rno), FormatVol(Ts(StorageIndex, X, Rno)))
            X = X + 1
        Loop
        ' The last column stretches to fill the remaining width but is never narrower than 20.
        PondContoursGrid.Columns(PondContoursGrid.Columns.Count - 1).MinWidth = 20
        PondContoursGrid.Columns(PondContoursGrid.Columns.Count - 1).Width = New System.Windows.GridLength(1, System.Windows.GridUnitType.Star)
    End Sub

    ''' <summary>
    ''' Returns tooltip text for one row of the current storage type's inputs. Row 0 gives Nothing,
    ''' and row 1 adds a hint on where to start while that type's StorageType flag is False. Any row
    ''' not listed returns an empty string.
    ''' </summary>
    Public Function GetTipsStorage(ByVal Row As Integer) As String

        ' Sub to set the ToolTips text for the various Pond Storage Cells
        Dim TooltipsText As String = ""

        Select Case StorageIndex
            Case 0     'Contours
                Select Case Row
                    Case 0
                        TooltipsText = Nothing
                    Case 1
                        TooltipsText = "Selected storage type is Contours."
                        If StorageType(StorageIndex, Rno) = False Then
                            TooltipsText = TooltipsText & " Start by entering the Bottom Elevation."
                        End If
                    Case 2
                        TooltipsText = "Enter the elevation for the first or lowest contour. Note: Contours must be above existing Trapezoid or UG Chamber storage types."
                    Case 3
                        TooltipsText = "Enter the clear voids in percent."
                    Case 4
                        TooltipsText = "Select the volume calculation method."
                End Select
            Case 1     ' Trapezoid
                Select Case Row
                    Case 0
                        TooltipsText = Nothing
                    Case 1
                        TooltipsText = "Selected storage type is Trapezoid."
                        If StorageType(StorageIndex, Rno) = False Then
                            TooltipsText = TooltipsText & " Start by entering the Bottom Elevation."
                        End If
                    Case 2
                        TooltipsText = "Enter the elevation of the trapezoid bottom. Note: Trapezoids will automatically be inserted below any existing Contour or Manual storage types."
                    Case 3
                        TooltipsText = "Enter the bottom length in feet."
                    Case 4
                        TooltipsText = "Enter the bottom width in feet."
                    Case 5
                        TooltipsText = "Enter the side slope as z:1, (z-horiz. to 1-foot vert)."
                    Case 6
                        TooltipsText = "Enter the total depth of the basin."
                    Case 7
                        TooltipsText = "Enter the clear voids in percent."
                End Select
            Case 2     'UG Chambers
                Select Case Row
                    Case 0
                        TooltipsText = Nothing
                    Case 1
                        TooltipsText = "Selected storage type is Underground Chambers."
                        If StorageType(StorageIndex, Rno) = False Then
                            TooltipsText = TooltipsText & " Start by entering the Downstream Invert Elevation."
                        End If
                    Case 2
                        TooltipsText = "Enter the downstream invert elevation of the chamber. Note: UG Chambers will automatically be inserted below any existing Contour or Manual storage types."
                    Case 3
                        TooltipsText = "Enter the chamber height in feet."
                    Case 4
                        TooltipsText = "Select the chamber shape."
                    Case 5
                        TooltipsText = "Enter the chamber width in feet."
                    Case 6
                        TooltipsText = "Enter the length of the chamber barrel. If using multiple chambers, enter single barrel length."
                    Case 7
                        TooltipsText = "Enter the total number of chamber barrels."
                    Case 8
                        TooltipsText = "Enter the slope of the chamber(s) in percent."
                    Case 9
                        TooltipsText = "Will headers or manifolds be used to connect adjacent barrels?"
                    Case 10
                        TooltipsText = "Are these chambers embedded in a stone encasement?"
                    Case 11
                        TooltipsText = "Enter the elevation of the encasement bottom. Must be equal to or below the chamber invert elevation."
                    Case 12
                        TooltipsText = "Enter the encasement width in feet. Must be greater than or equal to chamber Span."
                    Case 13
                        TooltipsText = "Enter the encasement depth in feet."
                    Case 14
                        TooltipsText = "Enter the clear voids in percent."
                End Select
            Case 3     ' Manual Entry
                Select Case Row
                    Case 0
                        TooltipsText = Nothing
                    Case 1
                        TooltipsText = "Selected storage type is Manual Entry."
                        If StorageType(StorageIndex, Rno) = False Then
                            TooltipsText = TooltipsText & " Start by entering the Bottom Elevation."
                        End If
                    Case 2
                        TooltipsText = "Enter the elevation for the first or lowest storage value. Note: Manual storages must be above existing Trapezoid or UG Chamber storage types."
                End Select
        End Select
        Return TooltipsText

    End Function

    Public Sub ComputeIntermediate()
        'Sub that computes an Intermediate Pond Table for Reporting given Input Pond Table
        'Storage types are taken in order of their bottom elevations
        ' Volumes are based on Input table
        Dim sortedElevs(3) As Single
        ' Point 0 of each of the four storage types holds that type's bottom elevation.
        For X = 0 To 3
            sortedElevs(X) = Elev(X, 0, Rno)
        Next X
        Array.Sort(sortedElevs)     ' put lowest Pond bottom first

        Dim ctransorteds(3) As Integer
        Dim usedTypes(3) As Boolean
        ' Maps each sorted position back to a type index. usedTypes stops two types with equal
        ' bottoms from mapping to the same type; on a tie the lower type index comes first. Types
        ' whose StorageType flag is False still take a position but are skipped below.
        For Y = 0 To 3
            For X = 0 To 3
                If Elev(X, 0, Rno) = sortedElevs(Y) And Not usedTypes(X) Then
                    ctransorteds(Y) = X
                    usedTypes(X) = True
                    Exit For
                End If
            Next X
        Next Y
        Dim ctransorted As Integer
        Dim ptxms As Integer
        Dim Strt As Single      'Storage Start for interpolation
        Dim Start As Single     'Volume start for interpolation
        Dim DS As Single        ' difference in stage
        Dim DA As Single        ' difference in Area
        Dim IncS As Single
        Dim IncA As Single

        'Re-Initialize Intermediate Pond Table Variable
        X = 0
        Do While X <= PondPts
            Stag(X, Rno) = 0
            Acst(X, Rno) = 0
            Ele(X, Rno) = 0
            Inst(X, Rno) = 0
            Cta(X, Rno) = 0
            X = X + 1
        Loop

        CurrentTopOfPond(Rno) = 0
        ctransorted = 0
        ' Starting at -10 puts the first base point in slot 0. Base points then fill every tenth
        ' slot, leaving nine slots between them for interpolation.
        ptxms = -10
        Start = 0
        Strt = 0
        For Y = 0 To 3           'loop thru Pond types in transform order
            ctransorted = ctransorteds(Y)
            If StorageType(ctransorted, Rno) = True Then
                Dim endx As Integer = Grows
                X = 0

                Do While X <= endx    'loop thru base points and fill intermediate table
                    ptxms = ptxms + 10
                    ' Strt and Start hold the top stage and total volume of the type placed
                    ' before. Each type's stages and volumes therefore stack on the running
                    ' totals, while elevations are copied unchanged.
                    Stag(ptxms, Rno) = Stg(ctransorted, X, Rno) + Strt
                    Ele(ptxms, Rno) = Elev(ctransorted, X, Rno)
                    Cta(ptxms, Rno) = Cnt(ctransorted, X, Rno)
                    Inst(ptxms, Rno) = Ins(ctransorted, X, Rno)
                    Acst(ptxms, Rno) = Ts(ctransorted, X, Rno) + Start
                    ' A zero stage after the first point ends this type's data. Its slot keeps
                    ' stage 0 so the interpolation pass below sees a drop there and stops.
                    If Stg(ctransorted, X, Rno) = 0 And X > 0 Then
                        Stag(ptxms, Rno) = 0
                        Exit Do
                    End If
                    X = X + 1           ' make sure last old index is incremented by 1
                Loop

                ' When all Grows+1 points were read, ptxms sits on the top point. Its stage and
                ' volume become the offsets, and ptxms steps back so the next type's bottom point
                ' overwrites this slot.
                If X > Grows Then         'check to see if we need to use the last point for 'next sections lower storage
                    Start = Acst(ptxms, Rno)
                    Strt = Stag(ptxms, Rno)
                    ptxms = ptxms - 10
                Else
                    ' An early exit left ptxms on the zero end slot, so step back to the last
                    ' valid point, read the offsets there, then step back again. Example: valid
                    ' slots 0–30 with the zero at 40 take offsets from slot 30, and the next type
                    ' writes from slot 30.
                    ptxms = ptxms - 10
                    Start = Acst(ptxms, Rno)
                    Strt = Stag(ptxms, Rno)
                    ptxms = ptxms - 10
                End If                      'ended check for old points deleted by previous loop

            End If
        Next Y


        'Fill the intermediate stages and volumes between the base points
        For X = 10 To PondPts Step 10
            ' A stage that does not increase ends the table. The error message appears only when
            ' both stages are positive, because a zero stage is the normal end marker. Slots from
            ' X-9 on are cleared, so slot X-10 stays as the last point.
            DS = Stag(X, Rno) - Stag((X - 10), Rno)
            If DS <= 0 Then
                If Stag(X, Rno) > 0 And Stag(X - 10, Rno) > 0 Then
                    MessageBox.Show("Invalid Stage values exist. Please correct.", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
                For Y = X - 9 To PondPts
                    Stag(Y, Rno) = 0
                    Ele(Y, Rno) = 0
                    Acst(Y, Rno) = 0
                    Inst(Y, Rno) = 0
                Next Y
                Exit For
            End If
            DA = Acst(X, Rno) - Acst((X - 10), Rno)
            ' Fills the nine slots in tenths. Example: stages 0 and 2 with volumes 0 and 500 give
            ' slot 1 = 0.2 and 50, and slot 9 = 1.8 and 450. Elevation rises by the same step as
            ' stage, and Cta and Inst stay only on base slots.
            IncS = DS / 10
            IncA = DA / 10
            For Y = X - 9 To X - 1
                Stag(Y, Rno) = Stag(Y - 1, Rno) + IncS
                Acst(Y, Rno) = Acst(Y - 1, Rno) + IncA
                Ele(Y, Rno) = Ele(Y - 1, Rno) + IncS
            Next Y
        Next X

        'check for highest Elevation in this reformated pond table
        For X = 0 To PondPts Step 10
            ' Only base slots are checked, since interpolated elevations lie between their
            ' neighbours.
            If Ele(X, Rno) > CurrentTopOfPond(Rno) Then
                CurrentTopOfPond(Rno) = Ele(X, Rno)
            End If
        Next X

        ComputeStageTarget()        'Compute Stage-Target action values (since we didn't use readpond here)

    End Sub
    ''' <summary>
    ''' Fills the arrays of the current StorageIndex and Rno for a rectangular basin whose sides
    ''' slope out BtmSS horizontal per unit of rise. It makes Grows equal steps up to BtmDepth, each
    ''' with area, cumulative volume after voids, incremental volume and elevation. Row 0 gets only
    ''' area and elevation here, and its stored stage and volume are used as they stand.
    ''' </summary>
    Public Sub CalcBBSSStorage()
        'Compute the Bottom Box Side Slope storage mass curve
        Dim dvolincr As Single
        Dim dvoltemp As Single
        X1 = 0.0
        X2 = 0.0
        Y1 = 0.0
        Y2 = 0.0
        dvolincr = 0.0
        ' Stage step per row; a depth of 2 with Grows of 10 gives 0.2.
        dvolincr = BtmDepth(Rno) / Grows        'height increment
        Cnt(StorageIndex, 0, Rno) = BtmLength(Rno) * BtmWidth(Rno)          'Set the Area of the first row
        Elev(StorageIndex, 0, Rno) = BtmBtmElev(Rno)
        For X = 1 To Grows      'dont forget this loop is off by one and X =0 for Btm storage done above
            ' Each side moves out by slope times height, so length and width each grow by twice
            ' that.
            X1 = BtmLength(Rno) + 2 * X * dvolincr * BtmSS(Rno)
            Y1 = BtmWidth(Rno) + 2 * X * dvolincr * BtmSS(Rno)
            Cnt(StorageIndex, X, Rno) = X1 * Y1        'Stage-Area Width x Length for bottom elev area at this stage
            ' This temporary value only stops the loop when the bottom area is zero or negative;
            ' it is overwritten below.
            Ts(StorageIndex, X, Rno) = BtmLength(Rno) * BtmWidth(Rno) * X

            If Ts(StorageIndex, X, Rno) <= 0 Then
                Exit Sub
            End If
            dvoltemp = X * dvolincr       'incremented elevation (height)
            ' Volume of a sloped rectangular basin at height h is LWh + (L+W)zh² + (4/3)z²h³, with
            ' 1.3333 standing for 4/3. Example: L=10, W=5, z=3 and h=0.2 give 10 + 1.8 + 0.096 =
            ' 11.896.
            Ts(StorageIndex, X, Rno) = (BtmLength(Rno) * BtmWidth(Rno)) * dvoltemp + (BtmLength(Rno) + BtmWidth(Rno)) * BtmSS(Rno) * dvoltemp ^ 2
            Ts(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) + 1.3333 * BtmSS(Rno) ^ 2 * dvoltemp ^ 3
            Ts(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno)

            ' BtmVoids is a percent, so 40 keeps 40% of the volume: 11.896 becomes 4.7584.
            Ts(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) * BtmVoids(Rno) * 0.01    'apply voids to total

            ' Incremental volume is the difference between two consecutive cumulative totals, so
            ' it relies on row X-1 already being filled.
            Ins(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) - Ts(StorageIndex, X - 1, Rno)
            Stg(StorageIndex, X, Rno) = Stg(StorageIndex, X - 1, Rno) + dvolincr
            Elev(StorageIndex, X, Rno) = Elev(StorageIndex, 0, Rno) + Stg(StorageIndex, X, Rno)
        Next X

    End Sub
End Class
