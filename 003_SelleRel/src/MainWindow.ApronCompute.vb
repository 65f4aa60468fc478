' Sizes a scour apron at the outlet of the culvert selected by the shared CulvNo index. It reads
' that culvert's hydraulic results from per-culvert arrays and writes the apron's stone size,
' class, length, thickness, width, flow depth and velocity back into them. ComputeApron first
' derives a stone size from the flow and snaps it to one of six classes. It then widens the apron
' by barrel count and length, and lengthens it when the outlet has a drop. DepthDown, CritDepth,
' PRise, PSpan, VelocityDown and StartHG must be set for CulvNo before the call.
Imports C1.WPF.FlexGrid
Imports C1.WPF
Imports System.Math
Imports System.Deployment.Application
Imports System.Windows.Markup

Imports SelleRel.MainMod


Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "CompApr"

    ''' <summary>
    ''' Q is the flow of a single barrel; it is scaled by BarrelCount only after the stone size has
    ''' been picked.
    ''' </summary>
    Private Sub ComputeApron(ByVal Q As Single)

        Dim TW As Single
        Dim Dpth As Single
        Dim DropLen As Single
        Dim GravelD As Single

        Dpth = DepthDown(CulvNo)
        TW = PRise(CulvNo)
        ' When the outlet depth is below critical depth, the rise is averaged with that depth, so
        ' a shallow outlet yields a smaller stone.
        If DepthDown(CulvNo) < CritDepth(CulvNo) Then TW = (TW + DepthDown(CulvNo)) * 0.5

        ' Flooring the depth at 0.4 of the rise caps the TW/Dpth multiplier applied below at 2.5.
        If Dpth < (TW * 0.4) Then Dpth = (TW * 0.4)

        ' The stone size scales with the discharge intensity Q/(sqrt(g)*TW^2.5) raised to the 4/3
        ' power. The result is then multiplied by TW/Dpth and InchesPerFt.
        ScourApronD50(CulvNo) = 0.2 * TW * (Q / (Gravity ^ 0.5 * TW ^ 2.5)) ^ 1.3333
        ScourApronD50(CulvNo) = ScourApronD50(CulvNo) * (TW / Dpth)
        ScourApronD50(CulvNo) = ScourApronD50(CulvNo) * InchesPerFt
        ' CInt rounds to the nearest whole number, with halves going to the even one, before the
        ' class thresholds are tested.
        ScourApronD50(CulvNo) = CInt(ScourApronD50(CulvNo))

        ' The averaged TW is dropped here, so the apron length always scales with the full rise.
        TW = PRise(CulvNo)
        If GoMetric Then
            ' Each case raises the stone size to its class value. The thickness multiplier falls
            ' from 3.5 to 2.0 as stones grow, and the length rises from 4 to 8 rises.
            Select Case ScourApronD50(CulvNo)
                Case Is <= 125
                    ScourApronClass(CulvNo) = 1
                    ScourApronD50(CulvNo) = 125
                    ScourApronL(CulvNo) = 4 * TW
                    ScourApronD(CulvNo) = 3.5 * ScourApronD50(CulvNo)
                Case Is <= 150
                    ScourApronClass(CulvNo) = 2
                    ScourApronD50(CulvNo) = 150
                    ScourApronL(CulvNo) = 4 * TW
                    ScourApronD(CulvNo) = 3.3 * ScourApronD50(CulvNo)
                Case Is <= 250
                    ScourApronClass(CulvNo) = 3
                    ScourApronD50(CulvNo) = 250
                    ScourApronL(CulvNo) = 5 * TW
                    ScourApronD(CulvNo) = 2.4 * ScourApronD50(CulvNo)
                Case Is <= 350
                    ScourApronClass(CulvNo) = 4
                    ScourApronD50(CulvNo) = 350
                    ScourApronL(CulvNo) = 6 * TW
                    ScourApronD(CulvNo) = 2.2 * ScourApronD50(CulvNo)
                Case Is <= 500
                    ScourApronClass(CulvNo) = 5
                    ScourApronD50(CulvNo) = 500
                    ScourApronL(CulvNo) = 7 * TW
                    ScourApronD(CulvNo) = 2.0 * ScourApronD50(CulvNo)
                Case Is > 500
                    ScourApronClass(CulvNo) = 6
                    ScourApronD50(CulvNo) = 550
                    ScourApronL(CulvNo) = 8 * TW
                    ScourApronD(CulvNo) = 2.0 * ScourApronD50(CulvNo)
            End Select
        Else
            ' For example, a rounded size of 7 lands in class 3. That sets D50 to 10, the length
            ' to 5*TW and the thickness to 24, which is then divided by InchesPerFt.
            Select Case ScourApronD50(CulvNo)
                Case Is <= 5
                    ScourApronClass(CulvNo) = 1
                    ScourApronD50(CulvNo) = 5
                    ScourApronL(CulvNo) = 4 * TW
                    ScourApronD(CulvNo) = 3.5 * ScourApronD50(CulvNo)
                Case Is <= 6
                    ScourApronClass(CulvNo) = 2
                    ScourApronD50(CulvNo) = 6
                    ScourApronL(CulvNo) = 4 * TW
                    ScourApronD(CulvNo) = 3.3 * ScourApronD50(CulvNo)
                Case Is <= 10
                    ScourApronClass(CulvNo) = 3
                    ScourApronD50(CulvNo) = 10
                    ScourApronL(CulvNo) = 5 * TW
                    ScourApronD(CulvNo) = 2.4 * ScourApronD50(CulvNo)
                Case Is <= 14
                    ScourApronClass(CulvNo) = 4
                    ScourApronD50(CulvNo) = 14
                    ScourApronL(CulvNo) = 6 * TW
                    ScourApronD(CulvNo) = 2.2 * ScourApronD50(CulvNo)
                Case Is <= 20
                    ScourApronClass(CulvNo) = 5
                    ScourApronD50(CulvNo) = 20
                    ScourApronL(CulvNo) = 7 * TW
                    ScourApronD(CulvNo) = 2.0 * ScourApronD50(CulvNo)
                Case Is > 20
                    ScourApronClass(CulvNo) = 6
                    ScourApronD50(CulvNo) = 22
                    ScourApronL(CulvNo) = 8 * TW
                    ScourApronD(CulvNo) = 2.0 * ScourApronD50(CulvNo)
            End Select
        End If

        'Convert to Feet
        ScourApronD(CulvNo) = ScourApronD(CulvNo) / InchesPerFt

        ' The width at the outlet spans the barrels plus two extra spans. For example, a span of 4
        ' with 2 barrels gives 16.
        ScourApronWUp = PSpan(CulvNo) * (BarrelCount(CulvNo) + 2)
        ' The apron flares over its length. With L = 20, the width is 16 + 13.4 = 29.4.
        ScourApronW(CulvNo) = ScourApronWUp + 0.67 * ScourApronL(CulvNo)

        ' From here on, Q is the total flow through all barrels.
        Q = Q * BarrelCount(CulvNo)
        If GoMetric Then
            ' The depth follows the unit flow Q/W to the 0.67 power, with a coefficient chosen by
            ' the unit system.
            ScourApronWd = 0.467 * (Q / ScourApronW(CulvNo)) ^ 0.67
        Else
            ScourApronWd = 0.314 * (Q / ScourApronW(CulvNo)) ^ 0.67
        End If

        ScourApronVel(CulvNo) = Q / (ScourApronWd * ScourApronW(CulvNo))
        ' A channel start condition replaces the computed velocity with the channel velocity and
        ' leaves the depth unchanged.
        If StartHG(CulvNo).StartsWith("Channel") Then
            ScourApronVel(CulvNo) = ChannelVelocity(CulvNo)
        ElseIf StartHG(CulvNo).StartsWith("Known") And KnownElev(CulvNo) > InvD(CulvNo) - ScourDropHt(CulvNo) + ScourApronWd Then
            ScourApronWd = KnownElev(CulvNo) - InvD(CulvNo) + ScourDropHt(CulvNo)
            ScourApronVel(CulvNo) = Q / (ScourApronWd * ScourApronW(CulvNo))
        End If

        ' The drop adjustment is applied only when neither tailwater override applied.
        If ScourDropHt(CulvNo) > 0 And Not StartHG(CulvNo).StartsWith("Channel") And Not StartHG(CulvNo).StartsWith("Known") Then
            Dim DropEnergLoss As Single
            Dim HDep As Single
            Dim ApvDH As Single

            Dim HApv As Single

            Dim VDpth As Single
            Dim VApron As Single


            'Recompute Drop at Final pipe discharge
            HDep = ScourDropHt(CulvNo) + DepthDown(CulvNo)
            ApvDH = ScourDropHt(CulvNo)

            ' Negative heights are clamped to zero so the square roots below stay real.
            If HDep < 0 Then HDep = 0
            If ApvDH < 0 Then ApvDH = 0

            HApv = (2 / Gravity * HDep) ^ 0.5
            VDpth = VelocityDown(CulvNo) * HApv


            ' sqrt(2*ApvDH/g) is the time to fall the drop height.
            HApv = (2 / Gravity * ApvDH) ^ 0.5

            VApron = VelocityDown(CulvNo) * HApv
            ' Velocity times fall time gives the horizontal reach of the falling jet, which is
            ' added to the class length.
            ScourApronL(CulvNo) = ScourApronL(CulvNo) + VApron
        End If


    End Sub

#End Region


End Class
