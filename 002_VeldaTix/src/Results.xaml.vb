Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.C1Chart

Partial Public Class PondDesignWindow
    Inherits Window

#Region "Trial Route"
    ''' <summary>
    ''' Routes one inflow hydrograph through the pond's storage-indication table for every active
    ''' frequency P and stores the result in hydrograph slot 0 (Hyd(., 0, P)), with its peak,
    ''' volume, max storage, max elevation and riser values.
    ''' </summary>
    Private Sub TrialRoute(ByVal Inflow As Integer)
        Dim z As Integer
        For P As Integer = 1 To Idf
            If ActiveP(P) = True Then
                Dim Ht(Pts) As Single
                ReDim ConvolvedFlow(Pts)
                Dim Os(Pts) As Single
                Dim xi As Single = 0.0
                Dim xL As Single = 0.0
                Dim HtPk As Single = 0.0
                Dim sr As Single = 0.0
                Dim sl As Single = 0.0
                Dim dol As Single = 0.0
                Dim fl As Single = 0.0
                Dim dor As Single = 0.0
                Dim dsr As Single = 0.0
                Dim dos As Single = 0.0
                Qpk(0, P) = 0.0 : Mstor(0, P) = 0.0 : Mel(0, P) = 0.0 : MaxRiser(0, P) = 0.0
                For X = 1 To Pts
                    ' Storage indication for this step: inflow at the previous and current points
                    ' plus the carried (2S/dt - O) term in xi. xi restarts at 0 for each
                    ' frequency.
                    Ht(X) = Hyd(X - 1, Inflow, P) + Hyd(X, Inflow, P) + xi
                    If Ht(X) < 0.0 Then Ht(X) = 0.0
                    ' z starts at 1, so sl always comes from the row below sr. The loop stops at
                    ' the first table row whose indication reaches Ht.
                    For z = 1 To PondPts
                        sr = 2 * Acst(z, Rno) / (Dur * 60) + Dis(z, Rno)
                        sl = 2 * Acst(z - 1, Rno) / (Dur * 60) + Dis(z - 1, Rno)
                        If sr >= Ht(X) Then Exit For
                    Next
                    ' z ends at PondPts + 1 only when Ht is above every table row. Qpk = -1 marks
                    ' that overflow and leaves the X loop, so the remaining Os points stay 0.
                    If z > PondPts Then
                        Mel(0, P) = 0.0 : Qpk(0, P) = -1 : Vol(0, P) = 0.0 : Mstor(0, P) = 0.0 : MaxRiser(0, P) = 0.0
                        Exit For
                    End If
                    fl = Dis(z, Rno) - Dis(z - 1, Rno)
                    dor = sr - sl
                    ' Two rows with equal indication would divide by zero, so the slope is taken
                    ' as 0 and the outflow stays at the lower row's value.
                    If dor <= 0.0 Then
                        dol = 0.0
                    Else
                        dol = fl / dor
                    End If
                    ' Linear interpolation of outflow between rows. For example, sl = 10, sr = 20,
                    ' Dis(z-1) = 1, Dis(z) = 3 and Ht = 15 give dol = 0.2 and dsr = 1 + 0.2 * 5 =
                    ' 2.
                    dsr = Dis(z - 1, Rno) + dol * (Ht(X) - sl)
                    If dsr < 0.0 Then dsr = 0.0
                    Os(X) = dsr
                    ' Since Ht = 2S/dt + O, subtracting 2O leaves 2S/dt - O, which is carried to
                    ' the next step.
                    xi = Ht(X) - 2 * Os(X)
                    ConvolvedFlow(X) = xi
                    If Os(X) > xL Then xL = Os(X)
                    If Ht(X) > HtPk Then HtPk = Ht(X)
                Next
                If Qpk(0, P) <> -1 Then
                    Qpk(0, P) = xL
                    ' Half of (2S/dt + O - O) times dt, with dt = Dur * 60, gives Dur * 30. For
                    ' example, HtPk = 50, xL = 10 and Dur = 5 give 40 * 150 = 6000. HtPk and xL
                    ' are the separate peaks of each series.
                    Mstor(0, P) = (HtPk - xL) * Dur * 30
                    For X = 1 To PondPts
                        If Acst(X, Rno) >= Mstor(0, P) Then Exit For
                    Next
                    ' Storage above the last row is clamped to the last row, so indexes X and X -
                    ' 1 stay inside the table.
                    If X > PondPts Then X = PondPts
                    fl = Dis(X, Rno) - Dis(X - 1, Rno)
                    ' With no discharge change and no outflow, interpolating on discharge would
                    ' divide by zero, so elevation is interpolated on storage instead.
                    If fl = 0.0 And Qpk(0, P) = 0.0 Then
                        fl = Acst(X, Rno) - Acst(X - 1, Rno)
                        dos = Ele(X, Rno) - Ele(X - 1, Rno)
                        Mel(0, P) = (dos * (Mstor(0, P) - Acst(X - 1, Rno)) / fl) + Ele(X - 1, Rno)
                    Else
                        dos = Ele(X, Rno) - Ele(X - 1, Rno)
                        Mel(0, P) = (dos * (Qpk(0, P) - Dis(X - 1, Rno)) / fl) + Ele(X - 1, Rno)
                    End If
                    MaxRiser(0, P) = RiserHG(X, Rno)
                    ' If the riser value at row X lies above the peak elevation, the row below is
                    ' used instead.
                    If MaxRiser(0, P) > Mel(0, P) And X > 0 Then MaxRiser(0, P) = RiserHG(X - 1, Rno)
                    ' Os(0) is never set by the routing loop, so the routed hydrograph always
                    ' starts at 0.
                    For X = 0 To Pts : Hyd(X, 0, P) = Os(X) : Next
                    Vol(0, P) = 0.0
                    ' Only points 0 to Pts - 1 count toward the volume. Each point is flow times
                    ' the step length Dur * 60.
                    For X = 0 To Pts - 1
                        Vol(0, P) += Hyd(X, 0, P) * Dur * 60
                    Next
                ElseIf Qpk(0, P) = -1 Then
                    For X = 0 To Pts : Hyd(X, 0, P) = Os(X) : Next
                End If
                ' A zero peak also clears the riser value, including in the overflow case.
                If Qpk(0, P) = 0.0 Then MaxRiser(0, P) = 0.0
            End If
            ' HNo and Rn(HNo) are saved, then set to 0 and Rno, so the exfiltration routines work
            ' on slot 0. They are restored at the end.
            If ExfilRate(Rno) > 0.0 And ActiveP(P) = True Then
                Dim HN As Integer = HNo : Dim RNum As Integer = Rn(HNo)
                HNo = 0 : Rn(HNo) = Rno
                Dim Per As Integer = P : HNo = 0
                PondCalcs.RemoveExfil(Per)
                If ExtractExfilOutflow(Rno) Then
                    Qpk(0, P) = 0.0 : Vol(0, P) = 0.0
                    For X = 0 To Pts - 1
                        Vol(0, P) += Hyd(X, 0, P) * Dur * 60
                        ' HNo is 0 here, so this reads the same slot 0 series that Vol sums.
                        If Hyd(X, HNo, Per) > Qpk(0, P) Then Qpk(0, P) = Hyd(X, HNo, Per)
                    Next
                End If
                ' HNo must be restored before Rn(HNo) so RNum goes back to the original index.
                ' Rn(0) keeps Rno unless HN was 0.
                HNo = HN : Rn(HNo) = RNum
            End If
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Lists only hydrographs numbered below the current HNo. Item position equals number - 1.
    ''' </summary>
    Sub LoadTRInflowHydComboBox()
        InflowHydcmb.Items.Clear()
        Dim Typ As String = ""

        '*** Set inflow index ***
        InflHyd = InflowA(HNo)

        '*** Load inflow combobox ***
        For X = 1 To HNo - 1
            ' A blank or placeholder name falls back to the hydrograph type.
            Select Case HydName(X)
                Case "", "<name>" : Typ = HydType(X)
                Case Else
                    Typ = HydName(X)
                    If HydNamePrefix(X) > 0 Then Typ = GetHydNamePrefix(HydNamePrefix(X)) & " " & Typ
            End Select
            InflowHydcmb.Items.Add(Format(X, "##0") & " - " & Typ)
        Next
        ' An unset inflow of 0 becomes 1, so the selected index is never -1.
        If InflHyd = 0 Then InflHyd = 1
        InflowHydcmb.SelectedIndex = InflHyd - 1
    End Sub

    ''' <summary>
    ''' Both lists run up to the highest used slot and show unused slots as "Empty". This keeps each
    ''' item's position tied to its hydrograph number.
    ''' </summary>
    Sub LoadEstStorComboBoxes()
        'est stor
        EstStorInflowcmb.Items.Clear()

        '*** Find last used hydrograph ***
        Y = 1
        ' Y stays 1 when no slot is used, so one "Empty" item is still listed.
        For X = MaxHyd To 1 Step -1
            If HydType(X) <> "" Then
                Y = X : Exit For
            End If
        Next

        '*** Load inflow combobox ***
        Dim Typ As String
        For X = 1 To Y
            If HydType(X) <> "" Then
                Typ = HydName(X)
                If HydNamePrefix(X) > 0 Then Typ = GetHydNamePrefix(HydNamePrefix(X)) & " " & Typ
                EstStorInflowcmb.Items.Add(Format(X, "##0") & " - " & HydType(X) & " - " & Typ)
            Else : EstStorInflowcmb.Items.Add("Empty")
            End If
        Next
        ' The stored inflow is 1-based, and 0 is promoted to 1 and saved back.
        If EstStorInflow(Rno) = 0 Then EstStorInflow(Rno) = 1
        EstStorInflowcmb.SelectedIndex = EstStorInflow(Rno) - 1

        'target combobox
        EstStorTargetcmb.Items.Clear()
        ' This extra first item shifts every hydrograph up by one. Index 0 means a typed target,
        ' and hydrograph N sits at index N.
        EstStorTargetcmb.Items.Add("Enter Target Qs")
        '*** Find last used hydrograph ***
        Y = 1
        For X = MaxHyd To 1 Step -1
            If HydType(X) <> "" Then
                Y = X : Exit For
            End If
        Next

        '*** Load target combobox ***
        For X = 1 To Y
            If HydType(X) <> "" Then
                Dim HName As String = HydName(X)
                If HydNamePrefix(X) > 0 Then HName = GetHydNamePrefix(HydNamePrefix(X)) & " " & HName
                EstStorTargetcmb.Items.Add(Format(X, "##0") & " - " & HydType(X) & " - " & HName)
            Else : EstStorTargetcmb.Items.Add("Empty")
            End If
        Next
        ' EstStorTarget is used without subtracting 1 because of the leading "Enter Target Qs"
        ' item.
        EstStorTargetcmb.SelectedIndex = EstStorTarget(Rno)
    End Sub

    ''' <summary>
    ''' Radio buttons map to frequency index P in order 1, 2, 3, 5, 10, 25, 50, 100. Only the 25 and
    ''' 100 labels are rewritten from IDFIndex6 and IDFIndex8.
    ''' </summary>
    Private Sub SetupYearRadButs()
        Year025.Content = IDFIndex6.ToString & "-Yr"
        Year100.Content = IDFIndex8.ToString & "-Yr"
        Year001.IsEnabled = ActiveP(1)
        ' Inactive frequencies are disabled and dimmed to 0.65 opacity.
        If ActiveP(1) = False Then Year001.Opacity = 0.65 Else Year001.Opacity = 1.0
        Year002.IsEnabled = ActiveP(2)
        If ActiveP(2) = False Then Year002.Opacity = 0.65 Else Year002.Opacity = 1.0
        Year003.IsEnabled = ActiveP(3)
        If ActiveP(3) = False Then Year003.Opacity = 0.65 Else Year003.Opacity = 1.0
        Year005.IsEnabled = ActiveP(4)
        If ActiveP(4) = False Then Year005.Opacity = 0.65 Else Year005.Opacity = 1.0
        Year010.IsEnabled = ActiveP(5)
        If ActiveP(5) = False Then Year010.Opacity = 0.65 Else Year010.Opacity = 1.0
        Year025.IsEnabled = ActiveP(6)
        If ActiveP(6) = False Then Year025.Opacity = 0.65 Else Year025.Opacity = 1.0
        Year050.IsEnabled = ActiveP(7)
        If ActiveP(7) = False Then Year050.Opacity = 0.65 Else Year050.Opacity = 1.0
        Year100.IsEnabled = ActiveP(8)
        If ActiveP(8) = False Then Year100.Opacity = 0.65 Else Year100.Opacity = 1.0
        ' Checks the lowest active frequency only. If none is active, no button changes its
        ' checked state.
        For X = 1 To Idf
            If ActiveP(X) = True Then
                Select Case X
                    Case 1 : Year001.IsChecked = True
                    Case 2 : Year002.IsChecked = True
                    Case 3 : Year003.IsChecked = True
                    Case 4 : Year005.IsChecked = True
                    Case 5 : Year010.IsChecked = True
                    Case 6 : Year025.IsChecked = True
                    Case 7 : Year050.IsChecked = True
                    Case 8 : Year100.IsChecked = True
                End Select
                Exit For
            End If
        Next
    End Sub

    Private Sub FinishBut_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles FinishBut.Click
        Close()
    End Sub

    ''' <summary>
    ''' Centres all storage help images on the canvas and shows the one matching StorageIndex.
    ''' </summary>
    Sub SetPondDiagramImage()

        'get canvas size
        Dim Width As Double = PondDiagram.ActualWidth
        Dim Height As Double = PondDiagram.ActualHeight

        'if canvas is not be rendered (off the screen), get info from an another object
        If Width = 0 Then
            ' An unmeasured canvas reports 0. The chart's size is borrowed, and the images are
            ' resized to fill it. A measured canvas keeps each image's own size.
            Width = EstStorChart.ActualWidth
            ContourImage.Width = Width
            TrapezoidImage.Width = Width
            ManualImage.Width = Width
            ChamberImage.Width = Width
            ManufChamberImage.Width = Width
        End If
        If Height = 0 Then
            Height = EstStorChart.ActualHeight
            ContourImage.Height = Height
            TrapezoidImage.Height = Height
            ManualImage.Height = Height
            ChamberImage.Height = Height
            ManufChamberImage.Height = Height
        End If

        'set image locations
        ContourImage.SetValue(Canvas.LeftProperty, 0.0 + (Width * 0.5) - (ContourImage.Width * 0.5))
        ContourImage.SetValue(Canvas.TopProperty, 0.0 + (Height * 0.5) - (ContourImage.Height * 0.5))
        TrapezoidImage.SetValue(Canvas.LeftProperty, 0.0 + (Width * 0.5) - (TrapezoidImage.Width * 0.5))
        TrapezoidImage.SetValue(Canvas.TopProperty, 0.0 + (Height * 0.5) - (TrapezoidImage.Height * 0.5))
        ManualImage.SetValue(Canvas.LeftProperty, 0.0 + (Width * 0.5) - (ManualImage.Width * 0.5))
        ManualImage.SetValue(Canvas.TopProperty, 0.0 + (Height * 0.5) - (ManualImage.Height * 0.5))
        ChamberImage.SetValue(Canvas.LeftProperty, 0.0 + (Width * 0.5) - (ChamberImage.Width * 0.5))
        ChamberImage.SetValue(Canvas.TopProperty, 0.0 + (Height * 0.5) - (ChamberImage.Height * 0.5))
        ManufChamberImage.SetValue(Canvas.LeftProperty, 0.0 + (Width * 0.5) - (ManufChamberImage.Width * 0.5))
        ManufChamberImage.SetValue(Canvas.TopProperty, 0.0 + (Height * 0.5) - (ManufChamberImage.Height * 0.5))

        'set visibility
        Select Case StorageIndex
            Case 0 'contour
                ContourImage.Visibility = Visibility.Visible
                TrapezoidImage.Visibility = Visibility.Hidden
                ManualImage.Visibility = Visibility.Hidden
                ChamberImage.Visibility = Visibility.Hidden
                ManufChamberImage.Visibility = Visibility.Hidden
            Case 1 'trapezoid
                ContourImage.Visibility = Visibility.Hidden
                TrapezoidImage.Visibility = Visibility.Visible
                ManualImage.Visibility = Visibility.Hidden
                ChamberImage.Visibility = Visibility.Hidden
                ManufChamberImage.Visibility = Visibility.Hidden
            Case 2 'uniform
                ContourImage.Visibility = Visibility.Hidden
                TrapezoidImage.Visibility = Visibility.Hidden
                ManualImage.Visibility = Visibility.Hidden

                ' Uniform storage has two images, chosen by UGByManuf for the current pond.
                If UGByManuf(Rno) = True Then 'manuf storage
                    ChamberImage.Visibility = Visibility.Hidden
                    ManufChamberImage.Visibility = Visibility.Visible
                Else 'chamber storage
                    ChamberImage.Visibility = Visibility.Visible
                    ManufChamberImage.Visibility = Visibility.Hidden
                End If
            Case 3 'manual entry
                ContourImage.Visibility = Visibility.Hidden
                TrapezoidImage.Visibility = Visibility.Hidden
                ManualImage.Visibility = Visibility.Visible
                ChamberImage.Visibility = Visibility.Hidden
                ManufChamberImage.Visibility = Visibility.Hidden
            ' Any other index hides every image.
            Case Else 'something messed up
                ContourImage.Visibility = Visibility.Hidden
                TrapezoidImage.Visibility = Visibility.Hidden
                ManualImage.Visibility = Visibility.Hidden
                ChamberImage.Visibility = Visibility.Hidden
                ManufChamberImage.Visibility = Visibility.Hidden
        End Select
    End Sub

    ''' <summary>
    ''' Uses the same centring and size fallback as the storage images, keyed on OutletType.
    ''' </summary>
    Sub SetOutletsHelpImage()
        'get canvas size
        Dim Width As Double = OutletDiagram.ActualWidth
        Dim Height As Double = OutletDiagram.ActualHeight

        'if canvas is not be rendered (off the screen), get info from an another object
        If Width = 0 Then
            Width = EstStorChart.ActualWidth
            CulvertImage.Width = Width
            RiserImage.Width = Width
            SlopedRiser.Width = Width
            RectRiser.Width = Width
            WeirImage.Width = Width
            PerfImage.Width = Width
            ExfilImage.Width = Width
        End If
        If Height = 0 Then
            Height = EstStorChart.ActualHeight
            CulvertImage.Height = Height
            RiserImage.Height = Height
            SlopedRiser.Height = Height
            RectRiser.Height = Height
            WeirImage.Height = Height
            PerfImage.Height = Height
            ExfilImage.Height = Height
        End If

        'set image locations  
        CulvertImage.SetValue(Canvas.LeftProperty, 0.0 + (Width * 0.5) - (CulvertImage.Width * 0.5))
        CulvertImage.SetValue(Canvas.TopProperty, 0.0 + (Height * 0.5) - (CulvertImage.Height * 0.5))
        RiserImage.SetValue(Canvas.LeftProperty, 0.0 + (Width * 0.5) - (RiserImage.Width * 0.5))
        RiserImage.SetValue(Canvas.TopProperty, 0.0 + (Height * 0.5) - (RiserImage.Height * 0.5))
        SlopedRiser.SetValue(Canvas.LeftProperty, 0.0 + (Width * 0.5) - (SlopedRiser.Width * 0.5))
        SlopedRiser.SetValue(Canvas.TopProperty, 0.0 + (Height * 0.5) - (SlopedRiser.Height * 0.5))
        RectRiser.SetValue(Canvas.LeftProperty, 0.0 + (Width * 0.5) - (RectRiser.Width * 0.5))
        RectRiser.SetValue(Canvas.TopProperty, 0.0 + (Height * 0.5) - (RectRiser.Height * 0.5))
        WeirImage.SetValue(Canvas.LeftProperty, 0.0 + (Width * 0.5) - (WeirImage.Width * 0.5))
        WeirImage.SetValue(Canvas.TopProperty, 0.0 + (Height * 0.5) - (WeirImage.Height * 0.5))
        PerfImage.SetValue(Canvas.LeftProperty, 0.0 + (Width * 0.5) - (PerfImage.Width * 0.5))
        PerfImage.SetValue(Canvas.TopProperty, 0.0 + (Height * 0.5) - (PerfImage.Height * 0.5))
        ExfilImage.SetValue(Canvas.LeftProperty, 0.0 + (Width * 0.5) - (ExfilImage.Width * 0.5))
        ExfilImage.SetValue(Canvas.TopProperty, 0.0 + (Height * 0.5) - (ExfilImage.Height * 0.5))

        'set visibility
        Select Case OutletType
            ' Culvert and Tailwater share one image.
            Case "Culvert", "Tailwater"
                CulvertImage.Visibility = Visibility.Visible
                RiserImage.Visibility = Visibility.Hidden
                SlopedRiser.Visibility = Visibility.Hidden
                RectRiser.Visibility = Visibility.Hidden
                WeirImage.Visibility = Visibility.Hidden
                PerfImage.Visibility = Visibility.Hidden
                ExfilImage.Visibility = Visibility.Hidden
            Case "Riser"
                ' A riser shape other than Circular, Box or Sloped changes no visibility, so the
                ' previous images stay as they were.
                Select Case RiserShape(Rno)
                    Case "Circular"
                        CulvertImage.Visibility = Visibility.Hidden
                        RiserImage.Visibility = Visibility.Visible
                        SlopedRiser.Visibility = Visibility.Hidden
                        RectRiser.Visibility = Visibility.Hidden
                        WeirImage.Visibility = Visibility.Hidden
                        PerfImage.Visibility = Visibility.Hidden
                        ExfilImage.Visibility = Visibility.Hidden
                    Case "Box"
                        CulvertImage.Visibility = Visibility.Hidden
                        RiserImage.Visibility = Visibility.Hidden
                        RectRiser.Visibility = Visibility.Visible
                        SlopedRiser.Visibility = Visibility.Hidden
                        WeirImage.Visibility = Visibility.Hidden
                        PerfImage.Visibility = Visibility.Hidden
                        ExfilImage.Visibility = Visibility.Hidden
                    Case "Sloped"
                        CulvertImage.Visibility = Visibility.Hidden
                        RiserImage.Visibility = Visibility.Hidden
                        SlopedRiser.Visibility = Visibility.Visible
                        RectRiser.Visibility = Visibility.Hidden
                        WeirImage.Visibility = Visibility.Hidden
                        PerfImage.Visibility = Visibility.Hidden
                        ExfilImage.Visibility = Visibility.Hidden
                End Select
            ' Orifice reuses the circular riser image.
            Case "Orifice"
                CulvertImage.Visibility = Visibility.Hidden
                RiserImage.Visibility = Visibility.Visible
                SlopedRiser.Visibility = Visibility.Hidden
                RectRiser.Visibility = Visibility.Hidden
                WeirImage.Visibility = Visibility.Hidden
                PerfImage.Visibility = Visibility.Hidden
                ExfilImage.Visibility = Visibility.Hidden
            Case "Weir"
                CulvertImage.Visibility = Visibility.Hidden
                RiserImage.Visibility = Visibility.Hidden
                SlopedRiser.Visibility = Visibility.Hidden
                RectRiser.Visibility = Visibility.Hidden
                WeirImage.Visibility = Visibility.Visible
                PerfImage.Visibility = Visibility.Hidden
                ExfilImage.Visibility = Visibility.Hidden
            Case "Perf"
                CulvertImage.Visibility = Visibility.Hidden
                RiserImage.Visibility = Visibility.Hidden
                SlopedRiser.Visibility = Visibility.Hidden
                RectRiser.Visibility = Visibility.Hidden
                WeirImage.Visibility = Visibility.Hidden
                PerfImage.Visibility = Visibility.Visible
                ExfilImage.Visibility = Visibility.Hidden
            Case "Exfil"
                CulvertImage.Visibility = Visibility.Hidden
                RiserImage.Visibility = Visibility.Hidden
                SlopedRiser.Visibility = Visibility.Hidden
                RectRiser.Visibility = Visibility.Hidden
                WeirImage.Visibility = Visibility.Hidden
                PerfImage.Visibility = Visibility.Hidden
                ExfilImage.Visibility = Visibility.Visible
            Case Else
                CulvertImage.Visibility = Visibility.Hidden
                RiserImage.Visibility = Visibility.Hidden
                SlopedRiser.Visibility = Visibility.Hidden
                RectRiser.Visibility = Visibility.Hidden
                WeirImage.Visibility = Visibility.Hidden
                PerfImage.Visibility = Visibility.Hidden
                ExfilImage.Visibility = Visibility.Hidden
        End Select

    End Sub

    Private Sub MenuSaveEstStor_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSaveEstStor.Click
        SaveChart("EstStorChart")
    End Sub

    Private Sub MenuSavePondChart_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSavePondChart.Click
        SaveChart("Pond2DChart")
    End Sub

    Private Sub MenuSaveStgVDTChart_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSaveStgVDTChart.Click
        SaveChart("StageVDTChart")
    End Sub

    Private Sub MenuSaveStgVQChart_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSaveStgVQChart.Click
        SaveChart("StageVQChart")
    End Sub

    Private Sub MenuSaveSchematic_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSaveSchematic.Click
        SaveChart("Schematic")
    End Sub

    Private Sub MenuSaveDTChart_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSaveDTChart.Click
        SaveChart("DTChart")
    End Sub

    Private Sub MenuSaveUGLayout_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSaveUGLayout.Click
        SaveChart("ChambersChart")
    End Sub

    Private Sub MenuSavePondPlan_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSavePondPlan.Click
        SaveChart("PondPlanChart")
    End Sub

    Private Sub MenuSavePondPlPr_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSavePondPlPr.Click
        SaveChart("PondPlPrChart")
    End Sub


End Class
