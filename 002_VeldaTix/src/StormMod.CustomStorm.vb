' Resamples stored cumulative curves onto the current time step Dur by linear interpolation, then
' builds scaled storm columns. CustomStorm clears columns 1 to Idf and calls
' ConvertCustomTimeInterval when the stored step StmTI differs from Dur. It then multiplies the
' column-0 curve by Precip for each column. Both converters place each new point's time X*Dur
' inside the old interval that contains it.
Option Strict Off
Option Explicit On
Imports C1.WPF.FlexGrid
Imports HydrologyMod
Imports System.Math

Partial Module StormMod

    Private Sub ConvertCustomTimeInterval()
        Dim nPoints As Integer = Pts
        Dim NewCom, OldCom As Single
        Dim TmpPt(nPoints) As Single
        Dim PtDiff, YDiff As Single

        Dim TT As Integer = Dur
        ' Nothing to resample when the stored step already equals Dur.
        If TT = StmTI(StormIndex) Then Exit Sub

        Dim OT As Integer = StmTI(StormIndex)
        StmTI(StormIndex) = 0

        For Y = 1 To nPoints
            OldCom = Y * OT
            PtDiff = Pt(StormIndex, Y, 0) - Pt(StormIndex, Y - 1, 0)
            For X = 1 To nPoints
                NewCom = X * TT
                ' New point X falls inside old step Y's span; e.g. OT=10, TT=5, Y=1 gives X=1
                ' midway between Pt(0) and Pt(1), and X=2 equal to Pt(1).
                If NewCom > OldCom - OT And NewCom <= OldCom Then
                    YDiff = NewCom - (OldCom - OT)
                    TmpPt(X) = Pt(StormIndex, Y - 1, 0) + ((PtDiff / OT) * YDiff)
                End If
            Next
            ' Stops once the old curve reaches 1, so any later TmpPt entries stay zero.
            If Pt(StormIndex, Y, 0) >= 1 Then Exit For
        Next

        For X = 3 To nPoints
            ' At the first zero after two positive values, a 1 is written there or one point
            ' earlier, depending on whether the earlier point's time lies before OldCom.
            If TmpPt(X) = 0 And TmpPt(X - 1) > 0 And TmpPt(X - 2) > 0 Then
                If (X - 1) * TT < OldCom Then
                    TmpPt(X) = 1 : Exit For
                Else
                    TmpPt(X - 1) = 1 : Exit For
                End If
            End If
        Next

        For X = 1 To nPoints
            Pt(StormIndex, X, 0) = TmpPt(X)
            ' Increments are rebuilt from the resampled cumulative values.
            Pr(StormIndex, X, 0) = Pt(StormIndex, X, 0) - Pt(StormIndex, X - 1, 0)
        Next

        StmTI(StormIndex) = TT

    End Sub

    Public Sub ConvertHydTimeInterval(ByVal OldTime As Integer, ByVal FI As Integer)
        Dim nPoints As Integer = Pts
        Dim NewCom, OldCom As Single
        Dim TmpHyd(nPoints) As Single
        Dim HydDiff, YDiff As Single

        For Y = 1 To nPoints
            OldCom = Y * OldTime
            HydDiff = Hyd(Y, HNo, FI) - Hyd(Y - 1, HNo, FI)
            For X = 1 To nPoints
                NewCom = X * Dur
                If NewCom > OldCom - OldTime And NewCom <= OldCom Then
                    YDiff = NewCom - (OldCom - OldTime)
                    TmpHyd(X) = (Hyd(Y - 1, HNo, FI) + ((HydDiff / OldTime) * YDiff))
                End If
            Next
        Next

        ' Index 0 is never interpolated, so flow at index 0 is kept.
        For X = 1 To nPoints
            Hyd(X, HNo, FI) = TmpHyd(X)
        Next

    End Sub

    Public Sub CustomStorm()

        For Y = 1 To Idf
            For X = 0 To Pts
                Pt(StormIndex, X, Y) = 0
                Pr(StormIndex, X, Y) = 0
            Next
        Next

        If StmTI(StormIndex) > 0 And StmTI(StormIndex) <> Dur Then
            ConvertCustomTimeInterval()
            INeedSaved.CustomStormFile = True
        End If

        For Y = 1 To Idf
            ' Number of points covering the storm; e.g. StmDur=24 and Dur=15 gives 24*60/15 = 96.
            Dim StmDurArrayIndex As Integer = StmDur(StormIndex) * 60 / Dur
            For X = 1 To StmDurArrayIndex
                Pt(StormIndex, X, Y) = Pt(StormIndex, X, 0) * Precip(StormIndex, Y)
                Pr(StormIndex, X, Y) = Pt(StormIndex, X, Y) - Pt(StormIndex, X - 1, Y)
            Next
        Next

    End Sub

End Module
