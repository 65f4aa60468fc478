Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports C1.WPF
Imports System.Windows.Media.Animation
Imports System.Windows.Controls.Primitives

Partial Public Class PondDesignWindow
    Inherits Window

    Dim InflHyd As Integer
    Dim StorageIndex As Integer
    Dim OutletType As String

    Friend WithEvents EstStorInflowcmb As Global.System.Windows.Controls.ComboBox

    Friend WithEvents EstStorTargetcmb As Global.System.Windows.Controls.ComboBox

    Friend WithEvents EstStorChart As Global.C1.WPF.C1Chart.C1Chart

    Friend WithEvents Year001 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents Year002 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents Year003 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents Year005 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents Year010 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents Year025 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents Year050 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents Year100 As Global.System.Windows.Controls.RadioButton

    Friend WithEvents Pond2DChart As Global.C1.WPF.C1Chart.C1Chart

    Friend WithEvents PondDiagram As Global.System.Windows.Controls.Canvas

    Friend WithEvents ContourImage As Global.System.Windows.Controls.Image

    Friend WithEvents TrapezoidImage As Global.System.Windows.Controls.Image

    Friend WithEvents ManualImage As Global.System.Windows.Controls.Image

    Friend WithEvents ChamberImage As Global.System.Windows.Controls.Image

    Friend WithEvents ManufChamberImage As Global.System.Windows.Controls.Image

    Friend WithEvents InflowHydcmb As Global.System.Windows.Controls.ComboBox

    Friend WithEvents StageVDTChart As Global.C1.WPF.C1Chart.C1Chart

    Friend WithEvents StageVQChart As Global.C1.WPF.C1Chart.C1Chart

    Friend WithEvents OutletDiagram As Global.System.Windows.Controls.Canvas

    Friend WithEvents CulvertImage As Global.System.Windows.Controls.Image

    Friend WithEvents RiserImage As Global.System.Windows.Controls.Image

    Friend WithEvents WeirImage As Global.System.Windows.Controls.Image

    Friend WithEvents ExfilImage As Global.System.Windows.Controls.Image

    Friend WithEvents PerfImage As Global.System.Windows.Controls.Image

    Friend WithEvents SlopedRiser As Global.System.Windows.Controls.Image

    Friend WithEvents RectRiser As Global.System.Windows.Controls.Image

    Friend WithEvents DTChart As Global.C1.WPF.C1Chart.C1Chart

    ''' <summary>
    ''' Routes the selected inflow hydrograph through the pond for each active storm. Results for
    ''' each storm go to slot 0 of Qpk, Mstor, Mel, MaxRiser and Vol, and the outflow goes to Hyd(·,
    ''' 0, PNo).
    ''' </summary>
    Private Sub TrialRoute(ByVal Inflow As Integer)
        For PNo As Integer = 1 To Idf
            If ActiveP(PNo) = True Then
                ' Each ScaledInflow(X) is I(X-1) + I(X) plus the carried term from the step
                ' before. It is compared against the Eb column built from Acst and Dis.
                Dim ScaledInflow(Pts) As Single
                ' The i array is resized for every storm and receives the carried term for each
                ' step.
                ReDim i(Pts)
                Dim OutflowEnd(Pts) As Single
                Dim Inflbeg, Qmax, Omax, Eb, Eb1, Smax, InflRise, OutRise, hScaled, ElevRise As Single
                Dim i1 As Integer
                Inflbeg = 0
                Qmax = 0
                Omax = 0
                Eb = 0
                Eb1 = 0
                Smax = 0
                InflRise = 0
                OutRise = 0
                hScaled = 0
                ElevRise = 0
                ' Slot 0 is cleared before routing, so an early exit on overflow leaves known
                ' values.
                Qpk(0, PNo) = 0
                Mstor(0, PNo) = 0
                Mel(0, PNo) = 0
                MaxRiser(0, PNo) = 0
                For X = 1 To Pts
                    ScaledInflow(X) = Hyd(X - 1, Inflow, PNo) + Hyd(X, Inflow, PNo) + Inflbeg
                    ' Negative sums are clipped to zero before the table lookup.
                    If ScaledInflow(X) < 0 Then ScaledInflow(X) = 0
                    For i1 = 1 To PondPts
                        ' Dur is in minutes, so Dur * 60 gives seconds. Example: Acst 3000, Dur 5,
                        ' Dis 2 gives 2*3000/300 + 2 = 22.
                        Eb = 2 * Acst(i1, Rno) / (Dur * 60) + Dis(i1, Rno)
                        Eb1 = 2 * Acst(i1 - 1, Rno) / (Dur * 60) + Dis(i1 - 1, Rno)
                        ' The first row at or above the target brackets it with row i1 - 1, so the
                        ' table must have a row 0.
                        If Eb >= ScaledInflow(X) Then Exit For
                    Next
                    ' No row reaches the target, so the pond is overtopped. Qpk = -1 flags this
                    ' and routing stops for this storm. Hyd slot 0 is not written in that case.
                    If i1 > PondPts Then
                        Mel(0, PNo) = 0
                        Qpk(0, PNo) = -1
                        Vol(0, PNo) = 0
                        Mstor(0, PNo) = 0
                        MaxRiser(0, PNo) = 0
                        Exit For
                    End If
                    ' InflRise holds the discharge step and OutRise the Eb step. Their ratio gives
                    ' outflow by linear interpolation between the two bracketing rows.
                    InflRise = Dis(i1, Rno) - Dis(i1 - 1, Rno)
                    OutRise = Eb - Eb1
                    ' A flat Eb step would divide by zero. Outflow then falls back to Dis(i1 - 1).
                    If OutRise <= 0 Then
                        Smax = 0
                    Else
                        Smax = InflRise / OutRise
                    End If
                    hScaled = Dis(i1 - 1, Rno) + Smax * (ScaledInflow(X) - Eb1)
                    If hScaled < 0 Then hScaled = 0
                    OutflowEnd(X) = hScaled
                    ' This carried term is the step's sum minus twice its outflow. It is added
                    ' into the next step's sum.
                    Inflbeg = ScaledInflow(X) - 2 * OutflowEnd(X)
                    i(X) = Inflbeg
                    If OutflowEnd(X) > Qmax Then Qmax = OutflowEnd(X)
                    If ScaledInflow(X) > Omax Then Omax = ScaledInflow(X)
                Next
                ' Peak, storage and elevation are derived only when the pond did not overflow.
                If Qpk(0, PNo) <> -1 Then
                    Qpk(0, PNo) = Qmax
                    ' Half a step in seconds is Dur * 30. Example: Omax 50, Qmax 10, Dur 5 gives
                    ' 40 * 150 = 6000.
                    Mstor(0, PNo) = (Omax - Qmax) * Dur * 30
                    ' This finds the first storage row at or above the peak storage.
                    For X = 1 To PondPts
                        If Acst(X, Rno) >= Mstor(0, PNo) Then Exit For
                    Next
                    ' Storage beyond the table is clamped to the last row, so X - 1 stays a valid
                    ' row.
                    If X > PondPts Then X = PondPts
                    OutRise = Dis(X, Rno) - Dis(X - 1, Rno)
                    ' With no discharge at all, elevation is interpolated from storage instead of
                    ' from discharge.
                    If OutRise = 0 And Qpk(0, PNo) = 0 Then
                        OutRise = Acst(X, Rno) - Acst(X - 1, Rno)
                        ElevRise = Ele(X, Rno) - Ele(X - 1, Rno)
                        Mel(0, PNo) = (ElevRise * (Mstor(0, PNo) - Acst(X - 1, Rno)) / OutRise) + Ele(X - 1, Rno)
                    Else
                        ElevRise = Ele(X, Rno) - Ele(X - 1, Rno)
                        Mel(0, PNo) = (ElevRise * (Qpk(0, PNo) - Dis(X - 1, Rno)) / OutRise) + Ele(X - 1, Rno)
                    End If
                    ' Riser stage comes from the row found, stepped back one row when that stage
                    ' is above the maximum elevation.
                    MaxRiser(0, PNo) = RiserHG(X, Rno)
                    If MaxRiser(0, PNo) > Mel(0, PNo) And X > 0 Then MaxRiser(0, PNo) = RiserHG(X - 1, Rno)
                    ' OutflowEnd(0) is never assigned, so Hyd(0, 0, PNo) is always 0.
                    For X = 0 To Pts
                        Hyd(X, 0, PNo) = OutflowEnd(X)
                    Next
                    Vol(0, PNo) = 0
                    ' Volume sums ordinates 0 to Pts - 1 times the step in seconds. Example:
                    ' outflows 0, 2 and 4 at Dur 5 give 6 * 300 = 1800.
                    For X = 0 To Pts - 1
                        Vol(0, PNo) = Vol(0, PNo) + Hyd(X, 0, PNo) * Dur * 60
                    Next
                End If
                ' A zero peak forces elevation and riser stage to zero, overriding the
                ' interpolation. The -1 overflow flag is unaffected.
                If Qpk(0, PNo) = 0 Then
                    Mel(0, PNo) = 0
                    MaxRiser(0, PNo) = 0
                End If
            End If

            ' This block checks only ExfilRate and ActiveP. A True result from ExtractExfilOutflow
            ' therefore replaces a -1 overflow flag with the recomputed peak.
            If ExfilRate(Rno) > 0 And ActiveP(PNo) = True Then
                Dim SavHNo, SavRno, Con As Integer
                ' RemoveExfil works with HNo set to 0 and Rn(0) set to this pond. Both are saved
                ' first so the caller's state can be put back.
                SavHNo = HNo
                SavRno = Rn(HNo)
                HNo = 0
                Rn(HNo) = Rno
                Con = PNo
                HNo = 0
                PondCalcs.RemoveExfil(Con)
                ' Volume and peak are rebuilt from Hyd slot 0 after exfiltration has been applied.
                If ExtractExfilOutflow(Rno) = True Then  'add exfiltration outflow to main outflow
                    Qpk(0, PNo) = 0
                    Vol(0, PNo) = 0
                    For X = 0 To Pts - 1
                        Vol(0, PNo) = Vol(0, PNo) + Hyd(X, 0, PNo) * Dur * 60
                        If Hyd(X, HNo, Con) > Qpk(0, PNo) Then Qpk(0, PNo) = Hyd(X, HNo, Con)
                    Next
                End If
                ' HNo must be restored before Rn(HNo), so the saved value returns to the original
                ' slot rather than to Rn(0).
                HNo = SavHNo
                Rn(HNo) = SavRno
            End If
        Next

    End Sub
    ''' <summary>
    ''' Lists only hydrographs numbered below HNo as possible inflows. Item X - 1 is hydrograph X.
    ''' </summary>
    Public Sub LoadTRInflowHydComboBox()
        Dim TR As String
        InflowHydcmb.Items.Clear()
        TR = ""
        InflHyd = InflowA(HNo)
        For X = 1 To HNo - 1
            Select Case HydName(X)
                ' An unnamed or placeholder name shows the hydrograph type instead.
                Case "", "<name>"
                    TR = HydType(X)
                Case Else
                    TR = HydName(X)
            End Select
            InflowHydcmb.Items.Add(Format(X, "##0") & " - " & TR)
        Next
        ' Zero means no inflow chosen yet and defaults to the first entry.
        If InflHyd = 0 Then InflHyd = 1
        InflowHydcmb.SelectedIndex = InflHyd - 1
    End Sub
    Public Sub LoadEstStorComboBoxes()
        EstStorInflowcmb.Items.Clear()
        'first run through list to find last hydrograph
        Y = 1
        ' This finds the highest hydrograph number in use. If none is in use, Y stays 1.
        For X = MaxHyd To 1 Step -1
            If HydType(X) <> "" Then
                Y = X
                Exit For
            End If
        Next
        ' Unused numbers are listed as "Empty" so that item X - 1 is always hydrograph X.
        For X = 1 To Y
            If HydType(X) <> "" Then
                EstStorInflowcmb.Items.Add(Format(X, "##0") & " - " & HydType(X) & " " & HydName(X))
            Else
                EstStorInflowcmb.Items.Add("Empty")
            End If
        Next
        ' Zero defaults to hydrograph 1.
        If EstStorInflow(Rno) = 0 Then EstStorInflow(Rno) = 1
        EstStorInflowcmb.SelectedIndex = EstStorInflow(Rno) - 1

        'first run through list to find last hydrograph
        EstStorTargetcmb.Items.Clear()
        ' The leading entry shifts the list by one, so the selected index equals the hydrograph
        ' number. Index 0 means targets are entered by hand.
        EstStorTargetcmb.Items.Add("Enter Target Qs")
        Y = 1
        For X = MaxHyd To 1 Step -1
            If HydType(X) <> "" Then
                Y = X
                Exit For
            End If
        Next
        For X = 1 To Y
            If HydType(X) <> "" Then
                EstStorTargetcmb.Items.Add(Format(X, "##0") & " - " & HydType(X) & " " & HydName(X))
            Else
                EstStorTargetcmb.Items.Add("Empty")
            End If
        Next
        EstStorTargetcmb.SelectedIndex = (EstStorTarget(Rno))
    End Sub
    ''' <summary>
    ''' Storm slots 1 to 8 map to the buttons in order, so Year005 is ActiveP(4). Inactive storms
    ''' are disabled and dimmed to 0.65.
    ''' </summary>
    Private Sub SetupYearRadButs()
        Year001.IsEnabled = ActiveP(1)
        If ActiveP(1) = False Then
            Year001.Opacity = 0.65
        Else
            Year001.Opacity = 1
        End If
        Year002.IsEnabled = ActiveP(2)
        If ActiveP(2) = False Then
            Year002.Opacity = 0.65
        Else
            Year002.Opacity = 1
        End If
        Year003.IsEnabled = ActiveP(3)
        If ActiveP(3) = False Then
            Year003.Opacity = 0.65
        Else
            Year003.Opacity = 1
        End If
        Year005.IsEnabled = ActiveP(4)
        If ActiveP(4) = False Then
            Year005.Opacity = 0.65
        Else
            Year005.Opacity = 1
        End If
        Year010.IsEnabled = ActiveP(5)
        If ActiveP(5) = False Then
            Year010.Opacity = 0.65
        Else
            Year010.Opacity = 1
        End If
        Year025.IsEnabled = ActiveP(6)
        If ActiveP(6) = False Then
            Year025.Opacity = 0.65
        Else
            Year025.Opacity = 1
        End If
        Year050.IsEnabled = ActiveP(7)
        If ActiveP(7) = False Then
            Year050.Opacity = 0.65
        Else
            Year050.Opacity = 1
        End If
        Year100.IsEnabled = ActiveP(8)
        If ActiveP(8) = False Then
            Year100.Opacity = 0.65
        Else
            Year100.Opacity = 1
        End If
        ' Checks the first active storm only. If no storm is active, no button is checked, and
        ' slots above 8 are ignored.
        For X = 1 To Idf
            If ActiveP(X) = True Then
                Select Case X
                    Case 1
                        Year001.IsChecked = True
                    Case 2
                        Year002.IsChecked = True
                    Case 3
                        Year003.IsChecked = True
                    Case 4
                        Year005.IsChecked = True
                    Case 5
                        Year010.IsChecked = True
                    Case 6
                        Year025.IsChecked = True
                    Case 7
                        Year050.IsChecked = True
                    Case 8
                        Year100.IsChecked = True
                End Select
                Exit For
            End If
        Next
    End Sub

    Private Sub FinishBut_Click(sender As Object, e As Windows.RoutedEventArgs) Handles FinishBut.Click
        Close()
    End Sub
    ''' <summary>
    ''' Centres the storage-type help images on the canvas and shows only the one for StorageIndex.
    ''' </summary>
    Public Sub SetPondDiagramImage()
        Dim OldW, OldH As Double
        OldW = PondDiagram.ActualWidth
        OldH = PondDiagram.ActualHeight
        ' A canvas not yet laid out reports 0. The images are then sized to EstStorChart instead.
        If OldW = 0 Then
            OldW = EstStorChart.ActualWidth
            ContourImage.Width = OldW
            TrapezoidImage.Width = OldW
            ManualImage.Width = OldW
            ChamberImage.Width = OldW
            ManufChamberImage.Width = OldW
        End If
        If OldH = 0 Then
            OldH = EstStorChart.ActualHeight
            ContourImage.Height = OldH
            TrapezoidImage.Height = OldH
            ManualImage.Height = OldH
            ChamberImage.Height = OldH
            ManufChamberImage.Height = OldH
        End If
        ' Left = half the canvas minus half the image. Example: canvas 600 and image 400 give Left
        ' 100.
        ContourImage.SetValue(Canvas.LeftProperty, 0.0 + (OldW * 0.5) - (Me.ContourImage.Width * 0.5))
        ContourImage.SetValue(Canvas.TopProperty, 0.0 + (OldH * 0.5) - (Me.ContourImage.Height * 0.5))

        TrapezoidImage.SetValue(Canvas.LeftProperty, 0.0 + (OldW * 0.5) - (Me.TrapezoidImage.Width * 0.5))
        TrapezoidImage.SetValue(Canvas.TopProperty, 0.0 + (OldH * 0.5) - (Me.TrapezoidImage.Height * 0.5))

        ManualImage.SetValue(Canvas.LeftProperty, 0.0 + (OldW * 0.5) - (Me.ManualImage.Width * 0.5))
        ManualImage.SetValue(Canvas.TopProperty, 0.0 + (OldH * 0.5) - (Me.ManualImage.Height * 0.5))
        ChamberImage.SetValue(Canvas.LeftProperty, 0.0 + (OldW * 0.5) - (Me.ChamberImage.Width * 0.5))
        ChamberImage.SetValue(Canvas.TopProperty, 0.0 + (OldH * 0.5) - (Me.ChamberImage.Height * 0.5))
        ManufChamberImage.SetValue(Canvas.LeftProperty, 0.0 + (OldW * 0.5) - (Me.ManufChamberImage.Width * 0.5))
        ManufChamberImage.SetValue(Canvas.TopProperty, 0.0 + (OldH * 0.5) - (Me.ManufChamberImage.Height * 0.5))
        ' Values 0 to 3 each select one image. Any other value hides them all.
        Select Case StorageIndex
            Case 0
                ContourImage.Visibility = Windows.Visibility.Visible
                TrapezoidImage.Visibility = Windows.Visibility.Hidden
                ManualImage.Visibility = Windows.Visibility.Hidden
                ChamberImage.Visibility = Windows.Visibility.Hidden
                ManufChamberImage.Visibility = Windows.Visibility.Hidden
            Case 1
                ContourImage.Visibility = Windows.Visibility.Hidden
                TrapezoidImage.Visibility = Windows.Visibility.Visible
                ManualImage.Visibility = Windows.Visibility.Hidden
                ChamberImage.Visibility = Windows.Visibility.Hidden
                ManufChamberImage.Visibility = Windows.Visibility.Hidden
            Case 2
                ContourImage.Visibility = Windows.Visibility.Hidden
                TrapezoidImage.Visibility = Windows.Visibility.Hidden
                ManualImage.Visibility = Windows.Visibility.Hidden
                ' Storage type 2 shows either the manufacturer chamber image or the plain chamber
                ' image.
                If UGByManuf(Rno) = True Then
                    ChamberImage.Visibility = Windows.Visibility.Hidden
                    ManufChamberImage.Visibility = Windows.Visibility.Visible
                Else
                    ChamberImage.Visibility = Windows.Visibility.Visible
                    ManufChamberImage.Visibility = Windows.Visibility.Hidden
                End If
            Case 3
                ContourImage.Visibility = Windows.Visibility.Hidden
                TrapezoidImage.Visibility = Windows.Visibility.Hidden
                ManualImage.Visibility = Windows.Visibility.Visible
                ChamberImage.Visibility = Windows.Visibility.Hidden
                ManufChamberImage.Visibility = Windows.Visibility.Hidden
            Case Else
                ContourImage.Visibility = Windows.Visibility.Hidden
                TrapezoidImage.Visibility = Windows.Visibility.Hidden
                ManualImage.Visibility = Windows.Visibility.Hidden
                ChamberImage.Visibility = Windows.Visibility.Hidden
                ManufChamberImage.Visibility = Windows.Visibility.Hidden
        End Select
    End Sub
    ''' <summary>
    ''' Centres the outlet help images and shows the one matching OutletType.
    ''' </summary>
    Public Sub SetOutletsHelpImage()
        Dim OldW, OldH As Double
        OldW = OutletDiagram.ActualWidth
        OldH = OutletDiagram.ActualHeight
        If OldW = 0 Then
            OldW = EstStorChart.ActualWidth
            CulvertImage.Width = OldW
            RiserImage.Width = OldW
            SlopedRiser.Width = OldW
            RectRiser.Width = OldW
            WeirImage.Width = OldW
            PerfImage.Width = OldW
            ExfilImage.Width = OldW
        End If
        If OldH = 0 Then
            OldH = EstStorChart.ActualHeight
            CulvertImage.Height = OldH
            RiserImage.Height = OldH
            SlopedRiser.Height = OldH
            RectRiser.Height = OldH
            WeirImage.Height = OldH
            PerfImage.Height = OldH
            ExfilImage.Height = OldH
        End If

        CulvertImage.SetValue(Canvas.LeftProperty, 0.0 + (OldW * 0.5) - (Me.CulvertImage.Width * 0.5))
        CulvertImage.SetValue(Canvas.TopProperty, 0.0 + (OldH * 0.5) - (Me.CulvertImage.Height * 0.5))

        RiserImage.SetValue(Canvas.LeftProperty, 0.0 + (OldW * 0.5) - (Me.RiserImage.Width * 0.5))
        RiserImage.SetValue(Canvas.TopProperty, 0.0 + (OldH * 0.5) - (Me.RiserImage.Height * 0.5))

        SlopedRiser.SetValue(Canvas.LeftProperty, 0.0 + (OldW * 0.5) - (Me.SlopedRiser.Width * 0.5))
        SlopedRiser.SetValue(Canvas.TopProperty, 0.0 + (OldH * 0.5) - (Me.SlopedRiser.Height * 0.5))

        RectRiser.SetValue(Canvas.LeftProperty, 0.0 + (OldW * 0.5) - (Me.RectRiser.Width * 0.5))
        RectRiser.SetValue(Canvas.TopProperty, 0.0 + (OldH * 0.5) - (Me.RectRiser.Height * 0.5))

        WeirImage.SetValue(Canvas.LeftProperty, 0.0 + (OldW * 0.5) - (Me.WeirImage.Width * 0.5))
        WeirImage.SetValue(Canvas.TopProperty, 0.0 + (OldH * 0.5) - (Me.WeirImage.Height * 0.5))

        PerfImage.SetValue(Canvas.LeftProperty, 0.0 + (OldW * 0.5) - (Me.PerfImage.Width * 0.5))
        PerfImage.SetValue(Canvas.TopProperty, 0.0 + (OldH * 0.5) - (Me.PerfImage.Height * 0.5))

        ExfilImage.SetValue(Canvas.LeftProperty, 0.0 + (OldW * 0.5) - (Me.ExfilImage.Width * 0.5))
        ExfilImage.SetValue(Canvas.TopProperty, 0.0 + (OldH * 0.5) - (Me.ExfilImage.Height * 0.5))

        ' Culvert and Tailwater share one image, and Orifice reuses RiserImage.
        Select Case OutletType
            Case "Culvert", "Tailwater"
                CulvertImage.Visibility = Windows.Visibility.Visible
                RiserImage.Visibility = Windows.Visibility.Hidden
                SlopedRiser.Visibility = Windows.Visibility.Hidden
                RectRiser.Visibility = Windows.Visibility.Hidden
                WeirImage.Visibility = Windows.Visibility.Hidden
                PerfImage.Visibility = Windows.Visibility.Hidden
                ExfilImage.Visibility = Windows.Visibility.Hidden
            Case "Riser"
                ' A riser shape other than these three leaves every image's visibility as it was.
                Select Case RiserShape(Rno)

                    Case "Circular"
                        CulvertImage.Visibility = Windows.Visibility.Hidden
                        RiserImage.Visibility = Windows.Visibility.Visible
                        SlopedRiser.Visibility = Windows.Visibility.Hidden
                        RectRiser.Visibility = Windows.Visibility.Hidden
                        WeirImage.Visibility = Windows.Visibility.Hidden
                        PerfImage.Visibility = Windows.Visibility.Hidden
                        ExfilImage.Visibility = Windows.Visibility.Hidden
                    Case "Box"
                        CulvertImage.Visibility = Windows.Visibility.Hidden
                        RiserImage.Visibility = Windows.Visibility.Hidden
                        RectRiser.Visibility = Windows.Visibility.Visible
                        SlopedRiser.Visibility = Windows.Visibility.Hidden
                        WeirImage.Visibility = Windows.Visibility.Hidden
                        PerfImage.Visibility = Windows.Visibility.Hidden
                        ExfilImage.Visibility = Windows.Visibility.Hidden
                    Case "Sloped"
                        CulvertImage.Visibility = Windows.Visibility.Hidden
                        RiserImage.Visibility = Windows.Visibility.Hidden
                        SlopedRiser.Visibility = Windows.Visibility.Visible
                        RectRiser.Visibility = Windows.Visibility.Hidden
                        WeirImage.Visibility = Windows.Visibility.Hidden
                        PerfImage.Visibility = Windows.Visibility.Hidden
                        ExfilImage.Visibility = Windows.Visibility.Hidden

                End Select
            Case "Orifice"
                CulvertImage.Visibility = Windows.Visibility.Hidden
                RiserImage.Visibility = Windows.Visibility.Visible
                SlopedRiser.Visibility = Windows.Visibility.Hidden
                RectRiser.Visibility = Windows.Visibility.Hidden
                WeirImage.Visibility = Windows.Visibility.Hidden
                PerfImage.Visibility = Windows.Visibility.Hidden
                ExfilImage.Visibility = Windows.Visibility.Hidden
            Case "Weir"
                CulvertImage.Visibility = Windows.Visibility.Hidden
                RiserImage.Visibility = Windows.Visibility.Hidden
                SlopedRiser.Visibility = Windows.Visibility.Hidden
                RectRiser.Visibility = Windows.Visibility.Hidden
                WeirImage.Visibility = Windows.Visibility.Visible
                PerfImage.Visibility = Windows.Visibility.Hidden
                ExfilImage.Visibility = Windows.Visibility.Hidden
            Case "Perf"
                CulvertImage.Visibility = Windows.Visibility.Hidden
                RiserImage.Visibility = Windows.Visibility.Hidden
                SlopedRiser.Visibility = Windows.Visibility.Hidden
                RectRiser.Visibility = Windows.Visibility.Hidden
                WeirImage.Visibility = Windows.Visibility.Hidden
                PerfImage.Visibility = Windows.Visibility.Visible
                ExfilImage.Visibility = Windows.Visibility.Hidden
            Case "Exfil"
                CulvertImage.Visibility = Windows.Visibility.Hidden
                RiserImage.Visibility = Windows.Visibility.Hidden
                SlopedRiser.Visibility = Windows.Visibility.Hidden
                RectRiser.Visibility = Windows.Visibility.Hidden
                WeirImage.Visibility = Windows.Visibility.Hidden
                PerfImage.Visibility = Windows.Visibility.Hidden
                ExfilImage.Visibility = Windows.Visibility.Visible
            Case Else
                CulvertImage.Visibility = Windows.Visibility.Hidden
                RiserImage.Visibility = Windows.Visibility.Hidden
                SlopedRiser.Visibility = Windows.Visibility.Hidden
                RectRiser.Visibility = Windows.Visibility.Hidden
                WeirImage.Visibility = Windows.Visibility.Hidden
                PerfImage.Visibility = Windows.Visibility.Hidden
                ExfilImage.Visibility = Windows.Visibility.Hidden
        End Select
    End Sub


    Private Sub MenuSaveEstStor_Click(sender As Object, e As Windows.RoutedEventArgs) Handles MenuSaveEstStor.Click
        SaveChart("EstStorChart")
    End Sub

    Private Sub MenuSavePondChart_Click(sender As Object, e As Windows.RoutedEventArgs) Handles MenuSavePondChart.Click
        SaveChart("Pond2DChart")
    End Sub

    Private Sub MenuSaveStgVDTChart_Click(sender As Object, e As Windows.RoutedEventArgs) Handles MenuSaveStgVDTChart.Click
        SaveChart("StageVDTChart")
    End Sub

    Private Sub MenuSaveStgVQChart_Click(sender As Object, e As Windows.RoutedEventArgs) Handles MenuSaveStgVQChart.Click
        SaveChart("StageVQChart")
    End Sub
    Private Sub MenuSaveSchematic_Click(sender As Object, e As Windows.RoutedEventArgs) Handles MenuSaveSchematic.Click
        SaveChart("Schematic")
    End Sub

    Private Sub MenuSaveDTChart_Click(sender As Object, e As Windows.RoutedEventArgs) Handles MenuSaveDTChart.Click
        SaveChart("DTChart")
    End Sub

    Private Sub MenuSaveUGLayout_Click(sender As Object, e As Windows.RoutedEventArgs) Handles MenuSaveUGLayout.Click
        SaveChart("ChambersChart")
    End Sub


End Class
