' Manages the main window's lifetime around the open project file. The constructor restores the
' saved window bounds or falls back to a centered layout at 90% of the work area, and
' SetWindowTitle builds the caption from project state held in MainMod. Closing always runs in one
' order: an optional exit confirmation, then SaveProjectDialog, then writing the bounds and unit
' choice to settings, then shutting the application down. SaveProjectDialog and SaveDialog share
' MainMod.STXFilename and STXFilePath. A save goes straight to SaveProjectFile only when both are
' set; otherwise the file picker fills them first.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Ink
Imports System.Windows.Media
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Controls.Primitives
Imports C1.WPF.Excel
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports Microsoft.Windows.Controls.Ribbon
Imports System.Windows.Input
Imports System.Windows.Shapes

Partial Public Class MainWindow
    Inherits Window


    ''' <summary>
    ''' The work area excludes the taskbar. The constructor's default window size is 90% of these
    ''' two values.
    ''' </summary>
    Dim WorkHt As Double = SystemParameters.WorkArea.Height
    Dim WorkWd As Double = SystemParameters.WorkArea.Width
    ''' <summary>
    ''' Only the Exit menu item sets this, so the closing handler skips its confirmation prompt. A
    ''' close from the title bar leaves it False and asks first.
    ''' </summary>
    Dim ExitFromMenu As Boolean = False
    Dim BeginX As Integer = 0
    Dim YTicks As Integer = 5
    Dim SurfWaterOn As Boolean = True
    Dim WryMinAdjust(MainMod.Max) As Single
    Dim OryMinAdjust(MainMod.Max) As Single
    Dim CanvasRatio As Single = 1.3
    Dim WeirView As Integer = 0
    Dim OrView As Integer = 0
    Dim InletView As Boolean = True
    Dim InletCurbView As Integer = 0
    Dim InletDropCurbView As Integer = 0
    Dim InletDropGrateView As Integer = 0
    Dim MousePoint As Point = New Point
    Dim HGLBrush As New SolidColorBrush(Color.FromRgb(&H25, &H8D, &HDA))
    Dim LineDashArray As New DoubleCollection
    Dim LineColor As SolidColorBrush = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FF293955"), Color))
    Dim WeirBrush As New LinearGradientBrush
    Dim WeirColor1 As GradientStop = New GradientStop()
    Dim WeirColor2 As GradientStop = New GradientStop()
    Dim ChannelBrush As New LinearGradientBrush
    Dim DarkGreenColor1 As GradientStop = New GradientStop()
    Dim YellowGreenColor1 As GradientStop = New GradientStop()
    Dim DarkGreenColor2 As GradientStop = New GradientStop()
    Dim YellowGreenColor2 As GradientStop = New GradientStop()

    ''' <summary>
    ''' Copies the ribbon's selected tab index onto MainTab for indices 0 to 5. Any other index
    ''' leaves MainTab where it was.
    ''' </summary>
    Private Sub Ribbon_MouseUp(sender As Object, e As MouseButtonEventArgs)
        Select Case Ribbon.SelectedIndex
            Case 0 : MainTab.SelectedIndex = 0
            Case 1 : MainTab.SelectedIndex = 1
            Case 2 : MainTab.SelectedIndex = 2
            Case 3 : MainTab.SelectedIndex = 3
            Case 4 : MainTab.SelectedIndex = 4
            Case 5 : MainTab.SelectedIndex = 5
        End Select
    End Sub

    'Channels
    Dim CopyChNo As Integer = 0
    ''' <summary>
    ''' Declared WithEvents so that handler methods can bind to these controls through Handles
    ''' clauses.
    ''' </summary>
    Private WithEvents ChShape As New ComboBox
    Private WithEvents StationElevButton As New Button
    Private WithEvents ChMethodcmb As New ComboBox
    Private WithEvents ChUserDefQ As New Button

    'Inlets
    Dim CopyInNo As Integer = 0
    Private WithEvents InlTypecmb As New ComboBox
    Private WithEvents InlLoccmb As New ComboBox
    Private WithEvents InMethodcmb As New ComboBox
    Private WithEvents InUserDefQ As New Button

    'Weirs
    Dim CopyWrNo As Integer = 0
    Private WithEvents WrShapecmb As New ComboBox
    Private WithEvents WrMethodcmb As New ComboBox
    Private WithEvents WrUserDefQ As New Button

    'Orifices
    Dim CopyOrNo As Integer = 0
    Private WithEvents OrShapecmb As New ComboBox
    Private WithEvents OrMethodcmb As New ComboBox
    Private WithEvents OrUserDefQ As New Button

    'Pollutants
    Dim CopyHyNo As Integer = 0

    'Hydrographs
    'we use these values internally in the program
    '0 = second and we must convert them when populating the combobox list
    '1 = minutes
    '2 = hours
    '3 = days
    'this is for backwards compatibility with SQ2000
    Dim TimeUnits As Integer = 0
    Dim MinTrigger As Integer = 180
    Private WithEvents HyTypecmb As New ComboBox
    Private WithEvents HyFrequencycmb As New ComboBox
    Private WithEvents ButCompC As New Button
    Private WithEvents ButLagTR55 As New Button
    Private WithEvents Tccmb As New ComboBox

    'Green-Ampt Infiltration Model
    Dim CopyGwNo As Integer = 0
    Private WithEvents Gwfcmb As New ComboBox

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Try
            ' A saved rect with any positive width or height counts as a real saved position. An
            ' empty or zero rect falls through to the default layout.
            Dim r As Rect = My.MySettings.Default.WindowPosition
            If (r.Width > 0 Or r.Height > 0) Then
                Me.Top = r.Top
                Me.Left = r.Left
                ' Saved width and height are applied only when the window is not sizing itself to
                ' its content. Otherwise content sizing decides the size.
                If Me.SizeToContent = Windows.SizeToContent.Manual Then
                    Me.Width = r.Width
                    Me.Height = r.Height
                End If
            Else
                ' Example: a 1920 by 1040 work area gives a 1728 by 936 window at left 96 and top
                ' (1040 - 936) * 0.45 = 46.8, slightly above vertical center.
                Me.Width = WorkWd * 0.9
                Me.Height = WorkHt * 0.9
                Me.Left = (WorkWd - Me.Width) * 0.5
                Me.Top = (WorkHt - Me.Height) * 0.45
                Me.WindowState = Windows.WindowState.Normal
                ' CenterScreen makes the window center itself when it is first shown, whatever
                ' Left and Top were set to above.
                Me.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
            End If
        Catch ex As Exception
            ' Any failure reading the saved position, such as a missing or unreadable setting,
            ' falls back to the same centered 90% layout.
            Me.Width = WorkWd * 0.9
            Me.Height = WorkHt * 0.9
            Me.Left = (WorkWd - Me.Width) * 0.5
            Me.Top = (WorkHt - Me.Height) * 0.45
            Me.WindowState = Windows.WindowState.Normal
            Me.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
        End Try

    End Sub

    Public Sub SetWindowTitle()

        ' An empty title is replaced inside MainMod itself, so later reads of ProjTitle also see
        ' the default.
        If MainMod.ProjTitle = "" Then MainMod.ProjTitle = "New Project"
        ' With no file yet, the caption starts with the project title; after a save it starts with
        ' the file name. The application name and AppVersion follow, then a trial marker for
        ' unregistered copies, then the unit system.
        If MainMod.STXFilename = "" Then
            Me.Title = MainMod.ProjTitle & " - Studio Express 2025 " & MainMod.AppVersion
        Else
            Me.Title = MainMod.STXFilename & " - Studio Express 2025 " & MainMod.AppVersion
        End If
        If My.Settings.IsReg = False Then Me.Title = Me.Title & " - Trial Version"
        If MainMod.GoMetric = True Then
            Me.Title = Me.Title & " - Metric Units"
        Else
            Me.Title = Me.Title & " - U.S. Customary Units"
        End If

    End Sub

    Private Sub MenuExit_Click(sender As Object, e As RoutedEventArgs)
        ExitFromMenu = True
        Me.Close()
    End Sub

    Private Sub MainWindow_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Only a close not started from the menu asks first. Answering No cancels the close and
        ' returns before any save prompt or settings write.
        If ExitFromMenu = False Then
            Dim MsgDR As Object
            MsgDR = MessageBox.Show("Exit Studio Express?", "Close Studio Express", MessageBoxButton.YesNo, MessageBoxImage.Question)
            Select Case MsgDR
                Case MessageBoxResult.No  'dr = 7
                    e.Cancel = True
                    Return
                Case MessageBoxResult.Yes  'dr = 6
            End Select
        End If

        ' The save prompt runs only after the exit is confirmed, and nothing in it can cancel the
        ' close.
        SaveProjectDialog()

        'Save our window position
        My.Settings.WindowPosition = RestoreBounds
        My.Settings.GoMetric = MainMod.GoMetric
        My.Settings.Save()

        ' Shutdown ends the whole application, not just this window.
        Application.Current.Shutdown()

    End Sub

    Public Sub SaveProjectDialog()

        ' Prompts only when the project is marked as changed. Answering No just returns without
        ' saving.
        If INeedSaved = True Then
            If STXFilename <> "" Then
                MainMod.Msg = "Do you want to save changes to " & STXFilename & "?"
            Else
                MainMod.Msg = "Do you want to save this project?"
            End If
            Select Case MessageBox.Show(MainMod.Msg, "Studio Express", MessageBoxButton.YesNo, MessageBoxImage.Question)
                Case MessageBoxResult.No
                Case MessageBoxResult.Yes
                    ' Unregistered copies open the registration dialog instead of saving.
                    If My.Settings.IsReg = False Then
                        Dim r As New Register
                        r.ShowDialog()
                    Else
                        ' In VB an empty string compares equal to Nothing, so an empty name or
                        ' path counts as unset and sends the user to the file picker.
                        If MainMod.STXFilename <> Nothing And MainMod.STXFilePath <> Nothing Then
                            SaveProjectFile()
                        Else
                            SaveDialog()
                        End If
                    End If
            End Select
        End If

    End Sub

    Public Sub SaveDialog()
        Dim saveProject As New SaveFileDialog()
        saveProject.DefaultExt = ".stx"
        saveProject.Filter = "Studio Express file (.stx)|*.stx"
        saveProject.FileName = MainMod.STXFilename

        ' ShowDialog returns a nullable Boolean. A cancel or close leaves result not True, and the
        ' stored filename and path stay unchanged.
        Dim result? As Boolean = saveProject.ShowDialog()
        If result = True Then
            Dim path As String = saveProject.FileName
            ' STXFilename keeps only the file name, used in the title and the save prompt, while
            ' STXFilePath keeps the full path.
            MainMod.STXFilename = System.IO.Path.GetFileName(saveProject.FileName)
            MainMod.STXFilePath = saveProject.FileName
            SaveProjectFile()
        End If

    End Sub

End Class
