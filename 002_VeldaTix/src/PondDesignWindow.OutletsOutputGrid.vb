' Builds an unbound, read-only FlexGrid table of pond outlet results for the Rno entry, with one
' row per stage point and one column group per outlet kind. SetupOutletsOutputGrid first lays out
' the columns in a fixed order: stage, elevation, storage, culverts, one riser, orifices, weirs,
' perforations, user flow, exfiltration, total flow, drain time and a spacer. Each column has a
' two-row header holding a name and a unit. It then fills each row by reading the first four
' letters of each column's top header to pick the result array to show. The header texts written
' during layout and the labels tested during filling must therefore stay in step.
Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Public Sub SetupOutletsOutputGrid()

        ' Detaching any data source leaves the grid unbound, so columns and rows can be added by
        ' hand; the four Clear calls drop the layout of an earlier call so repeated calls don't
        ' stack columns.
        OutletsOutputGrid.ItemsSource = Nothing

        OutletsOutputGrid.RowHeaders.Rows.Clear()
        OutletsOutputGrid.ColumnHeaders.Columns.Clear()
        OutletsOutputGrid.Rows.Clear()
        OutletsOutputGrid.Columns.Clear()

        ' The first row-header column is indexed, not added, so it must already exist; it is
        ' narrowed to 20 and right aligned.
        With OutletsOutputGrid.RowHeaders
            .Columns(0).Width = New System.Windows.GridLength(20)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With

        ' W is the default column width; C holds the index of the last column added, and each
        ' group below increments it before adding, so C and the new column's index always agree.
        Dim W As Integer = 60
        Dim C As Integer = 0
        'Elev, stag, storage
        For X = 0 To 2
            OutletsOutputGrid.Columns.Add(New C1.WPF.FlexGrid.Column())
            OutletsOutputGrid.Columns(X).Width = New System.Windows.GridLength(W)
            OutletsOutputGrid.Columns(X).HorizontalAlignment = HorizontalAlignment.Center
            OutletsOutputGrid.Columns(X).IsReadOnly = True
        Next
        'add headers
        OutletsOutputGrid.ColumnHeaders.Rows(0).Height = "30"
        OutletsOutputGrid.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center

        OutletsOutputGrid.ColumnHeaders(0, 0) = "Stage"
        OutletsOutputGrid.ColumnHeaders(0, 1) = "Elev"
        OutletsOutputGrid.ColumnHeaders(0, 2) = "Storage"

        ' Row 1 of the column headers is indexed without being added, so the header area must
        ' already hold at least two rows: names on row 0, units on row 1.
        OutletsOutputGrid.ColumnHeaders.Rows(1).Height = "30"
        OutletsOutputGrid.ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center

        OutletsOutputGrid.ColumnHeaders(1, 0) = "(" & UnitFeet & ")"
        OutletsOutputGrid.ColumnHeaders(1, 1) = "(" & UnitFeet & ")"
        OutletsOutputGrid.ColumnHeaders(1, 2) = "(" & UnitVol & ")"

        C = 2

        ' The name row is marked mergeable so adjacent cells with equal text, such as the two
        ' "Culvert" cells of a Q/velocity pair, can show as one heading.
        OutletsOutputGrid.ColumnHeaders.Rows(0).AllowMerging = True

        'culverts Q with velocities
        For X = 1 To MaxOutlets
            ' Each active culvert gets two adjacent columns, Q then velocity, both titled
            ' "Culvert"; the fill loop relies on this pairing to alternate with Flip1.
            If ActiveCulv(X, Rno) And CulvType(X, Rno) = "Culvert" Then
                C = C + 1
                OutletsOutputGrid.Columns.Add(New C1.WPF.FlexGrid.Column())
                OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(W)
                OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
                OutletsOutputGrid.Columns(C).IsReadOnly = True
                OutletsOutputGrid.ColumnHeaders(0, C) = CulvType(X, Rno)
                OutletsOutputGrid.ColumnHeaders(1, C) = "(" & UnitQ & ")"
                C = C + 1

                OutletsOutputGrid.Columns.Add(New C1.WPF.FlexGrid.Column())
                OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(W)
                OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
                OutletsOutputGrid.Columns(C).IsReadOnly = True
                OutletsOutputGrid.ColumnHeaders(0, C) = CulvType(X, Rno)
                OutletsOutputGrid.ColumnHeaders(1, C) = "(" & UnitVel & ")"

            End If
        Next

        'riser
        For X = 1 To MaxOutlets
            ' Exit For stops at the first active riser, so at most one Riser column appears even
            ' if several slots are risers.
            If ActiveWeir(X, Rno) And WType(X, Rno) = "Riser" Then
                C = C + 1
                OutletsOutputGrid.Columns.Add(New C1.WPF.FlexGrid.Column())
                OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(W)
                OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
                OutletsOutputGrid.Columns(C).IsReadOnly = True
                OutletsOutputGrid.ColumnHeaders(0, C) = WType(X, Rno)
                OutletsOutputGrid.ColumnHeaders(1, C) = "(" & UnitQ & ")"
                Exit For
            End If
        Next

        'orifice
        For X = 1 To MaxOutlets
            If ActiveCulv(X, Rno) And CulvType(X, Rno) = "Orifice" Then
                C = C + 1
                OutletsOutputGrid.Columns.Add(New C1.WPF.FlexGrid.Column())
                OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(W)
                OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
                OutletsOutputGrid.Columns(C).IsReadOnly = True
                ' The title carries X - 1, e.g. slot 3 becomes "Orifice 2"; the fill loop reads
                ' the digits back and adds 1 to recover slot 3.
                OutletsOutputGrid.ColumnHeaders(0, C) = CulvType(X, Rno) & " " & (X - 1).ToString
                OutletsOutputGrid.ColumnHeaders(1, C) = "(" & UnitQ & ")"
            End If
        Next

        'weir other than riser
        For X = 1 To MaxOutlets
            ' Every active weir with a set type other than Riser gets a Q column titled "Weir n"
            ' with n = X - 1.
            If ActiveWeir(X, Rno) And WType(X, Rno) <> "Riser" And WType(X, Rno) <> Nothing Then
                C = C + 1
                OutletsOutputGrid.Columns.Add(New C1.WPF.FlexGrid.Column())
                OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(W)
                OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
                OutletsOutputGrid.Columns(C).IsReadOnly = True
                OutletsOutputGrid.ColumnHeaders(0, C) = "Weir " & (X - 1).ToString
                OutletsOutputGrid.ColumnHeaders(1, C) = "(" & UnitQ & ")"

                ' Only these three types, with WSM False, get a second velocity column; the fill
                ' loop repeats this exact test to know whether the next Weir column is a velocity,
                ' so both tests must change together.
                If (WType(X, Rno) = "Rectangular" Or WType(X, Rno) = "Cipoletti" Or WType(X, Rno) = "Broad Crested") And WSM(X, Rno) = False Then
                    C = C + 1
                    OutletsOutputGrid.Columns.Add(New C1.WPF.FlexGrid.Column())
                    OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(W)
                    OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
                    OutletsOutputGrid.Columns(C).IsReadOnly = True
                    OutletsOutputGrid.ColumnHeaders(0, C) = "Weir " & (X - 1).ToString
                    OutletsOutputGrid.ColumnHeaders(1, C) = "(" & UnitVel & ")"

                End If

            End If
        Next

        'perf
        For X = 1 To MaxOutlets
            If ActiveCulv(X, Rno) And CulvType(X, Rno) = "Perf" Then
                C = C + 1
                OutletsOutputGrid.Columns.Add(New C1.WPF.FlexGrid.Column())
                OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(W)
                OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
                OutletsOutputGrid.Columns(C).IsReadOnly = True
                OutletsOutputGrid.ColumnHeaders(0, C) = CulvType(X, Rno)
                OutletsOutputGrid.ColumnHeaders(1, C) = "(" & UnitQ & ")"
            End If
        Next

        'known Q
        For X = 1 To PondPts
            ' One "User" column is added if any point from 1 to PondPts has a positive known flow;
            ' Exit For keeps it to one.
            If KnownQ(X, Rno) > 0 Then
                C = C + 1
                OutletsOutputGrid.Columns.Add(New C1.WPF.FlexGrid.Column())
                OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(W)
                OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
                OutletsOutputGrid.Columns(C).IsReadOnly = True
                OutletsOutputGrid.ColumnHeaders(0, C) = "User"
                OutletsOutputGrid.ColumnHeaders(1, C) = "(" & UnitQ & ")"
                Exit For
            End If
        Next

        'exfil
        If ExfilRate(Rno) <> 0 Then
            C = C + 1
            OutletsOutputGrid.Columns.Add(New C1.WPF.FlexGrid.Column())
            OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(W)
            OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
            OutletsOutputGrid.Columns(C).IsReadOnly = True
            OutletsOutputGrid.ColumnHeaders(0, C) = "Exfil"
            OutletsOutputGrid.ColumnHeaders(1, C) = "(" & UnitQ & ")"
        End If

        'total Q
        C = C + 1
        OutletsOutputGrid.Columns.Add(New C1.WPF.FlexGrid.Column())
        OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(W)
        OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
        OutletsOutputGrid.Columns(C).IsReadOnly = True
        OutletsOutputGrid.ColumnHeaders(0, C) = "Total Q"
        OutletsOutputGrid.ColumnHeaders(1, C) = "(" & UnitQ & ")"

        'drain time
        C = C + 1
        OutletsOutputGrid.Columns.Add(New C1.WPF.FlexGrid.Column())
        ' The drain time column is 10 wider than the others.
        OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(W + 10)
        OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
        OutletsOutputGrid.Columns(C).IsReadOnly = True
        OutletsOutputGrid.ColumnHeaders(0, C) = "Drain Time"
        OutletsOutputGrid.ColumnHeaders(1, C) = "(hrs)"
        ' A last column with no header is added as a spacer; it gets star width at the end to take
        ' up leftover space.
        C = C + 1
        OutletsOutputGrid.Columns.Add(New C1.WPF.FlexGrid.Column())
        OutletsOutputGrid.Columns(C).Width = New System.Windows.GridLength(W)
        OutletsOutputGrid.Columns(C).HorizontalAlignment = HorizontalAlignment.Center
        OutletsOutputGrid.Columns(C).IsReadOnly = True

        ' Row 0 is added first, then one row per pond point with positive elevation and storage,
        ' so RowPt ends equal to the count of such points and the grid has RowPt + 1 rows; e.g. 5
        ' qualifying points give rows 0 to 5.
        OutletsOutputGrid.Rows.Clear()
        OutletsOutputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
        Dim RowPt As Integer = 0
        For X = 1 To PondPts
            If Ele(X, Rno) > 0 And Acst(X, Rno) > 0 Then
                OutletsOutputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
                RowPt = RowPt + 1
                OutletsOutputGrid.Rows(RowPt - 1).Height = "28"
                OutletsOutputGrid.Rows(RowPt).Height = "28"
            End If
        Next

        ' Flip1 and Flip2 tell whether the next Culvert or two-column Weir cell holds Q (0) or
        ' velocity (1).
        Dim Flip1, Flip2 As Integer
        Dim Out, OutT As String
        Dim OutNo As Integer
        ' Rows are filled from array indices 0 through RowPt in order, whichever points qualified
        ' in the count above.
        For X = 0 To RowPt

            ' Both toggles restart per row so each row's first culvert and weir cells hold Q.
            Flip1 = 0 : Flip2 = 0

            OutletsOutputGrid(X, 0) = Format(Stag(X, Rno), UnitFormat)
            OutletsOutputGrid(X, 1) = Format(Ele(X, Rno), UnitFormat)
            ' Storage uses FormatVol on its own value to pick its format.
            OutletsOutputGrid(X, 2) = Format(Acst(X, Rno), FormatVol(Acst(X, Rno)))
            ' The loop runs up to C - 2, so the Total Q header is read too but matches no case;
            ' its cell is written after the loop.
            For Y = 3 To C - 2
                'first determine if it is a culvert, weir etc based on 4 alphas of header text
                Out = OutletsOutputGrid.ColumnHeaders(0, Y)
                ' Column kind comes from the first four letters of the top header, e.g. "Orifice
                ' 2" gives "Orif".
                OutT = Microsoft.VisualBasic.Left(Out, 4)
                Select Case OutT

                    Case "Culv"
                        ' Every Culvert column reads outlet slot 1, and Flip1 alternates between
                        ' the Q cell with its flow regime and the velocity cell.
                        OutNo = 1
                        If Flip1 = 0 Then
                            OutletsOutputGrid(X, Y) = Format(QCulv(X, OutNo, Rno), FormatQ(QCulv(X, OutNo, Rno))) & " " & Regime(X, OutNo, Rno)
                            Flip1 = 1
                        Else
                            OutletsOutputGrid(X, Y) = Format(VelCulv(X, OutNo, Rno), UnitFormat)
                            Flip1 = 0
                        End If
                    Case "Rise"
                        ' The riser column always reads weir slot 1.
                        OutNo = 1
                        OutletsOutputGrid(X, Y) = Format(QWeir(X, OutNo, Rno), FormatQ(QWeir(X, OutNo, Rno))) & " " & WeirRegime(X, OutNo, Rno)
                    Case "Orif"
                        ' "Orifice " is eight characters, so Mid from position 9 yields the
                        ' number; "Orifice 2" gives Val 2 and slot 3.
                        OutNo = Val(Mid(Out, 9)) + 1
                        OutletsOutputGrid(X, Y) = Format(QCulv(X, OutNo, Rno), FormatQ(QCulv(X, OutNo, Rno)))
                    Case "Weir"
                        ' "Weir " is five characters, so the number starts at position 6; "Weir 0"
                        ' maps back to slot 1.
                        OutNo = Val(Mid(Out, 6)) + 1
                        If (WType(OutNo, Rno) = "Rectangular" Or WType(OutNo, Rno) = "Cipoletti" Or WType(OutNo, Rno) = "Broad Crested") And WSM(OutNo, Rno) = False Then
                            If Flip2 = 0 Then
                                OutletsOutputGrid(X, Y) = Format(QWeir(X, OutNo, Rno), FormatQ(QWeir(X, OutNo, Rno))) & " " & WeirRegime(X, OutNo, Rno)
                                Flip2 = 1
                            Else
                                OutletsOutputGrid(X, Y) = Format(VelWeir(X, OutNo, Rno), UnitFormat)
                                Flip2 = 0
                            End If
                        Else
                            ' Single-column weirs reset Flip2 so a following two-column weir
                            ' starts with its Q cell.
                            OutletsOutputGrid(X, Y) = Format(QWeir(X, OutNo, Rno), FormatQ(QWeir(X, OutNo, Rno))) & " " & WeirRegime(X, OutNo, Rno)
                            Flip2 = 0
                        End If
                    Case "Perf"
                        ' Every Perf column reads slot MaxOutlets.
                        OutNo = MaxOutlets
                        OutletsOutputGrid(X, Y) = Format(QCulv(X, OutNo, Rno), FormatQ(QCulv(X, OutNo, Rno)))
                    Case "User"
                        OutletsOutputGrid(X, Y) = Format(KnownQ(X, Rno), FormatQ(KnownQ(X, Rno)))
                    Case "Exfi"
                        OutletsOutputGrid(X, Y) = Format(QExfil(X, Rno), FormatQ(QExfil(X, Rno)))

                End Select
            Next
            ' Total flow and drain time are written by position into the two columns before the
            ' spacer.
            OutletsOutputGrid(X, C - 2) = Format(Dis(X, Rno), FormatQ(Dis(X, Rno)))
            OutletsOutputGrid(X, C - 1) = Format(DrawDnTm(X, Rno), UnitFormat)
        Next
        ' The spacer column takes the remaining width through star sizing but never shrinks below
        ' 20.
        OutletsOutputGrid.Columns(OutletsOutputGrid.Columns.Count - 1).MinWidth = 20
        OutletsOutputGrid.Columns(OutletsOutputGrid.Columns.Count - 1).Width = New System.Windows.GridLength(1, System.Windows.GridUnitType.Star)

    End Sub

End Class
