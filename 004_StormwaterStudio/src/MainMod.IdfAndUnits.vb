' Holds the shared rainfall and unit setup. InitializeUnits fills unit factors, labels, number
' formats and design defaults for metric or imperial work. LoadDefaultIDFData or OpenIDFFile then
' fill the intensity-duration-frequency curve slots in Coefficients, CoeffB, CoeffD, CoeffE,
' CoeffF and Min5 to Min60. Intensity reads those arrays to turn a slot and a concentration time
' into a rainfall intensity, and GetReturnPeriod and GetReturnPeriodIndex convert between slot
' numbers and return-period years. The default curves are multiplied by SIIntensity, so
' InitializeUnits has to run before LoadDefaultIDFData, and a loaded file is refused when its
' metric flag differs from GoMetric.
Partial Module MainMod
    'Public Declarations

    ' Defaults' region


    Public Sub LoadDefaultIDFData()
        'Load the standard defaults

        IdfType = "FHA"
        ' Fills curve slots 1 to 8 and sets slots 6 and 8 to 25 and 100 years through IDFIndex6
        ' and IDFIndex8. Slots 1 and 3 get all-zero coefficients and zero tabulated values, so
        ' Intensity reports them as undefined.
        IDFDevMethod = 1
        IDFChartTitle = "Sample IDF Curves"
        IdfFilename = "SampleIDF.idf"
        IDFIndex6 = 25
        IDFIndex8 = 100

        Coefficients(1) = 1
        CoeffB(1) = 0
        CoeffD(1) = 0
        CoeffE(1) = 0
        CoeffF(1) = 0

        Coefficients(2) = 1
        ' Only B, the intensity scale, is multiplied by SIIntensity. D is added to Tc and E is an
        ' exponent, so neither changes with units.
        CoeffB(2) = 58.12145 * SIIntensity
        CoeffD(2) = 10.3
        CoeffE(2) = 0.8106123
        CoeffF(2) = 0

        Coefficients(3) = 1
        CoeffB(3) = 0
        CoeffD(3) = 0
        CoeffE(3) = 0
        CoeffF(3) = 0

        Coefficients(4) = 1
        CoeffB(4) = 57.14459 * SIIntensity
        CoeffD(4) = 10.3
        CoeffE(4) = 0.754244
        CoeffF(4) = 0

        Coefficients(5) = 1
        CoeffB(5) = 58.87803 * SIIntensity
        CoeffD(5) = 10.3
        CoeffE(5) = 0.7302822
        CoeffF(5) = 0

        Coefficients(6) = 1
        CoeffB(6) = 63.54975 * SIIntensity
        CoeffD(6) = 10.4
        CoeffE(6) = 0.7096595
        CoeffF(6) = 0

        Coefficients(7) = 1
        CoeffB(7) = 67.79652 * SIIntensity
        CoeffD(7) = 10.5
        CoeffE(7) = 0.6985808
        CoeffF(7) = 0

        Coefficients(8) = 1
        CoeffB(8) = 72.20026 * SIIntensity
        CoeffD(8) = 10.6
        CoeffE(8) = 0.6898187
        CoeffF(8) = 0

        ' The tabulated 5, 15, 30 and 60 minute values agree with the formula. For imperial slot
        ' 2, 58.12145 / (5 + 10.3)^0.8106123 is about 6.37, next to Min5(2) = 6.372.
        Min5(1) = 0
        Min15(1) = 0
        Min30(1) = 0
        Min60(1) = 0
        Min5(2) = 6.372 * SIIntensity
        Min15(2) = 4.28 * SIIntensity
        Min30(2) = 2.9044 * SIIntensity
        Min60(2) = 1.85 * SIIntensity
        Min5(3) = 0
        Min15(3) = 0
        Min30(3) = 0
        Min60(3) = 0
        Min5(4) = 7.313808 * SIIntensity
        Min15(4) = 4.90856 * SIIntensity
        Min30(4) = 3.51709 * SIIntensity
        Min60(4) = 2.31164 * SIIntensity
        Min5(5) = 8.036652 * SIIntensity
        Min15(5) = 5.3916 * SIIntensity
        Min30(5) = 3.959383 * SIIntensity
        Min60(5) = 2.637273 * SIIntensity
        Min5(6) = 9.132336 * SIIntensity
        Min15(6) = 6.12436 * SIIntensity
        Min30(6) = 4.603945 * SIIntensity
        Min60(6) = 3.10432 * SIIntensity
        Min5(7) = 9.998412 * SIIntensity
        Min15(7) = 6.70368 * SIIntensity
        Min30(7) = 5.108225 * SIIntensity
        Min60(7) = 3.46815 * SIIntensity
        Min5(8) = 10.86 * SIIntensity
        Min15(8) = 7.28 * SIIntensity
        Min30(8) = 5.6098 * SIIntensity
        Min60(8) = 3.83 * SIIntensity
    End Sub

    Public Function Intensity(ByVal R As Integer, ByVal Tc As Single) As Single
        'Compute the intensity for return period R and concentration time Tc
        'R is the return period index

        Dim LogTc As Single, TcVal As Single
        ' A curve whose B, D and E are all zero counts as undefined and yields 0. CoeffF is not
        ' checked, so a cubic-log curve with only F set also yields 0.
        If CoeffB(R) = 0 And CoeffD(R) = 0 And CoeffE(R) = 0 Then
            Intensity = 0 'means not defined
        Else
            ' Times shorter than MinTc are raised to MinTc before either formula is applied.
            If Tc < MinTc Then TcVal = MinTc Else TcVal = Tc
            Select Case IdfType
                Case "FHA"
                    ' The FHA form is B / (Tc + D)^E. For imperial slot 2 at Tc = 10: 20.3^0.8106
                    ' is about 11.48, and 58.12145 / 11.48 gives about 5.06.
                    Intensity = CoeffB(R) / Math.Pow((TcVal + CoeffD(R)), CoeffE(R))
                Case Else
                    ' Math.Log is already natural, and dividing by the log of 2.718282 (about 1)
                    ' leaves LogTc essentially ln(Tc). Any IdfType other than "FHA" uses this
                    ' cubic polynomial in LogTc, with B as the constant term.
                    LogTc = Math.Log(TcVal) / Math.Log(2.718282)
                    Intensity = CoeffB(R) + CoeffD(R) * LogTc + CoeffE(R) * Math.Pow(LogTc, 2) + CoeffF(R) * Math.Pow(LogTc, 3)
            End Select
        End If
    End Function

    ''' <summary>
    ''' Zero values get an empty format string. All other values get the current UnitFormat, which
    ''' is "0.00" for imperial and "0.000" for metric after InitializeUnits.
    ''' </summary>
    Public Function GetFormat(ByVal var As Single) As String
        If var = 0 Then
            Return ""
        Else
            Return UnitFormat
        End If
    End Function

    ''' <summary>
    ''' Returns UnitFormat in both unit systems; Length does not affect the result.
    ''' </summary>
    Public Function FormatL(ByVal Length As Single) As String
        If GoMetric Then
            Return UnitFormat
        Else
            Return UnitFormat
        End If
    End Function

    ''' <summary>
    ''' Converts a slot number to return-period years as text. Slots 6 and 8 read IDFIndex6 and
    ''' IDFIndex8, which are 25 and 100 unless a file sets them. Slot 0 gives "%", and anything
    ''' outside 0 to 8 gives an empty string.
    ''' </summary>
    Public Function GetReturnPeriod(ByVal RtPd As Integer) As String
        ' retrieve return period element based on index

        Select Case RtPd
            Case 0
                GetReturnPeriod = "%"
            Case 1
                GetReturnPeriod = "1"
            Case 2
                GetReturnPeriod = "2"
            Case 3
                GetReturnPeriod = "3"
            Case 4
                GetReturnPeriod = "5"
            Case 5
                GetReturnPeriod = "10"
            Case 6
                GetReturnPeriod = CStr(IDFIndex6)
            Case 7
                GetReturnPeriod = "50"
            Case 8
                GetReturnPeriod = CStr(IDFIndex8)
            Case Else
                GetReturnPeriod = ""
        End Select

    End Function

    ''' <summary>
    ''' Inverse of GetReturnPeriod: years in, slot out. Cases are tested top-down, so if IDFIndex6
    ''' were set to 5, year 5 would still give slot 4. Unknown years fall back to slot 0, the same
    ''' result as an input of 0.
    ''' </summary>
    Public Function GetReturnPeriodIndex(ByVal RtPd As Integer) As Integer
        ' retrieve index from given value

        Select Case RtPd
            Case 0
                GetReturnPeriodIndex = 0
            Case 1
                GetReturnPeriodIndex = 1
            Case 2
                GetReturnPeriodIndex = 2
            Case 3
                GetReturnPeriodIndex = 3
            Case 5
                GetReturnPeriodIndex = 4
            Case 10
                GetReturnPeriodIndex = 5
            Case IDFIndex6
                GetReturnPeriodIndex = 6
            Case 50
                GetReturnPeriodIndex = 7
            Case IDFIndex8
                GetReturnPeriodIndex = 8
            Case Else
                GetReturnPeriodIndex = 0
        End Select

    End Function

    Public Sub OpenIDFFile(ByVal filename As String)
        'open IDF data file

        'open the text file
        Dim sLine As String
        Dim sMetric As Boolean
        Dim vals() As String
        ' FreeFile supplies the next unused file number for the VB file functions, and the Finally
        ' block closes it on every exit path.
        Dim file As Integer = FreeFile()

        Try
            FileOpen(file, filename, OpenMode.Input)
            sLine = LineInput(file)
            ' The first line is read and discarded. The second must be text that CBool accepts.
            sMetric = CBool(LineInput(file))
            ' Stored values are used as they are, without SIIntensity scaling, so the file's unit
            ' system has to match the project's.
            If sMetric <> GoMetric Then
                Msg = "This file has inconsistant units with this project. Cannot Open"
                System.Windows.MessageBox.Show(Msg, "Cannot Open IDF Curves", System.Windows.MessageBoxButton.OK)

                FileClose(file)
                Return
            End If
            ' Next come the development method, the IDF type (which picks the formula in
            ' Intensity) and the chart title. The two lines after them are skipped.
            IDFDevMethod = LineInput(file)
            IdfType = LineInput(file)
            IDFChartTitle = LineInput(file)
            sLine = LineInput(file)
            sLine = LineInput(file)
            ' Each of CurveCount rows holds five comma-separated numbers: coefficient, B, D, E and
            ' F. Val turns non-numeric text into 0. A row with fewer than five fields throws,
            ' which the Catch reports, and the slots already read stay overwritten. The loop
            ' counter is the shared CursorX, so its value changes outside this routine too.
            For CursorX = 1 To CurveCount
                sLine = LineInput(file)
                vals = sLine.Split(","c)
                Coefficients(CursorX) = Val(vals(0))
                CoeffB(CursorX) = Val(vals(1))
                CoeffD(CursorX) = Val(vals(2))
                CoeffE(CursorX) = Val(vals(3))
                CoeffF(CursorX) = Val(vals(4))
            Next
            ' One separator line is skipped, then CurveCount rows of four values fill Min5, Min15,
            ' Min30 and Min60.
            sLine = LineInput(file)
            For CursorX = 1 To CurveCount
                sLine = LineInput(file)
                vals = sLine.Split(","c)
                Min5(CursorX) = Val(vals(0))
                Min15(CursorX) = Val(vals(1))
                Min30(CursorX) = Val(vals(2))
                Min60(CursorX) = Val(vals(3))
            Next

            ' A file may end after the tables. The adjustable return periods are therefore reset
            ' to 25 and 100, and only replaced when two more lines follow.
            IDFIndex6 = 25
            IDFIndex8 = 100
            If Not EOF(file) Then
                IDFIndex6 = LineInput(file)
                IDFIndex8 = LineInput(file)
            End If

        Catch exp As Exception
            ' Any read or conversion error, including a missing file, is shown to the user and not
            ' rethrown. Whatever was assigned before the error stays in place.
            MsgBox(exp.Message)
        Finally
            FileClose(file)
        End Try

    End Sub

    Public Sub GetHelp()
        'open the online help page

        Try
            ' Opens the help page through the shell. Any failure to start it shows a message
            ' instead of propagating.
            System.Diagnostics.Process.Start("http://help.vendor.example/stormwater-studio/")

        Catch
            Msg = "There was a problem connecting to Help"
            System.Windows.MessageBox.Show(Msg, "Cannot Connect to Help", System.Windows.MessageBoxButton.OK)
        End Try

    End Sub

    Public Sub InitializeUnits()

        ' Each branch assigns the same set of variables, so switching GoMetric and calling again
        ' replaces every value. A new unit-dependent setting needs an entry in both branches.
        If GoMetric = True Then
            'Set metric properties
            DefxMin = 0
            DefxMax = 100
            DefyMin = 0
            InchesPerFt = 1000       ' number of millimeters in a meter

            Gravity = 9.8

            ManningCoefficient = 1
            RationalK = 0.00278
            GrateWeirCoefficient = 1.25
            CurbK = 0.817
            CurbWeirCoefficient = 1.66
            ManholeDiameter = 3.2             ' ratio of diameter of circular manhole to diameter of incoming pipe.
            GutterKc = 0.376
            ComboWeirCoefficient = 1.5
            SiFlowFactor = 0.0283
            SiFeetFactor = 0.3048
            SIIntensity = 25.4
            SIAcre = 0.4047
            SIInch = 25.4

            ' These are the format strings that GetFormat and FormatL hand out.
            UnitFormatB = "#.###"
            UnitFormat = "0.000"
            InchmmFormat = "0"
            UnitFeet = "m"
            UnitIn = "mm"
            UnitArea = "sqm"
            UnitAcre = "ha"
            UnitQ = "cms"
            UnitSlope = "m/m"
            UnitVel = "m/s"
            UnitIntensity = "mm/h"
            UnitVol = "cum"

            DefaultLineLen = 15
            DInletLength = 1.22
            DThroatHt = 100
            DCurbOpening = "Horiz"
            DGrateArea = 0.4
            DGrateWidth = 0.635
            DGrateLength = 0.635
            DefaultSx = 0.02
            DefaultSw = 0.05
            DGutterWidth = 0.635
            DDepressed = 50  'mm
            DGutterNv = 0.013
            DStrType = "Cir"
            DStrLen = 1.22
            DStrWid = 1.22

            IIncr = 0.001
            MaxSheetDist = 30
        Else
            DefxMin = 100
            DefxMax = 400
            DefyMin = 100
            ' Setting the SI factors to 1 keeps imperial values unchanged wherever code multiplies
            ' by them, as LoadDefaultIDFData does with SIIntensity.
            SIAcre = 1
            SiFlowFactor = 1
            SiFeetFactor = 1
            SIIntensity = 1
            SIInch = 1
            UnitFormat = "0.00"
            UnitFormatB = "#.##"
            InchmmFormat = "0.0"
            UnitIn = "in"
            UnitFeet = "ft"
            UnitAcre = "ac"
            UnitArea = "sqft"
            UnitQ = "cfs"
            UnitSlope = "ft/ft"
            UnitVel = "ft/s"
            UnitIntensity = "in/hr"
            UnitVol = "cft"
            InchesPerFt = 12
            Gravity = 32.16
            ManningCoefficient = 1.486
            RationalK = 1
            GrateWeirCoefficient = 2.3
            CurbK = 0.6
            CurbWeirCoefficient = 3
            ManholeDiameter = 2.16
            GutterKc = 0.56
            ComboWeirCoefficient = 3.09
            DefaultLineLen = 50

            DInletLength = 4
            DThroatHt = 4
            DCurbOpening = "Horiz"
            DGrateArea = 2
            DGrateWidth = 2
            DGrateLength = 2
            DefaultSx = 0.02
            DefaultSw = 0.05
            DGutterWidth = 2
            DDepressed = 0
            DGutterNv = 0.013
            DStrType = "Cir"
            DStrLen = 4
            DStrWid = 4

            IIncr = 0.01
            MaxSheetDist = 100
        End If
    End Sub

    Public Sub LoadCentroid()
        'centroid as fraction of duration, exaggerated peak

        Centroid(0) = 0
        ' The table has 101 entries, indexes 0 to 100. Values never decrease, rising from 0 to
        ' 0.491 at index 99, then jumping straight to 1 at index 100.
        Centroid(1) = 0.004
        Centroid(2) = 0.008
        Centroid(3) = 0.012
        Centroid(4) = 0.016
        Centroid(5) = 0.02
        Centroid(6) = 0.024
        Centroid(7) = 0.028
        Centroid(8) = 0.032
        Centroid(9) = 0.036
        Centroid(10) = 0.04
        Centroid(11) = 0.044
        Centroid(12) = 0.049
        Centroid(13) = 0.053
        Centroid(14) = 0.057
        Centroid(15) = 0.061
        Centroid(16) = 0.065
        Centroid(17) = 0.069
        Centroid(18) = 0.073
        Centroid(19) = 0.077
        Centroid(20) = 0.082
        Centroid(21) = 0.086
        Centroid(22) = 0.09
        Centroid(23) = 0.094
        Centroid(24) = 0.098
        Centroid(25) = 0.103
        Centroid(26) = 0.107
        Centroid(27) = 0.111
        Centroid(28) = 0.115
        Centroid(29) = 0.119
        Centroid(30) = 0.124
        Centroid(31) = 0.128
        Centroid(32) = 0.132
        Centroid(33) = 0.137
        Centroid(34) = 0.141
        Centroid(35) = 0.145
        Centroid(36) = 0.15
        Centroid(37) = 0.154
        Centroid(38) = 0.158
        Centroid(39) = 0.163
        Centroid(40) = 0.167
        Centroid(41) = 0.172
        Centroid(42) = 0.176
        Centroid(43) = 0.181
        Centroid(44) = 0.185
        Centroid(45) = 0.189
        Centroid(46) = 0.194
        Centroid(47) = 0.199
        Centroid(48) = 0.203
        Centroid(49) = 0.208
        Centroid(50) = 0.212
        Centroid(51) = 0.217
        Centroid(52) = 0.221
        Centroid(53) = 0.226
        Centroid(54) = 0.231
        Centroid(55) = 0.235
        Centroid(56) = 0.24
        Centroid(57) = 0.245
        Centroid(58) = 0.25
        Centroid(59) = 0.254
        Centroid(60) = 0.259
        Centroid(61) = 0.264
        Centroid(62) = 0.269
        Centroid(63) = 0.274
        Centroid(64) = 0.279
        Centroid(65) = 0.284
        Centroid(66) = 0.289
        Centroid(67) = 0.294
        Centroid(68) = 0.299
        Centroid(69) = 0.304
        Centroid(70) = 0.309
        Centroid(71) = 0.314
        Centroid(72) = 0.32
        Centroid(73) = 0.325
        Centroid(74) = 0.33
        Centroid(75) = 0.336
        Centroid(76) = 0.341
        Centroid(77) = 0.347
        Centroid(78) = 0.352
        Centroid(79) = 0.358
        Centroid(80) = 0.363
        Centroid(81) = 0.369
        Centroid(82) = 0.375
        Centroid(83) = 0.381
        Centroid(84) = 0.387
        Centroid(85) = 0.393
        Centroid(86) = 0.399
        Centroid(87) = 0.405
        Centroid(88) = 0.411
        Centroid(89) = 0.418
        Centroid(90) = 0.424
        Centroid(91) = 0.431
        Centroid(92) = 0.438
        Centroid(93) = 0.445
        Centroid(94) = 0.452
        Centroid(95) = 0.459
        Centroid(96) = 0.466
        Centroid(97) = 0.474
        Centroid(98) = 0.482
        Centroid(99) = 0.491
        Centroid(100) = 1
    End Sub
    ''' <summary>
    ''' Unknown edge codes read as Projecting, the same as code 0.
    ''' </summary>
    Public Function GetHeadwallEdge(ByVal edge As Integer) As String
        'retrieve edge description for pipe headwalls
        Select Case edge
            Case 0
                GetHeadwallEdge = "Projecting"
            Case 1
                GetHeadwallEdge = "Square Edge"
            Case 2
                GetHeadwallEdge = "Mitered"
            Case 3
                GetHeadwallEdge = "Beveled"
            Case Else
                GetHeadwallEdge = "Projecting"
        End Select

    End Function

    ''' <summary>
    ''' Short report labels use the same code order as GetHeadwallEdge, so a new edge code has to be
    ''' added to both functions.
    ''' </summary>
    Public Function GetHeadwallEdgeReports(ByVal edge As Integer) As String
        'print headwall edge condition

        Select Case edge
            Case 0
                GetHeadwallEdgeReports = "Proj"
            Case 1
                GetHeadwallEdgeReports = "SqEdg"
            Case 2
                GetHeadwallEdgeReports = "Miter"
            Case 3
                GetHeadwallEdgeReports = "Bevel"
            Case Else
                GetHeadwallEdgeReports = "Proj"
        End Select

    End Function

    'Print Reports Functions

    ' return full descriptive name of inlet type
    Public Function GetInletName(ByVal InletType As Integer) As String
        Dim sName As String
        ' Starting from Manhole means any code outside 0 to 8 is also named Manhole.
        sName = "Manhole"
        Select Case InletType
            Case 0
                sName = "Manhole"
            Case 1
                sName = "Curb"
            Case 2
                sName = "Grate"
            Case 3
                sName = "Combination"
            Case 4
                sName = "Drop Curb"
            Case 5
                sName = "Drop Grate"
            Case 6
                sName = "Generic"
            Case 7
                sName = "Headwall"
            Case 8
                sName = "None"
        End Select
        GetInletName = sName
    End Function
End Module
