' Holds the hydrology program's shared state as module fields and arrays, sets that state up at
' launch, and computes runoff, routed and diverted hydrographs. StartUp has to run first. It reads
' saved settings, sets unit factors through InitializeUnits, sizes the shared arrays from the
' limits declared here, and loads IDF coefficients, rainfall depths and custom storms from saved
' files or built-in samples. Most compute routines read their inputs for the hydrograph numbered
' HNo and write ordinates into Hyd, then Vol, Qpk, Tpk and CenterOfMass, for each frequency
' flagged in ActiveP; ComputeDivert takes that number as an argument instead. Reach and divert
' routines read the upstream hydrograph named by InflowA, so that hydrograph must be computed
' before them, and each Pre routine fills coefficients that its matching Compute routine then
' uses. Smaller helpers turn return-period indexes into labels, pick number formats, map values
' onto a canvas and post license requests.
Option Strict Off
Option Explicit On

Imports System.Windows
Imports System.IO
Imports System.Net
Imports System.Windows.Media
Imports System.Deployment.Application

''' <summary>
''' Members of this module are shared across the whole program: Friend fields here are read and
''' written by code in other files as well as by the routines below. With Option Strict Off, text
''' returned by LineInput converts implicitly to Boolean, Integer and Single on assignment, and the
''' file readers here depend on that. Functions declared without an As clause return Object.
''' </summary>
Module MainMod

    REM  *--- Enumerations and Declarations go here ---------------------------------------*
    Structure SaveMe
        ''' <summary>
        ''' One flag per data set that has changes not yet written. StartUp clears all four after
        ''' its loads, because loading saved or sample data does not count as an edit.
        ''' </summary>
        Friend IDFFile As Boolean
        Friend PrecipFile As Boolean
        Friend CustomStormFile As Boolean
        Friend ProjectFile As Boolean
    End Structure
    ''' <summary>
    ''' A single text label placed on the plan view. After StartUp, MyLabel holds MaxLabels + 1 of
    ''' these, at indexes 0 to MaxLabels.
    ''' </summary>
    Structure PlanLabel
        Friend X As Single
        Friend Y As Single
        Friend Text As String
        Friend FName As System.Windows.Media.FontFamily
        Friend FSize As Double
        Friend FColor As System.Windows.Media.Brush
        Friend Wid As Single
        Friend Ht As Single
    End Structure
    ''' <summary>
    ''' Report choices. StartUp creates Frequencies with Idf + 1 entries, so its indexes 1 to Idf
    ''' line up with the frequency indexes used by the other arrays here. HydRepStartHyd and
    ''' HydRepEndHyd are hydrograph numbers.
    ''' </summary>
    Structure ReportName
        Friend IDF As Boolean
        Friend CustomStorm As Boolean
        Friend Precipitation As Boolean
        Friend BasinModel As Boolean
        Friend RtnPdRecap As Boolean
        Friend HydSummary As Boolean
        Friend HydReports As Boolean
        Friend HydRepStartHyd As Integer
        Friend HydRepEndHyd As Integer
        Friend Graphic As Boolean
        Friend Numeric As Boolean
        Friend QGThan As Single
        Friend PrintInt As Integer
        Friend TcWorkSheets As Boolean
        Friend PondReport As Boolean
        Friend PageNos As Boolean
        Friend StartPgNo As Integer
        Friend Prefix As String
        Friend TableOfContents As Boolean
        Friend Frequencies() As Boolean
    End Structure

    REM  *--- General variables, Constants, and Declares --------------------------------------*
    Private EstStor As Single
    ''' <summary>
    ''' Vertex heights, as fractions of the peak, for the rational shapes. The routines that build
    ''' those shapes start their vertex counter Y at 1. UE(1) = 1 therefore puts the peak at the
    ''' first vertex, and UE(2) = 0 ends the recession at the second. Those routines never read
    ''' UE(0).
    ''' </summary>
    Private UE() As Single = New Single(2) {0.0!, 1.0!, 0.0!}
    Friend AppVersion As String
    ''' <summary>
    ''' The number of years shown for frequency indexes 6, 7 and 8. GetReturnPeriod and
    ''' GetReturnPeriodIndex both read these fields, so an IDF file that stores other values changes
    ''' the labels and the reverse lookup together. LoadDefaultIDFData and OpenIDFFile both reset
    ''' them to 25, 50 and 100 first.
    ''' </summary>
    Friend IDFIndex6 As Integer = 25
    Friend IDFIndex7 As Integer = 50
    Friend IDFIndex8 As Integer = 100
    Friend IdfIndex, FIndex As Integer
    ''' <summary>
    ''' Each colour array is filled in StartUp; any entry not assigned there stays Nothing.
    ''' </summary>
    Friend IDFColors() As System.Windows.Media.SolidColorBrush
    Friend HydColors() As System.Windows.Media.SolidColorBrush
    Friend HGLColors() As System.Windows.Media.SolidColorBrush
    Friend CulvColors() As System.Windows.Media.SolidColorBrush
    Friend WeirColors() As System.Windows.Media.SolidColorBrush
    Friend ProjTitle, Msg As String
    Friend BGImageFilename, BGImageFilePath As String
    ''' <summary>
    ''' These limits size the arrays only through StartUp's ReDim statements, so changing a limit
    ''' after StartUp leaves the arrays at their old bounds. Each ReDim uses the limit as the upper
    ''' bound, which means index 0 exists as well; most loops here start at 1.
    ''' </summary>
    Friend MaxHyd As Integer = 100            ' Maximum Hydrographs
    Friend HNo As Integer = 1                 ' Reference number for hydrograph being edited
    Friend Idf As Integer = 8                 ' Maximum frequencies
    ''' <summary>
    ''' Each index of Hyd and the other time arrays is one step of Dur minutes, not one minute;
    ''' after building a shape, most routines set Tpk = X × Dur. With Dur = 2, index 2880 stands for
    ''' minute 5760.
    ''' </summary>
    Friend Pts As Integer = 2880              ' Maximum duration in minutes
    Friend MaxSelections As Integer = 6       ' Maximum selections for a command
    Friend NoStorms As Integer = 88           ' Maximum no. of precipitation series
    ''' <summary>
    ''' The storm row of DistName, Precip and Pt that the curve-number and Malcom routines take
    ''' their rainfall from. It is a storm number from 1 to NoStorms, numbered as in
    ''' LoadUpStormNames.
    ''' </summary>
    Friend StormIndex As Integer = 1          ' Initiallize Base and Custom Storm dimarray index
    Friend MaxComposite As Integer = 6        ' Max Composite Types
    Friend MaxPonds As Integer = 25           ' Max Pond Limit
    Friend PondPts As Integer = 800           ' Maximum Pond Points
    Friend Grows As Integer = 20              ' Maximum Pond Elevations
    Friend MaxOutlets As Integer = 5          ' Maximum Pond Outflow Structures per Pond

    Friend Gravity As Single = 32.2 '--- Gravity
    ''' <summary>
    ''' InitializeUnits sets this to 1 in English units and 0.00278 in metric. The rational routines
    ''' multiply coefficient × intensity × area by it. In metric, 1 mm/h falling on 1 ha is 10 m³ an
    ''' hour, and 10 / 3600 gives 0.00278 m³/s.
    ''' </summary>
    Friend Ku As Single             '--- Conversion: cfs to cms
    Friend ManEq As Single = 1.486  '--- Manning's Equation Constant
    ''' <summary>
    ''' Scales the cut-off below which ordinates are dropped: 0.01 × SIQFactor in the reach routines
    ''' and 0.001 × SIQFactor in ComputeMalcomHyd. The threshold therefore shrinks in metric to
    ''' match the smaller flow unit.
    ''' </summary>
    Friend SIQFactor As Single      '--- Conversion of cfs to sq m/s
    Friend SIElevFactor As Single   '--- Conversion of ft to m
    Friend SIIntensity As Single    '--- Conversion of in/hr to mm/hr
    Friend SIAcreFactor As Single   '--- Conversion of acres To hectares
    Friend SIFeetFactor As Single
    ''' <summary>
    ''' Converts the tabulated inch depths and the curve-number retention into the project's unit.
    ''' It is 25.4 in metric, so S and the sample depths are in millimetres there.
    ''' </summary>
    Friend SIPrecipFactor As Single '--- Conversion of in to mm
    ''' <summary>
    ''' 12 in English units and 1000 in metric. ComputeMalcomHyd divides the runoff depth by it to
    ''' get a length before multiplying by area.
    ''' </summary>
    Friend InchesPerFt As Single    '--- no. of inches per foot

    '*--- Strings that display unit abbreviations, etc............................................
    Friend UnitIn As String
    Friend UnitFeet As String
    Friend UnitAcre As String
    Friend UnitArea As String
    Friend UnitQ As String
    Friend UnitVol As String
    Friend UnitVel As String
    Friend AcreFormat As String
    Friend UnitFormat As String
    Friend UnitFormatB As String
    Friend PrecipFormat As String
    Friend UnitSlope As String

    '*--- IDF Curve variables.....................................................................
    Friend IdfFilename As String
    Friend IDFFilePath As String
    Friend PrecipFilename As String
    Friend PrecipFilePath As String
    Friend CustomStormFilename As String
    Friend CustomStormFilePath As String
    Friend HysFilename As String
    Friend HysFilePath As String
    Friend GpwFilename As String
    Friend GPWFilePath As String

    ''' <summary>
    ''' Frequency on/off flags, indexes 1 to Idf. Each compute routine skips a frequency whose flag
    ''' is False and zeroes its ordinates and summary values. LoadDefaultIDFData,
    ''' LoadDefaultPrecipData and OpenPrecipFile all overwrite these flags.
    ''' </summary>
    Friend ActiveP() As Boolean                     '--- Active Frequencies Array
    Friend SCSP() As Single                         '--- Get SCS 24-hr rainfall depth array for 2-100 yrs
    Friend SCS6() As Single                         '--- Get SCS 6-hr rainfall depths array for 2-100 yrs

    Friend Report As New ReportName
    ''' <summary>
    ''' Set to True by the three file readers when a file's unit flag disagrees with GoMetric.
    ''' Nothing in this module sets it back to False.
    ''' </summary>
    Friend NoSolution As Boolean = False
    ''' <summary>
    ''' Set to False by several compute routines when they stop on a data check or on an error.
    ''' </summary>
    Friend BatchRun As Boolean = False
    Friend TFormat As String = "(hrs)"
    Friend UsefulTblIndex As Integer = 0

    ''' <summary>
    ''' The project's unit system. StartUp copies it from settings before calling InitializeUnits
    ''' and before loading any file, because the unit factors, the scaling of the sample data and
    ''' the files' unit check all depend on it.
    ''' </summary>
    Friend GoMetric As Boolean = False
    Friend HuffP(,) As Single

    '*--- Precipitation Distribution variables....................................................
    Friend DistName() As String
    ''' <summary>
    ''' Storm on/off flags, 1 to NoStorms. OpenPrecipFile and LoadDefaultPrecipData clear them all
    ''' before switching some on.
    ''' </summary>
    Friend ActiveStorm() As Boolean
    ''' <summary>
    ''' Total rainfall depth by (storm, frequency). ComputeMalcomHyd reads it for every storm except
    ''' 7 to 12, whose depth it derives from IDF intensities instead.
    ''' </summary>
    Friend Precip(,) As Single
    ''' <summary>
    ''' Storm length in hours. LoadUpStormNames sets it, and OpenCustomStormFile sets it for storms
    ''' 21 to 30.
    ''' </summary>
    Friend StmDur() As Single
    ''' <summary>
    ''' Time interval in minutes for custom storms 21 to 30, read from the custom storm file.
    ''' </summary>
    Friend StmTI() As Integer
    ''' <summary>
    ''' Cumulative rainfall depth by (storm, time step, frequency). The curve-number routines read
    ''' it from step 1 up to the first step that has no positive value. OpenCustomStormFile writes
    ''' custom storms 21 to 30 into frequency slot 0.
    ''' </summary>
    Friend Pt(,,) As Single
    Friend Pr(,,) As Single
    Friend HuffCum(,) As Single
    Friend IndyHuffCum(,,) As Single 'Index is Storm No 30-37, Time Interval, Probability level (10,25,50,75,90, Avg, and Max)

    '*--- Mass Storms array variables...........................................................
    Friend MSE1Data() As Single
    Friend MSE2Data() As Single
    Friend MSE3Data() As Single
    Friend MSE4Data() As Single
    Friend MSE5Data() As Single
    Friend MSE6Data() As Single
    Friend NOAA_AData() As Single
    Friend NOAA_BData() As Single
    Friend NOAA_CData() As Single
    Friend NOAA_DData() As Single
    Friend NRCC_AData() As Single
    Friend NRCC_BData() As Single
    Friend NRCC_CData() As Single
    Friend NRCC_DData() As Single
    Friend CA1Data() As Single
    Friend CA2Data() As Single
    Friend CA3Data() As Single
    Friend CA4Data() As Single
    Friend CA5Data() As Single
    Friend CA6Data() As Single
    Friend FLDOT1Data() As Single
    Friend FLDOT2Data() As Single
    Friend FLDOT4Data() As Single
    Friend FLDOT8Data() As Single
    Friend FLDOT24Data() As Single
    Friend FLDOT72Data() As Single
    Friend SFWMD72Data() As Single
    Friend AustinZ1Data() As Single
    Friend AustinZ2Data() As Single

    '*--- IDF Curve variables...............................................................
    Friend IDFChartTitle As String     '--- Name of IDF Chart
    Friend IDFDevMethod As Integer     '--- Equation used to compute IDF (1=Fitted, 2=Imported, 3=AMS)
    ''' <summary>
    ''' Intensity uses "FHA" to select the power form B / (t + D)^E. Any other value falls through
    ''' to the polynomial in the natural log of t, which is the only branch that reads CoeffF.
    ''' </summary>
    Friend IdfType As String           '--- Type of IDF Equation: FHA=3 variable, FAA=7 variable
    ''' <summary>
    ''' The shortest duration, in minutes, passed to the IDF equation. Intensity raises any shorter
    ''' time to this value, so with MinTc = 5 a 3-minute Tc gives the 5-minute intensity.
    ''' </summary>
    Friend MinTc As Integer            '--- minimum time interval for IDF Curves
    ''' <summary>
    ''' Multiplies the runoff coefficient CN in the rational, modified rational and Malcom routines;
    ''' the rational, modified rational and Malcom compute routines cap the product at 1. StartUp
    ''' and the sample data set every entry to 1.
    ''' </summary>
    Friend Cf() As Single               '--- Climate Change factor
    Friend CoeffB() As Single
    Friend CoeffD() As Single
    Friend CoeffE() As Single
    Friend CoeffF() As Single
    Friend Min5() As Single
    Friend Min15() As Single
    Friend Min30() As Single
    Friend Min60() As Single
    Friend Hr1 As Single
    Friend Hr2 As Single
    Friend Hr3 As Single
    Friend Hr4 As Single
    Friend HrElev As Single
    Friend HrState As String
    Friend EstStorInflow() As Integer     '--- Hydrograph Number for Storage Estimator
    Friend EstStorTarget() As Integer     '--- Pond Number for Storage Estimator
    Friend CurrentTopOfPond() As Single
    Friend QInflow(,) As Single
    Friend QTarget(,) As Single
    Friend StageTarget(,) As Single
    Friend ReqStor(,) As Single

    '*--- Hydrograph-related variables........................................................
    Friend Hyd(,,) As Single        '--- Hydrograph ordinates array (time vs hydrograph vs frequency)
    Friend HydType() As String      '--- Type of Hydrograph: Synthetic SCS, Rational, Unit Hydrograph, Reach, Combo, or Pond
    ''' <summary>
    ''' ComboSel(combo, member): AddHydrographs adds member Y into combo HNo only when this entry is
    ''' True and Y is less than HNo.
    ''' </summary>
    Friend ComboSel(,) As Boolean   '--- Selected Hydrographs used to form the composite
    ''' <summary>
    ''' The hydrograph number that a reach or divert element takes its flow from. PreReach,
    ''' PreReachMC, ComputeReach, ComputeReachMC and ComputeDivert read Hyd, Qpk, Tpk and Vol of
    ''' InflowA(HNo).
    ''' </summary>
    Friend InflowA() As Integer     '--- Upper hydrograph index: primary inflow
    Friend InflowB() As Integer     '--- Lower hydrograph index:
    Friend HydName() As String      '--- Hydrograph name
    Friend HydNamePrefix() As Integer  '--- 1=pre; 2=post
    Friend AR() As Single            '--- Area (acre, sq miles)
    ''' <summary>
    ''' The rational, modified rational and Malcom routines use this same entry as the runoff
    ''' coefficient: it is multiplied by Cf, capped at 1, then multiplied by intensity, area and Ku.
    ''' The curve-number routines turn it into retention S = 1000 / CN − 10; for example, CN 80
    ''' gives S = 2.5 in.
    ''' </summary>
    Friend CN() As Single            '--- Runoff Curve Number or the weighted average of sheet flow, shallow flow, and
    '---         channel flow when a Composite hydrograph is used
    Friend MalcomCN() As Single      '--- Runoff Curve Number * precip (if > AMCIII)
    ''' <summary>
    ''' Used as a percent. Kirpich and PreReachMC multiply it by 0.01, while the Lag formula takes
    ''' the square root of the value as given.
    ''' </summary>
    Friend BS() As Single            '--- Main Basin Slope
    Friend Hyl() As Single           '--- Hydraulic Length
    Friend TPU As Single
    Friend TBU As Single
    Friend QPU As Single
    Friend Lag() As Single
    ''' <summary>
    ''' In minutes. The Lag and Kirpich branches of the curve-number routines overwrite it, and the
    ''' rational routines pass CInt(Tc) to Intensity.
    ''' </summary>
    Friend Tc() As Single            '--- Time of concentration
    Friend Unit() As Single
    Friend ConvolvedFlow() As Single
    ''' <summary>
    ''' ALF × Tc is the rise time and RLF × Tc the recession time of ComputeRatHyd's triangle, both
    ''' in minutes. For example, Tc 20, ALF 1 and RLF 1.5 give a peak at minute 20 and an end at
    ''' minute 50.
    ''' </summary>
    Friend ALF() As Single           '--- Rising limb fraction
    Friend RLF() As Single           '--- Recession limb fraction
    ''' <summary>
    ''' PreModRat searches for a storm duration only when this value is above 0, and ends the search
    ''' once the peak falls below it. QuickStorEstimate uses it as the outflow level. The error
    ''' paths of both modified rational routines reset it to 0.
    ''' </summary>
    Friend MRQT(,) As Single         '--- Modified rational qp Target flow (by hydraulic reach defn)
    ''' <summary>
    ''' Storm duration as a multiple of Tc: StormDur = Tc × MRSDF. PreModRat leaves it at the factor
    ''' that gave the largest storage, or at 1 or more when no search runs.
    ''' </summary>
    Friend MRSDF(,) As Single        '--- Modified rational storm duration factor
    Friend MRStor(,) As Single
    ''' <summary>
    ''' The intensity behind the last computed peak for each hydrograph and frequency; it is zeroed
    ''' for inactive frequencies.
    ''' </summary>
    Friend Intens(,) As Single       '--- Rainfall intensity array @ each frequency
    ''' <summary>
    ''' One entry per PreModRat trial, indexed (field 1 to 8, hydrograph, frequency, trial). Fields
    ''' 1 to 8 hold the trapezoid's four time/flow vertices: (0, 0), (Tc, Qp), (StormDur, Qp) and
    ''' (Tc + StormDur, 0).
    ''' </summary>
    Friend ModRatHyd(,,,) As Single
    Friend ModRatStmDur(,,) As Single
    Friend ModRatIntens(,,) As Single
    Friend ModRatQp(,,) As Single
    Friend ModRatVol(,,) As Single
    Friend ModRatReqStor(,,) As Single
    ''' <summary>
    ''' For each hydrograph and frequency, the index of the PreModRat trial with the most storage,
    ''' plus five, capped at MaxMod.
    ''' </summary>
    Friend ModRatPts(,) As Integer
    ''' <summary>
    ''' StartUp sets this to 1000 before sizing the ModRat arrays, so those arrays hold trials 0 to
    ''' 1000.
    ''' </summary>
    Friend MaxMod As Integer = 1     '--- Dimension size of modified rational method points array

    ''' <summary>
    ''' The curve-number routines act only on exactly "Lag", "Kirpich", "User" or "TR55". Any other
    ''' text leaves Lag and TPU unchanged, so TPU keeps the value from the previous call.
    ''' </summary>
    Friend TcMethod() As String      '--- Method used to compute Tc or Lag: Lag, Kirpich, Upland, TR-55, Manual
    Friend Qpk(,) As Single          '--- Peak Discharge (cfs)
    ''' <summary>
    ''' Peak time in minutes: the step index of the first highest ordinate times Dur. Ties keep the
    ''' earlier step because the scans test with &gt;.
    ''' </summary>
    Friend Tpk(,) As Integer         '--- Peak Time array
    ''' <summary>
    ''' Volume is the sum of ordinates × Dur × 60, that is, flow rate times seconds per step. For
    ''' example, 10 cfs held for 30 steps of 2 minutes gives 36,000 cuft. The rational routines use
    ''' their shape's area instead.
    ''' </summary>
    Friend Vol(,) As Single          '--- Volume of runoff (cuft)
    ''' <summary>
    ''' Indexed (hydrograph, frequency, 0 or 1); CalcCenterOfMass writes both entries. Entry 0 is a
    ''' flow-weighted time in minutes and entry 1 a time-weighted flow.
    ''' </summary>
    Friend CenterOfMass(,,) As Single '--- Center of Mass (first index=HydNo, second index=Freq, third index=X,Y)
    Friend SheetNv(,) As Single      '--- Entirely sheet flow at a single composite point
    Friend SheetFl(,) As Single      '--- Sheet Flow length
    Friend SheetPrecip(,) As Single  '--- Sheet Flow precip depth
    Friend SheetSlope(,) As Single
    Friend ShallowFl(,) As Single
    Friend ShallowSlope(,) As Single
    Friend ShallowSurface(,) As String
    Friend SheetDescr(,) As String
    Friend ChannelArea(,) As Single
    Friend ChannelWp(,) As Single
    Friend ChannelSlope(,) As Single
    Friend ChannelNv(,) As Single
    Friend ChannelFl(,) As Single
    Friend MyOrigin As String
    ''' <summary>
    ''' Subareas of a hydrograph, indexes 1 to MaxComposite. ComputeSCSHydWV builds a separate unit
    ''' hydrograph for each pair whose area and CN are both above 0, then sums the results.
    ''' </summary>
    Friend CompA(,) As Single        '--- Composite Hydrograph character array
    Friend CompCN(,) As Single
    Friend CompDesc(,) As String      '--- Composite Description array
    Friend TotalA As Single
    Friend Comp As Single
    ''' <summary>
    ''' Selects the per-subarea path in ComputeSCSHyd. When fewer than two subareas are filled, that
    ''' routine turns this flag off and clears the subarea arrays for the hydrograph.
    ''' </summary>
    Friend UseWeightedVol() As Boolean
    Friend FPFixedTW(,) As Single

    '------Channel Reach variables..............................................................
    Friend ReachMethod() As String    '----Storage-indication, Storage-Hydrograph, Muskingum-Cunge
    ''' <summary>
    ''' ReachX and ReachM define flow as Q = ReachX × Area^ReachM. PreReach and PreReachMC invert
    ''' this as Area = (Q / ReachX)^(1 / ReachM).
    ''' </summary>
    Friend ReachX() As Single
    Friend ReachM() As Single
    ''' <summary>
    ''' The single routing coefficient per hydrograph and frequency, made by PreReach for
    ''' ComputeReach. A value of 0 marks an inactive frequency or an empty inflow.
    ''' </summary>
    Friend Rcf(,) As Single
    Friend ReachNv() As Single
    ''' <summary>
    ''' Routing coefficients made by PreReachMC for ComputeReachMC; for an active frequency the
    ''' three sum to 1.
    ''' </summary>
    Friend ReachC1(,) As Single
    Friend ReachC2(,) As Single
    Friend ReachC3(,) As Single
    ''' <summary>
    ''' PreReachMC uses this as the side factor of the section. A triangular section has area Cv ×
    ''' T² and top width 2 × Cv × T; a trapezoid has area Cv × T² + Hyl × T.
    ''' </summary>
    Friend Cv() As Single             '--- Channel Curvature
    Friend ReachType() As String      '--- Rectangular, Trapezoidal, or Circular
    ''' <summary>
    ''' Both Pre reach routines divide this by ReachM × velocity to get the travel term G. It also
    ''' scales the reference flow through Cl^ReachM.
    ''' </summary>
    Friend Cl() As Single
    Friend AveVelocity(,) As Single

    '------Divert Hydrograph Methods............................................................
    Friend DivertMethod() As Integer      '--- Divert Flow method
    ''' <summary>
    ''' DivertMethod selects ComputeDivert's case: 1 constant flow, 2 fixed ratio, 3 volume limit, 4
    ''' pond structure rating. Every case writes the pair HNo and HNo + 1, so the slot after a
    ''' divert hydrograph belongs to that divert.
    ''' </summary>
    Friend DivertQ() As Single            '--- Diversion of constant flow
    Friend DivertRatio() As Single
    ''' <summary>
    ''' For case 4, selects which pond outlet's rating becomes the HNo flow: 1 to 4 are culverts, 5
    ''' to 7 are weir outlets 2 to 4, 8 is KnownQ, 9 is exfiltration and 10 is culvert slot
    ''' MaxOutlets.
    ''' </summary>
    Friend DivertStruct() As Integer      '--- To determine what kind of struct used to compute outflow
    Friend DivertVol() As Single          '--- Total amount of volume used to divert, once total is met

    '------Pond variables...............................................................................
    Friend PondConnect() As Boolean
    Friend StartElev() As Integer
    Friend HExfil(,) As Single
    Friend Qtemp(,) As Single
    Friend RoutOpt() As Integer
    Friend EvT(,,) As Single
    Friend RNBak As Integer
    ''' <summary>
    ''' When PondConnect is set for the inflow hydrograph, ComputeDivert's case 4 uses this entry as
    ''' the pond number instead of Rn.
    ''' </summary>
    Friend LowerRn() As Integer
    Friend InH(,,) As Single
    Friend IEvT(,,) As Single
    Friend InMEL(,) As Single
    Friend InMSTOR(,) As Single
    Friend InQPK(,) As Single

    ''' <summary>
    ''' Set by InitializeUnits: 100 in English units and 30 in metric.
    ''' </summary>
    Friend MaxSheetDist As Single

    '------Plan tool .........................................................................
    Friend XCoord() As Single
    Friend YCoord() As Single
    Friend HydSelections() As Integer '--- Store Hydrographs Selection for Combos, Inflows, Targets, etc..
    Friend sData As String
    Friend ChartHyds() As Integer
    ''' <summary>
    ''' Shared loop counters used by nearly every routine in this module, including CalcCenterOfMass
    ''' and QuickStorEstimate, which the compute routines call. A routine's X or Y does not survive
    ''' such a call, so the loops here that make those calls use their own local counters.
    ''' </summary>
    Friend X, Y As Integer
    Friend X1, X2, Y1, Y2 As Single

    '*--- Line Segment variables.................................................................
    Friend MaxLabels As Integer = 10
    Friend LbIndex As Integer = 0
    Friend LabelNo As Integer = 0
    Friend SelectedLabelNo As Integer = 0
    Friend DefaultFontSize As Double = 18
    ''' <summary>
    ''' Takes the value of DefaultFontSize once, when the module's fields initialise; later changes
    ''' to DefaultFontSize do not reach it.
    ''' </summary>
    Friend SelectedFontSize As Double = DefaultFontSize
    Friend SelectedFontName As String = "Arial"
    Friend SelectedFontColor As String = "Black"
    Friend BGImageOn As Boolean = False
    Friend MyLabel() As PlanLabel

    '--- Pond Outflow variables.......................................................................
    Friend Rno As Integer                               '--- Number of ponds in the basin
    ''' <summary>
    ''' StartUp sizes this by MaxHyd, and ComputeDivert looks it up by hydrograph number to find a
    ''' pond.
    ''' </summary>
    Friend Rn() As Integer                              '--- Number of outflow hydrograph structures (culverts, weirs, etc.)
    Friend Rv() As String                               '--- Pond name
    Friend Ks() As Single                               '--- Bottom slope of surcharge
    Friend Ksb() As Single                              '--- Bottom slope of surcharge chart
    Friend Incf() As Single                             '--- Increment factor to determine number of points to include
    Friend Stel() As Single                             '--- Starting weir elevation for surcharge chart
    Friend Conic() As Boolean                           '--- Indicates whether bottom is conic or tiered exposed culvert pipes
    Friend Bw() As Single
    Friend Stor() As Single                             '--- Storage array
    Friend Elev(,,) As Single                           '--- Elevation array
    Friend Stg(,,) As Single                            '--- Depth array
    Friend Cnt(,,) As Single                            '--- CONTOUR AREA IN SQ.FT. ARRAY
    Friend Ins(,,) As Single                            '--- SERIES OF DEPTHS AND ASSOCIATED VOLUMES FOR DISPLAYING ON OUTPUT
    Friend Ts(,,) As Single                             '--- Title for depth array on output
    ''' <summary>
    ''' Rating tables indexed (point 0 to PondPts, pond). ComputeDivert treats Stag and Dis as
    ''' matching columns and interpolates between neighbouring points. It overwrites pond slot 0 of
    ''' Dis as scratch space.
    ''' </summary>
    Friend Stag(,) As Single                            '--- Storage array designated with ponds a, b, c, etc...
    Friend Dis(,) As Single                             '--- Discharge array
    Friend Acst(,) As Single                            '--- Surface area array
    Friend Ele(,) As Single                             '--- Elevation array
    Friend Cta(,) As Single                             '--- Contour area array
    Friend Inst(,) As Single                            '--- Inlet hydrograph peak
    Friend DrawDnTm(,) As Single                        '--- Draw time back to normal pool
    Friend Mel(,) As Single                             '--- Modified elevation
    Friend Mstor(,) As Single                           '--- Stores maximum storage
    Friend MaxRiser(,) As Single                        '--- Stores the maximum water surface elevation after basins are added
    Friend StorageType(,) As Boolean                    '--- 1=Pond, stage-storage
    '--- 2=Underground 3=Manhole structure 4=Trench
    Friend UGByManuf() As Boolean                       '--- 1=storage by manufacturer, 2 = user entered storage
    Friend UGInv() As Single                            '--- Inverts
    Friend UGRise() As Single                           '--- The height of the structure (manufacturer-defined)
    Friend UGShape() As String                          '--- This may be a cylinder, box, etc...
    Friend UGSpan() As Single                           '--- Structure span (tube) or width (box) (manufacturer-defined)
    Friend UGLength() As Single                         '--- Structure length
    Friend Nb() As Single                               '--- Number of tubes for structure
    Friend UGSlope() As Single                          '--- Slope of structure
    Friend Header() As Boolean                          '--- Ind to include header
    Friend UGVoids() As Single                          '--- Structure voids factor
    Friend UGRows() As Integer                          '--- Number of structure rows
    Friend UGEncasement() As Boolean                    '--- Ind to set concrete encasement elevation
    Friend UGEncElev() As Single                        '--- Encasement elevation
    Friend UGEncWidth() As Single                       '--- Encasement width
    Friend UGEncHt() As Single                          '--- Encasement height
    Friend UGModel() As Integer                         '--- Select the manufacturer for the manpulation of code
    Friend UGSpacing() As Single
    Friend UGAbove() As Single
    Friend UGBelow() As Single
    Friend UGSides() As Single
    Friend UGEnds() As Single
    Friend UGChStor() As Single
    Friend ChChartTitle As String

    '--- Bottom of Pond parameters
    Friend BtmBtmElev() As Single                       '--- Normal storage type: 1=user revised, 2=bottom of pond
    Friend BtmLength() As Single                        '--- Perimeter shape
    Friend BtmWidth() As Single                         '--- Used along with length for perimeter shape (width when rectangular)
    Friend BtmSS() As Single                            '--- Side slope if trapezoid shape
    Friend BtmDepth() As Single                         '--- Depth imported from Bottom of Pond Calculator
    Friend BtmVoids() As Single                         '--- Voids factor for imported bottom of pond
    Friend BtmRows() As Integer                         '--- Rows used in the contour chart
    Friend CBtmElev() As Single                         '--- Bottom of pond elevaion (used for conic banks)
    Friend CVoids() As Single                           '--- Voids factor for Conic Bottom
    Friend CVolumeBy() As String                        '--- Based on voids factor or user entered volume
    Friend CRows() As Integer                           '--- Number of rows used in chart
    Friend MBtmElev() As Single                         '--- Bottom of pond elevation (used for tiered banks)
    Friend MRows() As Integer                           '--- Number of rows used in chart
    Friend Tail() As Single                             '--- Reservoir tailwater
    Friend Regime(,,) As String                         '--- Descriptor variable for Pond regime
    Friend WeirRegime(,,) As String                     '--- Descriptor variable for Riser regime
    Friend RiserHG(,) As Single                         '--- Headgrade for riser
    ''' <summary>
    ''' StartUp sets this True for ponds 1 to MaxPonds. While it is True, ComputeDivert subtracts
    ''' QExfil from the pond's discharge before finding the stage.
    ''' </summary>
    Friend ExtractExfilOutflow() As Boolean             '--- Prevents exfil to affect outflow
    Friend FlowPathAnimation As Boolean = False         '--- Prevents Flow Path Animation when program is running

    ''' <summary>
    ''' Flow indexed (point, outlet, pond). Case 4 of ComputeDivert reads one outlet's column at the
    ''' interpolated stage.
    ''' </summary>
    Friend QCulv(,,) As Single
    Friend QWeir(,,) As Single
    Friend QExfil(,) As Single
    Friend VelCulv(,,) As Single
    Friend VelWeir(,,) As Single
    Friend CI As Integer
    Friend CulvType(,) As String                        '--- No. of pipes used for circular culv
    Friend CulvShape(,) As Integer                      '--- No. of pipes culv type
    Friend CSR(,) As Single                             '--- circular pipe radius
    Friend CSS(,) As Single                             '--- Wingwall flare of circular pipe culvert
    Friend CSN(,) As Single                             '--- Manning's Equation n
    Friend CSI(,) As Single                             '--- Inlet control flag for HY-8 equations
    Friend CSRPType(,) As Integer             '--- RCP cross section shape
    Friend CSRPDia(,) As Single               '--- RCP Pipe Diameter
    Friend CSRP(,) As Single                            '--- No. of pipes circular culv
    Friend CSC(,) As Single                             '--- Crest Length
    Friend NV(,) As Single                              '--- No. of barrels (box culvert)
    Friend SINV(,) As Single                            '--- Invert above pond location
    Friend RL(,) As Single                              '--- Routing location
    Friend CSM(,) As Boolean                            '--- Culvert manufacturer-defined
    ''' <summary>
    ''' StartUp marks every culvert and weir slot active, starting from pond 0 and outlet 0.
    ''' </summary>
    Friend ActiveCulv(,) As Boolean                     '--- Culvert/Pipe in service
    Friend WI As Integer
    Friend RiserShape() As String                       '--- Weir Shape
    Friend WType(,) As String
    Friend WSL(,) As Single
    Friend WSC(,) As Single
    Friend WSEL(,) As Single
    Friend WSELUp(,) As Single
    Friend WSEX(,) As Single
    Friend WSM(,) As Boolean
    Friend ActiveWeir(,) As Boolean
    Friend WSClog(,) As Single

    Friend ExfilRate() As Single
    Friend ExfilContour() As Boolean

    '--- Storage Indication Method settings
    Friend KnownQ(,) As Single

    'FOR OPEN REACH DIALOG BOX
    Friend FSpDescr(,) As String
    Friend FSpVol(,) As Single

    '--- Chart variables .................................................................
    Friend ChartLegendOn As Boolean = False
    Friend ShowPlanLabels As Boolean = True
    Friend ChartTitleOn As Boolean = True

    '--- Save Files variables......................................................................
    Friend AutoSaveIDF As Boolean = False
    Friend AutoSavePrecip As Boolean = False
    Friend AutoSaveCustomStorm As Boolean = False
    ''' <summary>
    ''' StartUp clears all four flags after its loads.
    ''' </summary>
    Friend INeedSaved As New SaveMe

    '*--- Default variables.......................................................................
    Friend DefaultnValue As Single = 0.013
    ''' <summary>
    ''' These initial values are only defaults; StartUp replaces them from saved settings and falls
    ''' back to fixed values when a setting is out of range.
    ''' </summary>
    Friend DefaultOrificeCoeff As Single = 0.6
    Friend DefaultWeirCoeff As Single = 3.33
    Friend DefaultTimeInterval As Integer = 2
    ''' <summary>
    ''' The time step in minutes. It scales every index-to-time conversion (time = X × Dur) and
    ''' every volume sum (× Dur × 60 seconds). StartUp forces it to 2 when the saved setting is 0 or
    ''' negative.
    ''' </summary>
    Friend Dur As Integer = 2
    ''' <summary>
    ''' The peak factor of the unit hydrograph. In English units, 484 / 645.33 ≈ 0.75 makes the
    ''' recession 1.667 times the rise, so the base is 2.667 × TPU. Metric uses 0.208 / 0.278, which
    ''' gives the same ratio.
    ''' </summary>
    Friend ShapeFactor As Single = 484

    '*--- Critical Excess Precipitation Volume variables..........................................
    Friend CriticalTimeFrom As Single = 0
    ''' <summary>
    ''' The window, in hours, used by GetCritVolume and GetCritHydVolume. Both convert it to step
    ''' indexes as hours × 60 / Dur, rounded with CInt.
    ''' </summary>
    Friend CriticalTimeTo As Single = 0
    Friend DefCriticalTimeFrom As Single = 0
    Friend DefCriticalTimeTo As Single = 0

    REM  *--- Backup variables for Hydrograph Combination dialogs ------------------------------*
    Friend ShowArrow As Boolean = True '--- Display Selections on Plan

    '*--- Start Up Procedure ......................................................................
    Public Sub StartUp()

        ' A network-deployed install reports the deployment version; otherwise the assembly
        ' version is shown.
        If ApplicationDeployment.IsNetworkDeployed Then
            Dim ad As ApplicationDeployment = ApplicationDeployment.CurrentDeployment
            AppVersion = "v " & ad.CurrentVersion.ToString
        Else
            AppVersion = "v " & My.Application.Info.Version.ToString
        End If

        '*--- Define IDF Curve Colors.................................................................
        ReDim IDFColors(Idf)
        IDFColors(2) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(240, 180, 40))
        IDFColors(4) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 100, 40))
        IDFColors(5) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(180, 40, 70))
        IDFColors(6) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(90, 90, 150))
        IDFColors(7) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 140, 195))
        IDFColors(8) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 168, 70))
        IDFColors(1) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Gray)
        IDFColors(3) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black)

        '*--- Define Hydrograph Colors........................................................................
        ReDim HydColors(MaxHyd + 1)
        For X = 0 To MaxHyd - 9 Step 10
            HydColors(X + 1) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 51, 0))
            HydColors(X + 2) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 102, 204))
            HydColors(X + 3) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(62, 154, 222))
            HydColors(X + 4) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 102, 0))
            HydColors(X + 5) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(102, 204, 51))
            HydColors(X + 6) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 153, 51))
            HydColors(X + 7) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(153, 102, 0))
            HydColors(X + 8) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(153, 0, 0))
            HydColors(X + 9) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(51, 51, 102))
            HydColors(X + 10) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(102, 0, 0))
        Next

        ' Nine brushes, indexes 0 to 8, stepping from light blue to violet.
        ReDim HGLColors(Idf)
        HGLColors(0) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(38, 176, 217))
        HGLColors(1) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(37, 141, 218))
        HGLColors(2) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(36, 118, 219))
        HGLColors(3) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(35, 86, 220))
        HGLColors(4) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(34, 53, 221))
        HGLColors(5) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(53, 34, 221))
        HGLColors(6) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(99, 33, 222))
        HGLColors(7) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(137, 32, 223))
        HGLColors(8) = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(171, 32, 223))

        REM *--- Define Culvert Colors...................................................................
        ReDim WeirColors(MaxOutlets), CulvColors(MaxOutlets)
        ' Culvert and weir colours are the same brush objects as entries of IDFColors, not copies,
        ' so changing one brush's colour changes it in both places.
        CulvColors(1) = IDFColors(1)
        CulvColors(2) = IDFColors(3)
        CulvColors(3) = IDFColors(8)
        CulvColors(4) = IDFColors(7)
        CulvColors(5) = IDFColors(4)

        '*--- Define Weir Colors......................................................................
        WeirColors(1) = IDFColors(7)
        WeirColors(2) = IDFColors(6)
        WeirColors(3) = IDFColors(8)
        WeirColors(4) = IDFColors(4)
        WeirColors(5) = IDFColors(5)

        '*--- Set Arrays for IDF Curve................................................................
        ReDim ActiveP(Idf), SCSP(Idf), SCS6(Idf)
        ReDim HuffP(4, Idf)
        ReDim Report.Frequencies(Idf)
        ReDim DistName(NoStorms), ActiveStorm(NoStorms)
        ' Pt and Pr each hold (NoStorms + 1) × (Pts + 1) × (Idf + 1) = 89 × 2881 × 9 = 2,307,681
        ' Singles, about 9 MB each.
        ReDim Precip(NoStorms, Idf), StmDur(NoStorms), StmTI(NoStorms), Pt(NoStorms, Pts, Idf), Pr(NoStorms, Pts, Idf)
        ' Every climate factor starts at 1, which leaves the coefficients unchanged until a file
        ' or the user sets another value.
        ReDim Cf(Idf)
        For X = 1 To Idf
            Cf(X) = 1
        Next
        ReDim CoeffB(Idf), CoeffD(Idf), CoeffE(Idf), CoeffF(Idf)
        ReDim Min5(Idf), Min15(Idf), Min30(Idf), Min60(Idf)
        Hr1 = 0 : Hr2 = 0 : Hr3 = 0 : Hr4 = 0 : HrElev = 0 : HrState = ""

        ' The FHA power form and a 5-minute floor are the defaults until an IDF file is read.
        IdfType = "FHA" : MinTc = 5

        '*--- Set Hydraulic Element units and abbreviations...........................................
        GoMetric = My.Settings.GoMetric
        ' GoMetric has just been read from settings. InitializeUnits has to follow it and come
        ' before the loads below, because the factors it sets scale the sample data and the file
        ' readers compare each file's unit flag against GoMetric.
        InitializeUnits()

        '*--- Define Basic Hydrographs Arrays.........................................................
        ReDim HydType(MaxHyd), XCoord(MaxHyd), YCoord(MaxHyd)
        ReDim ComboSel(MaxHyd, MaxHyd), InflowA(MaxHyd), InflowB(MaxHyd), HydName(MaxHyd), HydNamePrefix(MaxHyd), HydSelections(MaxSelections)
        ' With the default limits, Hyd holds 2881 × 101 × 9 = 2,618,829 Singles.
        ReDim Hyd(Pts, MaxHyd, Idf), PondConnect(MaxHyd)

        ReDim AR(MaxHyd), CN(MaxHyd), MalcomCN(MaxHyd), BS(MaxHyd), Hyl(MaxHyd)
        ReDim ALF(MaxHyd), RLF(MaxHyd), MRQT(MaxHyd, Idf), MRSDF(MaxHyd, Idf)
        ReDim MRStor(MaxHyd, Idf), Intens(MaxHyd, Idf)

        ' ModRatHyd holds 9 × 101 × 9 × 1001 = 8,189,181 Singles, about 33 MB, because each
        ' hydrograph and frequency keeps up to 1001 trials.
        MaxMod = 1000
        ReDim ModRatHyd(8, MaxHyd, Idf, MaxMod)
        ReDim ModRatStmDur(MaxHyd, Idf, MaxMod), ModRatIntens(MaxHyd, Idf, MaxMod)
        ReDim ModRatQp(MaxHyd, Idf, MaxMod), ModRatVol(MaxHyd, Idf, MaxMod)
        ReDim ModRatReqStor(MaxHyd, Idf, MaxMod), ModRatPts(MaxHyd, Idf)

        ReDim TcMethod(MaxHyd), Tc(MaxHyd), Lag(MaxHyd), Qpk(MaxHyd, Idf), Tpk(MaxHyd, Idf), Vol(MaxHyd, Idf)
        ReDim CenterOfMass(MaxHyd, Idf, 1)
        ' Each hydrograph gets indexes 0 to 3 for each sheet, shallow and channel input.
        ReDim SheetDescr(MaxHyd, 3), SheetNv(MaxHyd, 3), SheetFl(MaxHyd, 3), SheetPrecip(MaxHyd, 3), SheetSlope(MaxHyd, 3)
        ReDim ShallowFl(MaxHyd, 3), ShallowSlope(MaxHyd, 3), ShallowSurface(MaxHyd, 3)
        ReDim ChannelArea(MaxHyd, 3), ChannelWp(MaxHyd, 3), ChannelSlope(MaxHyd, 3), ChannelNv(MaxHyd, 3), ChannelFl(MaxHyd, 3)
        ReDim CompA(MaxHyd, MaxComposite), CompCN(MaxHyd, MaxComposite), CompDesc(MaxHyd, MaxComposite)
        ReDim UseWeightedVol(MaxHyd)

        '*--- Define Channel Reach Arrays.............................................................
        ReDim ReachMethod(MaxHyd), ReachX(MaxHyd), ReachM(MaxHyd), Rcf(MaxHyd, Idf), ReachNv(MaxHyd)
        ReDim ReachC1(MaxHyd, Idf), ReachC2(MaxHyd, Idf), ReachC3(MaxHyd, Idf), Cv(MaxHyd), ReachType(MaxHyd), Cl(MaxHyd)
        ReDim AveVelocity(MaxHyd, Idf), StartElev(MaxHyd)

        ReDim HExfil(Pts, Idf), RoutOpt(MaxHyd), EvT(Pts, MaxHyd, Idf), LowerRn(MaxHyd)
        ReDim PondConnect(MaxHyd), InH(Pts, MaxHyd, Idf), IEvT(Pts, MaxHyd, Idf), InMEL(MaxHyd, Idf), InMSTOR(MaxHyd, Idf)
        ReDim InQPK(MaxHyd, Idf)

        '--- Define Diversion Arrays
        ReDim DivertMethod(MaxHyd), DivertQ(MaxHyd), DivertRatio(MaxHyd), DivertStruct(MaxHyd), DivertVol(MaxHyd)
        ReDim FPFixedTW(MaxHyd, Idf)

        ReDim EstStorInflow(MaxPonds), EstStorTarget(MaxPonds), CurrentTopOfPond(MaxPonds)
        ReDim QInflow(Idf, MaxPonds), QTarget(Idf, MaxPonds), StageTarget(Idf, MaxPonds), ReqStor(Idf, MaxPonds)
        ReDim FSpDescr(4, MaxPonds), FSpVol(4, MaxPonds)

        '--- Set Ponds arrays
        ReDim Rn(MaxHyd), Rv(MaxPonds), Ks(MaxPonds), Ksb(MaxPonds), Incf(MaxPonds), Stel(MaxPonds), Bw(MaxPonds), Conic(MaxPonds)
        ReDim Stg(3, Grows, MaxPonds), Elev(3, Grows, MaxPonds), Cnt(3, Grows, MaxPonds), Ins(3, Grows, MaxPonds), Ts(3, Grows, MaxPonds)
        ReDim Stag(PondPts, MaxPonds), Dis(PondPts, MaxPonds), Acst(PondPts, MaxPonds), Ele(PondPts, MaxPonds)
        ReDim Inst(PondPts, MaxPonds), DrawDnTm(PondPts, MaxPonds), Cta(PondPts, MaxPonds)
        ReDim Mel(MaxHyd, Idf), Mstor(MaxHyd, Idf), MaxRiser(MaxHyd, Idf)
        ReDim StorageType(3, MaxPonds), UGByManuf(MaxPonds), UGInv(MaxPonds)
        ReDim UGRise(MaxPonds), UGShape(MaxPonds), UGSpan(MaxPonds), UGLength(MaxPonds), Nb(MaxPonds), UGSlope(MaxPonds)
        ReDim Header(MaxPonds), UGVoids(MaxPonds), UGRows(MaxPonds), UGEncasement(MaxPonds)
        ReDim UGEncElev(MaxPonds), UGEncWidth(MaxPonds), UGEncHt(MaxPonds), UGModel(MaxPonds), UGSpacing(MaxPonds)
        ReDim UGAbove(MaxPonds), UGBelow(MaxPonds), UGSides(MaxPonds), UGEnds(MaxPonds), UGChStor(MaxPonds)

        '--- Bottom Bottom of Pond
        ReDim BtmBtmElev(MaxPonds), BtmLength(MaxPonds), BtmWidth(MaxPonds), BtmSS(MaxPonds), BtmDepth(MaxPonds), BtmVoids(MaxPonds)
        ReDim BtmRows(MaxPonds)

        '--- Conic bottoms
        ReDim CBtmElev(MaxPonds), CVoids(MaxPonds), CVolumeBy(MaxPonds), CRows(MaxPonds)

        '--- Multi-tiered bottoms
        ReDim MBtmElev(MaxPonds), MRows(MaxPonds)

        '-- Pond Tailwater Elevations
        FlowPathAnimation = False : ReDim Tail(MaxPonds)

        ReDim RiserHG(PondPts, MaxPonds)

        ReDim ExfilRate(MaxPonds), ExtractExfilOutflow(MaxPonds), ExfilContour(MaxPonds)
        ' Both exfiltration flags start True for ponds 1 to MaxPonds; slot 0 keeps False.
        For X = 1 To MaxPonds
            ExtractExfilOutflow(X) = True
            ExfilContour(X) = True
        Next

        ' X holds the outlet count only to shorten the ReDim lines below; the loops after them
        ' reuse it.
        X = MaxOutlets
        ReDim Regime(PondPts, X, MaxPonds), WeirRegime(PondPts, X, MaxPonds), QCulv(PondPts, X, MaxPonds), QWeir(PondPts, X, MaxPonds), VelCulv(PondPts, X, MaxPonds), VelWeir(PondPts, X, MaxPonds)
        ReDim QExfil(PondPts, MaxPonds), KnownQ(PondPts, MaxPonds)
        ReDim CulvType(X, MaxPonds), CulvShape(X, MaxPonds), CSR(X, MaxPonds), CSS(X, MaxPonds), CSN(X, MaxPonds)
        ReDim CSI(X, MaxPonds), CSRPType(X, MaxPonds), CSRPDia(X, MaxPonds), CSRP(X, MaxPonds), CSC(X, MaxPonds), NV(X, MaxPonds)
        ReDim SINV(X, MaxPonds), RL(X, MaxPonds), CSM(X, MaxPonds), ActiveCulv(X, MaxPonds), RiserShape(MaxPonds)
        ReDim WSL(X, MaxPonds), WSC(X, MaxPonds), WSEL(X, MaxPonds), WSEX(X, MaxPonds), WSELUp(X, MaxPonds), WSM(X, MaxPonds)
        ReDim WType(X, MaxPonds), ActiveWeir(X, MaxPonds), WSClog(X, MaxPonds)

        ' The loops start from 0 so that every slot, including pond 0 and outlet 0, starts active.
        For X = 0 To MaxPonds
            For Y = 0 To MaxOutlets
                ActiveCulv(Y, X) = True
                ActiveWeir(Y, X) = True
            Next
        Next


        '*--- Set Default Chart Options...............................................................
        ChartLegendOn = My.Settings.ChartLegendOnSetting
        ShowPlanLabels = My.Settings.ShowPlanLabelsSetting

        '*--- Get Defaults from Settings..............................................................
        '--- Default Time Interval
        DefaultTimeInterval = My.Settings.TISetting
        Dur = DefaultTimeInterval
        ' In a single-line If, both statements after Then are conditional, so a saved interval of
        ' 0 or less resets DefaultTimeInterval and Dur together to 2.
        If Not Dur > 0 Then DefaultTimeInterval = 2 : Dur = 2

        '--- Default Shape Factor for the SCS Dimensionless Shape
        ShapeFactor = My.Settings.ShapeFactorSetting
        ' A zero or negative saved factor falls back to the value for the current unit system:
        ' 0.208 in metric, 484 in English units. GoMetric is already set at this point, so the
        ' matching value is chosen.
        If ShapeFactor <= 0 Then
            If GoMetric Then ShapeFactor = 0.208 Else ShapeFactor = 484.0
        End If

        '--- Default Critical Precipitation Times
        DefCriticalTimeFrom = My.Settings.CriticalTimeStart
        DefCriticalTimeTo = My.Settings.CriticalTimeEnd
        ' The defaults and the working window start out equal. GetCritVolume and GetCritHydVolume
        ' read only the working pair.
        CriticalTimeFrom = DefCriticalTimeFrom
        CriticalTimeTo = DefCriticalTimeTo

        '--- Default Manning's n value
        DefaultnValue = My.Settings.DefaultnValueSetting
        ' A Manning's n outside the open range 0 to 1 is replaced by 0.013. The orifice
        ' coefficient below is checked the same way.
        If DefaultnValue <= 0.0 Or DefaultnValue >= 1 Then DefaultnValue = 0.013

        '--- Default Orifice Coefficient
        DefaultOrificeCoeff = My.Settings.DefaultOrificeCoeffSetting
        If DefaultOrificeCoeff <= 0.0 Or DefaultOrificeCoeff >= 1 Then DefaultOrificeCoeff = 0.6

        '--- Default Weir Coefficient
        DefaultWeirCoeff = My.Settings.DefaultWeirCoeffSetting
        ' Only a zero or negative weir coefficient is replaced here, and the replacement value is
        ' 3.3.
        If DefaultWeirCoeff <= 0.0 Then DefaultWeirCoeff = 3.3

        '--- Load default IDF Data

        If My.Settings.IDFFilePathSetting <> "" Then
            ' The file name is taken from the saved path before the code checks that the file
            ' exists. A missing file clears the saved setting and loads the sample curves. If
            ' OpenIDFFile refuses a file because of its units, B, D and E stay at the zeros ReDim
            ' gave them, so Intensity returns 0 for each frequency.
            IDFFilePath = My.Settings.IDFFilePathSetting
            IdfFilename = Path.GetFileName(IDFFilePath)
            If My.Computer.FileSystem.FileExists(IDFFilePath) Then
                OpenIDFFile(IDFFilePath)
            Else
                IDFFilePath = ""
                IdfFilename = ""
                My.Settings.IDFFilePathSetting = ""
                LoadDefaultIDFData()
            End If
        Else
            LoadDefaultIDFData()
        End If

        '--- Load default Rainfall Precipitation

        If My.Settings.PrecipFilePathSetting <> "" Then
            ' Follows the same pattern as the IDF file: a missing file clears the saved setting
            ' and loads the sample depths. The sample loader also sets ActiveP, after the IDF step
            ' may already have set it.
            PrecipFilePath = My.Settings.PrecipFilePathSetting
            PrecipFilename = Path.GetFileName(PrecipFilePath)
            If My.Computer.FileSystem.FileExists(PrecipFilePath) Then
                OpenPrecipFile(PrecipFilePath)
            Else
                My.Settings.PrecipFilePathSetting = ""
                PrecipFilePath = ""
                PrecipFilename = ""
                LoadDefaultPrecipData()
            End If
        Else
            LoadDefaultPrecipData()
        End If

        ' Because this runs after the precipitation load, it rewrites DistName for storms 1 to 88
        ' and StmDur for every storm except 21 to 30. Names and durations read from a
        ' precipitation file are therefore replaced by this fixed list. The custom storm file is
        ' read afterwards, so its names and durations for storms 21 to 30 are the ones kept.
        LoadUpStormNames()

        '--- Load default Custom Storms
        If My.Settings.CustomStormFilePathSetting <> "" Then
            ' Custom storms have no sample data. A missing file just clears the setting and leaves
            ' storms 21 to 30 with the names given by LoadUpStormNames and no data.
            CustomStormFilePath = My.Settings.CustomStormFilePathSetting
            CustomStormFilename = Path.GetFileName(CustomStormFilePath)
            If My.Computer.FileSystem.FileExists(CustomStormFilePath) Then
                OpenCustomStormFile(CustomStormFilePath)
            Else
                My.Settings.CustomStormFilePathSetting = ""
                CustomStormFilename = ""
                CustomStormFilePath = ""
            End If
        Else
            CustomStormFilename = ""
            CustomStormFilePath = ""
        End If

        LoadHuffData()
        LoadIndyHuffData()
        LoadMSE1Data()
        LoadMSE2Data()
        LoadMSE3Data()
        LoadMSE4Data()
        LoadMSE5Data()
        LoadMSE6Data()
        LoadNOAA_AData()
        LoadNOAA_BData()
        LoadNOAA_CData()
        LoadNOAA_DData()
        LoadNRCC_AData()
        LoadNRCC_BData()
        LoadNRCC_CData()
        LoadNRCC_DData()
        LoadCA1Data()
        LoadCA2Data()
        LoadCA3Data()
        LoadCA4Data()
        LoadCA5Data()
        LoadCA6Data()
        LoadFLDOT1Data()
        LoadFLDOT2Data()
        LoadFLDOT4Data()
        LoadFLDOT8Data()
        LoadFLDOT24Data()
        LoadFLDOT72Data()
        LoadSFWMD72Data()
        LoadAustin24Data(1)
        LoadAustin24Data(2)
        BuildStormArrays()

        '--- Set whether to save files
        INeedSaved.IDFFile = False
        INeedSaved.ProjectFile = False
        INeedSaved.CustomStormFile = False
        INeedSaved.PrecipFile = False

        '--- Set plan view labeling
        ReDim MyLabel(MaxLabels) : LbIndex = 0 : SelectedLabelNo = 0


    End Sub

    ''' <summary>
    ''' Returns DistName(StmIndex), except that the city Huff storms 31 to 58 and storm 59 get fixed
    ''' short text. Within each group of seven, the first five share the 1st label and the last two
    ''' get 2nd and 3rd. For example, 40 gives "Huff Evans1st", 44 gives "Huff Evans3rd" and 65
    ''' returns DistName(65). The local Msg hides the module's Msg.
    ''' </summary>
    Public Function GetShortenedStormName(ByVal StmIndex As Integer) As String
        Dim Msg As String
        Msg = DistName(StmIndex)
        Select Case StmIndex
            Case 31 To 35
                Msg = "Huff Indy1st"
            Case 36
                Msg = "Huff Indy2nd"
            Case 37
                Msg = "Huff Indy3rd"
            Case 38 To 42
                Msg = "Huff Evans1st"
            Case 43
                Msg = "Huff Evans2nd"
            Case 44
                Msg = "Huff Evans3rd"
            Case 45 To 49
                Msg = "Huff FtWayn1st"
            Case 50
                Msg = "Huff FtWayn2nd"
            Case 51
                Msg = "Huff FtWayn3rd"
            Case 52 To 56
                Msg = "Huff SBend1st"
            Case 57
                Msg = "Huff SBend2nd"
            Case 58
                Msg = "Huff SBend3rd"
            Case 59
                Msg = "NJ WQ Storm"
        End Select
        Return Msg
    End Function

    ''' <summary>
    ''' The fixed storm catalogue, numbers 1 to 88, matching NoStorms; StmDur is in hours. Storms 21
    ''' to 30 get only a name here, so their durations keep whatever OpenCustomStormFile or earlier
    ''' code left.
    ''' </summary>
    Public Sub LoadUpStormNames()
        DistName(1) = "SCS 6hr" : StmDur(1) = 6
        DistName(2) = "Type I" : StmDur(2) = 24
        DistName(3) = "Type IA" : StmDur(3) = 24
        DistName(4) = "Type II" : StmDur(4) = 24
        DistName(5) = "Type II FL" : StmDur(5) = 24
        DistName(6) = "Type III" : StmDur(6) = 24
        DistName(7) = "Synthetic" : StmDur(7) = 1
        DistName(8) = "Synthetic" : StmDur(8) = 2
        DistName(9) = "Synthetic" : StmDur(9) = 3
        DistName(10) = "Synthetic" : StmDur(10) = 6
        DistName(11) = "Synthetic" : StmDur(11) = 12
        DistName(12) = "Synthetic" : StmDur(12) = 24
        DistName(13) = "Huff1st" : StmDur(13) = 1
        DistName(14) = "Huff1st" : StmDur(14) = 2
        DistName(15) = "Huff1st" : StmDur(15) = 3
        DistName(16) = "Huff1st" : StmDur(16) = 6
        DistName(17) = "Huff2nd" : StmDur(17) = 8
        DistName(18) = "Huff2nd" : StmDur(18) = 12
        DistName(19) = "Huff3rd" : StmDur(19) = 18
        DistName(20) = "Huff3rd" : StmDur(20) = 24
        ' Str puts a leading space before a positive number, so storm 21 is named "My Custom Storm
        ' 1" with two spaces.
        For X = 21 To 30
            DistName(X) = "My Custom Storm " & Str(X - 20)
        Next
        DistName(31) = "Huff Indianapolis" : StmDur(31) = 0.5
        DistName(32) = "Huff Indianapolis" : StmDur(32) = 1
        DistName(33) = "Huff Indianapolis" : StmDur(33) = 2
        DistName(34) = "Huff Indianapolis" : StmDur(34) = 3
        DistName(35) = "Huff Indianapolis" : StmDur(35) = 6
        DistName(36) = "Huff Indianapolis" : StmDur(36) = 12
        DistName(37) = "Huff Indianapolis" : StmDur(37) = 24
        DistName(38) = "Huff Evansville" : StmDur(38) = 0.5
        DistName(39) = "Huff Evansville" : StmDur(39) = 1
        DistName(40) = "Huff Evansville" : StmDur(40) = 2
        DistName(41) = "Huff Evansville" : StmDur(41) = 3
        DistName(42) = "Huff Evansville" : StmDur(42) = 6
        DistName(43) = "Huff Evansville" : StmDur(43) = 12
        DistName(44) = "Huff Evansville" : StmDur(44) = 24
        DistName(45) = "Huff Fort Wayne" : StmDur(45) = 0.5
        DistName(46) = "Huff Fort Wayne" : StmDur(46) = 1
        DistName(47) = "Huff Fort Wayne" : StmDur(47) = 2
        DistName(48) = "Huff Fort Wayne" : StmDur(48) = 3
        DistName(49) = "Huff Fort Wayne" : StmDur(49) = 6
        DistName(50) = "Huff Fort Wayne" : StmDur(50) = 12
        DistName(51) = "Huff Fort Wayne" : StmDur(51) = 24
        DistName(52) = "Huff South Bend" : StmDur(52) = 0.5
        DistName(53) = "Huff South Bend" : StmDur(53) = 1
        DistName(54) = "Huff South Bend" : StmDur(54) = 2
        DistName(55) = "Huff South Bend" : StmDur(55) = 3
        DistName(56) = "Huff South Bend" : StmDur(56) = 6
        DistName(57) = "Huff South Bend" : StmDur(57) = 12
        DistName(58) = "Huff South Bend" : StmDur(58) = 24
        DistName(59) = "NJDEP WQ Storm" : StmDur(59) = 2
        DistName(60) = "NRCS MSE1" : StmDur(60) = 24
        DistName(61) = "NRCS MSE2" : StmDur(61) = 24
        DistName(62) = "NRCS MSE3" : StmDur(62) = 24
        DistName(63) = "NRCS MSE4" : StmDur(63) = 24
        DistName(64) = "NRCS MSE5" : StmDur(64) = 24
        DistName(65) = "NRCS MSE6" : StmDur(65) = 24
        DistName(66) = "NOAA-A" : StmDur(66) = 24
        DistName(67) = "NOAA-B" : StmDur(67) = 24
        DistName(68) = "NOAA-C" : StmDur(68) = 24
        DistName(69) = "NOAA-D" : StmDur(69) = 24
        DistName(70) = "NRCC-A" : StmDur(70) = 24
        DistName(71) = "NRCC-B" : StmDur(71) = 24
        DistName(72) = "NRCC-C" : StmDur(72) = 24
        DistName(73) = "NRCC-D" : StmDur(73) = 24
        DistName(74) = "CA-1" : StmDur(74) = 24
        DistName(75) = "CA-2" : StmDur(75) = 24
        DistName(76) = "CA-3" : StmDur(76) = 24
        DistName(77) = "CA-4" : StmDur(77) = 24
        DistName(78) = "CA-5" : StmDur(78) = 24
        DistName(79) = "CA-6" : StmDur(79) = 24
        DistName(80) = "FDOT" : StmDur(80) = 1
        DistName(81) = "FDOT" : StmDur(81) = 2
        DistName(82) = "FDOT" : StmDur(82) = 4
        DistName(83) = "FDOT" : StmDur(83) = 8
        DistName(84) = "FDOT" : StmDur(84) = 24
        DistName(85) = "FDOT" : StmDur(85) = 72
        DistName(86) = "SFWMD" : StmDur(86) = 72
        DistName(87) = "Austin Zone 1" : StmDur(87) = 24
        DistName(88) = "Austin Zone 2" : StmDur(88) = 24
    End Sub

    ''' <summary>
    ''' Returns "" for exactly 0; otherwise returns UnitFormat, which depends on the unit system:
    ''' "0.00" in English units and "0.000" in metric.
    ''' </summary>
    Public Function GetFormat(ByVal var As Single) As String
        If var = 0 Then
            Return ""
        Else
            Return UnitFormat
        End If
    End Function

    '*--- Compute Rainfall Intensity based on the IDF Equation.......................................
    '--- X=frequency
    Public Function Intensity(ByVal X As Integer, ByVal Tc As Integer) As Single
        ' The parameters X (frequency index) and Tc (minutes) hide the module's X counter and Tc
        ' array inside this function. A frequency whose B, D and E are all 0 is treated as absent
        ' and gives 0, even if F is set.
        If CoeffB(X) = 0 And CoeffD(X) = 0 And CoeffE(X) = 0 Then
            Return 0
        Else
            Dim TcIdf, MyLog As Single
            ' Durations below MinTc are raised to MinTc before either equation is applied.
            If Tc < MinTc Then TcIdf = MinTc Else TcIdf = Tc
            Select Case IdfType
                Case "FHA"
                    ' Worked with the sample frequency index 2 (B 58.12145, D 10.3, E 0.8106123)
                    ' at t = 5: 15.3^0.8106 ≈ 9.13, and 58.12 / 9.13 ≈ 6.37, close to the stored
                    ' 5-minute value of 6.372.
                    Return CoeffB(X) / (TcIdf + CoeffD(X)) ^ CoeffE(X)
                Case Else
                    ' Dividing by the log of 2.718282 leaves the natural log, to within rounding,
                    ' so the result is B + D·ln t + E·(ln t)² + F·(ln t)³.
                    MyLog = Math.Log(TcIdf) / Math.Log(2.718282)
                    Return CoeffB(X) + CoeffD(X) * MyLog + CoeffE(X) * MyLog ^ 2 + _
                                    CoeffF(X) * MyLog ^ 3
            End Select
        End If
    End Function

    ''' <summary>
    ''' Any value above 2 gives "(hrs)"; a value of 2 or less gives "(min)".
    ''' </summary>
    Public Function TimeFormat(ByVal T As Integer) As String
        If T > 2 Then
            Return "(hrs)"
        Else
            Return "(min)"
        End If
    End Function

    ''' <summary>
    ''' Maps X in [xMin, xMax] linearly onto 0 to CanvasWidth. With no As clause, the result comes
    ''' back as an Object holding the Single. If xMin equals xMax, the Single division gives
    ''' infinity or NaN rather than throwing.
    ''' </summary>
    Public Function XWorld(ByVal CanvasWidth As Single, ByVal xMin As Single, ByVal xMax As Single, ByVal X As Single)
        XWorld = ((X - xMin) * CanvasWidth / (xMax - xMin))
    End Function

    ''' <summary>
    ''' The same map with the axis flipped, because canvas y grows downward. For example, height
    ''' 400, range 0 to 100 and Y = 25 give 400 − 25 × 4 = 300.
    ''' </summary>
    Public Function YWorld(ByVal CanvasHeight As Single, ByVal yMin As Single, ByVal yMax As Single, ByVal Y As Single)
        YWorld = (CanvasHeight - (Y - yMin) * CanvasHeight / (yMax - yMin))
    End Function

    ''' <summary>
    ''' Turns a frequency index into its label in years: 4 gives "5", 5 gives "10", and 6 to 8 come
    ''' from IDFIndex6 to IDFIndex8. Index 0 gives "%", and anything outside 0 to 8 gives "".
    ''' </summary>
    Public Function GetReturnPeriod(ByVal RtPd As Integer) As String

        Select Case RtPd
            Case 0
                Return "%"
            Case 1
                Return "1"
            Case 2
                Return "2"
            Case 3
                Return "3"
            Case 4
                Return "5"
            Case 5
                Return "10"
            Case 6
                Return CStr(IDFIndex6)
            Case 7
                Return CStr(IDFIndex7)
            Case 8
                Return CStr(IDFIndex8)
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' The reverse of GetReturnPeriod: converts years to a frequency index, so 25 gives 6 with the
    ''' defaults. Cases are tested in order, so if IDFIndex6 held 10, the fixed Case 10 would answer
    ''' 5 first. Any unmatched value, such as 7, returns 2.
    ''' </summary>
    Public Function GetReturnPeriodIndex(ByVal RtPd As Integer) As Integer

        Select Case RtPd
            Case 1
                Return 1
            Case 2
                Return 2
            Case 3
                Return 3
            Case 5
                Return 4
            Case 10
                Return 5
            Case IDFIndex6
                Return 6
            Case IDFIndex7
                Return 7
            Case IDFIndex8
                Return 8
            Case Else
                Return 2
        End Select
    End Function

    ''' <summary>
    ''' 0, and any value other than 1 or 2, gives "None".
    ''' </summary>
    Public Function GetHydNamePrefix(ByVal P As Integer) As String
        Select Case P
            Case 0
                Return "None"
            Case 1
                Return "Pre"
            Case 2
                Return "Post"
            Case Else
                Return "None"
        End Select
    End Function

    ''' <summary>
    ''' Reads an IDF file in a fixed line order. It starts with an unread first line, the unit flag,
    ''' the build method, the equation type, the chart title, a header line and a blank line. Then
    ''' come Idf lines of "Cf,B,D,E,F", one separator line, Idf lines of 5-, 15-, 30- and 60-minute
    ''' values, and optional trailing return-period lines. Values read before an error stay in
    ''' place, because nothing is rolled back, and any exception is shown with MsgBox.
    ''' </summary>
    Public Sub OpenIDFFile(ByVal filename As String)
        Dim TextLine As String
        Dim TempArr() As String
        Dim FileNo As Integer
        Dim TempBool As Boolean

        FileNo = FreeFile()
        Try
            '--- Initializes the variables to be used
            FileOpen(FileNo, filename, OpenMode.Input, OpenAccess.Default, OpenShare.Default)

            '--- Just catching units here
            TextLine = LineInput(FileNo)
            ' The second line converts implicitly to Boolean, for example from "True". A file made
            ' in the other unit system is refused before any coefficient changes, and NoSolution
            ' is raised.
            TempBool = LineInput(FileNo)
            If TempBool <> GoMetric Then
                FileClose(FileNo)
                NoSolution = True
                Msg = "This IDF file has inconsistant units with this project. Cannot Open."
                MessageBox.Show(Msg, "Load IDF Curves", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If

            '--- Load in IDF Curve Data
            IDFDevMethod = LineInput(FileNo)  'Read IDF Build Method
            IdfType = LineInput(FileNo)       'Read IDF Equation
            IDFChartTitle = LineInput(FileNo)    'Read in IDF Curve Title
            TextLine = LineInput(FileNo)         'Read in column headers
            TextLine = LineInput(FileNo)         'Read in blank line
            For X = 1 To Idf
                TextLine = LineInput(FileNo) 'Read in frequency line
                ' Val returns 0 for blank or non-numeric fields. A line with fewer than five
                ' fields throws, and the Catch below reports the exception.
                TempArr = TextLine.Split(","c)
                Cf(X) = Val(TempArr(0))
                CoeffB(X) = Val(TempArr(1))
                CoeffD(X) = Val(TempArr(2))
                CoeffE(X) = Val(TempArr(3))
                CoeffF(X) = Val(TempArr(4))
            Next
            TextLine = LineInput(FileNo)
            For X = 1 To Idf
                TextLine = LineInput(FileNo)
                TempArr = TextLine.Split(","c)
                Min5(X) = Val(TempArr(0))
                Min15(X) = Val(TempArr(1))
                Min30(X) = Val(TempArr(2))
                Min60(X) = Val(TempArr(3))
            Next

            '*--- Set default index for the longer return periods. All newer Idf save files will include them
            IDFIndex6 = 25
            IDFIndex7 = 50
            IDFIndex8 = 100
            ' A file that ends after the intensity table keeps 25, 50 and 100. The first extra
            ' pair of lines is read as IDFIndex6 and then IDFIndex8, and one further line, if
            ' present, as IDFIndex7.
            If Not EOF(FileNo) Then
                IDFIndex6 = LineInput(FileNo)
                IDFIndex8 = LineInput(FileNo)
            End If
            If Not EOF(FileNo) Then IDFIndex7 = LineInput(FileNo)
        Catch Ex As Exception
            MsgBox(Ex.Message)
        Finally
            FileClose(FileNo)
        End Try

    End Sub

    ''' <summary>
    ''' Reads a precipitation file. After the storm count and the unit flag, each storm gives its
    ''' name, duration and active flag, followed by Idf pairs of (frequency flag, depth). Storms
    ''' past the count keep their previous depths but are made inactive.
    ''' </summary>
    Public Sub OpenPrecipFile(ByVal filename As String)
        Dim NoPrecipFiles As Integer = 0
        Dim TextLine As String
        Dim sLoadNo As Integer = 0
        Dim FileNo As Integer
        Dim TempBool As Boolean

        '--- Get free file and open the precipitation file
        FileNo = FreeFile()

        Try
            FileOpen(FileNo, filename, OpenMode.Input, OpenAccess.Default, OpenShare.Default)

            '-- Line input returns a string
            TextLine = LineInput(FileNo)
            ' Val turns a non-numeric first line into 0. A count of 0 or less means 30 storms, and
            ' a count above NoStorms is cut down to NoStorms; for example, 120 becomes 88.
            sLoadNo = CInt(Val(TextLine))
            If sLoadNo > 0 Then
                NoPrecipFiles = sLoadNo
                If NoPrecipFiles > NoStorms Then
                    NoPrecipFiles = NoStorms
                End If
            Else
                NoPrecipFiles = 30
            End If

            TempBool = LineInput(FileNo)
            If TempBool <> GoMetric Then
                FileClose(FileNo)
                NoSolution = True
                Msg = "This Precipitation file has inconsistant units with this project. Cannot Open."
                MessageBox.Show(Msg, "Load Rainfall Percipitation", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If

            ' Every storm is switched off first, so only storms listed in the file can end up
            ' active.
            For Y = 1 To NoStorms
                ActiveStorm(Y) = False
            Next

            '--- Load in storm data
            For Y = 1 To NoPrecipFiles
                DistName(Y) = LineInput(FileNo)
                StmDur(Y) = LineInput(FileNo)
                ActiveStorm(Y) = LineInput(FileNo)
                For X = 1 To Idf
                    ' ActiveP is shared by all storms, so each storm's flags overwrite the
                    ' previous storm's flags. The flags of the last storm in the file are the ones
                    ' kept.
                    ActiveP(X) = LineInput(FileNo)
                    Precip(Y, X) = LineInput(FileNo)
                Next
            Next

        Catch Ex As Exception
            MsgBox(Ex.Message)
        Finally
            FileClose(FileNo)
        End Try
    End Sub

    ''' <summary>
    ''' Reads storms 21 to 30 from a custom storm file. After an unread line and the unit flag, each
    ''' storm gives its name, its time interval in minutes and its duration in hours. When the
    ''' interval is above 0 and the duration is not negative, a header and one cumulative value per
    ''' step follow for Pt. Another header and the same number of values follow for Pr. Both go into
    ''' frequency slot 0.
    ''' </summary>
    Public Sub OpenCustomStormFile(ByVal filename As String)
        Dim TextLine As String
        Dim FileNo As Integer
        Dim TempBool As Boolean

        '--- Get free file and open the custom storm file
        FileNo = FreeFile()
        Try
            FileOpen(FileNo, filename, OpenMode.Input, OpenAccess.Default, OpenShare.Default)

            '-- Only Read in One Line
            TextLine = LineInput(FileNo)
            TempBool = LineInput(FileNo)
            If TempBool <> GoMetric Then
                FileClose(FileNo)
                NoSolution = True
                Msg = "This Custom Design Storm file has inconsistant units with this project. Cannot Open."
                MessageBox.Show(Msg, "Load Custom Storms", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If

            '--- Load in custom storm data
            For Y = 21 To 30
                DistName(Y) = LineInput(FileNo)
                StmTI(Y) = LineInput(FileNo)
                StmDur(Y) = LineInput(FileNo)
                If StmTI(Y) > 0 And StmDur(Y) >= 0 Then
                    TextLine = LineInput(FileNo)
                    ' The number of steps is duration × 60 / interval, rounded by CInt, so 6 hours
                    ' at 5 minutes gives 72 lines for Pt and 72 for Pr. A storm with interval 0
                    ' has no value lines, so the next storm's name follows its duration line
                    ' directly.
                    For X = 1 To CInt(StmDur(Y) * 60 / StmTI(Y))
                        Pt(Y, X, 0) = LineInput(FileNo)
                    Next
                    TextLine = LineInput(FileNo)
                    For X = 1 To CInt(StmDur(Y) * 60 / StmTI(Y))
                        Pr(Y, X, 0) = LineInput(FileNo)
                    Next
                End If
            Next
            FileClose(FileNo)
        Catch Ex As Exception
            MsgBox(Ex.Message)
        Finally
            FileClose(FileNo)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a curve-number hydrograph one subarea at a time. Each CompA / CompCN pair with both
    ''' values above 0 gets its own unit hydrograph and runoff, and the results are kept in
    ''' CompositeHyd(step, frequency, subarea). The sum of all subareas becomes Hyd for HNo. Tc, Lag
    ''' and TPU come from the whole hydrograph, so every subarea shares the same time shape and
    ''' differs only in area and runoff depth.
    ''' </summary>
    Public Sub ComputeSCSHydWV()
        Dim A, CompCurveNo, D, Recess, Uq, Tq As Single
        Dim E, F, I, N, L, U, J, K As Integer
        Dim CompositeHyd(,,) As Single
        Dim BusyArray() As Single

        A = 0 : CompCurveNo = 0
        Dim S As Single
        ' Here S feeds only the Lag formula. In metric it is in millimetres, which is why that
        ' branch uses S / 25.4.
        S = ((1000 / CN(HNo)) - 10)
        S = S * SIPrecipFactor

        ' The Lag branch computes Lag in hours from hydraulic length, retention and slope, then
        ' sets Tc = 1.67 × Lag. Both are converted to minutes, and Tc is truncated to one decimal.
        ' Kirpich gives Tc in minutes directly. User and TR55 take the stored Tc, with Lag = 0.6 ×
        ' Tc.
        Select Case TcMethod(HNo)
            Case "Lag"
                If GoMetric Then
                    Lag(HNo) = (Hyl(HNo) ^ 0.8 * (S / 25.4 + 1) ^ 0.7) / (735 * BS(HNo) ^ 0.5)
                Else
                    Lag(HNo) = (Hyl(HNo) ^ 0.8 * (S + 1) ^ 0.7) / (1900 * BS(HNo) ^ 0.5)
                End If
                Tc(HNo) = 1.67 * Lag(HNo)
                Lag(HNo) = (Lag(HNo) * 60) 'convert hrs to min
                Tc(HNo) = (Tc(HNo) * 60) 'convert hrs to min
                Tc(HNo) = Fix(Tc(HNo) * 10) / 10
                ' TPU = (Tc + Dur) / 1.7, in minutes; for example, Tc 30 and Dur 2 give 18.82.
                TPU = (Tc(HNo) + Dur) / 1.7
            Case "Kirpich"
                If GoMetric Then
                    Tc(HNo) = 0.0192 * Hyl(HNo) ^ 0.77 * (BS(HNo) * 0.01) ^ (-0.385)
                Else
                    Tc(HNo) = 0.0078 * Hyl(HNo) ^ 0.77 * (BS(HNo) * 0.01) ^ (-0.385)
                End If
                Lag(HNo) = 0.6 * Tc(HNo)
                TPU = (Tc(HNo) + Dur) / 1.7
            Case "User"
                Lag(HNo) = (0.6 * Tc(HNo))
                TPU = (Tc(HNo) + Dur) / 1.7
            Case "TR55"
                Lag(HNo) = (0.6 * Tc(HNo))
                TPU = (Tc(HNo) + Dur) / 1.7
        End Select

        ' All frequencies are zeroed before the subareas are summed into them. If the interval
        ' check below stops the routine, they stay zero.
        For X = 0 To Pts
            For Y = 1 To Idf
                Hyd(X, HNo, Y) = 0
            Next
        Next

        '--- Loop through SCS composites
        ReDim CompositeHyd(Pts, Idf, MaxComposite)
        For E = 1 To MaxComposite
            A = CompA(HNo, E)
            CompCurveNo = CompCN(HNo, E)
            If A > 0 And CompCurveNo > 0 Then

                '--- Convert time to peak
                I = CInt(TPU / Dur)
                ' TPU is rounded to a whole number of steps: 18.82 / 2 = 9.41 rounds to 9, so TPU
                ' = 18.
                TPU = I * Dur

                If GoMetric Then
                    D = ShapeFactor / 0.278
                    Recess = (2 - D) / D
                    TBU = (1 + Recess) * TPU
                    I = CInt(TBU / Dur)
                    TBU = I * Dur
                    QPU = ShapeFactor * (A / 100) / (TPU / 60)
                Else
                    ' With a factor of 484, D ≈ 0.75 and Recess ≈ 1.667, so TBU = 2.667 × 18 = 48
                    ' minutes, again rounded to whole steps. QPU = 484 × (A / 640) / (TPU / 60),
                    ' so 64 acres and TPU 18 give 484 × 0.1 / 0.3 ≈ 161.3.
                    D = ShapeFactor / 645.33
                    Recess = (2 - D) / D
                    TBU = (1 + Recess) * TPU
                    I = CInt(TBU / Dur)
                    TBU = I * Dur
                    QPU = ShapeFactor * (A / 640) / (TPU / 60)
                End If

                ' An interval above half the time to peak stops the whole routine with a message
                ' and clears BatchRun; for example, Dur 10 against TPU 18 fails this check.
                If Dur > 0.5 * TPU Then
                    MessageBox.Show("Time Interval for Hydrograph " & HNo.ToString & " is > 50% of the Time to Peak." & Chr(13) & "Results may be inaccurate. Please select a smaller Time Interval.", "Data Check", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    BatchRun = False
                    Exit Sub
                End If

                ReDim BusyArray(Pts)
                For F = 1 To Idf
                    If ActiveP(F) Then
                        ReDim ConvolvedFlow(Pts), Unit(Pts)
                        Array.Clear(BusyArray, 0, Pts)
                        ' Rising limb: N = TPU / Dur steps climb from 0 to QPU in equal rises,
                        ' with Unit(X) = QPU × X × Dur / TPU. N is capped at Pts − 1 so the loop
                        ' stays inside the array.
                        N = CInt(TPU / Dur)
                        X = -1
                        If N > (Pts - 1) Then N = Pts - 1
                        Do
                            X = X + 1
                            Unit(X) = QPU / TPU * X * Dur
                        Loop Until X >= N
                        ' Falling limb: L = (TBU − TPU) / Dur steps, each QPU × Dur / (TBU − TPU)
                        ' lower, clamped at 0 and cut short so it ends by step Pts − 1. With QPU
                        ' 161.3, TPU 18, TBU 48 and Dur 2, there are 9 rises of 17.9 and then 15
                        ' falls of 10.75, reaching about 0 at step 24.
                        U = N + 1
                        L = CInt((TBU - TPU) / Dur)
                        If N <= (Pts - 2) Then
                            If (L + N) > (Pts - 2) Then
                                N = (Pts - 1) - N
                            Else
                                N = L
                            End If
                            For X = U To U + N - 1
                                Unit(X) = Unit(X - 1) - QPU / (TBU - TPU) * Dur
                                If Unit(X) < 0 Then Unit(X) = 0
                            Next
                        End If
                        ' Retention S for this subarea's CN; for example, CN 80 gives 1000 / 80 −
                        ' 10 = 2.5 in.
                        S = ((1000 / CompCurveNo) - 10)
                        S = S * SIPrecipFactor

                        ' Step 0 of the storm is forced to 0 so that the differencing step later
                        ' has a zero base.
                        Pt(StormIndex, 0, F) = 0
                        X = 0
                        Do
                            X = X + 1
                            If Pt(StormIndex, X, F) <= 0 Then Exit Do
                            ' Cumulative runoff at each step. With S = 2.5, P = 2 gives (2 − 0.5)²
                            ' / (2 + 2) = 0.5625, and any P at or below 0.5 gives 0. The loop ends
                            ' at the first step without rain, or at Pts − 1.
                            Uq = (Pt(StormIndex, X, F) - 0.2 * S) ^ 2
                            Tq = Pt(StormIndex, X, F) + 0.8 * S
                            BusyArray(X) = Uq / Tq
                            If Pt(StormIndex, X, F) <= 0.2 * S Then BusyArray(X) = 0
                            If X = Pts - 1 Then Exit Do
                        Loop
                        ' For storms not named "Synthetic", runoff at step 1 is dropped when step
                        ' 2 has none.
                        If BusyArray(2) = 0 And DistName(StormIndex) <> "Synthetic" Then
                            BusyArray(1) = 0
                        End If

                        ' Working backward turns cumulative runoff into per-step increments
                        ' without reading a value that has already been changed; entries of 0 are
                        ' left alone. For example, 0.1, 0.3 and 0.6 become 0.1, 0.2 and 0.3.
                        For X = Pts - 1 To 1 Step -1
                            If BusyArray(X) > 0 Then BusyArray(X) = BusyArray(X) - BusyArray(X - 1)
                        Next

                        ' Step 1 is then cut to 0 when step 2 has no increment, or lowered to step
                        ' 2's increment when that is smaller.
                        If BusyArray(2) = 0 Then
                            BusyArray(1) = 0
                        End If
                        If BusyArray(2) < BusyArray(1) Then BusyArray(1) = BusyArray(2)

                        '--- We have a hydrograph ready for Stormwater Analysis
                        For X = 1 To Pts - 1
                            ' Discrete convolution: the runoff increment of step X adds Unit(J) ×
                            ' increment to output step X + J − 1. The inner loop stops at the
                            ' first zero Unit ordinate or at step Pts − 1, and negative sums are
                            ' clamped to 0.
                            J = 0
                            If X > (Pts - 2) Then Exit For
                            Do
                                J = J + 1
                                K = J + X - 1
                                If (K = Pts - 1) Or Unit(J) = 0 Then Exit Do
                                ConvolvedFlow(K) = (Unit(J) * BusyArray(X)) + ConvolvedFlow(K)
                                If ConvolvedFlow(K) < 0 Then ConvolvedFlow(K) = 0
                            Loop Until J >= Pts - 1
                        Next

                        '--- Store the composite hydrograph
                        X = -1
                        Do
                            X = X + 1
                            CompositeHyd(X, F, E) = ConvolvedFlow(X)
                            ConvolvedFlow(X) = 0 : Unit(X) = 0
                        Loop Until X >= Pts - 1

                    End If
                Next
            End If
        Next

        '--- Adds composites and divides it into the current hydrograph array
        For Y = 1 To Idf
            ' Only at this point is HNo's hydrograph the sum of the subareas, so peak, volume and
            ' center of mass are taken from the sum rather than from any single subarea.
            If ActiveP(Y) Then
                For E = 1 To MaxComposite
                    For X = 0 To Pts
                        Hyd(X, HNo, Y) = Hyd(X, HNo, Y) + CompositeHyd(X, Y, E)
                    Next
                Next

                Vol(HNo, Y) = 0 : Qpk(HNo, Y) = 0 : Tpk(HNo, Y) = 0
                For X = 0 To Pts - 1
                    Vol(HNo, Y) = Vol(HNo, Y) + (Hyd(X, HNo, Y) * Dur * 60)
                    If Hyd(X, HNo, Y) > Qpk(HNo, Y) Then
                        Qpk(HNo, Y) = Hyd(X, HNo, Y)
                        Tpk(HNo, Y) = X * Dur
                    End If
                Next
                CalcCenterOfMass(HNo)
            Else
                Vol(HNo, Y) = 0 : Qpk(HNo, Y) = 0 : Tpk(HNo, Y) = 0
                CenterOfMass(HNo, Y, 0) = 0 : CenterOfMass(HNo, Y, 1) = 0
                For X = 0 To Pts
                    Hyd(X, HNo, Y) = 0
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds the curve-number hydrograph for the whole area of HNo. When the weighted-volume
    ''' option is on and at least two subareas have an area and a CN, the work goes to
    ''' ComputeSCSHydWV. With fewer, it switches the option off and clears every subarea entry, so a
    ''' single remaining subarea is discarded and AR and CN are used instead.
    ''' </summary>
    Public Sub ComputeSCSHyd()
        Dim T As Single
        Dim I As Integer
        Dim D, Recess As Single
        Dim F, N, L, U As Integer
        Dim BusyArray() As Single
        Dim CompCount As Integer
        Dim Uq, Tq As Single
        Dim J, K As Integer

        If UseWeightedVol(HNo) Then
            CompCount = 0
            For X = 1 To MaxComposite
                If CompA(HNo, X) > 0 And CompCN(HNo, X) > 0 Then CompCount = CompCount + 1
            Next
            If CompCount >= 2 Then
                ComputeSCSHydWV() : Exit Sub
            Else
                UseWeightedVol(HNo) = False
                Comp = 0 : TotalA = 0
                For X = 1 To MaxComposite
                    CompDesc(HNo, X) = "" : CompA(HNo, X) = 0 : CompCN(HNo, X) = 0
                Next
            End If
        End If

        T = ((1000 / CN(HNo)) - 10)
        T = T * SIPrecipFactor

        ' Applies the same Tc, Lag and TPU rules as ComputeSCSHydWV.
        Select Case TcMethod(HNo)
            Case "Lag"
                If GoMetric Then
                    Lag(HNo) = (Hyl(HNo) ^ 0.8 * (T / 25.4 + 1) ^ 0.7) / (735 * BS(HNo) ^ 0.5)
                Else
                    Lag(HNo) = (Hyl(HNo) ^ 0.8 * (T + 1) ^ 0.7) / (1900 * BS(HNo) ^ 0.5)
                End If
                Tc(HNo) = 1.67 * Lag(HNo)
                Lag(HNo) = (Lag(HNo) * 60) 'convert hrs to min
                Tc(HNo) = (Tc(HNo) * 60) 'convert hrs to min
                Tc(HNo) = Fix(Tc(HNo) * 10) / 10
                TPU = (Tc(HNo) + Dur) / 1.7
            Case "Kirpich"
                If GoMetric Then
                    Tc(HNo) = 0.0192 * Hyl(HNo) ^ 0.77 * (BS(HNo) * 0.01) ^ (-0.385)
                Else
                    Tc(HNo) = 0.0078 * Hyl(HNo) ^ 0.77 * (BS(HNo) * 0.01) ^ (-0.385)
                End If
                Lag(HNo) = 0.6 * Tc(HNo)
                TPU = (Tc(HNo) + Dur) / 1.7
            Case "User"
                Lag(HNo) = (0.6 * Tc(HNo))
                TPU = (Tc(HNo) + Dur) / 1.7
            Case "TR55"
                Lag(HNo) = (0.6 * Tc(HNo))
                TPU = (Tc(HNo) + Dur) / 1.7
        End Select

        '--- Convert time to peak
        I = CInt(TPU / Dur)
        TPU = I * Dur

        If GoMetric Then
            D = ShapeFactor / 0.278
            Recess = (2 - D) / D
            TBU = (1 + Recess) * TPU
            I = CInt(TBU / Dur)
            TBU = I * Dur
            QPU = ShapeFactor * (AR(HNo) / 100) / (TPU / 60)
        Else
            D = ShapeFactor / 645.33
            Recess = (2 - D) / D
            TBU = (1 + Recess) * TPU
            I = CInt(TBU / Dur)
            TBU = I * Dur
            QPU = ShapeFactor * (AR(HNo) / 640) / (TPU / 60)
        End If

        ' Unlike the subarea version, a failed interval check here leaves Hyd, Qpk, Vol and Tpk
        ' for HNo as they were after the last run, because nothing has been zeroed yet.
        If Dur > 0.5 * TPU Then
            MessageBox.Show("Time Interval for Hydrograph " & HNo.ToString & " is > 50% of the Time to Peak." & Chr(13) & _
                "Results may be inaccurate. Please select a smaller Time Interval.", "Data Check", MessageBoxButton.OK, _
                MessageBoxImage.Exclamation)
            BatchRun = False
        Else

            ReDim BusyArray(Pts)
            For F = 1 To Idf
                If ActiveP(F) Then
                    ReDim ConvolvedFlow(Pts), Unit(Pts)
                    Array.Clear(BusyArray, 0, Pts)
                    N = CInt(TPU / Dur)
                    X = -1
                    If N > (Pts - 1) Then N = Pts - 1
                    Do
                        X = X + 1
                        Unit(X) = QPU / TPU * X * Dur
                    Loop Until X >= N
                    U = N + 1
                    L = CInt((TBU - TPU) / Dur)
                    If N <= (Pts - 2) Then
                        If (L + N) > (Pts - 2) Then
                            N = (Pts - 1) - N
                        Else
                            N = L
                        End If
                        For X = U To U + N - 1
                            Unit(X) = Unit(X - 1) - QPU / (TBU - TPU) * Dur
                            If Unit(X) < 0 Then Unit(X) = 0
                        Next
                    End If

                    T = ((1000 / CN(HNo)) - 10)
                    T = T * SIPrecipFactor

                    Pt(StormIndex, 0, F) = 0
                    X = 0
                    ' Each step's cumulative runoff is (P − 0.2S)² / (P + 0.8S). Reading stops at
                    ' the first step without a positive depth, so trailing zeros end the storm,
                    ' and it never goes past Pts − 1. Nothing runs off while P is at or below 0.2S.
                    Do
                        X = X + 1
                        If Pt(StormIndex, X, F) <= 0 Then Exit Do
                        Uq = (Pt(StormIndex, X, F) - 0.2 * T) ^ 2
                        Tq = Pt(StormIndex, X, F) + 0.8 * T
                        BusyArray(X) = Uq / Tq
                        If Pt(StormIndex, X, F) <= 0.2 * T Then BusyArray(X) = 0
                        If X = Pts - 1 Then Exit Do
                    Loop

                    ' Applies the same step-1 trimming, differencing and convolution as
                    ' ComputeSCSHydWV, here to the whole area's unit hydrograph.
                    If BusyArray(2) = 0 And DistName(StormIndex) <> "Synthetic" Then
                        BusyArray(1) = 0
                    End If
                    For X = Pts - 1 To 1 Step -1
                        If BusyArray(X) > 0 Then BusyArray(X) = BusyArray(X) - BusyArray(X - 1)
                    Next
                    If BusyArray(2) = 0 Then
                        BusyArray(1) = 0
                    End If
                    If BusyArray(2) < BusyArray(1) Then BusyArray(1) = BusyArray(2)

                    '--- Created a "busy" hydrograph ready for Stormwater Analysis
                    For X = 1 To Pts - 1
                        J = 0
                        If X > (Pts - 2) Then Exit For
                        Do
                            J = J + 1
                            K = J + X - 1
                            If (K = Pts - 1) Or Unit(J) = 0 Then Exit Do
                            ConvolvedFlow(K) = (Unit(J) * BusyArray(X)) + ConvolvedFlow(K)
                            If ConvolvedFlow(K) < 0 Then ConvolvedFlow(K) = 0
                        Loop Until J >= Pts - 1
                    Next

                    '--- transfer the busy array values over to the SCS hydrograph array
                    X = -1
                    Do
                        X = X + 1
                        ' Ordinates go straight into Hyd for HNo. Indexes 0 to Pts − 1 are
                        ' written, and Hyd(Pts) keeps its earlier value.
                        Hyd(X, HNo, F) = ConvolvedFlow(X)
                        ConvolvedFlow(X) = 0 : Unit(X) = 0
                    Loop Until X >= Pts - 1

                    '--- Finds the peak and volume
                    Vol(HNo, F) = 0 : Qpk(HNo, F) = 0 : Tpk(HNo, F) = 0
                    For X = 0 To Pts - 1
                        Vol(HNo, F) = Vol(HNo, F) + (Hyd(X, HNo, F) * Dur * 60)
                        If Hyd(X, HNo, F) > Qpk(HNo, F) Then
                            Qpk(HNo, F) = Hyd(X, HNo, F)
                            Tpk(HNo, F) = X * Dur
                        End If
                    Next

                    '--- Set center of mass value
                    CalcCenterOfMass(HNo)
                Else
                    Vol(HNo, F) = 0 : Qpk(HNo, F) = 0 : Tpk(HNo, F) = 0
                    CenterOfMass(HNo, F, 0) = 0 : CenterOfMass(HNo, F, 1) = 0
                    For X = 0 To Pts
                        Hyd(X, HNo, F) = 0
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Computes two figures per active frequency, both summed from step 1 and ending at the first
    ''' step past the peak time whose flow is under 1% of Qpk. Index 0 is Σ q·t / Σ q, a
    ''' flow-weighted time in minutes; index 1 is Σ q·t / Σ t, a time-weighted flow. Each call
    ''' redoes every active frequency from the current Hyd, Qpk and Tpk of HydNo.
    ''' </summary>
    Public Sub CalcCenterOfMass(ByVal HydNo As Integer)
        Dim XTotal, YTotal, CurrentY, TestVar As Single
        ' TestVar is a Single used as the frequency counter, so each array access converts it with
        ' CInt.
        For TestVar = 1 To Idf
            If ActiveP(CInt(TestVar)) Then
                XTotal = 0 : YTotal = 0 'Reset the center of mass variables

                'Find Center of Mass for the 1st half of the hydrograph

                For X = 1 To Pts
                    CurrentY = X
                    If (Hyd(X, HydNo, CInt(TestVar)) < (0.01 * Qpk(HydNo, CInt(TestVar))) And (CurrentY * Dur) > _
                        Tpk(HydNo, CInt(TestVar))) Then Exit For
                    XTotal = XTotal + Hyd(X, HydNo, CInt(TestVar)) * Dur * X
                    YTotal = YTotal + Hyd(X, HydNo, CInt(TestVar))
                Next

                ' A hydrograph with no flow in the range gets 0 here instead of a division by
                ' zero.
                If YTotal > 0 Then
                    CenterOfMass(HydNo, CInt(TestVar), 0) = XTotal / YTotal
                Else
                    CenterOfMass(HydNo, CInt(TestVar), 0) = 0
                End If

                'Find Center of Mass for the 2nd half of the hydrograph

                XTotal = 0 : YTotal = 0
                For X = 1 To Pts
                    If (Hyd(X, HydNo, CInt(TestVar)) < (0.01 * Qpk(HydNo, CInt(TestVar))) And (X * Dur) > _
                        Tpk(HydNo, CInt(TestVar))) Then Exit For
                    XTotal = XTotal + Hyd(X, HydNo, CInt(TestVar)) * Dur * X
                    YTotal = YTotal + (Dur * X)
                Next

                If YTotal > 0 Then
                    CenterOfMass(HydNo, CInt(TestVar), 1) = XTotal / YTotal
                Else
                    CenterOfMass(HydNo, CInt(TestVar), 1) = 0
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a Malcom hydrograph for each active frequency. The peak R comes from the rational
    ''' form, the volume from the curve-number runoff depth over the area, and the time base from Uq
    ''' = volume / (1.39 R) in seconds. The rise follows R / 2 × (1 − cos(π t / Uq)), reaching R at
    ''' t = Uq, and continues up to 1.25 Uq. After that, 4.34 R e^(−1.3 t / Uq) takes over until it
    ''' drops below 0.001 × SIQFactor.
    ''' </summary>
    Public Sub ComputeMalcomHyd()
        Dim I As Integer

        Try
            Dim K, T, Q, Dt As Single
            Dim Uq As Integer
            Dim R, Tsec, Ordinate As Single
            Dim Lim As Integer
            Dim Convert As Single = 43560.0!
            If GoMetric Then Convert = 10000
            UseWeightedVol(HNo) = False

            For I = 1 To Idf
                If ActiveP(I) Then
                    ' Intensity is taken at Tc rounded to whole minutes, and K = Cf × CN is capped
                    ' at 1, so Qpk = K × i × A × Ku.
                    Intens(HNo, I) = Intensity(I, CInt(Tc(HNo)))
                    K = Cf(I) * CN(HNo)
                    If K > 1 Then K = 1
                    Qpk(HNo, I) = K * Intens(HNo, I) * AR(HNo) * Ku
                    If Qpk(HNo, I) < 0 Then Qpk(HNo, I) = 0

                    For X = 0 To Pts
                        Hyd(X, HNo, I) = 0
                    Next

                    T = ((1000 / MalcomCN(HNo)) - 10)
                    T = T * SIPrecipFactor

                    ' For StormIndex 7 to 12, the IDF-based synthetic storms, the depth is the IDF
                    ' intensity at 60, 120, 180, 360, 720 or 1440 minutes times that many hours.
                    ' Every other storm uses its tabulated Precip depth.
                    Select Case StormIndex
                        Case 7
                            Q = (Intensity(I, 60) * 1.0!)
                        Case 8
                            Q = (Intensity(I, 120) * 2.0!)
                        Case 9
                            Q = (Intensity(I, 180) * 3.0!)
                        Case 10
                            Q = (Intensity(I, 360) * 6.0!)
                        Case 11
                            Q = (Intensity(I, 720) * 12.0!)
                        Case 12
                            Q = (Intensity(I, 1440) * 24.0!)
                        Case Else
                            Q = (Precip(StormIndex, I))
                    End Select

                    R = Qpk(HNo, I)
                    Dt = (Q - 0.2 * T) ^ 2
                    Dt = Dt / (Q + 0.8 * T)        '--- Q is different because we are using precip instead of excess
                    ' Runoff inches / 12 × acres × 43,560 = cubic feet; in metric, millimetres /
                    ' 1000 × hectares × 10,000 = cubic metres.
                    Dt = Dt / InchesPerFt * AR(HNo) * Convert
                    ' Uq is an Integer number of seconds, and Lim = 1.25 Uq ends the cosine rise.
                    ' A zero peak makes the division infinite, so CInt throws and the Catch below
                    ' ends the routine, naming frequency I.
                    Uq = CInt(Dt / (1.39 * R))
                    Lim = CInt(1.25 * Uq)
                    X = -1 : Hyd(0, HNo, I) = 0
                    ' The two curves meet near 1.25 Uq: the cosine gives R / 2 × (1 + 0.707) ≈
                    ' 0.854 R, and the exponential gives 4.34 × e^(−1.625) ≈ 0.855 R.
                    For Tsec = 0 To Lim Step (Dur * 60)
                        Ordinate = R / 2 * (1 - Math.Cos(Math.PI * Tsec / Uq))
                        X = X + 1
                        Hyd(X, HNo, I) = Ordinate
                    Next
                    ' After the rising loop, Tsec holds the first time past Lim, so the recession
                    ' starts one step later without repeating the last rising ordinate. Ordinates
                    ' past step Pts − 1 are not stored.
                    Lim = CInt(Tsec)
                    For Tsec = Lim To ((Pts - 1) * Dur * 60) Step (Dur * 60)
                        Ordinate = 4.34 * R * Math.Exp(-1.3 * (Tsec / Uq))
                        If Ordinate <= (0.001 * SIQFactor) Then Exit For
                        X = X + 1
                        If X <= (Pts - 1) Then Hyd(X, HNo, I) = Ordinate
                    Next
                    Tpk(HNo, I) = CInt(Uq / 60)

                    ' Peak, peak time and volume are taken from the stored ordinates, so they
                    ' reflect the sampled curve rather than exactly R and Uq.
                    Vol(HNo, I) = 0 : Qpk(HNo, I) = 0 : Tpk(HNo, I) = 0
                    For X = 0 To Pts - 1
                        Vol(HNo, I) = Vol(HNo, I) + (Hyd(X, HNo, I) * Dur * 60)
                        If Hyd(X, HNo, I) > Qpk(HNo, I) Then
                            Qpk(HNo, I) = Hyd(X, HNo, I)
                            Tpk(HNo, I) = X * Dur
                        End If
                    Next
                    CalcCenterOfMass(HNo)
                Else
                    Intens(HNo, I) = 0
                    Qpk(HNo, I) = 0
                    For X = 0 To Pts
                        Hyd(X, HNo, I) = 0
                    Next
                    Vol(HNo, I) = 0 : Tpk(HNo, I) = 0
                    CenterOfMass(HNo, I, 0) = 0 : CenterOfMass(HNo, I, 1) = 0
                End If
            Next
        Catch
            Msg = "There was an error computing the Malcom hydrograph during the " & GetReturnPeriod(I) & "-yr return period."
            MessageBox.Show(Msg, "Calculation Interruption", MessageBoxButton.OK, MessageBoxImage.Error)
            BatchRun = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds a rational triangle for each active frequency, with Qpk = K × i × A × Ku at Tc, a
    ''' rise over ALF × Tc minutes and a fall over RLF × Tc minutes. The shape is drawn at one index
    ''' per minute, one vertex at a time, and each vertex is joined back to the previous one by a
    ''' straight line.
    ''' </summary>
    Public Sub ComputeRatHyd()
        Dim Q As Integer
        Dim LimbFrac, Slope, K As Single
        Dim J As Integer

        For Q = 1 To Idf
            If ActiveP(Q) Then
                Intens(HNo, Q) = Intensity(Q, CInt(Tc(HNo)))
                K = Cf(Q) * CN(HNo)
                If K > 1 Then K = 1
                Qpk(HNo, Q) = K * Intens(HNo, Q) * AR(HNo) * Ku
                If Qpk(HNo, Q) < 0 Then Qpk(HNo, Q) = 0
                For X = 0 To Pts
                    Hyd(X, HNo, Q) = 0
                Next
                Tpk(HNo, Q) = CInt(ALF(HNo) * Tc(HNo))

                ' With Tc 20, ALF 1 and RLF 1.5, the loop visits minute 20 (Y = 1, where UE gives
                ' Qp) and minute 50 (Y = 2, where UE gives 0). Minutes 1 to 19 climb by Qp / 20
                ' from Hyd(0) = 0, and minutes 21 to 49 fall by Qp / 30.
                Y = 0 : J = 0
                For X = CInt(ALF(HNo) * Tc(HNo)) To CInt(Fix((ALF(HNo) + RLF(HNo)) * Tc(HNo))) Step CInt(Fix(RLF(HNo) * Tc(HNo)))
                    Y = Y + 1
                    If Y = 1 Then
                        LimbFrac = ALF(HNo)
                    Else
                        LimbFrac = RLF(HNo)
                    End If
                    Hyd(X, HNo, Q) = UE(Y) * Qpk(HNo, Q)
                    Slope = (Hyd(X, HNo, Q) - Hyd(CInt(X - Fix(LimbFrac * Tc(HNo))), HNo, Q)) / _
                        Fix(Tc(HNo) * LimbFrac)
                    For J = CInt(X - Fix(Tc(HNo) * LimbFrac) + 1) To X - 1
                        Hyd(J, HNo, Q) = Hyd(J - 1, HNo, Q) + Slope
                    Next
                Next
                ' For a step other than one minute, the per-minute shape is resampled in place:
                ' index X takes minute X × Dur, so with Dur 2, index 10 holds the minute-20 peak.
                ' Because each read is at or ahead of X, the in-place copy never reads a value it
                ' has already changed.
                If Dur <> 1 Then
                    For X = 1 To CInt(Fix((ALF(HNo) + RLF(HNo)) * Tc(HNo)))
                        Hyd(X, HNo, Q) = Hyd(X * Dur, HNo, Q)
                    Next
                End If

                ' Volume is the triangle's area, Tc × Qp × (ALF + RLF) / 2 in flow-minutes, times
                ' 60 for seconds; for example, Tc 20, ALF 1 and RLF 1.5 give 1500 × Qp.
                Vol(HNo, Q) = Tc(HNo) * Qpk(HNo, Q) * (ALF(HNo) + RLF(HNo)) / 2
                Vol(HNo, Q) = Vol(HNo, Q) * 60

                '--- Set center of mass value
                CalcCenterOfMass(HNo)
            Else
                Intens(HNo, Q) = 0
                Qpk(HNo, Q) = 0
                For X = 0 To Pts
                    Hyd(X, HNo, Q) = 0
                Next
                Vol(HNo, Q) = 0 : Tpk(HNo, Q) = 0
                CenterOfMass(HNo, Q, 0) = 0 : CenterOfMass(HNo, Q, 1) = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a modified rational trapezoid for each active frequency. The storm duration Tc ×
    ''' MRSDF sets the intensity; flow rises over Tc to Qpk, holds until the end of the storm
    ''' duration, and falls over another Tc. MRSDF normally comes from PreModRat. Any exception for
    ''' a frequency shows a message and zeroes that frequency's results before the loop moves to the
    ''' next one.
    ''' </summary>
    Public Sub ComputeModRatHyd()
        Dim Slope, LSV As Single
        Dim Q As Integer
        Dim StormDur, AddFac As Single
        For Q = 1 To Idf
            Try
                If ActiveP(Q) Then
                    StormDur = Tc(HNo) * MRSDF(HNo, Q)
                    Intens(HNo, Q) = Intensity(Q, CInt(StormDur))
                    AddFac = Cf(Q) * CN(HNo)
                    If AddFac > 1 Then AddFac = 1
                    Qpk(HNo, Q) = AddFac * Intens(HNo, Q) * AR(HNo) * Ku
                    If Qpk(HNo, Q) < 0 Then Qpk(HNo, Q) = 0
                    For X = 0 To Pts
                        Hyd(X, HNo, Q) = 0
                    Next
                    Tpk(HNo, Q) = CInt(Tc(HNo))
                    Y = 0
                    ' Tc 10 and MRSDF 2 give StormDur 20, with vertices at minute 10 (the peak)
                    ' and minute 30 (zero). The shape therefore rises from 0 to 10, holds from 10
                    ' to 20 and falls from 20 to 30.
                    For X = CInt(Tc(HNo)) To CInt(Fix((1 + MRSDF(HNo, Q)) * Tc(HNo))) Step CInt(Fix(StormDur))
                        Y = Y + 1
                        Hyd(X, HNo, Q) = UE(Y) * Qpk(HNo, Q)
                        Slope = (Hyd(X, HNo, Q) - Hyd(CInt(X - Fix(Tc(HNo))), HNo, Q)) / _
                            Fix(Tc(HNo))
                        For LSV = X - Fix(Tc(HNo)) + 1 To X - 1
                            Hyd(CInt(LSV), HNo, Q) = Hyd(CInt(LSV - 1), HNo, Q) + Slope
                        Next
                        ' The flat top has to be written during Y = 1, because the falling limb at
                        ' Y = 2 takes its slope from Hyd(X − Tc), which is the last minute of the
                        ' flat top.
                        If Y = 1 Then
                            For LSV = Tc(HNo) To StormDur
                                Hyd(CInt(LSV), HNo, Q) = Qpk(HNo, Q)
                            Next
                        End If
                    Next
                    If Dur <> 1 Then
                        For X = 1 To CInt(Fix((1 + MRSDF(HNo, Q)) * Tc(HNo)))
                            Hyd(X, HNo, Q) = Hyd(X * Dur, HNo, Q)
                        Next
                    End If
                    ' This equals the trapezoid's area, ((Tc + StormDur) + (StormDur − Tc)) / 2 ×
                    ' Qp = StormDur × Qp, in flow-minutes, times 60 for seconds.
                    Vol(HNo, Q) = StormDur * (Qpk(HNo, Q)) * 60
                    '--- Set center of mass value
                    CalcCenterOfMass(HNo)
                Else
                    Intens(HNo, Q) = 0
                    Qpk(HNo, Q) = 0
                    For X = 0 To Pts
                        Hyd(X, HNo, Q) = 0
                    Next
                    Vol(HNo, Q) = 0 : Tpk(HNo, Q) = 0
                    CenterOfMass(HNo, Q, 0) = 0 : CenterOfMass(HNo, Q, 1) = 0
                End If
            Catch
                Msg = "An error occurred during calculation for the " & GetReturnPeriod(Q).ToString & "-yr return period."
                Msg += ControlChars.Cr & ControlChars.Cr & "Please check your inputs. Q Target cannot exceed Q Peak."
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                MRQT(HNo, Q) = 0
                Intens(HNo, Q) = 0
                Qpk(HNo, Q) = 0
                Vol(HNo, Q) = 0
                Tpk(HNo, Q) = 0
                CenterOfMass(HNo, Q, 0) = 0
                CenterOfMass(HNo, Q, 1) = 0
            End Try
        Next
    End Sub

    ''' <summary>
    ''' For each active frequency with a target above 0, searches for the storm duration factor. It
    ''' tries 1.1, 1.2 and so on up to 100, builds the trapezoid each time, asks QuickStorEstimate
    ''' for the storage, records each trial, and keeps the factor with the largest storage. The
    ''' search ends once the peak falls below the target.
    ''' </summary>
    Public Sub PreModRat()
        Dim Q As Integer
        Dim LVol, SD, StormDur, Slope, SS As Single
        Dim ModRatPtsOff As Integer = 0
        Dim CurIntensity As Single = 0.0!
        Dim J As Integer

        '--- Initialize Data for Modified Rational and Storage Indication Methods
        For Q = 1 To Idf
            ' Every trial slot from 0 to MaxMod is cleared for HNo first, so trials from an
            ' earlier, longer search do not remain.
            ModRatPts(HNo, Q) = 0
            For Y = 0 To MaxMod
                For X = 1 To 8
                    ModRatHyd(X, HNo, Q, Y) = 0
                Next
                ModRatStmDur(HNo, Q, Y) = 0
                ModRatIntens(HNo, Q, Y) = 0
                ModRatQp(HNo, Q, Y) = 0
                ModRatVol(HNo, Q, Y) = 0
                ModRatReqStor(HNo, Q, Y) = 0
            Next
        Next

        For Q = 1 To Idf
            ModRatPtsOff = 0
            If ActiveP(Q) And MRQT(HNo, Q) > 0 Then
                LVol = 0
                SS = 0.1!
                MRSDF(HNo, Q) = 1.0!
                ' The trial factor is held in MRSDF(HNo, Q) itself, so StormDur and the stored
                ' tables read it on each pass. Once the trials pass MaxMod, the last slot is
                ' reused.
                For MRSDF(HNo, Q) = MRSDF(HNo, Q) + SS To 100 Step SS
                    ModRatPtsOff = ModRatPtsOff + 1
                    If ModRatPtsOff > MaxMod Then ModRatPtsOff = MaxMod
                    StormDur = Tc(HNo) * MRSDF(HNo, Q)
                    CurIntensity = Intensity(Q, CInt(StormDur))
                    Qpk(HNo, Q) = CN(HNo) * CurIntensity * AR(HNo) * Ku * Cf(Q)
                    If Qpk(HNo, Q) < 0 Then Qpk(HNo, Q) = 0
                    For X = 0 To Pts
                        Hyd(X, HNo, Q) = 0
                    Next
                    Tpk(HNo, Q) = CInt(Tc(HNo))
                    Y = 0
                    For X = CInt(Tc(HNo)) To CInt(Fix((1 + MRSDF(HNo, Q)) * Tc(HNo))) Step CInt(Fix(StormDur))
                        ' A vertex beyond Pts means the storm no longer fits the arrays. The
                        ' message is shown, this frequency's results are zeroed and the whole
                        ' routine ends, leaving later frequencies unsearched.
                        If X > Pts Then
                            Msg = "Unable to complete this calculation for the " & GetReturnPeriod(Q).ToString & "-yr return period."
                            Msg += ControlChars.Cr & ControlChars.Cr & "Storm duration exceeded limit. Q Target may be too low."
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            MRQT(HNo, Q) = 0
                            Intens(HNo, Q) = 0
                            Qpk(HNo, Q) = 0
                            Vol(HNo, Q) = 0
                            Tpk(HNo, Q) = 0
                            CenterOfMass(HNo, Q, 0) = 0
                            CenterOfMass(HNo, Q, 1) = 0
                            MRSDF(HNo, Q) = 0
                            MRStor(HNo, Q) = 0
                            BatchRun = False : Exit Sub
                        End If
                        Y = Y + 1
                        Hyd(X, HNo, Q) = UE(Y) * Qpk(HNo, Q)
                        Slope = (Hyd(X, HNo, Q) - Hyd(CInt(X - Fix(Tc(HNo))), HNo, Q)) / _
                            Fix(Tc(HNo))
                        For J = CInt(X - Fix(Tc(HNo)) + 1) To X - 1
                            Hyd(J, HNo, Q) = Hyd(J - 1, HNo, Q) + Slope
                        Next
                        If Y = 1 Then
                            ' At the first vertex the flat top is filled from Tc to the storm
                            ' duration, as in ComputeModRatHyd.
                            For J = CInt(Tc(HNo)) To CInt(StormDur)
                                Hyd(J, HNo, Q) = Qpk(HNo, Q)
                            Next
                        End If
                    Next
                    ' Vol, Qpk and Tpk must be set before the storage estimate, because
                    ' QuickStorEstimate reads them, together with Hyd and MRQT for HNo, and leaves
                    ' its answer in EstStor.
                    Vol(HNo, Q) = (StormDur) * (Qpk(HNo, Q)) * 60

                    '*--- Call to Storage Estimator model.........................................
                    QuickStorEstimate(HNo, Q)

                    '--- Save Array values used in Modified Rational summary table...............
                    ModRatHyd(1, HNo, Q, ModRatPtsOff) = 0
                    ModRatHyd(2, HNo, Q, ModRatPtsOff) = 0
                    ModRatHyd(3, HNo, Q, ModRatPtsOff) = Tc(HNo)
                    ModRatHyd(4, HNo, Q, ModRatPtsOff) = Qpk(HNo, Q)
                    ModRatHyd(5, HNo, Q, ModRatPtsOff) = Fix(StormDur) 'storm duration, time = tc
                    ModRatHyd(6, HNo, Q, ModRatPtsOff) = Qpk(HNo, Q)
                    ModRatHyd(7, HNo, Q, ModRatPtsOff) = Tc(HNo) + Fix(StormDur)
                    ModRatHyd(8, HNo, Q, ModRatPtsOff) = 0
                    ModRatStmDur(HNo, Q, ModRatPtsOff) = MRSDF(HNo, Q)
                    ModRatIntens(HNo, Q, ModRatPtsOff) = CurIntensity
                    ModRatQp(HNo, Q, ModRatPtsOff) = Qpk(HNo, Q)
                    ModRatVol(HNo, Q, ModRatPtsOff) = Vol(HNo, Q)
                    ModRatReqStor(HNo, Q, ModRatPtsOff) = EstStor
                    ' Only a strictly larger storage replaces the current best, so among equal
                    ' results the earlier, shorter trial is kept.
                    If EstStor > LVol Then
                        LVol = EstStor : SD = MRSDF(HNo, Q)
                        ModRatPts(HNo, Q) = ModRatPtsOff
                    End If

                    '--- break if the modified Qp is less than the target
                    If Qpk(HNo, Q) < MRQT(HNo, Q) Then Exit For
                Next

                ' The best factor and its storage are left in MRSDF and MRStor.
                MRSDF(HNo, Q) = SD
                MRStor(HNo, Q) = LVol
                ModRatPts(HNo, Q) = ModRatPts(HNo, Q) + 5
                If ModRatPts(HNo, Q) > MaxMod Then ModRatPts(HNo, Q) = MaxMod
            Else
                ' Without an active frequency and a target, the factor is kept at 1 or more and no
                ' storage is reported.
                If MRSDF(HNo, Q) < 1 Then MRSDF(HNo, Q) = 1
                MRStor(HNo, Q) = 0 '--- not generally the case
            End If
        Next
    End Sub

    ''' <summary>
    ''' Estimates storage for a hydrograph against its target outflow MRQT. It finds where the
    ''' falling limb crosses the target and writes a copy, scaled by target / peak and shifted to
    ''' that crossing, into scratch hydrograph 0. It then finds when the inflow ends and subtracts a
    ''' triangle of that length and the target height from the inflow volume.
    ''' </summary>
    Public Sub QuickStorEstimate(ByVal Inflow As Integer, ByVal RFindex As Integer)
        Dim DeltaA, DeltaB, Ratio As Single
        Dim K, TIndex, NewInTpk As Integer
        ' A "Mod Rational" hydrograph built by PreModRat has one index per minute, so its
        ' index-to-minute factor is 1; every other type uses Dur.
        Select Case HydType(Inflow)
            Case "Mod Rational"
                TIndex = 1
            Case Else
                TIndex = Dur
        End Select

        '--- Find maximum intersection with Target Pond Elevation
        For X = 0 To Pts - 1
            K = X * TIndex
            If Hyd(X, Inflow, RFindex) <= MRQT(Inflow, RFindex) And K >= Tpk(Inflow, RFindex) Then Exit For
        Next

        DeltaA = Math.Abs(MRQT(Inflow, RFindex) - Hyd(X, Inflow, RFindex))
        DeltaB = Math.Abs(MRQT(Inflow, RFindex) - Hyd(X - 1, Inflow, RFindex))
        If DeltaA > DeltaB Then X = X - 1 : K = X * TIndex

        '--- Scale hydrograph ordinates of modified hydrograph by Target Flow Attenuation Parameter
        Ratio = (MRQT(Inflow, RFindex) / Qpk(Inflow, RFindex))
        ' Example of the shift: a crossing at minute 24 with Tpk 10 and TIndex 1 moves the scaled
        ' copy 14 steps later.
        NewInTpk = CInt((K - Tpk(Inflow, RFindex)) / TIndex)

        For X = 0 To Pts
            Hyd(X, 0, RFindex) = 0
        Next
        For X = 0 To Pts - NewInTpk
            Hyd(X + NewInTpk, 0, RFindex) = Hyd(X, Inflow, RFindex) * Ratio
        Next

        '---  Now we should find duration to decline to zero
        For X = CInt(Tpk(Inflow, RFindex) / TIndex) To Pts
            If Hyd(X, Inflow, RFindex) = 0 Then Exit For
        Next
        ' Counting from the peak, the first zero ordinate marks the end of inflow, and EstStor =
        ' Vol − 0.5 × (that time in seconds) × target. For example, Vol 36,000, target 10 and a
        ' zero at minute 30 give 36,000 − 0.5 × 1800 × 10 = 27,000.
        EstStor = (X * TIndex * 60) * MRQT(Inflow, RFindex) * 0.5
        EstStor = Vol(Inflow, RFindex) - EstStor

    End Sub

    ''' <summary>
    ''' Builds a combination hydrograph. For each active frequency it zeroes HNo and adds every
    ''' lower-numbered hydrograph flagged in ComboSel, step by step over 0 to Pts − 1, then finds
    ''' the volume, peak and center of mass of the sum.
    ''' </summary>
    Public Sub AddHydrographs()
        Dim Q As Integer, PreArea As Single

        For Q = 1 To Idf
            If ActiveP(Q) Then
                For X = 0 To Pts : Hyd(X, HNo, Q) = 0 : Next '--- Zero out hydrograph ordinates
                ' Only members numbered below HNo are summed, even if a higher-numbered one is
                ' flagged.
                For Y = 1 To HNo - 1  '--- Add selected hydrographs
                    If ComboSel(HNo, Y) Then
                        For X = 0 To Pts - 1
                            Hyd(X, HNo, Q) = Hyd(X, HNo, Q) + Hyd(X, Y, Q)
                        Next
                    End If
                Next

                Vol(HNo, Q) = 0 : Qpk(HNo, Q) = 0 : Tpk(HNo, Q) = 0
                For X = 0 To Pts - 1
                    Vol(HNo, Q) = Vol(HNo, Q) + (Hyd(X, HNo, Q) * Dur * 60)
                    If Hyd(X, HNo, Q) > Qpk(HNo, Q) Then
                        Qpk(HNo, Q) = Hyd(X, HNo, Q)
                        Tpk(HNo, Q) = X * Dur
                    End If
                Next

                '--- Center of mass here.
                CalcCenterOfMass(HNo)
            Else
                Intens(HNo, Q) = 0
                Qpk(HNo, Q) = 0
                For X = 0 To Pts
                    Hyd(X, HNo, Q) = 0
                Next
                Vol(HNo, Q) = 0
                CenterOfMass(HNo, Q, 0) = 0 : CenterOfMass(HNo, Q, 1) = 0
                Tpk(HNo, Q) = 0
            End If
        Next
        '--- Add up the areas and cn to populate hydrology values for the composite
        PreArea = 0
        ' Area is summed only from members whose type is exactly "NRCS Runoff", "Rational", "Mod
        ' Rational" or "Malcom"; other members add flow but no area. For example, a combo of a
        ' 5-acre Rational hydrograph and a reach gets AR = 5.
        For Y = 1 To HNo - 1  '--- Add selected hydrographs
            If ComboSel(HNo, Y) And (HydType(Y) = "NRCS Runoff" Or HydType(Y) = "Rational" Or HydType(Y) = "Mod Rational" Or HydType(Y) = "Malcom") Then
                PreArea = PreArea + AR(Y)
            End If
        Next
        AR(HNo) = PreArea
    End Sub

    ''' <summary>
    ''' Builds the single routing coefficient Rcf for ComputeReach from the inflow's peak and
    ''' volume. It picks a reference flow and turns it into a flow area and a velocity, then a
    ''' travel time G = Cl / (ReachM × V). Finally Rcf = 2Δt / (2G + Δt), with Δt = Dur × 60
    ''' seconds.
    ''' </summary>
    Public Sub PreReach()
        Dim I As Integer

        Try
            Dim A, R, Q, FlowArea, G As Single

            '--- Setting pre-reach values
            For I = 1 To Idf
                If ActiveP(I) And Vol(InflowA(HNo), I) > 0 Then
                    ' R compares the inflow peak with the flow given by the volume relation. When
                    ' R is above 1 on a non-circular reach, the smaller volume-based flow A ×
                    ' Vol^M is used; otherwise the peak itself is used.
                    A = ReachX(HNo) / Cl(HNo) ^ ReachM(HNo)
                    R = Qpk(InflowA(HNo), I) / (ReachX(HNo) * Vol(InflowA(HNo), I) ^ ReachM(HNo))
                    R = (R * (Cl(HNo) ^ ReachM(HNo)))
                    If R > 1 And ReachType(HNo) <> "Circular" Then
                        Q = A * Vol(InflowA(HNo), I) ^ ReachM(HNo)
                    Else
                        Q = Qpk(InflowA(HNo), I)
                    End If

                    If ReachType(HNo) = "Circular" Then
                        ' A circular reach takes the full area of a circle of diameter Hyl, π / 4
                        ' × Hyl².
                        FlowArea = 0.785398 * Hyl(HNo) ^ 2
                    Else
                        FlowArea = (Q / ReachX(HNo)) ^ (1 / ReachM(HNo))
                    End If

                    AveVelocity(HNo, I) = Q / FlowArea
                    G = Cl(HNo) / (ReachM(HNo) * AveVelocity(HNo, I))
                    ' Dur 2 gives Δt = 120 s, so with G = 300 s, Rcf = 240 / 720 = 0.333. Inactive
                    ' frequencies and empty inflows get 0.
                    Rcf(HNo, I) = (2 * Dur * 60) / ((2 * G) + (Dur * 60))
                Else
                    Rcf(HNo, I) = 0
                End If
            Next
            For I = 1 To Idf
                If ActiveP(I) = True Then Exit For
            Next
        Catch
            Msg = "There was an error with the channel reach inflow hydrograph, " & GetReturnPeriod(I) & " -yr"
            MessageBox.Show(Msg, "Reach Calculation Interruption", MessageBoxButton.OK, MessageBoxImage.Error)
            BatchRun = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds the three routing coefficients for ComputeReachMC from the same reference flow as
    ''' PreReach, plus the section's top width and the bed slope. The frequencies run from Idf down
    ''' to 1; each one is independent, so the order does not affect the results.
    ''' </summary>
    Public Sub PreReachMC()
        Dim I As Integer
        Dim Th As Single

        Try
            Dim A, R, Q, FlowArea, G, YY, T, Z, TrapArea As Single

            '--- Setting pre-reach values
            For I = Idf To 1 Step -1
                If ActiveP(I) And Vol(InflowA(HNo), I) > 0 Then
                    A = ReachX(HNo) / Cl(HNo) ^ ReachM(HNo)
                    R = Qpk(InflowA(HNo), I) / (ReachX(HNo) * Vol(InflowA(HNo), I) ^ ReachM(HNo))
                    R = (R * (Cl(HNo) ^ ReachM(HNo)))
                    If R > 1 And ReachType(HNo) <> "Circular" Then
                        Q = A * Vol(InflowA(HNo), I) ^ ReachM(HNo)
                    Else
                        Q = Qpk(InflowA(HNo), I)
                    End If

                    FlowArea = (Q / ReachX(HNo)) ^ (1 / ReachM(HNo))
                    AveVelocity(HNo, I) = Q / FlowArea

                    Select Case ReachType(HNo)
                        Case "Triangular"
                            T = (FlowArea / Cv(HNo)) ^ 0.5
                            Th = Cv(HNo) * 2 * T
                        Case "Trapezoidal"
                            T = 0.01!
                            ' The trapezoid depth is found by stepping T in increments of 0.01
                            ' until Cv T² + Hyl T reaches the flow area, giving up once T passes
                            ' 100.
                            Do
                                TrapArea = Cv(HNo) * T ^ 2 + Hyl(HNo) * T
                                If TrapArea >= FlowArea Then Exit Do
                                T = T + 0.01!
                            Loop Until T > 100
                            Th = Cv(HNo) * 2 * T + Hyl(HNo)
                        Case "Rectangular"
                            Th = Hyl(HNo)
                        Case Else
                            ' Circular and known x/m sections have no top width here (the reach
                            ' input refuses them for this method), so the run stops.
                            MessageBox.Show(ReachType(HNo) & " section is not applicable to Muskingum-Cunge method", "Reach Calculation Interruption", MessageBoxButton.OK, MessageBoxImage.Error)
                            BatchRun = False
                            Exit Sub
                    End Select

                    G = Cl(HNo) / (ReachM(HNo) * AveVelocity(HNo, I))
                    ' YY = 0.5 × (1 − Q / (Th × S × ReachM × V × Cl)), where S is the bed slope as
                    ' a fraction.
                    YY = Q / Th / ((BS(HNo) * 0.01) * ReachM(HNo) * AveVelocity(HNo, I) * Cl(HNo))
                    YY = 1 - YY
                    YY = 0.5 * YY
                    ' Z = G(1 − YY) + Δt/2, and C1 + C2 + C3 works out to 1. For example, Δt 120,
                    ' G 300 and YY 0.3 give Z = 270, C1 = −30 / 270 = −0.111, C2 = 150 / 270 =
                    ' 0.556 and C3 = 150 / 270 = 0.556.
                    Z = G * (1 - YY) + 0.5 * Dur * 60
                    'C1
                    ReachC1(HNo, I) = (0.5 * Dur * 60 - G * YY) / Z
                    'C2
                    ReachC2(HNo, I) = (0.5 * Dur * 60 + G * YY) / Z
                    'C3
                    ReachC3(HNo, I) = (G * (1 - YY) - 0.5 * Dur * 60) / Z
                Else

                    ReachC1(HNo, I) = 0
                    ReachC2(HNo, I) = 0
                    ReachC3(HNo, I) = 0
                End If
            Next
            For I = 1 To Idf
                If ActiveP(I) = True Then Exit For
            Next
        Catch
            Msg = "There was an error with the channel reach inflow hydrograph, " & GetReturnPeriod(I) & " -yr"
            MessageBox.Show(Msg, "Reach Calculation Interruption", MessageBoxButton.OK, MessageBoxImage.Error)
            BatchRun = False
        End Try
    End Sub

    ''' <summary>
    ''' Routes a reach with a single coefficient. For each active frequency it copies the inflow
    ''' into HNo, then replaces it step by step with (1 − Rcf) × previous output + Rcf × previous
    ''' inflow. PreReach must have set Rcf first; a zero Rcf holds the output at its step-0 value.
    ''' </summary>
    Public Sub ComputeReach()
        Dim I As Integer
        Dim Q As Single
        Dim SecOrdi, FirstOrdi As Single

        For I = 1 To Idf

            ' Every frequency is cleared first, active or not, so a reach never keeps ordinates
            ' from an earlier run.
            For X = 0 To Pts
                Hyd(X, HNo, I) = 0
            Next
            Vol(HNo, I) = 0 : Tpk(HNo, I) = 0
            CenterOfMass(HNo, I, 0) = 0 : CenterOfMass(HNo, I, 1) = 0
            If ActiveP(I) Then
                Hyd(1, HNo, I) = 0
                For X = 0 To Pts - 1
                    Hyd(X, HNo, I) = Hyd(X, InflowA(HNo), I)
                Next
                ' SecOrdi and FirstOrdi carry the inflow value one step behind the in-place
                ' overwrite: step 1 uses inflow 1, and each later step X uses inflow X − 1. With
                ' Rcf 0.333 and inflow 0, 30, 60, the outputs are 0, 10 and 16.7, then 31.1 at
                ' step 3.
                SecOrdi = Hyd(1, HNo, I)

                For X = 1 To Pts - 1
                    Q = X
                    FirstOrdi = SecOrdi
                    SecOrdi = Hyd(X, HNo, I)
                    Hyd(X, HNo, I) = (1 - Rcf(HNo, I)) * Hyd(X - 1, HNo, I) + Rcf(HNo, I) * FirstOrdi
                    ' After the inflow's peak time, any output below 0.01 × SIQFactor is cut to 0,
                    ' which trims the routed tail.
                    If Hyd(X, HNo, I) < (0.01 * SIQFactor) And Q * Dur > Tpk(InflowA(HNo), I) Then Hyd(X, HNo, I) = 0
                Next
                '--- Have recent values for Qpk, Tpk, Vol, C.O.M
                Vol(HNo, I) = 0 : Qpk(HNo, I) = 0 : Tpk(HNo, I) = 0
                For X = 0 To Pts - 1
                    Vol(HNo, I) = Vol(HNo, I) + (Hyd(X, HNo, I) * Dur * 60)
                    If Hyd(X, HNo, I) > Qpk(HNo, I) Then
                        Qpk(HNo, I) = Hyd(X, HNo, I)
                        Tpk(HNo, I) = X * Dur
                    End If
                Next
                '--- Set center of mass value
                CalcCenterOfMass(HNo)
            Else
                Rcf(HNo, I) = 0
                Qpk(HNo, I) = 0
                For X = 0 To Pts
                    Hyd(X, HNo, I) = 0
                Next
                Vol(HNo, I) = 0 : Tpk(HNo, I) = 0
                CenterOfMass(HNo, I, 0) = 0 : CenterOfMass(HNo, I, 1) = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Routes a reach with three coefficients for each active frequency: output X = C1 × inflow X +
    ''' C2 × inflow (X − 1) + C3 × output (X − 1), using PreReachMC's coefficients.
    ''' </summary>
    Public Sub ComputeReachMC()
        Dim I As Integer
        Dim TwoOrdi, SecOrdi, FirstOrdi As Single

        For I = 1 To Idf
            For X = 0 To Pts
                Hyd(X, HNo, I) = 0      '-- Zero out the reach hydrograph.
            Next
            Vol(HNo, I) = 0 : Tpk(HNo, I) = 0
            CenterOfMass(HNo, I, 0) = 0 : CenterOfMass(HNo, I, 1) = 0
            If ActiveP(I) Then
                For X = 1 To Pts
                    TwoOrdi = Hyd(X - 1, InflowA(HNo), I)
                    SecOrdi = Hyd(X, InflowA(HNo), I)    '--- starting ordinate form the native array
                    FirstOrdi = Hyd(X - 1, HNo, I)   '--- new computed array for reach hydrograph
                    ' With the coefficients from the PreReachMC example and inflow 0, 30, 60, step
                    ' 1 gives −3.3, which is clamped to 0, and step 2 gives −0.111 × 60 + 0.556 ×
                    ' 30 = 10.0.
                    Hyd(X, HNo, I) = (ReachC1(HNo, I) * SecOrdi) + (ReachC2(HNo, I) * TwoOrdi) + _
                        (ReachC3(HNo, I) * FirstOrdi)
                    '--- Removes the tail of the channel flood routing hydrograph
                    If Hyd(X, HNo, I) < (0.01 * SIQFactor) And (X * Dur) > Tpk(InflowA(HNo), I) Or Hyd(X, HNo, I) < 0 Then
                        Hyd(X, HNo, I) = 0
                    End If
                Next
                '--- Have recent values for Qpk, Tpk, Vol, C.O.M
                Vol(HNo, I) = 0 : Qpk(HNo, I) = 0 : Tpk(HNo, I) = 0
                For X = 0 To Pts - 1
                    Vol(HNo, I) = Vol(HNo, I) + (Hyd(X, HNo, I) * Dur * 60)
                    If Hyd(X, HNo, I) > Qpk(HNo, I) Then
                        Qpk(HNo, I) = Hyd(X, HNo, I)
                        Tpk(HNo, I) = X * Dur
                    End If
                Next
            Else
                '--- Here we do not have an active frequency
                ReachC1(HNo, I) = 0 : ReachC2(HNo, I) = 0 : ReachC3(HNo, I) = 0
                Qpk(HNo, I) = 0
                For X = 0 To Pts
                    Hyd(X, HNo, I) = 0
                Next
                Vol(HNo, I) = 0 : Tpk(HNo, I) = 0
                CenterOfMass(HNo, I, 0) = 0 : CenterOfMass(HNo, I, 1) = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Splits the inflow hydrograph InflowA(HNo) into HNo and HNo + 1 for each active frequency,
    ''' using the method in DivertMethod(HNo), then recomputes volume, peak and center of mass for
    ''' both. The HNo parameter hides the module field of the same name.
    ''' </summary>
    Public Sub ComputeDivert(ByVal HNo As Integer)
        Dim Q As Integer
        Dim MyDivHyd As Integer = HNo + 1
        Dim HydA As Single, Res As Integer
        Dim Z As Integer
        Dim TempA, TempB, TempC, DepthFrom, DepthTo As Single
        Dim MyRatio As Single
        For Q = 1 To Idf
            If ActiveP(Q) Then
                Select Case DivertMethod(HNo)
                    Case 1 'Diversion of Constant Flow
                        ' Case 1: HNo + 1 gets the inflow above DivertQ and HNo gets the rest.
                        ' Inflow 50 with DivertQ 20 gives 20 and 30, and inflow 15 gives 15 and 0.
                        ' Step 0 is not written in cases 1 and 2.
                        For X = 1 To Pts
                            HydA = Hyd(X, InflowA(HNo), Q) - DivertQ(HNo)
                            If HydA < 0 Then HydA = 0
                            Hyd(X, MyDivHyd, Q) = HydA
                            Hyd(X, HNo, Q) = Hyd(X, InflowA(HNo), Q) - Hyd(X, MyDivHyd, Q)
                        Next
                    Case 2 'Diversion of Fixed Ratio
                        ' Case 2: HNo gets DivertRatio of the inflow and HNo + 1 the remainder;
                        ' for example, ratio 0.25 applied to 40 gives 10 and 30.
                        For X = 1 To Pts
                            HydA = Hyd(X, InflowA(HNo), Q) * DivertRatio(HNo)
                            If HydA < 0 Then HydA = 0
                            Hyd(X, HNo, Q) = HydA
                            Hyd(X, MyDivHyd, Q) = Hyd(X, InflowA(HNo), Q) - Hyd(X, HNo, Q)
                        Next
                    Case 3
                        Vol(HNo, Q) = 0 : Vol(MyDivHyd, Q) = 0
                        For X = 0 To Pts - 1
                            Hyd(X, HNo, Q) = 0
                            Hyd(X, MyDivHyd, Q) = 0
                        Next
                        ' Case 3: HNo takes the whole inflow until its running volume reaches
                        ' DivertVol. The test comes before the addition, so the step that crosses
                        ' the limit still goes to HNo, and from the next step on HNo + 1 takes
                        ' everything.
                        For X = 0 To Pts - 1
                            If Vol(HNo, Q) < DivertVol(HNo) Then
                                Vol(HNo, Q) = Vol(HNo, Q) + (Hyd(X, InflowA(HNo), Q) * Dur * 60)
                                Hyd(X, HNo, Q) = Hyd(X, InflowA(HNo), Q)
                            Else
                                Hyd(X, MyDivHyd, Q) = Hyd(X, InflowA(HNo), Q) - Hyd(X, HNo, Q)
                                Vol(MyDivHyd, Q) = Vol(MyDivHyd, Q) + (Hyd(X, InflowA(HNo), Q) * Dur * 60)
                            End If
                        Next
                    Case 4
                        ' Case 4 reads the rating of the pond fed by the inflow hydrograph, taking
                        ' the pond number from LowerRn when PondConnect is set and from Rn
                        ' otherwise. The pond's total discharge, less exfiltration when
                        ' ExtractExfilOutflow is set, is copied into pond slot 0 of Dis as scratch
                        ' space.
                        If PondConnect(InflowA(HNo)) Then
                            Res = LowerRn(InflowA(HNo))
                        Else
                            Res = Rn(InflowA(HNo))
                        End If

                        For Z = 1 To PondPts
                            If ExtractExfilOutflow(Res) Then
                                Dis(Z, 0) = Dis(Z, Res) - QExfil(Z, Res)
                            Else
                                Dis(Z, 0) = Dis(Z, Res)
                            End If
                        Next

                        For X = 0 To Pts

                            ' Each inflow ordinate is treated as a total discharge. The stage is
                            ' interpolated on the (Dis, Stag) table, and then the chosen
                            ' structure's own flow at that stage is interpolated. That flow goes
                            ' to HNo and the rest of the inflow to HNo + 1.
                            DepthFrom = Hyd(X, InflowA(HNo), Q)

                            '--- Find the pond stage for the inflow
                            For Z = 1 To PondPts
                                If Dis(Z, 0) >= DepthFrom Then Exit For
                            Next
                            ' If no point reaches the inflow, Z is held at PondPts and the last
                            ' segment is extended. For example, Dis 10 and 20 at stages 1.0 and
                            ' 1.5 with inflow 14 give a stage of 1.0 + 0.5 / 10 × 4 = 1.2.
                            If Z > PondPts Then Z = PondPts
                            TempA = Dis(Z, 0) - Dis(Z - 1, 0)
                            TempC = Stag(Z, Res) - Stag(Z - 1, Res)
                            MyRatio = DepthFrom - Dis(Z - 1, 0)
                            ' A flat segment, where both discharges are equal, gives no rise above
                            ' the lower point instead of dividing by zero.
                            If TempA > 0 Then
                                TempB = TempC / TempA * MyRatio
                            Else
                                TempB = 0
                            End If
                            DepthTo = Stag(Z - 1, Res) + TempB

                            '--- Find the structure outflow at that stage
                            For Z = 1 To PondPts
                                If Stag(Z, Res) > DepthTo Then Exit For
                            Next
                            If Z > PondPts Then Z = PondPts
                            TempC = Stag(Z, Res) - Stag(Z - 1, Res)
                            Select Case DivertStruct(HNo)
                                Case 1 To 4
                                    TempA = QCulv(Z, DivertStruct(HNo), Res) - _
                                            QCulv(Z - 1, DivertStruct(HNo), Res)
                                Case 5 To 7
                                    TempA = QWeir(Z, DivertStruct(HNo) - 3, Res) - _
                                            QWeir(Z - 1, DivertStruct(HNo) - 3, Res)
                                Case 8
                                    TempA = KnownQ(Z, Res) - KnownQ(Z - 1, Res)
                                Case 9
                                    TempA = QExfil(Z, Res) - QExfil(Z - 1, Res)
                                Case 10 'New weir outflow
                                    TempA = QCulv(Z, MaxOutlets, Res) - _
                                            QCulv(Z - 1, MaxOutlets, Res)
                            End Select
                            TempB = DepthTo - Stag(Z - 1, Res)
                            If TempC > 0 Then
                                MyRatio = TempB * (TempA / TempC)
                            Else
                                MyRatio = 0
                            End If
                            Select Case DivertStruct(HNo) '--- Divert Flow Output
                                Case 1 To 4
                                    HydA = QCulv(Z - 1, DivertStruct(HNo), Res) + MyRatio
                                Case 5 To 7
                                    HydA = QWeir(Z - 1, DivertStruct(HNo) - 3, Res) + MyRatio
                                Case 8
                                    HydA = KnownQ(Z - 1, Res) + MyRatio
                                Case 9
                                    HydA = QExfil(Z - 1, Res) + MyRatio
                                Case 10
                                    HydA = QCulv(Z - 1, MaxOutlets, Res) + MyRatio

                            End Select
                            If HydA < 0 Then HydA = 0
                            Hyd(X, HNo, Q) = HydA
                            Hyd(X, MyDivHyd, Q) = Hyd(X, InflowA(HNo), Q) - Hyd(X, HNo, Q)
                        Next

                End Select

                '--- Update Vol, Q, C.M
                For Res = HNo To MyDivHyd
                    ' Res is reused here as the hydrograph counter, running over HNo and HNo + 1.
                    Vol(Res, Q) = 0 : Qpk(Res, Q) = 0 : Tpk(Res, Q) = 0
                    CenterOfMass(Res, Q, 0) = 0 : CenterOfMass(Res, Q, 1) = 0
                    For X = 0 To Pts - 1
                        Vol(Res, Q) = Vol(Res, Q) + (Hyd(X, Res, Q) * Dur * 60)
                        If Hyd(X, Res, Q) > Qpk(Res, Q) Then
                            Qpk(Res, Q) = Hyd(X, Res, Q)
                            Tpk(Res, Q) = X * Dur
                        End If
                    Next
                    CalcCenterOfMass(Res)
                Next

            Else
                Intens(HNo, Q) = 0
                Qpk(HNo, Q) = 0
                For X = 0 To Pts
                    Hyd(X, HNo, Q) = 0
                Next
                Vol(HNo, Q) = 0 : Tpk(HNo, Q) = 0
                CenterOfMass(HNo, Q, 0) = 0 : CenterOfMass(HNo, Q, 1) = 0

                Qpk(MyDivHyd, Q) = 0
                For X = 0 To Pts
                    Hyd(X, MyDivHyd, Q) = 0
                Next
                Vol(MyDivHyd, Q) = 0 : Tpk(MyDivHyd, Q) = 0
                CenterOfMass(MyDivHyd, Q, 0) = 0 : CenterOfMass(MyDivHyd, Q, 1) = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Chooses a format pattern by flow size. In metric: 100 and up gives "0", 10 to 100 "0.00", 1
    ''' to 10 "0.000", between 0 and 1 "0.0000", and 0 or less "0.000". In English units: 100 and up
    ''' gives "0.0", 10 to 100 "0.00", and everything else "0.000".
    ''' </summary>
    Public Function FormatQ(ByVal Flow As Single) As String
        If GoMetric Then
            If Flow >= 100 Then Return "0"
            If Flow >= 10 Then Return "0.00"
            If Flow >= 1 Then Return "0.000"
            If Flow > 0 Then Return "0.0000"
            If Flow <= 0 Then Return "0.000"
        Else
            If Flow >= 100 Then Return "0.0"
            If Flow >= 10 Then Return "0.00"
            If Flow <= 0 Then Return "0.000"
        End If
        Return "0.000"
    End Function

    ''' <summary>
    ''' Chooses a pattern by volume. 100 and up gets thousands separators and no decimals. 1 or less
    ''' gets four decimals in metric and three in English units, and up to 10 gets three or two.
    ''' Between 10 and 100 the pattern is "0.0". Negative volumes fall into the 1-or-less case.
    ''' </summary>
    Public Function FormatVol(ByVal Stor As Single) As String

        If GoMetric Then
            If Stor >= 100 Then Return "#,##0"
            If Stor <= 1 Then Return "0.0000"
            If Stor <= 10 Then Return "0.000"
        Else
            If Stor >= 100 Then Return "#,##0"
            If Stor <= 1 Then Return "0.000"
            If Stor <= 10 Then Return "0.00"
        End If
        Return "0.0"
    End Function

    '------------------------------------------------------------------------------------------
    ' PURPOSE: LOAD SAMPLE DEFAULT IDF DATA
    '------------------------------------------------------------------------------------------
    Public Sub LoadDefaultIDFData()

        ' Loads sample curves for all eight frequencies, with 2, 5 and 8 active. Frequencies 1 and
        ' 3 have all-zero coefficients, so Intensity returns 0 for them. B and the tabulated
        ' intensities are scaled by SIIntensity to give mm/h in metric; D and E are left as they
        ' are, because time is in minutes in both systems. Only the displayed file name is set,
        ' not the path.
        IdfType = "FHA"
        IDFDevMethod = 1 '--- Signifies that the equation is fitted against observed data
        IDFChartTitle = "Sample IDF Curves"
        IdfFilename = "SampleIDF.idf"
        IDFIndex6 = 25
        IDFIndex7 = 50
        IDFIndex8 = 100

        ActiveP(1) = False
        Cf(1) = 1.0
        CoeffB(1) = 0.0000 * SIIntensity
        CoeffD(1) = 0.0
        CoeffE(1) = 0
        CoeffF(1) = 0

        ActiveP(2) = True
        Cf(2) = 1.0
        CoeffB(2) = 58.12145 * SIIntensity
        CoeffD(2) = 10.3
        CoeffE(2) = 0.8106123
        CoeffF(2) = 0

        ActiveP(3) = False
        Cf(3) = 1.0
        CoeffB(3) = 0.0000 * SIIntensity
        CoeffD(3) = 0.0
        CoeffE(3) = 0
        CoeffF(3) = 0

        ActiveP(4) = False
        Cf(4) = 1.0
        CoeffB(4) = 57.14459 * SIIntensity
        CoeffD(4) = 10.3
        CoeffE(4) = 0.754244
        CoeffF(4) = 0

        ActiveP(5) = True
        Cf(5) = 1.0
        CoeffB(5) = 58.87803 * SIIntensity
        CoeffD(5) = 10.3
        CoeffE(5) = 0.7302822
        CoeffF(5) = 0

        ActiveP(6) = False
        Cf(6) = 1.0
        CoeffB(6) = 63.54975 * SIIntensity
        CoeffD(6) = 10.4
        CoeffE(6) = 0.7096595
        CoeffF(6) = 0

        ActiveP(7) = False
        Cf(7) = 1.0
        CoeffB(7) = 67.79652 * SIIntensity
        CoeffD(7) = 10.5
        CoeffE(7) = 0.6985808
        CoeffF(7) = 0

        ActiveP(8) = True
        Cf(8) = 1.0
        CoeffB(8) = 72.20026 * SIIntensity
        CoeffD(8) = 10.6
        CoeffE(8) = 0.6898187
        CoeffF(8) = 0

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

    '------------------------------------------------------------------------------------------
    ' PURPOSE: LOAD SAMPLE DEFAULT PRECIPITATION DATA
    '------------------------------------------------------------------------------------------
    Public Sub LoadDefaultPrecipData()

        ' Loads sample depths in inches, scaled by SIPrecipFactor. Storm 10 is the only active
        ' storm, and frequencies 2, 5 and 8 are switched on, matching the sample IDF curves.
        ' Storms not listed here, such as 7 to 12 and 17 to 30, keep a depth of 0.
        PrecipFilename = "SamplePrecip.pcp"

        For X = 1 To (NoStorms)
            ActiveStorm(X) = False
        Next
        ActiveStorm(10) = True '--- Default active storm

        ActiveP(1) = False
        ActiveP(2) = True
        ActiveP(3) = False
        ActiveP(4) = False
        ActiveP(5) = True
        ActiveP(6) = False
        ActiveP(7) = False
        ActiveP(8) = True

        Precip(1, 1) = 1.2 * SIPrecipFactor
        Precip(1, 2) = 1.5 * SIPrecipFactor
        Precip(1, 3) = 0.0 * SIPrecipFactor
        Precip(1, 4) = 1.86 * SIPrecipFactor
        Precip(1, 5) = 2.18 * SIPrecipFactor
        Precip(1, 6) = 2.64 * SIPrecipFactor
        Precip(1, 7) = 3.01 * SIPrecipFactor
        Precip(1, 8) = 3.41 * SIPrecipFactor

        For X = 2 To 6
            Precip(X, 1) = 1.82 * SIPrecipFactor
            Precip(X, 2) = 2.28 * SIPrecipFactor
            Precip(X, 3) = 0.0 * SIPrecipFactor
            Precip(X, 4) = 2.85 * SIPrecipFactor
            Precip(X, 5) = 3.31 * SIPrecipFactor
            Precip(X, 6) = 3.94 * SIPrecipFactor
            Precip(X, 7) = 4.43 * SIPrecipFactor
            Precip(X, 8) = 4.94 * SIPrecipFactor
        Next

        Precip(13, 1) = 0.76 * SIPrecipFactor '--- Huff 1st quartile
        Precip(13, 2) = 0.98 * SIPrecipFactor
        Precip(13, 3) = 0.0 * SIPrecipFactor
        Precip(13, 4) = 1.33 * SIPrecipFactor
        Precip(13, 5) = 1.61 * SIPrecipFactor
        Precip(13, 6) = 2.01 * SIPrecipFactor
        Precip(13, 7) = 2.34 * SIPrecipFactor
        Precip(13, 8) = 2.69 * SIPrecipFactor

        Precip(14, 1) = 0.89 * SIPrecipFactor
        Precip(14, 2) = 1.14 * SIPrecipFactor
        Precip(14, 3) = 0.0 * SIPrecipFactor
        Precip(14, 4) = 1.5 * SIPrecipFactor
        Precip(14, 5) = 1.8 * SIPrecipFactor
        Precip(14, 6) = 2.24 * SIPrecipFactor
        Precip(14, 7) = 2.6 * SIPrecipFactor
        Precip(14, 8) = 2.99 * SIPrecipFactor

        Precip(15, 1) = 0.98 * SIPrecipFactor
        Precip(15, 2) = 1.24 * SIPrecipFactor
        Precip(15, 3) = 0.0 * SIPrecipFactor
        Precip(15, 4) = 1.59 * SIPrecipFactor
        Precip(15, 5) = 1.9 * SIPrecipFactor
        Precip(15, 6) = 2.33 * SIPrecipFactor
        Precip(15, 7) = 2.68 * SIPrecipFactor
        Precip(15, 8) = 3.07 * SIPrecipFactor

        Precip(16, 1) = 1.2 * SIPrecipFactor
        Precip(16, 2) = 1.5 * SIPrecipFactor
        Precip(16, 3) = 0.0 * SIPrecipFactor
        Precip(16, 4) = 1.86 * SIPrecipFactor
        Precip(16, 5) = 2.18 * SIPrecipFactor
        Precip(16, 6) = 2.64 * SIPrecipFactor
        Precip(16, 7) = 3.01 * SIPrecipFactor
        Precip(16, 8) = 3.41 * SIPrecipFactor

        ' Step 7 walks the four city groups of LoadUpStormNames: 31, 38, 45 and 52 are each
        ' group's 0.5-hour storm, so they share these depths. The following loops do the same for
        ' the 1-, 2-, 3- and 6-hour storms.
        For X = 31 To 52 Step 7
            Precip(X, 1) = 0.991 * SIPrecipFactor
            Precip(X, 2) = 1.19 * SIPrecipFactor
            Precip(X, 3) = 0.0 * SIPrecipFactor
            Precip(X, 4) = 1.44 * SIPrecipFactor
            Precip(X, 5) = 1.63 * SIPrecipFactor
            Precip(X, 6) = 1.89 * SIPrecipFactor
            Precip(X, 7) = 2.08 * SIPrecipFactor
            Precip(X, 8) = 2.28 * SIPrecipFactor
        Next

        For X = 32 To 53 Step 7
            Precip(X, 1) = 1.21 * SIPrecipFactor
            Precip(X, 2) = 1.46 * SIPrecipFactor
            Precip(X, 3) = 0.0 * SIPrecipFactor
            Precip(X, 4) = 1.81 * SIPrecipFactor
            Precip(X, 5) = 2.08 * SIPrecipFactor
            Precip(X, 6) = 2.45 * SIPrecipFactor
            Precip(X, 7) = 2.75 * SIPrecipFactor
            Precip(X, 8) = 3.06 * SIPrecipFactor
        Next

        For X = 33 To 54 Step 7
            Precip(X, 1) = 1.46 * SIPrecipFactor
            Precip(X, 2) = 1.77 * SIPrecipFactor
            Precip(X, 3) = 0.0 * SIPrecipFactor
            Precip(X, 4) = 2.22 * SIPrecipFactor
            Precip(X, 5) = 2.57 * SIPrecipFactor
            Precip(X, 6) = 3.05 * SIPrecipFactor
            Precip(X, 7) = 3.44 * SIPrecipFactor
            Precip(X, 8) = 3.85 * SIPrecipFactor
        Next

        For X = 34 To 55 Step 7
            Precip(X, 1) = 1.57 * SIPrecipFactor
            Precip(X, 2) = 1.9 * SIPrecipFactor
            Precip(X, 3) = 0.0 * SIPrecipFactor
            Precip(X, 4) = 2.38 * SIPrecipFactor
            Precip(X, 5) = 2.76 * SIPrecipFactor
            Precip(X, 6) = 3.3 * SIPrecipFactor
            Precip(X, 7) = 3.75 * SIPrecipFactor
            Precip(X, 8) = 4.21 * SIPrecipFactor
        Next

        For X = 35 To 56 Step 7
            Precip(X, 1) = 1.92 * SIPrecipFactor
            Precip(X, 2) = 2.31 * SIPrecipFactor
            Precip(X, 3) = 0.0 * SIPrecipFactor
            Precip(X, 4) = 2.88 * SIPrecipFactor
            Precip(X, 5) = 3.36 * SIPrecipFactor
            Precip(X, 6) = 4.01 * SIPrecipFactor
            Precip(X, 7) = 4.56 * SIPrecipFactor
            Precip(X, 8) = 5.13 * SIPrecipFactor
        Next

        X = 59
        Precip(X, 1) = 1.25 * SIPrecipFactor
        Precip(X, 2) = 1.25 * SIPrecipFactor
        Precip(X, 3) = 0.0 * SIPrecipFactor
        Precip(X, 4) = 1.25 * SIPrecipFactor
        Precip(X, 5) = 1.25 * SIPrecipFactor
        Precip(X, 6) = 1.25 * SIPrecipFactor
        Precip(X, 7) = 1.25 * SIPrecipFactor
        Precip(X, 8) = 1.25 * SIPrecipFactor

        ' Storms 60 to 79 all get the same depths.
        For X = 60 To 79
            Precip(X, 1) = 2.72 * SIPrecipFactor
            Precip(X, 2) = 3.27 * SIPrecipFactor
            Precip(X, 3) = 0.0 * SIPrecipFactor
            Precip(X, 4) = 4.07 * SIPrecipFactor
            Precip(X, 5) = 4.72 * SIPrecipFactor
            Precip(X, 6) = 5.63 * SIPrecipFactor
            Precip(X, 7) = 6.37 * SIPrecipFactor
            Precip(X, 8) = 7.15 * SIPrecipFactor
        Next

        Precip(80, 1) = 0.0 * SIPrecipFactor
        Precip(80, 2) = 2.14 * SIPrecipFactor
        Precip(80, 3) = 2.36 * SIPrecipFactor
        Precip(80, 4) = 2.58 * SIPrecipFactor
        Precip(80, 5) = 2.92 * SIPrecipFactor
        Precip(80, 6) = 3.35 * SIPrecipFactor
        Precip(80, 7) = 3.66 * SIPrecipFactor
        Precip(80, 8) = 3.95 * SIPrecipFactor

        Precip(81, 1) = 0.0 * SIPrecipFactor
        Precip(81, 2) = 2.7 * SIPrecipFactor
        Precip(81, 3) = 3.0 * SIPrecipFactor
        Precip(81, 4) = 3.26 * SIPrecipFactor
        Precip(81, 5) = 3.69 * SIPrecipFactor
        Precip(81, 6) = 4.24 * SIPrecipFactor
        Precip(81, 7) = 4.64 * SIPrecipFactor
        Precip(81, 8) = 5.0 * SIPrecipFactor

        Precip(82, 1) = 0.0 * SIPrecipFactor
        Precip(82, 2) = 3.28 * SIPrecipFactor
        Precip(82, 3) = 3.76 * SIPrecipFactor
        Precip(82, 4) = 4.0 * SIPrecipFactor
        Precip(82, 5) = 4.8 * SIPrecipFactor
        Precip(82, 6) = 5.5 * SIPrecipFactor
        Precip(82, 7) = 6.2 * SIPrecipFactor
        Precip(82, 8) = 6.8 * SIPrecipFactor

        Precip(83, 1) = 0.0 * SIPrecipFactor
        Precip(83, 2) = 3.76 * SIPrecipFactor
        Precip(83, 3) = 4.32 * SIPrecipFactor
        Precip(83, 4) = 4.8 * SIPrecipFactor
        Precip(83, 5) = 5.6 * SIPrecipFactor
        Precip(83, 6) = 6.2 * SIPrecipFactor
        Precip(83, 7) = 7.2 * SIPrecipFactor
        Precip(83, 8) = 8.0 * SIPrecipFactor

        Precip(84, 1) = 0.0 * SIPrecipFactor
        Precip(84, 2) = 4.28 * SIPrecipFactor
        Precip(84, 3) = 4.75 * SIPrecipFactor
        Precip(84, 4) = 5.21 * SIPrecipFactor
        Precip(84, 5) = 6.11 * SIPrecipFactor
        Precip(84, 6) = 7.53 * SIPrecipFactor
        Precip(84, 7) = 8.78 * SIPrecipFactor
        Precip(84, 8) = 10.2 * SIPrecipFactor

        Precip(85, 1) = 0.0 * SIPrecipFactor
        Precip(85, 2) = 5.44 * SIPrecipFactor
        Precip(85, 3) = 6.1 * SIPrecipFactor
        Precip(85, 4) = 6.74 * SIPrecipFactor
        Precip(85, 5) = 7.98 * SIPrecipFactor
        Precip(85, 6) = 9.92 * SIPrecipFactor
        Precip(85, 7) = 11.6 * SIPrecipFactor
        Precip(85, 8) = 13.4 * SIPrecipFactor

        Precip(86, 1) = 0.0 * SIPrecipFactor
        Precip(86, 2) = 5.44 * SIPrecipFactor
        Precip(86, 3) = 6.1 * SIPrecipFactor
        Precip(86, 4) = 6.74 * SIPrecipFactor
        Precip(86, 5) = 7.98 * SIPrecipFactor
        Precip(86, 6) = 9.92 * SIPrecipFactor
        Precip(86, 7) = 11.6 * SIPrecipFactor
        Precip(86, 8) = 13.4 * SIPrecipFactor

        Precip(87, 1) = 0.0 * SIPrecipFactor
        Precip(87, 2) = 4.14 * SIPrecipFactor
        Precip(87, 3) = 0.0 * SIPrecipFactor
        Precip(87, 4) = 5.51 * SIPrecipFactor
        Precip(87, 5) = 6.84 * SIPrecipFactor
        Precip(87, 6) = 8.9 * SIPrecipFactor
        Precip(87, 7) = 10.69 * SIPrecipFactor
        Precip(87, 8) = 12.8 * SIPrecipFactor

        Precip(88, 1) = 0.0 * SIPrecipFactor
        Precip(88, 2) = 4.06 * SIPrecipFactor
        Precip(88, 3) = 0.0 * SIPrecipFactor
        Precip(88, 4) = 5.38 * SIPrecipFactor
        Precip(88, 5) = 6.65 * SIPrecipFactor
        Precip(88, 6) = 8.59 * SIPrecipFactor
        Precip(88, 7) = 10.28 * SIPrecipFactor
        Precip(88, 8) = 12.23 * SIPrecipFactor

    End Sub

    ''' <summary>
    ''' Opens the help page with the system's default handler; any failure shows a message instead
    ''' of throwing.
    ''' </summary>
    Public Sub GetHelp()
        Try
            Process.Start("http://help.example/manual/")
        Catch
            Msg = "There was a problem connecting to Help"
            MessageBox.Show(Msg, "Cannot Connect to Help", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Sets unit factors, labels and formats from GoMetric. It must run before any sample data is
    ''' loaded or any file is read, since those values are multiplied by these factors. Calling it
    ''' again does not rescale values stored while the other system was active.
    ''' </summary>
    Public Sub InitializeUnits()
        Select Case GoMetric
            Case False
                ManEq = 1.486 '--- The constant used in Manning's equation: dependent on units used 1.486 (English), 1.0 (SI)
                Ku = 1.0 '--- Conversion factor between SI and English: 1.0 (English), 0.00278 (SI)
                SIQFactor = 1.0 '--- Conversion factor between SI and English: cfs = 0.02832 cms
                SIElevFactor = 1.0 '--- Conversion factor between SI and English: 1 ft = .3048 m
                SIPrecipFactor = 1.0 '--- Conversion factor between SI and English: 1 in = 25.4 mm
                SIAcreFactor = 1.0 '--- Conversion factor between SI and English: 1 ac = .4047 ha
                SIFeetFactor = 1.0
                SIIntensity = 1.0 '--- Conversion factor between SI and English: 1in/hr = 25.4 mm/hr
                InchesPerFt = 12
                Gravity = 32.2 '--- Gravity = 9.8 m/s/s (SI), 32.2 ft/s/s (English)
                UnitFeet = "ft" '--- Unit of length: m (SI), ft (English)
                UnitIn = "in" '--- Unit of inches: mm (SI), in (English)
                UnitArea = "sqft" '--- Unit of area: sqm (SI), sqft (English)
                UnitAcre = "ac"
                UnitQ = "cfs" '--- Unit of flow = cms (SI), cfs (English)
                UnitVol = "cuft" '--- Unit of vol: cu m (SI), cu ft (english)
                UnitVel = "ft/s" '--- Unit of vel: m/s (SI), ft/s (English)
                UnitSlope = "ft/ft" '--- Unit of slope: m/m (SI), ft/ft (English)
                AcreFormat = "#,##0" 'No decimal
                UnitFormat = "0.00" '--- When units need more precicion
                UnitFormatB = "#.##"
                PrecipFormat = "0.000000" '--- For Precip file format
                MaxSheetDist = 100.0
            Case True
                ManEq = 1
                Ku = 0.00278
                SIQFactor = 0.0283
                SIElevFactor = 0.3048
                SIFeetFactor = 0.3048
                SIIntensity = 25.4
                SIAcreFactor = 0.4047
                SIPrecipFactor = 25.4
                ' Metric runoff is in millimetres, so dividing by 1000 gives metres for the volume
                ' in ComputeMalcomHyd.
                InchesPerFt = 1000
                Gravity = 9.8
                UnitFeet = "m"
                UnitIn = "mm"
                UnitArea = "sqm"
                UnitAcre = "ha"
                UnitQ = "cms"
                UnitVol = "cum"
                UnitVel = "m/s"
                UnitSlope = "m/m"
                AcreFormat = "#,##0"
                UnitFormat = "0.000"
                UnitFormatB = "#.###"
                PrecipFormat = "0.000"
                MaxSheetDist = 30
        End Select

    End Sub

    ''' <summary>
    ''' Posts a license action to the licensing service as a form body (edd_action, license,
    ''' item_id), reads the reply and updates the saved settings. It adds TLS 1.1 and 1.2 to
    ''' whatever protocols are already allowed. The item id depends on whether the key starts with
    ''' "Sub". The first matching token in the reply decides success or failure, and results are
    ''' reported through message boxes.
    ''' </summary>
    Public Sub ActivateEDDProduct(ByVal action As String, ByVal LicKey As String)
        Try

            Dim reqParam As String = ""
            Dim ItemID As String

            '****************************************************
            ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
            Dim request As WebRequest = WebRequest.Create("https://licensing.example/edd-sl")
            request.Method = "POST"
            If LicKey.StartsWith("Sub") Then
                ItemID = "SUBSCRIPTION_ITEM_ID"
            Else
                ItemID = "PERPETUAL_ITEM_ID"
            End If
            ' An action other than the three names leaves reqParam empty, and the request is still
            ' sent with an empty body.
            Select Case action
                Case "Activation"
                    reqParam = "edd_action=activate_license&license=" & LicKey & "&item_id=" & ItemID
                Case "Deactivation"
                    reqParam = "edd_action=deactivate_license&license=" & LicKey & "&item_id=" & ItemID
                Case "License Check"
                    reqParam = "edd_action=check_license&license=" & LicKey & "&item_id=" & ItemID
            End Select

            Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(reqParam)
            request.ContentType = "application/x-www-form-urlencoded"
            request.ContentLength = byteArray.Length
            Dim dataStream As Stream = request.GetRequestStream()
            dataStream.Write(byteArray, 0, byteArray.Length)
            dataStream.Close()

            ' This returns the information from the website
            Dim response As WebResponse = request.GetResponse()

            ' Get the stream containing content returned by the server.
            Dim sReader As System.IO.Stream = response.GetResponseStream()
            ' Open the stream using a StreamReader for easy access
            Dim sr As System.IO.StreamReader = New System.IO.StreamReader(sReader)
            ' Read the whole response and strip the JSON punctuation
            Dim ResponseString As String = sr.ReadToEnd()

            ' Stripping quotes and braces turns a flat JSON object into key:value text, so
            ' {"success":true,"license":"valid"} splits on commas into "success:true" and
            ' "license:valid". Nested values, or values that contain commas, split into extra
            ' tokens.
            ResponseString = ResponseString.Replace("""", "")
            ResponseString = ResponseString.Replace("{", "")
            ResponseString = ResponseString.Replace("}", "")

            sr.Close()
            sReader.Close()
            response.Close()
            '****************************************************

            Dim ResponseArray() As String = ResponseString.Split(","c)

            For X = 0 To ResponseArray.Length - 1

                Select Case ResponseArray(X)

                    ' When a subscription key succeeds on activation or check, the loop looks
                    ' ahead for an "expires:" token and stores its value with CDate. A value that
                    ' CDate cannot read throws, and the outer Catch reports it before the settings
                    ' are saved. A successful License Check shows no message but still saves the
                    ' key.
                    Case "success:true", "license:valid", "license:deactivated"
                        If LicKey.StartsWith("Sub") And (action = "Activation" Or action = "License Check") Then
                            For Y = X + 1 To ResponseArray.Length - 1
                                If ResponseArray(Y).StartsWith("expires:") Then
                                    My.Settings.ExpDate = CDate(ResponseArray(Y).Replace("expires:", ""))
                                    Exit For
                                End If
                            Next
                        End If
                        Select Case action
                            Case "Activation"
                                MessageBox.Show("Your Product is now activated." & Chr(13) & "Thank you for choosing VeldaTix.", "Activation Succeeded", MessageBoxButton.OK)
                                My.Settings.IsReg = True
                            Case "Deactivation"
                                MessageBox.Show("Your Product is now in Trial Mode." & Chr(13) & "Thank you for choosing VeldaTix.", "Deactivation Succeeded", MessageBoxButton.OK)
                                My.Settings.IsReg = False
                        End Select
                        My.Settings.SerialNumber = LicKey
                        My.Settings.Save()
                        Exit For

                    ' For activation or check, a message appears only if an "error:" token
                    ' follows, and that case also clears IsReg. A failed deactivation always shows
                    ' a message and changes no setting.
                    Case "success:false", "license:invalid", "license:failed"
                        If action = "Deactivation" Then
                            Msg = "We're sorry. Deactivation was unsuccessful." & Chr(13) & _
                                Chr(13) & _
                                "Please check your License Key and try again."
                            MessageBox.Show(Msg & Chr(13), action & " Unsuccessful", MessageBoxButton.OK)
                        Else
                            Msg = "We're sorry. " & action & " was unsuccessful." & Chr(13) & _
                                "Please check your License Key and try again."
                            For Y = X + 1 To ResponseArray.Length - 1
                                If ResponseArray(Y).StartsWith("error:") Then
                                    MessageBox.Show(Msg & Chr(13) & ResponseArray(Y).Replace("error:", "Error: "), action & " Unsuccessful", MessageBoxButton.OK)
                                    If action = "Activation" Or action = "License Check" Then
                                        My.Settings.IsReg = False
                                        My.Settings.Save()
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                        Exit For

                End Select

            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Sums the post-minus-pre volume over the critical window, from step CInt(start hours × 60 /
    ''' Dur) to CInt(end hours × 60 / Dur), both included. PostV reads scratch hydrograph 0, which
    ''' QuickStorEstimate fills. CSI and CSX are locals, and CSI hides the module's array of that
    ''' name.
    ''' </summary>
    Public Function GetCritVolume(ByVal PreHyd As Integer, ByVal IDFInd As Integer) As Single
        Dim PreV As Single = 0
        Dim PostV As Single = 0

        Dim CSI, CSX As Integer
        CSI = 0
        CSX = 0
        ' A window from 10 to 14 hours with Dur 2 gives steps 300 to 420, which is 121 ordinates.
        ' With both times at 0, only step 0 is counted.
        CSI = CInt((CriticalTimeFrom * 60) / Dur)
        CSX = CInt((CriticalTimeTo * 60) / Dur)
        For T As Integer = CSI To CSX
            PreV += (Hyd(T, PreHyd, IDFInd) * Dur) * 60
            PostV += (Hyd(T, 0, IDFInd) * Dur) * 60
        Next

        GetCritVolume = PostV - PreV
    End Function

    ''' <summary>
    ''' Uses the same window as GetCritVolume, but sums one hydrograph's own volume.
    ''' </summary>
    Public Function GetCritHydVolume(ByVal HydNumber As Integer, ByVal IDFInd As Integer) As Single
        Dim PreV As Single = 0

        Dim CSI, CSX As Integer
        CSI = 0
        CSX = 0
        CSI = CInt((CriticalTimeFrom * 60) / Dur)
        CSX = CInt((CriticalTimeTo * 60) / Dur)
        For T As Integer = CSI To CSX
            PreV += (Hyd(T, HydNumber, IDFInd) * Dur) * 60
        Next

        GetCritHydVolume = PreV
    End Function

    Public Function GetChartTitle(ByVal ModelIndex As Integer) As String
        ' The index must match the UGModel values; 0 is the generic chamber and unknown values
        ' return "". ChrW takes fixed code points, so the signs do not depend on the code page.
        Select Case ModelIndex
            Case 0
                GetChartTitle = "UG Chamber"
            Case 1 'Cultec Contractor 100 HD chamber
                ' ChrW(174) is the registered sign and ChrW(8482) the trade mark sign.
                GetChartTitle = "Cultec Contractor" & ChrW(174) & " 100HD Chamber"
            Case 2 ' Cultec Recharger 150XLHD chamber
                GetChartTitle = "Cultec Recharger" & ChrW(174) & " 150XLHD Chamber"
            Case 3 ' Cultec Recharger 280HD chamber
                GetChartTitle = "Cultec Recharger" & ChrW(174) & " 280HD Chamber"
            Case 4 ' Cultec Recharger 330XLHD chamber
                GetChartTitle = "Cultec Recharger" & ChrW(174) & " 330XLHD Chamber"
            Case 5 ' Cultec Recharger 902HD chamber
                GetChartTitle = "Cultec Recharger" & ChrW(174) & " 902HD Chamber"
            Case 6 'StormKeeper SK75 chamber
                GetChartTitle = "StormKeeper" & ChrW(8482) & " SK75 Chamber"
            Case 7 'StormKeeper SK180 chamber
                GetChartTitle = "StormKeeper" & ChrW(8482) & " SK180 Chamber"
            Case 8 'StormTech SC-160LP chamber
                GetChartTitle = "StormTech" & ChrW(174) & " SC-160LP Chamber"
            Case 9
                GetChartTitle = "StormTech" & ChrW(174) & " SC-310" & ChrW(8482) & " Chamber"
            Case 10 'StormTech SC-740 chamber
                GetChartTitle = "StormTech" & ChrW(174) & " SC-740" & ChrW(8482) & " Chamber"
            Case 11 'StormTech SC-780 chamber
                GetChartTitle = "StormTech" & ChrW(174) & " SC-780" & ChrW(8482) & " Chamber"
            Case 12 'StormTech MC-3500 chamber
                GetChartTitle = "StormTech" & ChrW(174) & " MC-3500" & ChrW(8482) & " Chamber"
            Case 13 'StormTech MC-4500 chamber
                GetChartTitle = "StormTech" & ChrW(174) & " MC-4500" & ChrW(8482) & " Chamber"
            Case 14
                GetChartTitle = "Triton S-29 Stormwater Chamber"
            Case 15
                GetChartTitle = "Triton S-22 Stormwater Chamber"
            Case 16
                GetChartTitle = "Triton C-10 Stormwater Chamber"
            Case 17
                GetChartTitle = "Triton M-6 Stormwater Chamber"
            Case 18 'Prinsco HydroStor HS75 chamber
                GetChartTitle = "Prinsco HydroStor" & ChrW(8482) & " HS75 Chamber"
            Case 19 'Prinsco HydroStor HS180 chamber
                GetChartTitle = "Prinsco HydroStor" & ChrW(8482) & " HS180 Chamber"
            Case 20 'StormChamber SC-34 chamber
                GetChartTitle = "StormChamber" & ChrW(174) & " SC-34 Chamber"
            Case 21 'StormChamber SC-44 chamber
                GetChartTitle = "StormChamber" & ChrW(174) & " SC-44 Chamber"
            Case 22 'Contech chambermaxx
                GetChartTitle = "Contech ChamberMaxx" & ChrW(174)
            Case 23
                GetChartTitle = "StormTank" & ChrW(174) & " Module 25 ST-18"
            Case 24
                GetChartTitle = "StormTank" & ChrW(174) & " Module 25 ST-24"
            Case 25
                GetChartTitle = "StormTank" & ChrW(174) & " Module 25 ST-30"
            Case 26
                GetChartTitle = "StormTank" & ChrW(174) & " Module 25 ST-33"
            Case 27
                GetChartTitle = "StormTank" & ChrW(174) & " Module 25 ST-36"
            Case 28
                GetChartTitle = "StormTank" & ChrW(174) & " Module 25, 42 (18/24 Stacked)"
            Case 29
                GetChartTitle = "StormTank" & ChrW(174) & " Module 25, 48 (18/30 Stacked)"
            Case 30
                GetChartTitle = "StormTank" & ChrW(174) & " Module 25, 54 (18/36 Stacked)"
            Case 31
                GetChartTitle = "StormTank" & ChrW(174) & " Module 25, 60 (24/36 Stacked)"
            Case 32
                GetChartTitle = "StormTank" & ChrW(174) & " Module 25, 66 (30/36 Stacked)"
            Case 33
                GetChartTitle = "StormTank" & ChrW(174) & " Module 25, 72 (36/36 Stacked)"
            Case 34
                GetChartTitle = "Cultec Recharger" & ChrW(174) & " 180HD Chamber"
            Case 35
                GetChartTitle = "Cultec Recharger" & ChrW(174) & " 360HD Chamber"
            Case 36
                GetChartTitle = "StormTech" & ChrW(174) & " MC-7200" & ChrW(8482) & " Chamber"
            Case 37
                GetChartTitle = "StormTech" & ChrW(174) & " SC-800" & ChrW(8482) & " Chamber"
            Case Else
                GetChartTitle = ""
        End Select
    End Function
End Module

''' <summary>
''' MainMod's WPF objects (pond cross-section brushes, the basin model image), held apart so that
''' they are created when first used, not whenever MainMod's other values first load.
''' </summary>
Module MainModDrawing
    '--- These are the pond cross section objects
    Friend RiserBrush As New LinearGradientBrush
    ''' <summary>
    ''' These brushes are created empty: this module adds no gradient stops to them and sets no
    ''' colours or offsets. Like other WPF objects, each one belongs to the thread that first
    ''' touches this module.
    ''' </summary>
    Friend PipeBrush As New LinearGradientBrush
    Friend BarBrush As New LinearGradientBrush
    Friend BarBrushV As New LinearGradientBrush
    Friend DarkColorGS1 As New GradientStop
    Friend LightColorGS1 As New GradientStop
    Friend LightColorGS2 As New GradientStop
    Friend DarkColorGS2 As New GradientStop
    Friend MetalDarkColor1 As New GradientStop
    Friend MetalLightColor1 As New GradientStop
    Friend MetalLightColor2 As New GradientStop
    Friend MetalDarkColor2 As New GradientStop
    Friend InDarkColorGS1 As New GradientStop
    Friend InLightColorGS1 As New GradientStop
    Friend InLightColorGS2 As New GradientStop
    Friend InDarkColorGS2 As New GradientStop
    Friend ChamberColor As New SolidColorBrush
    ''' <summary>
    ''' An empty Image control; no source is set here.
    ''' </summary>
    Friend BasinModelImage As System.Windows.Controls.Image = New System.Windows.Controls.Image
End Module
