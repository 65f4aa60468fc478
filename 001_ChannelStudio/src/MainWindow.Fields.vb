Imports System.IO
Imports System.Math
Imports System.Deployment.Application
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Controls.Primitives
Imports C1.WPF.FlexGrid
Imports System.Xml.Serialization
Imports System.Security.Permissions


Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' ExitFromMenu and LetsCancel start as False until code sets them.
    ''' </summary>
    Private ExitFromMenu As Boolean

    'Variables for section plot drawing
    ''' <summary>
    ''' These bounds are separate Double fields from xMin, xMax, yMin and yMax, so changing the
    ''' working bounds leaves this set unchanged.
    ''' </summary>
    Private OrigxMin, OrigxMax, OrigyMin, OrigyMax As Double
    Private SetDx As Double

    'Variable for panning surveyed cross section background plot image
    Private TotMoveX As Single
    Private TotMoveY As Single

    'Variables for panning backdrop map image
    Private TotMoveXp As Single
    Private TotMoveYp As Single

    'Plan view and Longitudinal profile view graphcs plate variables
    Private XMLPlanFilename As String
    Private XMLPlanPath As String

    'Ground surface
    Private TINSurfaceWS As System.Windows.Media.Media3D.Point3D()
    ''' <summary>
    ''' Names declared together on one line with a single As clause all get that type, so these four
    ''' are Double.
    ''' </summary>
    Private xMaxS, xMinS, yMaxS, yMinS As Double
    Private BottomY As Integer
    Private TopY As Integer
    Private Scy As Single
    Private XTicks As Integer
    Private TotalX As Single
    Private TotalY As Single

    'Longitudinal profile plot variables
    ''' <summary>
    ''' Each of these eight edge arrays is Nothing until sized and is sized on its own. ReDim of one
    ''' leaves the others at their old length.
    ''' </summary>
    Private ChEdgeLX As Single()
    Private ChEdgeLY As Single()
    Private ChEdgeRX As Single()
    Private ChEdgeRY As Single()
    Private WSEdgeLX As Single()
    Private WSEdgeLY As Single()
    Private WSEdgeRX As Single()
    Private WSEdgeRY As Single()

    'Channel plan view plate DXF save variables
    Private DXFPlanFilename As String
    ''' <summary>
    ''' All four plan bounds share the Double type from the one As clause.
    ''' </summary>
    Private xMaxPr, xMinPr, yMaxPr, yMinPr As Double
    Private StartSecProf As Integer
    Private EndSecProf As Integer

    '3D plan view plate variables
    Private xMax3D, xMin3D As Double
    Private yMax3D, yMin3D As Double

    'Variables for 3D plan view plate control point area
    Private Xt As Single
    ''' <summary>
    ''' These are Single, which keeps about 7 significant digits. A value such as 1234567.8 is
    ''' stored as 1234568.
    ''' </summary>
    Private Yt As Single
    Private Zt As Single
    Private Xu As Single
    Private Yu As Single
    Private Zu As Single
    Private PFX As Single
    Private PFY As Single
    Private PFZ As Single
    Private TotDist3D As Single
    Private AbL3D As Single
    Private AbR3D As Single
    ''' <summary>
    ''' ABL3DElev and ABR3DElev are Nothing until sized, just like the edge arrays above.
    ''' </summary>
    Private ABL3DElev As Single()
    Private ABR3DElev As Single()
    Private StartSec3D As Integer
    Private EndSec3D As Integer
    ''' <summary>
    ''' Point is a structure, so the elements of a newly sized two-dimensional Point array all start
    ''' at (0, 0) rather than Nothing.
    ''' </summary>
    Private PlotAbutL3D As System.Windows.Point(,)
    Private PlotAbutR3D As System.Windows.Point(,)

    'Variables for adiustting plan view size
    Private MaxX As Single
    Private MaxY As Single
    Private MinX As Single
    Private MinY As Single

    'Variable for printing plan view
    Private OffsetX As Double
    Private OffsetY As Double
    Private StartX, StartY As Double
    Dim CopySecNo As Integer
    ''' <summary>
    ''' result stays Nothing until a hit test stores a value in it.
    ''' </summary>
    Private result As HitTestResult
    Private SnapToLine As Point
    Private SnapDnsRn As Integer
    Private SecSta As Single
    Private BeginSta As Single
    Private EndSta As Single
    Private RInc As Single

    'Grid view data input
    Private LastRow As Integer

#Region "Menu Things"
    ''' <summary>
    ''' RibbonWindow has the type of this class but is a separate field. It stays Nothing unless
    ''' something assigns it.
    ''' </summary>
    Friend WithEvents RibbonWindow As MainWindow
#End Region
End Class
