' Computes hydraulic results for the weir selected by WrNo and writes depth, area, velocity, top
' width, energy grade line and critical depth into shared arrays at index 0. ComputeWeir chooses a
' mode from WrMethod. For a given or known depth it calls ComputeAreaWr and then ComputeWrQ once.
' For a given flow it steps the depth upward until ComputeWrQ reaches the target. ComputeWrQ
' returns its flow through the module-level Qq, and ComputeAreaWr writes WrArea and WrTopWid
' directly, so area must be computed before WrArea is read.
Imports System.Windows

Module Weirs
    ''' <summary>
    ''' Holds the latest result of ComputeWrQ; callers read it immediately after each call, since
    ''' the next call overwrites it.
    ''' </summary>
    Private Qq As Single 'Weir flow
    ''' <summary>
    ''' Maps a weir type code to its display name; any code outside 1 to 5, including 6, returns an
    ''' empty string.
    ''' </summary>
    Public Function GetWrShape(ByVal C As Integer) As String
        GetWrShape = ""
        Select Case C
            Case 1 'Weir equation for b?d^3/2
                GetWrShape = "Rectangular-Sharp"
            Case 2 'Weir equation for b?d^3/2
                GetWrShape = "Rectangular-Broad"
            Case 3 'Weir equation for b?d^3/2
                GetWrShape = "Trapezoidal"
            Case 4 'Weir equation Q = Coeff * d^5/2
                GetWrShape = "V-notch"
            Case 5 'Weir composition
                GetWrShape = "Compound"
        End Select
    End Function
    Public Sub ComputeWeir(ByVal D As Single)
        Dim Dmax As Single
        ' Outputs are cleared first so the flow-given search can detect a failed match by WrDepth
        ' still being 0; WrQ is not cleared because in that mode it holds the target flow.
        WrDepth(WrNo, 0) = 0
        WrArea(WrNo, 0) = 0
        WrVel(WrNo, 0) = 0
        WrTopWid(WrNo, 0) = 0
        WrEGL(WrNo, 0) = 0
        WrYc(WrNo, 0) = 0
        Select Case WrMethod(WrNo)
            Case 0 'Depth given
                Call ComputeAreaWr(D)
                If WrArea(WrNo, 0) > 0 Then
                    Call ComputeWrQ(D)
                    WrQ(WrNo, 0) = Qq
                    WrDepth(WrNo, 0) = D
                    WrVel(WrNo, 0) = WrQ(WrNo, 0) / WrArea(WrNo, 0)
                    WrEGL(WrNo, 0) = WrDepth(WrNo, 0) + WrVel(WrNo, 0) ^ 2 / (2 * Gravity)
                    If WrType(WrNo) = 2 Then
                        ' Critical depth for the broad-crested type: yc = (Q²/(g·b²))^0.333, close
                        ' to a cube root; for example Q=2, b=1, g=9.81 gives about 0.74.
                        WrYc(WrNo, 0) = (WrQ(WrNo, 0) ^ 2 / (Gravity * WrCrestLen(WrNo) ^ 2)) ^ 0.333
                    End If
                End If
            Case 1, 3 'Q given
                ' The result is the first 0.01 step whose flow meets or exceeds the target, so the
                ' depth is rounded up to the step.
                Dim DInc As Single = 0.01
                Select Case WrType(WrNo)
                    Case 1, 2, 3, 4
                        Dmax = WrDepthDia(WrNo)
                    Case 5
                        ' For a compound weir, the search range adds the height between the upper
                        ' and lower crests to WrDepthDia.
                        Dmax = WrDepthDia(WrNo) + (WrCrestElUp(WrNo) - WrCrestEl(WrNo))
                End Select
                ' The extra 0.001 lets the final step at Dmax run despite single-precision
                ' rounding; D is reused as the loop variable, so it ends above Dmax if no match is
                ' found.
                For D = DInc To Dmax + 0.001 Step DInc
                    Call ComputeAreaWr(D)
                    If WrArea(WrNo, 0) > 0 Then
                        Call ComputeWrQ(D)
                        If Qq >= WrQ(WrNo, 0) Then
                            WrDepth(WrNo, 0) = D
                            WrVel(WrNo, 0) = WrQ(WrNo, 0) / WrArea(WrNo, 0)
                            WrEGL(WrNo, 0) = WrDepth(WrNo, 0) + WrVel(WrNo, 0) ^ 2 / (2 * Gravity)
                            If WrType(WrNo) = 2 Then
                                WrYc(WrNo, 0) = (WrQ(WrNo, 0) ^ 2 / (Gravity * WrCrestLen(WrNo) ^ 2)) ^ 0.333
                            End If
                            Exit For
                        End If
                    End If
                Next D
                If WrDepth(WrNo, 0) > Dmax Then
                    Msg = "Total depth exceeded. Try smaller Q or larger depth."
                    MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    ErrorCalcStop = True
                ElseIf WrDepth(WrNo, 0) = 0 And D > Dmax Then
                    Msg = "Total depth exceeded. Try smaller Q or larger depth."
                    MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    ErrorCalcStop = True
                Else
                End If
            Case 2 'for known D
                Select Case WrType(WrNo)
                    Case 1, 2, 3, 4
                        Dmax = WrDepthDia(WrNo)
                    Case 5
                        Dmax = WrDepthDia(WrNo) + (WrCrestElUp(WrNo) - WrCrestEl(WrNo))
                End Select
                ' In this mode the D argument is replaced by the stored known depth.
                D = WrKnownD(WrNo)
                Call ComputeAreaWr(D)
                If WrArea(WrNo, 0) > 0 Then
                    Call ComputeWrQ(D)
                    WrQ(WrNo, 0) = Qq
                    WrDepth(WrNo, 0) = D
                    WrVel(WrNo, 0) = WrQ(WrNo, 0) / WrArea(WrNo, 0)
                    WrEGL(WrNo, 0) = WrDepth(WrNo, 0) + WrVel(WrNo, 0) ^ 2 / (2 * Gravity)
                    If WrType(WrNo) = 2 Then
                        WrYc(WrNo, 0) = (WrQ(WrNo, 0) ^ 2 / (Gravity * WrCrestLen(WrNo) ^ 2)) ^ 0.333
                    End If
                End If
        End Select
    End Sub
    Public Sub ComputeWrQ(ByVal D As Single)
        Dim H As Single
        Qq = 0
        Select Case WrType(WrNo)
            Case 1 'Weir equation for b?d^3/2
                Qq = WrCoeff(WrNo) * WrCrestLen(WrNo) * D ^ 1.5
            Case 2 'Weir equation for b?d^3/2
                Qq = WrCoeff(WrNo) * WrCrestLen(WrNo) * D ^ 1.5
            Case 3 'Weir equation for b?d^3/2
                Qq = WrCoeff(WrNo) * WrCrestLen(WrNo) * D ^ 1.5
                ' Adds two triangular side terms of 0.4·C·Z·D^2.5; for example C=3, b=2, Z=1, D=1
                ' gives 6 + 2.4 = 8.4.
                Qq = Qq + 2 * (0.4 * WrCoeff(WrNo) * WrSideSlope(WrNo) * D ^ 2.5)
            Case 4 'Weir equation Q = Coeff * d^5/2
                Qq = WrCoeff(WrNo) * D ^ 2.5
            Case 5 'Weir composition
                Qq = WrCoeff(WrNo) * WrLenX(WrNo) * D ^ 1.5
                ' The low section WrLenX flows on the full depth, while the rest of the crest
                ' flows only on the head H above the upper crest, clamped to 0; a depth of 1 with
                ' a 0.4 crest step gives H=0.6.
                H = D - (WrCrestElUp(WrNo) - WrCrestEl(WrNo))
                If H < 0 Then H = 0
                Qq = Qq + WrCoeff(WrNo) * (WrCrestLen(WrNo) - WrLenX(WrNo)) * H ^ 1.5
        End Select
        Dim Dsub As Single
        ' Tailwater depth over the lower crest; clamping to 0 means a tailwater below the crest
        ' causes no correction.
        Dsub = WrTw(WrNo) - WrCrestEl(WrNo)
        If Dsub < 0 Then Dsub = 0
        'Correction to flow
        If Dsub > 0 And 1 - Dsub / D > 0 Then
            ' Submergence reduction; Dsub/D = 0.5 gives (1−0.354)^0.385 ≈ 0.845 times the free
            ' flow.
            Qq = Qq * (1 - (Dsub / D) ^ 1.5) ^ 0.385
        ElseIf Dsub >= D Then
            Qq = 0 ' Weir flow submerged; flowing backward
        End If

    End Sub
    Public Sub ComputeAreaWr(ByVal D As Single)
        Dim Area, b, Z, Zl, Zr As Single
        Dim TopWid As Single
        Select Case WrType(WrNo)
            Case 1, 2 'Rectangular-Sharp and Rectangular-Broad
                b = WrCrestLen(WrNo)
                Area = b * D
                TopWid = b
            Case 3 'Trapezoidal
                b = WrCrestLen(WrNo)
                Z = WrSideSlope(WrNo)
                Zl = Z
                Zr = Zl
                ' Area is b·D plus two side triangles of Z·D²/2; b=2, Z=1, D=1 gives area 3 and
                ' top width 4.
                Area = D ^ 2 * Z * 0.5 + D * b + D ^ 2 * Zr * 0.5
                TopWid = Z * D + b + Zr * D
            Case 4 'V-Notch
                ' LF is half the top width, D·tan(angle/2); a 90° notch with D=1 gives area 1 and
                ' top width 2.
                Dim LF As Single = D * Math.Tan((WrAngle(WrNo) * 0.5) * Math.PI / 180)
                Area = D * LF
                TopWid = 2 * LF
            Case 5 'Compound Weir
                Dim Area1, Area2 As Single
                Area1 = 0
                Area2 = 0
                ' Above the upper crest, the full lower-notch rectangle is added to the whole
                ' crest length times the depth over the upper crest.
                If WrCrestEl(WrNo) + D > WrCrestElUp(WrNo) Then
                    Area1 = WrLenX(WrNo) * (WrCrestElUp(WrNo) - WrCrestEl(WrNo))
                    Area2 = (WrCrestEl(WrNo) + D - WrCrestElUp(WrNo)) * WrCrestLen(WrNo)
                    Area = Area1 + Area2
                    TopWid = WrCrestLen(WrNo)
                Else
                    Area = WrLenX(WrNo) * D
                    TopWid = WrLenX(WrNo)
                End If
            Case 6    'Partially filled round weir
                Dim Theta As Double = 0
                Dim Dy As Single
                ' The central angle grows in π/1000 steps until the segment depth reaches D, then
                ' the area is Dia²/8·(θ−sinθ). If D exceeds the diameter, no angle matches and the
                ' area stays 0. ComputeWrQ has no case for this type, so its flow stays 0.
                Theta = Math.PI / 1000
                Do
                    Dy = WrDepthDia(WrNo) * 0.5 * (1 - Math.Cos(Theta * 0.5))
                    If Dy >= D Then
                        Area = (WrDepthDia(WrNo) ^ 2) * 0.125 * (Theta - Math.Sin(Theta))
                        TopWid = 2 * Math.Sqrt(D * (WrDepthDia(WrNo) - D))
                        Exit Do
                    End If
                    Theta = Theta + (Math.PI / 1000)
                Loop Until Theta > 2 * Math.PI
        End Select
        ' Negative values are clamped to 0, and ComputeWeir's area > 0 checks then skip the
        ' velocity division.
        If Area < 0 Then Area = 0
        If TopWid < 0 Then TopWid = 0
        WrArea(WrNo, 0) = Area
        WrTopWid(WrNo, 0) = TopWid
    End Sub
End Module
