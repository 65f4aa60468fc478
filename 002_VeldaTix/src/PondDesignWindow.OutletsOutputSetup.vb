' Builds an unbound, read-only FlexGrid that tabulates pond outlet results for the record selected
' by Rno, one row per stage. The first pass adds columns in a fixed order: stage, elevation and
' storage, then culverts, the first riser, orifices, weirs, perforated outlets, user flow,
' exfiltration, total flow, drain time and an unlabeled filler column. Each header gets a name in
' header row 0 and a unit in header row 1. A second pass adds rows and fills each cell by reading
' back the first four letters of the column's row-0 header to pick which result array to show. The
' last column index C and last row index R are then handed to two further grid setup methods.
Imports System.Windows
Imports C1.WPF.FlexGrid
Partial Public Class PondDesignWindow
    Inherits Window

    ''' <summary>
    ''' Must be re-run whenever the outlet set or results change, because columns exist only for
    ''' outlets active at call time.
    ''' </summary>
    Public Sub SetupOutletsOutputGrid()
        ' Detaching the source and clearing every row and column lets repeated calls rebuild the
        ' layout from nothing instead of appending to the previous one.
        Me.OutletsOutputGrid.ItemsSource = Nothing
        Me.OutletsOutputGrid.RowHeaders.Rows.Clear()
        Me.OutletsOutputGrid.ColumnHeaders.Columns.Clear()
        Me.OutletsOutputGrid.Rows.Clear()
        Me.OutletsOutputGrid.Columns.Clear()
        With Me.OutletsOutputGrid.RowHeaders
            .Columns(0).Width = New System.Windows.GridLength(20.0R)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With
        ' Shared width for every data column; only Drain Time is widened, by 10.
        Dim TmpColW As Integer = 60
        Dim C As Integer = 0
        Dim S As String
        Dim St As String
        ' Adds the three fixed columns at indices 0, 1 and 2.
        X = 0
        Do
            Me.OutletsOutputGrid.Columns.Add(New c1.WPF.FlexGrid.Column)
            Me.OutletsOutputGrid.Columns(X).Width = New System.Windows.GridLength(TmpColW)
            Me.OutletsOutputGrid.Columns(X).HorizontalAlignment = HorizontalAlignment.Center
            Me.OutletsOutputGrid.Columns(X).IsReadOnly = True
            X += 1
        Loop While X <= 2
        ' Row 0 carries the name that the fill loop later parses, and row 1 carries the unit in
        ' brackets.
        Me.OutletsOutputGrid.ColumnHeaders.Rows(0).Height = 30.0#
        Me.OutletsOutputGrid.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        Me.OutletsOutputGrid.ColumnHeaders(0, 0) = "Stage"
        Me.OutletsOutputGrid.ColumnHeaders(0, 1) = "Elev"
        Me.OutletsOutputGrid.ColumnHeaders(0, 2) = "Storage"
        Me.OutletsOutputGrid.ColumnHeaders.Rows(1).Height = 30.0#
        Me.OutletsOutputGrid.ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
        Me.OutletsOutputGrid.ColumnHeaders(1, 0) = "(" & UnitFeet & ")"
        Me.OutletsOutputGrid.ColumnHeaders(1, 1) = "(" & UnitFeet & ")"
        Me.OutletsOutputGrid.ColumnHeaders(1, 2) = "(" & UnitVol & ")"
        ' From here C always holds the index of the most recently added column.
        C = 2
        ' Lets neighbouring equal names merge, so a culvert's flow and velocity columns, both
        ' titled "Culvert", appear under one heading.
        Me.OutletsOutputGrid.ColumnHeaders.Rows(0).AllowMerging = True
        ' Each active outlet of type "Culvert" gets two adjacent columns, flow then velocity, in
        ' that order; the fill loop's k toggle depends on this pairing.
        For X = 1 To MaxOutlets
            If ActiveCulv(X, Rno) = True And CulvType(X, Rno) = "Culvert" Then
                C += 1
                Me.OutletsOutputGrid.Columns.Add(New c1.WPF.FlexGrid.Column)
                Me.OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(TmpColW)
                Me.OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
                Me.OutletsOutputGrid.Columns(C).IsReadOnly = True
                Me.OutletsOutputGrid.ColumnHeaders(0, C) = CulvType(X, Rno)
                Me.OutletsOutputGrid.ColumnHeaders(1, C) = ("(" & UnitQ & ")")
                C += 1
                Me.OutletsOutputGrid.Columns.Add(New c1.WPF.FlexGrid.Column)
                Me.OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(TmpColW)
                Me.OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
                Me.OutletsOutputGrid.Columns(C).IsReadOnly = True
                Me.OutletsOutputGrid.ColumnHeaders(0, C) = CulvType(X, Rno)
                Me.OutletsOutputGrid.ColumnHeaders(1, C) = ("(" & UnitVel & ")")
            End If
        Next X
        ' Exit For stops after the first active riser, so at most one riser column is made.
        For X = 1 To MaxOutlets
            If ActiveWeir(X, Rno) = True And WType(X, Rno) = "Riser" Then
                C += 1
                Me.OutletsOutputGrid.Columns.Add(New c1.WPF.FlexGrid.Column)
                Me.OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(TmpColW)
                Me.OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
                Me.OutletsOutputGrid.Columns(C).IsReadOnly = True
                Me.OutletsOutputGrid.ColumnHeaders(0, C) = WType(X, Rno)
                Me.OutletsOutputGrid.ColumnHeaders(1, C) = ("(" & UnitQ & ")")
                Exit For
            End If
        Next X
        ' The label number is X - 1, so outlet 3 becomes "Orifice 2"; the fill loop adds the 1
        ' back.
        For X = 1 To MaxOutlets
            If ActiveCulv(X, Rno) = True And CulvType(X, Rno) = "Orifice" Then
                C += 1
                Me.OutletsOutputGrid.Columns.Add(New c1.WPF.FlexGrid.Column)
                Me.OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(TmpColW)
                Me.OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
                Me.OutletsOutputGrid.Columns(C).IsReadOnly = True
                Me.OutletsOutputGrid.ColumnHeaders(0, C) = CulvType(X, Rno) & " " & (X - 1).ToString
                Me.OutletsOutputGrid.ColumnHeaders(1, C) = ("(" & UnitQ & ")")
            End If
        Next X
        ' Weirs of any named type other than "Riser" get a flow column labelled "Weir " plus X -
        ' 1.
        For X = 1 To MaxOutlets
            If ActiveWeir(X, Rno) = True And WType(X, Rno) <> "Riser" And
                 WType(X, Rno) <> vbNullString Then
                C += 1
                Me.OutletsOutputGrid.Columns.Add(New c1.WPF.FlexGrid.Column)
                Me.OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(TmpColW)
                Me.OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
                Me.OutletsOutputGrid.Columns(C).IsReadOnly = True
                Me.OutletsOutputGrid.ColumnHeaders(0, C) = ("Weir " & (X - 1).ToString)
                Me.OutletsOutputGrid.ColumnHeaders(1, C) = ("(" & UnitQ & ")")
                ' Only these three types, with WSM False, get a second velocity column; the same
                ' test is repeated in the fill loop to decide whether to toggle.
                If (WType(X, Rno) = "Rectangular" Or WType(X, Rno) = "Cipoletti" Or
                     WType(X, Rno) = "Broad Crested") And WSM(X, Rno) = False Then
                    C += 1
                    Me.OutletsOutputGrid.Columns.Add(New c1.WPF.FlexGrid.Column)
                    Me.OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(TmpColW)
                    Me.OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
                    Me.OutletsOutputGrid.Columns(C).IsReadOnly = True
                    Me.OutletsOutputGrid.ColumnHeaders(0, C) = ("Weir " & (X - 1).ToString)
                    Me.OutletsOutputGrid.ColumnHeaders(1, C) = ("(" & UnitVel & ")")
                End If
            End If
        Next X
        For X = 1 To MaxOutlets
            If ActiveCulv(X, Rno) = True And CulvType(X, Rno) = "Perf" Then
                C += 1
                Me.OutletsOutputGrid.Columns.Add(New c1.WPF.FlexGrid.Column)
                Me.OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(TmpColW)
                Me.OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
                Me.OutletsOutputGrid.Columns(C).IsReadOnly = True
                Me.OutletsOutputGrid.ColumnHeaders(0, C) = CulvType(X, Rno)
                Me.OutletsOutputGrid.ColumnHeaders(1, C) = ("(" & UnitQ & ")")
            End If
        Next X
        ' One "User" column is added if any stage point has a positive known flow, then the search
        ' stops.
        For X = 1 To PondPts
            If KnownQ(X, Rno) > 0.0! Then
                C += 1
                Me.OutletsOutputGrid.Columns.Add(New c1.WPF.FlexGrid.Column)
                Me.OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(TmpColW)
                Me.OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
                Me.OutletsOutputGrid.Columns(C).IsReadOnly = True
                Me.OutletsOutputGrid.ColumnHeaders(0, C) = "User"
                Me.OutletsOutputGrid.ColumnHeaders(1, C) = ("(" & UnitQ & ")")
                Exit For
            End If
        Next X
        ' Appears only when the exfiltration rate is nonzero, negative rates included.
        If ExfilRate(Rno) <> 0! Then
            C += 1
            Me.OutletsOutputGrid.Columns.Add(New c1.WPF.FlexGrid.Column)
            Me.OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(TmpColW)
            Me.OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
            Me.OutletsOutputGrid.Columns(C).IsReadOnly = True
            Me.OutletsOutputGrid.ColumnHeaders(0, C) = "Exfil"
            Me.OutletsOutputGrid.ColumnHeaders(1, C) = ("(" & UnitQ & ")")
        End If

        ' After this block, Total Q sits at C - 2, Drain Time at C - 1 and the filler column at C,
        ' which is how the fill loop addresses them.
        C += 1
        Me.OutletsOutputGrid.Columns.Add(New c1.WPF.FlexGrid.Column)
        Me.OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(TmpColW)
        Me.OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
        Me.OutletsOutputGrid.Columns(C).IsReadOnly = True
        Me.OutletsOutputGrid.ColumnHeaders(0, C) = "Total Q"
        Me.OutletsOutputGrid.ColumnHeaders(1, C) = ("(" & UnitQ & ")")

        C += 1
        Me.OutletsOutputGrid.Columns.Add(New c1.WPF.FlexGrid.Column)
        Me.OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(TmpColW + 10)
        Me.OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
        Me.OutletsOutputGrid.Columns(C).IsReadOnly = True
        Me.OutletsOutputGrid.ColumnHeaders(0, C) = "Drain Time"
        Me.OutletsOutputGrid.ColumnHeaders(1, C) = ("(hrs)")

        ' Filler column with no header; it is stretched to take the remaining width after filling.
        C += 1
        Me.OutletsOutputGrid.Columns.Add(New c1.WPF.FlexGrid.Column)
        Me.OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(TmpColW)
        Me.OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
        Me.OutletsOutputGrid.Columns(C).IsReadOnly = True


        Me.OutletsOutputGrid.Rows.Clear()
        ' Row 0 is added unconditionally, so the grid always has at least one row even if no stage
        ' point qualifies.
        Me.OutletsOutputGrid.Rows.Add(New c1.WPF.FlexGrid.Row)

        Dim R As Integer = 0
        ' R counts points whose elevation and storage are both positive, and the grid ends with
        ' rows 0 to R.
        For X = 1 To PondPts
            If Ele(X, Rno) > 0.0! And Acst(X, Rno) > 0.0! Then
                Me.OutletsOutputGrid.Rows.Add(New c1.WPF.FlexGrid.Row)
                R += 1
                Me.OutletsOutputGrid.Rows(R - 1).Height = 28
                Me.OutletsOutputGrid.Rows(R).Height = 28
            End If
        Next X
        Dim WeirIndex As Integer
        ' Grid row X shows data index X of each result array, not the index of the qualifying
        ' point that added the row.
        For X = 0 To R
            ' k and V restart at zero on each row so that the first of each pair of columns shows
            ' flow and the second velocity.
            Dim k As Integer = 0
            Dim V As Integer = 0

            Me.OutletsOutputGrid(X, 0) = Format$(Stag(X, Rno), UnitFormat)
            Me.OutletsOutputGrid(X, 1) = Format$(Ele(X, Rno), UnitFormat)
            Me.OutletsOutputGrid(X, 2) = Format$(Acst(X, Rno), FormatVol(Acst(X, Rno)))

            ' The range stops at C - 2; the "Total Q" header there matches no case and is written
            ' after the loop.
            For Y = 3 To C - 2

                S = (Me.OutletsOutputGrid.ColumnHeaders(0, Y))
                ' Only the first four letters decide the case, e.g. "Culvert" gives "Culv" and
                ' "Weir 4" gives "Weir".
                St = Strings.Left(S, 4)

                Select Case St
                    Case "Culv"
                        ' Every culvert column reads results at outlet index 1, whichever culvert
                        ' created it.
                        WeirIndex = 1
                        If k = 0 Then
                            Me.OutletsOutputGrid(X, Y) = Format$(QCulv(X, WeirIndex, Rno), FormatQ(QCulv(X, WeirIndex, Rno))) & " " & Regime(X, WeirIndex, Rno)
                            k = 1
                        Else
                            Me.OutletsOutputGrid(X, Y) = Format$(VelCulv(X, WeirIndex, Rno), UnitFormat)
                            k = 0
                        End If

                    Case "Rise"
                        WeirIndex = 1
                        Me.OutletsOutputGrid(X, Y) = Format$(QWeir(X, WeirIndex, Rno), FormatQ(QWeir(X, WeirIndex, Rno))) & " " & WeirRegime(X, WeirIndex, Rno)


                    Case "Orif"
                        ' "Orifice " is eight characters, so Mid from position 9 gives the number:
                        ' "Orifice 2" yields 2 + 1 = 3, the outlet that created the column.
                        WeirIndex = Val(Mid(S, 9)) + 1
                        Me.OutletsOutputGrid(X, Y) = Format$(QCulv(X, WeirIndex, Rno), FormatQ(QCulv(X, WeirIndex, Rno)))

                    Case "Weir"
                        ' "Weir " is five characters, so "Weir 4" yields 4 + 1 = 5, recovering the
                        ' outlet index used when the header was built.
                        WeirIndex = Val(Mid(S, 6)) + 1
                        If (WType(WeirIndex, Rno) = "Rectangular" Or WType(WeirIndex, Rno) = "Cipoletti" Or
                             WType(WeirIndex, Rno) = "Broad Crested") And WSM(WeirIndex, Rno) = False Then
                            If V = 0 Then
                                Me.OutletsOutputGrid(X, Y) = Format$(QWeir(X, WeirIndex, Rno), FormatQ(QWeir(X, WeirIndex, Rno))) & " " & WeirRegime(X, WeirIndex, Rno)
                                V = 1
                            Else
                                Me.OutletsOutputGrid(X, Y) = Format$(VelWeir(X, WeirIndex, Rno), UnitFormat)
                                V = 0
                            End If
                        Else
                            Me.OutletsOutputGrid(X, Y) = Format$(QWeir(X, WeirIndex, Rno), FormatQ(QWeir(X, WeirIndex, Rno))) & " " & WeirRegime(X, WeirIndex, Rno)
                            V = 0
                        End If

                    Case "Perf"
                        ' Perforated results are read at the last outlet index.
                        WeirIndex = MaxOutlets
                        Me.OutletsOutputGrid(X, Y) = Format$(QCulv(X, WeirIndex, Rno), FormatQ(QCulv(X, WeirIndex, Rno)))

                    Case "User"
                        Me.OutletsOutputGrid(X, Y) = Format$(KnownQ(X, Rno), FormatQ(KnownQ(X, Rno)))

                    Case "Exfi"
                        Me.OutletsOutputGrid(X, Y) = Format$(QExfil(X, Rno), FormatQ(QExfil(X, Rno)))
                End Select
            Next Y
            ' Total discharge and drain time go to their fixed positions relative to C.
            Me.OutletsOutputGrid(X, C - 2) = Format$(Dis(X, Rno), FormatQ(Dis(X, Rno)))
            Me.OutletsOutputGrid(X, C - 1) = Format$(DrawDnTm(X, Rno), UnitFormat)
        Next X
        Me.OutletsOutputGrid.Columns(Me.OutletsOutputGrid.Columns.Count - 1).MinWidth = 20
        ' A star width makes the filler column absorb any spare horizontal space, with 20 as its
        ' minimum.
        Me.OutletsOutputGrid.Columns(Me.OutletsOutputGrid.Columns.Count - 1).Width = New System.Windows.GridLength(1.0R, System.Windows.GridUnitType.Star)
        ' Both receive the last column index and the last row index, not counts.
        SetupStructurePlotGrid(C, R)
        SetupPlPrPlotGrid(C, R)
    End Sub
End Class
