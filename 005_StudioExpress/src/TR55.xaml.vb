Imports C1.WPF.FlexGrid

''' <summary>
''' TR-55 travel time of hydrograph HyNo: up to three sheet, shallow concentrated and channel flow
''' segments (columns A to C). OK stores the segments and sets TimeOfConcentration(HyNo) to their
''' total, worked out as BuildTR55Work reports it.
''' </summary>
Public Class TR55

    ''' <summary>
    ''' Loads the TR-55 segments of hydrograph HyNo into a three-column grid, one column per
    ''' segment, with rows for sheet, shallow concentrated and channel flow inputs and read-only
    ''' travel-time rows. ComputeTc reads the grid text through Val, writes each segment's times
    ''' into rows 5, 9, 15 and 16, and returns the sum over all columns. It runs after loading,
    ''' after each cell edit and after Clear, so the time rows follow the inputs. OK copies the grid
    ''' back into the shared per-hydrograph arrays and stores the total; Close discards edits.
    ''' </summary>
    Private Sub TR55_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Title = "TR-55 Time of Concentration - " & HyId(HyNo) & " (" & MyOrigin & ")"
        For X = 1 To 3
            TR55Grid.Columns.Add(New Column())
            TR55Grid.Columns(X - 1).Width = New GridLength(90)
        Next
        TR55Grid.ColumnHeaders(0, 0) = "A" : TR55Grid.ColumnHeaders(0, 1) = "B" : TR55Grid.ColumnHeaders(0, 2) = "C"
        ' Rows 5, 9, 15 and 16 show the travel times and are not typed in.
        Dim Heads() As String = {"Sheet: description", "Manning's n-value", "Flow length (" & UnitFeet & ", " & Format(MaxSheetDist, "0") & " max)",
            "Two-yr 24-hr rain (" & UnitIn & ")", "Land slope (%)", "Sheet flow time (min)",
            "Shallow: flow length (" & UnitFeet & ")", "Watercourse slope (%)", "Surface (Paved/Unpaved)", "Shallow flow time (min)",
            "Channel: area (" & UnitArea & ")", "Wetted perimeter (" & UnitFeet & ")", "Channel slope (%)", "Manning's n-value",
            "Flow length (" & UnitFeet & ")", "Channel flow time (min)", "Total Tc (min)"}
        TR55Grid.RowHeaders.Columns(0).Width = New GridLength(210)
        For R = 0 To Heads.Length - 1
            TR55Grid.Rows.Add(New Row())
            TR55Grid.RowHeaders(R, 0) = Heads(R)
        Next
        For Each R In {5, 9, 15, 16}
            TR55Grid.Rows(R).IsReadOnly = True
        Next
        ' Column C shows segment X = C + 1 of the shared arrays, and OK writes back with the same
        ' mapping.
        For X = 1 To 3
            Dim C As Integer = X - 1
            TR55Grid(0, C) = SheetDescr(HyNo, X)
            TR55Grid(1, C) = Format(SheetNv(HyNo, X), "0.000")
            TR55Grid(2, C) = Format(SheetFl(HyNo, X), UnitFormat)
            TR55Grid(3, C) = Format(SheetPrecip(HyNo, X), PrecipFormat)
            TR55Grid(4, C) = Format(SheetSlope(HyNo, X), "0.00")
            TR55Grid(6, C) = Format(ShallowFl(HyNo, X), UnitFormat)
            TR55Grid(7, C) = Format(ShallowSlope(HyNo, X), "0.00")
            ' A blank stored surface shows as Paved, which is also what ComputeTc assumes for any
            ' text but Unpaved.
            TR55Grid(8, C) = If(ShallowSurface(HyNo, X) = "", "Paved", ShallowSurface(HyNo, X))
            TR55Grid(10, C) = Format(ChannelArea(HyNo, X), UnitFormat)
            TR55Grid(11, C) = Format(ChannelWp(HyNo, X), UnitFormat)
            TR55Grid(12, C) = Format(ChannelSlope(HyNo, X), "0.00")
            TR55Grid(13, C) = Format(ChannelNv(HyNo, X), "0.000")
            TR55Grid(14, C) = Format(ChannelFl(HyNo, X), UnitFormat)
        Next
        ComputeTc()
    End Sub

    ''' <summary>
    ''' Travel times of each segment from the grid, as BuildTR55Work reports them; returns the
    ''' total Tc in minutes.
    ''' </summary>
    Private Function ComputeTc() As Single
        Dim Tc As Single = 0
        For C = 0 To 2
            ' Sheet flow is limited to MaxSheetDist.
            Dim L As Single = Val(TR55Grid(2, C))
            ' The capped length is written back to the grid, so OK stores the capped value rather
            ' than the typed one.
            If MaxSheetDist > 0 And L > MaxSheetDist Then L = MaxSheetDist : TR55Grid(2, C) = Format(L, UnitFormat)
            Dim P2 As Single = Val(TR55Grid(3, C)), S As Single = Val(TR55Grid(4, C))
            Dim Ts As Single = 0, Tsh As Single = 0, Tch As Single = 0, V As Single, Rh As Single = 0
            ' The equation gives hours, times 60 for minutes; n 0.15, length 100, P2 3 and slope
            ' 2% give about 0.169 h, or 10.1 minutes. A zero n or length yields zero time.
            If P2 > 0 And S > 0 Then Ts = CSng(0.007 * (Val(TR55Grid(1, C)) * L) ^ 0.8 / (P2 ^ 0.5 * (S / 100) ^ 0.4)) * 60
            S = Val(TR55Grid(7, C))
            If CStr(TR55Grid(8, C)) = "Unpaved" Then V = CSng(16.1345 * (S / 100) ^ 0.5) Else V = CSng(20.3282 * (S / 100) ^ 0.5)
            ' Length over 60 times the velocity gives minutes; paved at 4% gives V about 4.07, so
            ' a length of 500 takes about 2.05 minutes.
            If V > 0 Then Tsh = Val(TR55Grid(6, C)) / (60 * V)
            If Val(TR55Grid(11, C)) > 0 Then Rh = Val(TR55Grid(10, C)) / Val(TR55Grid(11, C))
            ' V is reset so the shallow velocity is not reused for the channel when channel inputs
            ' are blank.
            V = 0
            ' Rh is area over wetted perimeter; a zero perimeter or n leaves V and the channel
            ' time at 0.
            If Rh > 0 And Val(TR55Grid(13, C)) > 0 Then V = CSng(1.49 * Rh ^ 0.67 * (Val(TR55Grid(12, C)) / 100) ^ 0.5) / Val(TR55Grid(13, C))
            If V > 0 Then Tch = Val(TR55Grid(14, C)) / (60 * V)
            TR55Grid(5, C) = Format(Ts, "0.00")
            TR55Grid(9, C) = Format(Tsh, "0.00")
            TR55Grid(15, C) = Format(Tch, "0.00")
            TR55Grid(16, C) = Format(Ts + Tsh + Tch, "0.00")
            Tc += Ts + Tsh + Tch
        Next
        Return Tc
    End Function

    Private Sub TR55Grid_CellEditEnded(sender As Object, e As CellEditEventArgs) Handles TR55Grid.CellEditEnded
        ComputeTc()
    End Sub

    Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click
        ' ComputeTc runs first so the capped sheet length is in row 2 before it is stored.
        TimeOfConcentration(HyNo) = ComputeTc()
        For X = 1 To 3
            Dim C As Integer = X - 1
            SheetDescr(HyNo, X) = CStr(TR55Grid(0, C))
            SheetNv(HyNo, X) = Val(TR55Grid(1, C))
            SheetFl(HyNo, X) = Val(TR55Grid(2, C))
            SheetPrecip(HyNo, X) = Val(TR55Grid(3, C))
            SheetSlope(HyNo, X) = Val(TR55Grid(4, C))
            ShallowFl(HyNo, X) = Val(TR55Grid(6, C))
            ShallowSlope(HyNo, X) = Val(TR55Grid(7, C))
            ' The surface is stored only as Unpaved or Paved, so any other text becomes Paved.
            ShallowSurface(HyNo, X) = If(CStr(TR55Grid(8, C)) = "Unpaved", "Unpaved", "Paved")
            ChannelArea(HyNo, X) = Val(TR55Grid(10, C))
            ChannelWp(HyNo, X) = Val(TR55Grid(11, C))
            ChannelSlope(HyNo, X) = Val(TR55Grid(12, C))
            ChannelNv(HyNo, X) = Val(TR55Grid(13, C))
            ChannelFl(HyNo, X) = Val(TR55Grid(14, C))
        Next
        HyCurrentCalc(HyNo) = False
        INeedSaved = True
        ' Setting DialogResult closes a window shown with ShowDialog and returns True to the
        ' caller.
        DialogResult = True
    End Sub

    Private Sub ClearBut_Click(sender As Object, e As RoutedEventArgs) Handles ClearBut.Click
        ' Only the grid is blanked; the stored segments change on OK.
        For R = 0 To 14
            For C = 0 To 2
                ' Time rows 5 and 9 are skipped and rows 15 and 16 lie outside the loop; ComputeTc
                ' then rewrites all four as zeros, with the blank surface counted as Paved.
                If R <> 5 And R <> 9 Then TR55Grid(R, C) = ""
            Next
        Next
        ComputeTc()
    End Sub

    Private Sub CloseBut_Click(sender As Object, e As RoutedEventArgs) Handles CloseBut.Click
        ' DialogResult stays unset, so the stored segments and Tc keep their earlier values.
        Close()
    End Sub

End Class
