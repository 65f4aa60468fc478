' Writes the whole in-memory project model to the text file at HysFilePath, one value per line,
' then refreshes the reference files and clears the unsaved flag. Values come straight from the
' window's shared arrays and scalars in a fixed order: general settings, storm depths, every
' hydrograph slot, every pond slot, IDF data, custom storms, then later sections. No value carries
' a key, so its meaning comes only from its position. Several sections are written only when a
' type string or flag allows, so any reader has to test the same conditions in the same order. The
' labelled separator lines carry no data.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Input
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports Microsoft.Win32
Partial Public Class MainWindow
    Inherits Window
#Region " Main window Code "

#Region " File Io  "

    ''' <summary>
    ''' Runs on the UI thread because it sets the wait cursor, reads ButLockUnlock and sets Title.
    ''' An exception from the writing or from UpdateMRF is shown in a message box and leaves
    ''' INeedSaved.ProjectFile and the title unchanged.
    ''' </summary>
    Private Sub SaveProjectFileNew()
        ' Shared counter reused by the inner loops over points, junction slots, return periods and
        ' labels.
        Dim i As Integer

        ' Holds the comma-joined SCS row of the current hydrograph, rebuilt for each slot, so
        ' nothing carries over between slots.
        Dim FString As String = ""
        ' Reused for every comma-joined IDF row, both the coefficient rows and the
        ' intermediate-intensity rows.
        Dim FString2 As String = ""

        'WARNING - IF SAVING THIS FILE TYPE - THE 'PATH' NEEDS TO BE CHANGED AND
        'WHEN OPENING THE FILE AND IT IT OPENED IN A DIFFERENT 'PATH' BY A DIFFERENT COMPUTER YOU MUST UPDATE ALL PATHS FOR PICTURE
        'BACKGROUNDS, REF POINT LAYERS ETC.

        'SAVE INPUT DATA TO FILE
        Mouse.OverrideCursor = Cursors.Wait
        Try
            ' The False argument opens the file for overwrite, so an earlier project at the same
            ' path is replaced rather than appended to. The Using block disposes the writer even
            ' when a write throws.
            Using outStream As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(HysFilePath, False)
                ' The first line names the format and the AppVersion that wrote it.
                outStream.WriteLine("VeldaTix Project File " & AppVersion)
                outStream.WriteLine(ProjTitle)
                ' Numbers passed straight to WriteLine are formatted with the writer's current
                ' culture. Booleans become True or False. Only the comma-joined rows below force
                ' the invariant culture.
                outStream.WriteLine(ModelHasBeenModified)
                outStream.WriteLine(PlanSlider.Value)
                outStream.WriteLine(Dur)
                outStream.WriteLine(GoMetric)
                outStream.WriteLine(ShapeFactor)

                ' Each of the 30 storm slots writes its name, duration and active flag, then one
                ' active-flag/depth pair per return period. ActiveP does not depend on the storm,
                ' so the same flags repeat in every slot. With Idf = 5, each slot takes 3 + 10 =
                ' 13 lines, or 390 for the block.
                outStream.WriteLine("VeldaTix Precipitation Data") 'DUMMY Start Header Storm Data
                outStream.WriteLine(PrecipFilename)
                outStream.WriteLine(PrecipFilePath)
                For Y = 1 To 30
                    outStream.WriteLine(DistName(Y))
                    outStream.WriteLine(StmDur(Y))
                    outStream.WriteLine(ActiveStorm(Y))
                    For X = 1 To Idf
                        outStream.WriteLine(ActiveP(X))
                        outStream.WriteLine(Precip(Y, X))
                    Next
                Next

                ' Every slot from 1 to MaxHyd writes its header and type line even when unused, so
                ' the number of hydrograph headers is always MaxHyd, however many slots are in
                ' use.
                outStream.WriteLine("Hydrographs")
                For X = 1 To MaxHyd
                    outStream.WriteLine("Hydrograph No." & Format(X, "##0") & " =========================")
                    outStream.WriteLine(HydType(X))
                    ' In Visual Basic, comparing a String to Nothing with <> is the same as
                    ' comparing it to an empty string. A slot whose type is Nothing or empty
                    ' writes only its header and type line and skips everything below.
                    If HydType(X) <> Nothing Then
                        outStream.WriteLine(HydName(X))
                        outStream.WriteLine(XCoord(X))
                        outStream.WriteLine(YCoord(X))
                        outStream.WriteLine(InflowA(X)) 'Results of adding upstream hydraographs
                        outStream.WriteLine(InflowB(X))
                        outStream.WriteLine("SCS Method =========================")
                        ' The invariant culture keeps the decimal point a period. In a culture
                        ' whose decimal separator is a comma, 2.5 would become 2,5 and split into
                        ' two fields, shifting every later value in the row.
                        FString = AR(X).ToString(CultureInfo.InvariantCulture) & "," & BS(X).ToString(CultureInfo.InvariantCulture) & "," & Hyl(X).ToString(CultureInfo.InvariantCulture) & "," & CN(X).ToString(CultureInfo.InvariantCulture) 'Convert to string separated by commas
                        outStream.WriteLine(FString)
                        outStream.WriteLine("Rational Method =========================")
                        outStream.WriteLine(ALF(X))
                        outStream.WriteLine(RLF(X))
                        ' Four values per return period, written for all Idf periods, active or
                        ' not.
                        For Y = 1 To Idf
                            outStream.WriteLine(MRQT(X, Y))
                            outStream.WriteLine(MRSDF(X, Y))
                            outStream.WriteLine(MRStor(X, Y))
                            outStream.WriteLine(Intens(X, Y))
                        Next

                        outStream.WriteLine("Outputs =========================")
                        outStream.WriteLine(TcMethod(X))
                        outStream.WriteLine(Tc(X))
                        outStream.WriteLine(Lag(X))
                        ' Five lines per return period. The two CenterOfMass components, index 0
                        ' then index 1, go on separate lines.
                        For Y = 1 To Idf
                            outStream.WriteLine(Qpk(X, Y))
                            outStream.WriteLine(Tpk(X, Y))
                            outStream.WriteLine(Vol(X, Y))
                            outStream.WriteLine(CenterOfMass(X, Y, 0))
                            outStream.WriteLine(CenterOfMass(X, Y, 1))
                        Next

                        outStream.WriteLine("Composite C/CN =========================")
                        ' Writes all MaxComposite rows, blank ones included, so this block is
                        ' always 3 × MaxComposite lines.
                        For Y = 1 To MaxComposite  'Composites we can hold per sub
                            outStream.WriteLine(CompDesc(X, Y))
                            outStream.WriteLine(CompA(X, Y))
                            outStream.WriteLine(CompCN(X, Y))
                        Next

                        outStream.WriteLine("TR55 Tc =========================")
                        ' Each of the three rows writes all thirteen sheet, shallow and channel
                        ' fields, whatever flow type the row holds, so the block is always 39
                        ' lines.
                        For Y = 1 To 3   'Sheet, shallow, channel flow
                            outStream.WriteLine(SheetDescr(X, Y))
                            outStream.WriteLine(SheetNv(X, Y))
                            outStream.WriteLine(SheetFl(X, Y))
                            outStream.WriteLine(SheetPrecip(X, Y))
                            outStream.WriteLine(SheetSlope(X, Y))
                            outStream.WriteLine(ShallowFl(X, Y))
                            outStream.WriteLine(ShallowSlope(X, Y))
                            outStream.WriteLine(ShallowSurface(X, Y))
                            outStream.WriteLine(ChannelArea(X, Y))
                            outStream.WriteLine(ChannelWp(X, Y))
                            outStream.WriteLine(ChannelSlope(X, Y))
                            outStream.WriteLine(ChannelNv(X, Y))
                            outStream.WriteLine(ChannelFl(X, Y))
                        Next

                        outStream.WriteLine("Channel Reach =========================")
                        outStream.WriteLine(ReachMethod(X))
                        outStream.WriteLine(ReachX(X))
                        outStream.WriteLine(ReachM(X))
                        outStream.WriteLine(Cv(X))
                        outStream.WriteLine(ReachType(X))
                        outStream.WriteLine(Cl(X)) 'Concrete leinings appear to be Cl NOT Nvr
                        ' One AveVelocity/Rcf pair per return period, for all Idf periods.
                        For Y = 1 To Idf
                            outStream.WriteLine(AveVelocity(X, Y))
                            outStream.WriteLine(Rcf(X, Y))
                        Next

                        outStream.WriteLine("Pond Route =========================")
                        outStream.WriteLine(Rn(X))
                        outStream.WriteLine(StartElev(X))
                        ' Three lines per return period: Mel, Mstor and MaxRiser.
                        For Y = 1 To Idf
                            outStream.WriteLine(Mel(X, Y))
                            outStream.WriteLine(Mstor(X, Y))
                            outStream.WriteLine(MaxRiser(X, Y))
                        Next

                        outStream.WriteLine("Interconnected =========================")
                        outStream.WriteLine(LowerRn(X))
                        ' PondConnect is written just before the block it controls, so the flag
                        ' sits ahead of the data whose presence it decides.
                        outStream.WriteLine(PondConnect(X))
                        If PondConnect(X) = True Then
                            For Y = 1 To Idf
                                ' Inactive return periods are skipped entirely, so the block's
                                ' length depends on ActiveP as well as PondConnect. Each active
                                ' period writes three values, then three per point for Pts + 1
                                ' points. With Pts = 100 that is 3 + 303 = 306 lines.
                                If ActiveP(Y) = True Then
                                    outStream.WriteLine(InMEL(X, Y))
                                    outStream.WriteLine(InMSTOR(X, Y))
                                    outStream.WriteLine(InQPK(X, Y))
                                    For i = 0 To Pts
                                        ' HExfil is indexed by point and period only, not by X, so
                                        ' the same values repeat in every connected hydrograph's
                                        ' block.
                                        outStream.WriteLine(HExfil(i, Y)) 'This stores exfil elevs during connected basins
                                        outStream.WriteLine(InH(i, X, Y))
                                        outStream.WriteLine(IEvT(i, X, Y))
                                    Next
                                End If
                            Next
                        End If

                        outStream.WriteLine("Diversion =========================")
                        outStream.WriteLine(DivertMethod(X))
                        outStream.WriteLine(DivertQ(X))
                        outStream.WriteLine(DivertRatio(X))
                        outStream.WriteLine(DivertStruct(X))
                        outStream.WriteLine(DivertVol(X))
                        ' Only junction slots write the selection table, indexed from 0 through
                        ' MaxHyd, which gives MaxHyd + 1 lines.
                        If HydType(X) = "Junction" Then
                            outStream.WriteLine("Junction =========================")
                            For i = 0 To MaxHyd
                                outStream.WriteLine(ComboSel(X, i))
                            Next
                        End If

                        ' Ordinates are saved only for active return periods. Each period is
                        ' preceded by a descriptive line built from GetReturnPeriod, then Pts + 1
                        ' values from index 0.
                        For i = 1 To Idf
                            If ActiveP(i) = True Then
                                outStream.WriteLine(GetReturnPeriod(i) & " - Year return period")
                                For Y = 0 To Pts
                                    outStream.WriteLine(Hyd(Y, X, i))
                                Next
                            End If
                        Next

                    End If
                Next

                'WRITE POND DATA TO FILE
                For X = 1 To MaxPonds
                    outStream.WriteLine("Pond No." & Format(X, "#0") & " =========================")
                    outStream.WriteLine(Rv(X)) 'Route Pond 'X' through Pond 'Rn(x)'
                    ' The <> "" test also treats a Nothing Rv as empty. Such a pond slot writes
                    ' only its header and Rv line, as unused hydrograph slots do.
                    If Rv(X) <> "" Then
                        outStream.WriteLine("Estimated Storage =========================")
                        outStream.WriteLine(EstStorInflow(X))
                        outStream.WriteLine(EstStorTarget(X))
                        outStream.WriteLine(CurrentTopOfPond(X))
                        ' Four lines per return period, in the order inflow, target flow, target
                        ' stage, required storage.
                        For Y = 1 To Idf
                            outStream.WriteLine(QInflow(Y, X))
                            outStream.WriteLine(QTarget(Y, X))
                            outStream.WriteLine(StageTarget(Y, X))
                            outStream.WriteLine(ReqStor(Y, X))
                        Next

                        outStream.WriteLine("Pond Storage =========================")
                        outStream.WriteLine(Ks(X))
                        outStream.WriteLine(Ksb(X))
                        outStream.WriteLine(Incf(X))
                        outStream.WriteLine(Stel(X))
                        outStream.WriteLine(Bw(X))
                        outStream.WriteLine(Conic(X))

                        outStream.WriteLine("UG Chambers =========================")
                        outStream.WriteLine(UGInv(X))
                        outStream.WriteLine(UGRise(X))
                        outStream.WriteLine(UGShape(X))
                        outStream.WriteLine(UGSpan(X))
                        outStream.WriteLine(UGLength(X))
                        outStream.WriteLine(Nb(X))
                        outStream.WriteLine(UGSlope(X))
                        outStream.WriteLine(Header(X))
                        outStream.WriteLine(UGVoids(X))
                        outStream.WriteLine(UGRows(X))
                        outStream.WriteLine(UGEncasement(X))
                        outStream.WriteLine(UGEncElev(X))
                        outStream.WriteLine(UGEncWidth(X))
                        outStream.WriteLine(UGEncHt(X))

                        outStream.WriteLine("Trapezoid =========================")
                        outStream.WriteLine(BtmBtmElev(X))
                        outStream.WriteLine(BtmLength(X))
                        outStream.WriteLine(BtmWidth(X))
                        outStream.WriteLine(BtmSS(X))
                        outStream.WriteLine(BtmDepth(X))
                        outStream.WriteLine(BtmVoids(X))
                        outStream.WriteLine(BtmRows(X))

                        outStream.WriteLine("Contours =========================")
                        outStream.WriteLine(CBtmElev(X))
                        outStream.WriteLine(CVoids(X))
                        outStream.WriteLine(CVolumeBy(X))
                        outStream.WriteLine(CRows(X))

                        outStream.WriteLine("Manual =========================")
                        outStream.WriteLine(MBtmElev(X))
                        outStream.WriteLine(MRows(X))

                        outStream.WriteLine("Stage-Storage-Discharge =========================")
                        ' Four storage tables, indexes 0 to 3, each write their type and then
                        ' Grows + 1 rows of five values. With Grows = 10 that is 4 × (1 + 55) =
                        ' 224 lines. No row count is stored, so the length depends on Grows at
                        ' save time.
                        For Y = 0 To 3
                            outStream.WriteLine(StorageType(Y, X)) 'Storage Type BLANK, UG Chambers, Trapezoid, Contour
                            For i = 0 To Grows 'Array now sized by user input - largest value written to file is Grows
                                outStream.WriteLine(Stg(Y, i, X))
                                outStream.WriteLine(Elev(Y, i, X))
                                outStream.WriteLine(Cnt(Y, i, X))
                                outStream.WriteLine(Ins(Y, i, X))
                                outStream.WriteLine(Ts(Y, i, X))
                            Next
                        Next
                        ' PondPts + 1 rows of six values each, from index 0.
                        For Y = 0 To PondPts
                            outStream.WriteLine(Stag(Y, X))
                            outStream.WriteLine(Dis(Y, X))
                            outStream.WriteLine(Acst(Y, X))
                            outStream.WriteLine(Ele(Y, X))
                            outStream.WriteLine(Inst(Y, X))
                            outStream.WriteLine(Cta(Y, X))
                        Next
                        outStream.WriteLine(Tail(X))
                        ' Only the RiserHG entry at index PondPts, the last row, is saved, not the
                        ' whole column.
                        outStream.WriteLine(RiserHG(PondPts, X))
                        outStream.WriteLine(ExfilRate(X))
                        outStream.WriteLine(ExtractExfilOutflow(X))
                        outStream.WriteLine(ExfilContour(X))
                        outStream.WriteLine("Exfiltration Qs =========================")
                        ' One exfiltration flow per stage row, PondPts + 1 lines.
                        For i = 0 To PondPts
                            outStream.WriteLine(QExfil(i, X))
                        Next
                        outStream.WriteLine("User Qs =========================")
                        For i = 0 To PondPts
                            outStream.WriteLine(KnownQ(i, X))
                        Next
                        outStream.WriteLine("Culverts & Weir Qs =========================")
                        ' For each outlet the loop writes 4 × (PondPts + 1) regime and flow lines,
                        ' then the culvert fields and the weir fields. RiserShape depends only on
                        ' the pond, so it is written once for each outlet.
                        For Y = 1 To MaxOutlets
                            For i = 0 To PondPts
                                outStream.WriteLine(Regime(i, Y, X))
                                outStream.WriteLine(WeirRegime(i, Y, X))
                                outStream.WriteLine(QCulv(i, Y, X)) 'Corrected 5-5-10
                                outStream.WriteLine(QWeir(i, Y, X))
                            Next

                            outStream.WriteLine("Culverts =========================")
                            outStream.WriteLine(CulvType(Y, X)) 'I + column no
                            outStream.WriteLine(CSR(Y, X))
                            outStream.WriteLine(CSS(Y, X))
                            outStream.WriteLine(CSN(Y, X))
                            outStream.WriteLine(CSI(Y, X))
                            outStream.WriteLine(CSC(Y, X))
                            outStream.WriteLine(NV(Y, X))
                            outStream.WriteLine(SINV(Y, X))
                            outStream.WriteLine(RL(Y, X))
                            outStream.WriteLine(CSM(Y, X))
                            outStream.WriteLine(ActiveCulv(Y, X))
                            outStream.WriteLine("Weirs =========================")
                            outStream.WriteLine(RiserShape(X))
                            outStream.WriteLine(WSL(Y, X))
                            outStream.WriteLine(WSC(Y, X))
                            outStream.WriteLine(WSEL(Y, X))
                            outStream.WriteLine(WSELUp(Y, X))
                            outStream.WriteLine(WSEX(Y, X))
                            outStream.WriteLine(WSM(Y, X))
                            outStream.WriteLine(WType(Y, X))
                            outStream.WriteLine(ActiveWeir(Y, X))

                        Next
                    End If
                Next

                ' The IDF section header precedes the source file name and path, the development
                ' method, the type and the chart title.
                outStream.WriteLine("VeldaTix IDF Data")
                outStream.WriteLine(IdfFilename)
                outStream.WriteLine(IDFFilePath)
                outStream.WriteLine(IDFDevMethod)
                outStream.WriteLine(IdfType)
                outStream.WriteLine(IDFChartTitle)
                ' Only FHA and Poly get the two descriptive lines. Any other IdfType writes none,
                ' so the section's length depends on IdfType.
                Select Case IdfType
                    Case "FHA"
                        outStream.WriteLine("I = B/(Tc + D)^E)")
                        outStream.WriteLine("Equation Coefficients = B, D, E, n/a")
                    Case "Poly"
                        outStream.WriteLine("I = A + BX + CX^2 + DX^3")
                        outStream.WriteLine("Equation Coefficients = A, B, C, D")
                End Select
                For X = 1 To Idf
                    ' Five coefficients per return period, joined with the invariant culture for
                    ' the same reason as the SCS row.
                    FString2 = Cf(X).ToString(CultureInfo.InvariantCulture) & "," & CoeffB(X).ToString(CultureInfo.InvariantCulture) & "," & CoeffD(X).ToString(CultureInfo.InvariantCulture) & "," & CoeffE(X).ToString(CultureInfo.InvariantCulture) & "," & CoeffF(X).ToString(CultureInfo.InvariantCulture) 'Convert to string separated by commas
                    outStream.WriteLine(FString2)
                Next
                outStream.WriteLine("Intermediate Intensity Values = 5-min, 15-min, 30-min, 60-min")
                For X = 1 To Idf
                    ' Four intermediate intensities per return period, again culture-independent.
                    FString2 = Min5(X).ToString(CultureInfo.InvariantCulture) & "," & Min15(X).ToString(CultureInfo.InvariantCulture) & "," & Min30(X).ToString(CultureInfo.InvariantCulture) & "," & Min60(X).ToString(CultureInfo.InvariantCulture) 'Convert to string separated by commas
                    outStream.WriteLine(FString2)
                Next
                outStream.WriteLine("VeldaTix Custom Design Storm")
                outStream.WriteLine(CustomStormFilename)
                outStream.WriteLine(CustomStormFilePath)
                ' Slots 21 through 30 write their name, time increment and duration here, with
                ' their ordinate lists only when the test below passes.
                For Y = 21 To 30 '10 custom storm capability
                    outStream.WriteLine(DistName(Y))
                    outStream.WriteLine(StmTI(Y))
                    outStream.WriteLine(StmDur(Y))
                    ' A StmTI of zero or less skips the lists, so the count below never divides by
                    ' zero. A StmDur of zero passes the test but gives an empty loop, leaving only
                    ' the two label lines.
                    If StmTI(Y) > 0 And StmDur(Y) >= 0 Then
                        outStream.WriteLine("Dimensionless Cumulative Values")
                        ' The value count is the duration times 60 divided by the increment. For
                        ' StmDur = 6 and StmTI = 5 that is 360 / 5 = 72 cumulative values, and the
                        ' incremental list below has the same count. Only index 0 of the third
                        ' dimension is saved.
                        For X = 1 To (StmDur(Y) * 60) / StmTI(Y)
                            outStream.WriteLine(Pt(Y, X, 0))
                        Next
                        outStream.WriteLine("Dimensionless Incremental Values")
                        For X = 1 To (StmDur(Y) * 60) / StmTI(Y)
                            outStream.WriteLine(Pr(Y, X, 0))
                        Next
                    End If
                Next
                ' The background image's on/off flag, then its file name and path.
                outStream.WriteLine(BGImageOn)
                outStream.WriteLine(BGImageFilename)
                outStream.WriteLine(BGImageFilePath)
                ' For each pond, the first two FSp description/volume pairs, then CSRP and WSClog
                ' for every outlet. FSp slots 3 and 4 are written later.
                For X = 1 To MaxPonds
                    outStream.WriteLine(FSpDescr(1, X))
                    outStream.WriteLine(FSpVol(1, X))
                    outStream.WriteLine(FSpDescr(2, X))
                    outStream.WriteLine(FSpVol(2, X))
                    For Y = 1 To MaxOutlets
                        outStream.WriteLine(CSRP(Y, X))
                        outStream.WriteLine(WSClog(Y, X))
                    Next
                Next
                ' Eight chamber settings for every pond slot, including ponds whose Rv is empty.
                For X = 1 To MaxPonds
                    outStream.WriteLine(UGModel(X))
                    outStream.WriteLine(UGSpacing(X))
                    outStream.WriteLine(UGAbove(X))
                    outStream.WriteLine(UGBelow(X))
                    outStream.WriteLine(UGSides(X))
                    outStream.WriteLine(UGEnds(X))
                    outStream.WriteLine(UGChStor(X))
                    outStream.WriteLine(UGByManuf(X))
                Next
                ' The three IDF index values are written in the order 6, 8, 7.
                outStream.WriteLine("Return Period Settings")
                outStream.WriteLine(IDFIndex6)
                outStream.WriteLine(IDFIndex8)
                outStream.WriteLine(IDFIndex7)
                outStream.WriteLine("User-defined Labels")
                ' The count comes first, then six lines per label, so with no labels only the
                ' count is written.
                outStream.WriteLine(LbIndex)
                For i = 1 To LbIndex
                    outStream.WriteLine(MyLabel(i).X)
                    outStream.WriteLine(MyLabel(i).Y)
                    outStream.WriteLine(MyLabel(i).Text)
                    outStream.WriteLine(MyLabel(i).FName.ToString)
                    outStream.WriteLine(MyLabel(i).FSize)
                    outStream.WriteLine(MyLabel(i).FColor.ToString)
                Next

                outStream.WriteLine("Hydrograph Name Prefixes")
                For X = 1 To MaxHyd
                    outStream.WriteLine(HydNamePrefix(X))
                Next
                outStream.WriteLine("Basin Model Lock")
                ' IsChecked is a nullable Boolean. WriteLine writes True or False, or an empty
                ' line when it is Nothing.
                outStream.WriteLine(ButLockUnlock.IsChecked) 'Added 8-3-10
                outStream.WriteLine("Routing Options and Tailwater")
                ' Only Pond Route slots write RoutOpt, and only option 3 adds Idf tailwater
                ' values. No slot number is written, so which hydrograph a line belongs to follows
                ' only from the HydType sequence.
                For X = 1 To MaxHyd
                    If HydType(X) = "Pond Route" Then
                        outStream.WriteLine(RoutOpt(X))
                        If RoutOpt(X) = 3 Then
                            For Y = 1 To Idf
                                outStream.WriteLine(FPFixedTW(X, Y)) 'Array validate 3-28-10
                            Next
                        End If
                    End If
                Next
                'Writes Storms 31 thru 61
                outStream.WriteLine("VeldaTix Precipitation Data for Storms 31 thru 61") 'DUMMY Start Header Storm Data
                ' Same per-storm layout as the first precipitation block, for slots 31 through 61.
                For Y = 31 To 61
                    outStream.WriteLine(DistName(Y))
                    outStream.WriteLine(StmDur(Y))
                    outStream.WriteLine(ActiveStorm(Y))
                    For X = 1 To Idf
                        outStream.WriteLine(ActiveP(X))
                        outStream.WriteLine(Precip(Y, X))
                    Next
                Next
                outStream.WriteLine("Weighted Volume Method?")
                ' Only NRCS Runoff slots write a value, in slot order and with no index.
                For X = 1 To MaxHyd
                    If HydType(X) = "NRCS Runoff" Then
                        outStream.WriteLine(UseWeightedVol(X))
                    End If
                Next

                'Write Orfice Plate Data
                outStream.WriteLine("Restrictor Plate Data")
                ' Only outlet 1 of each pond is saved here. Its CSRP value is also written in the
                ' earlier per-outlet loop.
                For X = 1 To MaxPonds
                    outStream.WriteLine("Pond No " & X.ToString)
                    outStream.WriteLine(CSRPType(1, X))
                    outStream.WriteLine(CSRP(1, X))
                    outStream.WriteLine(CSRPDia(1, X)) 'Added 3-28-10
                Next
                outStream.WriteLine("Pond Culvert / Orifice Shape. 0-Cir, 1-Rect")
                ' One shape code per outlet, using the 0/1 encoding given in the header line
                ' above.
                For X = 1 To MaxPonds
                    outStream.WriteLine("Pond No " & X.ToString)
                    For Y = 1 To MaxOutlets
                        outStream.WriteLine(CulvShape(Y, X))
                    Next
                Next
                ' FSp slots 3 and 4 for every pond, following the pairs 1 and 2 saved earlier.
                For X = 1 To MaxPonds
                    outStream.WriteLine(FSpDescr(3, X))
                    outStream.WriteLine(FSpVol(3, X))
                    outStream.WriteLine(FSpDescr(4, X))
                    outStream.WriteLine(FSpVol(4, X))
                Next
                'Writes Storms 60 thru 79
                outStream.WriteLine("VeldaTix Precipitation Data for Storms 60 thru 79") 'DUMMY Start Header Storm Data
                ' Same per-storm layout for slots 60 through 79.
                For Y = 60 To 79
                    outStream.WriteLine(DistName(Y))
                    outStream.WriteLine(StmDur(Y))
                    outStream.WriteLine(ActiveStorm(Y))
                    For X = 1 To Idf
                        outStream.WriteLine(ActiveP(X))
                        outStream.WriteLine(Precip(Y, X))
                    Next
                Next
                outStream.WriteLine("Critical Volumetric Detention Critera, Begining and Ending times in hours") 'Add 11-7-12
                ' The two critical times follow their header: the start first, then the end.
                outStream.WriteLine(CriticalTimeFrom)
                outStream.WriteLine(CriticalTimeTo)
                'Writes Storms 80 thru 88
                outStream.WriteLine("VeldaTix Precipitation Data for Storms 80 thru 88") 'DUMMY Start Header Storm Data
                ' Same per-storm layout for slots 80 through 88.
                For Y = 80 To 88
                    outStream.WriteLine(DistName(Y))
                    outStream.WriteLine(StmDur(Y))
                    outStream.WriteLine(ActiveStorm(Y))
                    For X = 1 To Idf
                        outStream.WriteLine(ActiveP(X))
                        outStream.WriteLine(Precip(Y, X))
                    Next
                Next
                'Check for presence of Malcom Hydrographs and if one exists then save the CN used by Malcom here
                'Now the problem with this is that we may have created the Malcom hud prior to entering the table data and as such the Malcom method will be empty
                'If we fill it with the users imediate request CN value then the results will be wrong because we have not yet entered the custom atlas table data
                Dim Exists As Boolean = False
                ' Exit For stops at the first Malcom slot, since only whether one exists matters
                ' here.
                For X = 1 To MaxHyd
                    If HydType(X) = "Malcom" Then Exists = True : Exit For
                Next
                ' The header and values appear only when at least one Malcom hydrograph exists;
                ' otherwise the file ends after the storm data. Values are in slot order with no
                ' index.
                If Exists = True Then 'Save Malcom CN string or Switch
                    outStream.WriteLine("Malcom Method CN")
                    For X = 1 To MaxHyd
                        If HydType(X) = "Malcom" Then
                            outStream.WriteLine(MalcomCN(X))
                        End If
                    Next
                End If
                ' Closing before UpdateMRF runs means the project file is complete on disk before
                ' the reference files are updated.
                outStream.Close()
            End Using

            'Update reference files
            UpdateMRF()
        Catch eX As Exception
            ' Exit Sub inside Catch still runs the Finally block below.
            Mouse.OverrideCursor = Nothing
            MsgBox(eX.Message)
            Exit Sub
        Finally
            ' Runs on both success and failure, so the wait cursor never stays set.
            Mouse.OverrideCursor = Nothing
        End Try

        ' These lines run only when the save succeeded. A failed save returns from the Catch above,
        ' so the project stays marked unsaved and the title is left as it was.
        Mouse.OverrideCursor = Nothing
        INeedSaved.ProjectFile = False
        ' The title uses HysFilename, not the full HysFilePath that was written to.
        Title = HysFilename & " - VeldaTix 2025 " & AppVersion
    End Sub

#End Region 'Done

#End Region

End Class
