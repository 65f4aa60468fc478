' Holds the main window's shared state and the conversions between world coordinates and its three
' drawing canvases, plus the constructor that restores the window's placement. Each conversion
' pair maps a world range (xMin..xMax and yMin..yMax, or the 2 and 3 variants) linearly onto a
' canvas's Width and Height, and each world function is the exact inverse of its canvas function.
' Y is flipped so that larger world values sit higher on screen. The range fields must be set,
' with min and max different, before any conversion runs, since an equal min and max divides by
' zero.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes


Partial Public Class MainWindow
    Inherits Window

    Dim ExitFromMenu As Boolean = False
    Dim ImLoading As Boolean = False
    Private WithEvents DrainAreaContextMenu As New ContextMenu          'Drain area context menu
    Private WithEvents dacmMenuItem As New MenuItem
    ''' <summary>
    ''' The work area is read once, when the window object is built, and the constructor's default
    ''' sizing uses these values.
    ''' </summary>
    Dim WorkHt As Double = SystemParameters.WorkArea.Height
    Dim WorkWd As Double = SystemParameters.WorkArea.Width
    Dim IconWid As Integer = 20
    Dim IconHt As Integer = 20
    Dim SnapCir As New Ellipse 'draws circle
    Dim CrossLine As New Line 'draws to crossing under mouse
    Dim DivCir As New Ellipse 'for measure tool
    Dim DivLb As New Label 'for measure tool
    Private WithEvents MainComboBox As New ComboBox
    Private WithEvents TcComboBox As New ComboBox
    Private WithEvents LineTypeSelector As New ComboBox
    Private WithEvents Benchcmb As New ComboBox
    Private WithEvents InlTypecmb As New ComboBox
    Private WithEvents InlLoccmb As New ComboBox
    Private WithEvents InletBypassComboBox As New ComboBox
    Private WithEvents CrossShape As New ComboBox
    Private WithEvents ButCompC As New Button
    Private WithEvents Tr55Button As New Button
    Private WithEvents InlEdgecmb As New ComboBox
    Private WithEvents HeadwallWeirComboBox As New ComboBox
    Private WithEvents Outfallcmb As New ComboBox
    Dim GridEditing As Boolean = False
    Dim StillGridEditing As Boolean = False
    Dim EditingSection As Boolean = False
    Dim StillCrossEditing As Boolean = False
    ''' <summary>
    ''' Rows of the lines input grid that hold the invert and surface elevations, down and up;
    ''' ButReversePipes_Click swaps each pair (13/15, 19/20) and SetupPipesInputGrid heads them.
    ''' </summary>
    Dim IeDnRow As Integer = 13 'for lines input data grid
    Dim IeUpRow As Integer = 15
    Dim GeDnRow As Integer = 19
    Dim GeUpRow As Integer = 20
    Dim ReverseInputs As Boolean = False
    Dim ShowSurface As Boolean = False
    Dim MousePoint As New Point
    Dim IsDragging As Boolean = False           'mouse moving selection line
    Dim IsPanning As Boolean = False        'mouse scrolling to pan canvas
    Dim ImAddingLines As Boolean = False
    Dim ImAddingChannel As Boolean = False
    Dim ImAddingDrainArea As Boolean = False
    Dim DrawingDrainArea As Boolean = False
    Dim DAPointCount As Integer = 0
    Dim ImAddingCrossing As Boolean = False
    Dim ImEditingCrossing As Boolean = False
    Dim CrossEnd As Integer = 0
    Dim DragSelector As Boolean = False     'mouse selecting lines with Selector
    Dim MouseX As Double = 0
    Dim MouseY As Double = 0
    Dim InletView As Boolean = True
    Dim UpstreamView As Boolean = True
    Private WithEvents EditTextBox As New TextBox   'color user line input textbox
    Dim ImAddingTextBox As Boolean = False    'color user line text box
    Dim ImAddingText As Boolean = False
    Dim ImMovingText As Boolean = False
    Dim ImEditingText As Boolean = False
    Dim UDefLabScaleFactor As Single = 1
    'Auto drafting
    Dim ImEditing As Boolean = False
    Dim ImMoving As Boolean = False
    Dim ImHit As Boolean = False
    'Degrees
    Dim DegreesPerRadian As Single = 57.29578
    Dim HalfTurnDegrees As Single = 180
    Dim FullTurnDegrees As Single = 360
    'settings for new text lines
    Dim LengthLock As Boolean = False
    Dim AngleLock As Boolean = False
    Dim ManholeLock As Boolean = True
    'Map import
    Dim TinSurfacePath As Path = New Path
    Dim ImportingLines As Boolean = False
    Dim BackMapOn As Boolean = False
    Dim BackMapBrush As ImageBrush = New ImageBrush
    Dim ibScaleFactor As Single = 1
    Dim ImAddingControlPt As Boolean = False
    Dim WorldFileInUse As Boolean = False
    Dim ProfileImageBrush As ImageBrush = New ImageBrush
    Dim ibpScaleFactor As Single = 1
    Dim MapTrGrp As New TransformGroup
    Dim move As New TranslateTransform
    Dim scale As New ScaleTransform
    Dim DaWaterBrush As New LinearGradientBrush
    Dim WaterColor3 As New GradientStop
    Dim WaterColor4 As New GradientStop
    Dim YTicks As Integer = 5   'keeps the scale the same for both hmax and v
    Dim ProfFontScale As Integer = 0
    Dim UserScy As Single = 0
    Dim UserScx As Integer = 0
    Dim ImMovingProfLdr As Boolean = False   'profile label text being moved
    Dim ProfIntLinesOn As Boolean = True
    Dim ProfVertLinesOn As Boolean = True
    Dim ProfLeadersOn As Boolean = True
    Dim Prof3DOn As Boolean = True
    Dim ProfLineLabOn As Boolean = True
    Dim ProfGrndOn As Boolean = True
    Dim ProfHGLOn As Boolean = True
    Dim ProfEGLOn As Boolean = True
    Dim MaxSavedProfiles As Integer = 50
    ''' <summary>
    ''' Both arrays are sized once from MaxSavedProfiles at construction, with an inclusive VB upper
    ''' bound giving 51 profile slots (0 to 50). Changing MaxSavedProfiles later does not resize
    ''' them.
    ''' </summary>
    Dim SelSetSaved(MaxSelections, MaxSavedProfiles) As Integer    'store saved pipes and structures
    Dim ProfName(MaxSavedProfiles) As String 'profiles
    Dim SurfWaterOn As Boolean = True
    Dim HGLBrush As New SolidColorBrush(Color.FromRgb(37, 141, 218))
    Dim ApronSectionView As Boolean = True  'Section Views
    'Storm Report
    Dim ReportNumber As Integer = 0
    Dim RepStep As Integer = 1
    Dim Asterisk As String = ""
    Dim Notes As String = ""
    Dim Notes2 As String = ""
    Dim Notes3 As String = ""
    Dim Notes4 As String = ""
    Dim Notes5 As String = ""
    Dim Notes6 As String = ""
    Dim Notes7 As String = ""
    Dim Notes8 As String = ""
    Dim DXFPath As Path = New Path      'for exporting profiles to DXF file
    Dim ImportIDFCurves As Boolean = False
    Dim Hydraflow As Boolean = False
    Dim C3DSTMFileVersion As Integer = 0

    Public Function XCanvas(CX As Double) As Double
        ' X is shifted by xMin and scaled to the canvas width. For example, with xMin 0, xMax 100
        ' and a width of 500, CX 20 gives 100.
        XCanvas = (CX - xMin) * Canvas1.Width / (xMax - xMin)
    End Function
    Public Function YCanvas(CY As Double) As Double
        ' WPF canvas Y grows downward, so the scaled offset is subtracted from Height. For
        ' example, with yMin 0, yMax 50 and a height of 400, CY 10 gives 400 - 80 = 320.
        YCanvas = Canvas1.Height - (CY - yMin) * Canvas1.Height / (yMax - yMin)
    End Function    ' world to canvas coordinate conversions
    Public Function GetCurrentX(element As UIElement) As Double  'tooltip display
        ' This reads the Canvas.Left attached property. If Left was never set on the element,
        ' WPF's default of NaN is returned.
        GetCurrentX = element.GetValue(Canvas.LeftProperty)
    End Function
    Public Function XWorld(WX As Double) As Double
        ' This inverts XCanvas. With the same 0..100 range and width of 500, canvas X 100 gives
        ' back 20.
        XWorld = WX * (xMax - xMin) / Canvas1.Width + xMin
    End Function
    Public Function YWorld(YW As Double) As Double
        ' This inverts YCanvas. With yMin 0, yMax 50 and a height of 400, canvas Y 320 gives 0 -
        ' (320 - 400) * 50 / 400 = 10.
        YWorld = yMin - (YW - Canvas1.Height) * (yMax - yMin) / Canvas1.Height
    End Function    'canvas to world coordinates
    Public Function XCanvas2(X As Single) As Single 'for Canvas2 profile
        ' When the profile is reversed, distance is measured back from xMax2, so xMax2 lands at
        ' the left edge. For example, with 0..200 on a width of 1000, X 50 gives 750 reversed and
        ' 250 otherwise.
        If ProfReversed = True Then
            XCanvas2 = (xMax2 - X) * Canvas2.Width / (xMax2 - xMin2)
        Else : XCanvas2 = (X - xMin2) * Canvas2.Width / (xMax2 - xMin2)
        End If
    End Function
    Public Function YCanvas2(Y As Single) As Single
        ' This uses the same Y flip as YCanvas, but on the profile range and in Single precision.
        YCanvas2 = Canvas2.Height - (Y - yMin2) * Canvas2.Height / (yMax2 - yMin2)
    End Function
    Public Function XWorld2(X As Single) As Single
        If ProfReversed = True Then
            ' This must mirror XCanvas2's reversal so that a round trip returns the same value.
            ' Canvas X 750 with a range of 0..200 and a width of 1000 gives 200 - 150 = 50.
            XWorld2 = xMax2 - X * (xMax2 - xMin2) / Canvas2.Width
        Else : XWorld2 = X * (xMax2 - xMin2) / Canvas2.Width + xMin2
        End If
    End Function
    Public Function YWorld2(Y As Single) As Single
        YWorld2 = yMin2 - (Y - Canvas2.Height) * (yMax2 - yMin2) / Canvas2.Height
    End Function
    Public Function XCanvas3(X As Single) As Single
        ' Unlike Canvas2, Canvas3 has no reversed mode, so X always increases to the right.
        XCanvas3 = (X - xMin3) * Canvas3.Width / (xMax3 - xMin3)
    End Function
    Public Function YCanvas3(Y As Single) As Single
        YCanvas3 = Canvas3.Height - (Y - yMin3) * Canvas3.Height / (yMax3 - yMin3)
    End Function
    Public Function XWorld3(X As Single) As Single
        ' This is the inverse of XCanvas3, using the xMin3..xMax3 range.
        XWorld3 = X * (xMax3 - xMin3) / Canvas3.Width + xMin3
    End Function
    Public Function YWorld3(Y As Single) As Single
        YWorld3 = yMin3 - (Y - Canvas3.Height) * (yMax3 - yMin3) / Canvas3.Height
    End Function

    Public Sub New()
        InitializeComponent()
        Try
            ' The bounds come from the application settings. A stored Rect with zero width and
            ' zero height counts as no saved position.
            Dim SavedBounds As Rect = My.Settings.WindowPosition
            If SavedBounds.Width > 0 Or SavedBounds.Height > 0 Then
                Me.Top = SavedBounds.Top
                Me.Left = SavedBounds.Left
                ' The saved size is applied only when SizeToContent is Manual. Otherwise the
                ' window keeps sizing itself to its content and only the saved position is used.
                If SizeToContent = SizeToContent.Manual Then
                    Me.Width = SavedBounds.Width
                    Me.Height = SavedBounds.Height
                End If
            Else
                ' The default window fills 98% of the work area. The horizontal spare space is
                ' split evenly, and only 45% of the vertical spare space goes above the window.
                ' For example, a work area 1000 high gives a height of 980 and a Top of 9.
                Me.Width = WorkWd * 0.98
                Me.Height = WorkHt * 0.98
                Me.Left = (WorkWd - Me.Width) * 0.5
                Me.Top = (WorkHt - Me.Height) * 0.45
                WindowState = WindowState.Normal
                WindowStartupLocation = WindowStartupLocation.CenterScreen
            End If
        Catch ex As Exception
            ' Any failure while reading or applying the saved bounds falls back to the same
            ' default size and placement used when nothing was saved.
            Me.Width = WorkWd * 0.98
            Me.Height = WorkHt * 0.98
            Me.Left = (WorkWd - Me.Width) * 0.5
            Me.Top = (WorkHt - Me.Height) * 0.45
            WindowState = WindowState.Normal
            WindowStartupLocation = WindowStartupLocation.CenterScreen
        End Try
    End Sub

End Class
