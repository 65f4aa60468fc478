' Holds the private state of a WPF window that belongs to a partial class: scale ratios, extents,
' offsets, snap and drag values, pan and edit flags, per-line arrays and file names. No methods
' are here, so every field keeps its type default until other code assigns it. The imports make
' grid, chart, file, dialog, XML serialization, ink and sound types available.
Imports C1.WPF.FlexGrid
Imports System.IO
Imports Microsoft.Win32
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic
Imports System.Windows.Ink
Imports System.Media
Imports C1.WPF.C1Chart

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region " Variable Declarations"

    ''' <summary>
    ''' Until assigned, Double, Single and Integer fields read as zero, Boolean fields as False, and
    ''' String fields as Nothing.
    ''' </summary>
    Private CanvasSizeRatio2 As Double
    Private CanvasSizeRatio3 As Double

    Private SnapDivNo As Integer

    Private LastRow As Integer

    Private OffsetX As Double
    Private OffsetY As Double
    Private SetDxLab As Double
    Private ImMovingInlId As Boolean
    Private ImMovingLineId As Boolean
    Private PendingLabelNo As Integer

    Private StartX As Double
    Private StartY As Double
    Private MStartX As Double
    Private MStartY As Double
    Private HitLineName As String
    Private SnapDnsLn As Integer

    Private SetDx As Double

    Private TotMoveX As Double
    Private TotMoveY As Double

    Private xMax As Double
    Private xMin As Double
    Private yMax As Double
    Private yMin As Double
    Private DragDeltaX As Double
    Private DragDeltaY As Double

    Private OrigxMin As Double
    Private OrigxMax As Double
    Private OrigyMin As Double
    Private OrigyMax As Double

    Private MaxX As Double
    Private MaxY As Double
    Private MinX As Double
    Private MinY As Double

    ''' <summary>
    ''' An array declared with empty parentheses holds no array at all. Indexing it before a ReDim
    ''' or an assignment throws a NullReferenceException, and a ReDim without Preserve discards any
    ''' earlier contents.
    ''' </summary>
    Private DaOffset() As Single
    Private NLines As Integer

    Private xMax2 As Double
    Private xMin2 As Double
    Private yMax2 As Double
    Private yMin2 As Double

    Private XCord() As Double
    Private YCord() As Double

    Private BeginY As Single
    ''' <summary>
    ''' BeginX and Scx are Integer while their neighbours are Single. A fractional value converted
    ''' into them is rounded to a whole number, with halves going to the even side, so 2.5 becomes
    ''' 2.
    ''' </summary>
    Private BeginX As Integer
    Private EndY As Single
    Private Scy As Single
    Private Scx As Integer
    Private XTicks As Integer

    Private IsPanningProfile As Boolean
    Private IsEditingProfile As Boolean
    Private LeaderLabX() As Single                          'leader lab offset X from tail position
    Private LeaderLabY() As Single                          'leader lab offset Y from tail position
    Private LeaderLabEdited As Boolean                      'true after user has moved  the label
    Private LabelY() As Single                              'holds the label location

    Private ProfLineNo As Integer
    Private LineIndex As Integer
    Private ElevChange As Single
    Private InvUBak() As Single
    Private InvDBak() As Single
    Private LTypeBak() As Integer
    Private PRiseBak() As Single
    Private PSpanBak() As Single
    Private GeDBak() As Single
    Private GeBak() As Single
    Private NbBak() As Integer

    Private DXFProfFilename As String
    Private DXFProfPath As String
    Private DXFPlanFilename As String
    Private DXFPlanPath As String


    Private PipeSpan As Single
    Private PipeLen As Integer

    Private xMax3 As Double
    Private xMin3 As Double
    Private yMax3 As Double
    Private yMin3 As Double

    Private CenterlineX As Single
    Private CenterlineY As Single

    Private IsPanningSurface As Boolean
    Private IsEditingSurface As Boolean
    Private YZero As Single
    Private XZero As Single
    Private MaxXSurf As Single
    Private Scy3 As Single
    Private TickInterval As Integer

    Private RepFirst As Integer
    Private RepLast As Integer

    ''' <summary>
    ''' TempMH and result are references that stay Nothing until set, so reading a member of either
    ''' one first throws.
    ''' </summary>
    Private TempMH As System.Windows.Shapes.Ellipse
    Private result As System.Windows.Media.HitTestResult
    ''' <summary>
    ''' Point is a structure, so SnapToLine is never Nothing and starts at (0, 0).
    ''' </summary>
    Private SnapToLine As System.Windows.Point

    Private StmFilename As String
    Private StmFilePath As String

#End Region


End Class
