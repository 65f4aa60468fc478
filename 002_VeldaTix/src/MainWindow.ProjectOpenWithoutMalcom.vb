' Loads a saved hydrology project from the text file at HysFilePath into the window's shared
' fields and arrays, then refreshes the drawing canvas and status bar. OpenProjectFile reads the
' file one line at a time with LineInput, in a fixed order. The order is header, storms,
' hydrographs and junctions, ponds, IDF coefficients, point storms, then optional trailing blocks.
' Because positions alone identify each value, every read, including the throwaway reads into
' Hydrology that pass over blank and caption lines, must stay in step with the file's layout. The
' sizes of the repeating blocks come from counts such as NoStorms, Idf, MaxHyd, MaxPonds, Pts,
' PondPts, Grows and MaxOutlets.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.ProjectionCamera
Imports C1.WPF.C1Chart
Imports System.Windows.Threading
Imports C1.C1Excel
Imports Microsoft.Msdn.Samples.GraphicObjects
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Printing
Imports C1.WPF
Imports System.Deployment
Imports C1.WPF.FlexGrid
Imports System.Windows.Ink
Imports C1.WPF.C1Ribbon
Imports System.Security.Cryptography
Imports System.Windows.Media.Animation
Imports System.Windows.Threading.DispatcherOperation

Partial Public Class MainWindow
    Inherits Window

#Region "OPEN/SAVE"

