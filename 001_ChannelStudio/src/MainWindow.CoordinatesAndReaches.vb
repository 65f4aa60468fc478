' Converts between world coordinates and screen positions for five drawing canvases, derives reach
' lengths and bearings from reach end coordinates, and handles adding reaches and closing edit
' modes. Reach geometry is chained downstream to upstream: each bearing is measured relative to
' the reach numbered DnsRn, so a reach's downstream neighbour must already hold its bearing.
' ButAddNewReach_Click places the new reach, then calls ComputeReachLength and
' ComputeChannelReachLengths before redrawing. ButOk_Click ends any add or edit mode, saves
' pending label text in world coordinates, and finally recomputes RInc from the summed channel
' lengths.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports Microsoft.Win32
Imports Microsoft.Windows.Controls.Ribbon
Imports System.Windows.Xps.Packaging
Imports System.Xaml
Imports System.IO
Imports System.Windows.Markup
Imports System.Windows.Xps.Serialization
Imports System.Math
Imports VB = Microsoft.VisualBasic
Partial Public Class MainWindow
    Inherits System.Windows.Window
#Region "Global Declarations"

#End Region
#Region "Canvas Transformation"
    ''' <summary>
    ''' Splits the river station in RiverSta into hundreds and remainder, e.g. 1234.5 becomes
    ''' 12+34.5.
    ''' </summary>
    Public Sub StatusbarSection()
        Dim rf As Single
        Dim f11 As String
        Dim ir As Integer
        Dim ifr As Single
        StatusBarSecNo.Text = "Section No. = " + Format(SecNo, "0")
        rf = RiverSta(SecNo)
        ir = CInt(Fix(rf / 100))
        ifr = rf - ir * 100
        ' A remainder such as 99.96 would print as 100 under "0.#", so it is carried into the
        ' hundreds instead: 1299.96 shows as 13+0.
        If ifr >= 99.95! Then
            ir = ir + 1
            ifr = 0!
        End If
        f11 = "River Sta = " + Format(ir, "0") + "+" + Format(ifr, "0.#")
        StatusBarReachL.Text = f11 + " " + UnitFeet
    End Sub
    ''' <summary>
    ''' Straight-line distance between the reach's upstream end (XcrdR, YcrdR) and downstream end
    ''' (XcrdRD, YcrdRD).
    ''' </summary>
    Public Sub ComputeReachLength(RchNo As Integer)
        'Inputs: XcrdR(T),XcrdRD(T),YcrdR(T),YcrdRD(T), T = stream tributary number
        'Output: Rlc(RchNo)
        Rlc(RchNo) = (XcrdRD(RchNo) - XcrdR(RchNo)) ^ 2      'Reach length in X direction, squared
        Rlc(RchNo) += (YcrdRD(RchNo) - YcrdR(RchNo)) ^ 2
        Rlc(RchNo) ^= 0.5
    End Sub


    ''' <summary>
    ''' For a curved reach, the half angle Ach and chord Rlc give radius Rad = Rlc / (2 sin Ach),
    ''' and the arc length simplifies to 2·Rad·Ach. Example: chord 100 and AngR 30 give Rad 100 and
    ''' ChRlc 104.7.
    ''' </summary>
    Public Sub ComputeChannelReachLengths()
        'This is a channel routine only, not used outside channel routines
        'This routine in included in channel approaches section
        'Inputs: Rlc(X),AngR(X),DnsRn(X)
        'Outputs: ChRlc(X)
        Dim Ach As Double
        Dim Rad As Double
        Dim n As Integer

        n = TotRch
        For X = 1 To n
            'Ach is central angle in Radians
            Ach = Abs(AngR(X) * PI / 180.0)
            ' The straight chord is kept when the angle is zero, when the reach has no downstream
            ' reach (DnsRn 0), or when AngRPt is zero.
            If Ach <> 0 And DnsRn(X) <> 0 And AngRPt(X) <> 0 Then
                'Rad is the reach radius in feet
                Rad = Abs(Rlc(X) / (2.0 * Sin(Ach)))
                ChRlc(X) = 2.0 * PI * Rad * Ach * 2.0     'Circumference arc length
                ChRlc(X) /= (2.0 * PI)        'Channel length in feet
            Else
                ChRlc(X) = Rlc(X)
            End If
        Next X
    End Sub

    ''' <summary>
    ''' Ascending order over FromRch..ToRch matters because each reach reads BearingR of its
    ''' downstream reach, which needs to be computed first when it falls in the same range.
    ''' </summary>
    Public Sub ComputeBearingAngle(ByVal FromRch As Integer, ByVal ToRch As Integer)
        'Input: XcrdR(X),YcrdR(X),XcrdRD(X), YcrdRD(X)
        'Output: AngR(X),BearingR(X)
        Dim k As Integer
        Dim Tk As Single
        For k = FromRch To ToRch
            ' Dx and Dy are not local, so every call overwrites their shared values. Dy is
            ' downstream minus upstream, so Y is taken as increasing downward in this angle.
            Dx = XcrdR(k) - XcrdRD(k)        'Find change in X it's south to north flow
            If Dx = 0 Then Dx = 0.0001
            Dy = YcrdRD(k) - YcrdR(k)	   'Find change in Y
            ' Atan returns only -90..90 degrees; the Select below adds or subtracts 180 when Dx is
            ' not positive to recover the full -180..180 range. Example: Dx -10, Dy 10 gives -45,
            ' corrected to 135.
            Tk = Atan(Dy / Dx) * 180.0 / PI             '(Angle in Degrees)
            Select Case Dx
                Case Is <= 0
                    If Dy >= 0 Then Tk = 180.0 + Tk Else Tk = -180.0 + Tk
                Case Is > 0
            End Select
            ' Turns the absolute direction into an angle relative to the downstream reach, then
            ' wraps it back into -180..180.
            Tk -= BearingR(DnsRn(k))
            If Tk > 180 Then Tk -= 360.0
            If Tk < -180.0 Then Tk += 360.0
            'The switch function will determine quadrant
            AngR(k) = Tk   'Angle in degrees
            BearingR(k) = BearingR(DnsRn(k)) + Tk  'Bearing in degrees
            ' Folds the accumulated bearing into -180..180, e.g. 200 becomes 200 - 180 - 180 =
            ' -160 and -200 becomes 160.
            If BearingR(k) > 180 Then BearingR(k) = BearingR(k) - Fix(BearingR(k) / 180.0F) * 180.0F - 180.0F
            If BearingR(k) < -180.0 Then BearingR(k) = BearingR(k) - Fix(BearingR(k) / 180.0F) * 180.0F + 180.0F
        Next k
    End Sub

    ''' <summary>
    ''' Same quadrant and wrap steps as ComputeBearingAngle for a single reach, but the direction
    ''' runs to the point XCrdRPI, YCrdRPI instead of the downstream end, and it chains through
    ''' BearingRPt.
    ''' </summary>
    Public Sub ComputePTBearingAngle(ByVal RchNo)
        'Input: XcrdR(X),YcrdR(X),XcrdRD(X), YcrdRD(X), DnsRn(X)
        'Output: AngRPt(X),BearingRPt(X)
        'Calculates reach bearing angle of current reach from the previous reach
        Dim Tk As Single
        Dx = XcrdR(RchNo) - XCrdRPI(RchNo)        'Find change in X
        If Dx = 0 Then Dx = 0.0001
        Dy = YCrdRPI(RchNo) - YcrdR(RchNo)	   'Find change in Y
        Tk = Atan(Dy / Dx) * 180 / PI             '(Angle in degrees)
        Select Case Dx
            Case Is <= 0
                If Dy >= 0 Then Tk = 180.0 + Tk Else Tk = -180.0 + Tk
            Case Is > 0
        End Select
        Tk -= BearingRPt(DnsRn(RchNo))
        If Tk > 180.0 Then Tk -= 360.0
        If Tk < -180.0 Then Tk += 360.0
        AngRPt(RchNo) = Tk   'Angle in degrees
        BearingRPt(RchNo) = BearingRPt(DnsRn(RchNo)) + Tk  'Bearing in degrees
        If BearingRPt(RchNo) > 180.0 Then BearingRPt(RchNo) = BearingRPt(RchNo) - Fix(BearingRPt(RchNo) / 180.0F) * 180.0F - 180.0F
        If BearingRPt(RchNo) < -180.0 Then BearingRPt(RchNo) = BearingRPt(RchNo) - Fix(BearingRPt(RchNo) / 180.0F) * 180.0F + 180.0F
    End Sub

    ''' <summary>
    ''' World-to-canvas maps are linear over each canvas's own extents. Example with xMin 0, xMax
    ''' 1000 and width 500: X 200 maps to 100. Each extent pair must have distinct values.
    ''' </summary>
    Function XCanvas(ByVal X As Double) As Double
        XCanvas = (X - xMin) * Canvas1.Width / (xMax - xMin)
    End Function
    ''' <summary>
    ''' Canvas Y grows downward, so the result is subtracted from the height: with yMin 0, yMax 1000
    ''' and height 500, Y 200 maps to 400.
    ''' </summary>
    Function YCanvas(ByVal Y As Double) As Double
        YCanvas = Canvas1.Height - (Y - yMin) * Canvas1.Height / (yMax - yMin)
    End Function
    Function XCanvasCh(ByVal X As Single) As Single
        XCanvasCh = (X - xMinS) * CanvasCh.Width / (xMaxS - xMinS)
    End Function
    Function YCanvasCh(ByVal Y As Single) As Single
        YCanvasCh = CanvasCh.Height - (Y - yMinS) * CanvasCh.Height / (yMaxS - yMinS)
    End Function
    Function XCanvasPl(ByVal X As Double) As Double
        XCanvasPl = (X - xMinP) * CanvasPl.Width / (xMaxP - xMinP)
    End Function
    Function YCanvasPl(ByVal Y As Double) As Double
        YCanvasPl = CanvasPl.Height - (Y - yMinP) * CanvasPl.Height / (yMaxP - yMinP)
    End Function
    Function XCanvas3D(ByVal X As Single) As Single
        XCanvas3D = (X - xMin3D) * Canvas3D.Width / (xMax3D - xMin3D)
    End Function
    Function YCanvas3D(ByVal Y As Single) As Single
        YCanvas3D = Canvas3D.Height - (Y - yMin3D) * Canvas3D.Height / (yMax3D - yMin3D)
    End Function
    ''' <summary>
    ''' Inverse of XCanvas3D, turning a canvas position back into a world X.
    ''' </summary>
    Function XWorld3d(ByVal X As Single) As Single
        XWorld3d = (X) * (xMax3D - xMin3D) / Canvas3D.Width + xMin3D
    End Function
    Function YWorld3d(ByVal Y As Single) As Single
        YWorld3d = yMin3D - (Y - Canvas3D.Height) * (yMax3D - yMin3D) / Canvas3D.Height
    End Function

    Function XCanvasPr(ByVal X As Single) As Single
        XCanvasPr = (X - xMinPr) * CanvasPr.Width / (xMaxPr - xMinPr)
    End Function
    Function YCanvasPr(ByVal Y As Single) As Single
        YCanvasPr = CanvasPr.Height - (Y - yMinPr) * CanvasPr.Height / (yMaxPr - yMinPr)
    End Function
    ''' <summary>
    ''' Reads the WPF Canvas.Left attached property, which is NaN for an element whose left position
    ''' was never set.
    ''' </summary>
    Function GetCurrentX(ByVal element As UIElement) As Double
        Return element.GetValue(Canvas.LeftProperty)
    End Function

    ''' <summary>
    ''' Inverse of XCanvas: with the same extents, canvas 100 returns 200.
    ''' </summary>
    Function XWorld(ByVal X As Double) As Double
        XWorld = (X) * (xMax - xMin) / Canvas1.Width + xMin
    End Function
    ''' <summary>
    ''' Inverse of YCanvas: canvas 400 returns 0 - (400 - 500) * 1000 / 500 = 200.
    ''' </summary>
    Function YWorld(ByVal Y As Double) As Double
        YWorld = yMin - (Y - Canvas1.Height) * (yMax - yMin) / Canvas1.Height
    End Function
    Function XWorldCh(ByVal X As Single) As Single
        XWorldCh = (X) * (xMaxS - xMinS) / CanvasCh.Width + xMinS
    End Function
    Function YWorldCh(ByVal Y As Single) As Single
        YWorldCh = yMinS - (Y - CanvasCh.Height) * (yMaxS - yMinS) / CanvasCh.Height
    End Function
    Function XWorldPl(ByVal X As Double) As Double
        XWorldPl = (X) * (xMaxP - xMinP) / CanvasPl.Width + xMinP
    End Function
    Function YWorldPl(ByVal Y As Double) As Double
        YWorldPl = yMinP - (Y - CanvasPl.Height) * (yMaxP - yMinP) / CanvasPl.Height
    End Function
    Function XWorldPr(ByVal X As Single) As Single
        XWorldPr = (X) * (xMaxPr - xMinPr) / CanvasPr.Width + xMinPr
    End Function
    Function YWorldPr(ByVal Y As Single) As Single
        YWorldPr = yMinPr - (Y - CanvasPr.Height) * (yMaxPr - yMinPr) / CanvasPr.Height
    End Function

#End Region
#Region "Reach Data Entry"

    ''' <summary>
    ''' Only switches Canvas1 into reach-adding mode with a cross cursor; ButOk_Click clears
    ''' ImAddingReach and restores the cursor.
    ''' </summary>
    Private Sub ButAddReach_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButAddReach.Click
        If TotRch >= MaxRch Then          'Exit if limit is exceeded
            Msg = "Number of reaches cannot exceed  " + Format(MaxRch, "##0")
            MessageBox.Show(Msg, "Add New Reach", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        SetUndoRedo("Add Reach", False)
        ImAddingReach = True
        Canvas1.Cursor = Cursors.Cross
        Canvas1.ToolTip = "Drag new reach segment in upstream direction" + vbCr + "Click OK or press [Esc] when done"
    End Sub


    ''' <summary>
    ''' Adds one reach immediately upstream of the highest-numbered reach, 100 SIFt long along that
    ''' reach's BearingRPt.
    ''' </summary>
    Private Sub ButAddNewReach_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButAddNewReach.Click
        If TotRch >= MaxRch Then          'Exit if limit is exceeded
            Msg = "Number of reaches cannot exceed  " + Format(MaxRch, "##0")
            MessageBox.Show(Msg, "Add New Reach", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        Dim Rad, D1, D2 As Double
        SetUndoRedo("Add Reach", True)
        RchNo = TotRch + 1
        DnsRn(RchNo) = TotRch   'Downstream reach numbers
        ' The first reach ends just left of the centre of the current view; each later reach
        ' starts where the previous reach's upstream end lies.
        If TotRch = 0 Then          'Where there are no reaches
            XcrdRD(RchNo) = xMin + (xMax - xMin) * 0.5 - 50 * SIFt
            YcrdRD(RchNo) = yMin + (yMax - yMin) * 0.5
        Else
            XcrdRD(RchNo) = XcrdR(DnsRn(RchNo))     'Takes position of last reach
            YcrdRD(RchNo) = YcrdR(DnsRn(RchNo))
        End If
        Rad = BearingRPt(DnsRn(RchNo))
        Rad = Rad * PI / 180.0
        ' Bearing 0 puts the upstream end 100 SIFt in +X. Y is subtracted to match the
        ' downward-increasing Y used by ComputeBearingAngle, so bearing 90 lowers Y by 100 SIFt.
        D1 = 100.0F * SIFt * Cos(Rad)
        D2 = 100.0F * SIFt * Sin(Rad)
        XcrdR(RchNo) = XcrdRD(RchNo) + D1
        YcrdR(RchNo) = YcrdRD(RchNo) - D2
        ' TotRch is raised before ComputeChannelReachLengths so that its loop includes the new
        ' reach.
        TotRch += 1
        BearingR(RchNo) = BearingR(DnsRn(RchNo))
        ComputeReachLength(RchNo)
        BearingRPt(RchNo) = BearingRPt(DnsRn(RchNo))        'Get bearing of prev reach
        ' A zero AngRPt makes ComputeChannelReachLengths use the straight length for this reach.
        AngRPt(RchNo) = 0
        XCrdRPI(RchNo) = 0
        YCrdRPI(RchNo) = 0
        ComputeChannelReachLengths()
        RefreshPlan()
        UpdateReachInputGrid()
        ' Navigation and further adding stay disabled until the reach is confirmed with
        ' ButReachOk.
        ButPrevReach.IsEnabled = False
        ButNextReach.IsEnabled = False
        ButAddNewReach.IsEnabled = False
        ButReachOk.IsEnabled = True
        ReachInputGrid.Select(0, 0)
    End Sub

#End Region
#Region "General"

    ''' <summary>
    ''' Ends whichever add or edit mode is active and resets all mode flags, selection numbers and
    ''' cursor before refreshing the lists, grid and plan.
    ''' </summary>
    Private Sub ButOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButOk.Click
        Dim SE As TextBox, StrVal As String
        StillGridEditing = False
        If ImAddingControlPt Then
            ImAddingControlPt = False
            ControlPtIndex -= 1
        End If
        ' Undo becomes available and results are marked stale after any geometry edit.
        If ImAddingReach Or ImAddingSections Or ImEditingReach Or ImEditingSection Then
            ButUndo.IsEnabled = True
            ResultsAreCurrent = False
        End If
        Canvas1.ToolTip = Nothing
        If ImAddingText Or ImEditingText Then
            SE = New TextBox
            ' Only the first TextBox named NewTb with text is stored; its position goes through
            ' XWorld and YWorld so the label keeps its world location on zoom or pan.
            For Each SE In Canvas1.Children.OfType(Of TextBox)()
                StrVal = SE.GetValue(TextBox.NameProperty)
                If StrVal = "NewTb" And SE.Text <> Nothing Then
                    If ImAddingText Then
                        SetUndoRedo("Add Label", True)
                        LbIndex += 1
                        MyLabel(LbIndex).X = XWorld(SE.GetValue(Window.LeftProperty))
                        MyLabel(LbIndex).Y = YWorld(SE.GetValue(Window.TopProperty))
                        MyLabel(LbIndex).Text = SE.Text
                        MyLabel(LbIndex).FName = SE.FontFamily
                        MyLabel(LbIndex).FSize = SE.FontSize
                        MyLabel(LbIndex).FColor = SE.Foreground
                        MenuUserDefinedLables.IsChecked = True
                    Else
                        SetUndoRedo("Edit Label", True)
                        MyLabel(SelectedLabelNo).X = XWorld(SE.GetValue(Window.LeftProperty))
                        MyLabel(SelectedLabelNo).Y = YWorld(SE.GetValue(Window.TopProperty))
                        MyLabel(SelectedLabelNo).Text = SE.Text
                        MyLabel(SelectedLabelNo).FName = SE.FontFamily
                        MyLabel(SelectedLabelNo).FSize = SE.FontSize
                        MyLabel(SelectedLabelNo).FColor = SE.Foreground
                    End If
                    Exit For
                End If
            Next
            'Close the font ribbon window if it is still open
            Dim ttl As String
            ' Any open window whose title begins with "Font" is closed along with the label edit.
            For Each wnd As Window In Application.Current.Windows
                ttl = VB.Left(wnd.Title, 4)
                If ttl = "Font" Then
                    wnd.Close()
                    Exit For
                End If
            Next
        End If
        ImAddingTextBox = False
        ImEditingText = False
        LabelNo = 0
        SelectedLabelNo = 0
        ImAddingSections = False
        ImEditingSection = False
        ImAddingReach = False
        SnapCir.Visibility = Visibility.Hidden      'Invisible
        NewChSec.Visibility = Visibility.Hidden      'Invisible
        IsDragging = False
        IsPanning = False
        ImEditingReach = False
        ButReachOk.IsEnabled = False
        Canvas1.Cursor = Cursors.Arrow
        DragSelector = False
        RchNo = 0
        SecNo = 0
        UpdateSecList()
        UpdateFlowInputGrid()
        RefreshPlan()
        ' RInc is the station increment as a fraction of total channel length, e.g. StaInc 100
        ' over reaches totalling 2000 gives 0.05.
        If TotRch > 0 Then
            Dim TotLen As Single = 0
            For X = 1 To TotRch
                TotLen += ChRlc(X)
            Next
            RInc = StaInc / TotLen
        End If
    End Sub

#End Region
End Class
