Imports System.Windows

''' <summary>
''' The program's globals: the model (reaches, sections, structures, flows), the results of a
''' computation, the plan, background and TIN state, the user labels, the colours and brushes the
''' views draw with, and the undo copies that UndoRedo saves and restores. Arrays are indexed
''' from 1 (section, reach, point or pier number); slot 0 is spare.
''' </summary>
Module MainMod

#Region " Sizes and limits "
    ''' <summary>
    ''' These limits are plain fields, not constants: each array below takes its bounds from them
    ''' once, when the module initializes, so changing a limit later does not resize arrays already
    ''' made. A bound of 100 gives indices 0 to 100, which is 101 slots.
    ''' </summary>
    Friend MaxSec As Integer = 100              'sections
    Friend MaxRch As Integer = 100              'reaches
    Friend MaxSecPts As Integer = 100           'station-elevation points in a section
    Friend MaxPiers As Integer = 4              'piers in a bridge section
    Friend MaxLabels As Integer = 99            'user labels on the plan (named UserLab01 to UserLab99)
    ''' <summary>
    ''' Module fields initialize in declaration order, so MaxSec must stay above this line. If it
    ''' were moved below, MaxSelections would read 0 and SecSelections would get a single slot.
    ''' </summary>
    Friend MaxSelections As Integer = MaxSec    'sections picked for a report (Print All picks every one)
    ''' <summary>
    ''' Same ordering rule as MaxSelections: MaxSecPts must be declared first, or this reads 0.
    ''' </summary>
    Friend MaxStaIndex As Integer = MaxSecPts   'points of a section in the 3D view
    ''' <summary>
    ''' Vertex is sized MaxVertices + 3 and Triangle is sized MaxTriangles. Both are allocated at
    ''' start-up whether or not a surface is ever loaded.
    ''' </summary>
    Friend MaxVertices As Integer = 50000       'TIN points
    Friend MaxTriangles As Integer = 100000     'TIN faces
    Friend MinReachLen As Single = 1
    Friend MinChannelLength As Single = 10
    Friend MinCurvAng As Single = 5
#End Region

#Region " Program and project "
    Friend AppVersion As String
    ''' <summary>
    ''' Read by reflection when the module initializes; it gives the simple name of the assembly
    ''' that contains this module.
    ''' </summary>
    Friend ProdName As String = Reflection.Assembly.GetExecutingAssembly().GetName().Name
    Friend ProjTitle As String = "New Project"
    Friend CSFilename, CSFilePath As String
    Friend INeedSaved As Boolean
    Friend Msg As String
    Friend sData As String
    Friend GoMetric As Boolean = False
    Friend ResultsAreCurrent As Boolean = False
    Friend ReverseRep As Boolean = False
    ''' <summary>
    ''' A structure, so it is a value. Copying Report into a local variable and setting flags there
    ''' leaves Report unchanged; set the fields on Report itself.
    ''' </summary>
    Structure ReportName                        'what PrintReports asks the report window to build
        Friend Standard, Bridge, Culvert, Weir, Sections, ProfileView, View3D, ModelView, PlanView As Boolean
        Friend Portrait, Tabloid As Boolean
    End Structure
    ''' <summary>
    ''' A field, not a property, so Report.Bridge = True writes straight into the module's copy.
    ''' </summary>
    Friend Report As ReportName
    Friend SecSelections(MaxSelections) As Integer
    ''' <summary>
    ''' Bounds 0 to 3 match the first dimension of ChFlow and of KnownEl, so index p names the same
    ''' profile in all three.
    ''' </summary>
    Friend ProfName(3) As String
    Friend ProfileName As String
    'Working indices and coordinates shared by the drawing routines
    Friend X, Y, Z As Integer
    ''' <summary>
    ''' These are shared by every drawing routine. A routine that calls another one that also uses
    ''' them loses its own values.
    ''' </summary>
    Friend X1, X2, X3, Y1, Y2, Y3 As Double
#End Region

#Region " Units and constants "
    ''' <summary>
    ''' A .NET custom numeric format: 3.14159 shows as "3.14" and 2 shows as "2.00".
    ''' </summary>
    Friend UnitFormat As String = "0.00"
    Friend UnitFeet As String = "ft"
    Friend UnitInch As String = "in"
    Friend UnitArea As String = "sqft"
    Friend UnitQ As String = "cfs"
    Friend UnitVel As String = "ft/s"
    Friend UnitStress As String = "lb/sqft"
    Friend UnitSlope As String = "ft/ft"
    ''' <summary>
    ''' For example, a length of 10 times 0.3048 gives 3.048. The default of 1 matches the foot
    ''' units above and GoMetric = False.
    ''' </summary>
    Friend SIFt As Single = 1                   'length factor: 1 in feet, 0.3048 in metres
    ''' <summary>
    ''' 32.174 is gravity in ft/s², consistent with the foot defaults of SIFt and the unit strings.
    ''' </summary>
    Friend g As Single = 32.174                 'gravity
    ''' <summary>
    ''' This is the US customary constant of Manning's equation V = (k/n)·R^(2/3)·S^(1/2); in SI
    ''' units k is 1. Example: n = 0.035, R = 2 ft, S = 0.001 gives 42.46 × 1.587 × 0.0316 ≈ 2.13
    ''' ft/s.
    ''' </summary>
    Friend ManEq As Single = 1.486              'Manning's constant
    Friend Ku As Single = 1                     'HDS-5 unit factor
    ''' <summary>
    ''' These have no initializer, so they are 0 until assigned, as are Cbcw, Cscw, CR and ER.
    ''' </summary>
    Friend HDS5c, HDS5K, HDS5M, HDS5y, JLC As Single
    ''' <summary>
    ''' Example: an inside rise of 4 gives an outside size of 4 × 1.2 = 4.8.
    ''' </summary>
    Friend PWT As Single = 1.2                  'culvert wall, outside over inside size
    Friend Cbcw, Cscw As Single
    ''' <summary>
    ''' Defaults of 0.1 and 0.3; the per-section arrays CContr and CExp are separate storage and
    ''' start at 0.
    ''' </summary>
    Friend DefCContr As Single = 0.1
    Friend DefCExp As Single = 0.3
    Friend CR, ER As Single
    Friend FrSlMethod As Integer
    ''' <summary>
    ''' 101 entries, one for each whole percent from 0 to 100. A depth ratio of 0.37 reads
    ''' Centroid(37).
    ''' </summary>
    Friend Centroid(100) As Single              'centroid depth over flow depth, by depth ratio in %
