' Sets up the main window's starting size and position, then turns mouse presses and moves on
' Canvas1 into one of several gestures: sizing a new text box, moving a "User" label, dragging a
' hydrograph icon (an Image), or stretching a rubber-band selection rectangle. MouseDown picks the
' gesture from the mode flags and a hit test, and records the hit result, grab offsets, LabelNo
' and HNo in shared fields. MouseMove reads those same fields to move or size the right element.
' MouseMove also refreshes MousePoint, which MouseDown hit-tests, so each gesture relies on
' MouseMove having run before the press.
Imports System.ComponentModel
Imports InputBoxWPF
Imports Microsoft.Win32
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Controls
Imports System.Windows.Shapes


Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Icon size in pixels; used to convert between an icon's top-left on the canvas and the centre
    ''' kept in XCoord/YCoord, and to offset grid snapping when the size differs from 50.
    ''' </summary>
    Private IconWid As Integer = 50
    Private IconHt As Integer = 50
    Private IconPath As System.Windows.Shapes.Path = New System.Windows.Shapes.Path()
    ''' <summary>
    ''' Fixed corner of the rubber-band rectangle, set when a press lands on no icon or user label.
    ''' </summary>
    Private MouseX As Double = 0
    Private MouseY As Double = 0
    Private SCSImage As BitmapImage = New BitmapImage()
    Private MalcomImage As BitmapImage = New BitmapImage()
    Private RatImage As BitmapImage = New BitmapImage()
    Private ManualImage As BitmapImage = New BitmapImage()
    Private AddImage As BitmapImage = New BitmapImage()
    Private ReachImage As BitmapImage = New BitmapImage()
    Private PondImage As BitmapImage = New BitmapImage()
    Private Divert1Image As BitmapImage = New BitmapImage()
    Private Divert2Image As BitmapImage = New BitmapImage()
    Private DXFPath As System.Windows.Shapes.Path = New System.Windows.Shapes.Path()
    Private ModRatRow As Integer = 0
    Private DoNotPlot As Boolean = False
    Private WithEvents EditTextBox As TextBox = New TextBox
    ''' <summary>
    ''' Mode flags: ImAddingTextBox together with IsDragging makes MouseMove size the new box, and
    ''' ImEditingText makes the next press do nothing but clear it.
    ''' </summary>
    Private ImAddingTextBox As Boolean = False
    Private ImAddingText As Boolean = False
    Private ImMovingText As Boolean = False
    Private ImEditingText As Boolean = False
    ''' <summary>
    ''' Last clamped canvas position of the label being moved, reset to zero at the start of each
    ''' label move.
    ''' </summary>
    Private xPos As Double = 0.0
    Private yPos As Double = 0.0
    ''' <summary>
    ''' Snap step in canvas pixels when SnaptoGridCheck is on.
    ''' </summary>
    Private gridsize As Integer = 20
    Private FPOptGridHt As Integer = 0
    Private GridBrush As SolidColorBrush = New SolidColorBrush(Color.FromRgb(0, 160, 227))
    Private PlotElev As Single = 0.0
    Private DoNotRefresh As Boolean = False
    Private PlanViewPond As Boolean = False
    Private UpperPondView As Boolean = True
    ' State that this version shares with the window's oldest piece (MainWindow.LifecycleAndCanvasMouse.vb, not built).
    Public ExitFromMenu As Boolean = False
    Public LetsCancel As Boolean = False
    ''' <summary>
    ''' Work-area size read once when the window is built; it is the default window size when no
    ''' saved position is usable.
    ''' </summary>
    Private WorkHt As Double = SystemParameters.WorkArea.Height
    Private WorkWd As Double = SystemParameters.WorkArea.Width
    Public ChartVolOn As Boolean = False
    Public ElvTOn As Boolean = False
    Public ChartGridOn As Boolean = False
    Private labelContent As String = "Label"
    Private ModelHasBeenModified As Boolean = False
    Private BaseX As Single = 0
    Private BaseY As Single = 0
    ''' <summary>
    ''' Last canvas-relative mouse position; MouseDown hit-tests this stored point before it
    ''' re-reads the mouse.
    ''' </summary>
    Private MousePoint As Point = New Point
    ''' <summary>
    ''' IsDragging marks an active icon drag or text-box sizing, DragSelector an active rubber band,
    ''' and ImHit that the last press landed on an icon.
    ''' </summary>
    Private IsDragging As Boolean = False
    Private DragSelector As Boolean = False
    Private ImHit As Boolean = False

    ''' <summary>
    ''' Runs on every activation, so the title and status bar refresh each time a dialog closes.
    ''' </summary>
    Private Sub MainWindow_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Initialize()
    End Sub


    ''' <summary>
    ''' Restores the saved window rectangle from settings, falling back to filling the work area.
    ''' </summary>
    Public Sub New()
        Dim r As Rect

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Try
            r = My.MySettings.Default.WindowPosition
            ' With Or, a saved rectangle counts as usable if either width or height is positive; a
            ' 0 x 0 rectangle takes the default path.
            If r.Width > 0 Or r.Height > 0 Then
                Top = r.Top
                Left = r.Left
                ' The saved size is applied only in manual sizing mode, so content-sized windows
                ' keep their own size and only take the saved position.
                If Me.SizeToContent = SizeToContent.Manual Then
                    Width = r.Width
                    Height = r.Height
                End If
            Else
                ' Width and height equal the work area, so the centring formula gives 0; for
                ' example 1920 x 1040 gives Left = 0 and Top = 0.
                Width = WorkWd
                Height = WorkHt
                Left = (WorkWd - Width) * 0.5
                Top = (WorkHt - Height) * 0.5
                Me.WindowState = WindowState.Normal
                Me.WindowStartupLocation = WindowStartupLocation.CenterScreen
            End If
        Catch ex As Exception
            ' Any failure while reading or applying the settings ends in the same full-work-area
            ' layout.
            Width = WorkWd
            Height = WorkHt
            Left = (WorkWd - Width) * 0.5
            Top = (WorkHt - Height) * 0.5
            Me.WindowState = WindowState.Normal
            Me.WindowStartupLocation = WindowStartupLocation.CenterScreen
        End Try

    End Sub

    Private Sub Canvas1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Canvas1.MouseDown
        Dim TextBoxFontSize As Double
        Dim TextBoxFontColor As System.Windows.Media.SolidColorBrush
        Dim sci As String

        ' A press after entering edit mode only leaves that mode; the press is not hit-tested.
        If ImEditingText = True Then
            ImEditingText = False
            Exit Sub
        End If

        If ImAddingTextBox = True Then
            ' The chosen colour name is turned into a brush through ColorConverter. The box is
            ' named "NewTb" so MouseMove can find it again.
            TextBoxFontColor = New System.Windows.Media.SolidColorBrush(CType(System.Windows.Media.ColorConverter.ConvertFromString(SelectedFontColor), System.Windows.Media.Color))
            TextBoxFontSize = SelectedFontSize
            EditTextBox = New TextBox With {.Text = "", .Name = "NewTb", .ToolTip = "Press [Esc] or [Enter] when done",
                              .Foreground = TextBoxFontColor, .FontFamily = New System.Windows.Media.FontFamily(SelectedFontName),
                              .FontSize = TextBoxFontSize}
            ' The box is anchored at MousePoint, the position stored by the last MouseMove, not at
            ' the event's own position.
            StartX = MousePoint.X
            StartY = MousePoint.Y
            EditTextBox.AcceptsReturn = False
            EditTextBox.AcceptsTab = True
            EditTextBox.BorderThickness = New Thickness(2)
            EditTextBox.SetValue(Canvas.LeftProperty, StartX)
            EditTextBox.SetValue(Canvas.TopProperty, StartY)
            Canvas1.Children.Add(EditTextBox)
            ' IsDragging lets MouseMove resize the box while the button is held.
            IsDragging = True
        Else

            ' The hit result is kept in a shared field, so MouseMove can later move the element
            ' that was hit here.
            result = System.Windows.Media.VisualTreeHelper.HitTest(Canvas1, MousePoint)
            If result.VisualHit.GetType() Is GetType(System.Windows.Controls.TextBlock) Then
                LabelNo = 0
                MousePoint = Mouse.GetPosition(Canvas1)
                sci = result.VisualHit.GetValue(FrameworkElement.NameProperty)
                ' User label names carry the label number in their last two characters; for
                ' example "UserLab07" gives 7.
                If Strings.Left(sci, 4) = "User" Then
                    LabelNo = CInt(Right(sci, 2))
                    ' A double-click copies the label's font settings into the Selected* fields
                    ' and switches to edit mode.
                    If e.ClickCount >= 2 And LabelNo > 0 Then
                        ImEditingText = True
                        IsDragging = False
                        ImAddingTextBox = False
                        ImAddingText = False
                        IsDragging = False
                        SelectedLabelNo = LabelNo
                        SelectedFontSize = MyLabel(LabelNo).FSize
                        SelectedFontColor = MyLabel(LabelNo).FColor.ToString
                        SelectedFontName = MyLabel(LabelNo).FName.ToString
                        ' The colour's string form is ARGB hex; seven known values map to their
                        ' names, and anything else falls back to "Black".
                        Select Case MyLabel(LabelNo).FColor.ToString
                            Case "#FF000000"
                                SelectedFontColor = "Black"
                            Case "#FF8B0000"
                                SelectedFontColor = "DarkRed"
                            Case "#FF008000"
                                SelectedFontColor = "Green"
                            Case "#FF006400"
                                SelectedFontColor = "DarkGreen"
                            Case "#FF000080"
                                SelectedFontColor = "Navy"
                            Case "#FF8B4513"
                                SelectedFontColor = "SaddleBrown"
                            Case "#FF808080"
                                SelectedFontColor = "Gray"
                            Case Else
                                SelectedFontColor = "Black"
                        End Select


                    Else
                        ' A single press records where the label was grabbed relative to its
                        ' top-left. MouseMove keeps that offset while LabelNo stays above 0.
                        If LabelNo > 0 Then
                            OffsetLabX = MousePoint.X - result.VisualHit.GetValue(Canvas.LeftProperty)
                            OffsetLabY = MousePoint.Y - result.VisualHit.GetValue(Canvas.TopProperty)
                        End If
                    End If

                    ' Any TextBlock whose name starts with "User" ends the handler here; other
                    ' TextBlocks fall through to the icon and selection logic.
                    Exit Sub
                End If
            End If

            ' Double-clicks that are not on a user label change nothing past this point.
            If e.ClickCount < 2 Then
                If IsDragging = False Then
                    GetNextHydrograph()
                End If
                MousePoint = Mouse.GetPosition(Canvas1)
                result = System.Windows.Media.VisualTreeHelper.HitTest(Canvas1, MousePoint)
                If result.VisualHit.GetType() Is GetType(System.Windows.Controls.Image) Then
                    HitImageName = result.VisualHit.GetValue(FrameworkElement.NameProperty)
                    ' Icon names end in a three-digit hydrograph number, so "...012" gives 12;
                    ' numbers outside 1..MaxHyd become 1.
                    HNo = CInt(Right(HitImageName, 3))
                    If HNo < 1 Or HNo > MaxHyd Then HNo = 1
                    ' Grab offset from the icon's top-left, so a drag keeps the icon at the same
                    ' position under the pointer.
                    OffsetX = MousePoint.X - result.VisualHit.GetValue(Canvas.LeftProperty)
                    OffsetY = MousePoint.Y - result.VisualHit.GetValue(Canvas.TopProperty)
                    ImHit = True
                    CanvasSelectorMD()
                    HydroNo.Text = "Hyd. No. = " & HNo & " - " & HydType(HNo)
                Else
                    ' Any other hit starts a zero-size selection rectangle anchored at the press
                    ' point.
                    ImHit = False
                    CanvasSelectorMD()
                    DragSelector = True
                    SelRectDrag.SetValue(Canvas.LeftProperty, MousePoint.X)
                    SelRectDrag.SetValue(Canvas.TopProperty, MousePoint.Y)
                    SelRectDrag.Width = 0
                    SelRectDrag.Height = 0
                    MouseX = MousePoint.X
                    MouseY = MousePoint.Y
                End If
            End If
        End If

    End Sub

    Private Sub Canvas1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Canvas1.MouseMove
        MousePoint = Mouse.GetPosition(Canvas1)
        Dim IconTag As String
        Dim sci As String
        Dim OrigPointLeft As Double
        Dim OrigPointTop As Double
        Dim fList As List(Of System.Windows.Controls.TextBox)
        Dim fItem As TextBox
        Dim lList As List(Of System.Windows.Controls.TextBlock)
        Dim LabelBlock As TextBlock
        Dim SHNo As Integer
        Dim wp As System.Windows.Size

        ' The box stays anchored at StartX/StartY and takes the absolute distance as its size. A
        ' start of (100,100) with the mouse at (60,130) gives 40 x 30, still at (100,100).
        If ImAddingTextBox = True And IsDragging = True Then

            fList = Canvas1.Children.OfType(Of System.Windows.Controls.TextBox).ToList
            For Each fItem In fList
                sci = fItem.GetValue(FrameworkElement.NameProperty)
                If sci = "NewTb" Then
                    fItem.Width = System.Math.Abs(MousePoint.X - StartX)
                    fItem.Height = System.Math.Abs(MousePoint.Y - StartY)
                    Exit For
                End If
            Next
            Exit Sub

        Else

            ' Label move: the new position is the mouse minus the grab offset, clamped to at least
            ' 1 and so the right edge plus a scrollbar width stays inside. On an 800-wide canvas,
            ' a 120-wide label with a 17 scrollbar stops at 663.
            If LabelNo > 0 And ImEditingText = False Then
                ImMovingText = True
                xPos = 0.0
                yPos = 0.0
                Dim tempL As New Label()
                Dim lw As Double = SystemParameters.VerticalScrollBarWidth
                lList = Canvas1.Children.OfType(Of System.Windows.Controls.TextBlock).ToList
                For Each LabelBlock In lList
                    IconTag = LabelBlock.GetValue(FrameworkElement.NameProperty)
                    SHNo = CInt(Right(IconTag, 2))
                    ' Only TextBlocks named "UserLab" whose two-digit suffix matches LabelNo are
                    ' moved; the first match ends the handler.
                    If SHNo = LabelNo And IconTag.StartsWith("UserLab") Then
                        wp = LabelBlock.DesiredSize
                        xPos = MousePoint.X - OffsetLabX
                        If xPos < 1 Then xPos = 1
                        If xPos + wp.Width + lw > Canvas1.ActualWidth Then xPos = Canvas1.ActualWidth - wp.Width - lw
                        yPos = MousePoint.Y - OffsetLabY
                        If yPos < 1 Then yPos = 1
                        If yPos + wp.Height > Canvas1.ActualHeight Then yPos = Canvas1.ActualHeight - wp.Height
                        Canvas.SetLeft(LabelBlock, xPos)
                        Canvas.SetTop(LabelBlock, yPos)
                        Exit Sub
                    End If
                Next
            End If


            ' The coordinate readout updates only when no text box is being sized and no label is
            ' moving.
            XText.Text = "X = " & CInt(MousePoint.X)
            YText.Text = "Y = " & CInt(MousePoint.Y)
            ' Icons move only when the press hit an icon and the lock toggle is unchecked.
            If ImHit = True And ButLockUnlock.IsChecked = False Then
                IsDragging = True
                MousePoint = Mouse.GetPosition(Canvas1)
                TurnOffSelectorRect()
                ModelHasBeenModified = True

                Dim iX As Double = MousePoint.X - OffsetX
                Dim iY As Double = MousePoint.Y - OffsetY
                Dim HWDiff As Double
                Dim VHDiff As Double

                If SnaptoGridCheck.IsChecked Then
                    Dim xpvHW As Single = 0.0
                    Dim ypvHW As Single = 0.0
                    ' CInt rounds to the nearest integer (ties to even), so the position snaps to
                    ' the nearest grid line; 47 / 20 = 2.35 gives 2, which gives 40.
                    iX = CInt(iX / gridsize) * gridsize
                    iY = CInt(iY / gridsize) * gridsize

                    ' Half the size difference from 50 shifts larger or smaller icons so their
                    ' centre lands where a 50-pixel icon's centre would; for a 50-pixel icon the
                    ' shift is 0.
                    xpvHW = 0.5 * (IconWid - 50)
                    ypvHW = 0.5 * (IconHt - 50)
                    result.VisualHit.SetValue(Canvas.LeftProperty, iX - xpvHW)
                    result.VisualHit.SetValue(Canvas.TopProperty, iY - ypvHW)

                    ' XCoord/YCoord hold the icon centre; HWDiff/VHDiff become how far that centre
                    ' moved in this step, used for the Shift group move. With snap and a 50-pixel
                    ' icon, iX = 40 gives a centre X of 65.
                    HWDiff = XCoord(HNo)
                    VHDiff = YCoord(HNo)
                    XCoord(HNo) = iX + IconWid * 0.5 - xpvHW
                    YCoord(HNo) = iY + IconHt * 0.5 - ypvHW
                    HWDiff = XCoord(HNo) - HWDiff
                    VHDiff = YCoord(HNo) - VHDiff

                Else
                    result.VisualHit.SetValue(Canvas.LeftProperty, iX)
                    result.VisualHit.SetValue(Canvas.TopProperty, iY)

                    HWDiff = XCoord(HNo)
                    VHDiff = YCoord(HNo)
                    XCoord(HNo) = iX + IconWid * 0.5
                    YCoord(HNo) = iY + IconHt * 0.5
                    HWDiff = XCoord(HNo) - HWDiff
                    VHDiff = YCoord(HNo) - VHDiff
                End If
                DrawPlanLabels(HNo)

                ' Holding Shift moves every icon numbered above HNo by the same delta. Each is
                ' placed from its updated centre and its labels are redrawn.
                If My.Computer.Keyboard.ShiftKeyDown = True Then
                    Dim iListShift As List(Of System.Windows.Controls.Image)
                    Dim iItemShift As Image

                    iListShift = Canvas1.Children.OfType(Of System.Windows.Controls.Image)().ToList
                    For Each iItemShift In iListShift
                        IconTag = iItemShift.GetValue(FrameworkElement.NameProperty)
                        X = CInt(Right(IconTag, 3))
                        If X > HNo Then
                            XCoord(X) = XCoord(X) + HWDiff
                            YCoord(X) = YCoord(X) + VHDiff
                            OrigPointLeft = XCoord(X) - IconWid * 0.5
                            OrigPointTop = YCoord(X) - IconHt * 0.5
                            iItemShift.SetValue(Canvas.LeftProperty, OrigPointLeft)
                            iItemShift.SetValue(Canvas.TopProperty, OrigPointTop)
                            DrawPlanLabels(X)
                        End If
                    Next iItemShift

                End If

                ' Links are redrawn after every move step, and the project is flagged as needing a
                ' save.
                DrawConnections()
                INeedSaved.ProjectFile = True

            ElseIf DragSelector = True Then
                ' The rectangle's top-left is the smaller of the anchor and the mouse on each
                ' axis, and its size is the absolute difference.
                Dim dX As Double = MousePoint.X - MouseX
                Dim dY As Double = MousePoint.Y - MouseY

                SelRectDrag.SetValue(Canvas.LeftProperty, If(dX < 0, MousePoint.X, MouseX))
                SelRectDrag.SetValue(Canvas.TopProperty, If(dY < 0, MousePoint.Y, MouseY))
                SelRectDrag.Width = System.Math.Abs(MousePoint.X - MouseX)
                SelRectDrag.Height = System.Math.Abs(MousePoint.Y - MouseY)
                SelRectDrag.Visibility = System.Windows.Visibility.Visible

                ' X1..Y2 keep the selection bounds. An anchor of (200,150) with the mouse at
                ' (120,180) gives left 120, top 150, X2 = 200, Y2 = 180.
                X1 = SelRectDrag.GetValue(Canvas.LeftProperty)
                Y1 = SelRectDrag.GetValue(Canvas.TopProperty)
                X2 = X1 + SelRectDrag.Width
                Y2 = Y1 + SelRectDrag.Height

            End If


        End If

    End Sub


End Class
