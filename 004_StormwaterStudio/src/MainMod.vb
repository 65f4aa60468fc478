' Holds program-wide state as Friend fields of a module, so each one is a single shared value
' visible across the assembly without qualification. The fields fall into groups: file names and
' paths, unit label strings and conversion factors, hydraulic coefficients, default inlet
' dimensions, map and drawing extents, and two matching sets of 3D surface data. No field has an
' initializer. Numbers therefore start at zero, strings and arrays at Nothing, and Booleans at
' False until code assigns them.
Imports System.Windows
Imports System.Windows.Controls

Partial Module MainMod
    Friend Msg As String
    ''' <summary>
    ''' Three Integer fields are declared in one statement, and each is a separate shared value that
    ''' starts at zero.
    ''' </summary>
    Friend CursorX, ColumnIndex, ConnectingScanIndex As Integer

    ''' <summary>
    ''' No bounds are given, so the array is Nothing until it is ReDim'd or assigned and must be
    ''' checked before indexing.
    ''' </summary>
    Friend Linum() As Integer '### Array to store index of selections
    Friend CanvasSizeRatio As Double
    Friend UnitFormat As String
    Friend UnitFormatB As String
    Friend InchmmFormat As String


    ''' <summary>
    ''' These coefficients are Single, so mixing them with the Double extents widens them, and
    ''' storing a result back into a Single drops precision beyond about seven digits.
    ''' </summary>
    Friend ManningCoefficient As Single
    Friend RationalK As Single
    Friend GrateWeirCoefficient As Single
    Friend CurbK As Single
    Friend CurbWeirCoefficient As Single
    Friend ManholeDiameter As Single
    Friend GutterKc As Single
    Friend ComboWeirCoefficient As Single
    Friend SiFlowFactor As Single
    Friend SIIntensity As Single
    Friend SIInch As Single
    Friend SIAcre As Single
    Friend InchesPerFt As Single
    Friend UnitIn As String
    Friend UnitFeet As String
    Friend UnitAcre As String
    Friend UnitArea As String
    Friend UnitQ As String
    Friend UnitVol As String
    Friend UnitVel As String
    Friend UnitSlope As String
    Friend UnitIntensity As String
    ''' <summary>
    ''' Each file is kept as a separate name and path pair; VB concatenation treats a Nothing string
    ''' as empty.
    ''' </summary>
    Friend SwsFilename As String ' ### Current project file
    Friend SwsFilePath As String
    Friend XMLFilename As String ' ### XML file
    Friend XMLFilePath As String
    Friend DXFFilename As String ' ### DXF file
    Friend DXFFilePath As String
    Friend DXFLineInFileName As String ' ### DXF file, a separate line input file
    Friend DXFLineInFilePath As String
    Friend BGImageFilename As String ' ### Background Image file
    Friend BGImageFilePath As String
    Friend TINSurfaceFilename As String ' ### Surface file 1
    Friend TINSurfaceFilePath As String
    Friend TINSurfaceFilenameEx As String ' ### Surface file 2
    Friend TINSurfaceFilePathEx As String
    Friend LandXMLFilename As String ' ### LandXML file
    Friend LandXMLFilePath As String
    Friend MapxMax As Double
    Friend MapxMin As Double
    Friend MapyMax As Double
    Friend MapyMin As Double
    Friend DXFMaxX As Double
    Friend DXFMaxY As Double
    Friend DXFMinX As Double
    Friend DXFMinY As Double
    ''' <summary>
    ''' These are unbounded two-dimensional arrays, so their shape is fixed by the first ReDim, and
    ''' ReDim Preserve can only resize the last dimension.
    ''' </summary>
    Friend DXFL(,) As Single
    Friend DXFA(,) As Single
    Friend DXFLayer() As String
    Friend DXFColor() As Integer
    Friend DXFBackOn As Boolean
    Friend sData As String
    Friend XMLMaxX As Double
    Friend XMLMaxY As Double
    Friend XMLMinX As Double
    Friend XMLMinY As Double
    Friend XMLBackOn As Boolean
    ''' <summary>
    ''' The WPF brushes stay Nothing until they are assigned.
    ''' </summary>
    Friend TINColorP As Media.SolidColorBrush
    Friend TINColorEx As Media.SolidColorBrush

    '###Variables used for the 3D TINS
    Friend TINary3d() As Media.Media3D.Point3D
    ''' <summary>
    ''' Point3D is a structure, so elements of a newly sized array are (0,0,0) rather than Nothing.
    ''' </summary>
    Friend TINOrder() As Media.Media3D.Point3D
    Friend xMax3d As Double
    Friend yMax3d As Double
    Friend xMin3d As Double
    Friend yMin3d As Double
    Friend elevMin3d As Double
    Friend elevMax3d As Double
    Friend GroundStations() As Single
    Friend GroundElevations() As Single
    Friend SurfName As String

    '###Variables used for the 3D TINS Ex
    Friend TINary3dEx() As Media.Media3D.Point3D
    Friend TINOrderEx() As Media.Media3D.Point3D
    Friend xMax3dEx As Double
    Friend yMax3dEx As Double
    Friend xMin3dEx As Double
    Friend yMin3dEx As Double
    Friend elevMin3dEx As Double
    Friend elevMax3dEx As Double
    Friend GroundStationsEx() As Single
    Friend GroundElevationsEx() As Single
    Friend SurfNameEx As String

    Friend IDFColors() As Media.SolidColorBrush
    Friend DXFLColor() As Media.SolidColorBrush
    Friend DXFAColor() As Media.SolidColorBrush
    Friend IDFChartTitle As String
    Friend IDFDevMethod As Integer
    Friend LineNo As Integer
    ''' <summary>
    ''' Four Double fields are declared together, and each one starts at zero.
    ''' </summary>
    Friend CurrentX, EndX, CurrentY, EndY As Double
    Friend LXC() As Single
    Friend LYC() As Single

    Friend TotalA As Single
    Friend Comp As Single

    Friend DInletLength As Single
    Friend DThroatHt As Single
    Friend DGrateArea As Single
    Friend DGrateWidth As Single
    Friend DGrateLength As Single
    Friend DefaultSx As Single
    Friend DefaultSw As Single
    Friend DGutterWidth As Single
    Friend DDepressed As Single
    Friend DGutterNv As Single
    Friend DStrLen As Single
    Friend DStrWid As Single

    Friend ProjTitle As String
    Friend FollowGrade As Boolean
    Friend Cap As Integer
    Friend Syst As Integer
    Friend ICCheck As Boolean
    ''' <summary>
    ''' The array has no bounds, so it is Nothing until it is sized.
    ''' </summary>
    Friend TotalCount() As Integer
    Friend CustomCols As Integer
    Friend CustomCols1 As Integer
    Friend CustomCols2 As Integer
    Friend CustomHeadings As String

    Friend GutterVel As Single

    Friend Crossing As MyCrossing

    Friend rCrossing As MyCrossing

End Module