#Region "OPEN CONTEXT"
#End Region 'OPEN CONTEXT

    ''' <summary>
    ''' Values are assigned straight into the window's fields as they are read, with no staging
    ''' copy. If an error stops the load partway, every field read before the failure keeps its new
    ''' value and the rest keep whatever they held before.
    ''' </summary>
    Public Sub OpenProjectFile()

        ' Holds True and is compared against the file's unit flag, so the ElseIf below is simply
        ' the metric-file case.
        Dim Expression As Boolean = True
        Dim FF As Integer
        Dim KeyWord As String
        Dim BU As Boolean
        Dim Z As Integer
        Dim Hydrology As String
        Dim TempAR As String
        Dim TempBS As String
        Dim TempHyl As String
        Dim TempCN As String
        Dim Totals() As String
        Dim StorLag As Integer
        Dim PondLimit As Integer
        Dim PlanVal As Double = 1

        ' Starts as the current Dur, but the header read below always replaces it before it is
        ' used.
        Dim DurVal As Integer = Dur
        Dim MHO As Boolean = False

        Try
            ' FreeFile returns an unused file number, and the Finally block closes that number on
            ' every exit path.
            FF = FreeFile()
            FileOpen(FF, HysFilePath, OpenMode.Input)
            ' The first line is read and discarded; Hydrology serves throughout as a sink for
            ' lines whose content is not needed.
            Hydrology = LineInput(FF)
            ProjTitle = LineInput(FF)
            ' LineInput returns text, and these assignments rely on implicit conversion to
            ' Boolean, Double and Integer. A line such as "True" or "2" converts, while text that
            ' cannot convert raises an error that the Catch block reports.
            MHO = LineInput(FF)
            PlanVal = LineInput(FF)
            DurVal = LineInput(FF)

            ' MHO, PlanVal and DurVal are only held in locals until this unit check passes. A
            ' rejected file therefore leaves ModelHasBeenModified, the plan slider and Dur
            ' untouched.
            BU = LineInput(FF)      'True = metric, False = U.S. Customary

            ' A mismatch between the file's unit flag and GoMetric aborts the load. If BU is False
            ' and GoMetric is True, the user is told to switch to U.S. Customary; otherwise the
            ' message asks for Metric.
            If BU <> GoMetric Then
                If BU = False Then
                    Msg = "The units of this file are in U.S. Customary"
                    Msg &= vbCr & "Please reset your System Units to U.S. Customary before opening."
                ElseIf BU = Expression Then
                    'U.S. to metric
                    Msg = "The units of this file are in Metric."
                    Msg &= vbCr & "Please reset your System Units to Metric before opening."
                End If
                MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Hand)
                ' Exit Sub skips the cleanup after the Try block, so the unsaved flag and file
                ' name are reset here. The wait cursor was never set on this path, so it needs no
                ' reset.
                FileClose(FF)
                ProjTitle = ""
                INeedSaved.ProjectFile = False
                HysFilename = ""
                Exit Sub
            Else
                'OK to open
                Mouse.OverrideCursor = Cursors.Wait

                ' The header values are applied only now that the units match.
                ModelHasBeenModified = MHO
                PlanSlider.Value = PlanVal

                Dur = DurVal

                ' After this come three more header lines, the precipitation file name and path,
                ' and then one record per storm.
                ShapeFactor = LineInput(FF)     'Uses .25 format
                Hydrology = LineInput(FF)
                PrecipFilename = LineInput(FF)
                PrecipFilePath = LineInput(FF)
                ' Each storm stores its name, duration and active flag, followed by one ActiveP
                ' flag and one depth per IDF index. ActiveP is indexed only by X, so after the
                ' loop it holds the values written for the last storm, NoStorms.
                For Y = 1 To NoStorms
                    DistName(Y) = LineInput(FF)
                    StmDur(Y) = LineInput(FF)
                    ActiveStorm(Y) = LineInput(FF)
                    For X = 1 To Idf
                        ActiveP(X) = LineInput(FF)
                        Precip(Y, X) = LineInput(FF)
                    Next
                Next

                Hydrology = LineInput(FF)
                ' Each of the MaxHyd slots begins with a separator line and a type line. An empty
                ' type marks an unused slot, and reading moves straight on to the next slot's two
                ' lines.
                For X = 1 To MaxHyd
                    'Get hydrograph or junction info

                    Hydrology = LineInput(FF)
                    HydType(X) = LineInput(FF)

                    If HydType(X) = "" Then
                    Else
                        'Must be a hydrology, pond or junction
                        HydName(X) = LineInput(FF)
                        XCoord(X) = LineInput(FF)       'only OS uses these
                        YCoord(X) = LineInput(FF)
                        InflowA(X) = LineInput(FF)      'only OS Pond uses these
                        InflowB(X) = LineInput(FF)

                        ' Two lines are skipped before reaching the comma-separated area line.
                        Hydrology = LineInput(FF)
                        Hydrology = LineInput(FF)
                        ' The line is split on commas, and Val turns each piece into a number,
                        ' yielding 0 for non-numeric text. For example, "12.5,3,0.8,75" gives AR
                        ' 12.5, BS 3, Hyl 0.8 and CN 75. A line with fewer than four pieces makes
                        ' Totals(3) raise an index error.
                        Totals = Hydrology.Split(",")
                        AR(X) = CSng(Val(Totals(0)))
                        BS(X) = CSng(Val(Totals(1)))
                        Hyl(X) = CSng(Val(Totals(2)))
                        CN(X) = CSng(Val(Totals(3)))

                        Hydrology = LineInput(FF)
                        ALF(X) = LineInput(FF)
                        RLF(X) = LineInput(FF)

                        ' One record of four values is read per IDF index, from 1 to Idf.
                        For Y = 1 To Idf
                            MRQT(X, Y) = LineInput(FF)
                            MRSDF(X, Y) = LineInput(FF)
                            MRStor(X, Y) = LineInput(FF)
                            Intens(X, Y) = LineInput(FF)
                        Next

                        Hydrology = LineInput(FF)
                        TcMethod(X) = LineInput(FF)
                        Tc(X) = LineInput(FF)
                        Lag(X) = LineInput(FF)

                        For Y = 1 To Idf
                            Qpk(X, Y) = LineInput(FF)
                            Tpk(X, Y) = LineInput(FF)
                            Vol(X, Y) = LineInput(FF)
                            CenterOfMass(X, Y, 0) = LineInput(FF)       'X
                            CenterOfMass(X, Y, 1) = LineInput(FF)       'Y
                        Next

                        Hydrology = LineInput(FF)
                        For Y = 1 To MaxComposite
                            CompDesc(X, Y) = LineInput(FF)
                            CompA(X, Y) = LineInput(FF)
                            CompCN(X, Y) = LineInput(FF)
                        Next

                        Hydrology = LineInput(FF)
                        ' Exactly three rows of sheet, shallow and channel flow inputs are stored
                        ' per slot, whatever Tc method is chosen.
                        For Y = 1 To 3
                            SheetDescr(X, Y) = LineInput(FF)
                            SheetNv(X, Y) = LineInput(FF)
                            SheetFl(X, Y) = LineInput(FF)
                            SheetPrecip(X, Y) = LineInput(FF)
                            SheetSlope(X, Y) = LineInput(FF)

                            ShallowFl(X, Y) = LineInput(FF)
                            ShallowSlope(X, Y) = LineInput(FF)
                            ShallowSurface(X, Y) = LineInput(FF)

                            ChannelArea(X, Y) = LineInput(FF)
                            ChannelWp(X, Y) = LineInput(FF)
                            ChannelSlope(X, Y) = LineInput(FF)
                            ChannelNv(X, Y) = LineInput(FF)
                            ChannelFl(X, Y) = LineInput(FF)
                        Next

                        Hydrology = LineInput(FF)
                        ReachMethod(X) = LineInput(FF)
                        ReachX(X) = LineInput(FF)
                        ReachM(X) = LineInput(FF)
                        Cv(X) = LineInput(FF)
                        ReachType(X) = LineInput(FF)
                        Cl(X) = LineInput(FF)

                        For Y = 1 To Idf
                            AveVelocity(X, Y) = LineInput(FF)
                            Rcf(X, Y) = LineInput(FF)
                        Next

                        Hydrology = LineInput(FF)
                        Rn(X) = LineInput(FF)   'HydOrder
                        StartElev(X) = LineInput(FF)

                        For Y = 1 To Idf
                            Mel(X, Y) = LineInput(FF)
                            Mstor(X, Y) = LineInput(FF)
                            MaxRiser(X, Y) = LineInput(FF)
                        Next

                        'Routing via Storage-Indication Only
                        Hydrology = LineInput(FF)
                        LowerRn(X) = LineInput(FF)      'StartHighwater

                        'Pond Connections Only
                        PondConnect(X) = LineInput(FF)
                        ' This block exists only when the connection flag reads True. Within it,
                        ' only IDF indexes whose ActiveP flag is True have data, so the file must
                        ' match the ActiveP values loaded in the storm section above.
                        If PondConnect(X) = True Then
                            For Y = 1 To Idf
                                If ActiveP(Y) = False Then
                                Else
                                    InMEL(X, Y) = LineInput(FF)
                                    InMSTOR(X, Y) = LineInput(FF)
                                    InQPK(X, Y) = LineInput(FF)
                                    For Z = 0 To Pts
                                        ' HExfil carries no hydrograph index. When several
                                        ' connected slots are read, the values from the last one
                                        ' read remain.
                                        HExfil(Z, Y) = LineInput(FF)
                                        InH(Z, X, Y) = LineInput(FF)
                                        IEvT(Z, X, Y) = LineInput(FF)
                                    Next
                                End If
                            Next
                        End If

                        Hydrology = LineInput(FF)
                        DivertMethod(X) = LineInput(FF)
                        DivertQ(X) = LineInput(FF)
                        DivertRatio(X) = LineInput(FF)
                        DivertStruct(X) = LineInput(FF)
                        DivertVol(X) = LineInput(FF)

                        'If hydrology is a junction then get combo data
                        If HydType(X) = "Junction" Then
                            ' Junctions add a caption line plus MaxHyd + 1 selection flags,
                            ' indexed 0 through MaxHyd.
                            Hydrology = LineInput(FF)
                            For Z = 0 To MaxHyd
                                ComboSel(X, Z) = LineInput(FF)
                            Next
                        End If

                        'Precip data
                        For Z = 1 To Idf
                            ' Hydrograph ordinates are stored only for active IDF indexes. Each is
                            ' preceded by a caption line and holds Pts + 1 values converted with
                            ' Val.
                            If ActiveP(Z) = False Then
                            Else
                                Hydrology = LineInput(FF)
                                'Pts ID TS Qpk Vol
                                For Y = 0 To Pts
                                    Hyd(Y, X, Z) = Val(LineInput(FF))
                                Next
                            End If
                        Next
                    End If
                Next X

                'Get the pond data, if any
                Dim nexttest As String

                ' PondLimit later sets how many pond records the spoil-volume block reads. It
                ' stays MaxPonds unless the pond section ends early.
                PondLimit = MaxPonds
                For X = 1 To MaxPonds
                    Hydrology = LineInput(FF)
                    ' Each pond record must start with a "Pond No" line. An empty Rv line after it
                    ' means the pond has no further data, and reading moves to the next pond.
                    If Hydrology.StartsWith("Pond No") Then
                        'Does next line have Rational Method identifier and name, or the start of another .hys file?
                        Rv(X) = LineInput(FF)

                        If Rv(X) = "" Then
                        Else
                            ' The pond reads below walk through a series of sub-blocks, each
                            ' introduced by one skipped line.
                            Hydrology = LineInput(FF)       'Blank line before Design Storm data

                            EstStorInflow(X) = LineInput(FF)        '0 = .esr file, 1 = hyg, 2 = hyd storm
                            EstStorTarget(X) = LineInput(FF)        '0 = no target, 1 = local, 2 = global

                            CurrentTopOfPond(X) = LineInput(FF)

                            For Y = 1 To Idf
                                QInflow(Y, X) = LineInput(FF)
                                QTarget(Y, X) = LineInput(FF)
                                StageTarget(Y, X) = LineInput(FF)
                                ReqStor(Y, X) = LineInput(FF)
                            Next

                            Hydrology = LineInput(FF)       'Blank line before Hydraulic Geometry data
                            Ks(X) = LineInput(FF)
                            Ksb(X) = LineInput(FF)
                            Incf(X) = LineInput(FF)
                            Stel(X) = LineInput(FF)
                            Bw(X) = LineInput(FF)
                            Conic(X) = LineInput(FF)

                            Hydrology = LineInput(FF)       'Blank line before Underground Storage data
                            UGInv(X) = LineInput(FF)
                            UGRise(X) = LineInput(FF)
                            UGShape(X) = LineInput(FF)      '0 = circle, 1 = baseline
                            UGSpan(X) = LineInput(FF)
                            UGLength(X) = LineInput(FF)
                            Nb(X) = LineInput(FF)
                            UGSlope(X) = LineInput(FF)
                            Header(X) = LineInput(FF)

                            UGVoids(X) = LineInput(FF)      '0 = False, non zero = True; UGVoids is value of void ratio
                            UGRows(X) = LineInput(FF)
                            UGEncasement(X) = LineInput(FF)
                            UGEncElev(X) = LineInput(FF)
                            UGEncWidth(X) = LineInput(FF)
                            UGEncHt(X) = LineInput(FF)

                            Hydrology = LineInput(FF)       'Blank line before Under the Block Basin Storage data
                            BtmBtmElev(X) = LineInput(FF)
                            BtmLength(X) = LineInput(FF)
                            BtmWidth(X) = LineInput(FF)
                            BtmSS(X) = LineInput(FF)
                            BtmDepth(X) = LineInput(FF)
                            BtmVoids(X) = LineInput(FF)
                            BtmRows(X) = LineInput(FF)

                            Hydrology = LineInput(FF)       'Blank line before Channel Storage data
                            CBtmElev(X) = LineInput(FF)
                            CVoids(X) = LineInput(FF)
                            CVolumeBy(X) = LineInput(FF)
                            CRows(X) = LineInput(FF)

                            Hydrology = LineInput(FF)       'Blank line before Manufacture Storage data
                            MBtmElev(X) = LineInput(FF)
                            MRows(X) = LineInput(FF)

                            Hydrology = LineInput(FF)       'Blank line before geometry for discrete and surface storage data

                            ' Four storage-type rows, indexed 0 to 3, each hold Grows + 1 sets of
                            ' five values.
                            For Y = 0 To 3
                                StorageType(Y, X) = LineInput(FF)
                                For Z = 0 To Grows
                                    Stg(Y, Z, X) = LineInput(FF)
                                    Elev(Y, Z, X) = LineInput(FF)
                                    Cnt(Y, Z, X) = LineInput(FF)
                                    Ins(Y, Z, X) = LineInput(FF)
                                    Ts(Y, Z, X) = LineInput(FF)
                                Next
                            Next

                            ' The stage-storage-discharge table holds PondPts + 1 rows.
                            For Y = 0 To PondPts
                                Stag(Y, X) = LineInput(FF)
                                Dis(Y, X) = LineInput(FF)
                                Acst(Y, X) = LineInput(FF)
                                Ele(Y, X) = LineInput(FF)
                                Inst(Y, X) = LineInput(FF)
                                Cta(Y, X) = LineInput(FF)
                            Next

                            Tail(X) = LineInput(FF)     'Tailwater
                            ' Only the last row, PondPts, of RiserHG is filled from the file.
                            RiserHG(PondPts, X) = LineInput(FF)

                            ExfilRate(X) = LineInput(FF)
                            ExtractExfilOutflow(X) = LineInput(FF)
                            ExfilContour(X) = LineInput(FF)
                            Hydrology = LineInput(FF)       'Blank line before Exfiltration data

                            'Get exfiltration rate data
                            For Z = 0 To PondPts
                                QExfil(Z, X) = LineInput(FF)
                            Next

                            Hydrology = LineInput(FF)       'Blank line before Get Starting Q arrays

                            'Starting Q's
                            For Z = 0 To PondPts
                                KnownQ(Z, X) = LineInput(FF)
                            Next

                            Hydrology = LineInput(FF)       'Blank line before pond outlet data

                            'Culvert Struct Outflow(2 max)
                            For Y = 1 To MaxOutlets
                                ' For each of MaxOutlets outlets, PondPts + 1 rows of culvert and
                                ' weir regime and flow are read, then a caption line, then the
                                ' outlet's culvert and weir settings.
                                For Z = 0 To PondPts
                                    Regime(Z, Y, X) = LineInput(FF)
                                    WeirRegime(Z, Y, X) = LineInput(FF)
                                    QCulv(Z, Y, X) = LineInput(FF)
                                    QWeir(Z, Y, X) = LineInput(FF)

                                Next
                                Hydrology = LineInput(FF)
                                CulvType(Y, X) = LineInput(FF)
                                CSR(Y, X) = LineInput(FF)
                                CSS(Y, X) = LineInput(FF)
                                CSN(Y, X) = LineInput(FF)
                                CSI(Y, X) = LineInput(FF)
                                CSC(Y, X) = LineInput(FF)
                                NV(Y, X) = LineInput(FF)            '.013
                                SINV(Y, X) = LineInput(FF)  '1.27
                                RL(Y, X) = LineInput(FF)
                                CSM(Y, X) = LineInput(FF)
                                ActiveCulv(Y, X) = LineInput(FF)
                                Hydrology = LineInput(FF)           'Skip RiserShape Message
                                ' RiserShape is stored per pond, not per outlet, so the value read
                                ' for the last outlet is the one that remains.
                                RiserShape(X) = LineInput(FF)
                                WSL(Y, X) = LineInput(FF)           '5.5
                                WSC(Y, X) = LineInput(FF)           '3.2
                                WSEL(Y, X) = LineInput(FF)          '92.01
                                WSELUp(Y, X) = LineInput(FF)
                                WSEX(Y, X) = LineInput(FF)          '.25
                                WSM(Y, X) = LineInput(FF)
                                WType(Y, X) = LineInput(FF)

                                ActiveWeir(Y, X) = LineInput(FF)
                            Next
                        End If
                    Else
                        ' A line that is not a pond header ends the pond section early. The "Skip"
                        ' marker records that this line, which would otherwise be read after the
                        ' loop, has already been consumed.
                        Hydrology = "Skip"
                        ' This limit of 10 then bounds the spoil-volume loop below instead of
                        ' MaxPonds.
                        PondLimit = 10
                        Exit For
                    End If
                Next X
                'End of ponds

                If Hydrology = "Skip" Then
                Else
                    ' This consumes the line that follows the last pond when all MaxPonds records
                    ' were present. Either way, exactly one such line is used up before the IDF
                    ' file name is read.
                    Hydrology = LineInput(FF)
                End If

                IdfFilename = LineInput(FF)
                IDFFilePath = LineInput(FF)
                IDFDevMethod = LineInput(FF)
                IdfType = LineInput(FF)
                IDFChartTitle = LineInput(FF)
                Hydrology = LineInput(FF)   'blank
                Hydrology = LineInput(FF)   'header

                ' Each of the Idf lines holds five comma-separated coefficients; a line with fewer
                ' pieces raises an index error that the Catch block reports.
                For X = 1 To Idf
                    Hydrology = LineInput(FF)
                    Totals = Hydrology.Split(",")
                    Cf(X) = Val(Totals(0))
                    CoeffB(X) = Val(Totals(1))
                    CoeffD(X) = Val(Totals(2))
                    CoeffE(X) = Val(Totals(3))
                    CoeffF(X) = Val(Totals(4))
                Next
                Hydrology = LineInput(FF)   'blank
                ' The second IDF table gives four comma-separated values per index, for 5, 15, 30
                ' and 60 minutes.
                For X = 1 To Idf
                    Hydrology = LineInput(FF)
                    Totals = Hydrology.Split(",")
                    Min5(X) = Val(Totals(0))
                    Min15(X) = Val(Totals(1))
                    Min30(X) = Val(Totals(2))
                    Min60(X) = Val(Totals(3))

                Next
                Hydrology = LineInput(FF)   'blank
                CustomStormFilename = LineInput(FF)
                CustomStormFilePath = LineInput(FF)

                'Get PointsStorm data
                For Y = 21 To NoStorms
                    ' Only storms 21 through NoStorms carry point data, so a NoStorms below 21
                    ' skips this loop entirely.
                    DistName(Y) = LineInput(FF)
                    StmTI(Y) = LineInput(FF)
                    StmDur(Y) = LineInput(FF)       'S

                    ' A non-positive interval or a negative duration means the storm has no point
                    ' lines. This check also prevents division by zero below.
                    If StmTI(Y) <= 0 Or StmDur(Y) < 0 Then

                    Else
                        Hydrology = LineInput(FF)
                        ' The point count is the duration times 60 divided by the interval. For
                        ' example, 24 and 6 give 1440 / 6 = 240 rows. The Integer assignment
                        ' rounds a fractional result, so 1 and 7 give 8.57, which becomes 9.
                        StorLag = StmDur(Y) * 60 / StmTI(Y)         'pts = minutes/minutes

                        For X = 1 To StorLag
                            Pt(Y, X, 0) = LineInput(FF)
                        Next

                        Hydrology = LineInput(FF)
                        ' The same count is recomputed for the second table, so both tables must
                        ' have the same number of rows.
                        StorLag = StmDur(Y) * 60 / StmTI(Y)         'pts = minutes/minutes
                        For X = 1 To StorLag
                            Pr(Y, X, 0) = LineInput(FF)
                        Next
                    End If
                Next

                'Get BG image (if any)
                StatusBarBGImageName.Text = ""
                ' The background is cleared before the optional image block is read, so an image
                ' from a previously loaded project cannot carry over.
                BGImageOn = False
                BGImageFilename = Nothing
                BGImageFilePath = Nothing
                Canvas1.Background = New SolidColorBrush(Colors.White)

                ' The three trailing blocks (background image, spoil volumes and underground
                ' parameters) are each read only if the file has not ended. A file that stops
                ' after the point storms still loads. However, once a block starts it must be
                ' complete, because reading past the end raises an error.
                If EOF(FF) = True Then
                Else
                    'Get BG image info 
                    BGImageOn = LineInput(FF)
                    BGImageFilename = LineInput(FF)
                    BGImageFilePath = LineInput(FF)
                End If

                'Get future spoil volume
                If EOF(FF) = True Then
                Else
                    ' Each pond gets two spoil descriptions and volumes, followed by a value pair
                    ' for each outlet, for PondLimit ponds.
                    For X = 1 To PondLimit
                        FSpDescr(1, X) = LineInput(FF)
                        FSpVol(1, X) = LineInput(FF)
                        FSpDescr(2, X) = LineInput(FF)
                        FSpVol(2, X) = LineInput(FF)
                        For Y = 1 To MaxOutlets
                            CSRP(Y, X) = LineInput(FF)
                            WSClog(Y, X) = LineInput(FF)
                        Next

                    Next
                End If

                'Get new Underground Storage parameters if any
                If EOF(FF) = True Then
                Else
                    ' This block always expects MaxPonds records, even when PondLimit was lowered.
                    For X = 1 To MaxPonds
                        UGModel(X) = LineInput(FF)
                        UGSpacing(X) = LineInput(FF)
                        UGAbove(X) = LineInput(FF)
                        UGBelow(X) = LineInput(FF)
                        UGSides(X) = LineInput(FF)
                        UGEnds(X) = LineInput(FF)
                        UGChStor(X) = LineInput(FF)
                        UGByManuf(X) = LineInput(FF)
                    Next
                End If

                ' The file is closed before the image is loaded; the Finally block closes the same
                ' number again.
                FileClose(FF)

                'Background image 
                If BGImageOn = True And BGImageFilename <> "" And BGImageFilePath <> "" And System.IO.File.Exists(BGImageFilePath) = True Then
                    'Update BG image on Canvas1.Background, and Status Bar
                    Dim ib As New ImageBrush
                    ' GetFullPath makes a relative stored path absolute, as the absolute Uri
                    ' requires. Uniform stretch keeps the image's aspect ratio on the canvas.
                    ib.ImageSource = New BitmapImage(New Uri(System.IO.Path.GetFullPath(BGImageFilePath), UriKind.Absolute))
                    ib.Stretch = Stretch.Uniform
                    Canvas1.Background = ib
                    StatusBarBGImageName.Text = BGImageFilename
                Else
                    ' A flag that is off, an empty name or path, or a missing file all lead to the
                    ' same full reset, so no stale path stays active.
                    BGImageOn = False
                    BGImageFilename = Nothing
                    BGImageFilePath = Nothing
                    Canvas1.Background = New SolidColorBrush(Colors.White)
                    StatusBarBGImageName.Text = ""
                End If

                ' Called only after a complete, successful read.
                UpdateMRF()

            End If

        Catch ex As Exception

            ' The cursor is restored here as well, because the error can occur after the wait
            ' cursor was set. The fields read before the error remain loaded.
            Mouse.OverrideCursor = Nothing
            MsgBox(ex.Message)

        Finally
            ' This runs on success, on error and on the unit-mismatch Exit Sub.
            FileClose(FF)

        End Try

        'Fini
        INeedSaved.ProjectFile = False
        ' Reached after a successful load or a caught error, but not after the unit-mismatch exit,
        ' which handles its own reset.
        Mouse.OverrideCursor = Nothing

    End Sub
#End Region 'OPEN/SAVE

End Class