#End Region

#Region " Reaches "
    ''' <summary>
    ''' The reach arrays hold up to MaxRch reaches, so TotRch can reach at most 100 before an index
    ''' goes out of bounds.
    ''' </summary>
    Friend TotRch, RchNo As Integer
    Friend ReachId(MaxRch) As String
    Friend XcrdR(MaxRch), YcrdR(MaxRch), XcrdRD(MaxRch), YcrdRD(MaxRch), XCrdRPI(MaxRch), YCrdRPI(MaxRch) As Double
    Friend BearingR(MaxRch), BearingRPt(MaxRch), AngR(MaxRch), AngRPt(MaxRch), Rlc(MaxRch), ChRlc(MaxRch) As Double
    Friend DnsRn(MaxRch) As Integer
#End Region

#Region " Sections "
    ''' <summary>
    ''' The same rule applies to sections: TotSec can be at most MaxSec (100).
    ''' </summary>
    Friend TotSec, SecNo As Integer
    ''' <summary>
    ''' Held as text, so any test against these values depends on the exact spelling of the four
    ''' words.
    ''' </summary>
    Friend SectionType(MaxSec) As String        '"Channel", "Bridge", "Culvert" or "Weir"
    Friend SecId(MaxSec) As String
    Friend RiverSta(MaxSec) As Single
    Friend XcrdST(MaxSec), YcrdST(MaxSec), XcrdSCL(MaxSec), YcrdSCL(MaxSec), XcrdSB(MaxSec), YcrdSB(MaxSec) As Double
    Friend XcrdSC(MaxSec), YcrdSC(MaxSec), XcrdSLOB(MaxSec), YcrdSLOB(MaxSec), XcrdSROB(MaxSec), YcrdSROB(MaxSec) As Double
    ''' <summary>
    ''' The point comes first, station or elevation second, and the section last. The elevation of
    ''' point 5 in section 3 is StaEl(5, 1, 3). The whole array is 101 × 2 × 101 = 20,402 Singles.
    ''' </summary>
    Friend StaEl(MaxSecPts, 1, MaxSec) As Single 'station (0) and elevation (1) of each point
    Friend ChType(MaxSec) As Integer
    Friend ChBWidth(MaxSec), SideSlopeL(MaxSec), SideSlopeR(MaxSec), ChDepth(MaxSec), ChInvEl(MaxSec), CLSta(MaxSec) As Single
    Friend NvCh(MaxSec), NvLOB(MaxSec), NvROB(MaxSec) As Single
    Friend RlCh(MaxSec), RlLOB(MaxSec), RlROB(MaxSec) As Single
    Friend BStaL(MaxSec), BStaR(MaxSec) As Single
    Friend CContr(MaxSec), CExp(MaxSec) As Single
    ''' <summary>
    ''' Two values per section, at index 0 and index 1 of the first dimension, with the section
    ''' second.
    ''' </summary>
    Friend StaInEffL(1, MaxSec), StaInEffR(1, MaxSec) As Single
    Friend InEffLB(MaxSec), InEffRB(MaxSec) As Boolean
    Friend MaxElevRt As Single
    ''' <summary>
    ''' Declared with a single element (index 0); the arrays must be ReDim-ed before they can hold a
    ''' profile of more points.
    ''' </summary>
    Friend GrndSta(0), GrndEl(0) As Single       'ground profile under a section line (TIN)
#End Region

#Region " Bridges, culverts and weirs "
    Friend BrWid(MaxSec), HCrdEl(MaxSec), LCrdEl(MaxSec), StaAbL(MaxSec), StaAbR(MaxSec), AbutSl(MaxSec) As Single
    ''' <summary>
    ''' The layout is pier, then station or width, then section: the width of pier 2 in section 7 is
    ''' PierStaWid(2, 1, 7). Piers 1 to 4 fit, and slot 0 is spare.
    ''' </summary>
    Friend PierStaWid(MaxPiers, 1, MaxSec) As Single 'pier station (0) and width (1)
    Friend ScourD50(MaxSec) As Single
    Friend ScourPierShp(MaxSec), ScourAbutShp(MaxSec) As Integer
    Friend InvD(MaxSec), InvU(MaxSec), SLInv(MaxSec), PRise(MaxSec), PSpan(MaxSec), CLStaCulv(MaxSec) As Single
    Friend CuShape(MaxSec), Nb(MaxSec), CulvMat(MaxSec), InlEdge(MaxSec) As Integer
    Friend CrestLen(MaxSec) As Single

    ''' <summary>
    ''' The values are written explicitly, so reordering the members does not change the number each
    ''' one stands for.
    ''' </summary>
    Enum CulvertShape
        Circle = 0
        Box = 1
        Arch = 2
        Pipe = 3                                'arch, open bottom
    End Enum
#End Region

#Region " Flows and results "
    ''' <summary>
    ''' The profile comes first and the section second: ChFlow(2, 15) is the flow of profile 2 at
    ''' section 15, and row 0 is spare.
    ''' </summary>
    Friend ChFlow(3, MaxSec) As Single          'flow of profile 1-3 at each section
    Friend StartHG As String
    Friend KnownEl(3) As Single
    Friend KnownElev As Single
    Friend ChHGL(MaxSec), ChEGL(MaxSec), QTot(MaxSec), QCh(MaxSec), QLOB(MaxSec), QROB(MaxSec), QOT(MaxSec), QBrCu(MaxSec) As Single
    Friend ArCh(MaxSec), ArLOB(MaxSec), ArROB(MaxSec), VelCh(MaxSec), VelLOB(MaxSec), VelROB(MaxSec) As Single
    Friend WpCh(MaxSec), WpLOB(MaxSec), WpROB(MaxSec), TopWid(MaxSec), TotConvey(MaxSec), Alpha(MaxSec), Shear(MaxSec) As Single
    Friend CentroidX(MaxSec), CentroidY(MaxSec), CentroidLOBX(MaxSec), CentroidLOBY(MaxSec), CentroidROBX(MaxSec), CentroidROBY(MaxSec) As Single
    ''' <summary>
    ''' These stay Nothing until they are allocated, so indexing them earlier throws a
    ''' NullReferenceException.
    ''' </summary>
    Friend LOBCent(), ChCent(), ROBCent() As Point 'sized by the computation
    Friend AutoRlLOB(MaxSec), AutoRlROB(MaxSec) As Single
    'structure results, downstream (Dn), upstream (Up) and inside (J)
    Friend HgDn(MaxSec), HgUp(MaxSec), HgJ(MaxSec), HgJ1(MaxSec), HgJ2(MaxSec) As Single
    Friend HvDn(MaxSec), HvUp(MaxSec), HvJ1(MaxSec), HvJ2(MaxSec) As Single
    Friend EgD(MaxSec), EgU(MaxSec), EgJ(MaxSec) As Single
    Friend ArDn(MaxSec), ArUp(MaxSec), VDn(MaxSec), VUp(MaxSec), DepD(MaxSec), DepU(MaxSec), SeDn(MaxSec), SeUp(MaxSec) As Single
    Friend TopWDn(MaxSec), TopWUp(MaxSec), Cd(MaxSec), Ndepth(MaxSec), InletControl(MaxSec), JmpLoc(MaxSec), JmpLen(MaxSec) As Single
    ''' <summary>
    ''' Boolean arrays start all False, and the Single result arrays start all 0.
    ''' </summary>
    Friend InlControl(MaxSec), Jump(MaxSec) As Boolean
    'scour
    Friend ScourDepthPiers(MaxPiers, MaxSec) As Single
    Friend ScourDepthAbutL(MaxSec), ScourDepthAbutR(MaxSec), ScourDepthBedCh(MaxSec), ScourDepthBedLOB(MaxSec), ScourDepthBedROB(MaxSec) As Single
    Friend ScourVelCritical(MaxSec) As Single
    ''' <summary>
    ''' Same layout as PierStaWid: pier, then station (0) or elevation (1), then section.
    ''' </summary>
    Friend ScourPierStaElL(MaxPiers, 1, MaxSec), ScourPierStaElR(MaxPiers, 1, MaxSec) As Single
    Friend ScourAbutStaElL(MaxPiers, 1, MaxSec), ScourAbutStaElR(MaxPiers, 1, MaxSec) As Single
#End Region

#Region " Views "
    Friend ScourProfView, PlotSecEGL, PlotSecCL, PlotScourSec, PlotOBFlowPath As Boolean
    Friend DefxMin As Integer = 100
    Friend DefxMax As Integer = 400
    Friend DefyMin As Integer = 100
    Friend CanvasSizeRatio As Double
    ''' <summary>
    ''' The point is the last dimension because ReDim Preserve can only change the last bound. It
    ''' starts with one point (index 0) per layer and value.
    ''' </summary>
    Friend DXFPlan(7, 5, 0) As Double           'plan export: layer, value (x, y, ...), point
#End Region

#Region " Labels "
    ''' <summary>
    ''' A value type holding two references. Copying a label copies its position, size and text, but
    ''' the copy shares the same FontFamily and Brush objects. MyLabel(i).Text = s edits the array
    ''' element in place.
    ''' </summary>
    Structure PlanLabel
        Friend X As Double
        Friend Y As Double
        Friend Text As String
        Friend FName As FontFamily
        Friend FSize As Double
        Friend FColor As Brush
    End Structure
    ''' <summary>
    ''' Indices 0 to 99. An unset element has Text, FName and FColor all Nothing.
    ''' </summary>
    Friend MyLabel(MaxLabels) As PlanLabel
    Friend LabelNo, SelectedLabelNo, LbIndex As Integer
    Friend DefaultFontSize As Double = 14.0
    Friend SelectedFontName As String = "Arial"
    Friend SelectedFontColor As String = "Black"
    ''' <summary>
    ''' This copies DefaultFontSize once, at initialization; later changes to DefaultFontSize do not
    ''' follow, and DefaultFontSize must stay declared above.
    ''' </summary>
    Friend SelectedFontSize As Double = DefaultFontSize
#End Region

#Region " Background, georeference and import "
    Friend DXFBackOn, XMLBackOn As Boolean
    Friend DXFFilename, DXFFilePath, BGImageFilename, BGImageFilePath, LandXMLFilename, LandXMLFilePath As String
    Friend MapxMin, MapxMax, MapyMin, MapyMax As Double
    Friend XMLL(,) As Point                     'sized by the LandXML import and the project reader
    ''' <summary>
    ''' Starts as 8 rows (0 to 7) by one column; only the column bound can later grow with ReDim
    ''' Preserve.
    ''' </summary>
    Friend XMLC(,) As Double = New Double(7, 0) {}
    Friend XMLMinX, XMLMinY, XMLMaxX, XMLMaxY As Double
    Friend ControlPtIndex As Integer = 0
    ''' <summary>
    ''' Three slots each (0 to 2), which ControlPtIndex walks from its starting value of 0.
    ''' </summary>
    Friend ControlPtX(2), ControlPtY(2), MousePtX(2), MousePtY(2) As Double
    Friend ImportType, ImportDir, ImportFilename, ImportFileTitle As String
    Friend ImportXCode, ImportYCode, ImportElevCode, ImportFeatureCode, ImportReachID As String
    Friend ImpIneff, ImpNValues, ImpBankPos As Boolean
