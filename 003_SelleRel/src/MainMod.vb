Imports System.Windows

''' <summary>
''' Holds the program's shared state as module-level fields: unit constants and labels, per-culvert
''' and per-channel input arrays, result tables, and intensity-duration-frequency (IDF) curve
''' coefficients. Startup sizes every array from the Max, MaxPts, MaxUserPts, MaxUserQs and IdfCount
''' limits, fills the Centroid table and IDF colors, then loads IDF coefficients from the file path
''' saved in settings or from built-in defaults. InitializeUnits sets unit factors, labels and
''' formats from GoMetric. The default IDF data scales by SIIntensity, which only InitializeUnits
''' sets, and OpenIDFFile checks the file's unit flag against GoMetric, so both need to be in place
''' before Startup loads IDF data. Intensity evaluates the loaded curves, small helpers format
''' numbers and map return periods, and ItemIndex and QIndex are shared loop counters reused by
''' several routines.
''' </summary>
Module MainMod

#Region " Public Declarations "
    ''' <summary>
    ''' AppVersion is filled by Startup as "v " followed by a version string.
    ''' </summary>
    Friend AppVersion, CSTFilename, CSTFilePath As String
    Friend INeedSaved As Boolean
    Friend Msg As String
    ''' <summary>
    ''' ItemIndex and QIndex are module-wide, and Startup, LoadSampleProjectData, OpenIDFFile and
    ''' ActivateEDDProduct all use them as loop variables, so calling one of these from inside
    ''' another's loop would overwrite the outer loop's position.
    ''' </summary>
    Friend ItemIndex, QIndex, ZCoord As Integer
    Friend ChartX1, ChartX2, ChartY1, ChartY2 As Single
    Friend sData As String
    ''' <summary>
    ''' Hydraulic constants set by InitializeUnits for the current unit system; like every Single
    ''' field they hold 0 until it runs.
    ''' </summary>
    Friend Gravity, ManningEquationConstant, RationalKFactor, WeirCoefficient, BroadCrestedWeirCoefficient, CurbK, CrestWeirCoefficient, ManningDiameterFactor, JunctionLossCoefficient As Single
    Friend Hds5CConstant, Hds5YConstant, Hds5KConstant, Hds5MConstant As Single
    ''' <summary>
    ''' SIFeetFactor, SIInchFactor and SIIntensity are 1 in imperial units and metric conversion
    ''' factors otherwise; SIIntensity also scales the default IDF coefficients.
    ''' </summary>
    Friend SIElevFactor, SIPrecipFactor, SIFeetFactor, SIInchFactor, SIIntensity, InchesPerFt As Single
    ''' <summary>
    ''' Unit labels and number format strings chosen by InitializeUnits, e.g. UnitQ is "cms" in
    ''' metric and "cfs" otherwise.
    ''' </summary>
    Friend UnitIn, UnitFeet, UnitAcre, UnitArea, UnitQ, UnitVol, UnitVel, AcreFormat, UnitSlope, UnitIntensity, UnitPressure As String
    Friend UnitFormat, UnitFormatB, InchmmFormat As String
    Friend MinLineLength As Integer
    Friend MinPipeSlope As Single
    ''' <summary>
    ''' Per-culvert arrays are sized 0..Max by Startup and indexed by culvert number, with the
    ''' sample project using culvert 1.
    ''' </summary>
    Friend CulvId() As String
    'Geometric
    Friend InvD(), InvU(), CulvLength(), SLInv(), PRise(), PSpan() As Single
    Friend CuShape(), BarrelCount(), SkewAng(), CulvMat() As Integer
    Friend CulvertManningN() As Single
    Friend InlEdge() As Integer
    Friend TopElev(), TopWidth(), CrestLength() As Single
    'Q input
    Friend CuQMethod() As Integer
    Friend ScourDropHt() As Single
    Friend ScourSoilType() As Integer
    Friend ScourShear(), ScourStdDev(), ScourPI() As Single
    Friend TopType() As Integer
    'Road Section
    Friend TopStaEl(,,), CenterlineStation(), RdTopWid() As Single
    Friend ElAtMaxSta As Single
    ''' <summary>
    ''' User flows are indexed (slot 0..MaxUserQs, culvert), with the culvert number last, the
    ''' reverse of the (culvert, point) result tables.
    ''' </summary>
    Friend CuUserQs(,) As Single
    Friend CuUserQsID(,) As String
    Friend ErrorHGL As Boolean
    Friend CuCurrentCalc() As Boolean
    Friend NPoints() As Integer
    Friend QMin(), QMax(), QIncr(), ChannelFlow(), QTop(), QTotal() As Single
    Friend StartHG() As String
    Friend KnownElev(), InletControl() As Single
    Friend InlControl() As Boolean
    Friend JunctionLoss(), ChannelHgl(), ChannelEgl(), ChannelVelocity() As Single
    'Results
    Friend HglDown(), HglUp(), HglJunction(), EglDown(), EglUp(), EglJunction(), VelocityHeadDown(), VelocityHeadUp(), EnergySlopeUp(), EnergySlopeDown() As Single
    Friend AreaDown(), AreaUp(), VelocityDown(), Froude(), VelocityUp(), NDepth(), DepthDown(), DepthUp(), CritDepth() As Single
    Friend HeadDropDelta As Single
    Friend FindNormal As Boolean            'true to find normal flow line
    'Jump section
    Friend CriticalDepthRatio, HglJunction2(), HglJunction1(), VelocityHeadJunction2(), VelocityHeadJunction1(), JumpLocation(), JmpLen() As Single
    Friend Jump() As Boolean
    Friend Centroid() As Single                     'to find user entered roadsection depths
    'Scour parameters
    Friend ScourDepth(), ScourWidth(), ScourLength(), ScourVol(), ScourLoc() As Single
    Friend ScourApronD50(), ScourApronL(), ScourApronD(), ScourApronW(), ScourApronVel() As Single
    Friend ScourApronClass() As Integer
    ''' <summary>
    ''' Result tables are (culvert 0..Max, point 0..MaxPts): one row per culvert and one column per
    ''' computed point.
    ''' </summary>
    Friend FlowTable(,), FlowTotalTable(,), DownstreamVelocityTable(,), CulvertChannelVelocityTable(,), FroudeTable(,), UpstreamVelocityTable(,), DownstreamDepthTable(,), UpstreamDepthTable(,), CriticalDepthTable(,), NormalDepthTable(,) As Single
    Friend HglDownDepthTable(,), HglDownTable(,), HglUpTable(,), HglEnergyTable(,), HglJunction1Table(,), HglJunction2Table(,), EglDownDepthTable(,), EglDownTable(,), EglUpTable(,), EglJunctionTable(,) As Single
    Friend VelocityHeadJunction1Table(,), VelocityHeadJunction2Table(,) As Single
    Friend JumpTable(,), InletControlFlagTable(,) As Boolean
    Friend InletCtl(,), JumpLengthTable(,), JumpThresholdTable(,), RoadTopWidth(,) As Single
    Friend Scourhs(,), ScourWs(,), ScourLs(,), ScourVs(,), ScourLm(,) As Single
    Friend ApronD50(,), ApronL(,), ApronD(,), ApronW(,), ApronVel(,) As Single
    Friend ApronClass(,) As Integer
    'Channel input data
    Friend ChannelId() As String
    Friend ChCurrentCalc() As Boolean
    Friend NPointsCh() As Integer
    Friend ChType() As Integer
    Friend ChBWidth(), SideSlopeL(), SideSlopeR(), ChDepthDia() As Single
    Friend ChSlinv(), ChannelManningN() As Single
    Friend ChMethod() As Integer
    Friend ChQMin(), ChQMax() As Single
    Friend ChQIncr() As Integer
    Friend ChKnownD() As Single
    Friend ChUserQs(,) As Single
    Friend ChUserQsID(,) As String
    ''' <summary>
    ''' StationElevation(point, k, channel) holds a station for k = 0 and an elevation for k = 1, as
    ''' LoadSampleProjectData fills them.
    ''' </summary>
    Friend StationElevation(,,) As Single
    Friend ChInvEl() As Single
    Friend ChannelUserManningN(,) As Single
    Friend CompNV() As Single                       'composite nv values
    'Channel results
    Friend ChannelCompositeNTable(,) As Single
    Friend ChannelFlowTable(,) As Single
    Friend ChDepth(,) As Single
    Friend ChArea(,) As Single
    Friend ChannelVelocityTable(,) As Single
    Friend ChannelWettedPerimeterTable(,) As Single
    Friend ChannelCriticalDepthTable(,) As Single
    Friend ChTopWid(,) As Single
    Friend ChannelEglTable(,) As Single
    Friend UserDefQOrigin As String
    Friend DAreaCu(), DAreaCh(), CulvertRunoffCoefficient(), ChannelRunoffCoefficient(), CulvertTimeOfConcentration(), ChannelTimeOfConcentration() As Single
    ''' <summary>
    ''' Rational-method flows are (item, return period index 1..IdfCount), the same row numbering as
    ''' the IDF coefficient arrays.
    ''' </summary>
    Friend CulvertRationalFlowTable(,), ChannelRationalFlowTable(,) As Single
    'IDF Curves
    Friend IDFColors() As Windows.Media.SolidColorBrush
    Friend IdfFilename As String
    Friend IDFFilePath As String
    Friend IDFChartTitle As String
    Friend IDFDevMethod As Integer
    Friend IdfType As String
    Friend IdfScaleFactor() As Single
    Friend CoeffB() As Single
    Friend CoeffD() As Single
    Friend CoeffE() As Single
    Friend CoeffF() As Single
    Friend Min5(), Min15(), Min30(), Min60() As Single
    Friend Hour1Value, Hour2Value, Hour3Value, Hour4Value, HrElev As Single
    Friend HrState As String
    Friend ProjTitle As String = "New Project"
    ''' <summary>
    ''' These limits give array upper bounds when Startup runs; changing one afterwards does not
    ''' resize arrays already allocated.
    ''' </summary>
    Friend IdfCount As Integer = 8
    Friend Max As Integer = 10
    Friend MaxBarrels As Integer = 20
    Friend MaxSkew As Integer = 45
    Friend MaxPts As Integer = 100
    Friend MaxUserPts As Integer = 50
    Friend MaxSecPts As Integer = 25
    Friend MaxUserQs As Integer = 10
    Friend ErrorCalcStop As Boolean = False
    Friend CulvNo As Integer = 1
    Friend ChannelNumber As Integer = 1
    Friend EntranceKu As Single = 1
    Friend ExLossC As Single = 1
    Friend GoMetric As Boolean = False
    Friend PrecipFormat As String = "0.000"
    Friend Scour As Boolean = False
    Friend INeedSavedIDF As Boolean = False
    ''' <summary>
    ''' Shortest duration Intensity evaluates; a smaller Tc is raised to this value.
    ''' </summary>
    Friend MinTc As Integer = 5
    Friend AutoSaveIDF As Boolean = False
#End Region

#Region " Strt-up routine "
    Structure ReportName
        Friend IDF, Culvert, ScourReport, ApronReport, Channel As Boolean
    End Structure
    Friend Report As ReportName
    Friend CulvertImage As System.Windows.Controls.Image
    Friend ChannelImage As System.Windows.Controls.Image
    ''' <summary>
    ''' Uses the network deployment's version when the app was network-deployed and the assembly
    ''' version otherwise, then allocates every shared array and loads IDF data. Every array is
    ''' Nothing until this runs, so it must come before any code that indexes them.
    ''' </summary>
    Sub Startup()
        If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
            With System.Deployment.Application.ApplicationDeployment.CurrentDeployment
                AppVersion = "v " + .CurrentVersion.ToString
            End With
        Else
            AppVersion = "v " + My.Application.Info.Version.ToString
        End If

        'Allocate array sizes
        ReDim CulvId(Max), InvD(Max), InvU(Max), CulvLength(Max), BarrelCount(Max), SLInv(Max), CulvertManningN(Max), CrestLength(Max)
        ReDim CuShape(Max), PSpan(Max), PRise(Max), TopType(Max), TopElev(Max), TopWidth(Max), InlEdge(Max), SkewAng(Max)
        ReDim ScourDropHt(Max), ScourSoilType(Max), ScourStdDev(Max), ScourShear(Max), ScourPI(Max)
        ReDim CuQMethod(Max), CulvMat(Max), QMin(Max), QMax(Max), QIncr(Max), KnownElev(Max), StartHG(Max)
        ReDim InletControl(Max), InlControl(Max), CuCurrentCalc(Max), NPoints(Max)
        ReDim QTop(Max), ChannelFlow(Max), QTotal(Max), ChannelEgl(Max), ChannelHgl(Max), ChannelVelocity(Max)
        ReDim HglJunction(Max), VelocityHeadDown(Max), VelocityHeadUp(Max), EglJunction(Max), EglDown(Max), EglUp(Max), EnergySlopeDown(Max), EnergySlopeUp(Max), AreaDown(Max)
        ReDim AreaUp(Max), VelocityDown(Max), Froude(Max), VelocityUp(Max), Jump(Max), NDepth(Max), DepthDown(Max), DepthUp(Max), HglDown(Max), HglUp(Max)
        ReDim CritDepth(Max), JmpLen(Max), JumpLocation(Max), JunctionLoss(Max), HglJunction1(Max), HglJunction2(Max), VelocityHeadJunction1(Max), VelocityHeadJunction2(Max)
        ReDim ScourDepth(Max), ScourWidth(Max), ScourLength(Max), ScourVol(Max), ScourLoc(Max)
        Scour = False
        ReDim ScourApronD50(Max), ScourApronL(Max), ScourApronD(Max), ScourApronW(Max), ScourApronVel(Max), ScourApronClass(Max)
        ReDim CenterlineStation(Max), RdTopWid(Max), CuUserQs(MaxUserQs, Max), CuUserQsID(MaxUserQs, Max)
        ' Two-dimensional tables get bounds (Max, MaxPts), which is 11 by 101 cells with the
        ' current limits.
        ReDim FlowTable(Max, MaxPts), FlowTotalTable(Max, MaxPts), DownstreamVelocityTable(Max, MaxPts), CulvertChannelVelocityTable(Max, MaxPts), FroudeTable(Max, MaxPts), UpstreamVelocityTable(Max, MaxPts), DownstreamDepthTable(Max, MaxPts), UpstreamDepthTable(Max, MaxPts)
        ReDim CriticalDepthTable(Max, MaxPts), NormalDepthTable(Max, MaxPts), HglDownDepthTable(Max, MaxPts), HglDownTable(Max, MaxPts), HglUpTable(Max, MaxPts), HglEnergyTable(Max, MaxPts)
        ReDim HglJunction1Table(Max, MaxPts), HglJunction2Table(Max, MaxPts), EglDownDepthTable(Max, MaxPts), EglDownTable(Max, MaxPts), EglJunctionTable(Max, MaxPts), EglUpTable(Max, MaxPts)
        ReDim TopStaEl(MaxUserPts, 1, Max), VelocityHeadJunction1Table(Max, MaxPts), VelocityHeadJunction2Table(Max, MaxPts), JumpTable(Max, MaxPts), InletCtl(Max, MaxPts), InletControlFlagTable(Max, MaxPts)
        ReDim JumpLengthTable(Max, MaxPts), JumpThresholdTable(Max, MaxPts), RoadTopWidth(Max, MaxPts)
        ReDim ScourLm(Max, MaxPts), ScourVs(Max, MaxPts), ScourLs(Max, MaxPts), ScourWs(Max, MaxPts), Scourhs(Max, MaxPts)
        ReDim ApronD50(Max, MaxPts), ApronL(Max, MaxPts), ApronD(Max, MaxPts), ApronW(Max, MaxPts), ApronVel(Max, MaxPts), ApronClass(Max, MaxPts)

        ' Centroid needs 101 slots before LoadCentroid writes indices 0 through 100.
        ReDim Centroid(100)
        LoadCentroid()

        ReDim ChannelId(Max), ChType(Max), ChBWidth(Max), SideSlopeL(Max), SideSlopeR(Max), ChDepthDia(Max), ChSlinv(Max), ChannelManningN(Max), ChannelUserManningN(MaxUserPts, Max)
        ReDim ChMethod(Max), ChQMin(Max), ChQMax(Max), ChQIncr(Max), ChKnownD(Max), ChInvEl(Max), ChCurrentCalc(Max), NPointsCh(Max)
        ReDim StationElevation(MaxUserPts, 1, Max), ChannelCompositeNTable(Max, MaxPts), CompNV(Max), ChUserQs(MaxUserQs, Max), ChUserQsID(MaxUserQs, Max)
        ReDim ChannelFlowTable(Max, MaxPts), ChDepth(Max, MaxPts), ChArea(Max, MaxPts), ChannelVelocityTable(Max, MaxPts), ChannelWettedPerimeterTable(Max, MaxPts), ChannelCriticalDepthTable(Max, MaxPts), ChTopWid(Max, MaxPts), ChannelEglTable(Max, MaxPts)

        ReDim DAreaCu(Max), DAreaCh(Max), CulvertRunoffCoefficient(Max), ChannelRunoffCoefficient(Max), CulvertTimeOfConcentration(Max), ChannelTimeOfConcentration(Max)
        ReDim CulvertRationalFlowTable(Max, IdfCount), ChannelRationalFlowTable(Max, IdfCount)

        ' Brushes share the return period index 1..IdfCount; index 0 gets no brush and stays
        ' Nothing.
        ReDim IDFColors(IdfCount)
        IDFColors(2) = New Windows.Media.SolidColorBrush(Windows.Media.Color.FromRgb(240, 180, 40))
        IDFColors(4) = New Windows.Media.SolidColorBrush(Windows.Media.Color.FromRgb(255, 100, 40))
        IDFColors(5) = New Windows.Media.SolidColorBrush(Windows.Media.Color.FromRgb(180, 40, 70))
        IDFColors(6) = New Windows.Media.SolidColorBrush(Windows.Media.Color.FromRgb(90, 90, 150))
        IDFColors(7) = New Windows.Media.SolidColorBrush(Windows.Media.Color.FromRgb(0, 140, 195))
        IDFColors(8) = New Windows.Media.SolidColorBrush(Windows.Media.Color.FromRgb(0, 168, 70))
        IDFColors(1) = New Windows.Media.SolidColorBrush(Windows.Media.Colors.Gray)
        IDFColors(3) = New Windows.Media.SolidColorBrush(Windows.Media.Colors.Black)
        '
        '	IDF Curves
        '
        ReDim IdfScaleFactor(IdfCount), CoeffB(IdfCount), CoeffD(IdfCount), CoeffE(IdfCount), CoeffF(IdfCount), Min5(IdfCount), Min15(IdfCount), Min30(IdfCount), Min60(IdfCount)
        ' Scale factors start at 1; OpenIDFFile or LoadDefaultIDFData then overwrite them.
        For ItemIndex = 1 To IdfCount
            IdfScaleFactor(ItemIndex) = 1
        Next
        Hour1Value = 0
        Hour2Value = 0
        Hour3Value = 0
        Hour4Value = 0
        HrElev = 0
        HrState = ""
        IdfType = "FHA"
        ' An empty saved path, or one whose file no longer exists, falls back to the built-in
        ' curves. The file name is recorded before the existence check, so it names the missing
        ' file until LoadDefaultIDFData replaces it with its own sample name.
        If My.Settings.IDFFilePathSetting <> "" Then
            IDFFilePath = My.Settings.IDFFilePathSetting
            IdfFilename = System.IO.Path.GetFileName(IDFFilePath)
            If My.Computer.FileSystem.FileExists(IDFFilePath) = True Then
                OpenIDFFile(IDFFilePath)
            Else
                LoadDefaultIDFData()
            End If
        Else
            LoadDefaultIDFData()
        End If
    End Sub

    ''' <summary>
    ''' Fills culvert 1 and channel 1 with a ready-to-run sample and resets CulvNo and ChannelNumber
    ''' to 1; it relies on Startup having allocated the arrays.
    ''' </summary>
    Sub LoadSampleProjectData()
        CulvNo = 1
        CulvId(CulvNo) = "Sample Culvert"
        CuShape(CulvNo) = 0
        InlEdge(CulvNo) = 0
        CulvMat(CulvNo) = 0
        PRise(CulvNo) = 2
        PSpan(CulvNo) = 2
        InvD(CulvNo) = 100
        CulvLength(CulvNo) = 50
        InvU(CulvNo) = 100.5
        BarrelCount(CulvNo) = 1
        SkewAng(CulvNo) = 0
        TopElev(CulvNo) = 106
        TopWidth(CulvNo) = 30
        CrestLength(CulvNo) = 10
        CuQMethod(CulvNo) = 2
        QMin(CulvNo) = 0
        QMax(CulvNo) = 0
        QIncr(CulvNo) = 0
        StartHG(CulvNo) = "Channel 1"
        KnownElev(CulvNo) = 0
        ' Clears every user-flow slot 0..MaxUserQs for the sample culvert; the ID array holds
        ' strings, so the 0 is stored as text.
        For QIndex = 0 To MaxUserQs
            CuUserQs(QIndex, CulvNo) = 0
            CuUserQsID(QIndex, CulvNo) = 0
        Next
        DAreaCu(CulvNo) = 8
        CulvertRunoffCoefficient(CulvNo) = 0.75
        CulvertTimeOfConcentration(CulvNo) = 30.0
        ScourDropHt(CulvNo) = 0.5
        ScourSoilType(CulvNo) = 0
        ScourStdDev(CulvNo) = 1.87
        ScourShear(CulvNo) = 0
        ScourPI(CulvNo) = 0

        ChannelNumber = 1
        ChannelId(ChannelNumber) = "Sample Channel"
        ChType(ChannelNumber) = 1
        ChBWidth(ChannelNumber) = 5
        SideSlopeL(ChannelNumber) = 1
        SideSlopeR(ChannelNumber) = 1
        ChDepthDia(ChannelNumber) = 4
        ChSlinv(ChannelNumber) = 0.25
        ChInvEl(ChannelNumber) = 99.5
        ChannelManningN(ChannelNumber) = 0.045
        ChMethod(ChannelNumber) = 0
        ChQMin(ChannelNumber) = 0
        ChQMax(ChannelNumber) = 0
        ChQIncr(ChannelNumber) = 0
        ChKnownD(ChannelNumber) = 0
        For QIndex = 0 To MaxUserQs
            ChUserQs(QIndex, ChannelNumber) = 0
            ChUserQsID(QIndex, ChannelNumber) = 0
        Next
        ' Clears points 1..MaxUserPts, then builds a four-point trapezoid: top of left bank, left
        ' toe, right toe one bottom width further on, and top of right bank.
        For ItemIndex = 1 To MaxUserPts
            StationElevation(ItemIndex, 1, ChannelNumber) = 0
            StationElevation(ItemIndex, 0, ChannelNumber) = 0
        Next
        ' With invert 99.5, depth 4, side slopes 1 and bottom width 5, the station/elevation
        ' points come out as (0, 103.5), (4, 99.5), (9, 99.5) and (13, 103.5).
        StationElevation(1, 0, ChannelNumber) = 0
        StationElevation(1, 1, ChannelNumber) = ChInvEl(ChannelNumber) + ChDepthDia(ChannelNumber)
        StationElevation(2, 0, ChannelNumber) = StationElevation(1, 0, ChannelNumber) + ChDepthDia(ChannelNumber) * SideSlopeL(ChannelNumber)
        StationElevation(2, 1, ChannelNumber) = ChInvEl(ChannelNumber)
        StationElevation(3, 0, ChannelNumber) = StationElevation(2, 0, ChannelNumber) + ChBWidth(ChannelNumber)
        StationElevation(3, 1, ChannelNumber) = ChInvEl(ChannelNumber)
        StationElevation(4, 0, ChannelNumber) = StationElevation(3, 0, ChannelNumber) + ChDepthDia(ChannelNumber) * SideSlopeR(ChannelNumber)
        StationElevation(4, 1, ChannelNumber) = ChInvEl(ChannelNumber) + ChDepthDia(ChannelNumber)
        DAreaCh(ChannelNumber) = 0
        ChannelRunoffCoefficient(ChannelNumber) = 0
        ChannelTimeOfConcentration(ChannelNumber) = 0
    End Sub

    ''' <summary>
    ''' Built-in IDF set used when no usable file is loaded. Rows 2 and 4 to 8 get FHA-form
    ''' coefficients, and rows 1 and 3 stay all zero, so Intensity returns 0 for them. CoeffB and
    ''' the Min values are multiplied by SIIntensity, so before InitializeUnits has run they would
    ''' all be 0.
    ''' </summary>
    Sub LoadDefaultIDFData()
        IdfType = "FHA"
        IDFDevMethod = 1
        IDFChartTitle = "Sample IDF Curves"
        IdfFilename = "SampleIDF.idf"

        IdfScaleFactor(1) = 1
        CoeffB(1) = 0
        CoeffD(1) = 0
        CoeffE(1) = 0
        CoeffF(1) = 0

        IdfScaleFactor(2) = 1
        ' In metric, SIIntensity = 25.4 turns 58.12145 into about 1476.3; D and E are not scaled,
        ' so the intensity from the formula scales by the same factor.
        CoeffB(2) = 58.12145 * SIIntensity
        CoeffD(2) = 10.3
        CoeffE(2) = 0.8106123
        CoeffF(2) = 0

        IdfScaleFactor(3) = 1
        CoeffB(3) = 0
        CoeffD(3) = 0
        CoeffE(3) = 0
        CoeffF(3) = 0

        IdfScaleFactor(4) = 1
        CoeffB(4) = 57.14459 * SIIntensity
        CoeffD(4) = 10.3
        CoeffE(4) = 0.754244
        CoeffF(4) = 0

        IdfScaleFactor(5) = 1
        CoeffB(5) = 58.87803 * SIIntensity
        CoeffD(5) = 10.3
        CoeffE(5) = 0.7302822
        CoeffF(5) = 0

        IdfScaleFactor(6) = 1
        CoeffB(6) = 63.54975 * SIIntensity
        CoeffD(6) = 10.4
        CoeffE(6) = 0.7096595
        CoeffF(6) = 0

        IdfScaleFactor(7) = 1
        CoeffB(7) = 67.79652 * SIIntensity
        CoeffD(7) = 10.5
        CoeffE(7) = 0.6985808
        CoeffF(7) = 0

        IdfScaleFactor(8) = 1
        CoeffB(8) = 72.20026 * SIIntensity
        CoeffD(8) = 10.6
        CoeffE(8) = 0.6898187
        CoeffF(8) = 0


        ' Tabulated intensities at 5, 15, 30 and 60 minutes for each row, scaled like CoeffB.
        Min5(1) = 0
        Min15(1) = 0
        Min30(1) = 0
        Min60(1) = 0

        ' Row 2's Min5 of 6.372 agrees with Intensity(2, 5) in imperial units.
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


    ''' <summary>
    ''' Opens the help page in the default browser through Process.Start; any exception from that
    ''' call is caught and shown in a message box instead of propagating.
    ''' </summary>
    Sub GetHelp()
        'use default browser to hit our website and support forum
        Try
            Process.Start("http://help.vendor.example/culvert/")
        Catch
            Msg = "There was a problem connecting to Help"
            MessageBox.Show(Msg, "Cannot Connect to Help", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region " Initialize units "
    ''' <summary>
    ''' Sets unit labels, format strings, conversion factors and hydraulic constants from GoMetric.
    ''' Routines that format or scale values read these, so it needs to run after GoMetric changes
    ''' and before IDF data is loaded.
    ''' </summary>
    Sub InitializeUnits()
        If GoMetric = True Then
            MinLineLength = 1
            MinPipeSlope = 300
            EntranceKu = 1.811
            SIFeetFactor = 0.3048
            SIIntensity = 25.4
            SIInchFactor = 25.4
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
            UnitPressure = "Pa"
        Else
            MinLineLength = 5
            MinPipeSlope = 12
            EntranceKu = 1.0
            SIFeetFactor = 1.0
            SIIntensity = 1.0
            SIInchFactor = 1.0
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
            UnitPressure = "lb/sqft"
        End If

        ' Physical constants follow the unit system: gravity 9.8 against 32.16, Manning's constant
        ' 1 against 1.486, and a rational-method factor of 0.00278 for mm/h and hectares against 1
        ' for in/hr and acres.
        If GoMetric = True Then
            InchesPerFt = 1000
            Gravity = 9.8
            ManningEquationConstant = 1
            RationalKFactor = 0.00278
            BroadCrestedWeirCoefficient = 1.5
            WeirCoefficient = 1.25
            CrestWeirCoefficient = 1.66
            ManningDiameterFactor = 3.2
        Else
            Gravity = 32.16
            InchesPerFt = 12.0
            ManningEquationConstant = 1.486
            RationalKFactor = 1.0
            WeirCoefficient = 2.3
            BroadCrestedWeirCoefficient = 3.09
            CrestWeirCoefficient = 3.0
            ManningDiameterFactor = 2.16
            JunctionLossCoefficient = 0         'Culvert minor loss coef
        End If
    End Sub
    ''' <summary>
    ''' Picks fewer decimals for longer lengths, with thresholds scaled by SIFeetFactor. In feet,
    ''' 120 gives "0", 50 gives "0.0" and 10 gives "0.00"; in metres the cut-offs are 30.48 and
    ''' 7.62.
    ''' </summary>
    Function FormatL(Length As Single) As String
        'value selected will allow enough sig digs
        If Length >= 100 * SIFeetFactor Then
            FormatL = "0"
        ElseIf Length >= 25 * SIFeetFactor Then
            FormatL = "0.0"
        Else
            FormatL = "0.00"
        End If
    End Function
    ''' <summary>
    ''' Fixed lookup of 101 values at indices 0 to 100; entries 0..99 rise steadily from 0 to 0.491,
    ''' and index 100 is set to 1.
    ''' </summary>
    Sub LoadCentroid()
        Centroid(0) = 0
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
    ''' Nonzero values get the current UnitFormat; zero gets an empty format string instead.
    ''' </summary>
    Function GetFormat(var As Single) As String
        If var <> 0 Then
            GetFormat = UnitFormat
        Else
            GetFormat = ""
        End If
    End Function

    ''' <summary>
    ''' Rainfall intensity for return period row R and duration Tc. A row whose B, D and E are all
    ''' zero counts as having no curve and gives 0, whatever CoeffF holds.
    ''' </summary>
    Function Intensity(R As Integer, Tc As Integer) As Single
        If CoeffB(R) = 0 And CoeffD(R) = 0 And CoeffE(R) = 0 Then
            Intensity = 0
        Else
            Dim mTc As Single = Tc
            ' With the default MinTc, Tc = 2 is evaluated as 5.
            If Tc < MinTc Then mTc = MinTc
            Dim K As Single
            Select Case IdfType
                ' FHA form I = B / (Tc + D)^E; for default row 2 in imperial units, Tc = 5 gives
                ' 58.12145 / 15.3^0.8106 ≈ 6.37.
                Case "FHA"
                    Intensity = CoeffB(R) / (Math.Pow((mTc + CoeffD(R)), CoeffE(R)))
                ' Any other IdfType is a cubic in the natural log of the duration: Tc = 10 gives K
                ' ≈ 2.303, so I = B + 2.303·D + 5.30·E + 12.21·F.
                Case Else
                    K = Math.Log(mTc) / Math.Log(2.718282)
                    Intensity = CoeffB(R) + CoeffD(R) * K + CoeffE(R) * Math.Pow(K, 2) + CoeffF(R) * Math.Pow(K, 3)
            End Select
        End If
    End Function
    ''' <summary>
    ''' Turns a return period index into its display label: 0 gives "%", 4 gives "5", 8 gives "100",
    ''' and anything outside 0..8 gives an empty string.
    ''' </summary>
    Function GetReturnPeriod(RtPd As Integer) As String
        Select Case RtPd
            Case 0 : Return "%"
            Case 1 : Return "1"
            Case 2 : Return "2"
            Case 3 : Return "3"
            Case 4 : Return "5"
            Case 5 : Return "10"
            Case 6 : Return "25"
            Case 7 : Return "50"
            Case 8 : Return "100"
            Case Else : Return ""
        End Select
    End Function
    ''' <summary>
    ''' Inverse of GetReturnPeriod for a period in years, e.g. 25 gives 6. Periods with no row, such
    ''' as 20, fall back to index 2, the 2-year row.
    ''' </summary>
    Function GetReturnPeriodIndex(RtPd As Integer) As Integer
        Select Case RtPd
            Case 0 : Return 0
            Case 1 : Return 1
            Case 2 : Return 2
            Case 3 : Return 3
            Case 5 : Return 4
            Case 10 : Return 5
            Case 25 : Return 6
            Case 50 : Return 7
            Case 100 : Return 8
            Case Else : Return 2
        End Select
    End Function
    ''' <summary>
    ''' Reads an IDF file line by line in this order: a skipped first line, a unit flag that must
    ''' equal GoMetric, the development method, the equation type and the chart title. Then come two
    ''' skipped lines, IdfCount lines of scale,B,D,E,F, one skipped line, and IdfCount lines of the
    ''' 5, 15, 30 and 60 minute intensities.
    ''' </summary>
    Sub OpenIDFFile(filename As String)
        ' FreeFile supplies an unused file number for the FileOpen, LineInput and FileClose calls.
        Dim Outfile As Integer = FreeFile()
        Dim InString As String
        Dim InVal As Boolean
        Dim strParts() As String
        Try
            FileOpen(Outfile, filename, OpenMode.Input)
            InString = LineInput(Outfile)                       'skip first line date stamp
            ' The unit flag line is converted to Boolean. On a mismatch the IDF arrays keep what
            ' they held and the defaults are not loaded, unlike the exception path.
            InVal = LineInput(Outfile)
            If InVal <> GoMetric Then
                Msg = "This file has inconsistant units with this project. Cannot Open"
                MessageBox.Show(Msg, "Cannot Open IDF Curves", MessageBoxButton.OK)
                FileClose(Outfile)
                Exit Sub
            End If
            IDFDevMethod = LineInput(Outfile)                     'least squares
            ' IdfType selects the formula Intensity uses: "FHA" gives the power form, and anything
            ' else gives the log polynomial.
            IdfType = LineInput(Outfile)                        'idf equation
            IDFChartTitle = LineInput(Outfile)
            InString = LineInput(Outfile)
            InString = LineInput(Outfile)
            For ItemIndex = 1 To IdfCount
                InString = LineInput(Outfile)                   'input desc values
                ' Val reads the leading number of each field and yields 0 for text it cannot read.
                ' A line with fewer than five fields raises an exception, which sends the whole
                ' load to the defaults.
                strParts = InString.Split(",")                   'split input and returned values
                IdfScaleFactor(ItemIndex) = CSng(Val(strParts(0)))
                CoeffB(ItemIndex) = CSng(Val(strParts(1)))
                CoeffD(ItemIndex) = CSng(Val(strParts(2)))
                CoeffE(ItemIndex) = CSng(Val(strParts(3)))
                CoeffF(ItemIndex) = CSng(Val(strParts(4)))
            Next ItemIndex
            InString = LineInput(Outfile)
            For ItemIndex = 1 To IdfCount
                InString = LineInput(Outfile)
                strParts = InString.Split(",")                   'split input and returned values
                Min5(ItemIndex) = CSng(Val(strParts(0)))            'Intensity at 5-min from formula
                Min15(ItemIndex) = CSng(Val(strParts(1)))            'Intensity at 15-min from formula
                Min30(ItemIndex) = CSng(Val(strParts(2)))            'Intensity at 30-min from formula
                Min60(ItemIndex) = CSng(Val(strParts(3)))            'Intensity at 60-min from formula
            Next ItemIndex
        Catch ex As Exception
            MsgBox(ex.Message)
            LoadDefaultIDFData()
        Finally
            ' Runs on every path, including the early unit-mismatch exit.
            FileClose(Outfile)
        End Try
    End Sub

    ''' <summary>
    ''' Posts the action and license key as a form-encoded body to a web service and reads the
    ''' JSON-like reply by stripping quotes and braces and splitting on commas. On success it marks
    ''' the product registered in My.Settings. Exceptions from the request or the reply are shown in
    ''' a message box and leave settings unchanged.
    ''' </summary>
    Sub ActivateEDDProduct(action As String, LicKey As String)
        Try
            Dim EDDAct As String = ""
            Dim ItemID As String
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create("https://www.vendor.example/edd-sl")
            request.Method = "POST"
            ' Keys beginning with "Sub" (case-sensitive) use the subscription item ID; all others
            ' use the license item ID.
            If LicKey.StartsWith("Sub") Then ItemID = "SUBSCRIPTION_ITEM_ID" Else ItemID = "LICENSE_ITEM_ID"
            ' An action other than the three listed leaves the body empty, and that empty body is
            ' still posted.
            Select Case action
                Case "Activation" : EDDAct = "edd_action=activate_license&license=" & LicKey & "&item_id=" & ItemID
                Case "Deactivation" : EDDAct = "edd_action=deactivate_license&license=" & LicKey & "&item_id=" & ItemID
                Case "License Check" : EDDAct = "edd_action=check_license&license=" & LicKey & "&item_id=" & ItemID
            End Select
            Dim byteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(EDDAct)
            request.ContentType = "application/x-www-form-urlencoded"
            request.ContentLength = byteArray.Length
            Dim dataStream As System.IO.Stream = request.GetRequestStream()
            dataStream.Write(byteArray, 0, byteArray.Length)
            dataStream.Close()
            Dim response As System.Net.WebResponse = request.GetResponse()
            dataStream = response.GetResponseStream()             ' Display the content.
            Dim reader As New System.IO.StreamReader(dataStream)
            Dim responseFromServer As String = reader.ReadToEnd()
            ' A reply such as {"success":true,"license":"valid"} becomes
            ' success:true,license:valid, which the split turns into the tokens the loop compares.
            responseFromServer = responseFromServer.Replace("""", "")
            responseFromServer = responseFromServer.Replace("{", "")
            responseFromServer = responseFromServer.Replace("}", "")
            reader.Close()                                    ' Clean up the streams.
            dataStream.Close()
            response.Close()
            Dim astr() As String = responseFromServer.Split(",")
            ' Only the first token decides: if it is neither success:true nor license:valid the
            ' routine exits; otherwise the body runs once and Exit For ends the loop.
            For ItemIndex = 0 To astr.Length - 1
                Select Case astr(ItemIndex)
                    Case "success:true"
                    Case "license:valid"
                    Case Else : Exit Sub
                End Select
                ' Subscription keys stop here for activation and license checks, so they never
                ' reach the registration below.
                If LicKey.StartsWith("Sub") And (action = "Activation" Or action = "License Check") Then
                    Exit Sub
                End If
                MessageBox.Show("Your Product is now activated." & vbCr & _
                    "Thank you for choosing Culvert Studio.", _
                    "Activation Succeeded", MessageBoxButton.OK)
                ' IsReg and SerialNumber are saved at once so the registration persists across
                ' runs.
                My.Settings.IsReg = True
                My.Settings.SerialNumber = LicKey
                My.Settings.Save()
                Exit For
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region
End Module
