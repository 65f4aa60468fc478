Option Explicit On

Imports System.Data.OleDb
Imports System.Drawing
Imports Microsoft.Win32
Imports C1.WPF.FlexGrid
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives
Imports System.IO
Imports System.Net.Security
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes


Imports System.ComponentModel
Imports System.Windows.Markup
Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' The work area excludes the taskbar and is read once, when the window is constructed.
    ''' </summary>
    Dim WorkHt As Double = SystemParameters.WorkArea.Height
    Dim WorkWd As Double = SystemParameters.WorkArea.Width
    Dim LetsCancel As Boolean = False
    Dim Tributaries As Boolean = False
    '
    Dim ib As ImageBrush = New ImageBrush       ' Background image brush
    Dim ibScaleFactor As Single = 1       ' Background image scale factor
    Dim MapTrGrp As TransformGroup = New System.Windows.Media.TransformGroup  ' Map transforms to go from screen to world coordinates
    Private move As TranslateTransform = New System.Windows.Media.TranslateTransform ' Translate transform to later place in the group
    Private scale As ScaleTransform = New System.Windows.Media.ScaleTransform ' Scale transform to later place in the group
    '
    Dim ibp As ImageBrush = New ImageBrush       ' Background image brush
    Dim ibpScaleFactor As Single = 1       ' Background image scale factor
    Dim MapTrGrpp As TransformGroup = New System.Windows.Media.TransformGroup  ' Map transforms to go from screen to world coordinates
    Private movep As TranslateTransform = New System.Windows.Media.TranslateTransform ' Translate transform to later place in the group
    Private scalep As ScaleTransform = New System.Windows.Media.ScaleTransform ' Scale transform to later place in the group
    Dim ShowSectionPl As Boolean = True
    Dim ShowChannelPl As Boolean = True
    Dim DrawCurvedPl As Boolean = True
    Dim DrawFlowPaths As Boolean = False
    Dim tin As New System.Windows.Shapes.Path
    Dim tinPl As New System.Windows.Shapes.Path
    Dim TINIsVisible As Boolean = False
    Dim BeginX As Integer = 0
    Dim YTicks As Integer = 5
    Dim ImAdjusting As Boolean = False
    Dim ImReversing As Boolean = False
    '
    ' Boolean variables in mouse events and such
    Dim WithEvents Tb As New TextBox
    Dim ImAddingTextBox As Boolean = False
    Dim ImAddingText As Boolean = False
    Dim ImMovingText As Boolean = False
    Dim ImEditingText As Boolean = False
    Dim BackMapOn As Boolean = False        ' For background image
    Dim ImAddingControlPt As Boolean = False   ' Is control point being added?
    '
    ' Boolean variables to determine if important worldfile data are changed
    Dim WorldFileInUse As Boolean = False
    '
    ' For working with DXF files
    Dim DXFPath As System.Windows.Shapes.Path = New System.Windows.Shapes.Path
    '
    Dim ChThickness As Integer = 5
    Dim OverBThickness As Integer = 20
    Dim SecCirRad As Integer = 16
    Dim SecLen As Single = 50 ' ft
    '
    ' Dealing with the mouse cursor
    Dim MousePoint As System.Windows.Point = New System.Windows.Point  ' point structure for the mouse cursor position
    Dim IsDragging As Boolean = False        ' Dragging a point with mouse
    Dim IsPanning As Boolean = False        ' Dragging the map with mouse
    Dim ImAddingReach As Boolean = False    ' New reach is being added
    Dim ImEditingReach As Boolean = False   ' New reach is being edited
    Dim ImAddingSections As Boolean = False  ' Sections are being added
    Dim ImAddingIneffL As Boolean = False    ' Section to the left of the LOB is being added
    Dim ImAddingIneffR As Boolean = False    ' Section to the right of the ROB is being added
    Dim SecType As String = "" ' Section type variable
    Dim ImEditingSection As Boolean = False  ' Section is being edited
    Dim DragSelector As Boolean = False      ' Selecting boundary is for selecting things, not zooming
    Dim MouseX As Double = 0.0    ' Current mouse X location
    Dim MouseY As Double = 0.0    ' Current mouse Y location
    Dim SnapCir As New Ellipse    ' Circlemarker from snapping to a point
    Dim RChJ As New Ellipse     ' Circlemarker for reach end/beginning junctions
    Dim RGeometry As New PathGeometry         ' Overall path geometry for all the reach centerlines
    Dim NewChSec As New Line      ' Variable for most recent channel section
    Dim StaInc As Single = 10     ' Increment in stationing distance for a reach for sections on grid
    '
    ' Editing on the grid
    Dim GridEditing As Boolean = False
    Dim ReportNumber As Integer = 0
    Dim RepStep As Integer = 1
    '
    ' Getting the flow paths
    Dim Asterisk As String = ""
    '
    ' Report addition notes and junctions
    Dim Notes As String = ""
    Dim Notes2 As String = ""
    '
    ' For fixing the left arrow key, ControlCollection, etc.
    Dim StillGridEditing As Boolean = False
    '
    ' Groups for XAML
    '
    ' Group for channel section options
    Private WithEvents ChShape As New System.Windows.Controls.ComboBox
    Private WithEvents ChTw As New System.Windows.Controls.ComboBox
    Private WithEvents ChStaEl As New System.Windows.Controls.Button
    '
    ' Group for culvert section options
    Private WithEvents CulvShape As New System.Windows.Controls.ComboBox
    Private WithEvents CulvNv As New System.Windows.Controls.ComboBox
    Private WithEvents CulvInlet As New System.Windows.Controls.ComboBox
    '
    ' Group for scour options; abutment shape
    Private WithEvents ScourPierShape As New System.Windows.Controls.ComboBox
    Private WithEvents ScourAbutShape As New System.Windows.Controls.ComboBox

    ' Controls of the window

    '
    ' Channel Studio is started up
    Public Sub Initialize()
        '
        SetWindowTitle()
        '
        ' Hide the control points for now
        CntrlPtOut1.Visibility = Visibility.Hidden
        CntrlPtIn1.Visibility = Visibility.Hidden
        CntrlPtOut2.Visibility = Visibility.Hidden
        CntrlPtIn2.Visibility = Visibility.Hidden
        '
        ' Elements of the status bar
        StatusBarBGImageName.Text = ""
        StatusBarSecNo.Text = ""
        StatusBarSecL.Text = ""
        StatusBarReachL.Text = ""
        '
        ' A group of elements in the sidebar that need to be hidden
        ButElAdjust.Visibility = Visibility.Collapsed
        ElAdjust.Visibility = Visibility.Collapsed
        ButReverse.Visibility = Visibility.Collapsed
        BordSep3.Visibility = Visibility.Collapsed
        BordSep1.Visibility = Visibility.Collapsed
        BordSep2.Visibility = Visibility.Collapsed
        ButLOBLeft.Visibility = Visibility.Collapsed
        ButLOBRt.Visibility = Visibility.Collapsed
        LabLOB.Visibility = Visibility.Collapsed
        ButROBLeft.Visibility = Visibility.Collapsed
        ButROBRt.Visibility = Visibility.Collapsed
        LabROB.Visibility = Visibility.Collapsed
        BordSep4.Visibility = Visibility.Collapsed
        ButAddIneffL.Visibility = Visibility.Collapsed
        ButAddIneffR.Visibility = Visibility.Collapsed
        ButDelIneff.Visibility = Visibility.Collapsed
        BordSep7.Visibility = Visibility.Collapsed
        ButSECIncrease.Visibility = Visibility.Collapsed
        LabSEC.Visibility = Visibility.Collapsed
        ButSECDecrease.Visibility = Visibility.Collapsed
        CheckScourSec.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Window shown method loading settings
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        '
        ' Restore the settings, including the Window Size
        Try
            Dim winRect As Rect = My.Settings.WindowPosition
            ' A stored rectangle with both width and height at zero counts as never saved, so the
            ' window falls back to filling the work area.
            If winRect.Width > 0 Or winRect.Height > 0 Then
                Me.Top = winRect.Top
                Me.Left = winRect.Left
                ' Only the position is restored when the window sizes itself to its content; the
                ' stored width and height apply only in manual sizing.
                If Me.SizeToContent = Windows.SizeToContent.Manual Then
                    Me.Width = winRect.Width
                    Me.Height = winRect.Height
                End If
            Else
                Me.Width = WorkWd
                Me.Height = WorkHt
                ' Width already equals the work area width, so this offset is 0; for a 1920 wide
                ' work area, (1920 - 1920) * 0.5 = 0.
                Me.Left = (WorkWd - Me.Width) * 0.5
                Me.Top = (WorkHt - Me.Height) * 0.5
                Me.WindowState = Windows.WindowState.Normal
                ' CenterScreen takes effect when the window is first shown.
                Me.WindowStartupLocation = WindowStartupLocation.CenterScreen
            End If
        Catch ex As Exception
            Me.Width = WorkWd
            Me.Height = WorkHt
            Me.Left = (WorkWd - Me.Width) * 0.5
            Me.Top = (WorkHt - Me.Height) * 0.5
            Me.WindowState = Windows.WindowState.Normal
            Me.WindowStartupLocation = WindowStartupLocation.CenterScreen
        End Try
        '
    End Sub

    Private Sub MenuExit_Click(sender As Object, e As RoutedEventArgs) Handles MenuExit.Click
        ' Exiting from the menu skips the confirmation in MainWindow_Closing but still goes
        ' through the save prompt.
        ExitFromMenu = True
        Me.Close()
    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If ExitFromMenu = False Then
            Dim Result = MessageBox.Show("Exit Channel Studio?", "Close Channel Studio", MessageBoxButton.YesNo, MessageBoxImage.Question)
            '
            Select Case Result
                Case MessageBoxResult.No
                    ' Answering No keeps the window open, skipping the save prompt and the
                    ' position save.
                    e.Cancel = True
                    Exit Sub
                Case MessageBoxResult.Yes
            End Select
        End If
        '
        LetsCancel = False
        SaveProjectDialog()
        If LetsCancel Then
            ' Reset so a later close attempt starts fresh.
            LetsCancel = False
            e.Cancel = True
            Exit Sub
        End If
        ' Saved only after the close is certain, so a cancelled close stores nothing;
        ' RestoreBounds holds the normal-state bounds even when the window is maximized or
        ' minimized.
        My.Settings.WindowPosition = Me.RestoreBounds
        My.Settings.Save()

        ' Ends the whole application, not just this window.
        Application.Current.Shutdown()

    End Sub
    '
    ' The main window is loaded up with possible background map
    Private Sub MainWindow_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered

        ' Runs after the first render, so the sidebar controls are collapsed only once the window
        ' has been drawn.
        Initialize()
        '
        ' Reset the WindowState Property to Normal (this is a repair to a glitch in Windows 10)
        WindowState = System.Windows.WindowState.Normal
        '
        ' The license checks. If not registered, collect the registration info
        ' If registered, compare with the time on the system
        Try

            ' Register is modal; the title is refreshed only if registration actually succeeded.
            If My.Settings.IsReg = False Then
                Dim RegInfo As New Register
                RegInfo.ShowDialog() ' Collects registration info
                If My.Settings.IsReg Then SetWindowTitle()
            End If

            ' And evaluates both sides, so a null serial number throws here and lands in the catch
            ' below.
            If My.Settings.SerialNumber.StartsWith("Sub") And My.Settings.IsReg = True Then
                ' Round-tripping through the "u" format drops fractional seconds; only the date
                ' part is compared below.
                Dim TodayDate As Date = CDate(Date.Now.ToString("u"))
                Select Case Date.Compare(TodayDate.Date, My.Settings.ExpDate.Date)
                    ' Expiry day itself and any earlier date need no action.
                    Case Is <= 0
                    Case Is > 0
                        ' Seven-day grace period: expiring on the 1st, the 8th is 7 days past and
                        ' still passes; from the 9th, 8 days past, activation is tried.
                        If (TodayDate.Date - My.Settings.ExpDate.Date).Days > 7 Then
                            ActivateEDDProduct("License Check", My.Settings.SerialNumber)
                            ' ExpDate is read again after the activation call, so only an expiry
                            ' date still more than 7 days past clears the registration.
                            If (TodayDate.Date - My.Settings.ExpDate.Date).Days > 7 Then
                                My.Settings.IsReg = False
                                ' Saved at once so the lapsed state persists even if the
                                ' application stops before closing normally.
                                My.Settings.Save()
                            End If
                        End If
                End Select
            End If

        Catch ex As Exception
            ' Any failure in the license checks is shown and startup continues.
            MsgBox(ex.Message)
        End Try

        ' Refreshed again so the title reflects a registration cleared above.
        SetWindowTitle()

    End Sub

End Class
