Imports System.Windows

Module Inlets

 ''' <summary>
 ''' Shared state between ComputeInlet and its helpers. DepSlope is set by ComputeInlet and read by
 ''' InletSpreadCalc. Eo is written by GutterCalc or SpreadDrop and read back by ComputeInlet, so a
 ''' helper must run before any line that uses Eo.
 ''' </summary>
 Dim DepSlope, Eo, TotQ, DesignD As Single

  ''' <summary>
  ''' Maps the type code used in ComputeInlet to a name. Code 0 and unknown codes give an empty
  ''' string.
  ''' </summary>
  Function GetInletName(ByVal InletType As Integer) As String
    Dim InName As String
    InName = ""
    Select Case InletType
      Case 0
        InName = ""
      Case 1
        InName = "Curb"
      Case 2
        InName = "Grate"
      Case 3
        InName = "Combination"
      Case 4
        InName = "Drop Curb"
      Case 5
        InName = "Drop Grate"
    End Select
    Return InName
  End Function

  Public Sub ComputeInlet(ByVal Qq As Single)
    Dim J As Integer
    Dim D1, E1, E2, XSp As Single
    Dim Tc, XF, RpL, Qby, Av, Xd, Yd As Single
    Dim CenterDepth, EdgeDepth As Single
    Dim ErrorTol As Single
    Dim TestNext, EXo As Single
    Dim TT2, G As Single
    Dim TestOne As Boolean
    Dim ssDep, A1, Yd2, Ex, L1, L2, Ao, Wo, GG, GX, J1, QL, Q1, Qef, TD, TI As Single
    TestOne = True
    ' InNo must name the inlet before this call.
    J = InNo
    Av = 0
    ' ErrorTol is also the step of the sag combination depth search.
    If GoMetric = True Then
      ErrorTol = 0.001
    Else
      ErrorTol = 0.01
    End If

    TotQ = Qq
    DesignD = 0.3 * SIFeetFactor

    Try 'added error handler for user to correct any errors in the inlet data
      'try to find depth for which flow = total flow for each inlet section
      '************************************************
      'compute actual depth including spread and flow
      'the flow is adjusted for bypass flow in the gutter decay profile

      If DepInl(J) <> 0 Then
        ' The depression, converted from inches, spread over the gutter width adds to Sx. With
        ' InchesPerFt 12, Sx 0.02, DepInl 2 and InGw 2 this gives 0.02 + 0.1667 / 2 = 0.103.
        DepSlope = InSx(J) + (DepInl(J) / InchesPerFt) / InGw(J)
        ssDep = DepInl(J) / InchesPerFt
      Else
        DepSlope = InSw(J)
        ' Without a depression, the extra depth at the curb is (Sw - Sx) * Gw.
        ssDep = InSw(J) * InGw(J) 'longitudinal swale effect
        ssDep = ssDep - (InSx(J) * InGw(J)) 'longitudinal deptessionl effect
      End If

      ' Drop inlets override both values: the whole section uses Sx with no extra depth.
      If Inltype(J) = 4 Or Inltype(J) = 5 Then
        DepSlope = InSx(J)
        ssDep = 0
      End If

      Select Case Inltype(J)
        Case 1, 4
          If InlSag(J) = 1 Then 'Curb SAG Inlet
            ' Clog is a percent, so Clog 25 leaves 0.75 of the length open.
            A1 = InL(J) * (1 - (Clog(J) * 0.01))
            Yd = (DepInl(J) + InTh(J)) / InchesPerFt 'max allowable depth = curb height + street superelevation
            ' Runs at most twice. With a given length it exits at the depth step. With InL(J) = 0
            ' it writes the required length into InL(J); if that is under 1 ft, it sets 1 ft and
            ' passes once more.
            Do
              CapturedFlow(J, 0) = TotQ
              FlowBypass(J, 0) = 0
              InGs(J) = 0.0
              If InL(J) > 0 Then 'curb sag opening
                If DepInl(J) <> 0 Or InSw(J) > InSx(J) Then 'must use velocity because of depressed gutter
                  ' Raising to 0.67 inverts the weir law Q = C * L * d^1.5. The 1.8 * InGw(J) term
                  ' lengthens the weir for the depressed gutter.
                  D1 = (TotQ / (WeirCoefficient * (A1 + (1.8 * InGw(J))))) ^ 0.67
                  ' Falls back to the plain weir when that depth tops the opening plus depression,
                  ' or the opening is longer than 12 ft.
                  If D1 > (InTh(J) / InchesPerFt) + ssDep Or A1 > (12 * SIFeetFactor) Then 'its a lost cause
                    D1 = (TotQ / (WeirCoefficientUS * A1)) ^ 0.67
                  End If
                Else
                  D1 = (TotQ / (WeirCoefficientUS * A1)) ^ 0.67
                End If
                TT2 = D1 + ssDep 'what is gutter depth at slope
                If TT2 > Yd Then 'then test how far back water must pond
                  If DCurbOpening = "Inclined" Then
                    ' Orifice law Q = 0.67 * A * (2gh)^0.5 solved for h, with A the open length
                    ' times throat height. Adding half the throat times 0.7071 gives the head at
                    ' the middle of an inclined throat.
                    Yd2 = (TotQ / (0.67 * A1 * (InTh(J) / InchesPerFt))) ^ 2
                    Yd2 = Yd2 / (2 * Gravity) 'max depth
                    Yd2 = Yd2 + ((InTh(J) / InchesPerFt) * 0.5 * 0.7071) 'max depth at size of opening
                    If Yd2 > (1.4 * InTh(J) / InchesPerFt) Then
                      TT2 = Yd2 'closed curb
                    Else
                      If Yd2 > TT2 Then
                        TT2 = Yd2
                      End If
                    End If
                  Else
                    Yd2 = (TotQ / (0.67 * A1 * ((InTh(J) / InchesPerFt) + ssDep))) ^ 2
                    Yd2 = Yd2 / (2 * Gravity) 'max depth
                    Yd2 = Yd2 + ((InTh(J) / InchesPerFt) + ssDep) * 0.5 'use depth at end of opening
                    ' Above 1.4 times the allowed depth the orifice head alone is taken; otherwise
                    ' the larger of weir and orifice depth.
                    If Yd2 > (1.4 * Yd) Then
                      TT2 = Yd2 'closed curb
                    Else
                      If Yd2 > TT2 Then TT2 = Yd2
                    End If 'pick highest
                  End If
                End If
                Exit Do 'return with depth 
              End If
              If DepInl(J) <> 0 Or InSw(J) > InSx(J) Then 'must allow for depressed gutter
                InL(J) = (TotQ / (WeirCoefficient * ((InTh(J) / InchesPerFt) - ssDep) ^ 1.5)) - (1.8 * InGw(J))
                TT2 = InTh(J) / InchesPerFt
              Else
                InL(J) = (TotQ / (WeirCoefficientUS * (InTh(J) / InchesPerFt) ^ 1.5))
                TT2 = InTh(J) / InchesPerFt
              End If
              ' Stored sizes are gross, meaning the needed open size divided by the open fraction.
              ' With Clog 20 and 4 ft needed, 5 ft is stored, and 5 * 0.8 gives back 4 ft on the
              ' next call.
              InL(J) = InL(J) / (1 - (Clog(J) * 0.01))
              If InL(J) > (1 * SIFeetFactor) Then
                Exit Do 'curb sag opening calc'd
              Else
                InL(J) = 1 * SIFeetFactor
                A1 = InL(J) * (1 - (Clog(J) * 0.01))
              End If
            Loop
            G = DepSlope * InGw(J)
            CenterDepth = TT2 'centerline depth
            ' Within the gutter width the spread is depth over DepSlope. Past it, the remaining
            ' depth spreads at Sx.
            If CenterDepth <= G Then
              InletSpread(J, 0) = TT2 / DepSlope
            Else
              Ex = TT2 - G
              InletSpread(J, 0) = InGw(J) + (Ex / InSx(J))
            End If 'now TT2 = gutter depth 
            InletDepth(J, 0) = TT2
            ' Removes the depression and adds the rise of Sw over Sx across the gutter. Clamped at
            ' zero below.
            GutterDepth(J, 0) = TT2 - ssDep + ((InSw(J) - InSx(J)) * InGw(J))
            If GutterDepth(J, 0) < 0 Then GutterDepth(J, 0) = 0
            G = InSw(J) * InGw(J)
            EdgeDepth = GutterDepth(J, 0)
            If EdgeDepth <= G Then
              GutterSpread(J, 0) = GutterDepth(J, 0) / InSw(J)
            Else
              Ex = GutterDepth(J, 0) - G
              GutterSpread(J, 0) = InGw(J) + (Ex / InSx(J))
            End If
            ' Zero flow still runs the formulas above; the results are blanked here.
            If TotQ <= 0 Then 'zero the values if no flows
              InletDepth(J, 0) = 0
              GutterDepth(J, 0) = 0
              InletSpread(J, 0) = 0
              GutterSpread(J, 0) = 0
            End If
            Exit Select
          Else 'Curb On Grade
            L1 = InL(J) * (1 - (Clog(J) * 0.01)) 'corrected inlet length
            If TotQ > 0 Then 'if zero then do not do inlet spreade calc
              InletSpreadCalc(J, TotQ)
            Else
              InletSpread(J, 0) = 0
              GutterSpread(J, 0) = 0
            End If
            ' Needs Eo from InletSpreadCalc above. With TotQ = 0 that call is skipped and Eo keeps
            ' an earlier value.
            XSp = InSx(J) + (Eo * (DepSlope - InSx(J))) 'what is the average between Sx and So
            L2 = CurbK * TotQ ^ 0.42 * InGs(J) ^ 0.3 '22% of flow goes in 1st foot
            L2 = L2 * (1 / (NVI * XSp)) ^ 0.6 'corrected inlet length
            If L1 = 0 Then
              L1 = L2 'if L = 0 then return with calculated curb length
              If L1 < 1 * SIFeetFactor Then L1 = 1 * SIFeetFactor
              InL(J) = L1 / (1 - (Clog(InNo) * 0.01)) 'corrected inlet with assumed efficiency
            End If
            ' Keeps L1 / L2 at most 1, so the efficiency stays between 0 and 1.
            If L1 > L2 Then L2 = L1 'take larger of L or L2
            ' With L1 = 5 and L2 = 10, E = 1 - 0.5^1.8 = 0.71.
            E1 = 1 - ((1 - (L1 / L2)) ^ 1.8) 'efficiency in 1 foot
            ' With no opening height and no depression, the inlet captures nothing.
            If InTh(J) = 0 And DepInl(J) = 0 Then 'if Street is flat then no efficiency
              CapturedFlow(J, 0) = 0
            Else
              CapturedFlow(J, 0) = TotQ * E1 'CapturedFlow() is flow into inlet
            End If
            FlowBypass(J, 0) = TotQ - CapturedFlow(J, 0) 'FlowBypass() is bypass
            If FlowBypass(J, 0) < 0 Then FlowBypass(J, 0) = 0 'make sure there is no negative QT
            If TotQ > 0 Then 'Now do gutter flow calc
              GutterCalc(J, TotQ)
            Else
              InletDepth(J, 0) = 0
              GutterDepth(J, 0) = 0
            End If
            Exit Select
          End If
        Case 2
          If InlSag(J) = 1 Then 'Grate SAG Inlet
            Ao = GArea(J) * (1 - (Clog(J) * 0.01)) 'corrected area
            Wo = GtW(J) * (1 - (Clog(J) * 0.01))

            InGs(J) = 0
            If Ao = 0 Then 'must get grate area to calc
              ' With no grate area given, the grate is sized as an orifice at design head DesignD.
              Ao = TotQ / (0.67 * (2 * Gravity * DesignD) ^ 0.5) 'in terms of 'lost ft of head

              GArea(J) = Ao / (1 - (Clog(J) * 0.01))
            End If
            D1 = (TotQ / (0.67 * Ao)) ^ 2 'depth
            D1 = D1 / (2 * Gravity)
            ' Tc is the orifice capacity at 1 ft of head, and RpL the weir perimeter that passes
            ' Tc at 1 ft. The grate length is that perimeter less the two sides.
            Tc = (0.67 * Ao * (2 * Gravity * 1 * SIFeetFactor) ^ 0.5)
            RpL = Tc / (WeirCoefficientUS * (1 * SIFeetFactor) ^ 1.5) 'I seriously doubt 1 foot depth is max on sag.
            If GtL(J) = 0 Then
              GtL(J) = RpL - (2 * Wo)
              If GtL(J) <= 0 Then GtL(J) = 1 * SIFeetFactor
            End If
            ' Against the curb, flow enters over two sides and the front, so the perimeter is 2 *
            ' Wo + GtL(J).
            TT2 = (TotQ / (WeirCoefficientUS * ((2 * Wo) + GtL(J)))) ^ 0.667
            If TT2 >= D1 Then D1 = TT2 'take the most depth
            ' Depth at the curb is the depth over the grate middle plus half the grate width at
            ' DepSlope.
            D1 = D1 + ((GtW(J) / 2) * DepSlope) 'depth at middle of grate minus one-half grate with depth

            G = DepSlope * InGw(J)
            CenterDepth = D1 'centerline depth
            If CenterDepth <= G Then
              InletSpread(J, 0) = D1 / DepSlope
            Else
              Ex = D1 - G
              InletSpread(J, 0) = InGw(J) + (Ex / InSx(J))
            End If 'now D1 = gutter depth 
            InletDepth(J, 0) = D1
            GutterDepth(J, 0) = D1 - ssDep + ((InSw(J) - InSx(J)) * InGw(J))
            G = InSw(J) * InGw(J)
            EdgeDepth = GutterDepth(J, 0)
            If EdgeDepth <= G Then
              GutterSpread(J, 0) = GutterDepth(J, 0) / InSw(J)
            Else
              Ex = GutterDepth(J, 0) - G
              GutterSpread(J, 0) = InGw(J) + (Ex / InSx(J))
            End If

            CapturedFlow(J, 0) = TotQ 'all water assumed to flow in
            FlowBypass(J, 0) = 0
            If TotQ <= 0 Then 'zero all values so noting shows
              InletDepth(J, 0) = 0
              GutterDepth(J, 0) = 0
              InletSpread(J, 0) = 0
              GutterSpread(J, 0) = 0
            End If
            Exit Select
          Else 'Grate On Grade
            ' Ao holds the open grate length here, not an area, and enters the side-flow term
            ' raised to 2.3.
            Ao = GtL(J) * (1 - (Clog(J) * 0.01)) 'corrected area
            Wo = GtW(J) * (1 - (Clog(J) * 0.01))
            InletSpreadCalc(J, TotQ)
            If GtL(J) = 0 Then 'calculate the grate length
              ' Uses InletDepth from InletSpreadCalc above, so that call must come first.
              TestNext = TotQ / (WeirCoefficientUS * (InletDepth(J, 0) ^ 1.5)) 'calculate the total flow passing over the grate
              XF = TestNext - (2 * GtW(J)) 'calculate the flow >2 T ft along the grate
              If XF <= 0 Then XF = 1 * SIFeetFactor
              Ao = XF
              GtL(J) = XF / (1 - (Clog(J) * 0.01))
            End If
            If GoMetric = True Then GG = 0.0828 Else GG = 0.15 'constant GG based on metric or english units
            GX = InSx(J)
            ' EXo = 1 / (1 + GG * V^1.8 / (Sx * L^2.3)), with V the GutterVel left by GutterCalc.
            EXo = GX * Ao ^ 2.3
            EXo = 1 + (GG * GutterVel ^ 1.8 / EXo)
            EXo = 1 / EXo 'find the efficiency - Biard's equation
            ' Capture is the frontal share Eo, plus EXo of the flow passing beside the grate.
            CapturedFlow(J, 0) = TotQ * ((Eo * 1) + (EXo * (1 - Eo))) 'limit length to 5 ft and compute efficiency
            If CapturedFlow(J, 0) > TotQ Then CapturedFlow(J, 0) = TotQ 'its got to peter out between 5-10 ft
            FlowBypass(J, 0) = TotQ - CapturedFlow(J, 0)
            If TotQ > 0 Then GutterCalc(J, TotQ) 'calculate the gutter flow

            If TotQ <= 0 Then 'zero all values if no flow is present
              CapturedFlow(J, 0) = 0
              FlowBypass(J, 0) = 0
              InletDepth(J, 0) = 0
              GutterDepth(J, 0) = 0
              InletSpread(J, 0) = 0
              GutterSpread(J, 0) = 0
            End If
            Exit Select
          End If
        Case 3 'COMBINATION 
          If InlSag(J) = 1 Then 'Combination unit acting as a grate only (a small dropinlet)
            Ao = GArea(J) * (1 - (Clog(J) * 0.01)) 'corrected area
            Wo = GtW(J) * (1 - (Clog(J) * 0.01))
            L1 = InL(J) * (1 - (Clog(J) * 0.01))

            InGs(J) = 0
            If Ao = 0 Then 'must get grate area to calc
              Ao = TotQ / (0.67 * (2 * Gravity * DesignD) ^ 0.5) 'in terms of 1' lost ft of head

              GArea(J) = Ao / (1 - (Clog(J) * 0.01))
            End If

            Tc = (0.67 * Ao * (2 * Gravity * 1 * SIFeetFactor) ^ 0.5)
            RpL = Tc / (WeirCoefficientUS * (1 * SIFeetFactor) ^ 1.5) 'I seriously doubt 1 foot depth is max..on sag.
            If GtL(J) = 0 Then
              GtL(J) = RpL - (2 * Wo)
            End If
            If GtL(J) <= 0 Then GtL(J) = 1 * SIFeetFactor
            If InL(J) = 0 Then InL(J) = GtL(J)

            'loop to find highest depths and compute bypass flow
            For J1 = ErrorTol To 5 * 1 Step ErrorTol
              RpL = WeirCoefficientUS * ((2 * Wo) + GtL(J)) * J1 ^ 1.5 'RpL = grate in sump condition
              Tc = 0.67 * Ao * (2 * Gravity * J1) ^ 0.5 'Tc computes the clogged amount of flow through the grate
              ' Grate capacity is the smaller of the weir flow (perimeter 2 * Wo + GtL) and the
              ' orifice flow at depth J1.
              If RpL < Tc Then QL = RpL Else QL = Tc 'carryover = RpL if grate unclogged 
              ' RpL is zeroed when the orifice governs, and only then does the curb opening add
              ' flow below.
              If RpL >= Tc Then RpL = 0 'if grate is clogged, there is nothing look . at weir effectiveness

              If J1 > ssDep And RpL = 0 Then
                Xd = J1 - ssDep 'Xd limited to zero because of ssdep

                ' Up to 1.4 times the opening height the curb acts as a weir. Above that it acts
                ' as an orifice, with head measured to the middle of the opening.
                If J1 <= ((InTh(J) * 1.4) / InchesPerFt) Then 'condition II flow is full flow 
                  If DepInl(J) <> 0 Or InSw(J) > InSx(J) Then
                    If L1 <= (12 * SIFeetFactor) Then
                      QL = QL + (WeirCoefficient * (L1 + (1.8 * InGw(J))) * Xd ^ 1.5)
                    Else
                      QL = QL + (WeirCoefficientUS * L1 * Xd ^ 1.5) 'too big for sag opening; zero length opening
                    End If
                  Else
                    QL = QL + (WeirCoefficientUS * L1 * Xd ^ 1.5)
                  End If
                Else
                  QL = QL + (0.67 * (InTh(J) / InchesPerFt) * L1 * (2 * Gravity * (J1 -
                   (0.5 * InTh(J) / InchesPerFt))) ^ 0.5)
                End If
              End If

              If QL >= TotQ Then 'then quit
                Exit For
              End If
            Next
            J1 = J1 + ((GtW(J) / 2) * DepSlope) 'take half grate depth
            InletDepth(J, 0) = J1
            GutterDepth(J, 0) = J1 - ssDep + ((InSw(J) - InSx(J)) * InGw(J))
            G = DepSlope * InGw(J)
            CenterDepth = J1 'centerline depth
            If CenterDepth <= G Then
              InletSpread(J, 0) = J1 / DepSlope
            Else
              Ex = J1 - G
              InletSpread(J, 0) = InGw(J) + (Ex / InSx(J))
            End If 'now J1 = gutter depth
            G = InSw(J) * InGw(J)
            EdgeDepth = GutterDepth(J, 0)
            If EdgeDepth <= G Then
              GutterSpread(J, 0) = GutterDepth(J, 0) / InSw(J)
            Else
              Ex = GutterDepth(J, 0) - G
              GutterSpread(J, 0) = InGw(J) + (Ex / InSx(J))
            End If
            CapturedFlow(J, 0) = TotQ 'passed all through unit
            FlowBypass(J, 0) = 0
            If TotQ <= 0 Then 'zero all of the values if no flow
              InletDepth(J, 0) = 0
              GutterDepth(J, 0) = 0
              InletSpread(J, 0) = 0
              GutterSpread(J, 0) = 0
            End If
            Exit Select
          End If
          ' The extra curb length InL - GtL takes flow first, and the grate gets its bypass.
          If InL(J) > GtL(J) And GtL(J) > 0 Then 'Use the curb and grate of the combination unit
            InletSpreadCalc(J, TotQ) 'calculate the inlet spread
            XSp = InSx(J) + (Eo * (DepSlope - InSx(J))) 'find the average between Sx and So
            E1 = InL(J) - GtL(J)
            Q1 = TotQ
            L2 = CurbK * Q1 ^ 0.42 * InGs(J) ^ 0.3
            L2 = L2 * (1 / (NVI * XSp)) ^ 0.6
            If E1 > L2 Then L2 = E1
            E2 = 1 - ((1 - (E1 / L2)) ^ 1.8)
            Qef = Q1 * E2
            Qby = Q1 - Qef
            If Qby < 0 Then Qby = 0
            ' TotQ briefly holds the curb bypass so the grate is worked on what the curb passes
            ' on. It is set back to Q1 before GutterCalc runs below.
            TotQ = Qby
            ' The full-flow spread and depth are saved here and restored after the grate pass
            ' overwrites them.
            TD = InletSpread(J, 0)
            TI = InletDepth(J, 0)
            If TotQ > 0 Then InletSpreadCalc(J, TotQ) 'calculate the inlet spread
            Wo = GtW(J) * (1 - (Clog(J) * 0.01))
            If GtL(J) = 0 Then 'calculate the grate length
              TestNext = TotQ / (WeirCoefficientUS * (InletDepth(J, 0) ^ 1.5)) 'calculate the total flow passing over the grate
              XF = TestNext - (2 * Wo) 'calculate flow > T ft along the grate
              If XF <= 0 Then XF = 1 * SIFeetFactor
              GtL(J) = XF
            End If
            If InL(J) = 0 Then InL(J) = GtL(J)

            If GoMetric = True Then GG = 0.0828 Else GG = 0.15 'constant GG based on metric or english units
            GX = InSx(J)
            EXo = GX * GtL(J) ^ 2.3 'GG = constant; InSx = InletCross Slope; GtL = grate effective length; GutterVel = flow velocity
            EXo = 1 + (GG * GutterVel ^ 1.8 / EXo) 'find the efficiency - Biard's equation
            EXo = 1 / EXo

            CapturedFlow(J, 0) = TotQ * ((Eo * 1) + (EXo * (1 - Eo))) 'limit length to 5 ft & computer efficiency using Biard's equation, converted to Princeton equation
            If CapturedFlow(J, 0) > TotQ Then CapturedFlow(J, 0) = TotQ

            CapturedFlow(J, 0) = CapturedFlow(J, 0) + Qef
            If CapturedFlow(J, 0) > Q1 Then CapturedFlow(J, 0) = Q1
            FlowBypass(J, 0) = Q1 - CapturedFlow(J, 0) 'calculate the bypass flow
            InletSpread(J, 0) = TD
            InletDepth(J, 0) = TI
            TotQ = Q1
          Else 'Use only the Grate of the combination unit
            ' Wo holds the open grate length in this branch.
            Wo = GtL(J) * (1 - (Clog(J) * 0.01)) 'corrected area
            InletSpreadCalc(J, TotQ) 'calculate the inlet spread
            If GtL(J) = 0 Then 'calculate the grate length
              TestNext = TotQ / (WeirCoefficientUS * (InletDepth(J, 0) ^ 1.5)) 'calculate the total flow passing over the grate
              XF = TestNext - (2 * GtW(J)) 'calculate flow >T ft along the grate
              If XF <= 0 Then XF = 1 * SIFeetFactor
              Wo = XF
              GtL(J) = XF / (1 - (Clog(J) * 0.01))
            End If
            If InL(J) = 0 Then InL(J) = GtL(J)

            If GoMetric = True Then GG = 0.0828 Else GG = 0.15 'constant GG based on metric or english units
            GX = InSx(J)
            EXo = GX * Wo ^ 2.3 'gg = constant; InSx = InletCross Slope; GtL = grate effective length; GutterVel = flow velocity
            EXo = 1 + (GG * GutterVel ^ 1.8 / EXo) 'find the efficiency - Biard's equation
            EXo = 1 / EXo

            CapturedFlow(J, 0) = TotQ * ((Eo * 1) + (EXo * (1 - Eo))) 'limit length to 5 ft; compute efficiency using Biard's equation, converted to Princeton equation
            If CapturedFlow(J, 0) > TotQ Then CapturedFlow(J, 0) = TotQ
            FlowBypass(J, 0) = TotQ - CapturedFlow(J, 0)
          End If
          If TotQ > 0 Then GutterCalc(J, TotQ)
          If TotQ <= 0 Then 'zero everything if no flow
            InletDepth(J, 0) = 0
            GutterDepth(J, 0) = 0
            InletSpread(J, 0) = 0
            GutterSpread(J, 0) = 0
          End If
          Exit Select
        Case 5 'Drop Grate
          If InlSag(J) = 1 Then 'Grate SAG Inlet
            Ao = GArea(J) * (1 - (Clog(J) * 0.01)) 'corrected area
            Wo = GtW(J) * (1 - (Clog(J) * 0.01))

            InGs(J) = 0
            If Ao = 0 Then 'must get grate area to calc
              Ao = TotQ / (0.67 * (2 * Gravity * DesignD) ^ 0.5) 'in terms of 'lost ft of head

              GArea(J) = Ao / (1 - (Clog(J) * 0.01))
            End If

            D1 = (TotQ / (0.67 * Ao)) ^ 2 'depth
            D1 = D1 / (2 * Gravity)
            Tc = (0.67 * Ao * (2 * Gravity * 1 * SIFeetFactor) ^ 0.5)
            RpL = Tc / (WeirCoefficientUS * (1 * SIFeetFactor) ^ 1.5) 'I seriously doubt 1 foot depth is max on sag.
            If GtL(J) = 0 Then
              GtL(J) = (RpL - (2 * Wo)) / 2
              If GtL(J) <= 0 Then GtL(J) = 1 * SIFeetFactor
            End If
            ' A drop grate takes flow on all four sides, so the perimeter is 2 * Wo + 2 * GtL(J).
            ' The length above is halved for the same reason.
            TT2 = (TotQ / (WeirCoefficientUS * ((2 * Wo) + (2 * GtL(J))))) ^ 0.667
            If TT2 >= D1 Then D1 = TT2 'take the most depth

            InletSpread(J, 0) = D1 / DepSlope 'no added depth, grate at curbline
            If InGw(J) > GtW(J) Then
              ' Water stands on both sides, so the spread is doubled and the wider of gutter and
              ' grate is added.
              InletSpread(J, 0) = (InletSpread(J, 0) * 2) + InGw(J)
            Else
              InletSpread(J, 0) = (InletSpread(J, 0) * 2) + GtW(J)
            End If

            InletDepth(J, 0) = D1
            GutterDepth(J, 0) = D1
            GutterSpread(J, 0) = InletSpread(J, 0)
            CapturedFlow(J, 0) = TotQ 'all water assumed to flow in
            FlowBypass(J, 0) = 0
            If TotQ <= 0 Then 'zero all values so noting shows
              InletDepth(J, 0) = 0
              GutterDepth(J, 0) = 0
              InletSpread(J, 0) = 0
              GutterSpread(J, 0) = 0
            End If
            Exit Select
          Else 'Drop Grate ON GRADE
            Ao = GtL(J) * (1 - (Clog(J) * 0.01)) 'corrected area
            SpreadDrop(J, TotQ)
            If GtL(J) = 0 Then 'calculate the grate length
              TestNext = TotQ / (WeirCoefficientUS * (InletDepth(J, 0) ^ 1.5)) 'calculate the total flow passing over the grate
              XF = (TestNext - (2 * GtW(J))) * 0.5 'calculate the flow >2 T ft along the grate
              If XF <= 0 Then XF = 1 * SIFeetFactor
              Ao = XF
              GtL(J) = XF / (1 - (Clog(J) * 0.01))
            End If
            If GoMetric = True Then GG = 0.0828 Else GG = 0.15 'constant GG based on metric or english units
            If InGw(J) > GtW(J) Then
              ' With the gutter wider than the grate, a fixed 0.01 replaces Sw in the side-flow
              ' term.
              GX = 0.01
            Else
              GX = InSw(J)
            End If
            EXo = GX * Ao ^ 2.3
            EXo = 1 + (GG * GutterVel ^ 1.8 / EXo)
            EXo = 1 / EXo 'find the efficiency - Biard's equation

            CapturedFlow(J, 0) = TotQ * ((Eo * 1) + (EXo * (1 - Eo))) 'limit length to 5 ft and compute efficiency
            If GtW(J) = 0 Then CapturedFlow(J, 0) = 0 'if no grate then no flow
            If CapturedFlow(J, 0) > TotQ Then CapturedFlow(J, 0) = TotQ 'its got to peter out between 5-10 ft
            FlowBypass(J, 0) = TotQ - CapturedFlow(J, 0)
            GutterSpread(J, 0) = InletSpread(J, 0)
            GutterDepth(J, 0) = InletDepth(J, 0)
            If TotQ <= 0 Then 'zero all values if no flow is present
              InletDepth(J, 0) = 0
              GutterDepth(J, 0) = 0
              InletSpread(J, 0) = 0
              GutterSpread(J, 0) = 0
            End If
          End If
      End Select
      ' Callers read ErrorCalcStop: False after a full pass, True after any exception, which also
      ' shows a message box.
      ErrorCalcStop = False 'no error occurred
    Catch 'report error if caught
      Msg = "An error occurred during inlet calculations at Q = " & Format$(Qq, UnitFormat) &
            "(" & UnitQ & ")." &
            vbCr & "Please check inlet data for integrity."
      MessageBox.Show(Msg, "Inlet Calculation Error", MessageBoxButton.OK)
      ErrorCalcStop = True
    End Try
  End Sub 'ComputeInlet


  ''' <summary>
  ''' Sets InletSpread, InletDepth and GutterVel for flow TQ, then calls GutterCalc, which
  ''' overwrites GutterVel and sets Eo and the gutter values.
  ''' </summary>
  Sub InletSpreadCalc(ByVal J As Integer, ByVal TQ As Single)
    Dim WA, Y, QW, YG, YC, YE, A2, VerLoop As Single
    '*****COMPUTE SPREAD*******
    'SUBROUTINE TO COMPUTE THE SPREAD OF WATER ON THE STREET SURFACE FOR
    ' A STREET INLET; THE SPREAD IS COMPUTED AT THE GUTTER DEPTH PLUS THE
    'EFFECTIVE CROSS SLOPE AT THE INLET; ALL VALUES ARE COMPUTED AS INSTANTANEOUS
    'VALUES

    'NOTE: the FlowBypass(J) which is used as a part of the Inlet Length solution IS NOT
    ' included here. The amount TQ is the amount of water being
    '  considered by this sub, even if it is the bypass water from abother inlet

    WA = DepSlope * InGw(J) 'Area of spread at edge of gutter

    If GoMetric = True Then
      VerLoop = 0.0001
    Else
      VerLoop = 0.001
    End If
    ' Trial depth rises by VerLoop until pavement flow plus flow beyond the gutter reaches TQ,
    ' which is up to 50000 passes in metric. Y is set inside the loop, so it keeps the last trial
    ' depth.
    For YG = VerLoop To 5 Step VerLoop 'spread loop increment at centerline of St to receive most precision
      Y = YG
      YC = YG - WA 'coming swiftly from the middle of the street
      If YC < 0 Then 'computes volume QW
        YC = 0 'zero value below the gutter edge
        YE = 0 'Edge depth and flow
        ' Triangular channel flow Q = Kc * y^2.67 * S^0.5 / (n * Sx). The composite case subtracts
        ' the part above the gutter edge.
        QW = GutterKc * Y ^ 2.67 * InGs(J) ^ 0.5
        QW = QW / (GutterNv(J) * DepSlope) 'total flow over the pavement
      Else
        YE = GutterKc * YC ^ 2.67 * InGs(J) ^ 0.5
        YE = YE / (GutterNv(J) * InSx(J))
        QW = GutterKc * (Y ^ 2.67 - YC ^ 2.67) * InGs(J) ^ 0.5
        QW = QW / (GutterNv(J) * DepSlope)
      End If
      If QW + YE >= TQ Then Exit For
    Next
    If YC > 0 Then 'compute the spread and area
      'flooding extends over side slope
      InletSpread(J, 0) = (YC / InSx(J)) + InGw(J)
      ' Area is the triangle beyond the gutter, plus depth YC over the gutter, plus the triangle
      ' of the depression.
      A2 = YC * (InletSpread(J, 0) - InGw(J)) * 0.5 'triangular portion
      A2 = A2 + (YC * InGw(J)) 'center rectangle
      A2 = A2 + ((Y - YC) * InGw(J) * 0.5) 'upper rectangle
    Else
      'flooding does not extend over side slope {same as above}
      InletSpread(J, 0) = Y / DepSlope
      A2 = Y * InletSpread(J, 0) * 0.5 'flow area for triangular solution
    End If
    InletDepth(J, 0) = Y

    GutterVel = TQ / A2
    ' GutterCalc overwrites GutterVel and sets Eo, so callers see its values, not the velocity
    ' above.
    GutterCalc(J, TQ)

  End Sub 'SpreadCalc


  Sub GutterCalc(ByVal J As Integer, ByVal TQ As Single)
    Dim WA, Y, YG, YC, YE, A2, QL, VerLoop As Single
    WA = InSw(J) * InGw(J) 'Area of flow at inlet
    'used to find depth and width of Q at inlet
    'NOTE: Bypass flow into inlet IS included, and is different than the
    'InletSpreadCalc sub which omits bypass
    If GoMetric = True Then
      VerLoop = 0.0001
    Else
      VerLoop = 0.001
    End If
    For YG = VerLoop To 5 Step VerLoop
      Y = YG
      YC = YG - WA 'depth on pavement at gutter edge
      If YC < 0 Then 'so find volume of water in gutter...gutter depth Q
        YC = 0
        YE = 0
        QL = GutterKc * Y ^ 2.67 * InGs(J) ^ 0.5
        QL = QL / (GutterNv(J) * InSw(J)) 'note that this is SW!. the low HW
      Else 'this below, when found, goes back to InletSpreadCalc and fixes spread
        YE = GutterKc * YC ^ 2.67 * InGs(J) ^ 0.5
        YE = YE / (GutterNv(J) * InSx(J))
        QL = GutterKc * (Y ^ 2.67 - YC ^ 2.67) * InGs(J) ^ 0.5
        QL = QL / (GutterNv(J) * InSw(J)) ' again Sw (low HW)
      End If
      If QL + YE >= TQ Then
        Exit For
      End If
    Next
    ' Eo is the share of flow inside the gutter width; YE is the flow beyond it.
    Eo = QL / TQ 'efficiency of inlet

    If YC > 0 Then 'compute the gutter flow area and velocity
      GutterSpread(J, 0) = (YC / InSx(J)) + InGw(J)
      A2 = YC * (GutterSpread(J, 0) - InGw(J)) * 0.5
      A2 = A2 + (YC * InGw(J))
      A2 = A2 + ((Y - YC) * InGw(J) * 0.5)
    Else
      GutterSpread(J, 0) = Y / InSw(J)
      A2 = Y * GutterSpread(J, 0) * 0.5
    End If
    GutterDepth(J, 0) = Y
    GutterVel = TQ / A2
    ' And binds tighter than Or here, so type 2 always enters, and type 3 only when GtW(J) > 0.
    If Inltype(J) = 2 Or (Inltype(J) = 3) And GtW(J) > 0 Then
      Dim AA, BB, CC, EE, FF As Single
      AA = InSw(J) * GtW(J)
      BB = (GtW(J) ^ 2 - AA ^ 2) ^ 0.5
      CC = AA * BB * 0.5
      EE = 0
      FF = GutterDepth(J, 0) - AA
      If FF > 0 Then EE = FF * BB
      ' Eo becomes the share of flow over the grate: mean velocity times the flow area above the
      ' grate width, capped at the full flow.
      QL = (TQ / A2) * (CC + EE)
      If QL > TQ Then QL = TQ
      Eo = QL / TQ
    End If
  End Sub 'GutterCalc


  Sub SpreadDrop(ByVal J As Integer, ByVal TQ As Single)
    'THIS SUBROUTINE COMPUTES THE REQUIRED DEPTH AT THE DROP INLET
    'TO CARRY THE INCOMING FLOW

    Dim DS, Es, XY, A2, R, WP, Q2, VerLoop As Single

    If GoMetric = True Then
      VerLoop = 0.001
    Else
      VerLoop = 0.01
    End If
    'TEST DEPTHS WITH NO ERROR TOLERANCE
    For XY = VerLoop To 10 * SIFeetFactor Step VerLoop 'incremebt from zero to Depth / ten feet
      ' DS is the run per unit depth (1/Sw). The area is a trapezoid with bottom InGw(J), and Q2
      ' is Manning flow with 0.67 standing for 2/3.
      DS = 1 / InSw(J) 'longitudinal Slope
      Es = InGw(J) 'edge of street slope
      WP = Es + (2 * XY * (1 + DS ^ 2) ^ 0.5) 'perimeter of wet cross section due to spread
      A2 = (Es * XY) + (DS * XY ^ 2)
      R = A2 / WP
      Q2 = R ^ 0.67
      Q2 = Q2 * InGs(J) ^ 0.5
      Q2 = Q2 * A2
      Q2 = Q2 * ManningEquationConstant / GutterNv(J)
      If Q2 >= TQ Then Exit For ' above this, the enclosed depth on the street is valid
    Next XY

    ' Spread counts both sides of the drop inlet plus the gutter width.
    InletSpread(J, 0) = (2 * XY / InSx(J)) + InGw(J)
    InletDepth(J, 0) = XY
    GutterVel = TQ / A2
    ' Eo is the grate width over InGw(J) plus one side's run at depth XY.
    Eo = GtW(J) / (InGw(J) + (XY * DS))
  End Sub


End Module
