' Stand-in: the published tables of these rainfall distributions (FDOT, SFWMD, Austin zones 1 and 2, NJDEP water
' quality storm) cannot be had here. Each loader sizes its array as FLStorms and AustinStorms read it and leaves it at
' zero, and NJDEP clears its storm, so these distributions give no rainfall until their tables are filled in.
Partial Module StormMod

#Region "Distribution tables (stand-in)"

    ' FLStorms reads StmDur * 60 / Tincr + 1 points: 6-minute steps, 30-minute steps for the 72 h FDOT storm.
    Public Sub LoadFLDOT1Data()
        ReDim FLDOT1Data(10)
    End Sub

    Public Sub LoadFLDOT2Data()
        ReDim FLDOT2Data(20)
    End Sub

    Public Sub LoadFLDOT4Data()
        ReDim FLDOT4Data(40)
    End Sub

    Public Sub LoadFLDOT8Data()
        ReDim FLDOT8Data(80)
    End Sub

    Public Sub LoadFLDOT24Data()
        ReDim FLDOT24Data(240)
    End Sub

    Public Sub LoadFLDOT72Data()
        ReDim FLDOT72Data(144)
    End Sub

    Public Sub LoadSFWMD72Data()
        ReDim SFWMD72Data(720)
    End Sub

    Public Sub LoadAustin24Data(ByVal Zone As Integer)
        If Zone = 1 Then
            ReDim AustinZ1Data(1440)
        Else
            ReDim AustinZ2Data(1440)
        End If
    End Sub

    Public Sub NJDEP()
        For Y = 0 To Idf
            For X = 0 To Pts
                Pt(StormIndex, X, Y) = 0
                Pr(StormIndex, X, Y) = 0
            Next X
        Next Y
    End Sub

#End Region

End Module