#End Region

#Region " TIN surface "
    Structure dVertex
        Friend x As Double
        Friend y As Double
        Friend z As Double
    End Structure
    ''' <summary>
    ''' Both TIN structures are values, so Triangle(i).vv1 = n writes into the array element
    ''' directly.
    ''' </summary>
    Structure dTriangle
        Friend vv0 As Integer
        Friend vv1 As Integer
        Friend vv2 As Integer
    End Structure
    ''' <summary>
    ''' 50,004 vertices of three Doubles (24 bytes each) take about 1.2 MB. The 100,001 triangles of
    ''' three Integers (12 bytes each) take about 1.2 MB more.
    ''' </summary>
    Friend Vertex(MaxVertices + 3) As dVertex
    Friend Triangle(MaxTriangles) As dTriangle
    Friend SurfaceON As Boolean = False
    Friend XMLChannelIsGood As Boolean
    Friend TINCancel As Boolean = False
    Friend SurfName, TINSurfaceFilename, TINSurfaceFilePath As String
    ''' <summary>
    ''' Nothing until sized. Media.Media3D resolves through Imports System.Windows to the WPF 3D
    ''' point type.
    ''' </summary>
    Friend TINary3d(), TINOrder() As Media.Media3D.Point3D 'sized by the TIN import and the project reader
    Friend elevMax3d, elevMin3d, xMin3DS, xMax3DS, yMin3DS, yMax3DS As Double
