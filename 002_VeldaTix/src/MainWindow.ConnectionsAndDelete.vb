' Draws the arrows that link hydrograph icons on the plan canvas, and deletes a selected label or
' a range of hydrographs. DrawConnections walks every hydrograph slot and writes a move/line
' segment for each inflow or junction link into the shared sData string. DrawLineArrow appends an
' arrowhead to that same string before it is parsed into IconPath. btnDelete_Click turns the
' selection into a slot range and asks for confirmation. Then, from the highest slot down, it
' calls ClearHydrograph, shifts the later slots, rebuilds their icons and calls DrawConnections
' again.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes

Partial Public Class MainWindow
    Inherits Window

#Region "Main Module"

    ''' <summary>
    ''' Rebuilds every link from scratch: sData is reset, each link adds segments to it, and the
    ''' whole string replaces IconPath's geometry. Each segment is trimmed at both ends by the icon
    ''' half-diagonal so it stops near the icon edge rather than its centre.
    ''' </summary>
    Public Sub DrawConnections()
        Dim LineBrush As New SolidColorBrush()
        Dim BlackBrush As New SolidColorBrush()
        Dim HalfWid As Double = IconWid * 0.5
        Dim HalfHt As Double = IconHt * 0.5
        BlackBrush.Color = Colors.Black
        LineBrush.Color = CType(ColorConverter.ConvertFromString("#FF293955"), Color)
        Dim Ratio, Dist, UpY, UpX, DnY, DnX As Single
        Dim N As Integer
        IconPath.Stroke = LineBrush
        IconPath.StrokeThickness = 1
        ' Fill uses the line colour so the closed arrowhead triangles render solid, while the
        ' straight two-point segments enclose no area and show no fill.
        IconPath.Fill = LineBrush
        ' IconPath is taken off the canvas before it is re-added at the end, so the canvas never
        ' holds it twice.
        Canvas1.Children.Remove(IconPath)
        sData = ""
        ' Runoff types take no inflow and so draw nothing; only routed, diversion and junction
        ' slots produce links.
        For N = MaxHyd To 1 Step -1
            Select Case HydType(N)
                Case "NRCS Runoff", "SBUH Runoff", "Rational", "Mod Rational", "Manual", "Malcom"
                Case "Reach", "Pond Route", "Diversion1", "Diversion2"
                    ' An InflowA of 0 means no upstream slot is linked.
                    If InflowA(N) > 0 Then
                        Ratio = HalfHt ^ 2 + HalfWid ^ 2
                        Ratio = Ratio ^ 0.5
                        Dist = (XCoord(N) - XCoord(InflowA(N))) ^ 2 + (YCoord(N) - YCoord(InflowA(N))) ^ 2
                        Dist = Dist ^ 0.5
                        ' Ratio is the fraction of the centre-to-centre distance kept after
                        ' trimming both ends. With half sizes 20 and 15 (half-diagonal 25) and a
                        ' distance of 100, Ratio = 1 - 25/100 = 0.75.
                        Ratio = 1 - Ratio / Dist
                        If Ratio < 0.5 Then Ratio = 0.5
                        ' The Up point ends near the inflow icon and the Dn point near icon N.
                        ' With the inflow at (0,0), N at (100,0) and Ratio 0.75, Up is (25,0) and
                        ' Dn is (75,0).
                        UpX = XCoord(N) - XCoord(InflowA(N))
                        UpX = XCoord(N) - UpX * Ratio
                        UpY = YCoord(N) - YCoord(InflowA(N))
                        UpY = YCoord(N) - UpY * Ratio
                        DnX = XCoord(InflowA(N)) - XCoord(N)
                        DnX = XCoord(InflowA(N)) - DnX * Ratio
                        DnY = YCoord(InflowA(N)) - YCoord(N)
                        DnY = YCoord(InflowA(N)) - DnY * Ratio
                        ' Invariant culture keeps the decimal point a '.', so the commas that
                        ' separate x from y in the path markup stay unambiguous for
                        ' Geometry.Parse.
                        sData = sData & " M " & DnX.ToString(CultureInfo.InvariantCulture) & "," & DnY.ToString(CultureInfo.InvariantCulture)
                        sData = sData & " L " & UpX.ToString(CultureInfo.InvariantCulture) & "," & UpY.ToString(CultureInfo.InvariantCulture)
                        If Ratio > 0.5 Then DrawLineArrow(DnX, UpX, DnY, UpY)
                    End If
                    ' A second inflow is drawn only when it is a lower-numbered slot and
                    ' PondConnect is set for this slot.
                    If InflowB(N) > 0 And InflowB(N) < N And PondConnect(N) Then
                        Ratio = HalfHt ^ 2 + HalfWid ^ 2
                        Ratio = Ratio ^ 0.5
                        Dist = (XCoord(N) - XCoord(InflowB(N))) ^ 2 + (YCoord(N) - YCoord(InflowB(N))) ^ 2
                        Dist = Dist ^ 0.5
                        Ratio = 1 - Ratio / Dist
                        If Ratio < 0.5 Then Ratio = 0.5
                        UpX = XCoord(N) - XCoord(InflowB(N))
                        UpX = XCoord(N) - UpX * Ratio
                        UpY = YCoord(N) - YCoord(InflowB(N))
                        UpY = YCoord(N) - UpY * Ratio
                        DnX = XCoord(InflowB(N)) - XCoord(N)
                        DnX = XCoord(InflowB(N)) - DnX * Ratio
                        DnY = YCoord(InflowB(N)) - YCoord(N)
                        DnY = YCoord(InflowB(N)) - DnY * Ratio
                        sData = sData & " M " & DnX.ToString(CultureInfo.InvariantCulture) & "," & DnY.ToString(CultureInfo.InvariantCulture)
                        sData = sData & " L " & UpX.ToString(CultureInfo.InvariantCulture) & "," & UpY.ToString(CultureInfo.InvariantCulture)
                        If Ratio > 0.5 Then DrawLineArrow(DnX, UpX, DnY, UpY)
                    End If
                Case "Junction"
                    ' A junction draws one link from each slot Y up to N whose ComboSel(N, Y) flag
                    ' is set.
                    For Y = 1 To N
                        If ComboSel(N, Y) Then
                            Ratio = HalfHt ^ 2 + HalfWid ^ 2
                            Ratio = Ratio ^ 0.5
                            Dist = (XCoord(N) - XCoord(Y)) ^ 2 + (YCoord(N) - YCoord(Y)) ^ 2
                            Dist = Dist ^ 0.5
                            Ratio = 1 - Ratio / Dist
                            If Ratio < 0.5 Then Ratio = 0.5
                            UpX = XCoord(N) - XCoord(Y)
                            UpX = XCoord(N) - UpX * Ratio
                            UpY = YCoord(N) - YCoord(Y)
                            UpY = YCoord(N) - UpY * Ratio
                            DnX = XCoord(Y) - XCoord(N)
                            DnX = XCoord(Y) - DnX * Ratio
                            DnY = YCoord(Y) - YCoord(N)
                            DnY = YCoord(Y) - DnY * Ratio
                            sData = sData & " M " & DnX.ToString(CultureInfo.InvariantCulture) & "," & DnY.ToString(CultureInfo.InvariantCulture)
                            sData = sData & " L " & UpX.ToString(CultureInfo.InvariantCulture) & "," & UpY.ToString(CultureInfo.InvariantCulture)
                            If Ratio > 0.5 Then DrawLineArrow(DnX, UpX, DnY, UpY)
                        End If
                    Next
            End Select
        Next
        ' All lines and arrowheads from this pass end up in one geometry on one Path element.
        IconPath.Data = Geometry.Parse(sData)
        Canvas1.Children.Add(IconPath)
    End Sub

    ''' <summary>
    ''' Appends a closed triangle to sData with its tip at the Dn point, pointing away from the Up
    ''' point. It adds nothing when ShowArrow is off, and it relies on the caller having just
    ''' written the segment it decorates.
    ''' </summary>
    Public Sub DrawLineArrow(DnXcrd As Single, UpXcrd As Single, DnYcrd As Single, UpYcrd As Single)
        ' The arrow size follows the plan slider, so at a slider value of 2 each wing is 12 units
        ' long.
        Dim ArrowLen As Single = 6 * PlanSlider.Value
        Dim Angle, Angle1, Angle2, Y1, Y2, X1, X2 As Single
        Dim DeltaX As Single = DnXcrd - UpXcrd
        Dim DeltaY As Single = DnYcrd - UpYcrd
        If ShowArrow Then
            If Not DeltaX = 0 Then
                ' Atan only returns angles between -π/2 and π/2, so π is added when the direction
                ' points toward negative X, covering the full circle.
                Angle = Math.Atan(DeltaY / DeltaX)
                If DeltaX < 0 Then Angle = Angle + Math.PI
            Else
                ' A zero DeltaX would divide by zero, so a fixed angle is chosen by the sign of
                ' DeltaY instead.
                If DeltaY < 0 Then
                    Angle = 4.712389
                Else
                    Angle = 1.5707964
                End If
            End If
            If Angle < 0 Then Angle = Angle + 2 * Math.PI
            ' The two wings sit 45° either side of the reversed direction. For Up (25,0), Dn
            ' (75,0) and a length of 6, they end near (70.76,-4.24) and (70.76,4.24).
            Angle1 = Angle + Math.PI / 4
            Angle2 = Angle - Math.PI / 4
            Y1 = DnYcrd - ArrowLen * Math.Sin(Angle1)
            Y2 = DnYcrd - ArrowLen * Math.Sin(Angle2)
            X1 = DnXcrd - ArrowLen * Math.Cos(Angle1)
            X2 = DnXcrd - ArrowLen * Math.Cos(Angle2)
            sData = sData & " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
            sData = sData & " L " & DnXcrd.ToString(CultureInfo.InvariantCulture) & "," & DnYcrd.ToString(CultureInfo.InvariantCulture)
            ' The trailing Z closes the triangle, so IconPath.Fill paints it solid.
            sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture) & " Z"
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected label if one is chosen. Otherwise it deletes the hydrograph range given
    ''' by the current selections, after confirmation.
    ''' </summary>
    Private Sub btnDelete_Click(sender As Object, e As RoutedEventArgs) Handles btnDelete.Click
        If SelectedLabelNo > 0 And LbIndex > 0 Then
            Msg = "Delete Selected Label?"
            Dim Answer As Object = MessageBox.Show(Msg, "Delete Label", MessageBoxButton.YesNo, MessageBoxImage.Question)
            Select Case Answer
                Case MessageBoxResult.No
                Case MessageBoxResult.Yes
                    DeleteLable()
            End Select
        Else
            FromHyd = 0
            ToHyd = 0
            ' FromHyd is whatever sits in the first selection slot and ToHyd is the last non-zero
            ' entry. An empty first slot ends the method with nothing deleted.
            FromHyd = HydSelections(1)
            For X = 1 To MaxSelections
                If HydSelections(X) > 0 Then ToHyd = HydSelections(X)
            Next
            If FromHyd = 0 Then Exit Sub
            Dim Answer As Object
            If FromHyd = ToHyd Then
                ' A Diversion2 at slot n is moved back to n-1, so the Diversion1 check below
                ' widens the range to both halves. Selecting slot 5 as a Diversion2 deletes 4 and
                ' 5.
                If HydType(FromHyd) = "Diversion2" Then
                    ToHyd = FromHyd
                    FromHyd = FromHyd - 1
                End If
                If HydType(FromHyd) = "Diversion1" Then
                    ToHyd = FromHyd + 1
                    Msg = "Delete Diversion hydrographs" & Str(FromHyd) & " and" & Str(ToHyd) & " ?"
                    Answer = MessageBox.Show(Msg, "VeldaTix", MessageBoxButton.YesNo, MessageBoxImage.Question)
                    If Answer = MessageBoxResult.No Then Exit Sub
                Else
                    ' A slot with no type is deleted without asking.
                    If HydType(FromHyd) <> "" Then
                        If HydName(FromHyd) <> "" Then
                            Msg = "Delete Hydrograph " & Format(FromHyd, "##0") & " - " & HydName(FromHyd) & "?"
                        Else
                            Msg = "Delete Hydrograph " & Format(FromHyd, "##0") & " ?"
                        End If
                        If MessageBox.Show(Msg, "VeldaTix", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then Exit Sub
                    End If
                End If
            Else
                Msg = "Delete hydrographs " & FromHyd.ToString & " thru " & ToHyd.ToString & "?"
                If MessageBox.Show(Msg, "VeldaTix", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then Exit Sub
            End If
            Mouse.OverrideCursor = Cursors.Wait
            ' Slots are deleted from the highest down, because shifting later slots up after each
            ' deletion never moves the lower slots still waiting. Deleting 3 first in a 3-5 range
            ' would shift old 4 and 5 into 3 and 4.
            For HNo = ToHyd To FromHyd Step -1
                ClearHydrograph(HNo)
                ' CopyHyd is reset so it no longer points at the emptied slot.
                If HNo = CopyHyd Then CopyHyd = 0
                ' MoveHydrographUp runs for each later slot in ascending order, starting just
                ' after the deleted one.
                For X = HNo + 1 To MaxHyd
                    MoveHydrographUp(X)
                Next
                ' Icons from HNo upward are all removed and re-added only for slots that still
                ' hold a type, so the icons match the shifted slot contents.
                For X = MaxHyd To HNo Step -1
                    RemoveIconImage(X)
                Next
                For X = HNo To MaxHyd
                    If HydType(X) <> "" Then AddNewIcon(X)
                Next
                DrawConnections()
                TurnOffSelectorRect()
            Next
            ' If no slot still has a type, the modified flag is cleared, and the next branch calls
            ' AddNewHydrograph instead of SizeCanvas.
            If ModelHasBeenModified Then
                Dim LastType As String = "Nope"
                For X = 1 To MaxHyd
                    If HydType(X) <> "" Then LastType = HydType(X)
                Next
                If LastType = "Nope" Then ModelHasBeenModified = False
            End If
            If Not ModelHasBeenModified Then
                AddNewHydrograph()
            Else
                SizeCanvas()
            End If
            SetUpTableGrid()
            GetNextHydrograph()
            ' After the countdown loop, HNo holds FromHyd - 1, and the grid row selected here is
            ' derived from that value.
            GridTable.Select(HNo - 1, 0, True)
            ChooseInputTab()
            SetupChartList()
            Mouse.OverrideCursor = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Resets every per-slot array entry for hydrograph Z to its empty default. The entries are
    ''' type, links, runoff inputs, travel-time segments, reach and pond settings, diversion values,
    ''' junction flags and computed ordinates.
    ''' </summary>
    Public Sub ClearHydrograph(Z As Integer)
        HydType(Z) = ""
        HydName(Z) = ""
        XCoord(Z) = 0
        YCoord(Z) = 0
        InflowA(Z) = 0
        InflowB(Z) = 0
        AR(Z) = 0
        BS(Z) = 0
        Hyl(Z) = 0
        CN(Z) = 0
        ALF(Z) = 0
        RLF(Z) = 0
        Dim N As Integer
        For Y = 1 To Idf
            MRQT(Z, Y) = 0
            MRSDF(Z, Y) = 0
            MRStor(Z, Y) = 0
            Intens(Z, Y) = 0
        Next
        MalcomCN(Z) = 0
        TcMethod(Z) = ""
        Tc(Z) = 0
        Lag(Z) = 0
        HydNamePrefix(Z) = 0
        For Y = 1 To Idf
            Qpk(Z, Y) = 0
            Tpk(Z, Y) = 0
            Vol(Z, Y) = 0
            CenterOfMass(Z, Y, 0) = 0
            CenterOfMass(Z, Y, 1) = 0
        Next
        For Y = 1 To MaxComposite
            CompDesc(Z, Y) = ""
            CompA(Z, Y) = 0
            CompCN(Z, Y) = 0
        Next
        UseWeightedVol(Z) = False
        For Y = 1 To 3
            SheetDescr(Z, Y) = ""
            SheetNv(Z, Y) = 0
            SheetFl(Z, Y) = 0
            SheetPrecip(Z, Y) = 0
            SheetSlope(Z, Y) = 0
            ShallowFl(Z, Y) = 0
            ShallowSlope(Z, Y) = 0
            ShallowSurface(Z, Y) = ""
            ChannelArea(Z, Y) = 0
            ChannelWp(Z, Y) = 0
            ChannelSlope(Z, Y) = 0
            ChannelNv(Z, Y) = 0
            ChannelFl(Z, Y) = 0
        Next
        ReachX(Z) = 0
        ReachM(Z) = 0
        ReachMethod(Z) = ""
        ReachNv(Z) = 0
        Cv(Z) = 0
        ReachType(Z) = ""
        Cl(Z) = 0
        For Y = 1 To Idf
            AveVelocity(Z, Y) = 0
            Rcf(Z, Y) = 0
        Next
        Rn(Z) = 0
        StartElev(Z) = 0
        RoutOpt(Z) = 0
        For Y = 1 To Idf
            Mel(Z, Y) = 0
            Mstor(Z, Y) = 0
            MaxRiser(Z, Y) = 0
            FPFixedTW(Z, Y) = 0
        Next
        LowerRn(Z) = 0
        PondConnect(Z) = False
        For Y = 1 To Idf
            InMEL(Z, Y) = 0
            InMSTOR(Z, Y) = 0
            InQPK(Z, Y) = 0
            ' HExfil has no hydrograph index, so it is zeroed at every point for each Idf index,
            ' whichever Z is cleared.
            For N = 0 To Pts
                HExfil(N, Y) = 0
                InH(N, Z, Y) = 0
                IEvT(N, Z, Y) = 0
            Next
        Next
        ' DivertMethod is reset to 1, not 0.
        DivertMethod(Z) = 1
        DivertQ(Z) = 0
        DivertRatio(Z) = 0
        DivertStruct(Z) = 0
        DivertVol(Z) = 0
        ' Only Z's own junction flags are cleared; other slots' ComboSel entries that name Z are
        ' left as they are.
        For N = 1 To MaxHyd
            ComboSel(Z, N) = False
        Next
        For N = 1 To Idf
            For Y = 0 To Pts
                Hyd(Y, Z, N) = 0
            Next
        Next
    End Sub

#End Region '"Main Module"
End Class
