Imports System.Windows
Imports System.Windows.Media
Imports C1.WPF.C1Chart

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Converts a volume to a stage above Ele(0) by linear interpolation in Acst and Ele. With Acst
    ''' 1000 and 3000 at Ele 101 and 102, and Ele(0) = 100, a volume of 2000 gives 1.5. A volume of
    ''' zero or less returns 0.
    ''' </summary>
    Function GetFSPStageOld(ByVal fspvol As Single) As Single

        'Rno is set before calling this functions
        Dim jvol, dj, datop As Single

        If fspvol > 0 Then

            For X = 1 To PondPts
                ' This stops at the first row whose volume exceeds fspvol. The segment used is
                ' from row X-1 to row X.
                If Acst(X, Rno) > fspvol Then Exit For
            Next X

            ' When no row exceeds fspvol, the last segment is used, so the result is extrapolated
            ' past the table.
            If X > PondPts Then X = PondPts 'should not ever happen but just in case

            'need to convert vol to elev
            dj = Acst(X, Rno) - Acst(X - 1, Rno)
            datop = Ele(X, Rno) - Ele(X - 1, Rno)
            ' A flat or falling volume segment would divide by zero or less, so the upper
            ' elevation is taken instead.
            If dj > 0 Then
                jvol = datop * (fspvol - Acst(X - 1, Rno)) / dj + Ele(X - 1, Rno)
            Else
                jvol = Ele(X, Rno)
            End If

            jvol = jvol - Ele(0, Rno)

            Return jvol

        Else
            Return 0
        End If

    End Function
    ''' <summary>
    ''' Converts a discharge to an elevation by linear interpolation in Dis and Ele. Unlike the
    ''' volume version, Ele(0) is not subtracted. With Dis 2 and 6 at Ele 101 and 103, Q = 4 gives
    ''' 102. Q of zero or less returns 0, which is not an elevation.
    ''' </summary>
    Function GetElevatTargetQ(ByVal Q As Single) As Single

        If Q > 0 Then

            Dim ddis, dj As Single

            For X = 1 To PondPts
                If Dis(X, Rno) > Q Then Exit For 'pond stage elev table
            Next

            ' When no row exceeds Q, the last segment is used, so larger flows are extrapolated.
            If X > PondPts Then X = PondPts 'should not ever happen but just in case

            ddis = Dis(X, Rno) - Dis(X - 1, Rno)
            dj = Ele(X, Rno) - Ele(X - 1, Rno)
            If ddis > 0 Then
                Return dj * (Q - Dis(X - 1, Rno)) / ddis + Ele(X - 1, Rno)
            Else
                Return Ele(X, Rno)

            End If

        Else
            Return 0
        End If

    End Function

End Class
