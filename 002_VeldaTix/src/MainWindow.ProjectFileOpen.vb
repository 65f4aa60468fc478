Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media

Imports C1.WPF
Imports System.Windows.Documents
Imports System.Windows.Media.Imaging
Imports System.Windows.Markup
Imports System.ComponentModel

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Reads the project file at HysFilePath with VB's FileOpen and LineInput, one value per line,
    ''' in the same fixed order and with the same branches that SaveProjectFileNew uses to write it.
    ''' Each line is converted implicitly into the shared fields and arrays of MainWindow. Caption
    ''' lines are read into InputLine and dropped. Sections near the end are read only while EOF is
    ''' False, so a file that stops early keeps the defaults set here.
    ''' </summary>
    Sub OpenProjectFile()
        ' q stays True and is only used to pick the metric message when the file's units disagree
        ' with GoMetric.
        Dim q As Boolean = True
        Dim i As Integer
        Dim FileNum As Integer
        Dim InputLine As String
        Dim EngUnits As Boolean
        ' m and Speed hold the file's duration and slider value until the units check passes, so a
        ' rejected file leaves Dur and PlanSlider unchanged.
        Dim m As Integer = Dur
        Dim HasBeenModified As Boolean = False
        Dim Speed As Double = 1.0
        ' Pond sets how many ponds the later floodplain blocks read. It is MaxPonds unless the
        ' pond section ends early.
        Dim Pond As Integer

        ' Anything that cannot be converted, a split with too few fields, or a read past the end
        ' of the file throws here. The Catch and Finally below then handle the cursor, the title
        ' and closing the file.
        Try
            ' You want to create the File Number.
            FileNum = FreeFile()

            ' Open an existing file.
            FileOpen(FileNum, HysFilePath, OpenMode.Input)

            ' The first line is the "VeldaTix Project File" header with a version. It is read and
            ' dropped, and the version is not checked.
            InputLine = LineInput(FileNum)
            ProjTitle = LineInput(FileNum)
            ' The saved True or False text is converted implicitly to Boolean. Text that cannot be
            ' converted throws and goes to the Catch.
            HasBeenModified = LineInput(FileNum)
            Speed = LineInput(FileNum)
            m = LineInput(FileNum)
            ' The saver writes GoMetric at this position, so True here means the file is metric.
            EngUnits = LineInput(FileNum)

            ' A units mismatch stops loading before Dur, the slider or any array is touched. Only
            ' ProjTitle has been assigned, and it is cleared below.
            If EngUnits <> GoMetric Then
                ' False means U.S. Customary, so the user is told to switch to those units.
                If EngUnits = False Then
                    Msg = "The units of this file are in U.S. Customary"
                    Msg += vbCr & "Please reset your System Units to U.S. Customary before opening."
                ElseIf EngUnits = q Then
                    Msg = "The units of this file are in Metric."
                    Msg += vbCr & "Please reset your System Units to Metric before opening."
                End If
                ' The Msg text built above becomes the error dialog's message.
                Dim ErrorMsg As String = Msg
                Dim ErrorTitle As String = "Incompatible Units"
                Dim ErrorButtons As MessageBoxButton = MessageBoxButton.OK
                Dim ErrorIcon As MessageBoxImage = MessageBoxImage.Error
                MessageBox.Show(ErrorMsg, ErrorTitle, ErrorButtons, ErrorIcon)

                ' Exit Sub inside the Try still runs the Finally block.
                FileClose(FileNum)
                ProjTitle = ""
                ' The project is marked as not needing a save, and HysFilename is cleared so no
                ' file stays tied to the window.
                INeedSaved.ProjectFile = False
                HysFilename = ""
                Exit Sub
            End If

            ' The wait cursor is set only after the units check, so the mismatch dialog shows the
            ' normal cursor. It is cleared at the end or in the Catch.
            Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait

            ' The header values are applied only now that the units match.
            ModelHasBeenModified = HasBeenModified
            PlanSlider.Value = Speed
            Dur = m
            ' ShapeFactor is the seventh line, right after the units flag.
            ShapeFactor = LineInput(FileNum)
            ' Every storm slot is marked inactive first, so a slot that no storm block in this
            ' file covers stays inactive.
            For Y = 1 To NoStorms
                ActiveStorm(Y) = False
            Next Y
            ' Drops the "VeldaTix Precipitation Data" caption.
            InputLine = LineInput(FileNum)
            PrecipFilename = LineInput(FileNum)
            PrecipFilePath = LineInput(FileNum)

            ' Each storm takes 3 + 2 × Idf lines. ActiveP is read again inside every storm, so the
            ' last storm read decides its value. The saver writes the same ActiveP array each
            ' time.
            For Y = 1 To 30
                DistName(Y) = LineInput(FileNum)
                StmDur(Y) = LineInput(FileNum)
                ActiveStorm(Y) = LineInput(FileNum)
                For X = 1 To Idf
                    ActiveP(X) = LineInput(FileNum)
                    Precip(Y, X) = LineInput(FileNum)
                Next X
            Next Y
            ' Drops the "Hydrographs" caption.
            InputLine = LineInput(FileNum)

            ' Each slot starts with its header and type line. A slot with an empty type was saved
            ' as those two lines only.
            For X = 1 To MaxHyd

                'Begin 1 Subarea Block
                InputLine = LineInput(FileNum)
                HydType(X) = LineInput(FileNum)
                ' The label "SCS Runoff" is renamed before any type test. Later walks that test
                ' for "NRCS Runoff", such as the weighted-volume section, then count this
                ' hydrograph in the same order the saver used.
                If HydType(X) = "SCS Runoff" Then
                    HydType(X) = "NRCS Runoff"
                End If
                ' An empty type ends the slot here, matching the saver's test on HydType.
                If HydType(X) <> "" Then

                    HydName(X) = LineInput(FileNum)
                    XCoord(X) = LineInput(FileNum)
                    YCoord(X) = LineInput(FileNum)
                    InflowA(X) = LineInput(FileNum)
                    InflowB(X) = LineInput(FileNum)

                    ' Drops the "SCS Method" caption. The next line holds four comma-separated
                    ' values.
                    InputLine = LineInput(FileNum)
                    InputLine = LineInput(FileNum)
                    ' Val parses with "." as the decimal mark, matching the InvariantCulture text
                    ' the saver writes. For example, "2.5,0.4,1200,78" gives AR 2.5, BS 0.4, Hyl
                    ' 1200 and CN 78. A line with fewer than four fields throws on indexing.
                    Dim Fire() As String = InputLine.Split(",")
                    AR(X) = Val(Fire(0))
                    BS(X) = Val(Fire(1))
                    Hyl(X) = Val(Fire(2))
                    CN(X) = Val(Fire(3))
                    ReachNv(X) = Val(Fire(3))

                    ' Drops the "Rational Method" caption.
                    InputLine = LineInput(FileNum)
                    ALF(X) = LineInput(FileNum)
                    RLF(X) = LineInput(FileNum)
                    ' All Idf frequencies are read here whether or not ActiveP marks them active,
                    ' just as they were written.
                    For Y = 1 To Idf
                        MRQT(X, Y) = LineInput(FileNum)
                        MRSDF(X, Y) = LineInput(FileNum)
                        MRStor(X, Y) = LineInput(FileNum)
                        Intens(X, Y) = LineInput(FileNum)
                    Next Y

                    ' Drops the "Outputs" caption.
                    InputLine = LineInput(FileNum)
                    TcMethod(X) = LineInput(FileNum)
                    Tc(X) = LineInput(FileNum)
                    Lag(X) = LineInput(FileNum)

                    ' Each frequency takes five lines, including the two CenterOfMass values.
                    For Y = 1 To Idf
                        Qpk(X, Y) = LineInput(FileNum)
                        Tpk(X, Y) = LineInput(FileNum)
                        Vol(X, Y) = LineInput(FileNum)
                        CenterOfMass(X, Y, 0) = LineInput(FileNum)
                        CenterOfMass(X, Y, 1) = LineInput(FileNum)
                    Next Y
                    ' Drops the "Composite C/CN" caption. MaxComposite rows of three lines follow.
                    InputLine = LineInput(FileNum)
                    For Y = 1 To MaxComposite
                        CompDesc(X, Y) = LineInput(FileNum)
                        CompA(X, Y) = LineInput(FileNum)
                        CompCN(X, Y) = LineInput(FileNum)
                    Next Y

                    ' Drops the "TR55 Tc" caption. Three flow segments of 13 lines each follow, 39
                    ' lines in all.
                    InputLine = LineInput(FileNum)
                    'Begin 1 Reach Block

                    For Y = 1 To 3
                        SheetDescr(X, Y) = LineInput(FileNum)
                        SheetNv(X, Y) = LineInput(FileNum)
                        SheetFl(X, Y) = LineInput(FileNum)
                        SheetPrecip(X, Y) = LineInput(FileNum)
                        SheetSlope(X, Y) = LineInput(FileNum)
                        ShallowFl(X, Y) = LineInput(FileNum)
                        ShallowSlope(X, Y) = LineInput(FileNum)
                        ShallowSurface(X, Y) = LineInput(FileNum)
                        ChannelArea(X, Y) = LineInput(FileNum)
                        ChannelWp(X, Y) = LineInput(FileNum)
                        ChannelSlope(X, Y) = LineInput(FileNum)
                        ChannelNv(X, Y) = LineInput(FileNum)
                        ChannelFl(X, Y) = LineInput(FileNum)
                    Next Y
                    ' Drops the "Channel Reach" caption.
                    InputLine = LineInput(FileNum)
                    ReachMethod(X) = LineInput(FileNum)
                    ReachX(X) = LineInput(FileNum)
                    ReachM(X) = LineInput(FileNum)
                    Cv(X) = LineInput(FileNum)

                    ReachType(X) = LineInput(FileNum)
                    Cl(X) = LineInput(FileNum)

                    For Y = 1 To Idf
                        AveVelocity(X, Y) = LineInput(FileNum)
                        Rcf(X, Y) = LineInput(FileNum)
                    Next Y

                    'Begin 1 Pond Block

                    InputLine = LineInput(FileNum) '11
                    ' StartElev is also used further down to work out RoutOpt when the file has no
                    ' routing section.
                    Rn(X) = LineInput(FileNum)
                    StartElev(X) = LineInput(FileNum)

                    For Y = 1 To Idf
                        Mel(X, Y) = LineInput(FileNum)
                        Mstor(X, Y) = LineInput(FileNum)
                        MaxRiser(X, Y) = LineInput(FileNum)
                    Next Y

                    ' Drops the "Interconnected" caption.
                    InputLine = LineInput(FileNum)
                    LowerRn(X) = LineInput(FileNum)
                    PondConnect(X) = LineInput(FileNum)


                    ' This test must match the saver's. ActiveP now holds the values from the last
                    ' storm record read. With Pts = 100, each active period adds 3 + 3 × 101 = 306
                    ' lines.
                    If PondConnect(X) = True Then
                        For Y = 1 To Idf
                            If ActiveP(Y) = True Then
                                InMEL(X, Y) = LineInput(FileNum)
                                InMSTOR(X, Y) = LineInput(FileNum)
                                InQPK(X, Y) = LineInput(FileNum)

                                For i = 0 To Pts
                                    ' HExfil has no hydrograph index, so each connected hydrograph
                                    ' overwrites it, and the last one read wins.
                                    HExfil(i, Y) = LineInput(FileNum)
                                    InH(i, X, Y) = LineInput(FileNum)
                                    IEvT(i, X, Y) = LineInput(FileNum)
                                Next i

                            End If
                        Next Y
                    End If

                    ' Drops the "Diversion" caption.
                    InputLine = LineInput(FileNum) '12
                    DivertMethod(X) = LineInput(FileNum)
                    DivertQ(X) = LineInput(FileNum)
                    DivertRatio(X) = LineInput(FileNum)
                    DivertStruct(X) = LineInput(FileNum)
                    DivertVol(X) = LineInput(FileNum)

                    ' Junctions add a caption and then MaxHyd + 1 ComboSel lines, from index 0 to
                    ' MaxHyd.
                    If HydType(X) = "Junction" Then
                        InputLine = LineInput(FileNum)
                        For i = 0 To MaxHyd
                            ComboSel(X, i) = LineInput(FileNum)
                        Next i
                    End If

                    ' Each active period has a caption line and then Pts + 1 ordinates. Val turns
                    ' an empty line into 0.
                    For i = 1 To Idf
                        If ActiveP(i) Then
                            InputLine = LineInput(FileNum) 'Updated 7.19.11
                            For Y = 0 To Pts
                                Hyd(Y, X, i) = Val(LineInput(FileNum))
                            Next Y
                        End If
                    Next i
                End If
            Next X

            'Begin 1 Pond Block
            Pond = MaxPonds
            ' The saver writes "Pond No." headers, which pass this StartsWith test. Any other line
            ' ends the pond loop. That line has then been consumed in place of the IDF caption, so
            ' "Skip" tells the code after the loop not to read another caption.
            For X = 1 To MaxPonds
                InputLine = LineInput(FileNum)
                If InputLine.StartsWith("Pond No") Then
                Else
                    InputLine = "Skip"
                    Pond = 10
                    Exit For
                End If
                Rv(X) = LineInput(FileNum)
                ' An empty Rv means the pond was saved as its header and Rv line only.
                If Rv(X) <> "" Then
                    ' Drops the "Estimated Storage" caption. The four values per frequency are
                    ' indexed by frequency first, then pond.
                    InputLine = LineInput(FileNum)
                    EstStorInflow(X) = LineInput(FileNum)
                    EstStorTarget(X) = LineInput(FileNum)
                    CurrentTopOfPond(X) = LineInput(FileNum)
                    For Y = 1 To Idf
                        QInflow(Y, X) = LineInput(FileNum)
                        QTarget(Y, X) = LineInput(FileNum)
                        StageTarget(Y, X) = LineInput(FileNum)
                        ReqStor(Y, X) = LineInput(FileNum)
                    Next Y

                    ' Drops the "Pond Storage" caption.
                    InputLine = LineInput(FileNum)
                    Ks(X) = LineInput(FileNum)
                    Ksb(X) = LineInput(FileNum)
                    Incf(X) = LineInput(FileNum)
                    Stel(X) = LineInput(FileNum)
                    Bw(X) = LineInput(FileNum)
                    Conic(X) = LineInput(FileNum)

                    ' Drops the "UG Chambers" caption. Fourteen values follow.
                    InputLine = LineInput(FileNum)
                    UGInv(X) = LineInput(FileNum)
                    UGRise(X) = LineInput(FileNum)
                    UGShape(X) = LineInput(FileNum)
                    UGSpan(X) = LineInput(FileNum)
                    UGLength(X) = LineInput(FileNum)
                    Nb(X) = LineInput(FileNum)
                    UGSlope(X) = LineInput(FileNum)
                    Header(X) = LineInput(FileNum)
                    UGVoids(X) = LineInput(FileNum)
                    UGRows(X) = LineInput(FileNum)
                    UGEncasement(X) = LineInput(FileNum)
                    UGEncElev(X) = LineInput(FileNum)
                    UGEncWidth(X) = LineInput(FileNum)
                    UGEncHt(X) = LineInput(FileNum)

                    ' Drops the "Trapezoid" caption.
                    InputLine = LineInput(FileNum)
                    BtmBtmElev(X) = LineInput(FileNum)
                    BtmLength(X) = LineInput(FileNum)
                    BtmWidth(X) = LineInput(FileNum)
                    BtmSS(X) = LineInput(FileNum)
                    BtmDepth(X) = LineInput(FileNum)
                    BtmVoids(X) = LineInput(FileNum)
                    BtmRows(X) = LineInput(FileNum)

                    ' Drops the "Contours" caption.
                    InputLine = LineInput(FileNum)
                    CBtmElev(X) = LineInput(FileNum)
                    CVoids(X) = LineInput(FileNum)
                    CVolumeBy(X) = LineInput(FileNum)
                    CRows(X) = LineInput(FileNum)

                    ' Drops the "Manual" caption.
                    InputLine = LineInput(FileNum)
                    MBtmElev(X) = LineInput(FileNum)
                    MRows(X) = LineInput(FileNum)

                    ' Drops the "Stage-Storage-Discharge" caption.
                    InputLine = LineInput(FileNum)
                    'Pond storage/elevation data
                    For Y = 0 To 3
                        ' Grows must have the same value it had when the file was saved. With
                        ' Grows = 20 this block reads 4 × (1 + 21 × 5) = 424 lines.
                        StorageType(Y, X) = LineInput(FileNum)
                        For i = 0 To Grows
                            Stg(Y, i, X) = LineInput(FileNum)
                            Elev(Y, i, X) = LineInput(FileNum)
                            Cnt(Y, i, X) = LineInput(FileNum)
                            Ins(Y, i, X) = LineInput(FileNum)
                            Ts(Y, i, X) = LineInput(FileNum)
                        Next i
                    Next Y

                    ' PondPts + 1 rows of six values each.
                    For Y = 0 To PondPts
                        Stag(Y, X) = LineInput(FileNum)
                        Dis(Y, X) = LineInput(FileNum)
                        Acst(Y, X) = LineInput(FileNum)
                        Ele(Y, X) = LineInput(FileNum)
                        Inst(Y, X) = LineInput(FileNum)
                        Cta(Y, X) = LineInput(FileNum)
                    Next Y

                    Tail(X) = LineInput(FileNum)
                    ' Only the RiserHG entry at index PondPts is stored in the file.
                    RiserHG(PondPts, X) = LineInput(FileNum)
                    ExfilRate(X) = LineInput(FileNum)
                    ExtractExfilOutflow(X) = LineInput(FileNum)
                    ExfilContour(X) = LineInput(FileNum)

                    ' Drops the "Exfiltration Qs" caption.
                    InputLine = LineInput(FileNum)
                    For i = 0 To PondPts
                        QExfil(i, X) = LineInput(FileNum)
                    Next i
                    ' Drops the "User Qs" caption.
                    InputLine = LineInput(FileNum)
                    For i = 0 To PondPts
                        KnownQ(i, X) = LineInput(FileNum)
                    Next i
                    ' Drops the "Culverts & Weir Qs" caption. Each outlet then has 4 × (PondPts +
                    ' 1) rating lines, followed by its culvert and weir fields.
                    InputLine = LineInput(FileNum)
                    For Y = 1 To MaxOutlets
                        For i = 0 To PondPts
                            Regime(i, Y, X) = LineInput(FileNum)
                            WeirRegime(i, Y, X) = LineInput(FileNum)
                            QCulv(i, Y, X) = LineInput(FileNum)
                            QWeir(i, Y, X) = LineInput(FileNum)
                        Next i

                        ' Drops the "Culverts" caption.
                        InputLine = LineInput(FileNum)
                        CulvType(Y, X) = LineInput(FileNum)

                        CSR(Y, X) = LineInput(FileNum)
                        CSS(Y, X) = LineInput(FileNum)
                        CSN(Y, X) = LineInput(FileNum)
                        CSI(Y, X) = LineInput(FileNum)
                        CSC(Y, X) = LineInput(FileNum)
                        NV(Y, X) = LineInput(FileNum)
                        SINV(Y, X) = LineInput(FileNum)
                        RL(Y, X) = LineInput(FileNum)
                        CSM(Y, X) = LineInput(FileNum)

                        ActiveCulv(Y, X) = LineInput(FileNum)

                        ' Drops the "Weirs" caption. RiserShape is indexed by pond only, so each
                        ' outlet overwrites it with the same saved value.
                        InputLine = LineInput(FileNum)
                        RiserShape(X) = LineInput(FileNum)
                        WSL(Y, X) = LineInput(FileNum)
                        WSC(Y, X) = LineInput(FileNum)
                        WSEL(Y, X) = LineInput(FileNum)
                        WSELUp(Y, X) = LineInput(FileNum)
                        WSEX(Y, X) = LineInput(FileNum)
                        WSM(Y, X) = LineInput(FileNum)
                        WType(Y, X) = LineInput(FileNum)
                        ActiveWeir(Y, X) = LineInput(FileNum)
                    Next Y

                End If
            Next X
            ' Reads the "VeldaTix IDF Data" caption unless the pond loop already consumed it.
            If InputLine <> "Skip" Then
                InputLine = LineInput(FileNum) '13
            End If
            IdfFilename = LineInput(FileNum)
            IDFFilePath = LineInput(FileNum)
            IDFDevMethod = LineInput(FileNum)
            IdfType = LineInput(FileNum)
            IDFChartTitle = LineInput(FileNum) '8.23.11
            ' Two lines are dropped here. They match the two equation captions the saver writes
            ' for the FHA and Poly IDF types.
            InputLine = LineInput(FileNum)

            InputLine = LineInput(FileNum) '8.2.11
            For X = 1 To Idf
                InputLine = LineInput(FileNum)
                ' Five fields per frequency, in the order Cf, CoeffB, CoeffD, CoeffE, CoeffF.
                Dim Fire() As String = InputLine.Split(",")
                Cf(X) = Val(Fire(0))
                CoeffB(X) = Val(Fire(1))
                CoeffD(X) = Val(Fire(2))
                CoeffE(X) = Val(Fire(3))
                CoeffF(X) = Val(Fire(4))
            Next X

            ' Drops the intermediate-intensity caption. Each frequency then has one line with four
            ' values, for 5, 15, 30 and 60 minutes.
            InputLine = LineInput(FileNum) '8.2.11
            For X = 1 To Idf
                InputLine = LineInput(FileNum)
                Dim Fire() As String = InputLine.Split(",")
                Min5(X) = Val(Fire(0))
                Min15(X) = Val(Fire(1))
                Min30(X) = Val(Fire(2))
                Min60(X) = Val(Fire(3))

            Next X

            ' Drops the "VeldaTix Custom Design Storm" caption.
            InputLine = LineInput(FileNum) '5.19.11  spare

            'Custom Storm Data 6.27.11

            CustomStormFilename = LineInput(FileNum)
            CustomStormFilePath = LineInput(FileNum)

            ' Slots 21 to 30 were already read in the first storm block. DistName and StmDur are
            ' overwritten here, and StmTI and the ordinates are added.
            For Y = 21 To 30
                DistName(Y) = LineInput(FileNum)
                StmTI(Y) = LineInput(FileNum)
                StmDur(Y) = LineInput(FileNum)
                ' This is the saver's guard, so the two sides agree on whether ordinates follow.
                ' The count is StmDur × 60 / StmTI, so StmDur = 24 and StmTI = 6 read 240
                ' cumulative and then 240 incremental values.
                If StmTI(Y) > 0 And StmDur(Y) >= 0 Then
                    ' Drops the cumulative caption. The matching incremental caption is dropped
                    ' before the second loop.
                    InputLine = LineInput(FileNum)
                    For X = 1 To StmDur(Y) * 60 / StmTI(Y)
                        Pt(Y, X, 0) = LineInput(FileNum)
                    Next X
                    InputLine = LineInput(FileNum)
                    For X = 1 To StmDur(Y) * 60 / StmTI(Y)
                        Pr(Y, X, 0) = LineInput(FileNum)
                    Next X
                End If
            Next Y

            'Background Image Added 6.13.11
            'Background Image showing file path 10.13.11
            StatusBarBGImageName.Text = ""
            ' The background is reset before its optional block, so a file without the block shows
            ' a white canvas.
            BGImageOn = False
            BGImageFilename = Nothing
            BGImageFilePath = Nothing
            Canvas1.Background = New SolidColorBrush(Colors.White)
            ' The background block has no caption, so the three values are read at once.
            If Not EOF(FileNum) Then
                BGImageOn = LineInput(FileNum)
                BGImageFilename = LineInput(FileNum)
                BGImageFilePath = LineInput(FileNum)
            End If

            'Upstream Floodplain Cut/Fill Data
            If Not EOF(FileNum) Then
                ' Loops over Pond ponds, which is MaxPonds unless the pond section ended early.
                For X = 1 To Pond
                    FSpDescr(1, X) = LineInput(FileNum) 'Us Description
                    FSpVol(1, X) = LineInput(FileNum)

                    FSpDescr(2, X) = LineInput(FileNum) ' DS Description
                    FSpVol(2, X) = LineInput(FileNum)

                    For Y = 1 To MaxOutlets 'outlet
                        CSRP(Y, X) = LineInput(FileNum)
                        ' Any plate value above zero sets CSRPType to 1. The restrictor plate
                        ' block further down may overwrite both values for outlet 1.
                        If CSRP(Y, X) > 0 Then CSRPType(Y, X) = 1
                        WSClog(Y, X) = LineInput(FileNum)
                    Next Y
                Next X
            End If

            '8.17.11 Add uglineSpacing properties to manufacturer properties
            If Not EOF(FileNum) Then
                ' One set of eight manufacturer values per pond, with no caption first.
                For X = 1 To MaxPonds
                    UGModel(X) = LineInput(FileNum)
                    UGSpacing(X) = LineInput(FileNum)
                    UGAbove(X) = LineInput(FileNum)
                    UGBelow(X) = LineInput(FileNum)
                    UGSides(X) = LineInput(FileNum)
                    UGEnds(X) = LineInput(FileNum)
                    UGChStor(X) = LineInput(FileNum)
                    UGByManuf(X) = LineInput(FileNum)
                Next X
            End If

            ' Defaults are used if the file stops before this section.
            IDFIndex6 = 25
            IDFIndex7 = 50
            IDFIndex8 = 100
            If Not EOF(FileNum) Then
                ' Drops the "Return Period Settings" caption. The values are stored in the order
                ' 6, 8, 7, and IDFIndex7 has its own EOF test, so a file that ends after IDFIndex8
                ' keeps 50.
                InputLine = LineInput(FileNum)
                IDFIndex6 = LineInput(FileNum)
                IDFIndex8 = LineInput(FileNum)
            End If
            If Not EOF(FileNum) Then
                IDFIndex7 = LineInput(FileNum)
            End If

            If Not EOF(FileNum) Then
                ' Drops the "User-defined Labels" caption. A count comes next, then six lines for
                ' each label. A count of zero reads nothing more.
                InputLine = LineInput(FileNum) 'Label Properties 8.28.11

                LbIndex = LineInput(FileNum)
                For i = 1 To LbIndex
                    MyLabel(i).X = LineInput(FileNum)
                    MyLabel(i).Y = LineInput(FileNum)
                    MyLabel(i).Text = LineInput(FileNum)
                    SelectedFontName = LineInput(FileNum)
                    ' The font is rebuilt from the family name that FName.ToString wrote.
                    MyLabel(i).FName = New FontFamily(SelectedFontName)
                    MyLabel(i).FSize = LineInput(FileNum)
                    SelectedFontColor = LineInput(FileNum)
                    ' ColorConverter parses the brush text written by FColor.ToString. Text it
                    ' cannot parse throws.
                    Dim converter = ColorConverter.ConvertFromString(SelectedFontColor)
                    MyLabel(i).FColor = New SolidColorBrush(CType(converter, Color))
                Next i
            End If

            If Not EOF(FileNum) Then
                ' Drops the "Hydrograph Name Prefixes" caption. One prefix per hydrograph slot
                ' follows, including empty slots.
                InputLine = LineInput(FileNum)
                For X = 1 To MaxHyd
                    HydNamePrefix(X) = LineInput(FileNum)
                Next X
            End If

            ' The model lock is unchecked unless the file holds its section.
            ButLockUnlock.IsChecked = False
            If Not EOF(FileNum) Then
                InputLine = LineInput(FileNum)
                ButLockUnlock.IsChecked = LineInput(FileNum)
            End If

            ' Drops the routing caption, then walks the hydrographs in order, as the saver does.
            ' Only Pond Route entries have a routing option, and only option 3 adds Idf fixed
            ' tailwater lines.
            If Not EOF(FileNum) Then
                InputLine = LineInput(FileNum)
                For X = 1 To MaxHyd
                    If HydType(X) = "Pond Route" Then
                        RoutOpt(X) = LineInput(FileNum)
                        If RoutOpt(X) = 3 Then 'flat pond tw values
                            For Y = 1 To Idf
                                FPFixedTW(X, Y) = LineInput(FileNum)
                            Next Y
                        End If
                    End If
                Next X
            Else
                ' With no routing section, RoutOpt is derived for each slot. A connected pond gets
                ' 1, a Pond Route with StartElev above zero gets 2, and everything else gets 0.
                ' For example, PondConnect False with StartElev 100.5 gives 2.
                For X = 1 To MaxHyd 'Convert routing option variables
                    If HydType(X) = "Pond Route" Then
                        If PondConnect(X) = True Then
                            RoutOpt(X) = 1
                        Else
                            If StartElev(X) > 0 Then
                                RoutOpt(X) = 2
                            Else
                                RoutOpt(X) = 0
                            End If
                        End If
                    Else
                        RoutOpt(X) = 0
                    End If
                Next X
            End If

            ' Drops the caption for storms 31 to 61, then reads each storm the same way as the
            ' first block.
            If Not EOF(FileNum) Then
                InputLine = LineInput(FileNum)
                For Y = 31 To 61
                    DistName(Y) = LineInput(FileNum)
                    StmDur(Y) = LineInput(FileNum)
                    ActiveStorm(Y) = LineInput(FileNum)
                    For X = 1 To Idf
                        ActiveP(X) = LineInput(FileNum)
                        Precip(Y, X) = LineInput(FileNum)
                    Next X
                Next Y
                ' An active storm 60 moves to slot 62. Only when 60 is not active is an active 61
                ' moved to 63, so if both are active, 61 stays where it is.
                If ActiveStorm(60) = True Then
                    ActiveStorm(60) = False
                    ActiveStorm(62) = True
                ElseIf ActiveStorm(61) = True Then
                    ActiveStorm(61) = False
                    ActiveStorm(63) = True
                End If
            End If

            ' Values exist only for NRCS Runoff hydrographs. The earlier rename makes renamed SCS
            ' slots count here too.
            If Not EOF(FileNum) Then 'WeightedNRCS 8.23.11
                InputLine = LineInput(FileNum)
                For X = 1 To MaxHyd
                    If HydType(X) = "NRCS Runoff" Then
                        UseWeightedVol(X) = LineInput(FileNum)
                    End If
                Next X
            End If

            ' Drops the "Restrictor Plate Data" caption. Each pond then has a "Pond No" line and
            ' three plate values for outlet 1, which replace the values read earlier.
            If Not EOF(FileNum) Then
                InputLine = LineInput(FileNum)
                For X = 1 To MaxPonds
                    InputLine = LineInput(FileNum) 'Add Pond 11/1/2011
                    CSRPType(1, X) = LineInput(FileNum)
                    CSRP(1, X) = LineInput(FileNum)
                    CSRPDia(1, X) = LineInput(FileNum)
                Next X
            End If

            ' Drops the culvert shape caption. Each pond then has a header line and one shape per
            ' outlet, 0 for circular and 1 for rectangular.
            If Not EOF(FileNum) Then
                InputLine = LineInput(FileNum)
                For X = 1 To MaxPonds
                    InputLine = LineInput(FileNum)
                    For Y = 1 To MaxOutlets
                        CulvShape(Y, X) = LineInput(FileNum) '(outlet,pond)
                    Next Y
                Next X
            End If

            ' Floodplain entries 3 and 4 have no caption, so they are read as soon as data
            ' remains.
            If Not EOF(FileNum) Then
                For X = 1 To Pond
                    FSpDescr(3, X) = LineInput(FileNum)
                    FSpVol(3, X) = LineInput(FileNum)
                    FSpDescr(4, X) = LineInput(FileNum)
                    FSpVol(4, X) = LineInput(FileNum)
                Next X
            End If

            ' Drops the caption for storms 60 to 79. Storms 60 and 61 are read again here and
            ' replace the values from the 31 to 61 block.
            If Not EOF(FileNum) Then
                InputLine = LineInput(FileNum)
                For Y = 60 To 79
                    DistName(Y) = LineInput(FileNum)
                    StmDur(Y) = LineInput(FileNum)
                    ActiveStorm(Y) = LineInput(FileNum)
                    For X = 1 To Idf
                        ActiveP(X) = LineInput(FileNum)
                        Precip(Y, X) = LineInput(FileNum)
                    Next X
                Next Y
            End If

            ' Drops the critical detention caption, then reads the start and end times.
            If Not EOF(FileNum) Then '2.6.2012
                InputLine = LineInput(FileNum)
                CriticalTimeFrom = LineInput(FileNum)
                CriticalTimeTo = LineInput(FileNum)
            End If

            ' Drops the caption for storms 80 to 88.
            If Not EOF(FileNum) Then 'Distribute Example Hydrograph 7.9.2012
                InputLine = LineInput(FileNum)
                For Y = 80 To 88
                    DistName(Y) = LineInput(FileNum)
                    StmDur(Y) = LineInput(FileNum)
                    ActiveStorm(Y) = LineInput(FileNum)
                    For X = 1 To Idf
                        ActiveP(X) = LineInput(FileNum)
                        Precip(Y, X) = LineInput(FileNum)
                    Next X
                Next Y
            End If

            ' The saver writes this caption and its values only when some hydrograph is of type
            ' Malcom, so reaching the end of the file here means there are none.
            If Not EOF(FileNum) Then 'Malcom 9.4.2012
                InputLine = LineInput(FileNum)
                For X = 1 To MaxHyd
                    If HydType(X) = "Malcom" Then
                        MalcomCN(X) = LineInput(FileNum)

                    End If
                Next X
            End If

            ' Close file.
            FileClose(FileNum)

            ' The image is shown only when the flag is set, both names are non-empty and the path
            ' exists.
            If BGImageOn = True And BGImageFilename <> "" And BGImageFilePath <> "" And File.Exists(BGImageFilePath) Then
                Dim myImageBrush As New ImageBrush()
                myImageBrush.ImageSource = New BitmapImage(New Uri(BGImageFilePath, UriKind.RelativeOrAbsolute))
                myImageBrush.Stretch = System.Windows.Media.Stretch.Uniform
                Canvas1.Background = myImageBrush
            Else
                ' Otherwise all background state is cleared, including a flag that points at an
                ' image file that is gone.
                BGImageOn = False
                BGImageFilename = Nothing
                BGImageFilePath = Nothing
                Canvas1.Background = New SolidColorBrush(Colors.White)
                StatusBarBGImageName.Text = ""
            End If

            ' UpdateMRF runs only after a complete read, because an exception jumps past it.
            UpdateMRF()

        Catch ex As Exception
            ' Fields already assigned before the failure keep their new values. Only the cursor,
            ' title and file name are reset here.
            Mouse.OverrideCursor = Nothing
            MsgBox(ex.Message)
            ProjTitle = ""
            HysFilename = ""
            ' Exit Sub in the Catch still runs the Finally block. It skips the reset of INeedSaved
            ' below.
            Exit Sub

        Finally
            ' Close file.
            FileClose(FileNum)

        End Try

        ' Reached only after a successful load. The units mismatch and the Catch both return
        ' earlier.
        INeedSaved.ProjectFile = False
        Mouse.OverrideCursor = Nothing
    End Sub

End Class