#End Region

#Region " Colours, brushes and the report image "
    'The WPF objects are made on first use, in Drawing, so that the module's other globals load
    'without WPF (the tests reach them on machines that have none).
    Friend CulvWallColor As Brush                'set by GetCulvWallColor

    ''' <summary>
    ''' The first read of any property below creates every object in this class at once. If any one
    ''' initializer throws, the runtime raises a TypeInitializationException, and every later access
    ''' to Drawing fails for the life of the process. The brushes are WPF objects created unfrozen,
    ''' so they belong to the thread that first touched Drawing and cannot be used from any other
    ''' thread.
    ''' </summary>
    Private NotInheritable Class Drawing
        ''' <summary>
        ''' ReadOnly fixes only the reference. The collection starts empty (WPF draws an empty dash
        ''' array as a solid line), and values added to it show up on every shape that shares it.
        ''' </summary>
        Friend Shared ReadOnly LineDashArray As DoubleCollection = New DoubleCollection
        ''' <summary>
        ''' An ARGB hex string: FF is opaque, with red 0x29, green 0x39 and blue 0x55.
        ''' ConvertFromString returns Object, hence the CType to Color.
        ''' </summary>
        Friend Shared ReadOnly LineColor As SolidColorBrush = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FF293955"), Color))
        Friend Shared ReadOnly EditLineColor As SolidColorBrush = New SolidColorBrush(Colors.Red)
        Friend Shared ReadOnly HGLBrush As SolidColorBrush = New SolidColorBrush(Colors.DodgerBlue)
        Friend Shared ReadOnly ReachColor As SolidColorBrush = New SolidColorBrush(Colors.Blue)
        Friend Shared ReadOnly GreenReachBrushPlan As SolidColorBrush = New SolidColorBrush(Colors.LightGreen)
        ''' <summary>
        ''' Created with no colour, so until Color is set these two brushes keep the default, which
        ''' is transparent.
        ''' </summary>
        Friend Shared ReadOnly EmbankColor As SolidColorBrush = New SolidColorBrush
        Friend Shared ReadOnly PavementColor As SolidColorBrush = New SolidColorBrush
        Friend Shared ReadOnly ReportImage As Image = New Image
        ''' <summary>
        ''' The gradient brushes start with no gradient stops. The GradientStop fields below are
        ''' separate objects and start with the default colour and an offset of 0.
        ''' </summary>
        Friend Shared ReadOnly ReachBrush As LinearGradientBrush = New LinearGradientBrush
        Friend Shared ReadOnly BrDeckBrush As LinearGradientBrush = New LinearGradientBrush
        Friend Shared ReadOnly PierBrush As LinearGradientBrush = New LinearGradientBrush
        Friend Shared ReadOnly AbutBrush As LinearGradientBrush = New LinearGradientBrush
        Friend Shared ReadOnly CulvMetalBrush As LinearGradientBrush = New LinearGradientBrush
        Friend Shared ReadOnly CulvBrush As LinearGradientBrush = New LinearGradientBrush
        Friend Shared ReadOnly BridgeBrushPlan As LinearGradientBrush = New LinearGradientBrush
        Friend Shared ReadOnly EmbankBrushSec As LinearGradientBrush = New LinearGradientBrush
        Friend Shared ReadOnly EmbankBrushPlan As LinearGradientBrush = New LinearGradientBrush
        Friend Shared ReadOnly ChannelBottomBrush As LinearGradientBrush = New LinearGradientBrush
        Friend Shared ReadOnly DarkColorGS1 As GradientStop = New GradientStop
        Friend Shared ReadOnly DarkColorGS2 As GradientStop = New GradientStop
        Friend Shared ReadOnly LightColorGS1 As GradientStop = New GradientStop
        Friend Shared ReadOnly LightColorGS2 As GradientStop = New GradientStop
        Friend Shared ReadOnly ColorConc1 As GradientStop = New GradientStop
        Friend Shared ReadOnly ColorConc2 As GradientStop = New GradientStop
        Friend Shared ReadOnly ColorConc3 As GradientStop = New GradientStop
        Friend Shared ReadOnly ColorConc4 As GradientStop = New GradientStop
        Friend Shared ReadOnly ColorConc5 As GradientStop = New GradientStop
        Friend Shared ReadOnly ColorConc6 As GradientStop = New GradientStop
        Friend Shared ReadOnly ColorConc7 As GradientStop = New GradientStop
        Friend Shared ReadOnly ColorConc8 As GradientStop = New GradientStop
        Friend Shared ReadOnly DarkColorPier1 As GradientStop = New GradientStop
        Friend Shared ReadOnly DarkColorPier2 As GradientStop = New GradientStop
        Friend Shared ReadOnly LightColorPier1 As GradientStop = New GradientStop
        Friend Shared ReadOnly LightColorPier2 As GradientStop = New GradientStop
        Friend Shared ReadOnly AbutColor1 As GradientStop = New GradientStop
        Friend Shared ReadOnly AbutColor2 As GradientStop = New GradientStop
        Friend Shared ReadOnly MetalDarkColor1 As GradientStop = New GradientStop
        Friend Shared ReadOnly MetalDarkColor2 As GradientStop = New GradientStop
        Friend Shared ReadOnly MetalLightColor1 As GradientStop = New GradientStop
        Friend Shared ReadOnly MetalLightColor2 As GradientStop = New GradientStop
        Friend Shared ReadOnly YellowGreenColor As GradientStop = New GradientStop
        Friend Shared ReadOnly YellowGreenColor1 As GradientStop = New GradientStop
        Friend Shared ReadOnly YellowGreenColor2 As GradientStop = New GradientStop
        Friend Shared ReadOnly DarkGreenColor As GradientStop = New GradientStop
        Friend Shared ReadOnly DarkGreenColor1 As GradientStop = New GradientStop
        Friend Shared ReadOnly DarkGreenColor2 As GradientStop = New GradientStop
        Friend Shared ReadOnly ChDarkColor As GradientStop = New GradientStop
        Friend Shared ReadOnly ChLightColor As GradientStop = New GradientStop
    End Class

    ''' <summary>
    ''' Read-only, so callers cannot swap the objects, but they can change them. Setting
    ''' LineColor.Color changes every element drawn with that shared brush.
    ''' </summary>
    Friend ReadOnly Property LineDashArray As DoubleCollection
        Get
            Return Drawing.LineDashArray
        End Get
    End Property

    Friend ReadOnly Property LineColor As SolidColorBrush
        Get
            Return Drawing.LineColor
        End Get
    End Property

    Friend ReadOnly Property EditLineColor As SolidColorBrush
        Get
            Return Drawing.EditLineColor
        End Get
    End Property

    Friend ReadOnly Property HGLBrush As SolidColorBrush
        Get
            Return Drawing.HGLBrush
        End Get
    End Property

    Friend ReadOnly Property ReachColor As SolidColorBrush
        Get
            Return Drawing.ReachColor
        End Get
    End Property

    Friend ReadOnly Property GreenReachBrushPlan As SolidColorBrush
        Get
            Return Drawing.GreenReachBrushPlan
        End Get
    End Property

    Friend ReadOnly Property EmbankColor As SolidColorBrush
        Get
            Return Drawing.EmbankColor
        End Get
    End Property

    Friend ReadOnly Property PavementColor As SolidColorBrush
        Get
            Return Drawing.PavementColor
        End Get
    End Property

    ''' <summary>
    ''' One Image element shared program-wide. A WPF element can have only one parent, so adding it
    ''' to a second container before removing it from the first throws.
    ''' </summary>
    Friend ReadOnly Property ReportImage As Image
        Get
            Return Drawing.ReportImage
        End Get
    End Property

    Friend ReadOnly Property ReachBrush As LinearGradientBrush
        Get
            Return Drawing.ReachBrush
        End Get
    End Property

    Friend ReadOnly Property BrDeckBrush As LinearGradientBrush
        Get
            Return Drawing.BrDeckBrush
        End Get
    End Property

    Friend ReadOnly Property PierBrush As LinearGradientBrush
        Get
            Return Drawing.PierBrush
        End Get
    End Property

    Friend ReadOnly Property AbutBrush As LinearGradientBrush
        Get
            Return Drawing.AbutBrush
        End Get
    End Property

    Friend ReadOnly Property CulvMetalBrush As LinearGradientBrush
        Get
            Return Drawing.CulvMetalBrush
        End Get
    End Property

    Friend ReadOnly Property CulvBrush As LinearGradientBrush
        Get
            Return Drawing.CulvBrush
        End Get
    End Property

    Friend ReadOnly Property BridgeBrushPlan As LinearGradientBrush
        Get
            Return Drawing.BridgeBrushPlan
        End Get
    End Property

    Friend ReadOnly Property EmbankBrushSec As LinearGradientBrush
        Get
            Return Drawing.EmbankBrushSec
        End Get
    End Property

    Friend ReadOnly Property EmbankBrushPlan As LinearGradientBrush
        Get
            Return Drawing.EmbankBrushPlan
        End Get
    End Property

    Friend ReadOnly Property ChannelBottomBrush As LinearGradientBrush
        Get
            Return Drawing.ChannelBottomBrush
        End Get
    End Property

    Friend ReadOnly Property DarkColorGS1 As GradientStop
        Get
            Return Drawing.DarkColorGS1
        End Get
    End Property

    Friend ReadOnly Property DarkColorGS2 As GradientStop
        Get
            Return Drawing.DarkColorGS2
        End Get
    End Property

    Friend ReadOnly Property LightColorGS1 As GradientStop
        Get
            Return Drawing.LightColorGS1
        End Get
    End Property

    Friend ReadOnly Property LightColorGS2 As GradientStop
        Get
            Return Drawing.LightColorGS2
        End Get
    End Property

    Friend ReadOnly Property ColorConc1 As GradientStop
        Get
            Return Drawing.ColorConc1
        End Get
    End Property

    Friend ReadOnly Property ColorConc2 As GradientStop
        Get
            Return Drawing.ColorConc2
        End Get
    End Property

    Friend ReadOnly Property ColorConc3 As GradientStop
        Get
            Return Drawing.ColorConc3
        End Get
    End Property

    Friend ReadOnly Property ColorConc4 As GradientStop
        Get
            Return Drawing.ColorConc4
        End Get
    End Property

    Friend ReadOnly Property ColorConc5 As GradientStop
        Get
            Return Drawing.ColorConc5
        End Get
    End Property

    Friend ReadOnly Property ColorConc6 As GradientStop
        Get
            Return Drawing.ColorConc6
        End Get
    End Property

    Friend ReadOnly Property ColorConc7 As GradientStop
        Get
            Return Drawing.ColorConc7
        End Get
    End Property

    Friend ReadOnly Property ColorConc8 As GradientStop
        Get
            Return Drawing.ColorConc8
        End Get
    End Property

    Friend ReadOnly Property DarkColorPier1 As GradientStop
        Get
            Return Drawing.DarkColorPier1
        End Get
    End Property

    Friend ReadOnly Property DarkColorPier2 As GradientStop
        Get
            Return Drawing.DarkColorPier2
        End Get
    End Property

    Friend ReadOnly Property LightColorPier1 As GradientStop
        Get
            Return Drawing.LightColorPier1
        End Get
    End Property

    Friend ReadOnly Property LightColorPier2 As GradientStop
        Get
            Return Drawing.LightColorPier2
        End Get
    End Property

    Friend ReadOnly Property AbutColor1 As GradientStop
        Get
            Return Drawing.AbutColor1
        End Get
    End Property

    Friend ReadOnly Property AbutColor2 As GradientStop
        Get
            Return Drawing.AbutColor2
        End Get
    End Property

    Friend ReadOnly Property MetalDarkColor1 As GradientStop
        Get
            Return Drawing.MetalDarkColor1
        End Get
    End Property

    Friend ReadOnly Property MetalDarkColor2 As GradientStop
        Get
            Return Drawing.MetalDarkColor2
        End Get
    End Property

    Friend ReadOnly Property MetalLightColor1 As GradientStop
        Get
            Return Drawing.MetalLightColor1
        End Get
    End Property

    Friend ReadOnly Property MetalLightColor2 As GradientStop
        Get
            Return Drawing.MetalLightColor2
        End Get
    End Property

    Friend ReadOnly Property YellowGreenColor As GradientStop
        Get
            Return Drawing.YellowGreenColor
        End Get
    End Property

    Friend ReadOnly Property YellowGreenColor1 As GradientStop
        Get
            Return Drawing.YellowGreenColor1
        End Get
    End Property

    Friend ReadOnly Property YellowGreenColor2 As GradientStop
        Get
            Return Drawing.YellowGreenColor2
        End Get
    End Property

    Friend ReadOnly Property DarkGreenColor As GradientStop
        Get
            Return Drawing.DarkGreenColor
        End Get
    End Property

    Friend ReadOnly Property DarkGreenColor1 As GradientStop
        Get
            Return Drawing.DarkGreenColor1
        End Get
    End Property

    Friend ReadOnly Property DarkGreenColor2 As GradientStop
        Get
            Return Drawing.DarkGreenColor2
        End Get
    End Property

    Friend ReadOnly Property ChDarkColor As GradientStop
        Get
            Return Drawing.ChDarkColor
        End Get
    End Property

    Friend ReadOnly Property ChLightColor As GradientStop
        Get
            Return Drawing.ChLightColor
        End Get
    End Property
#End Region

#Region " Undo and redo: one copy of the model per slot 0 to urMax "
    ''' <summary>
    ''' Both start at 0. The copies below have slots 0 to urMax, which is 11 slots with the default
    ''' value of 10.
    ''' </summary>
    Friend urIndex, urStored As Integer
    ''' <summary>
    ''' A field, not a constant, read once when the arrays below are sized; it must stay above them,
    ''' and changing it later does not resize them.
    ''' </summary>
    Friend urMax As Integer = 10
    ''' <summary>
    ''' urMax + 1 gives 12 entries (0 to 11), one more than the 11 slots of the model copies.
    ''' </summary>
    Friend undoToolTip(urMax + 1), redoToolTip(urMax + 1) As String
    Friend uTotRch(urMax), uTotSec(urMax), uRchNo(urMax), uSecNo(urMax), uLbIndex(urMax) As Integer
    ''' <summary>
    ''' Each undo array has the same shape as its live array with a slot index put in front.
    ''' XcrdR(r) is stored in uXcrdR(slot, r), which is 11 × 101 Doubles.
    ''' </summary>
    Friend uXcrdR(urMax, MaxRch), uYcrdR(urMax, MaxRch), uXcrdRD(urMax, MaxRch), uYcrdRD(urMax, MaxRch), uXCrdRPI(urMax, MaxRch), uYCrdRPI(urMax, MaxRch) As Double
    Friend uBearingR(urMax, MaxRch), uBearingRPt(urMax, MaxRch), uAngR(urMax, MaxRch), uAngRPt(urMax, MaxRch), uRlc(urMax, MaxRch), uChRlc(urMax, MaxRch) As Double
    Friend uReachId(urMax, MaxRch) As String
    Friend uDnsRn(urMax, MaxRch) As Integer
    Friend uXcrdST(urMax, MaxSec), uYcrdST(urMax, MaxSec), uXcrdSCL(urMax, MaxSec), uYcrdSCL(urMax, MaxSec), uXcrdSB(urMax, MaxSec), uYcrdSB(urMax, MaxSec), uXcrdSC(urMax, MaxSec), uYcrdSC(urMax, MaxSec) As Double
    Friend uSecId(urMax, MaxSec), uSectionType(urMax, MaxSec) As String
    Friend uRiverSta(urMax, MaxSec), uCLSta(urMax, MaxSec), uChBWidth(urMax, MaxSec), uSideSlopeL(urMax, MaxSec), uSideSlopeR(urMax, MaxSec), uChDepth(urMax, MaxSec), uChInvEl(urMax, MaxSec) As Single
    Friend uNvLOB(urMax, MaxSec), uNvCh(urMax, MaxSec), uNvROB(urMax, MaxSec), uRlLOB(urMax, MaxSec), uRlCh(urMax, MaxSec), uRlROB(urMax, MaxSec) As Single
    Friend uBStaL(urMax, MaxSec), uBStaR(urMax, MaxSec), uCContr(urMax, MaxSec), uCExp(urMax, MaxSec) As Single
    Friend uBrWid(urMax, MaxSec), uHCrdEl(urMax, MaxSec), uLCrdEl(urMax, MaxSec), uStaAbL(urMax, MaxSec), uStaAbR(urMax, MaxSec), uAbutSl(urMax, MaxSec), uScourD50(urMax, MaxSec) As Single
    Friend uInvD(urMax, MaxSec), uInvU(urMax, MaxSec), uSLInv(urMax, MaxSec), uPRise(urMax, MaxSec), uPSpan(urMax, MaxSec), uCLStaCulv(urMax, MaxSec) As Single
    Friend uChType(urMax, MaxSec), uScourPierShp(urMax, MaxSec), uScourAbutShp(urMax, MaxSec), uCuShape(urMax, MaxSec), uNb(urMax, MaxSec), uCulvMat(urMax, MaxSec), uInlEdge(urMax, MaxSec) As Integer
    Friend uInEffLB(urMax, MaxSec), uInEffRB(urMax, MaxSec) As Boolean
    ''' <summary>
    ''' ChFlow(p, s) maps to uChFlow(slot, p, s).
    ''' </summary>
    Friend uChFlow(urMax, 3, MaxSec) As Single
    ''' <summary>
    ''' The largest copy: 11 × 101 × 2 × 101 = 224,422 Singles, about 0.9 MB, allocated at start-up.
    ''' StaEl(pt, k, s) maps to uStaEl(slot, pt, k, s).
    ''' </summary>
    Friend uStaEl(urMax, MaxSecPts, 1, MaxSec) As Single
    Friend uStaInEffL(urMax, 1, MaxSec), uStaInEffR(urMax, 1, MaxSec) As Single
    ''' <summary>
    ''' PierStaWid(pier, k, s) maps to uPierStaWid(slot, pier, k, s), which is 11 × 5 × 2 × 101 =
    ''' 11,110 Singles.
    ''' </summary>
    Friend uPierStaWid(urMax, MaxPiers, 1, MaxSec) As Single
    ''' <summary>
    ''' Copying a PlanLabel into a slot copies its references, so a saved label shares its
    ''' FontFamily and Brush with the live label. Changing that brush's colour changes the saved
    ''' copy too.
    ''' </summary>
    Friend uMyLabel(urMax, MaxLabels) As PlanLabel
#End Region

End Module
