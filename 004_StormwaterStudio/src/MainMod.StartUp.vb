' Holds the program's shared model, preference and drawing state as public module fields, and
' StartUp prepares that state for use. Per-line data sits in parallel arrays that share one index,
' so a given index refers to the same line in every array, and StartUp gives each of them the
' upper bound Max. StartUp must run before any code reads those arrays. It sets the version text,
' allocates the working arrays, loads IDF data from the saved path or from the defaults, clears
' the save flags, and sizes the u-prefixed undo buffers (first index is the undo slot) and the
' r-prefixed single-line buffers. Field initializers in this file run in declaration order when
' the module is first used, so a field may read only values declared above it.
Imports System.Deployment.Application
Imports System.IO
Imports System.Resources
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Animation

Partial Module MainMod

    ''' <summary>
    ''' The trailing space is part of the value, so text appended directly to the name stays
    ''' separated from it.
    ''' </summary>
    Public ProdName As String = "Stormwater Studio 2025 "
    ''' <summary>
    ''' Stays Nothing until StartUp fills it from the deployment or assembly version.
    ''' </summary>
    Public AppVersion As String

    Public SplashBg As Brush
    Public ResultsAreCurrent As Boolean = False

    Public LineEGLOn As Boolean = False
    Public LineGrndOn As Boolean = False
    Public LineHGLOn As Boolean = False

    Public PrecipFormat As String = "0.000"
    Public IdfFilename As String
    Public IdfType As String
    ''' <summary>
    ''' Upper bound for every per-curve array StartUp allocates, so 8 gives indices 0 to 8 with
    ''' curve data in 1 to 8; StartUp assigns IDFColors(1) to IDFColors(8) by literal index, so a
    ''' value below 8 makes those assignments go out of range.
    ''' </summary>
    Public CurveCount As Integer = 8
    Public IDFIndex6 As Integer = 25
    Public IDFIndex8 As Integer = 100
    Public Min5() As Single
    Public Min15() As Single
    Public Min30() As Single
    Public Min60() As Single
    Public CoeffB() As Single
    Public CoeffD() As Single
    Public CoeffE() As Single
    Public CoeffF() As Single
    Public Coefficients() As Single
    Public Gravity As Single = 32.2          'ft/s-squared
    Public Hr1 As Single
    Public Hr2 As Single
    Public Hr3 As Single
    Public Hr4 As Single
    Public HrElev As Single
    Public HrState As String
    Public IDFFilePath As String

    ''' <summary>
    ''' Used as an inclusive upper bound in every ReDim, so 200 gives 201 slots (0 to 200) in each
    ''' per-line array and each matching undo and r-prefixed buffer.
    ''' </summary>
    Public Max As Integer = 200     'maximum number of lines
    Public MaxGndPts As Integer = 100 'maximum ground points
    Public MaxDAPts As Integer = 50 'maximum drain area points
    Public LastLineNo As Integer = 0
    Public MaxLabels As Integer = 25
    Public MinLineLength As Integer = 1
    Public MaxComposite As Integer = 3
    ''' <summary>
    ''' Copies Max once at module initialization (200); a later change to Max does not change this
    ''' bound.
    ''' </summary>
    Public MaxSelections As Integer = Max
    Public GoMetric As Boolean = False
    ''' <summary>
    ''' DefaultLineLen reads this during initialization, while it is still 1.0, so changing it
    ''' afterwards does not rescale that default.
    ''' </summary>
    Public SiFeetFactor As Single = 1.0

    Public DefxMin As Integer = 100
    Public DefxMax As Integer = 400
    Public DefyMin As Integer = 100

    ''' <summary>
    ''' These per-line arrays start as Nothing and are sized only by StartUp; reading one before
    ''' StartUp runs throws a NullReferenceException.
    ''' </summary>
    Public MyLabel() As PlanLabel
    Public InId() As Point
    Public LnId() As Point
    Public SelSet() As Integer
    Public LineSelections() As Integer
    Public ReachEndXs() As Double
    Public Ycrd() As Double
    Public ReachStartXs() As Double
    Public YcrdD() As Double
    Public Bearing() As Single
    Public Ang() As Double
    Public ReachLengths() As Single
    Public DnsLn() As Integer
    Public BaseNodeCount() As Integer
    Public LId() As String
    Public InvD() As Single
    Public InvU() As Single
    Public SLInv() As Single
    Public PRise() As Single
    Public LType() As Integer
    Public PSpan() As Single
    Public ManningN() As Single
    Public EndElevations() As Single
    Public GroundElevationDown() As Single
    Public Benching() As String
    Public QOutLineNo() As Integer
    Public OutFallType() As Integer
    ''' <summary>
    ''' The first index is the line and the second is the point, up to MaxGndPts, giving 201 by 101
    ''' entries per array after StartUp.
    ''' </summary>
    Public ProfileStations(,) As Single
    Public ProfileElevations(,) As Single
    Public ProfileStationsEx(,) As Single
    Public ProfileElevationsEx(,) As Single

    Public ControlPtIndex As Integer = 0
    ''' <summary>
    ''' XMLL gets 3 rows of 1 column and XMLC 8 rows of 1 column here; StartUp leaves both as
    ''' allocated.
    ''' </summary>
    Public XMLL(,) As Point = New Point(2, 0) {}
    Public XMLC(,) As Double = New Double(7, 0) {}
    Public ImportPropTIN As Boolean = False
    ''' <summary>
    ''' StartUp gives each of these four arrays three slots (0 to 2) and resets ControlPtIndex to 0
    ''' at the same time.
    ''' </summary>
    Public MousePtX() As Double
    Public MousePtY() As Double
    Public ControlPtX() As Double
    Public ControlPtY() As Double
    Public SurfaceON As Boolean = False
    Public TINCancel As Boolean = False
    Public DivExist As Boolean = False

    Public SurfaceONEx As Boolean = False
    Public TINCancelEx As Boolean = False
    Public Report As ReportName = Nothing

    ''' <summary>
    ''' Each Image is created once when the module initializes; StartUp does not replace them.
    ''' </summary>
    Public BasinModelImage As Image = New Image
    Public ProfileImage As Image = New Image
    Public SurfaceImage As Image = New Image

    '   Inlet Variables
    Public ReverseRep As Boolean = False

    Public WeirOvertop() As Integer
    Public WeirElev() As Single
    Public WeirLen() As Single

    '   Hydraflow Express Extension Variables
    Public RnId() As String
    Public TcMethod() As String
    Public DQ() As Single
    Public Area() As Single
    Public RC() As Single
    Public InTm() As Single
    ''' <summary>
    ''' The second bound, MaxDAPts, allows up to 51 points (0 to 50) per line.
    ''' </summary>
    Public DrainArea(,) As Point
    ''' <summary>
    ''' With MaxComposite at 3, each line gets four composite entries (0 to 3) in these arrays and
    ''' in their undo and r-prefixed copies.
    ''' </summary>
    Public CompA(,) As Single
    Public CompRC(,) As Single
    Public CompDesc(,) As String

    '   Pipe Flow Results Variables
    Public SheetDescr(,) As String
    ''' <summary>
    ''' StartUp sizes the second index of these arrays with a literal 3, not a named constant,
    ''' giving four entries per line; their u- and r-prefixed copies use the same literal, so all of
    ''' them must change together.
    ''' </summary>
    Public SheetNv(,) As Single
    Public SheetFl(,) As Single
    Public SheetPrecip(,) As Single
    Public SheetSlope(,) As Single
    Public ShallowFl(,) As Single
    Public ShallowSlope(,) As Single
    Public ShallowSurface(,) As String
    Public ChannelArea(,) As Single
    Public ChannelWp(,) As Single
    Public ChannelSlope(,) As Single
    Public ChannelNv(,) As Single
    Public ChannelFl(,) As Single
    Public IsDiversion() As Boolean
    Public DivMateLine() As Integer
    Public Inltype() As Integer
    Public DnInl() As Integer
    Public InL() As Single
    Public InGs() As Single
    Public InSw() As Single
    Public InSx() As Single
    Public InTh() As Single
    Public InGw() As Single
    Public GArea() As Single
    Public GtL() As Single
    Public GtW() As Single
    Public InlCap() As Single
    Public InlSag() As Integer
    Public InLid() As String
    Public DepInl() As Single
    Public GutterNv() As Single
    Public InlEdge() As Integer
    Public LsubT() As Single
    Public ScourApronD50() As Single
    Public ScourApronL() As Single
    Public ScourApronD() As Integer
    Public ScourApronW() As Single
    Public ScourApronVel() As Single
    Public ScourApronClass() As Integer
    Public ScourApronWUp() As Single
    Public ScourApronWd() As Single
    Public QCh() As Single
    Public StartHG() As String
    Public HgUp() As Single
    Public HgDn() As Single
    Public HgJ() As Single
    Public HgJa() As Single
    Public EgD() As Single
    Public EgU() As Single
    Public EgJ() As Single
    Public EgJa() As Single
    Public HvDn() As Single
    Public HvUp() As Single
    Public SeUp() As Single
    Public SeDn() As Single
    Public InlControl() As Boolean
    Public HgJ2() As Single
    Public HgJ1() As Single
    Public HvJ2() As Single
    Public HvJ1() As Single
    Public JmpLoc() As Single
    Public JmpLen() As Single
    Public Jump() As Boolean
    Public Centroid() As Single
    Public DepD() As Single
    Public DepU() As Single
    Public DischargeCoeff() As Single
    Public NDepth() As Single
    Public NDepthVel() As Single
    Public ArDn() As Single
    Public ArUp() As Single
    Public VDn() As Single
    Public VUp() As Single
    Public SumA() As Single
    Public SumCA() As Single
    Public TcTable() As Single
    Public PipTm() As Single
    Public LoopIndex() As Single
    Public Inleti() As Single
    Public QIn() As Single
    Public QCap() As Single
    Public Qby() As Single
    Public QCo() As Single
    Public Qc() As Single
    Public InletSpread() As Single
    Public InletDepth() As Single
    Public GutterSpread() As Single
    Public GutterDepth() As Single
    ''' <summary>
    ''' Sized to Max by StartUp, so it gives one entry per line like the other per-line arrays.
    ''' </summary>
    Public AASHTOLoss() As MyAASHTO

    Public IncludeTR55 As Boolean = True
    Public IncludeCompC As Boolean = True
    Public LbIndex As Integer = 0
    Public LabelNo As Integer = 0
    Public SelectedLabelNo As Integer = 0
    Public DefaultFontSize As Double = 14.0
    ''' <summary>
    ''' Copies DefaultFontSize (14.0) at initialization; later changes to the default do not carry
    ''' over.
    ''' </summary>
    Public SelectedFontSize As Double = DefaultFontSize
    Public SelectedFontName As String = "Arial"
    Public SelectedFontColor As String = "Black"

    '   INeedSaved Structure and Declaration
    Public INeedSaved As SaveMe = Nothing
    ''' <summary>
    ''' ConvertFromString returns Object, so CType is needed to get a Color; the hex value begins
    ''' with alpha FF, which makes the brush fully opaque.
    ''' </summary>
    Public LineColor As SolidColorBrush = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FF293955"), Color))
    ''' <summary>
    ''' A new SolidColorBrush paints transparent until its Color is set, and StartUp does not set
    ''' it.
    ''' </summary>
    Public NewLineColor As New SolidColorBrush
    Public EditLineColor As SolidColorBrush = New SolidColorBrush(Colors.Red)
    Public CrossingColor As New SolidColorBrush(Colors.DarkGoldenrod)
    ''' <summary>
    ''' An empty dash collection draws a solid stroke until dash values are added.
    ''' </summary>
    Public LineDashArray As New DoubleCollection
    Public CrossDashArray As New DoubleCollection
    ''' <summary>
    ''' These gradient brushes start with no stops, and each GradientStop field below starts at
    ''' offset 0 with a transparent color; StartUp adds no stops, so the brushes paint nothing until
    ''' stops are attached.
    ''' </summary>
    Public LineBrush As New LinearGradientBrush
    Public ChannelBrush As New LinearGradientBrush
    Public ChannelBrushCurrent As New LinearGradientBrush
    Public ConcreteBrush As New LinearGradientBrush
    Public ProfMHBrush As New LinearGradientBrush
    Public MetalBrush As New LinearGradientBrush
    Public HDPEBrush As New LinearGradientBrush
    Public EditLineBrush As New LinearGradientBrush
    Public CautionLineBrush As New LinearGradientBrush
    Public LineBrushArchProf As New LinearGradientBrush
    Public ConcreteBrushArch As New LinearGradientBrush
    Public MetalBrushArch As New LinearGradientBrush
    Public HDPEBrushArch As New LinearGradientBrush
    Public DarkColorGS1Arch As New GradientStop
    Public DarkColorGS2Arch As New GradientStop
    Public LightColorGS1Arch As New GradientStop
    Public LightColorGS2Arch As New GradientStop
    Public MetalDarkColor1Arch As New GradientStop
    Public MetalLightColor1Arch As New GradientStop
    Public MetalLightColor2Arch As New GradientStop
    Public MetalDarkColor2Arch As New GradientStop
    Public HDPEDarkColor1Arch As New GradientStop
    Public HDPELightColor1Arch As New GradientStop
    Public HDPELightColor2Arch As New GradientStop
    Public HDPEDarkColor2Arch As New GradientStop
    Public DarkColorEx1 As New GradientStop
    Public LightColorEx1 As New GradientStop

    Public EmbankBrush As New LinearGradientBrush
    Public ChnlBrushProf As New LinearGradientBrush
    Public DarkGreenColor As New GradientStop
    Public YellowGreenColor As New GradientStop
    Public CautionDarkColor1 As New GradientStop
    Public CautionLightColor1 As New GradientStop
    Public CautionLightColor2 As New GradientStop
    Public CautionDarkColor2 As New GradientStop
    Public MetalDarkColor1 As New GradientStop
    Public MetalLightColor1 As New GradientStop
    Public MetalLightColor2 As New GradientStop
    Public MetalDarkColor2 As New GradientStop
    Public HDPEDarkColor1 As New GradientStop
    Public HDPELightColor1 As New GradientStop
    Public HDPELightColor2 As New GradientStop
    Public HDPEDarkColor2 As New GradientStop
    Public EditDarkColor1 As New GradientStop
    Public EditLightColor1 As New GradientStop
    Public EditLightColor2 As New GradientStop
    Public EditDarkColor2 As New GradientStop
    Public DarkColorGS1 As New GradientStop
    Public LightColorGS1 As New GradientStop
    Public LightColorGS2 As New GradientStop
    Public DarkColorGS2 As New GradientStop
    ''' <summary>
    ''' The radial brushes also start with no stops and stay empty through StartUp.
    ''' </summary>
    Public MHBrush As New RadialGradientBrush
    Public DepBBrush As New LinearGradientBrush
    Public DropCGrndBrush As New RadialGradientBrush
    Public DropCWtrBrush As New RadialGradientBrush
    Public DarkGreenColor1 As New GradientStop
    Public YellowGreenColor1 As New GradientStop
    Public DarkGreenColor2 As New GradientStop
    Public YellowGreenColor2 As New GradientStop
    Public WaterColor1 As New GradientStop
    Public WaterColor2 As New GradientStop

    Public AutoSaveIDF As Boolean = False

    '   Preferences Variables
    Public MaxSheetDist As Single = 100.0F
    ''' <summary>
    ''' The preference fields from here on keep their initializer values through StartUp, except
    ''' RtnP, which StartUp sets again.
    ''' </summary>
    Public DefaultInletType As Integer = 0
    ''' <summary>
    ''' Evaluated once at initialization; SiFeetFactor is declared earlier and is still 1.0, so 50 *
    ''' 1.0 = 50.0 converts to the Integer 50, and a later unit change does not recompute it.
    ''' </summary>
    Public DefaultLineLen As Integer = (50 * SiFeetFactor)
    Public DCurbOpening As String = "Horiz"
    Public DStrType As String = "Cir"
    Public DivRatio As Single = 0.0F
    ''' <summary>
    ''' StartUp sets this to 2 again after each IDF load path, so it starts at 2 no matter what the
    ''' load leaves in it.
    ''' </summary>
    Public RtnP As Integer = 2
    Public MCV As Single = 3.0F
    Public VD As Single = 3.0F
    Public VDMax As Single = 10.0F
    Public MnPS As Single = 12.0F
    Public MCVZeroOut As Boolean = True
    Public MxPS As Single = 96.0F
    Public Align As Integer = 0
    Public Omit21 As Boolean = True
    Public Omit27 As Boolean = True
    Public Omit33 As Boolean = False
    Public NVI As Single = 0.016F
    Public DesignD As Single = 0.3F
    Public MinSlope As Single = 0.2F
    Public MaxSlope As Single = 10.0F
    Public ElevDrop As Single = 0.1F
    Public DPipeNv As Single = 0.013F
    Public DBenching As String = "Depressed"
    Public ClogCurb As Integer = 0
    Public ClogGrate As Integer = 0
    Public ClogCurbSag As Integer = 0
    Public ClogGrateSag As Integer = 0
    Public MaxSpread As Single = 12.0F
    Public PipeDecrease As Boolean = False
    Public AddKnownQs As Boolean = True
    Public UseInletCaptured As Boolean = False
    Public SupressTc As Boolean = False
    Public MinTc As Integer = 5
    Public UseAASHTO As Boolean = False
    Public ComputeSuper As Boolean = True
    Public SuppressJL As Boolean = False

    '   Hydraulic Analysis Variables
    Public IDFIndex As Integer         'index of InId arrays
    Public DefaultDA As Point         'Drain Area Default Setting
    Public DefaultIDF As String
    Public IIncr As Single = 0.01F
    Public ProfReversed As Boolean
    Public ReportNum As Integer = 0

    Public MaxCustomCols As Integer = 40
    ''' <summary>
    ''' MaxCustomCols is declared just above, so it already holds 40 when this runs, giving 3 by 41
    ''' by 4 strings; moving this line above that declaration would size the middle dimension from
    ''' 0.
    ''' </summary>
    Public CustomColName(2, MaxCustomCols, 3) As String  '2 because i want to do field name and caption

    '   Hydraflow Express Variables
    Public ErrorCalcStop As Boolean = False
    Public LineSelect As Boolean
    Public PtLocation As Integer      'Index for Selected Data Point

    '   Report Variables
    Public ExitLossCoeff As Single = 0.4F
    Public EntLossCoeff As Single = 0.2F

    '   Undo/Redo Variables
    Public urMax As Integer = 10  '   Max undoables
    Public urIndex As Integer
    Public urStored As Integer
    Public rLop As Integer
    Public rLbIndex As Integer
    Public undoToolTip() As String
    Public redoToolTip() As String
    ''' <summary>
    ''' Allocated here with 11 entries and allocated again with the same bound in StartUp.
    ''' </summary>
    Public uLop() As Integer = New Integer(urMax) {}
    ''' <summary>
    ''' In each u-prefixed array the first index is the undo slot and the other indices match the
    ''' corresponding working array; StartUp gives all of them their sizes.
    ''' </summary>
    Public uStartHG(,) As String
    Public uRnId(,) As String
    Public uDQ(,) As Single
    Public uRC(,) As Single
    Public uA(,) As Single
    ''' <summary>
    ''' The largest undo buffer: 11 by 201 by 51 = 112,761 Points; at two Doubles (16 bytes) each,
    ''' that is about 1.8 MB.
    ''' </summary>
    Public uDrainArea(,,) As Point
    Public uCompA(,,) As Single
    Public uCompRC(,,) As Single
    Public uCompDesc(,,) As String
    Public uInTm(,) As Single
    Public uInL(,) As Single
    Public uInTh(,) As Single
    Public uDnInl(,) As Integer
    Public uInltype(,) As Integer
    Public uWeirOvertop(,) As Integer
    Public uWeirElev(,) As Single
    Public uWeirLen(,) As Single
    Public uInlSag(,) As Integer
    Public uInLid(,) As String
    Public uDepInl(,) As Single
    Public uGutterNv(,) As Single
    Public uGArea(,) As Single
    Public uGtL(,) As Single
    Public uGtW(,) As Single
    Public uInlCap(,) As Single
    Public uInGs(,) As Single
    Public uInGw(,) As Single
    Public uInSw(,) As Single
    Public uInSx(,) As Single
    Public uInlEdge(,) As Integer
    Public uRlc(,) As Single
    Public uInvD(,) As Single
    Public uInvU(,) As Single
    Public uSLInv(,) As Single
    Public uNvc(,) As Single
    Public uPRise(,) As Single
    Public uDnsLn(,) As Integer
    Public uQOutLineNo(,) As Integer
    Public uOutFallType(,) As Integer
    Public uAng(,) As Double
    Public uPSpan(,) As Single
    Public uGe(,) As Single
    Public uGeD(,) As Single
    Public uBench(,) As String
    Public uLId(,) As String
    Public uLType(,) As Integer
    Public uXcrd(,) As Double
    Public uXcrdD(,) As Double
    Public uYcrd(,) As Double
    Public uYcrdD(,) As Double
    Public uNb(,) As Integer
    Public uIsDiversion(,) As Boolean
    Public uDivMateLine(,) As Integer
    Public uSheetNv(,,) As Single
    Public uSheetFl(,,) As Single
    Public uSheetPrecip(,,) As Single
    Public uSheetSlope(,,) As Single
    Public uShallowFl(,,) As Single
    Public uShallowSlope(,,) As Single
    Public uShallowSurface(,,) As String
    Public uChannelArea(,,) As Single
    Public uChannelWp(,,) As Single
    Public uChannelSlope(,,) As Single
    Public uChannelNv(,,) As Single
    Public uChannelFl(,,) As Single
    Public uTcMethod(,) As String
    Public uMyLabel(,) As PlanLabel
    Public uLbIndex() As Integer
    Public uInId(,) As Point
    Public uLnId(,) As Point
    Public uCrossing() As MyCrossing

    '   Delete Line Variables
    Public rStartHG() As String = New String(Max) {}
    ''' <summary>
    ''' The r-prefixed arrays are allocated at declaration with the same bounds StartUp gives them,
    ''' one value per line index, or per label for rMyLabel.
    ''' </summary>
    Public rRnId() As String = New String(Max) {}   'drain label ID
    Public rDQ() As Single = New Single(Max) {}   'cumulative runoff - known discharges
    Public rRC() As Single = New Single(Max) {}   'runoff coefficients
    Public rA() As Single = New Single(Max) {}   'drainage areas
    Public rDrainArea(,) As Point = New Point(Max, MaxDAPts) {}
    Public rCompA(,) As Single = New Single(Max, MaxComposite) {}
    Public rCompRC(,) As Single = New Single(Max, MaxComposite) {}
    Public rCompDesc(,) As String = New String(Max, MaxComposite) {}
    Public rInTm() As Single = New Single(Max) {}   'time of concentration
    Public rInL() As Single = New Single(Max) {}   'spacing; distance from outlet node
    Public rInTh() As Single = New Single(Max) {}   'theta; angle of main flow direction
    Public rDnInl() As Integer = New Integer(Max) {} 'downstream inlet number
    Public rInltype() As Integer = New Integer(Max) {}   'inlet type for each reach
    Public rWeirOvertop() As Integer = New Integer(Max) {}
    Public rWeirElev() As Single = New Single(Max) {}
    Public rWeirLen() As Single = New Single(Max) {}
    Public rInlSag() As Integer = New Integer(Max) {} 'location of inlet dn relative to sag
    Public rInLid() As String = New String(Max) {}   'inlet label ID
    Public rDepInl() As Single = New Single(Max) {}   'specified inlet depth
    Public rGutterNv() As Single = New Single(Max) {}
    Public rGArea() As Single = New Single(Max) {}   'gutter drainage area if diff from total 
    Public rGtL() As Single = New Single(Max) {}   'length of street to which we are adding inlets
    Public rGtW() As Single = New Single(Max) {}   'gutter flow width
    Public rInlCap() As Single = New Single(Max) {}   'capacity of inlet reach upstream of inlet
    Public rInGs() As Single = New Single(Max) {}   'street longitudinal slope
    Public rInGw() As Single = New Single(Max) {}   'gutter pan width
    Public rInSw() As Single = New Single(Max) {}   'street pan width
    Public rInSx() As Single = New Single(Max) {}   'street cross slope (percent)
    Public rInlEdge() As Integer = New Integer(Max) {}   '1 = ambiguous, 0 = right, 2 = left
    Public rRlc() As Single = New Single(Max) {}   ' ponding radius for exit loss calcs
    Public rInvD() As Single = New Single(Max) {}   'invert elev at downstream end of reach
    Public rInvU() As Single = New Single(Max) {}   'invert elev at upstream end of reach
    Public rSLInv() As Single = New Single(Max) {}   'downstream end invert of shallowest lateral
    Public rNvc() As Single = New Single(Max) {}   'n value for this reach
    Public rPRise() As Single = New Single(Max) {}   'rise of reach
    Public rDnsLn() As Integer = New Integer(Max) {}   'downstream line number
    Public rQOutLineNo() As Integer = New Integer(Max) {}
    Public rOutFallType() As Integer = New Integer(Max) {}
    Public rAng() As Double = New Double(Max) {}  '       'angle
    Public rPSpan() As Single = New Single(Max) {}   'span of pipe or arch full dim
    Public rGe() As Single = New Single(Max) {}   'ground elevation
    Public rGeD() As Single = New Single(Max) {}   'downstream ground elevation
    Public rBench() As String = New String(Max) {}
    Public rLId() As String = New String(Max) {}   'label id
    Public rLType() As Integer = New Integer(Max) {}   'Inlet Type
    Public rXcrd() As Double = New Double(Max) {}   'x-coordinate
    Public rXcrdD() As Double = New Double(Max) {}   'x-coordinate of downstream end point
    Public rYcrd() As Double = New Double(Max) {}  '    'y-coordinate
    Public rYcrdD() As Double = New Double(Max) {}   'y-coordinate of downstream end point
    Public rNb() As Integer = New Integer(Max) {}   'current shape number
    Public rIsDiversion() As Boolean = New Boolean(Max) {}
    Public rDivMateLine() As Integer = New Integer(Max) {}
    Public rTcMethod() As String = New String(Max) {}
    Public rSheetNv(,) As Single = New Single(Max, 3) {}
    Public rSheetFl(,) As Single = New Single(Max, 3) {}
    Public rSheetPrecip(,) As Single = New Single(Max, 3) {}
    Public rSheetSlope(,) As Single = New Single(Max, 3) {}
    Public rShallowFl(,) As Single = New Single(Max, 3) {}
    Public rShallowSlope(,) As Single = New Single(Max, 3) {}
    Public rShallowSurface(,) As String = New String(Max, 3) {}
    Public rChannelArea(,) As Single = New Single(Max, 3) {}
    Public rChannelWp(,) As Single = New Single(Max, 3) {}
    Public rChannelSlope(,) As Single = New Single(Max, 3) {}
    Public rChannelNv(,) As Single = New Single(Max, 3) {}
    Public rChannelFl(,) As Single = New Single(Max, 3) {}
    ''' <summary>
    ''' Sized by MaxLabels (26 entries), not by Max.
    ''' </summary>
    Public rMyLabel() As PlanLabel = New PlanLabel(MaxLabels) {}
    Public rInId() As Point = New Point(Max) {}  'coordinate of each line end
    Public rLnId() As Point = New Point(Max) {}  'x-coordinate of line ID label


    ''' <summary>
    ''' StartUp works in a fixed order: version text, per-curve arrays, per-line working arrays,
    ''' Centroid load, IDF load, save-flag reset, and then the undo and r-prefixed buffers. Each
    ''' ReDim without Preserve replaces the existing array with a default-filled one, so calling
    ''' StartUp again discards all model data held in these arrays.
    ''' </summary>
    Public Sub StartUp()

        ' CurrentDeployment throws when the application is not network deployed, so it is read
        ' only inside this check; otherwise the assembly version from My.Application.Info is used,
        ' and both branches put "v " in front.
        If ApplicationDeployment.IsNetworkDeployed Then
            Dim ad As ApplicationDeployment = ApplicationDeployment.CurrentDeployment
            AppVersion = "v " & ad.CurrentVersion.ToString
        Else
            AppVersion = "v " & My.Application.Info.Version.ToString
        End If

        ' Gives indices 0 to CurveCount; the assignments below fill 1 to 8 in no particular order
        ' and leave index 0 as Nothing.
        ReDim IDFColors(CurveCount) 'These are standard IDF lines, arbitrary lines with specified site data are 
        IDFColors(2) = New SolidColorBrush(Color.FromRgb(240, 180, 40))
        IDFColors(4) = New SolidColorBrush(Color.FromRgb(255, 100, 40))
        IDFColors(5) = New SolidColorBrush(Color.FromRgb(180, 40, 70))
        IDFColors(6) = New SolidColorBrush(Color.FromRgb(90, 90, 150))
        IDFColors(7) = New SolidColorBrush(Color.FromRgb(0, 140, 195))
        IDFColors(8) = New SolidColorBrush(Color.FromRgb(0, 168, 70))
        IDFColors(1) = New SolidColorBrush(Colors.Gray)
        IDFColors(3) = New SolidColorBrush(Colors.Black)

        ' Report orientation starts as not portrait.
        Report.Portrait = False
        ' Indices 1 to CurveCount start at 1.0 and index 0 stays 0; when the loop ends, CursorX
        ' holds CurveCount + 1 (9).
        ReDim Coefficients(CurveCount)
        For CursorX = 1 To CurveCount
            Coefficients(CursorX) = 1.0
        Next

        ' These per-curve arrays start zero-filled, and they stay zero unless the IDF load below
        ' fills them.
        ReDim CoeffB(CurveCount)
        ReDim CoeffD(CurveCount)
        ReDim CoeffE(CurveCount)
        ReDim CoeffF(CurveCount)
        ReDim Min5(CurveCount)
        ReDim Min15(CurveCount)
        ReDim Min30(CurveCount)
        ReDim Min60(CurveCount)
        ' Reset before the IDF load below, so any of these values the load does not set stay at
        ' zero or empty.
        Hr1 = 0
        Hr2 = 0
        Hr3 = 0
        Hr4 = 0
        HrElev = 0
        HrState = ""
        ' Set before the load below runs, so a load that assigns IdfType takes precedence over
        ' this value.
        IdfType = "FHA" 'I changed this 6/24/96
        ' Labels get MaxLabels + 1 (26) slots, and both selection arrays get MaxSelections + 1
        ' (201).
        ReDim MyLabel(MaxLabels)
        ReDim InId(Max)
        ReDim LnId(Max)
        ReDim SelSet(MaxSelections)
        ReDim LineSelections(MaxSelections)

        ' Every working per-line array gets the same bound Max, so the shared line index stays
        ' valid in each of them.
        ReDim ReachEndXs(Max)
        ReDim Ycrd(Max)
        ReDim ReachStartXs(Max)
        ReDim YcrdD(Max)
        ReDim Bearing(Max)
        ReDim Ang(Max)
        ReDim ReachLengths(Max)
        ReDim DnsLn(Max)
        ReDim BaseNodeCount(Max)
        ReDim LId(Max)
        ReDim InvD(Max)
        ReDim InvU(Max)
        ReDim SLInv(Max)
        ReDim PRise(Max)
        ReDim LType(Max)
        ReDim PSpan(Max)
        ReDim ManningN(Max)
        ReDim EndElevations(Max)
        ReDim GroundElevationDown(Max)
        ReDim Benching(Max)
        ReDim QOutLineNo(Max)
        ReDim OutFallType(Max)
        ' Each of the four profile arrays becomes 201 by 101.
        ReDim ProfileStations(Max, MaxGndPts)
        ReDim ProfileElevations(Max, MaxGndPts)
        ReDim ProfileStationsEx(Max, MaxGndPts)
        ReDim ProfileElevationsEx(Max, MaxGndPts)

        ReDim RnId(Max)
        ReDim TcMethod(Max)
        ReDim DQ(Max)
        ReDim Area(Max)
        ReDim RC(Max)
        ReDim InTm(Max)
        ' The second bounds match the r-prefixed and undo copies (MaxDAPts and MaxComposite),
        ' which keeps copying between them in range.
        ReDim DrainArea(Max, MaxDAPts)
        ReDim CompA(Max, MaxComposite)
        ReDim CompRC(Max, MaxComposite)
        ReDim CompDesc(Max, MaxComposite)

        ' The literal 3 here must match the 3 used for the u- and r-prefixed segment arrays
        ' further down.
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
        ReDim IsDiversion(Max)
        ReDim DivMateLine(Max)
        ReDim Inltype(Max)
        ReDim DnInl(Max)
        ReDim InL(Max)
        ReDim InGs(Max)
        ReDim InSw(Max)
        ReDim InSx(Max)
        ReDim InTh(Max)
        ReDim InGw(Max)
        ReDim GArea(Max)
        ReDim GtL(Max)
        ReDim GtW(Max)
        ReDim InlCap(Max)
        ReDim InlSag(Max)
        ReDim InLid(Max)
        ReDim DepInl(Max)
        ReDim GutterNv(Max)
        ReDim InlEdge(Max)
        ReDim LsubT(Max)
        ReDim ScourApronD50(Max)
        ReDim ScourApronL(Max)
        ReDim ScourApronD(Max)
        ReDim ScourApronW(Max)
        ReDim ScourApronVel(Max)
        ReDim ScourApronClass(Max)
        ReDim ScourApronWUp(Max)
        ReDim ScourApronWd(Max)
        ReDim QCh(Max)
        ReDim StartHG(Max)
        ReDim HgUp(Max)
        ReDim HgDn(Max)
        ReDim HgJ(Max)
        ReDim HgJa(Max)
        ReDim EgD(Max)
        ReDim EgU(Max)
        ReDim EgJ(Max)
        ReDim EgJa(Max)
        ReDim HvDn(Max)
        ReDim HvUp(Max)
        ReDim SeUp(Max)
        ReDim SeDn(Max)
        ReDim InlControl(Max)
        ReDim HgJ2(Max)
        ReDim HgJ1(Max)
        ReDim HvJ2(Max)
        ReDim HvJ1(Max)
        ReDim JmpLoc(Max)
        ReDim JmpLen(Max)
        ReDim Jump(Max)
        ' Centroid is sized 100 (101 entries), independent of Max, and must be allocated before
        ' LoadCentroid; allocating it after the call would erase whatever was loaded.
        ReDim Centroid(100)
        LoadCentroid()

        ReDim DepD(Max)
        ReDim DepU(Max)
        ReDim DischargeCoeff(Max)
        ReDim NDepth(Max)
        ReDim NDepthVel(Max)
        ReDim ArDn(Max)
        ReDim ArUp(Max)
        ReDim VDn(Max)
        ReDim VUp(Max)
        ReDim SumA(Max)
        ReDim SumCA(Max)
        ReDim TcTable(Max)
        ReDim PipTm(Max)
        ReDim LoopIndex(Max)
        ReDim Inleti(Max)
        ReDim QIn(Max)
        ReDim QCap(Max)
        ReDim Qby(Max)
        ReDim QCo(Max)
        ReDim Qc(Max)
        ReDim InletSpread(Max)
        ReDim InletDepth(Max)
        ReDim GutterSpread(Max)
        ReDim GutterDepth(Max)

        ' The index is reset along with the three-slot point arrays, so point collection restarts
        ' at slot 0.
        ControlPtIndex = 0
        ReDim MousePtX(2)
        ReDim MousePtY(2)
        ReDim ControlPtX(2)
        ReDim ControlPtY(2)
        ReDim AASHTOLoss(Max)

        ReDim WeirOvertop(Max)
        ReDim WeirElev(Max)
        ReDim WeirLen(Max)

        ' With an empty setting, defaults are loaded and the path fields are left unset. Otherwise
        ' the path and file name are recorded first, even when the file no longer exists, so
        ' IdfFilename can name a missing file while the default data is in use.
        If My.Settings.IDFFilePathSetting <> "" Then
            IDFFilePath = My.Settings.IDFFilePathSetting
            ' GetFileName keeps only the part after the last directory separator.
            IdfFilename = Path.GetFileName(IDFFilePath)
            If My.Computer.FileSystem.FileExists(IDFFilePath) Then
                OpenIDFFile(IDFFilePath)
                ' Assigned after the load on every branch, so RtnP is 2 whatever the load left in
                ' it.
                RtnP = 2
            Else
                LoadDefaultIDFData()
                RtnP = 2
            End If
        Else
            LoadDefaultIDFData()
            RtnP = 2
        End If

        ' Cleared after the IDF load, so loading at startup leaves neither flag set, whatever the
        ' load assigned to them.
        INeedSaved.IDFFile = False
        INeedSaved.ProjectFile = False

        '   Undo/Redo
        rLop = 0
        ' With both counters at zero, no undo or redo steps are stored.
        rLbIndex = 0
        urIndex = 0
        urStored = 0
        ' The tooltip arrays and uLop each get urMax + 1 = 11 entries, one per undo slot.
        ReDim undoToolTip(urMax)
        ReDim redoToolTip(urMax)
        ReDim uLop(urMax)
        ' Each snapshot array uses the undo slot as its first index and the line index as its
        ' second, so together they can hold 11 full copies of the per-line model.
        ReDim uStartHG(urMax, Max)
        ReDim uRnId(urMax, Max)
        ReDim uDQ(urMax, Max)
        ReDim uRC(urMax, Max)
        ReDim uA(urMax, Max)
        ReDim uDrainArea(urMax, Max, MaxDAPts)
        ReDim uCompA(urMax, Max, MaxComposite)
        ReDim uCompRC(urMax, Max, MaxComposite)
        ReDim uCompDesc(urMax, Max, MaxComposite)
        ReDim uInTm(urMax, Max)
        ReDim uInL(urMax, Max)
        ReDim uInTh(urMax, Max)
        ReDim uDnInl(urMax, Max)
        ReDim uInltype(urMax, Max)
        ReDim uWeirOvertop(urMax, Max)
        ReDim uWeirElev(urMax, Max)
        ReDim uWeirLen(urMax, Max)
        ReDim uInlSag(urMax, Max)
        ReDim uInLid(urMax, Max)
        ReDim uDepInl(urMax, Max)
        ReDim uGutterNv(urMax, Max)
        ReDim uGArea(urMax, Max)
        ReDim uGtL(urMax, Max)
        ReDim uGtW(urMax, Max)
        ReDim uInlCap(urMax, Max)
        ReDim uInGs(urMax, Max)
        ReDim uInGw(urMax, Max)
        ReDim uInSw(urMax, Max)
        ReDim uInSx(urMax, Max)
        ReDim uInlEdge(urMax, Max)
        ReDim uRlc(urMax, Max)
        ReDim uInvD(urMax, Max)
        ReDim uInvU(urMax, Max)
        ReDim uSLInv(urMax, Max)
        ReDim uNvc(urMax, Max)
        ReDim uPRise(urMax, Max)
        ReDim uDnsLn(urMax, Max)
        ReDim uQOutLineNo(urMax, Max)
        ReDim uOutFallType(urMax, Max)
        ReDim uAng(urMax, Max)
        ReDim uPSpan(urMax, Max)
        ReDim uGe(urMax, Max)
        ReDim uGeD(urMax, Max)
        ReDim uBench(urMax, Max)
        ReDim uLId(urMax, Max)
        ReDim uLType(urMax, Max)
        ReDim uXcrd(urMax, Max)
        ReDim uXcrdD(urMax, Max)
        ReDim uYcrd(urMax, Max)
        ReDim uYcrdD(urMax, Max)
        ReDim uNb(urMax, Max)
        ReDim uIsDiversion(urMax, Max)
        ReDim uDivMateLine(urMax, Max)
        ReDim uTcMethod(urMax, Max)
        ' Segment snapshots add a third index, 0 to 3, matching the working segment arrays.
        ReDim uSheetNv(urMax, Max, 3)
        ReDim uSheetFl(urMax, Max, 3)
        ReDim uSheetPrecip(urMax, Max, 3)
        ReDim uSheetSlope(urMax, Max, 3)
        ReDim uShallowFl(urMax, Max, 3)
        ReDim uShallowSlope(urMax, Max, 3)
        ReDim uShallowSurface(urMax, Max, 3)
        ReDim uChannelArea(urMax, Max, 3)
        ReDim uChannelWp(urMax, Max, 3)
        ReDim uChannelSlope(urMax, Max, 3)
        ReDim uChannelNv(urMax, Max, 3)
        ReDim uChannelFl(urMax, Max, 3)
        ' Label snapshots use MaxLabels as their second bound, and uLbIndex and uCrossing keep one
        ' entry per slot.
        ReDim uMyLabel(urMax, MaxLabels)
        ReDim uLbIndex(urMax)
        ReDim uInId(urMax, Max)
        ReDim uLnId(urMax, Max)
        ReDim uCrossing(urMax)

        'these re-declarations are just to get rid of warnings about the
        'unused variables
        ReDim rStartHG(Max)
        ' Reallocating with the same bounds as the declarations gives fresh default-filled arrays,
        ' so values held from before this call are dropped.
        ReDim rRnId(Max)
        ReDim rDQ(Max)
        ReDim rRC(Max)
        ReDim rA(Max)
        ReDim rDrainArea(Max, MaxDAPts)
        ReDim rCompA(Max, MaxComposite)
        ReDim rCompRC(Max, MaxComposite)
        ReDim rCompDesc(Max, MaxComposite)
        ReDim rInTm(Max)
        ReDim rInL(Max)
        ReDim rInTh(Max)
        ReDim rDnInl(Max)
        ReDim rInltype(Max)
        ReDim rWeirOvertop(Max)
        ReDim rWeirElev(Max)
        ReDim rWeirLen(Max)
        ReDim rInlSag(Max)
        ReDim rInLid(Max)
        ReDim rDepInl(Max)
        ReDim rGutterNv(Max)
        ReDim rGArea(Max)
        ReDim rGtL(Max)
        ReDim rGtW(Max)
        ReDim rInlCap(Max)
        ReDim rInGs(Max)
        ReDim rInGw(Max)
        ReDim rInSw(Max)
        ReDim rInSx(Max)
        ReDim rInlEdge(Max)
        ReDim rRlc(Max)
        ReDim rInvD(Max)
        ReDim rInvU(Max)
        ReDim rSLInv(Max)
        ReDim rNvc(Max)
        ReDim rPRise(Max)
        ReDim rDnsLn(Max)
        ReDim rQOutLineNo(Max)
        ReDim rOutFallType(Max)
        ReDim rAng(Max)
        ReDim rPSpan(Max)
        ReDim rGe(Max)
        ReDim rGeD(Max)
        ReDim rBench(Max)
        ReDim rLId(Max)
        ReDim rLType(Max)
        ReDim rXcrd(Max)
        ReDim rXcrdD(Max)
        ReDim rYcrd(Max)
        ReDim rYcrdD(Max)
        ReDim rNb(Max)
        ReDim rIsDiversion(Max)
        ReDim rDivMateLine(Max)
        ReDim rTcMethod(Max)
        ReDim rSheetNv(Max, 3)
        ReDim rSheetFl(Max, 3)
        ReDim rSheetPrecip(Max, 3)
        ReDim rSheetSlope(Max, 3)
        ReDim rShallowFl(Max, 3)
        ReDim rShallowSlope(Max, 3)
        ReDim rShallowSurface(Max, 3)
        ReDim rChannelArea(Max, 3)
        ReDim rChannelWp(Max, 3)
        ReDim rChannelSlope(Max, 3)
        ReDim rChannelNv(Max, 3)
        ReDim rChannelFl(Max, 3)
        ' Uses MaxLabels, matching MyLabel, while the other r-prefixed arrays follow Max.
        ReDim rMyLabel(MaxLabels)
        ReDim rInId(Max)
        ReDim rLnId(Max)

        'Inlet Interval Variables
        ProfReversed = False

    End Sub


End Module
