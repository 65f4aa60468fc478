' Stand-in: the published tables of these rainfall distributions (NRCS MSE3, MSE4, MSE6, NOAA A-D,
' NRCC A-D, CA 1-6, FDOT, SFWMD, Austin zones 1 and 2, NJDEP water quality storm) cannot be had here.
' Each loader sizes its array as NewNRCS, FLStorms and AustinStorms read it and leaves it at zero, and
' NJDEP clears its storm, so these distributions give no rainfall until their tables are filled in.
Partial Module StormMod

#Region "Distribution tables (stand-in)"

    Public Sub LoadMSE3Data()
        ReDim MSE3Data(240)
    End Sub

    Public Sub LoadMSE4Data()
        ReDim MSE4Data(240)
    End Sub

    Public Sub LoadMSE6Data()
        ReDim MSE6Data(240)
    End Sub

    Public Sub LoadNOAA_AData()
        ReDim NOAA_AData(240)
    End Sub

    Public Sub LoadNOAA_BData()
        ReDim NOAA_BData(240)
    End Sub

    Public Sub LoadNOAA_CData()
        ReDim NOAA_CData(240)
    End Sub

    Public Sub LoadNOAA_DData()
        ReDim NOAA_DData(240)
    End Sub

    Public Sub LoadNRCC_AData()
        ReDim NRCC_AData(240)
    End Sub

    Public Sub LoadNRCC_BData()
        ReDim NRCC_BData(240)
    End Sub

    Public Sub LoadNRCC_CData()
        ReDim NRCC_CData(240)
    End Sub

    Public Sub LoadNRCC_DData()
        ReDim NRCC_DData(240)
    End Sub

    Public Sub LoadCA1Data()
        ReDim CA1Data(240)
    End Sub

    Public Sub LoadCA2Data()
        ReDim CA2Data(240)
    End Sub

    Public Sub LoadCA3Data()
        ReDim CA3Data(240)
    End Sub

    Public Sub LoadCA4Data()
        ReDim CA4Data(240)
    End Sub

    Public Sub LoadCA5Data()
        ReDim CA5Data(240)
    End Sub

    Public Sub LoadCA6Data()
        ReDim CA6Data(240)
    End Sub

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
