' Routes each active storm's inflow hydrograph through the rating rows of pond Rno. For each storm
' it stores the peak outflow, storage, peak elevation, riser stage, outflow hydrograph and volume
' in slot 0 of the shared result arrays, and can recompute peak and volume after exfiltration is
' removed. The same window also enables and dims the eight Year radio buttons from ActiveP and
' checks the first active one. It also sizes, centers and shows the outlet help image that matches
' OutletType. All three methods read module-wide state (ActiveP, Idf, Pts, PondPts, Rno, Dur and
' the rating arrays), which must be filled before they are called.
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
    ''' <summary>
    ''' Selects the image in SetOutletsHelpImage: "Culvert" and "Tailwater" show the culvert image,
    ''' "Riser" defers to RiserShape(Rno), and any unmatched text hides every image.
    ''' </summary>
    Dim OutletType As String


    ''' <summary>
    ''' Inflow picks which Hyd slot is routed, and results for each storm PNo go into slot 0 of Qpk,
    ''' Mstor, Mel, MaxRiser, Vol and Hyd. Qpk(0, PNo) = -1 marks a storm whose routing value passes
    ''' the top rating row.
    ''' </summary>
    Private Sub TrialRoute(ByVal Inflow As Integer)
        For PNo As Integer = 1 To Idf
            If ActiveP(PNo) = True Then
                Dim ScaledInflow(Pts) As Single
                Dim i(Pts) As Single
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
                ' Slot 0 peak, storage, elevation and riser results are cleared first, so a storm
                ' that overflows or routes to nothing does not keep values from an earlier call.
                Qpk(0, PNo) = 0
                Mstor(0, PNo) = 0
                Mel(0, PNo) = 0
                MaxRiser(0, PNo) = 0
                For X = 1 To Pts
                    ' The two bracketing inflow ordinates plus the term carried from the previous
                    ' step give the routing value matched against the table; with Hyd(0)=0,
                    ' Hyd(1)=4 and Inflbeg=0 it is 4.
                    ScaledInflow(X) = Hyd(X - 1, Inflow, PNo) + Hyd(X, Inflow, PNo) + Inflbeg
                    If ScaledInflow(X) < 0 Then ScaledInflow(X) = 0
                    ' Scans from row 1 for the first row whose 2*Acst/(Dur*60)+Dis reaches the
                    ' routing value; Eb1 is the same quantity on the row below, so rows i1-1 and
                    ' i1 bracket it and row 0 is only ever a lower bracket.
                    For i1 = 1 To PondPts
                        Eb = 2 * Acst(i1, Rno) / (Dur * 60) + Dis(i1, Rno)
                        Eb1 = 2 * Acst(i1 - 1, Rno) / (Dur * 60) + Dis(i1 - 1, Rno)
                        If Eb >= ScaledInflow(X) Then Exit For
                    Next
                    ' When no row reaches the value, the loop leaves i1 at PondPts+1. Results are
                    ' zeroed, Qpk gets the -1 flag, and Exit For abandons the remaining time steps
                    ' of this storm only.
                    If i1 > PondPts Then
                        Mel(0, PNo) = 0
                        Qpk(0, PNo) = -1
                        Vol(0, PNo) = 0
                        Mstor(0, PNo) = 0
                        MaxRiser(0, PNo) = 0
                        Exit For
                    End If
                    ' Outflow is interpolated linearly between the bracketing rows, with Smax as
                    ' the discharge change per unit of routing value. With row 0 at Eb1=0, Dis=0
                    ' and row 1 at Eb=10, Dis=2, Smax=0.2, so a routing value of 4 gives outflow
                    ' 0.8.
                    InflRise = Dis(i1, Rno) - Dis(i1 - 1, Rno)
                    OutRise = Eb - Eb1
                    ' A flat or falling step would divide by zero or invert the slope, so the
                    ' outflow is held at the lower row's discharge.
                    If OutRise <= 0 Then
                        Smax = 0
                    Else
                        Smax = InflRise / OutRise
                    End If
                    hScaled = Dis(i1 - 1, Rno) + Smax * (ScaledInflow(X) - Eb1)
                    If hScaled < 0 Then hScaled = 0
                    OutflowEnd(X) = hScaled
                    ' Carried into the next step is the routing value minus twice the outflow,
                    ' which is 4 - 2*0.8 = 2.4 in the example above.
                    Inflbeg = ScaledInflow(X) - 2 * OutflowEnd(X)
                    i(X) = Inflbeg
                    ' Qmax tracks the peak outflow and Omax the largest routing value, not the
                    ' largest raw inflow.
                    If OutflowEnd(X) > Qmax Then Qmax = OutflowEnd(X)
                    If ScaledInflow(X) > Omax Then Omax = ScaledInflow(X)
                Next
                If Qpk(0, PNo) <> -1 Then
                    Qpk(0, PNo) = Qmax
                    ' Dur*30 is half of Dur*60, undoing the 2/(Dur*60) factor applied to Acst, so
                    ' the result is comparable with Acst. Omax 4 and Qmax 0.8 with Dur 5 give
                    ' 3.2*150 = 480. The two maxima may come from different steps.
                    Mstor(0, PNo) = (Omax - Qmax) * Dur * 30
                    ' Finds the first row whose Acst reaches that figure; if none does, X ends at
                    ' PondPts+1 and is pulled back to the top row.
                    For X = 1 To PondPts
                        If Acst(X, Rno) >= Mstor(0, PNo) Then Exit For
                    Next
                    If X > PondPts Then X = PondPts
                    ' The row is chosen by Acst, but elevation is interpolated on discharge unless
                    ' the branch below switches to Acst.
                    OutRise = Dis(X, Rno) - Dis(X - 1, Rno)
                    ' With no discharge at all or a flat discharge step, elevation is interpolated
                    ' from storage instead of from discharge.
                    If OutRise = 0 Or Qpk(0, PNo) = 0 Then
                        OutRise = Acst(X, Rno) - Acst(X - 1, Rno)
                        ElevRise = Ele(X, Rno) - Ele(X - 1, Rno)
                        Mel(0, PNo) = (ElevRise * (Mstor(0, PNo) - Acst(X - 1, Rno)) / OutRise) + Ele(X - 1, Rno)
                    Else
                        ElevRise = Ele(X, Rno) - Ele(X - 1, Rno)
                        ' Example: Dis 2 to 6 across elevations 100 to 101 with Qpk 3 gives 100 +
                        ' 1*(3-2)/4 = 100.25.
                        Mel(0, PNo) = (ElevRise * (Qpk(0, PNo) - Dis(X - 1, Rno)) / OutRise) + Ele(X - 1, Rno)
                    End If
                    ' Riser stage is read from the chosen row, dropping to the row below when that
                    ' stage is above the interpolated peak elevation.
                    MaxRiser(0, PNo) = RiserHG(X, Rno)
                    If MaxRiser(0, PNo) > Mel(0, PNo) And X > 0 Then MaxRiser(0, PNo) = RiserHG(X - 1, Rno)
                    ' Copies the routed outflow into Hyd slot 0; OutflowEnd(0) is never assigned,
                    ' so the first ordinate is 0.
                    For X = 0 To Pts
                        Hyd(X, 0, PNo) = OutflowEnd(X)
                    Next
                    Vol(0, PNo) = 0
                    ' Volume adds each ordinate times Dur*60 for steps 0 to Pts-1, so the last
                    ' ordinate is not counted.
                    For X = 0 To Pts - 1
                        Vol(0, PNo) = Vol(0, PNo) + Hyd(X, 0, PNo) * Dur * 60
                    Next
                End If
                ' A zero peak with no storage forces elevation and riser stage to zero. The -1
                ' overflow flag is unaffected.
                If Qpk(0, PNo) = 0 And Mstor(0, PNo) = 0 Then
                    Mel(0, PNo) = 0
                    MaxRiser(0, PNo) = 0
                End If
            End If

            ' This block runs only for an active storm whose pond did not overflow, so a -1
            ' overflow flag is kept.
            If ExfilRate(Rno) > 0 And ActiveP(PNo) = True And Qpk(0, PNo) <> -1 Then
                ' HNo and Rn(HNo) are shared state. They are saved, pointed at slot 0 and pond Rno
                ' for the RemoveExfil call, then restored, with HNo restored first so the saved
                ' value returns to the original slot.
                Dim SavHNo, SavRno, Con As Integer
                SavHNo = HNo
                SavRno = Rn(HNo)
                HNo = 0
                Rn(HNo) = Rno
                Con = PNo
                HNo = 0
                PondCalcs.RemoveExfil(Con)
                If ExtractExfilOutflow(Rno) = True Then  'add exfiltration outflow to main outflow
                    ' Only when ExtractExfilOutflow returns True are peak and volume rebuilt from
                    ' Hyd slot 0 as RemoveExfil left it, using the same Dur*60 step sum and a
                    ' running maximum. Hyd(X, HNo, Con) here is the same series, since HNo is 0
                    ' and Con is PNo.
                    Qpk(0, PNo) = 0
                    Vol(0, PNo) = 0
                    For X = 0 To Pts - 1
                        Vol(0, PNo) = Vol(0, PNo) + Hyd(X, 0, PNo) * Dur * 60
                        If Hyd(X, HNo, Con) > Qpk(0, PNo) Then Qpk(0, PNo) = Hyd(X, HNo, Con)
                    Next
                End If
                HNo = SavHNo
                Rn(HNo) = SavRno
            End If
        Next

    End Sub
    ''' <summary>
    ''' Enables the eight Year buttons from ActiveP indices 1 to 8 in order, dims disabled ones to
    ''' 0.65 opacity, then checks the button of the lowest active index. When nothing is active, no
    ''' button is checked here.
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
        ' Index 4 maps to Year005, not a fourth-year button; the same index-to-button mapping is
        ' repeated in the Select below and must stay in step with it.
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
                ' Exit For stops at the first active index, so only one button is checked.
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Centers every outlet image on the diagram area and shows the one matching OutletType, hiding
    ''' the rest; Hidden keeps their layout space, unlike Collapsed.
    ''' </summary>
    Public Sub SetOutletsHelpImage()
        Dim OldW, OldH As Double
        OldW = OutletDiagram.ActualWidth
        OldH = OutletDiagram.ActualHeight
        ' ActualWidth is 0 before the diagram is laid out, so EstStorChart's size is used and
        ' every image is stretched to it. When the diagram already has a size, the images keep
        ' their own Width and Height.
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

        ' Canvas offsets center each image: with a 400-wide area and a 300-wide image, Left = 200
        ' - 150 = 50.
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
                ' A shape other than Circular, Box or Sloped matches no case and leaves every
                ' image's visibility as it was.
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
            ' Orifice reuses the circular riser image.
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
            ' Unrecognised outlet types hide all seven images.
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


End Class
