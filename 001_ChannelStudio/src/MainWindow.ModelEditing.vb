Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

''' <summary>
''' Editing the model view with the mouse and the model toolbar: adding and moving reaches,
''' sections and labels, panning and zooming, deleting, weirs, ineffective areas, label fonts and
''' the plan numbering options.
''' </summary>
Partial Public Class MainWindow
    Inherits Window

#Region "Model View Mouse"

    ''' <summary>
    ''' Follows the mouse on the model view: pans, drags the new or edited reach end, slides the new
    ''' or edited section along the reach, moves a label or the new label box, snaps a new reach to
    ''' a reach end, and shows the coordinates (and the TIN elevation) in the status bar.
    ''' </summary>
    Private Sub Canvas1_MouseMove(sender As Object, e As MouseEventArgs) Handles Canvas1.MouseMove
        MousePoint = Mouse.GetPosition(Canvas1)

        If IsPanning Then
            If BackMapOn And Not DXFBackOn And Not XMLBackOn Then
                ' A raster map pans only while zoomed in, and only within the map.
                Dim D1 As Double = XWorld(MousePoint.X) - XWorld(StartX)
                Dim D2 As Double = YWorld(MousePoint.Y) - YWorld(StartY)
                If ibScaleFactor > 1 And OrigxMin - D1 >= MapxMin And OrigxMax - D1 <= MapxMax And OrigyMin - D2 >= MapyMin And OrigyMax - D2 <= MapyMax Then
                    xMin = OrigxMin - D1 : xMax = OrigxMax - D1
                    yMin = OrigyMin - D2 : yMax = OrigyMax - D2
                    RefreshPlan()
                    ' Dx and Dy end as pixel offsets, which MouseUp adds to TotMoveX and TotMoveY.
                    Dx = MousePoint.X - StartX
                    Dy = MousePoint.Y - StartY
                    move.X = Dx / scale.ScaleX + TotMoveX
                    move.Y = Dy / scale.ScaleY + TotMoveY
                    ib.Transform = MapTrGrp
                End If
            Else
                Dx = XWorld(MousePoint.X) - XWorld(StartX)
                Dy = YWorld(MousePoint.Y) - YWorld(StartY)
                xMin = OrigxMin - Dx : xMax = OrigxMax - Dx
                yMin = OrigyMin - Dy : yMax = OrigyMax - Dy
                RefreshPlan()
            End If
            Exit Sub
        End If

        If ImAddingReach And IsDragging And RchNo > 0 Then
            DragReachEnd()
            ' The new reach is drawn from its start to the pointer, with the tangent of the reach
            ' it joins.
            For Each P As Path In Canvas1.Children.OfType(Of Path)()
                If P.Name = "Reach" & Format(RchNo, "000") Then P.Data = Geometry.Parse(" M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture) & ReachPathData(RchNo))
                If P.Name = "Tangent" Then
                    Dim Len As Double = Math.Sqrt((MousePoint.X - StartX) ^ 2 + (MousePoint.Y - StartY) ^ 2)
                    Dim Bear As Double = BearingRPt(DnsRn(RchNo)) * Math.PI / 180
                    If DnsRn(RchNo) = 0 Then Bear = BearingR(RchNo) * Math.PI / 180
                    P.Data = Geometry.Parse(" M " & Convert.ToString(StartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY, CultureInfo.InvariantCulture) & " L " & Convert.ToString(StartX + Len * Math.Cos(Bear), CultureInfo.InvariantCulture) & "," & Convert.ToString(StartY - Len * Math.Sin(Bear), CultureInfo.InvariantCulture))
                End If
            Next
            Canvas1.ToolTip = "Reach " & RchNo.ToString & ", L = " & Format(ChRlc(RchNo), "0.#") & " " & UnitFeet
        ElseIf ImEditingReach And IsDragging And RchNo > 0 Then
            DragReachEnd()
            ' Reaches that drain into this one keep their downstream ends on its upstream end.
            For R As Integer = RchNo + 1 To TotRch
                If DnsRn(R) = RchNo Then
                    XcrdRD(R) = XcrdR(RchNo) : YcrdRD(R) = YcrdR(RchNo)
                    ComputeReachLength(R)
                    ComputeBearingAngle(R, R)
                    SetReachPI(R)
                End If
            Next
            ComputeChannelReachLengths()
            RefreshPlan()
        ElseIf ImAddingReach And Not IsDragging And TotRch > 0 Then
            ' A new reach starts on the upstream end of a reach, which it then drains into. The
            ' tangent guide of the reach added before goes.
            For Each P As Path In Canvas1.Children.OfType(Of Path)().Where(Function(T) T.Name = "Tangent").ToList()
                Canvas1.Children.Remove(P)
            Next
            SnapToLine = New Point(0, 0)
            SnapCir.Visibility = Visibility.Hidden
            For R As Integer = 1 To TotRch
                Dim Px As Double = XCanvas(XcrdR(R)), Py As Double = YCanvas(YcrdR(R))
                If (MousePoint.X - Px) ^ 2 + (MousePoint.Y - Py) ^ 2 <= 100 Then
                    SnapToLine = New Point(Px, Py)
                    SnapDnsRn = R
                    Canvas.SetLeft(SnapCir, Px - SnapCir.Width * 0.5)
                    Canvas.SetTop(SnapCir, Py - SnapCir.Height * 0.5)
                    SnapCir.Visibility = Visibility.Visible
                    Exit For
                End If
            Next
        ElseIf ImAddingSections And TotRch > 0 Then
            BuildReachGeometry()
            Dim F As Double = NearestReachFraction(0, 1)
            SecSta = CSng(Math.Round(SecRiverSta(CSng(F)), 1))
            Dim Pt As Point = SectionLineAt(F, SecType)
            XcrdSCL(0) = XWorld(Pt.X) : YcrdSCL(0) = YWorld(Pt.Y)
            NewChSec.X1 = X1 : NewChSec.Y1 = Y1
            NewChSec.X2 = X2 : NewChSec.Y2 = Y2
            NewChSec.StrokeThickness = 2
            NewChSec.Visibility = Visibility.Visible
            Canvas1.ToolTip = "River Sta " & Format(SecSta, "0.#") & " " & UnitFeet
        ElseIf ImEditingSection And IsDragging And SecNo > 0 Then
            ' The section slides along the reach between its neighbours (BeginSta to EndSta, set
            ' on MouseDown); its reach lengths are measured again.
            Dim F As Double = NearestReachFraction(BeginSta, EndSta)
            RlCh(SecNo) = 0
            SetSectionAutomatically(CSng(Math.Round(SecRiverSta(CSng(F)), 1)))
            StatusbarSection()
            StatusbarReachDistance()
        ElseIf ImAddingTextBox And IsDragging Then
            Tb.SetValue(Canvas.LeftProperty, MousePoint.X)
            Tb.SetValue(Canvas.TopProperty, MousePoint.Y)
        ElseIf LabelNo > 0 And Not ImEditingText And e.LeftButton = MouseButtonState.Pressed Then
            ImMovingText = True
            For Each tbl As TextBlock In Canvas1.Children.OfType(Of TextBlock)()
                If tbl.Name.StartsWith("UserLab") AndAlso Val(Right(tbl.Name, 2)) = LabelNo Then
                    Canvas.SetLeft(tbl, MousePoint.X - OffsetX)
                    Canvas.SetTop(tbl, MousePoint.Y - OffsetY)
                    Exit For
                End If
            Next
        End If

        XText.Text = "X = " & Format(XWorld(MousePoint.X), "0") & " " & UnitFeet
        YText.Text = "Y = " & Format(YWorld(MousePoint.Y), "0") & " " & UnitFeet
        If SurfaceON Then
            Dim Zpt As Single = GetEndElev(XWorld(MousePoint.X), YWorld(MousePoint.Y))
            If Zpt <> 0 Then ZText.Text = "Elev = " & Format(Zpt, UnitFormat) & " " & UnitFeet Else ZText.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Zooms the model view by 5% each way per wheel step, as the plan view does; a raster map is
    ''' scaled with it and kept within its own extents.
    ''' </summary>
    Private Sub Canvas1_MouseWheel(sender As Object, e As MouseWheelEventArgs) Handles Canvas1.MouseWheel
        Dim ZoomFactor As Single = 0.05
        Dx = xMax - xMin
        Dy = yMax - yMin
        SetDx = MapxMax - MapxMin
        If e.Delta < 0 Then
            xMin -= ZoomFactor * Dx : xMax += ZoomFactor * Dx
            yMin -= ZoomFactor * Dy : yMax += ZoomFactor * Dy
        ElseIf e.Delta > 0 Then
            If Dx <= 1 Or Dy <= 1 Then
                Beep()
                Exit Sub
            End If
            xMin += ZoomFactor * Dx : xMax -= ZoomFactor * Dx
            yMin += ZoomFactor * Dy : yMax -= ZoomFactor * Dy
        End If

        If BackMapOn And Not DXFBackOn And Not XMLBackOn Then
            ibScaleFactor = SetDx / (xMax - xMin)
            If ibScaleFactor < 1 Or xMin < MapxMin Or xMax > MapxMax Or yMin < MapyMin Or yMax > MapyMax Then
                ibScaleFactor = 1
                xMin = MapxMin : xMax = MapxMax : yMin = MapyMin : yMax = MapyMax
                TotMoveX = 0 : TotMoveY = 0
                move.X = 0 : move.Y = 0
            End If
            scale.ScaleX = ibScaleFactor
            scale.ScaleY = ibScaleFactor
            scale.CenterX = Canvas1.Width * 0.5
            scale.CenterY = Canvas1.Height * 0.5
            ib.Transform = MapTrGrp
        End If

        RefreshPlan()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Moves the upstream end of reach RchNo to the pointer and measures the reach again: length,
    ''' bearing, PI and (unless Shift is held) the curve into it.
    ''' </summary>
    Private Sub DragReachEnd()
        XcrdR(RchNo) = XWorld(MousePoint.X)
        YcrdR(RchNo) = YWorld(MousePoint.Y)
        ComputeReachLength(RchNo)
        ComputeBearingAngle(RchNo, RchNo)
        SetReachPI(RchNo)
        If DnsRn(RchNo) > 0 And Not Keyboard.IsKeyDown(Key.LeftShift) And Not Keyboard.IsKeyDown(Key.RightShift) Then
            ComputePTBearingAngle(RchNo)
        Else
            BearingRPt(RchNo) = BearingR(RchNo)
            AngRPt(RchNo) = 0
        End If
        ComputeChannelReachLengths()
    End Sub

    ''' <summary>
    ''' The PI of reach R, as the reach grid sets it: on the downstream reach's PT bearing, one
    ''' tangent length from the reach's downstream end, for a deflection of at most 45 degrees. A
    ''' straight reach takes its downstream end as PI, so its PT bearing is its own bearing.
    ''' </summary>
    Private Sub SetReachPI(R As Integer)
        Dim Ang1 As Double = Math.Abs(BearingR(R) - BearingRPt(DnsRn(R))) * Math.PI / 180
        If Ang1 > Math.PI Then Ang1 = 2 * Math.PI - Ang1
        If Ang1 = 0 Or DnsRn(R) = 0 Then
            XCrdRPI(R) = XcrdRD(R)
            YCrdRPI(R) = YcrdRD(R)
            Exit Sub
        End If
        If Ang1 > Math.PI / 4 Then Ang1 = Math.PI / 4
        Dim Dis As Double = Math.Abs(Math.Abs(Rlc(R) / (2 * Math.Sin(Ang1))) * Math.Tan(Ang1))
        Dim Bear As Double = BearingRPt(DnsRn(R)) * Math.PI / 180
        XCrdRPI(R) = XcrdRD(R) + Dis * Math.Cos(Bear)
        YCrdRPI(R) = YcrdRD(R) - Dis * Math.Sin(Bear)
    End Sub

    ''' <summary>
    ''' Length of the main reach chain along which river stations run, as SetSectionAutomatically
    ''' measures it.
    ''' </summary>
    Private Function MainBranchLength() As Double
        Dim BranchLen As Double = 0
        For R As Integer = 1 To TotRch
            If DnsRn(R) = R - 1 Then BranchLen += ChRlc(R) Else BranchLen = ChRlc(R)
        Next
        Return BranchLen
    End Function

    ''' <summary>
    ''' The fraction of the main reach chain (RGeometry) between F0 and F9 whose point is nearest
    ''' the pointer, in steps of one station increment (RInc).
    ''' </summary>
    Private Function NearestReachFraction(F0 As Double, F9 As Double) As Double
        If RInc <= 0 Then
            Dim T As Double = MainBranchLength()
            RInc = If(T > 0, StaInc / T, 0.01)
        End If
        If RInc > 1 Then RInc = 1
        Dim Best As Double = F0, BestD As Double = Double.MaxValue
        Dim Pt, Tan As Point
        Dim F As Double = F0
        While F <= F9 + 0.0000001
            RGeometry.GetPointAtFractionLength(Math.Min(F, 1), Pt, Tan)
            Dim D As Double = (Pt.X - MousePoint.X) ^ 2 + (Pt.Y - MousePoint.Y) ^ 2
            If D < BestD Then BestD = D : Best = Math.Min(F, 1)
            F += RInc
        End While
        Return Best
    End Function

    ''' <summary>
    ''' A section line across the main reach chain at fraction F, square to it, in canvas units:
    ''' X1, Y1 and X2, Y2 its ends, X3, Y3 its number circle (left for a channel section, right for
    ''' a structure), as SetSectionAutomatically places sections. Returns the point on the reach.
    ''' </summary>
    Private Function SectionLineAt(F As Double, SType As String) As Point
        Dim Pt, Tangent As Point
        RGeometry.GetPointAtFractionLength(F, Pt, Tangent)
        If Tangent.X = 0 Then Tangent.X = 0.001
        Dim SecSlope As Single = Tangent.Y / Tangent.X
        Dim SecInvSlope As Single
        If SecSlope = 0 Then
            SecInvSlope = If(Tangent.X = -1, 1, -1)
            Tangent.Y = 1
            Tangent.X = 0
        Else
            SecInvSlope = -1 / SecSlope
        End If
        Dim Sx As Double = Canvas1.Width / (xMax - xMin), Sy As Double = Canvas1.Height / (yMax - yMin)
        X2 = Pt.X - Tangent.X / SecInvSlope * SecLen * Sx
        Y2 = Pt.Y + Tangent.Y * SecInvSlope * SecLen * Sy
        X1 = Pt.X + Tangent.X / SecInvSlope * SecLen * Sx
        Y1 = Pt.Y - Tangent.Y * SecInvSlope * SecLen * Sy
        If SType = "Channel" Then
            X3 = Pt.X - Tangent.X / SecInvSlope * (SecLen + SecCirRad) * Sx
            Y3 = Pt.Y + Tangent.Y * SecInvSlope * (SecLen + SecCirRad) * Sy
        Else
            X3 = Pt.X + Tangent.X / SecInvSlope * (SecLen + SecCirRad) * Sx
            Y3 = Pt.Y - Tangent.Y * SecInvSlope * (SecLen + SecCirRad) * Sy
        End If
        Return Pt
    End Function

#End Region

#Region "Model Toolbar"

    Private Sub ButAddIneffL_Click(sender As Object, e As RoutedEventArgs) Handles ButAddIneffL.Click
        ButAddIneffL.ContextMenu.IsEnabled = True
        ButAddIneffL.ContextMenu.IsOpen = True
    End Sub

    Private Sub ButAddIneffR_Click(sender As Object, e As RoutedEventArgs) Handles ButAddIneffR.Click
        ButAddIneffR.ContextMenu.IsEnabled = True
        ButAddIneffR.ContextMenu.IsOpen = True
    End Sub

    ''' <summary>
    ''' Removes the ineffective flow area picked on the section view (left or right), or both when
    ''' none is picked.
    ''' </summary>
    Private Sub ButDelIneff_Click(sender As Object, e As RoutedEventArgs) Handles ButDelIneff.Click
        If SecNo < 1 Or SecNo > TotSec Then Exit Sub
        Dim DelL As Boolean = ImAddingIneffL Or Not ImAddingIneffR
        Dim DelR As Boolean = ImAddingIneffR Or Not ImAddingIneffL
        If Not ((DelL And (StaInEffL(0, SecNo) <> 0 Or StaInEffL(1, SecNo) <> 0)) Or (DelR And (StaInEffR(0, SecNo) <> 0 Or StaInEffR(1, SecNo) <> 0))) Then Exit Sub
        SetUndoRedo("Delete Ineffective Area", True)
        If DelL Then
            StaInEffL(0, SecNo) = 0 : StaInEffL(1, SecNo) = 0
            InEffLB(SecNo) = False
        End If
        If DelR Then
            StaInEffR(0, SecNo) = 0 : StaInEffR(1, SecNo) = 0
            InEffRB(SecNo) = False
        End If
        ImAddingIneffL = False
        ImAddingIneffR = False
        ResultsAreCurrent = False
        INeedSaved = True
        PlotChSec()
    End Sub

    Private Sub ButAddWeir_Click(sender As Object, e As RoutedEventArgs) Handles ButAddWeir.Click
        If TotRch <= 0 Then
            Msg = "No existing reaches. Please add."
            MessageBox.Show(Msg, "Add New Sections", MessageBoxButton.OK)
            Exit Sub
        End If
        If TotSec >= MaxSec - 1 Then                         '-1 for insertion below
            Msg = "The total number of sections cannot exceed " & Format(MaxSec, "0") & "."
            MessageBox.Show(Msg, "Add New Sections", MessageBoxButton.OK)
            Exit Sub
        End If
        If TotSec = 0 Then
            Msg = "Weir Sections cannot be Section 1."
            MessageBox.Show(Msg, "Add New Weir Section", MessageBoxButton.OK)
            Exit Sub
        End If
        ImAddingSections = True
        SecType = "Weir"
        SetUndoRedo("Add Weir Section", True)
        For Each P As Path In Canvas1.Children.OfType(Of Path)()
            If P.Name.StartsWith("Reach") Then
                P.Cursor = Cursors.Arrow
                P.ToolTip = Nothing
            End If
        Next
    End Sub

    ''' <summary>
    ''' Places a user label: the next click on the model view opens a text box there.
    ''' </summary>
    Private Sub ButAddLabel_Click(sender As Object, e As RoutedEventArgs) Handles ButAddLabel.Click
        If LbIndex >= MaxLabels Then
            Msg = "The number of labels cannot exceed " & Format(MaxLabels, "0") & "."
            MessageBox.Show(Msg, "Add Label", MessageBoxButton.OK)
            Exit Sub
        End If
        ImAddingReach = False
        ImAddingSections = False
        ImAddingTextBox = True
        MenuUserDefinedLables.IsChecked = True
        Canvas1.Cursor = Cursors.IBeam
        Canvas1.ToolTip = "Click where the label goes, type it, then click Insert"
    End Sub

    Private Sub ButExtents_Click(sender As Object, e As RoutedEventArgs) Handles ButExtents.Click
        DrawingExtents()
        RefreshPlan()
    End Sub

    ''' <summary>
    ''' Deletes the selected element of the model: a label, else a section, else the last reach.
    ''' </summary>
    Private Sub ButDelete_Click(sender As Object, e As RoutedEventArgs) Handles ButDelete.Click
        If SelectedLabelNo > 0 And SelectedLabelNo <= LbIndex Then
            SetUndoRedo("Delete Label", True)
            For L As Integer = SelectedLabelNo To LbIndex - 1
                MyLabel(L) = MyLabel(L + 1)
            Next
            MyLabel(LbIndex) = New PlanLabel
            LbIndex -= 1
            SelectedLabelNo = 0
        ElseIf SecNo > 0 And SecNo <= TotSec Then
            If MessageBox.Show("Delete Section " & SecNo.ToString & "?", "Delete Section", MessageBoxButton.YesNo) <> MessageBoxResult.Yes Then Exit Sub
            SetUndoRedo("Delete Section", True)
            DeleteSection(SecNo)
            SecNo = 0
            SetupSectionInputGrid()
            UpdateSecList()
            UpdateFlowInputGrid()
        ElseIf RchNo > 0 And RchNo <= TotRch Then
            ' Only the last reach can go, and only when no section lies on it: the others carry
            ' the reaches and stations upstream of them.
            Dim Below As Double = 0
            For R As Integer = 1 To TotRch - 1
                Below += ChRlc(R)
            Next
            If RchNo <> TotRch Or (TotSec > 0 AndAlso RiverSta(TotSec) > Below) Then
                Msg = "Only the last reach, with no sections on it, can be deleted."
                MessageBox.Show(Msg, "Delete Reach", MessageBoxButton.OK)
                Exit Sub
            End If
            SetUndoRedo("Delete Reach", True)
            ReachId(TotRch) = ""
            TotRch -= 1
            RchNo = 0
            UpdateReachInputGrid()
        Else
            MessageBox.Show("Select a reach, section or label first.", "Delete", MessageBoxButton.OK)
            Exit Sub
        End If
        ResultsAreCurrent = False
        INeedSaved = True
        RefreshPlan()
    End Sub

    ''' <summary>
    ''' Removes section Z: the sections above it move down one place, and the next one's reach
    ''' lengths are measured again from the section below.
    ''' </summary>
    Private Sub DeleteSection(Z As Integer)
        For S As Integer = Z To TotSec - 1
            CopySection(S + 1, S)
        Next
        TotSec -= 1
        If Z <= TotSec Then
            RlCh(Z) = RiverSta(Z) - RiverSta(Z - 1) - BrWid(Z) * 0.5 - BrWid(Z - 1) * 0.5
            If RlCh(Z) < MinReachLen Then RlCh(Z) = MinReachLen
            RlLOB(Z) = RlCh(Z)
            RlROB(Z) = RlCh(Z)
        End If
    End Sub

    Private Sub CopySection(F As Integer, T As Integer)
        XcrdST(T) = XcrdST(F) : YcrdST(T) = YcrdST(F) : XcrdSB(T) = XcrdSB(F) : YcrdSB(T) = YcrdSB(F)
        XcrdSCL(T) = XcrdSCL(F) : YcrdSCL(T) = YcrdSCL(F) : XcrdSC(T) = XcrdSC(F) : YcrdSC(T) = YcrdSC(F)
        XcrdSLOB(T) = XcrdSLOB(F) : YcrdSLOB(T) = YcrdSLOB(F) : XcrdSROB(T) = XcrdSROB(F) : YcrdSROB(T) = YcrdSROB(F)
        RiverSta(T) = RiverSta(F) : SectionType(T) = SectionType(F) : SecId(T) = SecId(F)
        ChType(T) = ChType(F) : CLSta(T) = CLSta(F) : ChBWidth(T) = ChBWidth(F)
        SideSlopeL(T) = SideSlopeL(F) : SideSlopeR(T) = SideSlopeR(F) : ChDepth(T) = ChDepth(F) : ChInvEl(T) = ChInvEl(F)
        NvLOB(T) = NvLOB(F) : NvCh(T) = NvCh(F) : NvROB(T) = NvROB(F)
        RlLOB(T) = RlLOB(F) : RlCh(T) = RlCh(F) : RlROB(T) = RlROB(F)
        BStaL(T) = BStaL(F) : BStaR(T) = BStaR(F) : CContr(T) = CContr(F) : CExp(T) = CExp(F)
        For P As Integer = 1 To 3
            ChFlow(P, T) = ChFlow(P, F)
        Next
        For P As Integer = 0 To 1
            StaInEffL(P, T) = StaInEffL(P, F) : StaInEffR(P, T) = StaInEffR(P, F)
        Next
        InEffLB(T) = InEffLB(F) : InEffRB(T) = InEffRB(F)
        BrWid(T) = BrWid(F) : HCrdEl(T) = HCrdEl(F) : LCrdEl(T) = LCrdEl(F)
        StaAbL(T) = StaAbL(F) : StaAbR(T) = StaAbR(F) : AbutSl(T) = AbutSl(F)
        For P As Integer = 1 To MaxPiers
            PierStaWid(P, 0, T) = PierStaWid(P, 0, F) : PierStaWid(P, 1, T) = PierStaWid(P, 1, F)
        Next
        ScourD50(T) = ScourD50(F) : ScourAbutShp(T) = ScourAbutShp(F) : ScourPierShp(T) = ScourPierShp(F)
        InvD(T) = InvD(F) : InvU(T) = InvU(F) : SLInv(T) = SLInv(F) : PRise(T) = PRise(F) : PSpan(T) = PSpan(F)
        CuShape(T) = CuShape(F) : Nb(T) = Nb(F) : CulvMat(T) = CulvMat(F) : InlEdge(T) = InlEdge(F)
        CLStaCulv(T) = CLStaCulv(F) : CrestLen(T) = CrestLen(F)
        For P As Integer = 0 To MaxSecPts
            StaEl(P, 0, T) = StaEl(P, 0, F) : StaEl(P, 1, T) = StaEl(P, 1, F)
        Next
    End Sub

#End Region

#Region "Label Font and Plan Options"

    ''' <summary>
    ''' The font chosen for labels: it applies to the label being typed or edited, to the selected
    ''' label, and to labels added from now on.
    ''' </summary>
    Private Sub ApplyLabelFont()
        Dim Brush As Brush
        Try
            Brush = New SolidColorBrush(CType(ColorConverter.ConvertFromString(SelectedFontColor), Color))
        Catch
            SelectedFontColor = "Black"
            Brush = Brushes.Black
        End Try
        If ImAddingText Or ImEditingText Or ImAddingTextBox Then
            Tb.FontFamily = New FontFamily(SelectedFontName)
            Tb.FontSize = SelectedFontSize
            Tb.Foreground = Brush
        ElseIf SelectedLabelNo > 0 And SelectedLabelNo <= LbIndex Then
            SetUndoRedo("Edit Label", True)
            MyLabel(SelectedLabelNo).FName = New FontFamily(SelectedFontName)
            MyLabel(SelectedLabelNo).FSize = SelectedFontSize
            MyLabel(SelectedLabelNo).FColor = Brush
            INeedSaved = True
            RefreshPlan()
        End If
    End Sub

    Private Sub FontNamecmb_DropDownClosed(sender As Object, e As EventArgs) Handles FontNamecmb.DropDownClosed
        If FontNamecmb.Text = "" Then Exit Sub
        SelectedFontName = FontNamecmb.Text
        ApplyLabelFont()
    End Sub

    Private Sub FontSizecmb_DropDownClosed(sender As Object, e As EventArgs) Handles FontSizecmb.DropDownClosed
        If Val(FontSizecmb.Text) <= 0 Then Exit Sub
        SelectedFontSize = Val(FontSizecmb.Text)
        ApplyLabelFont()
    End Sub

    Private Sub FontColorcmb_DropDownClosed(sender As Object, e As EventArgs) Handles FontColorcmb.DropDownClosed
        If FontColorcmb.Text = "" Then Exit Sub
        SelectedFontColor = FontColorcmb.Text
        ApplyLabelFont()
    End Sub

    Private Sub MenuReachNumbers_Click(sender As Object, e As RoutedEventArgs) Handles MenuReachNumbers.Click
        RefreshPlan()
    End Sub

    Private Sub MenuSectionNumbers_Click(sender As Object, e As RoutedEventArgs) Handles MenuSectionNumbers.Click
        RefreshPlan()
        If TabPlan.IsSelected Then PlotPlanNew()
    End Sub

    Private Sub ScourAbutShape_DropDownClosed(sender As Object, e As EventArgs) Handles ScourAbutShape.DropDownClosed
        If SecNo < 1 Then Exit Sub
        If Not StillGridEditing Then SetUndoRedo("Edit " & SectionType(SecNo) & " Section", True) : StillGridEditing = True
        ScourAbutShp(SecNo) = ScourAbutShape.SelectedIndex
        ResultsAreCurrent = False
        UpdateBridgeInputGrid()
    End Sub

    Private Sub MenuSave3DPlot_Click(sender As Object, e As RoutedEventArgs) Handles MenuSave3DPlot.Click
        SaveChart("3D View")
    End Sub

#End Region

End Class
