Option Strict Off
Option Explicit On

Imports System.Deployment.Application
Imports System.IO
Imports System.Net
Imports System.Text
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows
Imports System.Xaml


Module MainMod


   ''' <summary>
   ''' Sizes every per-element array from the current bounds Max, MaxPts, MaxUserPts, MaxUserQs,
   ''' MaxComposite, Idf, NoStorms and Pts, then loads IDF and precipitation data and builds the
   ''' storm arrays. ReDim without Preserve discards existing contents, so calling it again wipes
   ''' all entered data. Upper bounds are inclusive: with Max = 10, ReDim ChId(Max) gives slots 0 to
   ''' 10.
   ''' </summary>
   Sub Startup()
       ' Channel arrays hold one slot per channel index, and the element counters such as ChNo
       ' start at 1.
       ReDim ChId(Max)
       ReDim ChCurrentCalc(Max)
       ReDim NPointsCh(Max)
       ReDim ChType(Max)
       ReDim ChBWidth(Max)
       ReDim SideSlopeL(Max)
       ReDim SideSlopeR(Max)
       ReDim ChDepthDia(Max)
       ReDim ChSlinv(Max)
       ReDim ChNvc(Max)
       ReDim ChMethod(Max)
       ReDim ChQMin(Max)
       ReDim ChQMax(Max)
       ReDim ChQIncr(Max)
       ReDim ChKnownD(Max)
       ' User flow tables put the flow number first and the channel second, the reverse of the
       ' result tables below, which are indexed (channel, point).
       ReDim ChUserQs(MaxUserQs, Max)
       ReDim ChUserQsID(MaxUserQs, Max)
       ' StaEl has three dimensions: a point index up to MaxUserPts, a middle dimension with only
       ' slots 0 and 1, and the channel as the last index.
       ReDim StaEl(MaxUserPts, 1, Max)
       ReDim ChInvEl(Max)
       ReDim ChUNvc(MaxUserPts, Max)
       ReDim CompNV(Max)
       ' Each result table gets MaxPts + 1 columns per channel, which is 101 with the default
       ' MaxPts of 100.
       ReDim ChCNV(Max, MaxPts)
       ReDim ChQ(Max, MaxPts)
       ReDim ChDepth(Max, MaxPts)
       ReDim ChArea(Max, MaxPts)
       ReDim ChVel(Max, MaxPts)
       ReDim ChWp(Max, MaxPts)
       ReDim ChYc(Max, MaxPts)
       ReDim ChTopWid(Max, MaxPts)
       ReDim ChEGL(Max, MaxPts)
       ReDim Shear(Max, MaxPts)

       ' Weir arrays follow the same layout as the channel arrays: scalars per weir, user flows as
       ' (flow, weir) and results as (weir, point).
       ReDim WrId(Max)
       ReDim WrCurrentCalc(Max)
       ReDim NPointsWr(Max)
       ReDim WrType(Max)
       ReDim WrCrestLen(Max)
       ReDim WrDepthDia(Max)
       ReDim WrSideSlope(Max)
       ReDim WrAngle(Max)
       ReDim WrCoeff(Max)
       ReDim WrCrestEl(Max)
       ReDim WrLenX(Max)
       ReDim WrCrestElUp(Max)
       ReDim WrTw(Max)
       ReDim WrMethod(Max)
       ReDim WrQMin(Max)
       ReDim WrQMax(Max)
       ReDim WrQIncr(Max)
       ReDim WrKnownD(Max)
       ReDim WrUserQs(MaxUserQs, Max)
       ReDim WrUserQsID(MaxUserQs, Max)
       ReDim WrQ(Max, MaxPts)
       ReDim WrDepth(Max, MaxPts)
       ReDim WrArea(Max, MaxPts)
       ReDim WrVel(Max, MaxPts)
       ReDim WrTopWid(Max, MaxPts)
       ReDim WrEGL(Max, MaxPts)
       ReDim WrYc(Max, MaxPts)

       ' Orifice arrays use the same per-element and (element, point) layout.
       ReDim OrId(Max)
       ReDim OrCurrentCalc(Max)
       ReDim NPointsOr(Max)
       ReDim OrType(Max)
       ReDim OrDia(Max)
       ReDim OrHoles(Max)
       ReDim OrHt(Max)
       ReDim OrSpan(Max)
       ReDim OrElev(Max)
       ReDim OrMaxHd(Max)
       ReDim OrCoeff(Max)
       ReDim OrTw(Max)
       ReDim OrMethod(Max)
       ReDim OrQMin(Max)
       ReDim OrQMax(Max)
       ReDim OrQIncr(Max)
       ReDim OrKnownD(Max)
       ReDim OrUserQs(MaxUserQs, Max)
       ReDim OrUserQsID(MaxUserQs, Max)
       ReDim OrQ(Max, MaxPts)
       ReDim OrHead(Max, MaxPts)
       ReDim OrArea(Max, MaxPts)
       ReDim OrVel(Max, MaxPts)

       ' Inlet arrays use the same layout. The gutter results GutterSpread and GutterDepth are
       ' sized per inlet even though GutterVel is a single shared value.
       ReDim InId(Max)
       ReDim InCurrentCalc(Max)
       ReDim NPointsIn(Max)
       ReDim Inltype(Max)
       ReDim InL(Max)
       ReDim InGs(Max)
       ReDim InSw(Max)
       ReDim InSx(Max)
       ReDim InTh(Max)
       ReDim InGw(Max)
       ReDim GArea(Max)
       ReDim GtL(Max)
       ReDim GtW(Max)
       ReDim InlSag(Max)
       ReDim DepInl(Max)
       ReDim GutterNv(Max)
       ReDim Clog(Max)
       ReDim InMethod(Max)
       ReDim InQMin(Max)
       ReDim InQMax(Max)
       ReDim InQIncr(Max)
       ReDim InUserQs(MaxUserQs, Max)
       ReDim InUserQsID(MaxUserQs, Max)
       ReDim QIn(Max, MaxPts)
       ReDim FlowBypass(Max, MaxPts)
       ReDim CapturedFlow(Max, MaxPts)
       ReDim InletSpread(Max, MaxPts)
       ReDim InletDepth(Max, MaxPts)
       ReDim GutterSpread(Max, MaxPts)
       ReDim GutterDepth(Max, MaxPts)

       ' Hydrograph inputs hold one slot per hydrograph.
       ReDim HyId(Max)
       ReDim DArea(Max)
       ReDim RunoffCoefficients(Max)
       ReDim TimeOfConcentration(Max)
       ReDim RtnPd(Max)
       ReDim QT(Max)
       ReDim MRSDF(Max)
       ReDim TcMethod(Max)
       ' ShapeFactor is taken from the saved setting, and a zero or negative setting falls back to
       ' a unit-dependent default, so GoMetric must already hold its final value here.
       ' InitializeUnits later assigns the raw setting again without this check, so the order of
       ' the two calls decides which value remains.
       ShapeFactor = My.Settings.ShapeFactorSetting
       If ShapeFactor <= 0 Then
           If GoMetric Then
               ShapeFactor = 0.208
           Else
               ShapeFactor = 484
           End If
       End If
       ReDim NPointsHy(Max)
       ReDim MRStor(Max)
       ReDim Intens(Max)
       ReDim Qpk(Max)
       ReDim Tpk(Max)
       ReDim Vol(Max)
       ' HydrographFlows and HyStor put the time step first and the hydrograph second, so with Pts
       ' = 2880 each hydrograph has 2881 rows.
       ReDim HydrographFlows(Pts, Max)
       ReDim HyStor(Pts, Max)
       ReDim HydType(Max)
       ReDim HyCurrentCalc(Max)

       ReDim BasinStorage(Max)
       ReDim HydrographLength(Max)
       ReDim LagTimes(Max)
       ' Unit and InstantaneousFlows have only one dimension, so every hydrograph shares these
       ' step arrays.
       ReDim Unit(Pts)
       ReDim InstantaneousFlows(Pts)

       ' Composite tables allow MaxComposite entries per hydrograph; with the default of 6 the
       ' second index runs from 0 to 6.
       ReDim CompA(Max, MaxComposite)
       ReDim CompC(Max, MaxComposite)
       ReDim CompDesc(Max, MaxComposite)
       ReDim UseWeightedVol(Max)
       ' The sheet, shallow and channel flow tables have a fixed second bound of 3, giving slots 0
       ' to 3 for each hydrograph.
       ReDim SheetDescr(Max, 3)
       ReDim SheetNv(Max, 3)
       ReDim SheetFl(Max, 3)
       ReDim SheetPrecip(Max, 3)
       ReDim SheetSlope(Max, 3)
       ReDim ShallowFl(Max, 3)
       ReDim ShallowSlope(Max, 3)
       ReDim ShallowSurface(Max, 3)
       ReDim ChannelArea(Max, 3)
       ReDim ChannelWp(Max, 3)
       ReDim ChannelSlope(Max, 3)
       ReDim ChannelNv(Max, 3)
       ReDim ChannelFl(Max, 3)

       ' IDF-based arrays have Idf + 1 slots, so with Idf = 8 the curves can be numbered 1 to 8.
       ReDim ActiveP(Idf)

       ReDim SCSP(Idf)
       ReDim SCS6(Idf)
       ReDim HuffP(4, Idf)

       ' Storm arrays are sized by NoStorms. Pt and Pr each hold (NoStorms + 1) × (Pts + 1)
       ' values, which is 31 × 2881 with the defaults.
       ReDim DistName(NoStorms)
       ReDim ActiveStorm(NoStorms)
       ReDim Precip(NoStorms, Idf)
       ReDim StmDur(NoStorms)
       ReDim StmTI(NoStorms)
       ReDim Pt(NoStorms, Pts)
       ReDim Pr(NoStorms, Pts)

       ' Groundwater arrays hold one value per groundwater element.
       ReDim NPointsGw(Max)
       ReDim GwId(Max)
       ReDim GwCurrentCalc(Max)
       ReDim GwBtmElev(Max)
       ReDim GwBtmLen(Max)
       ReDim GwBtmWid(Max)
       ReDim GwSideSlope(Max)
       ReDim GwPondDepth(Max)
       ReDim GwPondVoids(Max)
       ReDim GwSHGWElev(Max)
       ReDim GwImpElev(Max)
       ReDim GwKvs(Max)
       ReDim Gwf(Max)
       ReDim GwFS(Max)
       ReDim GwKh(Max)
       ReDim GwTreatVol(Max)
       ReDim GwTimeTotal(Max)
       ReDim GwTimeUnsat(Max)
       ReDim GwTimeSat(Max)
       ReDim GwVolPond(Max)
       ReDim GwVolSat(Max)
       ReDim GwVolUnSat(Max)
       ReDim GwElevTreat(Max)
       ReDim GwElevUnsat(Max)

       ReDim GwFx(Max)
       ReDim GwFy(Max)
       ReDim GwFx1(Max)
       ReDim GwFx2(Max)
       ReDim GwMaxRad(Max)
       ReDim GwEqArea(Max)
       ReDim GwEqDepth(Max)
       ReDim GwEqPerim(Max)
       ReDim GwEqL(Max)
       ReDim GwEqW(Max)



       'IDF Colors
       ReDim IDFColors(Idf)
       ' Curves 1 to 8 each get one brush, assigned out of index order. Slot 0 stays Nothing.
       IDFColors(2) = New SolidColorBrush(Color.FromRgb(240, 180, 40))
       IDFColors(4) = New SolidColorBrush(Color.FromRgb(255, 100, 40))
       IDFColors(5) = New SolidColorBrush(Color.FromRgb(180, 40, 70))
       IDFColors(6) = New SolidColorBrush(Color.FromRgb(90, 90, 150))
       IDFColors(7) = New SolidColorBrush(Color.FromRgb(0, 140, 195))
       IDFColors(8) = New SolidColorBrush(Color.FromRgb(0, 168, 70))
       IDFColors(1) = New SolidColorBrush(Colors.Gray)
       IDFColors(3) = New SolidColorBrush(Colors.Black)

       'IDF Coeffs
       ReDim IdfScaleFactors(Idf)
       ' The loop counter is the module-level SharedIndex, so after the loop that field holds Idf
       ' + 1, which is 9.
       For SharedIndex = 1 To Idf
           IdfScaleFactors(SharedIndex) = 1.0
       Next
       ' The coefficient and duration arrays stay at zero until the IDF file or the default IDF
       ' data fills them.
       ReDim CoeffB(Idf)
       ReDim CoeffD(Idf)
       ReDim CoeffE(Idf)
       ReDim CoeffF(Idf)
       ReDim Min5(Idf)
       ReDim Min15(Idf)
       ReDim Min30(Idf)
       ReDim Min60(Idf)

       HourlyRain1 = 0
       HourlyRain2 = 0
       HourlyRain3 = 0
       HourlyRain4 = 0
       HrElev = 0
       HrState = ""

       ' IdfType is given its default before either IDF loader runs.
       IdfType = "FHA"
       'IDF File Path
       If My.Settings.IDFFilePathSetting <> "" Then
           ' When the saved file no longer exists, the default data is loaded, but IDFFilePath and
           ' IdfFilename still keep the saved name.
           IDFFilePath = My.Settings.IDFFilePathSetting
           IdfFilename = Path.GetFileName(IDFFilePath)
           If My.Computer.FileSystem.FileExists(IDFFilePath) Then
               OpenIDFFile(IDFFilePath)
           Else
               LoadDefaultIDFData()
           End If
       Else
           LoadDefaultIDFData()
       End If

       'load precip file
       If My.Settings.PrecipFilePathSetting <> "" Then
           ' The precipitation source follows the same rule as the IDF source: a missing file
           ' loads defaults but keeps the saved path and name.
           PrecipFilePath = My.Settings.PrecipFilePathSetting
           PrecipFilename = Path.GetFileName(PrecipFilePath)
           If My.Computer.FileSystem.FileExists(PrecipFilePath) Then
               OpenPrecipFile(PrecipFilePath)
           Else
               LoadDefaultPrecipData()
           End If
       Else
           LoadDefaultPrecipData()
       End If

       ' These two calls run only after both the IDF and the precipitation sources have been
       ' loaded.
       LoadUpStormNames()
       BuildStormArrays()


   End Sub

   ''' <summary>
   ''' Per-element identifiers, up-to-date flags and point counts, one array of each for every
   ''' element kind, all sized in Startup.
   ''' </summary>
   Friend ChId(), WrId(), OrId(), InId(), HyId() As String
   Friend ChCurrentCalc(), WrCurrentCalc(), OrCurrentCalc(), InCurrentCalc(), HyCurrentCalc() As Boolean
   Friend NPointsCh(), NPointsWr(), NPointsOr(), NPointsIn(), NPointsHy() As Integer
   Friend InstantaneousFlows() As Single
   ''' <summary>
   ''' SharedIndex, SecondaryIndex and TertiaryIndex are shared fields, not locals. Any routine that
   ''' uses one as a loop counter overwrites the value seen by its caller.
   ''' </summary>
   Friend SharedIndex As Integer
   Friend SecondaryIndex As Integer
   Friend TertiaryIndex As Integer
   Friend SpanStartX As Single
   Friend SpanEndX As Single
   Friend SpanStartY As Single
   Friend SpanEndY As Single
   Friend Msg As String
   Friend LetsCancel As Boolean
   Friend ErrorCalcStop As Boolean = False
   Friend UserDefQOrigin As String = "Channel"
   ''' <summary>
   ''' With 5-minute steps, 2880 steps span 14400 minutes, which is 240 hours.
   ''' </summary>
   Friend Pts As Integer = 2880      'stands for number in each storm 5min increment
   Friend Dur As Integer = 1         '1=5min, 2=15min,...
   ''' <summary>
   ''' GoMetric selects the ShapeFactor fallback in Startup and the whole branch taken in
   ''' InitializeUnits.
   ''' </summary>
   Friend GoMetric As Boolean = False

   'DATA
   Friend UnitWeightWater As Single = 62.4
   Friend AppVersion As String
   Friend CR As String = vbCr
   ' Shape and type codes as the Get*Name and Get*Shape functions number them.
   Enum ChannelType
       ''' <summary>
       ''' Later members count up from 1, so Trapez is 2, UserDef is 4 and ArchP is 9.
       ''' </summary>
       Rectangular = 1
       Trapez
       Triang
       UserDef
       Parabolic
       CircleP
       RectP
       EllipseP
       ArchP
   End Enum
   Enum WeirType
       ''' <summary>
       ''' The members number 1 to 5: RectSharp, RectBroad, Trapez, VnCrest, Compound.
       ''' </summary>
       RectSharp = 1
       RectBroad
       Trapez
       VnCrest
       Compound
   End Enum
   Enum OrifType
       ''' <summary>
       ''' The members number 1 to 3: Circular, Rectangular, PlateEd.
       ''' </summary>
       Circular = 1
       Rectangular
       PlateEd
   End Enum
   Enum Intyp
       ''' <summary>
       ''' The members number 1 to 5, from Curb up to GrDrop.
       ''' </summary>
       Curb = 1
       Grate
       Combo
       SlDrop
       GrDrop
   End Enum
   ' Hydrograph types (GetHydName), the user Tc code and the last SCS type storm (DistName 4).
   Enum All
       ''' <summary>
       ''' ModRational is 2, NRCS is 3 and Type4 is 4. TcUser has the same value 0 as TcIndex.User.
       ''' </summary>
       TcUser = 0
       Rational = 1
       ModRational
       NRCS
       Type4
   End Enum
   ' Return periods as HyFrequencycmb lists them after "Please choose...".
   Enum RpIndex
       ''' <summary>
       ''' Values follow list position, not the return period, so Ten is 5, TwentyFive is 6 and
       ''' Hundred is 8. Positions 6, 7 and 8 match IDFIndex6, IDFIndex7 and IDFIndex8, which hold
       ''' 25, 50 and 100.
       ''' </summary>
       One = 1
       Two
       Three
       Five
       Ten
       TwentyFive
       Fifty
       Hundred
   End Enum
   ' Tc methods in the order of Tccmb.
   Enum TcIndex
       ''' <summary>
       ''' TR55 is 1, Lag is 2 and Kirpich is 3.
       ''' </summary>
       User = 0
       TR55
       Lag
       Kirpich
   End Enum
   Friend ChannelImage As Image
   Friend WeirImage As Image
   Friend OrificeImage As Image
   Friend InletImage As Image
   Friend GroundwaterImage As Image
   '/////////////////////////////////////////////
   Public Structure ReportName
       ''' <summary>
       ''' One flag per report section.
       ''' </summary>
       Friend IDF, Channel, Weir, Orifice, Inlet, Precipitation, Hydrology, Groundwater, Graphic, Numeric As Boolean
   End Structure
   Friend Report As ReportName

   'Journal/////////////
   Friend ProjTitle As String = "New Project"
   Friend STXFilePath As String
   Friend STXFilename As String

   ''' <summary>
   ''' The bounds are read only when Startup runs. Changing them afterwards leaves the arrays at
   ''' their old size until Startup runs again, which clears them.
   ''' </summary>
   Friend Max As Integer = 10 'Max number of channels (max)
   Friend Idf As Integer = 8
   Friend MaxSkew As Integer = 45
   ''' <summary>
   ''' MaxPts bounds the result point index of every (element, point) table.
   ''' </summary>
   Friend MaxPts As Integer = 100
   Friend MaxUserPts As Integer = 50
   Friend MaxSecPts As Integer = 25
   Friend MaxUserQs As Integer = 10
   Friend MaxComposite As Integer = 6
   '/////////////////////////////////////////////////////

   'Channel Data (Max = 10 channels)
   Friend ChType(), ChMethod() As Integer
   Friend ChBWidth(), SideSlopeL(), SideSlopeR(), ChDepthDia(), ChSlinv(), ChNvc() As Single
   Friend ChQMin(), ChQMax() As Single
   Friend ChQIncr() As Integer
   Friend ChKnownD() As Single
   Friend ChUserQs(,) As Single
   Friend ChUserQsID(,) As String
   Friend StaEl(,,) As Single
   Friend ChInvEl() As Single
   Friend ChUNvc(,) As Single
   Friend CompNV() As Single
   Friend ChCNV(,) As Single     'channel composite
   Friend ChQ(,) As Single
   Friend ChDepth(,) As Single
   Friend ChArea(,) As Single
   Friend ChVel(,) As Single
   Friend ChWp(,) As Single
   Friend ChYc(,) As Single
   Friend ChTopWid(,) As Single
   Friend ChEGL(,) As Single
   Friend Shear(,) As Single

   'Weir Data (Max = 10 weirs)
   Friend WrType(), WrMethod() As Integer
   Friend WrCrestLen(), WrDepthDia(), WrSideSlope(), WrAngle(), WrCoeff(), WrCrestEl(), WrLenX(), WrCrestElUp() As Single
   Friend WrTw() As Single
   Friend WrQMin(), WrQMax() As Single
   Friend WrQIncr() As Integer
   Friend WrKnownD() As Single
   Friend WrUserQs(,) As Single
   Friend WrUserQsID(,) As String
   Friend WrQ(,) As Single
   Friend WrDepth(,) As Single
   Friend WrArea(,) As Single
   Friend WrVel(,) As Single
   Friend WrTopWid(,) As Single
   Friend WrEGL(,) As Single
   Friend WrYc(,) As Single

   'Orifice Data (Max = 10 orifice)
   Friend OrType(), OrHoles(), OrMethod() As Integer
   Friend OrDia(), OrSpan(), OrHt(), OrElev(), OrMaxHd(), OrCoeff(), OrTw() As Single
   Friend OrQMin(), OrQMax() As Single
   Friend OrQIncr() As Integer
   Friend OrKnownD() As Single
   Friend OrUserQs(,) As Single
   Friend OrUserQsID(,) As String
   Friend OrQ(,) As Single
   Friend OrHead(,) As Single
   Friend OrArea(,) As Single
   Friend OrVel(,) As Single

   'Inlet Data (Max = 10 inlets)
   Friend Inltype(), InlSag(), InMethod() As Integer
   Friend InL(), InGs(), InSw(), InSx(), InTh(), InGw(), GArea(), GtL(), GtW(), DepInl(), GutterNv(), Clog() As Single
   Friend InQMin(), InQMax() As Single
   Friend InQIncr() As Integer
   Friend QIn(,) As Single
   Friend FlowBypass(,) As Single
   Friend CapturedFlow(,) As Single
   Friend InletSpread(,) As Single
   Friend InletDepth(,) As Single

   Friend InUserQs(,) As Single
   Friend InUserQsID(,) As String
   Friend GutterVel As Single
   Friend GutterSpread(,) As Single
   Friend GutterDepth(,) As Single

   'Hydrology Data (Max = 10 Hydrographs)
   Friend DArea(), RunoffCoefficients(), TimeOfConcentration() As Single
   Friend RtnPd(), TcMethod() As Integer
   Friend QT(), MRSDF() As Single
   ''' <summary>
   ''' The initial 484 is replaced in Startup by the setting or the unit-dependent fallback.
   ''' </summary>
   Friend ShapeFactor As Single = 484
   Friend MRStor(), Intens(), Qpk() As Single
   Friend Tpk() As Integer
   Friend Vol() As Single
   Friend HydrographFlows(,), HyStor(,) As Single
   Friend HydType() As Integer

   Friend BasinStorage(), HydrographLength() As Single
   Friend LagTimes(), Unit() As Single
   Friend TotalPeakUnits, TotalBaseUnits, PeakFlowPerUnit As Single
   Friend CompA(,), CompC(,) As Single
   Friend CompDesc(,) As String 'labels or comments from 1 to 6
   Friend TotalA, Comp As Single
   Friend UseWeightedVol() As Boolean


   Friend MyOrigin As String
   '////////////////////////////////

   Friend SheetDescr(,) As String
   Friend SheetNv(,) As Single
   Friend SheetFl(,) As Single
   Friend SheetPrecip(,) As Single
   Friend SheetSlope(,) As Single
   Friend ShallowFl(,) As Single
   Friend ShallowSlope(,) As Single
   Friend ShallowSurface(,) As String
   Friend ChannelArea(,) As Single
   Friend ChannelWp(,) As Single
   Friend ChannelSlope(,) As Single
   Friend ChannelNv(,) As Single
   Friend ChannelFl(,) As Single
   Friend MaxSheetDist As Single

   ''' <summary>
   ''' Current element numbers for each kind, starting at 1.
   ''' </summary>
   Friend ChNo As Integer = 1    'Channel no number
   Friend WrNo As Integer = 1
   Friend OrNo As Integer = 1
   Friend InNo As Integer = 1
   Friend HyNo As Integer = 1
   Friend GwNo As Integer = 1

   'Groundwater Data
   Friend NPointsGw() As Integer
   Friend GwId() As String
   Friend GwCurrentCalc() As Boolean
   Friend GwBtmElev(), GwBtmLen(), GwBtmWid(), GwSideSlope(), GwPondDepth(), GwPondVoids() As Single
   Friend GwSHGWElev(), GwImpElev(), GwKvs(), Gwf(), GwFS(), GwKh() As Single
   Friend GwTreatVol(), GwTimeTotal(), GwTimeUnsat(), GwTimeSat() As Single
   Friend GwVolPond(), GwVolSat(), GwVolUnSat(), GwElevTreat(), GwElevUnsat() As Single
   Friend GwFx(), GwFy(), GwFx1(), GwFx2(), GwMaxRad() As Single
   Friend CurveParamA, CurveParamB, CurveParamC, CurveParamD, CurveParamE, CurveParamF, CurveParamG As Double
   Friend CurveParamH, CurveParamI, CurveParamJ, CurveParamK, CurveParamL, CurveParamM As Double
   Friend GwEqArea(), GwEqDepth(), GwEqPerim(), GwEqL(), GwEqW() As Single

   'DEFAULTS
   'IDF Default Colors
   Friend IDFColors() As SolidColorBrush
   Friend IdfFilename As String
   Friend IDFFilePath As String
   Friend IDFChartTitle As String
   Friend IDFDevMethod As Integer
   Friend IdfType As String
   Friend IdfScaleFactors() As Single
   Friend CoeffB() As Single
   Friend CoeffD() As Single
   Friend CoeffE() As Single
   Friend CoeffF() As Single
   Friend Min5(), Min15(), Min30(), Min60() As Single

   Friend HourlyRain1, HourlyRain2, HourlyRain3, HourlyRain4, HrElev As Single
   Friend HrState As String


   Friend PrecipFormat As String = "0.000"
   ''' <summary>
   ''' DCurbOpening, DGutterNv and DQIncr start with these values, but InitializeUnits overwrites
   ''' them from settings. NVI is not reassigned there.
   ''' </summary>
   Friend DCurbOpening As String = "Horiz"
   Friend DGutterNv As Single = 0.013
   Friend NVI As Single = 0.016
   Friend DQIncr As Single = 0.5
   Friend MinTc As Integer = 5

   'STORMS
   '/////////////////////////////////////////////
   'Constants
   Friend NoStorms As Integer = 30  'max number of Storms
   Friend StormIndex As Integer = 1 'index of current storm
   ''' <summary>
   ''' These fields hold the return periods of IDF curves 6, 7 and 8.
   ''' </summary>
   Friend IDFIndex6 As Integer = 25
   Friend IDFIndex7 As Integer = 50
   Friend IDFIndex8 As Integer = 100


   Friend ActiveP() As Boolean

   Friend SCSP() As Single
   Friend SCS6() As Single '6 hour SCS Storm
   Friend HuffP(,) As Single


   Friend DistName() As String
   Friend ActiveStorm() As Boolean
   Friend Precip(,) As Single
   Friend StmDur() As Single
   Friend StmTI() As Integer
   Friend Pt(,), Pr(,) As Single
   Friend HuffCum(,) As Single
   '//////////////////////////////////////////////////

   'Default input for autosave
   Friend AutoSaveIDF As Boolean = False
   Friend INeedSaved As Boolean
   Friend INeedSavedIDF As Boolean = False
   Friend INeedSavedPrecip As Boolean
   Friend PrecipFilename As String
   Friend PrecipFilePath As String


   '////////////////////////////////////////////////////////////
   'Conversion Constants for English or SI units
   Friend InchesPerFt As Single

   ''' <summary>
   ''' Default font size used for display.
   ''' </summary>
   Friend DefaultFontSize As Double = 14

   'GLOBAL CONSTANTS for unit conversions
   Friend Gravity As Single
   Friend ManningEquationConstant As Single
   Friend RationalConstant As Single
   Friend WeirCoefficient As Single
   Friend BroadCrestedWeirCoeff As Single
   Friend SharpCrestedWeirCoeff As Single
   Friend Ccip As Single
   Friend OrificeCoefficient As Single
   Friend CurbK As Single
   Friend WeirCoefficientUS As Single
   Friend ManningPipeDiameter As Single 'Diameter for 30% full in feet
   Friend GutterKc As Single
   Friend UnitScaleKu As Single
   ''' <summary>
   ''' In US mode every SI factor is 1, so multiplying by it leaves values unchanged. In metric, 2
   ''' inches of precipitation times SIPrecipFactor 25.4 gives 50.8 mm.
   ''' </summary>
   Friend SIElevFactor As Single
   Friend SIPrecipFactor As Single
   Friend SIFeetFactor As Single
   Friend SIInchFactor As Single
   Friend SIIntensity As Single
   Friend SIQ As Single

   Friend UnitIn As String
   Friend UnitFeet As String
   Friend UnitAcre As String
   Friend UnitArea As String
   Friend UnitQ As String
   Friend UnitVol As String
   Friend UnitVel As String
   Friend AcreFormat As String
   Friend UnitSlope As String
   Friend UnitIntensity As String
   Friend UnitPressure As String
   Friend UnitFormat As String
   Friend UnitFormatB As String
   Friend InchmmFormat As String

   ''' <summary>
   ''' Sets every conversion constant, unit label and format string for the system chosen by
   ''' GoMetric. It must run after GoMetric changes and before anything computes or formats with
   ''' these fields. Both branches take the weir and orifice coefficients, the flow increment and
   ''' ShapeFactor from settings, and hard-code the remaining constants.
   ''' </summary>
   Sub InitializeUnits()

       Select Case GoMetric
           Case True
               ' In metric, InchesPerFt is the number of small units per large unit, 1000 mm per
               ' m, matching the mm and m labels set below.
               InchesPerFt = 1000
               Gravity = 9.8
               ManningEquationConstant = 1
               RationalConstant = 0.00278
               BroadCrestedWeirCoeff = My.Settings.WrCBroad
               SharpCrestedWeirCoeff = My.Settings.WrCSharp
               Ccip = My.Settings.WrCCipoletti
               OrificeCoefficient = My.Settings.OrCo
               DQIncr = My.Settings.QIncrement
               ShapeFactor = My.Settings.ShapeFactorSetting
               WeirCoefficient = 1.25
               WeirCoefficientUS = 1.66
               ManningPipeDiameter = 3.2
               GutterKc = 0.376
               CurbK = 0.817
               ' UnitWeightWater pairs with UnitPressure: 9810 with Pa in metric, 62.4 with
               ' lb/sqft in US.
               UnitWeightWater = 9810
               UnitScaleKu = 0.00278
               SIPrecipFactor = 25.4
               SIFeetFactor = 0.3048
               SIIntensity = 25.4
               SIInchFactor = 25.4
               SIQ = 0.0283 'cfs to cms
               MaxSheetDist = 30
               ' The # placeholders drop zero digits, so 0.5 formats as ".5" and 0 formats as an
               ' empty string.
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
           Case Else
               ' US customary branch, in which every SI factor is 1 and lengths are in feet and
               ' inches.
               SIPrecipFactor = 1
               SIFeetFactor = 1
               SIIntensity = 1
               SIInchFactor = 1
               SIQ = 1
               MaxSheetDist = 100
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
               ' The US branch sets the same physical constants as the metric branch, only in a
               ' different order.
               Gravity = 32.16
               InchesPerFt = 12
               ManningEquationConstant = 1.486
               RationalConstant = 1
               GutterKc = 0.56
               CurbK = 0.6
               UnitWeightWater = 62.4
               UnitScaleKu = 1
               BroadCrestedWeirCoeff = My.Settings.WrCBroad
               SharpCrestedWeirCoeff = My.Settings.WrCSharp
               Ccip = My.Settings.WrCCipoletti
               OrificeCoefficient = My.Settings.OrCo
               DQIncr = My.Settings.QIncrement
               ShapeFactor = My.Settings.ShapeFactorSetting
               WeirCoefficient = 2.3
               WeirCoefficientUS = 3
               ManningPipeDiameter = 2.16
       End Select

       'Global settings from preferences/settings
       DCurbOpening = My.Settings.CurbType
       ' These three settings are applied after the Select, so they take effect in both unit
       ' systems.
       DGutterNv = My.Settings.GutterNv
       MinTc = My.Settings.MinTc

   End Sub

   ''' <summary>
   ''' A value of exactly zero gets an empty format string, which .NET treats as general format, so
   ''' 0 shows as "0" rather than "0.00". Any other value, negatives included, gets UnitFormat.
   ''' </summary>
   Function GetFormat(ByVal var As Single) As String
       If var = 0 Then
           Return ""
       Else
           Return UnitFormat

       End If
   End Function

   ''' <summary>
   ''' Opens the help page through the shell's default handler. Any exception is caught and reported
   ''' in a message box, so a failure never escapes to the caller.
   ''' </summary>
   Sub GetHelp()

       Try
           System.Diagnostics.Process.Start("http://learn.vendor.example/studio-express/")
       Catch ex As Exception
           Msg = "There was a problem connecting to Help"
           MessageBox.Show(Msg, "Cannot Connect to Help", MessageBoxButton.OK)
       End Try
   End Sub

   ''' <summary>
   ''' Picks a format by size. For example, 150 gets "#,##0", 0.5 gets "0.000", 5 gets "0.00" and 50
   ''' gets "0". The "&lt;= 1" test comes first, so exactly 1 gets three decimals. Zero and
   ''' negatives fall through to "0".
   ''' </summary>
   Function FormatVol(ByVal Stor As Single) As String

       If Stor >= 100 Then
           Return "#,##0"
       ElseIf Stor <= 1 And Stor > 0 Then
           Return "0.000"
       ElseIf Stor <= 10 And Stor > 0 Then
           Return "0.00"
       Else
           Return "0"
       End If
   End Function

   Friend sData As String

   ''' <summary>
   ''' Posts a form-encoded request naming the action, the key and an item id. It then reads the
   ''' reply by stripping quotes and braces and splitting on commas. Only a "license:valid" token
   ''' leads to the success message and the saved registration. An action other than the three
   ''' listed names sends an empty body.
   ''' </summary>
   Sub ActivateEDDProduct(ByVal action As String, ByVal LicKey As String)
       Dim ProductID As String
       Try
           'variables for storing our post data and post URL
           Dim PostStr As String = ""
           Dim URL As String

           'creating the web request and binding post data and URL
           URL = "http://www.vendor.example/edd-sl" 'Studio Express

           Dim request As WebRequest = WebRequest.Create(URL)
           request.Method = "POST"
           ' StartsWith here is case-sensitive, so only keys beginning with exactly "Sub" select
           ' the subscription item id.
           If LicKey.StartsWith("Sub") Then
               ProductID = "<SUBSCRIPTION_ITEM_ID>" 'studio express
           Else
               ProductID = "<ITEM_ID>"
           End If
           Select Case action
               Case "Activation"
                   PostStr = "edd_action=activate_license&license=" + LicKey & "&item_id=" & ProductID
               Case "Deactivation"
                   PostStr = "edd_action=deactivate_license&license=" + LicKey & "&item_id=" & ProductID
               Case "License Check"
                   PostStr = "edd_action=check_license&license=" + LicKey & "&item_id=" & ProductID
           End Select

           ' ContentLength is set from the UTF-8 byte count, and it must be set before
           ' GetRequestStream is called for the write to match.
           Dim bytes As Byte() = Encoding.UTF8.GetBytes(PostStr)
           request.ContentType = "application/x-www-form-urlencoded"
           request.ContentLength = bytes.Length
           Dim requestStream As Stream = request.GetRequestStream()
           requestStream.Write(bytes, 0, bytes.Length)
           requestStream.Close()

           'returned response / received response
           Dim webResponse As WebResponse = request.GetResponse()
           requestStream = webResponse.GetResponseStream()
           Dim reader As StreamReader = New StreamReader(requestStream)

           'returned response string
           Dim responseFromServer As String = reader.ReadToEnd()
           ' The reply {"success":true,"license":"valid"} becomes success:true,license:valid, and
           ' the split below turns it into the tokens "success:true" and "license:valid".
           responseFromServer = responseFromServer.Replace("""", "")
           responseFromServer = responseFromServer.Replace("{", "")
           responseFromServer = responseFromServer.Replace("}", "")
           reader.Close()
           requestStream.Close()
           webResponse.Close()

           Dim licenseValid As Boolean = False
           Dim results As String() = responseFromServer.Split(",")
           ' This loop also uses the shared SharedIndex as its counter, overwriting its value.
           For SharedIndex = 0 To results.Length - 1
               Dim punt As String
               punt = results(SharedIndex).Trim()
               ' A token must match exactly after Trim, so a reply with spaces inside a pair, such
               ' as "license: valid", does not set the flag.
               Select Case punt
                   Case "success:true"
                   Case "license:valid"
                       licenseValid = True
               End Select
               If LicKey.StartsWith("Sub") And (action = "Activation" Or action = "License Check") Then
                   'do nothing
               End If
           Next

           ' The key and registration flag are saved only when the flag was set. Otherwise nothing
           ' is shown or stored.
           If licenseValid Then
               MessageBox.Show("Your Product is now activated." & vbCr & "Thank you for choosing Studio Express.", "Activation Succeeded", MessageBoxButton.OK)
               My.Settings.IsReg = True
               My.Settings.SerialNumber = LicKey
               My.Settings.Save()
           End If

       Catch ex As Exception
           ' Every failure, from network errors to HTTP status errors, ends here and only shows
           ' the exception text.
           MsgBox(ex.Message)
       End Try

   End Sub

End Module
