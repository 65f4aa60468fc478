' Computes the hydraulics of one culvert barrel, the one selected by the shared index CulvNo, for
' circular, box, arch, elliptical, embedded-circular and open-bottom shapes, and also estimates
' outlet scour. ComputeCulv drives the work. It clears the result arrays, runs the shape's
' normal-depth search, sets the outlet grade from StartHG, finds critical depth, and runs an
' outlet-control march that solves an energy balance for the inlet grade. It then computes
' inlet-control headwater and decides which control governs. Module fields such as T, Tcr, Fin,
' Stp, TLess, D13, D14, D22, HrUp, HrDn, Wp, HcOvrD and the Embed values carry results between
' these routines, so the order of calls matters. ComputeScour's cohesive branch reads the outlet
' area and velocity that ComputeCulv left for the same culvert.
Imports System.Windows

Module CulvMod
    ''' <summary>
    ''' Check holds the conveyance target Q·n/(ManningEquationConstant·√slope), which the
    ''' normal-depth searches compare A·R^0.667 against. Wp is the wetted perimeter written by the
    ''' box, arch and supercritical routines just before they divide an area by it. Its value only
    ''' means something right after the statement that set it.
    ''' </summary>
    Private Ho, Check, Wp As Single
    ''' <summary>
    ''' T is the shared scan variable. In the circular routines it is a central angle in radians
    ''' between about 0 and 2π; in the box, arch and elliptical routines it is a depth. Several
    ''' routines use it as a For counter or overwrite it, so no routine can rely on it keeping a
    ''' value across calls.
    ''' </summary>
    Private T As Double
    ''' <summary>
    ''' HalfArea and HalfWP are set in ComputeCulv only for shapes 2, 3 and 4. They describe half of
    ''' an ellipse with width PSpan and height 2×PRise, so the arch routines can remove the part
    ''' below the springline. HcOvrD is critical specific energy divided by PRise and feeds the
    ''' unsubmerged inlet equation. QBC is the squared flow per unit span for boxes.
    ''' </summary>
    Private HalfArea, HalfWP, HcOvrD, QBC As Single
    Private Ndas As Integer
    Private HrUp, HrDn As Single
    ''' <summary>
    ''' Fin marks the second pass of an iterative search. It is 0 while the range is still being
    ''' scanned and 1 once the scan is done and the best candidate TLess is re-checked against the
    ''' tolerance. A failed re-check switches the barrel to full flow.
    ''' </summary>
    Private Fin As Integer
    ''' <summary>
    ''' Tcr is where the upstream scans start and the value passed to SuperCrit: a critical angle
    ''' for circular pipes and a critical depth for boxes and arches. Tx is the half-width of the
    ''' water-surface chord in the circular geometry, and Fee holds Q²/g during EllipCalc.
    ''' </summary>
    Private QNb, Fee, Tcr, Tx, r As Single
    ''' <summary>
    ''' GetCircEmbedProp writes all of these for one depth measured from the bottom of the full
    ''' circle. EmbedArea and the two wetted perimeters describe the open section above the bed,
    ''' EmbedDepth is the bed thickness PSpan − PRise, and AreaOfEmbed is the circular segment the
    ''' bed fills. Readers must call it, directly or through GetCompNv, before reading them.
    ''' </summary>
    Private EmbedArea, EmbedDepth, EmbedWpSide, EmbedWpBot, AreaOfEmbed As Single 'Properties for embedded circular culverts
    ''' <summary>
    ''' Stp is 1 when the barrel is treated as flowing full. The iterations then take the
    ''' energy-balance grade D22 once, instead of scanning angles or depths, and test it against the
    ''' crown.
    ''' </summary>
    Private Stp As Integer
    ''' <summary>
    ''' D22 is the upstream grade given by the energy balance for the current trial. D13 is the gap
    ''' between D22 and the trial grade, D14 the smallest gap seen so far, and TLess the angle or
    ''' depth that produced it. Each search resets these before it starts.
    ''' </summary>
    Private TLess, D14, D13, D22 As Single 'Search state for the iterative depth solutions
    ''' <summary>
    ''' Turns a CuShape index into a display name. The numbering 0–7 here is the same one every
    ''' Select Case on CuShape in this module uses; any other index returns an empty string.
    ''' </summary>
    Public Function GetCulvShape(C As Integer) As String
        'Returns the culvert shape based on the index
        Dim culvShape As String = ""
        Select Case C
            Case 0
                culvShape = "Circular"
            Case 1
                culvShape = "Rectangular"
            Case 2
                culvShape = "Arch Pipe"
            Case 3
                culvShape = "Arch"
            Case 4
                culvShape = "Arch - Open Bottom"
            Case 5
                culvShape = "Elliptical"
            Case 6
                culvShape = "Circ - Embedded"
            Case 7
                culvShape = "Rect - Open Bottom"
        End Select

        Return culvShape
    End Function
    ''' <summary>
    ''' Turns an InlEdge index 0–3 into a display name. The same indices choose the junction loss
    ''' and the inlet-control coefficient sets in ComputeCulv. Other indices return an empty string.
    ''' </summary>
    Public Function GetInletEdge(C As Integer) As String
        'Returns the inlet edge type based on the index
        Dim edgeType As String = ""
        Select Case C
            Case 0
                edgeType = "Projecting"
            Case 1
                edgeType = "Square Edge/ Hdwall"
            Case 2
                edgeType = "Mitered to Slope"
            Case 3
                edgeType = "Beveled"
        End Select
        Return edgeType
    End Function

    ''' <summary>
    ''' Turns a CulvMat index 0–5 into a display name. In ComputeCulv only 1 and 2, the corrugated
    ''' metals, get their own circular-pipe inlet coefficients for projecting and square-edged
    ''' inlets; every other material shares one set.
    ''' </summary>
    Public Function GetCulvMaterial(C As Integer) As String
        'Returns the culvert material as a string
        Dim culvMat As String = ""
        Select Case C
            Case 0
                culvMat = "Concrete"
            Case 1
                culvMat = "Corrugated Steel"
            Case 2
                culvMat = "Corrugated Aluminum"
            Case 3
                culvMat = "PVC"
            Case 4
                culvMat = "HDPE"
            Case 5
                culvMat = "Corrugated Poly"
        End Select
        Return culvMat
    End Function

    ''' <summary>
    ''' Sets the shared JunctionLossCoefficient for the current CulvNo. Only a projecting inlet
    ''' depends on shape: arches 2–4 get 0.9, and shapes 0, 1, 5, 6 and 7 get 0.5. An edge or shape
    ''' index outside these cases leaves the previous coefficient in place. ComputeCulv reads the
    ''' coefficient without setting it, so it uses whatever is stored when it runs.
    ''' </summary>
    Public Sub ComputeJunctionLoss()
        'Gets the junction loss coefficient for a given culvert
        Select Case InlEdge(CulvNo)
            Case 0 'Projecting
                Select Case CuShape(CulvNo)
                    Case 2 'Arch pipe
                        JunctionLossCoefficient = 0.9
                    Case 3
                        JunctionLossCoefficient = 0.9
                    Case 4
                        JunctionLossCoefficient = 0.9
                    Case 0 'Round Pipe
                        JunctionLossCoefficient = 0.5
                    Case 1 'Box
                        JunctionLossCoefficient = 0.5
                    Case 7 'Box open bottom
                        JunctionLossCoefficient = 0.5
                    Case 5
                        JunctionLossCoefficient = 0.5
                    Case 6
                        JunctionLossCoefficient = 0.5
                End Select
            Case 1 'Square Edge
                JunctionLossCoefficient = 0.5
            Case 2 'Mitered to Slope
                JunctionLossCoefficient = 0.7
            Case 3 'Beveled
                JunctionLossCoefficient = 0.2
        End Select
    End Sub
    ''' <summary>
    ''' Cohesionless soils scale each dimension from the dimensionless discharge Q/(√g·dc^2.5),
    ''' where dc is the barrel's full-flow area divided by its perimeter. Cohesive soils scale from
    ''' the outlet velocity instead. In both branches GetScourCh and GetScourCs supply the drop and
    ''' slope factors, and the hole sits at 40% of its length. The cohesive branch reads AreaDown
    ''' and VelocityDown, so ComputeCulv must have run for this CulvNo first.
    ''' </summary>
    Public Sub ComputeScour(Q As Single)
        'Computes the scour hole depth, width, length, location and volume at the outlet
        'Q - Total discharge
        'ScourSoilType = 0 for cohesionless soils, otherwise cohesive soils
        Dim Depth, Width, Leng, VolS As Single
        ' Nvc is fixed at 30, so the factor (Nvc/316)^A is a constant for each dimension. For
        ' depth, A = 0.06 gives about 0.868.
        Dim Nvc As Integer = 30
        Dim dc As Single
        Dim e, Z, ch, v, A, x, y, cs, sov_ch As Single

        If ScourSoilType(CulvNo) = 0 Then
            'Cohesionless soils
            Dim Area As Single = 0.0
            Dim Wp As Single = 0.0
            'Characteristic depth from the culvert geometry
            Select Case CuShape(CulvNo)
                ' Every case gives area divided by perimeter of the full barrel. A circle's is
                ' rise/4, and a 4 by 6 box gives 24/20 = 1.2.
                Case 0
                    dc = PRise(CulvNo) * 0.25
                Case 1, 7
                    Area = PRise(CulvNo) * PSpan(CulvNo)
                    Wp = PRise(CulvNo) * 2 + PSpan(CulvNo) * 2
                    dc = Area / Wp
                Case 2, 3, 4
                    Area = Math.PI / 4 * PRise(CulvNo) * PSpan(CulvNo)
                    Wp = Math.PI * (PSpan(CulvNo) + PRise(CulvNo) * 2) * 0.5 * 0.5
                    dc = Area / Wp
                Case 5
                    Area = Math.PI / 4 * PRise(CulvNo) * PSpan(CulvNo)
                    Wp = Math.PI * (PRise(CulvNo) + PSpan(CulvNo)) / 2
                    dc = Area / Wp
                Case 6
                    ' GetCircEmbedProp gets the full diameter here, so the area and perimeters are
                    ' those of the whole open section above the bed. The call also overwrites the
                    ' shared Embed fields.
                    GetCircEmbedProp(PSpan(CulvNo))
                    Area = EmbedArea
                    Wp = EmbedWpBot + EmbedWpSide
                    dc = Area / Wp
            End Select

            Dim type_ As String = "Depth"

            'Get the variables
            ch = GetScourCh(type_)
            cs = GetScourCs(type_)

            'Parameters
            v = 2.27
            ' Worked case: with Gravity 32.2, dc = 1 and Q = 100, Q/(√g·dc^2.5) is about 17.6.
            ' Raised to x = 0.39 this gives about 3.06, before the coefficient and soil factors
            ' multiply in.
            x = 0.39
            A = 0.06

            ' The coefficient v is divided by the cube root of ScourStdDev, so a larger grain-size
            ' spread gives a smaller hole. The slope factor cs and the drop factor ch then
            ' multiply in.
            Depth = cs * ch * (v / (ScourStdDev(CulvNo) ^ 0.333))
            Depth = Depth * (Q / (Gravity ^ 0.5 * dc ^ 2.5)) ^ x
            Depth = Depth * ((Nvc / 316) ^ A)
            ' The equation yields depth as a multiple of dc, so the result is scaled back to
            ' length here. Width and length follow the same pattern below.
            ScourDepth(CulvNo) = Depth * dc

            type_ = "Width"
            'Get the variables
            ch = GetScourCh(type_)
            cs = GetScourCs(type_)

            'Parameters
            v = 6.94
            x = 0.53
            A = 0.08

            Width = cs * ch * (v / (ScourStdDev(CulvNo) ^ 0.333))
            Width = Width * (Q / (Gravity ^ 0.5 * dc ^ 2.5)) ^ x
            Width = Width * ((Nvc / 316) ^ A)
            ScourWidth(CulvNo) = Width * dc

            type_ = "Length"
            'Get the variables
            ch = GetScourCh(type_)
            cs = GetScourCs(type_)

            'Parameters
            v = 17.1
            x = 0.47
            A = 0.1

            Leng = cs * ch * (v / (ScourStdDev(CulvNo) ^ 0.333))
            Leng = Leng * (Q / (Gravity ^ 0.5 * dc ^ 2.5)) ^ x
            Leng = Leng * ((Nvc / 316) ^ A)
            ScourLength(CulvNo) = Leng * dc

            ScourLoc(CulvNo) = ScourLength(CulvNo) * 0.4

            type_ = "Vol"
            'Get the variables
            ch = GetScourCh(type_)
            cs = GetScourCs(type_)

            'Parameters
            v = 127.08
            x = 1.24
            A = 0.18

            VolS = cs * ch * (v / (ScourStdDev(CulvNo) ^ 0.333))
            VolS = VolS * (Q / (Gravity ^ 0.5 * dc ^ 2.5)) ^ x
            VolS = VolS * ((Nvc / 316) ^ A)
            ' Volume comes out as a multiple of dc cubed, so it is scaled by dc^3 rather than dc.
            ScourVol(CulvNo) = VolS * dc ^ 3
        Else
            'Cohesive soils
            Dim sov, vmax_ch, vel As Single
            ' The two unit-dependent constants switch with GoMetric, so the same coefficient sets
            ' below apply in either unit system.
            If GoMetric Then
                sov_ch = 8630
                vmax_ch = 1000
            Else
                sov_ch = 180
                vmax_ch = 1.94
            End If
            'Get hydraulic properties
            sov = PRise(CulvNo)
            ' Circular culverts are scaled by the rise (sov). Every other shape is scaled by e,
            ' the square root of half the outlet flow area that ComputeCulv left in AreaDown.
            e = (AreaDown(CulvNo) / 2) ^ 0.5
            vel = VelocityDown(CulvNo)

            ' The angle grows by 1.73 degrees per unit of ScourPI: a value of 10 gives 47.3
            ' degrees before the conversion to radians.
            Dim sav As Single = 30.0 + 1.73 * ScourPI(CulvNo) 'In degrees
            sav = sav * Math.PI / 180 'Convert to radians
            ' y combines ScourShear with the unit constant, scaled by 0.001 and by the tangent of
            ' that angle. It divides the velocity term in each equation below, so stronger soil
            ' gives smaller dimensions.
            y = 0.001 * (ScourShear(CulvNo) + sov_ch)
            y *= Math.Tan(sav)

            Dim type_ As String = "Depth"
            'Get the variables
            ch = GetScourCh(type_)
            cs = GetScourCs(type_)
            v = 0.86
            x = 0.18
            A = 0.1
            Z = 1.37
            ' Circular barrels use coefficient v with scale sov; other shapes use Z with scale e.
            ' The factor (30/316)^A is the same fixed Nvc factor used in the cohesionless branch.
            If CuShape(CulvNo) = 0 Then
                Depth = cs * ch * v * (vmax_ch * vel ^ 2 / y) ^ x
                Depth = Depth * (30 / 316) ^ A
                ScourDepth(CulvNo) = Depth * sov
            Else
                Depth = cs * ch * Z * (vmax_ch * vel ^ 2 / y) ^ x
                Depth = Depth * (30 / 316) ^ A
                ScourDepth(CulvNo) = Depth * e
            End If

            type_ = "Width"
            'Get the variables
            ch = GetScourCh(type_)
            cs = GetScourCs(type_)
            v = 3.55
            x = 0.17
            A = 0.07
            Z = 5.63
            If CuShape(CulvNo) = 0 Then
                Width = cs * ch * v * (vmax_ch * vel ^ 2 / y) ^ x
                Width = Width * (30 / 316) ^ A
                ScourWidth(CulvNo) = Width * sov
            Else
                Width = cs * ch * Z * (vmax_ch * vel ^ 2 / y) ^ x
                Width = Width * (30 / 316) ^ A
                ScourWidth(CulvNo) = Width * e
            End If

            type_ = "Length"
            'Get the variables
            ch = GetScourCh(type_)
            cs = GetScourCs(type_)
            v = 2.82
            x = 0.33
            A = 0.09
            Z = 4.48
            If CuShape(CulvNo) = 0 Then
                Leng = cs * ch * v * (vmax_ch * vel ^ 2 / y) ^ x
                Leng = Leng * (30 / 316) ^ A
                ScourLength(CulvNo) = Leng * sov
            Else
                Leng = cs * ch * Z * (vmax_ch * vel ^ 2 / y) ^ x
                Leng = Leng * (30 / 316) ^ A
                ScourLength(CulvNo) = Leng * e
            End If
            ScourLoc(CulvNo) = ScourLength(CulvNo) * 0.4

            type_ = "Vol"
            'Get the variables
            ch = GetScourCh(type_)
            cs = GetScourCs(type_)
            v = 0.62
            x = 0.93
            A = 0.23
            Z = 2.48
            If CuShape(CulvNo) = 0 Then
                VolS = cs * ch * v * (vmax_ch * vel ^ 2 / y) ^ x
                VolS = VolS * (30 / 316) ^ A
                ScourVol(CulvNo) = VolS * sov ^ 3
            Else
                VolS = cs * ch * Z * (vmax_ch * vel ^ 2 / y) ^ x
                VolS = VolS * (30 / 316) ^ A
                ScourVol(CulvNo) = VolS * e ^ 3
            End If
        End If

    End Sub
    ''' <summary>
    ''' Interpolates linearly between table points over Cr, the slope in percent. For depth, Cr =
    ''' 3.5 falls in the 2–5 row, so Cs = 1.03 + 1.5 × 0.05 / 3 = 1.055; slopes above 7 stay at 1.12
    ''' and adverse slopes at 1. Width, length and volume rise from 1 at zero slope to an end value
    ''' at 2% and return that end value for every other Cr.
    ''' </summary>
    Public Function GetScourCs(dimension As String) As Single
        'Gets Cs in the scour equations
        'Cs is a function of Cr, the culvert slope in percent
        Dim x1, xSpan, c1, c2 As Single
        Dim Cs As Single = 1.0
        ' SLInv is read here, not computed, so it must already hold this culvert's slope from
        ' ComputeCulv or a normal-depth routine.
        Dim Cr As Single = SLInv(CulvNo) * 100
        Select Case dimension
            Case "Depth"
                ' Select Case takes the first matching range, so a boundary value such as Cr = 2
                ' uses the 0–2 row. Both rows give 1.03 there, so the curve is continuous.
                Select Case Cr
                    Case 0 To 2 '0% to 2%
                        x1 = 0
                        xSpan = 2
                        c1 = 1
                        c2 = 1.03
                    Case 2 To 5 '2% to 5%
                        x1 = 2
                        xSpan = 3
                        c1 = 1.03
                        c2 = 1.08
                    Case 5 To 7 '5% to 7%
                        x1 = 5
                        xSpan = 2
                        c1 = 1.08
                        c2 = 1.12
                    Case Is > 7 '7% or greater
                        x1 = Cr
                        xSpan = 1
                        c1 = 1.12
                        c2 = 1.12
                    Case Is < 0 'Adverse slope
                        x1 = Cr
                        xSpan = 1
                        c1 = 1
                        c2 = 1
                End Select
                ' In the two open-ended rows x1 equals Cr, so this formula returns c1 unchanged.
                Cs = (Cr - x1) * (c2 - c1) / xSpan + c1
            Case "Width"
                Select Case Cr
                    Case 0 To 2 '0% to 2%
                        x1 = 0
                        xSpan = 2
                        c1 = 1
                        c2 = 1.28
                        Cs = (Cr - x1) * (c2 - c1) / xSpan + c1
                    Case Else
                        Cs = 1.28
                End Select
            Case "Length"
                Select Case Cr
                    Case 0 To 2 '0% to 2%
                        x1 = 0
                        xSpan = 2
                        c1 = 1
                        c2 = 1.17
                        Cs = (Cr - x1) * (c2 - c1) / xSpan + c1
                    Case Else
                        Cs = 1.17
                End Select
            Case "Vol"
                Select Case Cr
                    Case 0 To 2 '0% to 2%
                        x1 = 0
                        xSpan = 2
                        c1 = 1
                        c2 = 1.3
                        Cs = (Cr - x1) * (c2 - c1) / xSpan + c1
                    Case Else
                        Cs = 1.3
                End Select
        End Select
        Return Cs
    End Function
    ''' <summary>
    ''' Interpolates the same way as GetScourCs, but over Dp, the outlet drop measured in culvert
    ''' rises. For depth, a drop of 3 with rise 2 gives Dp = 1.5, so ch = 1.22 + 0.5 × 0.04 = 1.24.
    ''' The length factor instead falls from 1 at no drop to 0.73 at one rise and stays there.
    ''' </summary>
    Public Function GetScourCh(dimension As String) As Single
        'Ch is a function of Dp, the drop height at the outlet relative to the culvert rise
        Dim x1, xSpan, c1, c2 As Single
        Dim ch As Single
        Dim Dp As Single = ScourDropHt(CulvNo) / PRise(CulvNo)
        ' Clamping to 0–4 keeps every Dp inside a table row, so x1, xSpan, c1 and c2 are always
        ' set before the interpolation line uses them.
        If Dp < 0 Then Dp = 0
        If Dp > 4 Then Dp = 4
        ch = 1.0
        Select Case dimension
            Case "Depth"
                Select Case Dp
                    Case 0 To 1 '0 to 1 d
                        x1 = 0
                        xSpan = 1
                        c1 = 1
                        c2 = 1.22
                    Case 1 To 2 '1 to 2 d
                        x1 = 1
                        xSpan = 1
                        c1 = 1.22
                        c2 = 1.26
                    Case 2 To 4 '2 to 4 d
                        x1 = 2
                        xSpan = 2
                        c1 = 1.26
                        c2 = 1.34
                End Select
                ch = (Dp - x1) * (c2 - c1) / xSpan + c1
            Case "Width"
                Select Case Dp
                    Case 0 To 1 '0 to 1 d
                        x1 = 0
                        xSpan = 1
                        c1 = 1
                        c2 = 1.51
                    Case 1 To 2 '1 to 2 d
                        x1 = 1
                        xSpan = 1
                        c1 = 1.51
                        c2 = 1.54
                    Case 2 To 4 '2 to 4 d
                        x1 = 2
                        xSpan = 2
                        c1 = 1.54
                        c2 = 1.66
                End Select
                ch = (Dp - x1) * (c2 - c1) / xSpan + c1
            Case "Length"
                Select Case Dp
                    Case 0 To 1 '0 to 1 d
                        x1 = 0
                        xSpan = 1
                        c1 = 1
                        c2 = 0.73
                        ch = (Dp - x1) * (c2 - c1) / xSpan + c1
                    Case Else '1 or greater
                        ch = 0.73
                End Select
            Case "Vol"
                Select Case Dp
                    Case 0 To 1 '0 to 1 d
                        x1 = 0
                        xSpan = 1
                        c1 = 1
                        c2 = 1.28
                    Case 1 To 2 '1 to 2 d
                        x1 = 1
                        xSpan = 1
                        c1 = 1.28
                        c2 = 1.47
                    Case 2 To 4 '2 to 4 d
                        x1 = 2
                        xSpan = 2
                        c1 = 1.47
                        c2 = 1.55
                End Select
                ch = (Dp - x1) * (c2 - c1) / xSpan + c1
        End Select
        Return ch
    End Function
    Public Sub ComputeCulv()
        'Computes the hydraulics of the current culvert under inlet and outlet control
        Dim L1 As Single
        Dim S, ShellA, TCrown As Single
        ' S0 is the largest gap between the trial inlet grade and D22 that the circular re-check
        ' pass will accept.
        Dim S0 As Single = 0.05

        ' Clearing every output first means a culvert that stops part way, or takes a branch that
        ' skips some outputs, reports zeros rather than the previous culvert's values.
        ChannelHgl(CulvNo) = 0
        ChannelVelocity(CulvNo) = 0
        HglDown(CulvNo) = 0
        HglUp(CulvNo) = 0
        VelocityHeadDown(CulvNo) = 0
        VelocityHeadUp(CulvNo) = 0
        HglJunction(CulvNo) = 0
        ChannelEgl(CulvNo) = 0
        EglDown(CulvNo) = 0
        EglUp(CulvNo) = 0
        EglJunction(CulvNo) = 0
        EnergySlopeDown(CulvNo) = 0
        EnergySlopeUp(CulvNo) = 0
        AreaDown(CulvNo) = 0
        AreaUp(CulvNo) = 0
        Froude(CulvNo) = 0
        DepthDown(CulvNo) = 0
        DepthUp(CulvNo) = 0
        CritDepth(CulvNo) = 0
        NDepth(CulvNo) = 0
        InletControl(CulvNo) = 0
        InlControl(CulvNo) = False
        HglJunction2(CulvNo) = 0
        HglJunction1(CulvNo) = 0
        JumpLocation(CulvNo) = 0
        JmpLen(CulvNo) = 0
        Jump(CulvNo) = False

        'Compute outlet rating
        Try
10:         HcOvrD = 0
            Dim Ja, HG_HIn, Y, SAvg As Single
            Dim ks As Single = 0
            HglJunction2(CulvNo) = 0
            HglJunction1(CulvNo) = 0
            VelocityHeadJunction2(CulvNo) = 0
            VelocityHeadJunction1(CulvNo) = 0
            JumpLocation(CulvNo) = 0
            JmpLen(CulvNo) = 0
            Jump(CulvNo) = False
            Ho = 1000000
            ' Only the arch routines read HalfArea and HalfWP, so for other shapes these fields
            ' keep earlier values that nothing here uses.
            If CuShape(CulvNo) = 2 Or CuShape(CulvNo) = 3 Or CuShape(CulvNo) = 4 Then
                HalfArea = Math.PI * PSpan(CulvNo) * PRise(CulvNo) * 2 * 0.25 * 0.5
                HalfWP = Math.PI * (PSpan(CulvNo) + PRise(CulvNo) * 2) * 0.5 * 0.5
            End If
            ' FindNormal is True only while the shape's normal-depth routine runs.
            FindNormal = True
            EmbedDepth = 0
            EmbedArea = 0
            ' Each routine stores NDepth. NormalDepth, NormalDepthCirEmbed, NormalDepthBox and
            ' NormalDepthBoxEmbed also recompute SLInv and return the full rise on a flat or
            ' adverse slope. NormalDepthEllip and NormalDepthArch read SLInv as it already stands.
            Select Case CuShape(CulvNo)
                Case 0
                    Call NormalDepth() 'find N (normal depth) for round pipes
                Case 5
                    Call NormalDepthEllip() 'find N (normal depth) for elliptical pipes
                Case 1
                    Call NormalDepthBox() 'find N (normal depth) for box culverts
                Case 2, 3, 4
                    Call NormalDepthArch()
                Case 6
                    Call NormalDepthCirEmbed()
                Case 7
                    Call NormalDepthBoxEmbed()
            End Select
            FindNormal = False

            'Starting hydraulic grade at the culvert outlet
            Select Case StartHG(CulvNo)
                ' For shape 6, EmbedDepth is nonzero here only if NormalDepthCirEmbed reached
                ' GetCompNv, which sets it through GetCircEmbedProp. On a flat or adverse slope it
                ' is still zero from the reset above.
                Case "Crown"
                    HglDown(CulvNo) = InvD(CulvNo) + EmbedDepth + PRise(CulvNo)
                Case "Normal Depth"
                    Select Case CuShape(CulvNo)
                        Case 6
                            HglDown(CulvNo) = InvD(CulvNo) + EmbedDepth + NDepth(CulvNo)
                        Case Else
                            HglDown(CulvNo) = InvD(CulvNo) + NDepth(CulvNo)
                    End Select

                Case "Critical Depth"
                    ' These two options need critical depth, so the grade stays at zero here and
                    ' is filled in by the shape blocks below.
                    HglDown(CulvNo) = 0
                Case "(dc+D)/2"
                    HglDown(CulvNo) = 0
                Case "Known Elevation"
                    HglDown(CulvNo) = KnownElev(CulvNo)
                Case Else
                    If StartHG(CulvNo).StartsWith("Channel") Then
                        ' The last two characters of the option are read as the channel number:
                        ' "Channel 12" gives 12, and "Channel 3" gives " 3", which Val reads as 3.
                        ' GetHgDn then returns the water surface at which that channel carries the
                        ' total flow.
                        ZCoord = CInt(Val(Right(StartHG(CulvNo), 2)))
                        HglDown(CulvNo) = GetHgDn(ZCoord)
                    End If
            End Select

            ' Compute Critical Depth
            Select Case CuShape(CulvNo)
                ' Circular pipes do nothing in this Select; they reach CriticalDepth after it.
                Case 0 'Round pipes are handled below
                Case 5 'Elliptical pipes
                    Call EllipCalc()
                Case 1, 7 'Box culverts
                    QBC = (ChannelFlow(CulvNo) / PSpan(CulvNo)) ^ 2
                    ' Here the critical depth is (q²/g)^(1/3), capped at the rise. Example with
                    ' Gravity 32.2: Q = 100 and span 5 give q² = 400 and a depth of 2.32.
                    CritDepth(CulvNo) = (QBC / Gravity) ^ 0.333
                    If CritDepth(CulvNo) > PRise(CulvNo) Then CritDepth(CulvNo) = PRise(CulvNo)
                    ' HcOvrD is critical specific energy over rise. Continuing the example above:
                    ' V = 100/(5 × 2.32) = 8.62, its velocity head is about 1.15, and with rise 4
                    ' the ratio is (2.32 + 1.15)/4 ≈ 0.87.
                    HcOvrD = ((ChannelFlow(CulvNo) / (PSpan(CulvNo) * CritDepth(CulvNo))) ^ 2 / (2 * Gravity))
                    HcOvrD = (HcOvrD + CritDepth(CulvNo)) / PRise(CulvNo)
                    Ndas = 0

                    ' The option sets the grade first; the floor two lines down then keeps every
                    ' start at or above critical depth. A low tailwater or channel elevation
                    ' therefore cannot start the march below critical.
                    If StartHG(CulvNo) = "Critical Depth" Then HglDown(CulvNo) = InvD(CulvNo) + CritDepth(CulvNo)
                    If StartHG(CulvNo) = "(dc+D)/2" Then HglDown(CulvNo) = InvD(CulvNo) + (CritDepth(CulvNo) + PRise(CulvNo)) / 2.0#
                    If HglDown(CulvNo) < InvD(CulvNo) + CritDepth(CulvNo) Then HglDown(CulvNo) = InvD(CulvNo) + CritDepth(CulvNo)
                    Call BoxCalc()
                Case 2, 3, 4
                    Call CriticalArch()
                    If StartHG(CulvNo) = "Critical Depth" Then HglDown(CulvNo) = InvD(CulvNo) + CritDepth(CulvNo)
                    If StartHG(CulvNo) = "(dc+D)/2" Then HglDown(CulvNo) = InvD(CulvNo) + (CritDepth(CulvNo) + PRise(CulvNo)) / 2.0#
                    If HglDown(CulvNo) < InvD(CulvNo) + CritDepth(CulvNo) Then HglDown(CulvNo) = InvD(CulvNo) + CritDepth(CulvNo)
                    ' ArchCalc, like BoxCalc, EllipCalc and CircEmbedCalc, fills the outlet and
                    ' upstream grades, areas, velocities and friction slopes for its shape. That
                    ' is why the circular block below is skipped for them.
                    Call ArchCalc()
                Case 6
                    ' For embedded pipes PSpan is the pipe diameter and PRise the clear height
                    ' above the bed, so the bed depth is their difference: a diameter of 6 with
                    ' 4.5 clear gives 1.5. CriticalDepthCirEmbed sets the same EmbedDepth and
                    ' subtracts it.
                    EmbedDepth = PSpan(CulvNo) - PRise(CulvNo)
                    ' Sets CritDepth and Tcr, and through GetCircEmbedProp also AreaOfEmbed, which
                    ' the inlet-control area L1 subtracts later.
                    Call CriticalDepthCirEmbed()

                    If StartHG(CulvNo) = "Critical Depth" Then HglDown(CulvNo) = InvD(CulvNo) + EmbedDepth + CritDepth(CulvNo)
                    If StartHG(CulvNo) = "(dc+D)/2" Then HglDown(CulvNo) = InvD(CulvNo) + EmbedDepth + (CritDepth(CulvNo) + PRise(CulvNo)) / 2.0#
                    If HglDown(CulvNo) < InvD(CulvNo) + EmbedDepth + CritDepth(CulvNo) Then HglDown(CulvNo) = InvD(CulvNo) + EmbedDepth + CritDepth(CulvNo)

                    Call CircEmbedCalc()
            End Select

            ' For other shapes this jumps past the circular outlet iteration. At label 429 the
            ' DepthUp left by the shape's routine is capped at the rise before inlet control.
            If CuShape(CulvNo) <> 0 Then GoTo 429
            ' CriticalDepth leaves the critical central angle in Tcr, and the upstream scan below
            ' starts from it.
            Call CriticalDepth()
            If StartHG(CulvNo) = "Critical Depth" Then HglDown(CulvNo) = InvD(CulvNo) + CritDepth(CulvNo)
            If StartHG(CulvNo) = "(dc+D)/2" Then HglDown(CulvNo) = InvD(CulvNo) + (CritDepth(CulvNo) + PRise(CulvNo)) / 2.0#
            If HglDown(CulvNo) < InvD(CulvNo) + CritDepth(CulvNo) Then HglDown(CulvNo) = InvD(CulvNo) + CritDepth(CulvNo)

            'Get area and energy slope at the outlet
325:        ShellA = (HglDown(CulvNo) - InvD(CulvNo))

            ' A depth at or above the rise is full flow; 0.78525 × rise² is the circle's area with
            ' π/4 rounded.
            If ShellA >= PRise(CulvNo) Then
                AreaDown(CulvNo) = PRise(CulvNo) * PRise(CulvNo) * 0.78525
                TCrown = Math.PI * 2.0# 'Top angle for filled pipe
            Else
                ' S is the distance from the pipe centre down to the water surface, and it is
                ' negative when the water is above the centre. Example: rise 4 and depth 1 give S
                ' = 1, Tx = √3 ≈ 1.732, angle 2·atan(1.732) ≈ 2.094 rad, and area 2 × (2.094 −
                ' 0.866) ≈ 2.46.
                S = PRise(CulvNo) * 0.5 - ShellA
                Tx = ((PRise(CulvNo) * 0.5) ^ 2 - S * S) ^ 0.5
                ' Splitting on the sign of S keeps the Atan argument finite. At S = 0 the angle is
                ' exactly π, the half-full pipe, and above the centre the extra angle is added to
                ' π.
                Select Case S
                    Case 0
                        TCrown = Math.PI
                    Case Is < 0
                        S *= -1
                        TCrown = Math.PI + 2 * Math.Atan(S / Tx)
                    Case Else
                        TCrown = 2 * Math.Atan(Tx / S)
                End Select
                AreaDown(CulvNo) = PRise(CulvNo) * PRise(CulvNo) * 0.125 * (TCrown - Math.Sin(TCrown))
            End If

            ' This is the hydraulic radius of the circular segment, (D/4)(1 − sinθ/θ), which
            ' reaches D/4 when θ = 2π.
            HrDn = (PRise(CulvNo) * 0.25 * (1 - (Math.Sin(TCrown) / TCrown)))
            VelocityDown(CulvNo) = ChannelFlow(CulvNo) / AreaDown(CulvNo)
            ' Manning friction slope, (Q·n/(k·A·R^0.667)), which the next line squares.
            EnergySlopeDown(CulvNo) = (ChannelFlow(CulvNo) * CulvertManningN(CulvNo) / (ManningEquationConstant * AreaDown(CulvNo) * HrDn ^ 0.667))
            EnergySlopeDown(CulvNo) = EnergySlopeDown(CulvNo) * EnergySlopeDown(CulvNo)
            VelocityHeadDown(CulvNo) = VelocityDown(CulvNo) * VelocityDown(CulvNo) / (2 * Gravity)
            DepthDown(CulvNo) = HglDown(CulvNo) - InvD(CulvNo)
            If DepthDown(CulvNo) > PRise(CulvNo) Then DepthDown(CulvNo) = PRise(CulvNo)

            ' An outlet grade at or above the upstream crown makes the whole barrel full, so the
            ' angle is set to a full circle.
            If HglDown(CulvNo) >= PRise(CulvNo) + InvU(CulvNo) Then TCrown = Math.PI * 2.0# 'If filled pipe

            Fin = 0
            TLess = 0
            D14 = 10000000.0#
            ' Stp = 1 makes the loop below evaluate the full-pipe case once and take D22 as the
            ' inlet grade. Otherwise the scan starts from the critical angle.
            If HglDown(CulvNo) >= PRise(CulvNo) + InvU(CulvNo) Then Stp = 1 Else Stp = 0
            If HglDown(CulvNo) >= PRise(CulvNo) + InvU(CulvNo) Then GoTo 365
            TCrown = Tcr
            ' Control reaches TestAngle first, which jumps to NextAngle, so the first angle tried
            ' is Tcr + 0.01 rather than Tcr itself.
            GoTo TestAngle
' Each trial angle becomes a depth and an inlet grade. Area, velocity head and friction slope at
' the inlet end are then computed for it and fed to the energy balance.
NextAngle:  TCrown = TCrown + 0.01
355:        ShellA = PRise(CulvNo) * 0.5 * (1.0# - Math.Cos(TCrown * 0.5))
            HglUp(CulvNo) = ShellA + InvU(CulvNo)
            GoTo 370
365:        HglUp(CulvNo) = HglDown(CulvNo)
370:        AreaUp(CulvNo) = PRise(CulvNo) * PRise(CulvNo) * 0.125 * (TCrown - Math.Sin(TCrown))
            ' The inlet hydraulic radius uses the same segment formula as HrDn above.
            HrUp = (PRise(CulvNo) * 0.25 * (1 - (Math.Sin(TCrown) / TCrown)))

            VelocityUp(CulvNo) = ChannelFlow(CulvNo) / AreaUp(CulvNo)
            EnergySlopeUp(CulvNo) = (ChannelFlow(CulvNo) * CulvertManningN(CulvNo) / (ManningEquationConstant * AreaUp(CulvNo) * HrUp ^ 0.667))
            EnergySlopeUp(CulvNo) = EnergySlopeUp(CulvNo) * EnergySlopeUp(CulvNo)
            VelocityHeadUp(CulvNo) = VelocityUp(CulvNo) * VelocityUp(CulvNo) / (2 * Gravity)

            SAvg = (EnergySlopeUp(CulvNo) + EnergySlopeDown(CulvNo)) / 2

            'Compute the hydraulic grade at the culvert inlet
            SLInv(CulvNo) = (InvU(CulvNo) - InvD(CulvNo)) / CulvLength(CulvNo)
            ' Energy balance over the barrel: upstream grade = outlet grade + CulvLength × mean
            ' friction slope + outlet velocity head − upstream velocity head. CulvLength is used
            ' as the barrel length here and in SLInv.
            D22 = CulvLength(CulvNo) * SAvg + HglDown(CulvNo) + VelocityHeadDown(CulvNo) - VelocityHeadUp(CulvNo)
            ' TCrown equals Tcr only after label 422 resets it, so the critical-depth fallback
            ' grade is taken as final without further tests.
            If TCrown = Tcr Then GoTo 424
            'Iterate on the inlet depth
            If Math.Abs(HglUp(CulvNo) - D22) < S0 And Fin = 1 Then GoTo 424
            If Fin = 1 Then GoTo 421
            ' Keeps the angle with the smallest gap between trial grade and D22. On a tie the
            ' later angle wins, because TLess follows any D13 equal to D14.
            D13 = Math.Abs(D22 - HglUp(CulvNo))
            If D13 < D14 Then D14 = D13
            If D14 = D13 Then TLess = TCrown
            If Stp = 1 Then GoTo 420
' The scan runs through 6.28 rad, just under 2π. Once past it, Fin becomes 1 and the best angle is
' evaluated once more.
TestAngle:  If TCrown <= 6.28 Then GoTo NextAngle
            Fin = 1
            TCrown = TLess 'find the best value
            GoTo 355
420:        HglUp(CulvNo) = D22
            ' The full-flow result stands only if D22 is at or above the inlet crown and not below
            ' the outlet grade. Otherwise the barrel cannot be full, and the search restarts at
            ' critical depth.
            If D22 < InvU(CulvNo) + PRise(CulvNo) Or D22 < HglDown(CulvNo) Then GoTo 422
            GoTo 424
421:        TCrown = Math.PI * 2.0#
            ' Full flow puts the inlet grade at the crown and jumps to label 370 to compute
            ' full-pipe values; with Stp = 1 the result then goes to label 420.
            Stp = 1 'Set filled pipe
            HglUp(CulvNo) = InvU(CulvNo) + PRise(CulvNo)
            Fin = 0
            GoTo 370
422:        TCrown = Tcr 'Set minimum starting value
            ' Returning to 355 with TCrown = Tcr recomputes the inlet values at critical depth,
            ' and the TCrown = Tcr test then accepts them.
            GoTo 355
            'Find the depth in the upstream end of the culvert
424:        D13 = 0
            ' Clears the search state so the next search starts from a fresh minimum.
            Fin = 0
            TLess = 0
            DepthUp(CulvNo) = HglUp(CulvNo) - InvU(CulvNo)
429:        If DepthUp(CulvNo) > PRise(CulvNo) Then DepthUp(CulvNo) = PRise(CulvNo)
            Ja = 0
            HG_HIn = 0
            Y = 0
            ks = 0

            'Compute headwater using the HDS-5 inlet control equations
            Select Case CuShape(CulvNo)
                Case 0
                    ' L1 is the full barrel area used in Q/(A·√D) for both inlet equations. For
                    ' embedded pipes it is the full circle less the bed segment AreaOfEmbed.
                    L1 = Math.PI / 4 * PRise(CulvNo) ^ 2
                    EmbedDepth = 0

                Case 1, 7 'Box culvert
                    L1 = PRise(CulvNo) * PSpan(CulvNo)
                    EmbedDepth = 0

                Case 2, 3, 4 'Arch culvert
                    L1 = Math.PI / 4 * PRise(CulvNo) * PSpan(CulvNo)
                    EmbedDepth = 0

                Case 5
                    L1 = Math.PI / 4 * PRise(CulvNo) * PSpan(CulvNo)
                    EmbedDepth = 0

                Case 6
                    L1 = Math.PI / 4 * PSpan(CulvNo) ^ 2
                    L1 -= AreaOfEmbed
                    ' EmbedDepth is set again so the tests below pick the embedded coefficient
                    ' set: a bed up to 30% of the diameter uses the first pair, a deeper bed the
                    ' second.
                    EmbedDepth = PSpan(CulvNo) - PRise(CulvNo)
            End Select
            ' This first table gives the submerged-form coefficients. ks is the slope correction:
            ' −0.5 × slope for every edge except mitered, which uses +0.7 × slope.
            Select Case InlEdge(CulvNo)
                Case 0 'Projecting inlet
                    ks = SLInv(CulvNo) * -0.5
                    Select Case CuShape(CulvNo)
                        Case 0 'Circular
                            Select Case CulvMat(CulvNo)
                                Case 1, 2 'Corrugated steel or aluminum
                                    Hds5CConstant = 0.0553
                                    Hds5YConstant = 0.54
                                Case Else
                                    Hds5CConstant = 0.0317
                                    Hds5YConstant = 0.69
                            End Select
                        Case 1, 7 'Box culvert
                            Hds5CConstant = 0.0419
                            Hds5YConstant = 0.64
                        Case 2, 3, 4 'Arch culvert
                            Hds5CConstant = 0.0496
                            Hds5YConstant = 0.57
                        Case 5 'Elliptical
                            Hds5CConstant = 0.0317
                            Hds5YConstant = 0.69
                        Case 6 'Embedded circular
                            If EmbedDepth <= 0.3 * PSpan(CulvNo) Then
                                Hds5CConstant = 0.025
                                Hds5YConstant = 0.63
                            Else
                                Hds5CConstant = 0.0441
                                Hds5YConstant = 0.52
                            End If
                    End Select
                Case 1 'Square Edge with Headwall
                    ks = SLInv(CulvNo) * -0.5
                    Select Case CuShape(CulvNo)

                        Case 0 'Circular
                            Select Case CulvMat(CulvNo)
                                Case 1, 2 'Corrugated steel or aluminum
                                    Hds5CConstant = 0.0379
                                    Hds5YConstant = 0.69
                                Case Else
                                    Hds5CConstant = 0.0398
                                    Hds5YConstant = 0.67
                            End Select
                        Case 1, 7 'Box culvert
                            Hds5CConstant = 0.04
                            Hds5YConstant = 0.8
                        Case 2, 3, 4 'Arch culvert
                            Hds5CConstant = 0.0379
                            Hds5YConstant = 0.69
                        Case 5 'Elliptical
                            Hds5CConstant = 0.0398
                            Hds5YConstant = 0.67
                        Case 6 'Embedded circular
                            If EmbedDepth <= 0.3 * PSpan(CulvNo) Then
                                Hds5CConstant = 0.0198
                                Hds5YConstant = 0.69
                            Else
                                Hds5CConstant = 0.0332
                                Hds5YConstant = 0.67
                            End If
                    End Select
                Case 2 'Mitered to slope
                    ks = SLInv(CulvNo) * 0.7
                    Select Case CuShape(CulvNo)
                        Case 0 'Circular
                            Hds5CConstant = 0.0463
                            Hds5YConstant = 0.75
                        Case 1, 7 'Box culvert
                            Hds5CConstant = 0.0463
                            Hds5YConstant = 0.75
                        Case 2, 3, 4 'Arch culvert
                            Hds5CConstant = 0.0463
                            Hds5YConstant = 0.75
                        Case 5 'Elliptical
                            Hds5CConstant = 0.0463
                            Hds5YConstant = 0.77
                        Case 6 'Embedded circular
                            If EmbedDepth <= 0.3 * PSpan(CulvNo) Then
                                Hds5CConstant = 0.0235
                                Hds5YConstant = 0.61
                            Else
                                Hds5CConstant = 0.0363
                                Hds5YConstant = 0.65
                            End If
                    End Select
                Case 3 'Beveled
                    ks = SLInv(CulvNo) * -0.5
                    Select Case CuShape(CulvNo)
                        Case 0 'Circular
                            Hds5CConstant = 0.03
                            Hds5YConstant = 0.74
                        Case 1, 7 'Box culvert
                            Hds5CConstant = 0.0327
                            Hds5YConstant = 0.75
                        Case 2, 3, 4 'Arch culvert
                            Hds5CConstant = 0.0269
                            Hds5YConstant = 0.77
                        Case 5 'Elliptical
                            Hds5CConstant = 0.0368
                            Hds5YConstant = 0.83
                        Case 6 'Embedded circular
                            If EmbedDepth <= 0.3 * PSpan(CulvNo) Then
                                Hds5CConstant = 0.0161
                                Hds5YConstant = 0.73
                            Else
                                Hds5CConstant = 0.0245
                                Hds5YConstant = 0.75
                            End If
                    End Select
            End Select

            ' Submerged form: HW/D = c·(Ku·Q/(A·√D))² + Y + ks. Example: a 4-ft concrete circular
            ' pipe with a square edge (c 0.0398, Y 0.67) and EntranceKu·Q = 100 gives 100/(12.57 ×
            ' 2) ≈ 3.98, squared 15.8. Times c that is 0.63, plus 0.67 makes 1.30, so about 5.2 ft
            ' above the invert before ks.
            Y = Hds5CConstant * ((EntranceKu * ChannelFlow(CulvNo)) / (L1 * (PRise(CulvNo) ^ 0.5))) ^ 2
            Y = Y + Hds5YConstant + ks
            ' The submerged result counts only when the inlet grade plus one velocity head reaches
            ' the crown, plus any bed. Otherwise Ja stays zero and the unsubmerged form decides.
            If HglUp(CulvNo) + 1 * VelocityHeadUp(CulvNo) >= InvU(CulvNo) + PRise(CulvNo) + EmbedDepth Then Ja = Y * PRise(CulvNo) Else Ja = 0

            ' This second table gives K and M of the unsubmerged form. For beveled boxes,
            ' elliptical and embedded pipes, ks and HcOvrD are zeroed, so only K·(…)^M remains.
            Select Case InlEdge(CulvNo)
                Case 0 'Projecting inlet
                    ks = SLInv(CulvNo) * -0.5
                    Select Case CuShape(CulvNo)
                        Case 0 'Circular
                            Select Case CulvMat(CulvNo)
                                Case 1, 2 'Corrugated steel or aluminum
                                    Hds5KConstant = 0.034
                                    Hds5MConstant = 1.5
                                Case Else
                                    Hds5KConstant = 0.0045
                                    Hds5MConstant = 2
                            End Select
                        Case 1, 7 'Box culvert
                            Hds5KConstant = 0.0145
                            Hds5MConstant = 1.75
                        Case 2, 3, 4
                            Hds5KConstant = 0.034
                            Hds5MConstant = 1.5
                        Case 5
                            Hds5KConstant = 0.0045
                            Hds5MConstant = 2
                        Case 6
                            If EmbedDepth <= 0.3 * PSpan(CulvNo) Then
                                Hds5KConstant = 0.0737
                                Hds5MConstant = 0.45
                            Else
                                Hds5KConstant = 0.0927
                                Hds5MConstant = 0.59
                            End If
                    End Select
                Case 1 'Square Edge with Headwall
                    ks = SLInv(CulvNo) * -0.5
                    Select Case CuShape(CulvNo)
                        Case 0 'Circular
                            Select Case CulvMat(CulvNo)
                                Case 1, 2 'Corrugated steel or aluminum
                                    Hds5KConstant = 0.0078
                                    Hds5MConstant = 2
                                Case Else
                                    Hds5KConstant = 0.0098
                                    Hds5MConstant = 2
                            End Select
                        Case 1, 7 'Box culvert
                            Hds5KConstant = 0.061
                            Hds5MConstant = 0.75
                        Case 2, 3, 4 'Arch culvert
                            Hds5KConstant = 0.0083
                            Hds5MConstant = 2
                        Case 5 'Elliptical
                            Hds5KConstant = 0.0098
                            Hds5MConstant = 2
                        Case 6
                            If EmbedDepth <= 0.3 * PSpan(CulvNo) Then
                                Hds5KConstant = 0.0566
                                Hds5MConstant = 0.44
                            Else
                                Hds5KConstant = 0.049
                                Hds5MConstant = 0.71
                            End If
                    End Select
                Case 2 'Mitered to slope
                    ks = SLInv(CulvNo) * 0.7
                    Select Case CuShape(CulvNo)
                        Case 0 'Circular
                            Hds5KConstant = 0.021
                            Hds5MConstant = 1.33
                        Case 1, 7 'Box culvert
                            Hds5KConstant = 0.021
                            Hds5MConstant = 1.33
                        Case 2, 3, 4 'Arch culvert
                            Hds5KConstant = 0.03
                            Hds5MConstant = 1
                        Case 5 'Elliptical
                            Hds5KConstant = 0.021
                            Hds5MConstant = 1.33
                        Case 6
                            If EmbedDepth <= 0.3 * PSpan(CulvNo) Then
                                Hds5KConstant = 0.0431
                                Hds5MConstant = 0.58
                            Else
                                Hds5KConstant = 0.0317
                                Hds5MConstant = 0.77
                            End If
                    End Select
                Case 3 'Beveled
                    ks = SLInv(CulvNo) * -0.5
                    Select Case CuShape(CulvNo)
                        Case 0 'Circular
                            Hds5KConstant = 0.0018
                            Hds5MConstant = 2.5
                        Case 1, 7 'Box culvert
                            ks = 0
                            HcOvrD = 0
                            Hds5KConstant = 0.498
                            Hds5MConstant = 0.667
                        Case 2, 3, 4 'Arch culvert
                            Hds5KConstant = 0.003
                            Hds5MConstant = 2
                        Case 5 'Elliptical
                            ks = 0
                            HcOvrD = 0
                            Hds5KConstant = 0.536
                            Hds5MConstant = 0.622
                        Case 6
                            ks = 0
                            HcOvrD = 0
                            If EmbedDepth <= 0.3 * PSpan(CulvNo) Then
                                Hds5KConstant = 0.3869
                                Hds5MConstant = 0.63
                            Else
                                Hds5KConstant = 0.4223
                                Hds5MConstant = 0.67
                            End If
                    End Select
            End Select
            ' Unsubmerged form: HW/D = HcOvrD + K·(Ku·Q/(A·√D))^M + ks. For the same example pipe,
            ' K 0.0098 and M 2 give a power term of 0.0098 × 15.8 ≈ 0.155, which is added to the
            ' critical energy ratio.
            Y = HcOvrD + Hds5KConstant * ((EntranceKu * ChannelFlow(CulvNo)) / (L1 * PRise(CulvNo) ^ 0.5)) ^ Hds5MConstant
            Y += ks

            HG_HIn = Y * PRise(CulvNo)

            ' The larger of the two headwaters becomes the inlet-control elevation.
            If HG_HIn > Ja Then
                InletControl(CulvNo) = InvU(CulvNo) + HG_HIn
            Else
                InletControl(CulvNo) = InvU(CulvNo) + Ja
            End If

            'Compute water surface elevation at the culvert junction.
            If InletControl(CulvNo) > HglUp(CulvNo) + JunctionLossCoefficient * VelocityHeadUp(CulvNo) Then
                ' Inlet control governs when its headwater exceeds the outlet-control headwater,
                ' which is HglUp plus the entrance-loss fraction of the velocity head.
                InlControl(CulvNo) = True
            Else
                InlControl(CulvNo) = False
            End If
            If InlControl(CulvNo) Then
                HglJunction(CulvNo) = InletControl(CulvNo)
                EglJunction(CulvNo) = HglJunction(CulvNo)
            Else
                ' Under outlet control the junction grade carries the entrance loss. Adding back
                ' the rest of the velocity head makes the junction energy equal to HglUp plus one
                ' full velocity head.
                HglJunction(CulvNo) = HglUp(CulvNo) + JunctionLossCoefficient * VelocityHeadUp(CulvNo)
                EglJunction(CulvNo) = HglJunction(CulvNo) + (1 - JunctionLossCoefficient) * VelocityHeadUp(CulvNo)
            End If
            EglDown(CulvNo) = HglDown(CulvNo) + VelocityHeadDown(CulvNo)
            EglUp(CulvNo) = HglUp(CulvNo) + VelocityHeadUp(CulvNo)
            ' The junction energy line is never left below the energy line at the barrel's
            ' upstream end.
            If EglUp(CulvNo) > EglJunction(CulvNo) Then EglJunction(CulvNo) = EglUp(CulvNo)
            ' A flow outside 0–32000 is replaced by zero, and the supercritical check is skipped.
            If ChannelFlow(CulvNo) < 0 Or ChannelFlow(CulvNo) > 32000 Then
                ChannelFlow(CulvNo) = 0
            Else
                ' Only circular (0) and box (1) barrels whose inlet grade lies within 0.01 ×
                ' SIFeetFactor of critical depth go to SuperCrit to look for a hydraulic jump.
                If CuShape(CulvNo) <= 1 Then
                    If Math.Abs(HglUp(CulvNo) - (InvU(CulvNo) + CritDepth(CulvNo))) < 0.01 * SIFeetFactor Then
                        ' Rerunning CriticalDepth for circular pipes resets Tcr to the critical
                        ' angle and leaves CritDepth and AreaDown at their critical values before
                        ' SuperCrit reads them.
                        If CuShape(CulvNo) = 0 Then CriticalDepth()
                        ' Tcr is passed by value into a parameter with the same name, so
                        ' SuperCrit's changes to it stay local and the module field keeps its
                        ' value.
                        SuperCrit(CulvNo, Tcr)
                    End If
                End If
            End If
        Catch
            ' Any exception in the block ends up here. Results already written stay in the arrays,
            ' and ErrorCalcStop signals the caller to stop.
            Msg = "An error occurred during calculations."
            MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK)
            ErrorCalcStop = True
        End Try
    End Sub


    Public Sub CriticalDepth()

        'This subroutine calculates the critical depth in circular pipes
        'by searching for the minimum specific energy.
        Dim emin, ea As Single
        ' The angle steps by 0.01 from 0.5 rad and stops at the first step whose energy exceeds
        ' the previous one. Tcr, ea and AreaDown therefore belong to the step just past the
        ' minimum.
        Dim ee As Single
        emin = 10000000.0#
        ' Starting at 0.5 rad avoids near-zero areas, where Q²/A² becomes huge. The T > 0.5 test
        ' stops the first comparison, against the large seed, from ending the search.
        T = 0.5
1:

        ea = PRise(CulvNo) * 0.5 * (1.0# - Math.Cos(T * 0.5))
        ee = emin
        AreaDown(CulvNo) = PRise(CulvNo) * PRise(CulvNo) * 0.125 * (T - Math.Sin(T))
        emin = ea + (ChannelFlow(CulvNo) * ChannelFlow(CulvNo)) / (2 * Gravity * AreaDown(CulvNo) * AreaDown(CulvNo))
        Tcr = T
        If emin > ee And T > 0.5 Then GoTo 2
        T = T + 0.01
        ' If the angle passes 6.28 rad with no rise in energy, label 3 stores full-pipe values and
        ' then falls into label 2. There CritDepth is replaced by ea, which at that angle is
        ' within rounding of PRise.
        If T > 6.28 Then GoTo 3
        GoTo 1
3:

        CritDepth(CulvNo) = PRise(CulvNo)
        AreaDown(CulvNo) = Math.PI * PRise(CulvNo) ^ 2 * 0.25
2:
        Ndas = 0
        CritDepth(CulvNo) = ea
        ' HcOvrD = (ea + V²/2g)/rise, with V taken at the found area. This is the critical energy
        ' ratio used by the unsubmerged inlet equation.
        HcOvrD = ((ChannelFlow(CulvNo) / AreaDown(CulvNo)) ^ 2 / (2 * Gravity))
        HcOvrD = (HcOvrD + CritDepth(CulvNo)) / PRise(CulvNo)
        Exit Sub
    End Sub
    ''' <summary>
    ''' Same search over the whole circle of diameter PSpan. Depth is measured above the bed and the
    ''' area excludes AreaOfEmbed; both it and EmbedDepth are set here from the full pipe. Angles whose
    ''' area is not yet above the bed are skipped.
    ''' </summary>
    Public Sub CriticalDepthCirEmbed()

        Dim emin, ea As Single
        Dim ee As Single
        Dim vol_ch As Single = PSpan(CulvNo)
        GetCircEmbedProp(vol_ch)
        emin = 10000000000.0#
        T = 0.5
1:

        ea = vol_ch * 0.5 * (1.0# - Math.Cos(T * 0.5)) - EmbedDepth
        ee = emin
        AreaDown(CulvNo) = vol_ch ^ 2 * 0.125 * (T - Math.Sin(T)) - AreaOfEmbed
        If AreaDown(CulvNo) > 0 Then
            emin = ea + (ChannelFlow(CulvNo) ^ 2) / (2 * Gravity * AreaDown(CulvNo) ^ 2)
            Tcr = T
            If emin > ee And T > 0.5 Then GoTo 2
        End If
        T = T + 0.01
        If T > 6.28 Then GoTo 3
        GoTo 1
3:

        ' As in CriticalDepth, label 3 falls through into label 2, so CritDepth ends as ea, the
        ' depth above the bed at the last angle.
        CritDepth(CulvNo) = PRise(CulvNo)
        AreaDown(CulvNo) = Math.PI * vol_ch ^ 2 * 0.25
        AreaDown(CulvNo) -= AreaOfEmbed
2:
        Ndas = 0
        CritDepth(CulvNo) = ea
        HcOvrD = ((ChannelFlow(CulvNo) / AreaDown(CulvNo)) ^ 2 / (2 * Gravity))
        ' The ratio is taken over PRise, the clear height above the bed, not the full diameter.
        HcOvrD = (HcOvrD + CritDepth(CulvNo)) / PRise(CulvNo)
    End Sub
    ''' <summary>
    ''' Steps the central angle by 0.01 from 0.05 and returns the depth at the first angle whose
    ''' A·R^0.667 reaches Check. Example: with rise 4, θ = π gives A = 6.28 and R = 1, so any Check
    ''' up to 6.28 is met at or below half depth.
    ''' </summary>
    Public Sub NormalDepth()
        Dim S As Single
        SLInv(CulvNo) = (InvU(CulvNo) - InvD(CulvNo)) / CulvLength(CulvNo)
        ' SLInv is stored here for the later routines that read it. A slope at or below zero has
        ' no normal depth, so the full rise is used.
        If SLInv(CulvNo) <= 0 Then 'Flat or adverse slope--use full pipe flow
            NDepth(CulvNo) = PRise(CulvNo)
            Exit Sub
        End If
        Check = (ChannelFlow(CulvNo) * CulvertManningN(CulvNo) / (ManningEquationConstant * SLInv(CulvNo) ^ 0.5))
        'Iterate to determine the normal depth
        T = 0.05
3:

        S = PRise(CulvNo) / 2 * (1.0# - Math.Cos(T / 2))
        AreaDown(CulvNo) = PRise(CulvNo) ^ 2 / 8 * (T - Math.Sin(T))
        HrDn = PRise(CulvNo) / 4 * (1.0# - (Math.Sin(T) / T))
        If AreaDown(CulvNo) * HrDn ^ 0.667 >= Check Then
            NDepth(CulvNo) = S
            Exit Sub
        End If

        T = T + 0.01
        ' 6.283 is just under 2π. When conveyance never reaches Check, the pipe is taken as
        ' flowing full.
        If T <= 6.283 Then GoTo 3
        T = 6.283185307179586
        S = PRise(CulvNo)
        NDepth(CulvNo) = S
    End Sub
    Public Sub NormalDepthCirEmbed()
        'Calculates the normal depth for an embedded circular pipe by stepping
        'up the depth until the conveyance reaches the required value.
        Dim dep, D As Single
        Dim Vol_ch, Embed_ch As Single
        ' Vol_ch, the clear height, is the top of the scan. Embed_ch, the bed thickness, is added
        ' to D so that GetCompNv gets a depth measured from the bottom of the circle.
        Vol_ch = PRise(CulvNo)
        Embed_ch = PSpan(CulvNo) - PRise(CulvNo)
        SLInv(CulvNo) = (InvU(CulvNo) - InvD(CulvNo)) / CulvLength(CulvNo)
        If SLInv(CulvNo) <= 0 Then 'Flat or adverse slope--use full pipe flow
            NDepth(CulvNo) = PRise(CulvNo)
            Exit Sub
        End If

        'Iterate to determine the normal depth
        For D = 0.01 To Vol_ch Step 0.01

            ' For shape 6, GetCompNv runs GetCircEmbedProp at this depth. That fills EmbedArea and
            ' the perimeters read on the next two lines and also yields the composite n, so Check
            ' changes at every depth.
            Check = ChannelFlow(CulvNo) * GetCompNv(D + Embed_ch) / (ManningEquationConstant * SLInv(CulvNo) ^ 0.5)
            AreaDown(CulvNo) = EmbedArea
            HrDn = EmbedArea / (EmbedWpBot + EmbedWpSide)
            dep = AreaDown(CulvNo) * HrDn ^ 0.667
            If dep >= Check Then
                NDepth(CulvNo) = D
                Exit Sub
            End If
        Next D
        T = 6.283185307179586
        D = PRise(CulvNo)
        NDepth(CulvNo) = D

    End Sub
    Public Sub EllipCalc()
        'Outlet control calculations for elliptical pipes
        Dim E, dc As Single
        Dim j, UseB, H, TB, Dcc, D, S As Single
        Dim Area_ch, WP_ch As Single
        Dim m, Retry As Integer

        ' The steps are: critical depth from a closed-form fit, outlet area from the
        ' ellipse-segment formula, and hydraulic radius as a table fraction of the full value. The
        ' upstream depth is then scanned by energy balance, with the same Fin and Stp passes as
        ' the circular block.
        H = PRise(CulvNo)
        TB = PSpan(CulvNo)
        SLInv(CulvNo) = (InvU(CulvNo) - InvD(CulvNo)) / CulvLength(CulvNo)
        Area_ch = Math.PI / 4.0# * PRise(CulvNo) * PSpan(CulvNo)
        WP_ch = Math.PI * (PRise(CulvNo) + PSpan(CulvNo)) / 2
        ' UseB is the full-flow area over the approximate ellipse perimeter π(rise + span)/2.
        ' HREllip fractions scale it to part-full depths.
        UseB = Area_ch / WP_ch

        'Compute critical depth
        Fee = ChannelFlow(CulvNo) ^ 2 / Gravity
        ' Example with Gravity 32.2: Q = 100, rise 4 and span 6 give dc = (310.6/16)^0.25 ≈ 2.10,
        ' and then 0.84 × 6^0.22 × 2.10 ≈ 2.61.
        dc = (Fee / (PRise(CulvNo) ^ 2)) ^ 0.25
        CritDepth(CulvNo) = 0.84 * PSpan(CulvNo) ^ 0.22 * dc

        If CritDepth(CulvNo) > PRise(CulvNo) Then CritDepth(CulvNo) = PRise(CulvNo)
        If StartHG(CulvNo) = "Critical Depth" Then HglDown(CulvNo) = InvD(CulvNo) + CritDepth(CulvNo)
        If StartHG(CulvNo) = "(dc+D)/2" Then HglDown(CulvNo) = InvD(CulvNo) + (CritDepth(CulvNo) + PRise(CulvNo)) / 2.0#
        If HglDown(CulvNo) < InvD(CulvNo) + CritDepth(CulvNo) Then HglDown(CulvNo) = InvD(CulvNo) + CritDepth(CulvNo)
        If HglDown(CulvNo) >= PRise(CulvNo) + InvD(CulvNo) Then
            AreaDown(CulvNo) = Area_ch
            HrDn = UseB
        Else
            ' Steps j by 0.01 from 0.1 to the first depth whose elevation reaches the outlet grade
            ' and takes the segment area at that depth.
            For j = 0.1 To H Step 0.01

                Dcc = j
                If InvD(CulvNo) + Dcc >= HglDown(CulvNo) Then

                    AreaDown(CulvNo) = H * TB / 4 * (Math.Acos(1 - 2 * j / H) - (1 - 2 * j / H) * Math.Sqrt(4 * j / H - 4 * j ^ 2 / H ^ 2))

                    For m = 1 To 20
                        ' Picks the first table row whose 5%-of-rise step is at or above the
                        ' depth. A depth of 1.1 in a rise of 4 is 27.5%, so m = 6 and HREllip
                        ' gives 0.647.
                        If m * 0.05 * PRise(CulvNo) >= Dcc Then

                            HrDn = HREllip(m) * UseB

                            Exit For
                        End If
                    Next m
                    Exit For
                End If
            Next j
        End If 'End of full or partial flow

        DepthDown(CulvNo) = HglDown(CulvNo) - InvD(CulvNo)
        If DepthDown(CulvNo) > PRise(CulvNo) Then DepthDown(CulvNo) = PRise(CulvNo)

        VelocityDown(CulvNo) = ChannelFlow(CulvNo) / AreaDown(CulvNo)
        VelocityHeadDown(CulvNo) = VelocityDown(CulvNo) ^ 2 / (2 * Gravity)
        EnergySlopeDown(CulvNo) = ChannelFlow(CulvNo) * CulvertManningN(CulvNo) / (ManningEquationConstant * AreaDown(CulvNo) * HrDn ^ 0.667)
        EnergySlopeDown(CulvNo) = (EnergySlopeDown(CulvNo)) ^ 2
        '****** Compute values for culvert upstream end
        Retry = 0
        D14 = 1000000
        Fin = 0
        Stp = 0
        ' An outlet grade above the inlet crown means full flow: label 23 puts the inlet at the
        ' crown and evaluates it once.
        If HglDown(CulvNo) >= PRise(CulvNo) + InvU(CulvNo) Then GoTo 23
        'Initialize values
        T = HglDown(CulvNo) - InvU(CulvNo)
        ' The scan starts just above the larger of two depths: the outlet grade less InvU, and
        ' critical depth.
        If T < CritDepth(CulvNo) Then T = CritDepth(CulvNo)

        T = T + 0.001
        GoTo 26

24:
        T = T + 0.01
25:
        E = T
        DepthUp(CulvNo) = E
        ' A trial whose inlet grade would be below the outlet grade is skipped without evaluation.
        If DepthUp(CulvNo) + InvU(CulvNo) < HglDown(CulvNo) Then GoTo 26
        HglUp(CulvNo) = DepthUp(CulvNo) + InvU(CulvNo)
28:
        D = DepthUp(CulvNo)
        AreaUp(CulvNo) = (H * TB / 4) * (Math.Acos(1 - (2 * D / H)) - (1 - (2 * D / H)) * Math.Sqrt((4 * D / H) - 4 * D ^ 2 / H ^ 2))
        For m = 1 To 20
            If m * 0.05 * PRise(CulvNo) >= D Then

                HrUp = HREllip(m) * UseB
                Exit For
            End If
        Next m

        VelocityUp(CulvNo) = ChannelFlow(CulvNo) / AreaUp(CulvNo)
        EnergySlopeUp(CulvNo) = ChannelFlow(CulvNo) * CulvertManningN(CulvNo) / (ManningEquationConstant * AreaUp(CulvNo) * HrUp ^ 0.667)
        EnergySlopeUp(CulvNo) = (EnergySlopeUp(CulvNo)) ^ 2
        VelocityHeadUp(CulvNo) = VelocityUp(CulvNo) * VelocityUp(CulvNo) / (2 * Gravity)
        S = (EnergySlopeUp(CulvNo) + EnergySlopeDown(CulvNo)) / 2
        D22 = CulvLength(CulvNo) * S + HglDown(CulvNo) + VelocityHeadDown(CulvNo) - VelocityHeadUp(CulvNo)
        ' Retry = −1 marks the critical-depth fallback from label 34, which is accepted without a
        ' tolerance test.
        If Retry = -1 Then GoTo 35
        ' Here the re-check tolerance is 2.5% of the rise rather than a fixed length.
        If Math.Abs(HglUp(CulvNo) - D22) < 0.025 * PRise(CulvNo) And Fin = 1 Then GoTo 35
        If Fin = 1 Then GoTo 23
        D13 = Math.Abs(D22 - HglUp(CulvNo))
        If D13 < D14 Then D14 = D13
        If D14 = D13 Then TLess = T
        If Stp = 1 Then GoTo 31
26:
        If T <= PRise(CulvNo) Then GoTo 24
        Fin = 1
        T = TLess
        GoTo 25
31:
        HglUp(CulvNo) = D22
        ' A full-flow D22 below the crown or below the outlet grade cannot be full, so label 34
        ' retries at critical depth.
        If D22 < InvU(CulvNo) + PRise(CulvNo) Or D22 < HglDown(CulvNo) Then GoTo 34
        GoTo 35
23:
        T = PRise(CulvNo)
        Stp = 1
        DepthUp(CulvNo) = PRise(CulvNo)
        HglUp(CulvNo) = InvU(CulvNo) + PRise(CulvNo)

        Fin = 0
        GoTo 28
34:
        T = CritDepth(CulvNo)
        Retry = -1
        GoTo 25
35:
        D13 = 0
        Fin = 0
        TLess = 0
        If DepthUp(CulvNo) > PRise(CulvNo) Then DepthUp(CulvNo) = PRise(CulvNo)
    End Sub
    Public Sub CircEmbedCalc()
        'Outlet control calculations for embedded circular pipes
        Dim TCrown, Tmax, Tx, shella, S, ea As Single
        Dim Theta As Double
        Dim embed_ch As Single
        Dim embed_ac As Single = 0.0
        Dim rwp As Single = 0.0
        Dim embedyc As Single = 0.0
        Dim Tol As Single

        ' Runs the same outlet-control march as the circular block in ComputeCulv. Depths are
        ' measured from the bottom of the full circle, and areas, perimeters and n come from
        ' GetCircEmbedProp and GetCompNv.
        embed_ch = PSpan(CulvNo) - PRise(CulvNo)
        Tol = 0.05

        Tmax = PSpan(CulvNo)
        ea = Tmax * 0.5 - embed_ch
        Tx = ((Tmax * 0.5) ^ 2 - ea * ea) ^ 0.5
        Theta = 0
        Select Case ea
            Case 0
                Theta = Math.PI
            Case Is < 0
                ea *= -1
                Theta = Math.PI + 2 * Math.Atan(ea / Tx)
            Case Else
                Theta = 2 * Math.Atan(Tx / ea)
        End Select
        embed_ac = Tmax ^ 2 * 0.125 * (Theta - Math.Sin(Theta))
        rwp = 2 * Math.Sqrt(embed_ch * (Tmax - embed_ch))
        embedyc = Theta * 0.5 * Tmax

        ' shella includes the bed because ComputeCulv raised HglDown by EmbedDepth, and
        ' GetCircEmbedProp expects a depth from the circle bottom.
        shella = HglDown(CulvNo) - InvD(CulvNo)
        GetCircEmbedProp(shella)
        AreaDown(CulvNo) = EmbedArea
        rwp = EmbedWpBot + EmbedWpSide
        HrDn = AreaDown(CulvNo) / rwp
        VelocityDown(CulvNo) = ChannelFlow(CulvNo) / AreaDown(CulvNo)
        EnergySlopeDown(CulvNo) = (ChannelFlow(CulvNo) * GetCompNv(shella) / (ManningEquationConstant * AreaDown(CulvNo) * HrDn ^ 0.667))
        EnergySlopeDown(CulvNo) = (EnergySlopeDown(CulvNo)) ^ 2
        VelocityHeadDown(CulvNo) = VelocityDown(CulvNo) * VelocityDown(CulvNo) / (2 * Gravity)

        ' Subtracting EmbedDepth gives the outlet depth above the bed.
        DepthDown(CulvNo) = HglDown(CulvNo) - InvD(CulvNo) - EmbedDepth
        If DepthDown(CulvNo) > PRise(CulvNo) Then DepthDown(CulvNo) = PRise(CulvNo)

        If HglDown(CulvNo) >= InvU(CulvNo) + EmbedDepth + PRise(CulvNo) Then TCrown = Math.PI * 2.0#

        Fin = 0
        TLess = 0
        D14 = 10000000.0#
        If HglDown(CulvNo) >= InvU(CulvNo) + EmbedDepth + PRise(CulvNo) Then Stp = 1 Else Stp = 0
        If HglDown(CulvNo) >= InvU(CulvNo) + EmbedDepth + PRise(CulvNo) Then GoTo 32
        ' Tcr holds the critical angle from CriticalDepthCirEmbed, so the scan covers full-circle
        ' angles from there.
        TCrown = Tcr
        GoTo 40
50:     TCrown += 0.01
45:     shella = Tmax * 0.5 * (1.0# - Math.Cos(TCrown * 0.5))
        HglUp(CulvNo) = shella + InvU(CulvNo)
        ' Each trial angle's depth is passed to GetCircEmbedProp, whose Embed fields are read at
        ' label 81.
        GetCircEmbedProp(shella)
        GoTo 81
32:     HglUp(CulvNo) = HglDown(CulvNo)
81:
        AreaUp(CulvNo) = EmbedArea
        rwp = EmbedWpBot + EmbedWpSide

        HrUp = AreaUp(CulvNo) / rwp
        VelocityUp(CulvNo) = ChannelFlow(CulvNo) / AreaUp(CulvNo)
        EnergySlopeUp(CulvNo) = (ChannelFlow(CulvNo) * GetCompNv(shella) / (ManningEquationConstant * AreaUp(CulvNo) * HrUp ^ 0.667))
        EnergySlopeUp(CulvNo) = (EnergySlopeUp(CulvNo)) ^ 2
        VelocityHeadUp(CulvNo) = VelocityUp(CulvNo) * VelocityUp(CulvNo) / (2 * Gravity)

        S = (EnergySlopeUp(CulvNo) + EnergySlopeDown(CulvNo)) / 2.0#

        'Compute the hydraulic grade at the culvert inlet
        SLInv(CulvNo) = (InvU(CulvNo) - InvD(CulvNo)) / CulvLength(CulvNo)
        D22 = CulvLength(CulvNo) * S + HglDown(CulvNo) + VelocityHeadDown(CulvNo) - VelocityHeadUp(CulvNo)
        If TCrown = Tcr Then GoTo 22
        If Math.Abs(HglUp(CulvNo) - D22) < Tol And Fin = 1 Then GoTo 22
        If Fin = 1 Then GoTo 53
        D13 = Math.Abs(D22 - HglUp(CulvNo))
        If D13 < D14 Then D14 = D13
        If D14 = D13 Then TLess = TCrown
        If Stp = 1 Then GoTo 60
40:     If TCrown <= 6.28 Then GoTo 50
        Fin = 1
        TCrown = TLess 'find the best value
        GoTo 45
60:     HglUp(CulvNo) = D22
        ' The full-flow check uses the full diameter Tmax, because these grades are measured from
        ' the circle bottom.
        If D22 < InvU(CulvNo) + Tmax Or D22 < HglDown(CulvNo) Then GoTo 52 Else GoTo 22
53:     TCrown = Math.PI * 2.0#
        Stp = 1 'Set filled pipe
        HglUp(CulvNo) = InvU(CulvNo) + Tmax
        Fin = 0
        GoTo 81
52:     TCrown = Tcr 'Set minimum starting value
        GoTo 45
22:     'Find the depth in the upstream end of the culvert
        D13 = 0
        Fin = 0
        TLess = 0
        ' DepthUp is reported above the bed, matching DepthDown.
        DepthUp(CulvNo) = HglUp(CulvNo) - InvU(CulvNo) - EmbedDepth

    End Sub
    Public Sub ArchCalc()
        'Calculates flow in arch culverts; the arch is the upper half of an ellipse
        Dim shella, vol_ch, width_ch, S As Single
        Dim Cc As Single
        Dim Nvc_ch As Single
        Cc = 0.05

        Dim d_ch As Single
        ' vol_ch is the full ellipse height, 2 × rise. Depths measured from its invert run from
        ' PRise at the springline to 2 × PRise at the crown.
        vol_ch = PRise(CulvNo) * 2
        width_ch = PSpan(CulvNo)
        Nvc_ch = CulvertManningN(CulvNo)
        DepthDown(CulvNo) = HglDown(CulvNo) - InvD(CulvNo)
        shella = DepthDown(CulvNo)
        If DepthDown(CulvNo) > PRise(CulvNo) Then DepthDown(CulvNo) = PRise(CulvNo)
        ' A full arch uses the half-ellipse area, and its perimeter is the half-ellipse arc plus
        ' PSpan across the springline.
        If DepthDown(CulvNo) = PRise(CulvNo) Then
            AreaDown(CulvNo) = HalfArea
            Wp = HalfWP + PSpan(CulvNo)
            shella = PRise(CulvNo) * 2
        Else
            ' Example: rise 3, span 8, depth 1.5 gives shella 4.5. The ellipse segment of height 6
            ' and width 8 up to 4.5 is about 30.3, and removing the half area 18.85 leaves about
            ' 11.5.
            shella = PRise(CulvNo) + shella 'Depth measured from the invert of the full ellipse
            AreaDown(CulvNo) = vol_ch * width_ch / 4 * (Math.Acos(1 - 2 * shella / vol_ch) - (1 - 2 * shella / vol_ch) * Math.Sqrt(4 * shella / vol_ch - 4 * shella ^ 2 / vol_ch ^ 2))
            AreaDown(CulvNo) = AreaDown(CulvNo) - HalfArea 'Remove the area below the springline
            Wp = WpArch(shella)
        End If

        HrDn = AreaDown(CulvNo) / Wp
        VelocityDown(CulvNo) = ChannelFlow(CulvNo) / AreaDown(CulvNo)
        ' GetCompNv blends in the bed roughness for open-bottom arches and returns the plain n for
        ' the closed ones.
        EnergySlopeDown(CulvNo) = ((ChannelFlow(CulvNo) * GetCompNv(shella)) / (ManningEquationConstant * AreaDown(CulvNo) * HrDn ^ 0.667)) ^ 2
        VelocityHeadDown(CulvNo) = VelocityDown(CulvNo) ^ 2 / (2 * Gravity)

        Fin = 0
        TLess = 0
        D14 = 1000000
        ' Tcr is a depth here, so T scans depths rather than angles.
        Tcr = CritDepth(CulvNo)

        If HglDown(CulvNo) >= PRise(CulvNo) + InvU(CulvNo) Then Stp = 1 Else Stp = 0
        If HglDown(CulvNo) >= PRise(CulvNo) + InvU(CulvNo) Then GoTo 15

        d_ch = HglDown(CulvNo) - InvU(CulvNo)
        If d_ch < CritDepth(CulvNo) Then d_ch = CritDepth(CulvNo)
        T = d_ch + 0.001
        GoTo 14
16:     T = T + 0.01

17:     HglUp(CulvNo) = T + InvU(CulvNo)
        GoTo 11
15:     HglUp(CulvNo) = HglDown(CulvNo)
11:     DepthUp(CulvNo) = HglUp(CulvNo) - InvU(CulvNo)
        If DepthUp(CulvNo) > PRise(CulvNo) Then DepthUp(CulvNo) = PRise(CulvNo)

        If DepthUp(CulvNo) = PRise(CulvNo) Then
            AreaUp(CulvNo) = HalfArea
            Wp = HalfWP + PSpan(CulvNo)
            shella = PRise(CulvNo) * 2
        Else
            shella = PRise(CulvNo) + DepthUp(CulvNo)
            AreaUp(CulvNo) = vol_ch * width_ch / 4 * (Math.Acos(1 - 2 * shella / vol_ch) - (1 - 2 * shella / vol_ch) * Math.Sqrt(4 * shella / vol_ch - 4 * shella ^ 2 / vol_ch ^ 2))
            AreaUp(CulvNo) = AreaUp(CulvNo) - HalfArea 'Remove the area below the springline
            Wp = WpArch(shella)
        End If

        HrUp = AreaUp(CulvNo) / Wp
        VelocityUp(CulvNo) = ChannelFlow(CulvNo) / AreaUp(CulvNo)
        EnergySlopeUp(CulvNo) = ((ChannelFlow(CulvNo) * GetCompNv(shella)) / (ManningEquationConstant * AreaUp(CulvNo) * HrUp ^ 0.667)) ^ 2
        VelocityHeadUp(CulvNo) = (VelocityUp(CulvNo)) ^ 2 / (2 * Gravity)

        S = (EnergySlopeUp(CulvNo) + EnergySlopeDown(CulvNo)) / 2
        SLInv(CulvNo) = (InvU(CulvNo) - InvD(CulvNo)) / CulvLength(CulvNo)
        D22 = CulvLength(CulvNo) * S + HglDown(CulvNo) + VelocityHeadDown(CulvNo) - VelocityHeadUp(CulvNo)

        ' T equals Tcr only after label 19, so the critical-depth fallback is accepted directly.
        If T = Tcr Then GoTo 22
        If Math.Abs(HglUp(CulvNo) - D22) < Cc And Fin = 1 Then GoTo 22
        If Fin = 1 Then GoTo 12
        D13 = Math.Abs(D22 - HglUp(CulvNo))
        If D13 < D14 Then D14 = D13
        If D14 = D13 Then TLess = T
        If Stp = 1 Then GoTo 18
14:     If T <= PRise(CulvNo) Then GoTo 16
        Fin = 1
        T = TLess
        ' TLess is still 0 when no trial was recorded, as when the start was already above the
        ' rise, so the critical-depth fallback is used.
        If T = 0 Then GoTo 19
        GoTo 17
18:     HglUp(CulvNo) = D22
        If D22 < InvU(CulvNo) + PRise(CulvNo) Or D22 < HglDown(CulvNo) Then GoTo 19 Else GoTo 22
12:     T = PRise(CulvNo)
        Stp = 1
        HglUp(CulvNo) = InvU(CulvNo) + PRise(CulvNo)
        Fin = 0
        GoTo 11
19:     T = Tcr
        GoTo 17
22:     D13 = 0
        Fin = 0
        TLess = 0
        DepthUp(CulvNo) = HglUp(CulvNo) - InvU(CulvNo)

    End Sub
    Public Function AreaEllip(S As Integer) As Single
        'Returns the fraction Ap / Ao based on given index
        Dim RT As Single = 0.0F
        ' Rows are depths in 5% steps of the rise. Rows m and 20 − m sum to about 1, since area
        ' below a depth mirrors the area above it. Any index outside 1–20 returns 0.
        Select Case S
            Case 1
                RT = 0.02
            Case 2
                RT = 0.054
            Case 3
                RT = 0.098
            Case 4
                RT = 0.148
            Case 5
                RT = 0.202
            Case 6
                RT = 0.259
            Case 7
                RT = 0.317
            Case 8
                RT = 0.377
            Case 9
                RT = 0.438
            Case 10
                RT = 0.5
            Case 11
                RT = 0.561
            Case 12
                RT = 0.623
            Case 13
                RT = 0.683
            Case 14
                RT = 0.741
            Case 15
                RT = 0.798
            Case 16
                RT = 0.852
            Case 17
                RT = 0.902
            Case 18
                RT = 0.946
            Case 19
                RT = 0.98
            Case 20
                RT = 1.0
        End Select
        Return RT
    End Function
    Public Function HREllip(S As Integer) As Single
        'Returns the fraction Rp / Ro for the given index
        Dim RT As Single = 0.0F
        ' Same 5% rows. The ratio peaks at row 17, 1.294 at 85% depth, and returns to 1 when full.
        ' EllipCalc only passes rows 1–20.
        Select Case S
            Case 1
                RT = 0.111
            Case 2
                RT = 0.214
            Case 3
                RT = 0.324
            Case 4
                RT = 0.434
            Case 5
                RT = 0.543
            Case 6
                RT = 0.647
            Case 7
                RT = 0.745
            Case 8
                RT = 0.835
            Case 9
                RT = 0.919
            Case 10
                RT = 1.0
            Case 11
                RT = 1.071
            Case 12
                RT = 1.136
            Case 13
                RT = 1.19
            Case 14
                RT = 1.235
            Case 15
                RT = 1.271
            Case 16
                RT = 1.291
            Case 17
                RT = 1.294
            Case 18
                RT = 1.265
            Case 19
                RT = 1.192
            Case 20
                RT = 1.0
        End Select
        Return RT
    End Function
    Public Sub NormalDepthBox()
        ' Steps depth by 0.02 until A·R^0.667 reaches Check. Example: span 6 at depth 2 gives A =
        ' 12, P = 10, R = 1.2, so the conveyance is 12 × 1.2^0.667 ≈ 13.6.
        SLInv(CulvNo) = (InvU(CulvNo) - InvD(CulvNo)) / CulvLength(CulvNo)
        If SLInv(CulvNo) <= 0 Then 'Flat or adverse slope--use full pipe flow
            NDepth(CulvNo) = PRise(CulvNo)
            AreaDown(CulvNo) = PRise(CulvNo) * PSpan(CulvNo)
            Exit Sub
        End If
        Check = (ChannelFlow(CulvNo) * CulvertManningN(CulvNo) / (ManningEquationConstant * SLInv(CulvNo) ^ 0.5))

        'Iterate to determine the normal depth
        For T = 0.02 To PRise(CulvNo) Step 0.02

            ' The module field T serves as the loop counter, so any earlier value of T is lost.
            AreaDown(CulvNo) = PSpan(CulvNo) * T
            ' The roof joins the perimeter only at full depth, which lowers R at that step.
            If T >= PRise(CulvNo) Then
                Wp = 2 * PRise(CulvNo) + 2 * PSpan(CulvNo)
            Else
                Wp = 2 * T + PSpan(CulvNo)
            End If
            HrDn = AreaDown(CulvNo) / Wp
            If (AreaDown(CulvNo) * HrDn ^ 0.667) >= Check Then
                NDepth(CulvNo) = T
                Exit Sub
            End If
        Next T
        T = PRise(CulvNo)
        NDepth(CulvNo) = T
        AreaDown(CulvNo) = PRise(CulvNo) * PSpan(CulvNo)

        Exit Sub
    End Sub
    Public Sub NormalDepthBoxEmbed()
        SLInv(CulvNo) = (InvU(CulvNo) - InvD(CulvNo)) / CulvLength(CulvNo)
        If SLInv(CulvNo) <= 0 Then 'Flat or adverse slope--use full pipe flow
            NDepth(CulvNo) = PRise(CulvNo)
            AreaDown(CulvNo) = PRise(CulvNo) * PSpan(CulvNo)
            Exit Sub
        End If

        'Iterate to determine the normal depth
        For T = 0.01 To PRise(CulvNo) Step 0.01
            ' Here n is recomputed at every depth, because an open-bottom box blends wall and bed
            ' roughness in proportions that change with depth.
            Check = ChannelFlow(CulvNo) * GetCompNv(T) / (ManningEquationConstant * SLInv(CulvNo) ^ 0.5)
            AreaDown(CulvNo) = PSpan(CulvNo) * T
            If T >= PRise(CulvNo) Then
                Wp = 2 * PRise(CulvNo) + 2 * PSpan(CulvNo)
            Else
                Wp = 2 * T + PSpan(CulvNo)
            End If
            HrDn = AreaDown(CulvNo) / Wp
            If (AreaDown(CulvNo) * HrDn ^ 0.667) >= Check Then
                NDepth(CulvNo) = T
                Exit Sub
            End If
        Next T
        T = PRise(CulvNo)
        NDepth(CulvNo) = T
        AreaDown(CulvNo) = PRise(CulvNo) * PSpan(CulvNo)

    End Sub
    Public Sub NormalDepthEllip()
        Dim E As Single
        Dim Rise_ch, MDepth As Single
        Dim Span_ch As Single
        Dim Dn As Single
        Rise_ch = PRise(CulvNo)
        Span_ch = PSpan(CulvNo)
        E = Math.PI / 4.0# * PRise(CulvNo) * PSpan(CulvNo)
        ' SLInv is read as stored, not recomputed. On a flat or adverse slope Check becomes the
        ' full area E, so the search runs up to the rise.
        If SLInv(CulvNo) > 0 Then
            Check = ChannelFlow(CulvNo) * CulvertManningN(CulvNo) / (ManningEquationConstant * SLInv(CulvNo) ^ 0.5)
        Else
            Check = E
        End If
        For Dn = 0.1 To Rise_ch Step 0.01
            NDepth(CulvNo) = Dn
            MDepth = Rise_ch * Span_ch / 4 * (Math.Acos(1 - 2 * Dn / Rise_ch) - (1 - 2 * Dn / Rise_ch) * Math.Sqrt(4 * Dn / Rise_ch - 4 * Dn ^ 2 / Rise_ch ^ 2))
            ' The test compares the segment area alone against Check and stops at the first depth,
            ' from 0.1 in 0.01 steps, that reaches it.
            If MDepth >= Check Then GoTo 11
        Next Dn
11:     If NDepth(CulvNo) > PRise(CulvNo) Then NDepth(CulvNo) = PRise(CulvNo)
    End Sub
    Public Sub NormalDepthArch()
        Dim E As Single
        Dim Rise_ch, MDepth As Single
        Dim Span_ch As Single
        Dim Dn As Single
        ' Rise_ch is the full ellipse height 2 × rise. Dn starts 0.05 above the springline, and
        ' NDepth is reported above the springline.
        Rise_ch = PRise(CulvNo) * 2
        Span_ch = PSpan(CulvNo)

        E = Math.PI / 4.0# * Rise_ch * Span_ch * 0.5
        For Dn = 0.5 * Rise_ch + 0.05 To Rise_ch Step 0.01
            NDepth(CulvNo) = Dn - 0.5 * Rise_ch
            MDepth = Rise_ch * Span_ch / 4 * (Math.Acos(1 - 2 * Dn / Rise_ch) - (1 - 2 * Dn / Rise_ch) * Math.Sqrt(4 * Dn / Rise_ch - 4 * Dn ^ 2 / Rise_ch ^ 2))
            ' E is half the ellipse area, so this leaves only the area above the springline.
            MDepth = MDepth - E
            If SLInv(CulvNo) > 0 Then
                Check = ChannelFlow(CulvNo) * GetCompNv(Dn) / (ManningEquationConstant * SLInv(CulvNo) ^ 0.5)
                HrDn = MDepth / WpArch(Dn)
            Else
                ' With no positive slope, Check = E and HrDn = 1, so the search stops when the
                ' area above the springline reaches the half area, which happens at the crown.
                Check = E
                HrDn = 1
            End If
            If MDepth * HrDn ^ 0.667 >= Check Then GoTo 9
        Next Dn
9:
    End Sub
    Public Sub BoxCalc()
        'Outlet control calculations for box culverts
        Dim e, dc As Single
        Dim S As Single
        ' dc is a convergence tolerance here, 0.02 in metric and 0.05 otherwise, not a critical
        ' depth.
        If GoMetric = True Then
            dc = 0.02
        Else
            dc = 0.05
        End If
        DepthDown(CulvNo) = HglDown(CulvNo) - InvD(CulvNo)
        If DepthDown(CulvNo) > PRise(CulvNo) Then DepthDown(CulvNo) = PRise(CulvNo)
        AreaDown(CulvNo) = DepthDown(CulvNo) * PSpan(CulvNo)
        If DepthDown(CulvNo) = PRise(CulvNo) Then
            Wp = 2 * DepthDown(CulvNo) + 2 * PSpan(CulvNo)
        Else
            Wp = 2 * DepthDown(CulvNo) + PSpan(CulvNo)
        End If
        HrDn = AreaDown(CulvNo) / Wp
        VelocityDown(CulvNo) = ChannelFlow(CulvNo) / AreaDown(CulvNo)
        ' GetCompNv returns the plain n for closed boxes and a blended n for open-bottom boxes.
        EnergySlopeDown(CulvNo) = (ChannelFlow(CulvNo) * GetCompNv(DepthDown(CulvNo)) / (ManningEquationConstant * AreaDown(CulvNo) * HrDn ^ 0.667)) ^ 2
        VelocityHeadDown(CulvNo) = VelocityDown(CulvNo) ^ 2 / (2 * Gravity)

        Fin = 0
        TLess = 0
        D14 = 1000000
        Tcr = CritDepth(CulvNo)
        If HglDown(CulvNo) >= PRise(CulvNo) + InvU(CulvNo) Then Stp = 1 Else Stp = 0
        If HglDown(CulvNo) >= PRise(CulvNo) + InvU(CulvNo) Then GoTo 15
        e = HglDown(CulvNo) - InvU(CulvNo)
        If e < CritDepth(CulvNo) Then e = CritDepth(CulvNo)
        T = e + 0.001
        GoTo 14
16:     T = T + 0.01
17:     HglUp(CulvNo) = T + InvU(CulvNo)
        GoTo 11
15:     HglUp(CulvNo) = HglDown(CulvNo)
11:     DepthUp(CulvNo) = HglUp(CulvNo) - InvU(CulvNo)
        If DepthUp(CulvNo) > PRise(CulvNo) Then DepthUp(CulvNo) = PRise(CulvNo)
        AreaUp(CulvNo) = DepthUp(CulvNo) * PSpan(CulvNo)

        If DepthUp(CulvNo) = PRise(CulvNo) Then
            Wp = 2 * DepthUp(CulvNo) + 2 * PSpan(CulvNo)
        Else
            Wp = 2 * DepthUp(CulvNo) + PSpan(CulvNo)
        End If
        HrUp = AreaUp(CulvNo) / Wp
        VelocityUp(CulvNo) = ChannelFlow(CulvNo) / AreaUp(CulvNo)
        EnergySlopeUp(CulvNo) = (ChannelFlow(CulvNo) * GetCompNv(DepthUp(CulvNo)) / (ManningEquationConstant * AreaUp(CulvNo) * HrUp ^ 0.667)) ^ 2
        VelocityHeadUp(CulvNo) = VelocityUp(CulvNo) ^ 2 / (2 * Gravity)

        S = (EnergySlopeUp(CulvNo) + EnergySlopeDown(CulvNo)) / 2
        SLInv(CulvNo) = (InvU(CulvNo) - InvD(CulvNo)) / CulvLength(CulvNo)
        D22 = CulvLength(CulvNo) * S + HglDown(CulvNo) + VelocityHeadDown(CulvNo) - VelocityHeadUp(CulvNo)

        If T = Tcr Then GoTo 22
        If Math.Abs(HglUp(CulvNo) - D22) < dc And Fin = 1 Then GoTo 22
        If Fin = 1 Then GoTo 12
        D13 = Math.Abs(D22 - HglUp(CulvNo))
        ' TLess changes only on a strict improvement, so a tie keeps the earlier depth.
        If D13 < D14 Then
            D14 = D13
            TLess = T
        End If
        If Stp = 1 Then GoTo 18
14:     If T <= PRise(CulvNo) Then GoTo 16
        Fin = 1
        T = TLess
        ' T = 0 means no trial was recorded, so label 19 uses critical depth.
        If T = 0 Then GoTo 19
        GoTo 17
18:     HglUp(CulvNo) = D22
        If D22 < InvU(CulvNo) + PRise(CulvNo) Or D22 < HglDown(CulvNo) Then GoTo 19 Else GoTo 22
12:     T = PRise(CulvNo)
        Stp = 1
        HglUp(CulvNo) = InvU(CulvNo) + PRise(CulvNo)
        Fin = 0
        GoTo 11
19:     T = Tcr
        GoTo 17
22:     D13 = 0
        Fin = 0
        TLess = 0
        DepthUp(CulvNo) = HglUp(CulvNo) - InvU(CulvNo)
    End Sub
    ''' <summary>
    ''' Searches from just past π, the springline, upward by 0.01 until specific energy rises.
    ''' Subtracting PRise makes ea zero at T = π, and subtracting HalfArea keeps only the
    ''' area above the springline. Tcr and CritDepth both end holding the depth ea.
    ''' </summary>
    Public Sub CriticalArch()

        Dim emin, ea As Single
        Dim ee As Single
        Dim vol_ch As Single

        emin = 100000
        vol_ch = PRise(CulvNo) * 2
        ' The search begins one step above π, where the area above the springline is close to
        ' zero.
        T = Math.PI + 0.01
        Do
            ea = vol_ch * 0.5 * (1.0# - Math.Cos(T * 0.5))
            ea -= vol_ch * 0.5
            ee = emin
            AreaDown(CulvNo) = PSpan(CulvNo) * vol_ch * 0.125 * (T - Math.Sin(T))
            AreaDown(CulvNo) = AreaDown(CulvNo) - HalfArea 'Remove the area below the springline
            emin = ea + (ChannelFlow(CulvNo) * ChannelFlow(CulvNo)) / (2 * Gravity * AreaDown(CulvNo) * AreaDown(CulvNo))
            Tcr = T

            If emin > ee And T > Math.PI + 0.01 Then GoTo 2

            T = T + 0.01
        Loop While T <= 6.283
2:      Ndas = 0
        CritDepth(CulvNo) = ea
        Tcr = CritDepth(CulvNo)
        ' The ratio uses the area at the found depth, as in the circular routine, to give critical
        ' energy over rise.
        HcOvrD = ((ChannelFlow(CulvNo) / AreaDown(CulvNo)) ^ 2 / (2 * Gravity))
        HcOvrD = (HcOvrD + CritDepth(CulvNo)) / PRise(CulvNo)
    End Sub

    Public Sub SuperCrit(X As Integer, Tcr As Single)
        'Supercritical flow in the barrel: computes the water surface profile
        'from both ends and locates a hydraulic jump where the momentum
        'of the two profiles match

        Dim Ta As Single
        ' Two ten-step marches are run: one from the outlet with energy balances, one from the
        ' inlet starting at critical depth. A momentum value is recorded at every station.
        Dim S, AUp, ADn, VelUp, VelDn As Single
        Dim HvDnX, HvUpX, SfDn, SfUp, SfAvg, ElA, ElB, BotEl, TartEl, Tol As Single
        Dim KJ As Integer
        Dim VINTA, ReK As Single
        Dim J As Integer
        Dim Cv As Integer = 10 '10 intervals along the barrel
        D13 = 0
        D14 = 0
        D22 = 0
        TLess = 0
        Fin = 0
        Stp = 0
        T = 0
        Tx = 0
        VINTA = 0
        If GoMetric Then Tol = 0.015 Else Tol = 0.05
        ' Each array holds entries 0 to Cv. Entry 0 is the starting end of its march, and station
        ' J lies J/Cv of CulvLength from that end.
        Dim YJ(Cv), Y(Cv), MJ(Cv), M(Cv), HJ(Cv), HV(Cv) As Single

        'Starting values at the outlet
        Y(0) = DepthDown(X)
        ADn = AreaDown(X)
        VelDn = VelocityDown(X)
        ElA = HglDown(X)

        ' Each step moves one tenth of CulvLength upstream from the outlet. BotEl and TartEl are
        ' the invert elevations at the two ends of the step.
        For J = 1 To Cv 'Loop computing points along the pipe
            BotEl = InvD(X) + SLInv(X) * (J - 1) / Cv * CulvLength(X)
            TartEl = InvD(X) + SLInv(X) * J / Cv * CulvLength(X)
            VINTA = Y(J - 1)

            Select Case CuShape(X)
                Case 0 'Circular
                    ' Ta bounds the scan: 6.28 rad for a circle and the rise for a rectangle.
                    Ta = 6.28
                    If VINTA >= PRise(X) Then
                        ADn = PRise(X) * PRise(X) * 0.78525
                        T = Math.PI * 2.0#
                    Else
                        S = PRise(X) * 0.5 - VINTA
                        Tx = ((PRise(X) * 0.5) ^ 2 - S * S) ^ 0.5
                        Select Case S
                            Case 0
                                T = Math.PI
                            Case Is < 0
                                S *= -1
                                T = Math.PI + 2 * Math.Atan(S / Tx)
                            Case Else
                                T = 2 * Math.Atan(Tx / S)
                        End Select
                        ADn = PRise(X) * PRise(X) * 0.125 * (T - Math.Sin(T))
                    End If
                    HrDn = (PRise(X) * 0.25 * (1 - (Math.Sin(T) / T)))
                Case 1 'Rectangular
                    Ta = PRise(X)
                    If VINTA >= PRise(X) Then
                        ADn = PRise(X) * PSpan(X)
                        Wp = 2 * PRise(X) + 2 * PSpan(X)
                    Else
                        ADn = VINTA * PSpan(X)
                        Wp = 2 * VINTA + PSpan(X)
                    End If
                    HrDn = ADn / Wp
                    ' For rectangles the parameter Tcr is replaced by the critical depth, since
                    ' the scan variable is then a depth.
                    Tcr = CritDepth(X)
            End Select
            VelDn = ChannelFlow(X) / ADn
            SfDn = ChannelFlow(X) * CulvertManningN(X) / (ManningEquationConstant * ADn * HrDn ^ 0.667)
            SfDn *= SfDn
            HvDnX = VelDn * VelDn / (2 * Gravity)
            Y(J) = Y(J - 1)

            If Y(J) > PRise(X) Then Y(J) = PRise(X)
            If ElA >= PRise(X) + TartEl Then T = Math.PI * 2.0#

            Fin = 0
            TLess = 0
            D14 = 10000000.0#
            If ElA >= PRise(X) + TartEl Then Stp = 1 Else Stp = 0
            If ElA >= PRise(X) + TartEl Then GoTo 32
            ' The scan starts from Tcr; control reaches label 60 first, so the first trial is one
            ' step beyond it.
            T = Tcr
            GoTo 60
50:         T = T + 0.01
45:         If CuShape(X) = 1 Then
                VINTA = T
                ' A zero depth is replaced by Tcr so that the area below is not zero.
                If VINTA = 0 Then VINTA = Tcr
            Else
                VINTA = PRise(X) * 0.5 * (1.0# - Math.Cos(T * 0.5))
            End If
            ElB = VINTA + TartEl
            GoTo 81
32:         ElB = ElA
81:         If CuShape(X) = 1 Then
                If VINTA >= PRise(X) Then
                    AUp = PRise(X) * PSpan(X)
                    Wp = 2 * PRise(X) + 2 * PSpan(X)
                Else
                    AUp = VINTA * PSpan(X)
                    Wp = 2 * VINTA + PSpan(X)
                End If
                HrUp = AUp / Wp
            Else 'Round pipe
                AUp = PRise(X) * PRise(X) * 0.125 * (T - Math.Sin(T))
                HrUp = (PRise(X) * 0.25 * (1 - (Math.Sin(T) / T)))
            End If
            VelUp = ChannelFlow(X) / AUp
            SfUp = ChannelFlow(X) * CulvertManningN(X) / (ManningEquationConstant * AUp * HrUp ^ 0.667)
            SfUp *= SfUp
            HvUpX = VelUp ^ 2 / (2 * Gravity)
            SfAvg = (SfUp + SfDn) * 0.5
            'Energy balance over the interval
            D22 = CulvLength(X) / Cv * SfAvg + ElA + HvDnX - HvUpX
            If T = Tcr Then GoTo 22
            ' Tol is 0.015 in metric and 0.05 otherwise.
            If Math.Abs(ElB - D22) < Tol And Fin = 1 Then GoTo 22
            If Fin = 1 Then GoTo 53
            D13 = Math.Abs(D22 - ElB)
            If D13 < D14 Then D14 = D13
            If D14 = D13 Then TLess = T
            If Stp = 1 Then GoTo 61
60:         If T <= Ta Then GoTo 50
            Fin = 1
            T = TLess
            GoTo 45
61:         ElB = D22
            ' A full-flow grade below the crown or below the previous grade sends the search back
            ' to critical at label 52.
            If D22 < TartEl + PRise(X) Or D22 < ElA Then GoTo 52
            GoTo 22
53:         If CuShape(X) = 1 Then T = PRise(X) Else T = Math.PI * 2.0#
            Stp = 1
            ElB = TartEl + PRise(X)
            Fin = 0
            GoTo 81
52:         T = Tcr
            GoTo 45
22:         D13 = 0
            Fin = 0
            TLess = 0
            Y(J) = ElB - TartEl
            If Y(J) > PRise(X) Then Y(J) = PRise(X)
            'Momentum function at this point
            If CuShape(X) = 1 Then
                ' ReK is the centroid depth: half the depth for a rectangle, a table fraction of
                ' the rise for a circle. When the grade is above the depth, which is capped at the
                ' rise, the pressure head replaces it.
                ReK = Y(J) * 0.5
                If ElB - TartEl > Y(J) Then ReK = ElB - TartEl
            Else
                ReK = GetCentroid(Y(J) / PRise(X))
                ReK *= PRise(X)
                If ElB - TartEl > Y(J) Then ReK = ElB - TartEl
            End If
            ' Momentum is Q²/(gA) + ReK·A. The jump search compares this against the inlet march
            ' at the same station.
            M(J) = ChannelFlow(X) ^ 2 / (Gravity * AUp)
            M(J) = M(J) + ReK * AUp
            HV(J) = VelUp ^ 2 / (2 * Gravity)
            ElA = ElB

        Next J

        'Starting values at the inlet
        YJ(0) = HglUp(X) - InvU(X)
        AUp = AreaUp(X)
        VelUp = VelocityUp(X)
        ' The inlet march starts at critical depth at the inlet and moves downstream.
        ElB = CritDepth(X) + InvU(X)

        For J = 1 To Cv 'Loop computing points along the pipe
            TartEl = InvU(X) - SLInv(X) * (J - 1) / Cv * CulvLength(X)
            BotEl = InvU(X) - SLInv(X) * J / Cv * CulvLength(X)
            VINTA = YJ(J - 1)
            Select Case CuShape(X)
                Case 0 'Circular
                    Ta = 6.28
                    If VINTA >= PRise(X) Then
                        AUp = PRise(X) * PRise(X) * 0.78525
                        T = Math.PI * 2.0#
                    Else
                        S = PRise(X) * 0.5 - VINTA
                        Tx = ((PRise(X) * 0.5) ^ 2 - S * S) ^ 0.5
                        Select Case S
                            Case 0
                                T = Math.PI
                            Case Is < 0
                                S *= -1
                                T = Math.PI + 2 * Math.Atan(S / Tx)
                            Case Else
                                T = 2 * Math.Atan(Tx / S)
                        End Select
                        AUp = PRise(X) * PRise(X) * 0.125 * (T - Math.Sin(T))
                    End If
                    HrUp = (PRise(X) * 0.25 * (1 - (Math.Sin(T) / T)))
                Case 1 'Rectangular
                    Ta = PRise(X)
                    If VINTA >= PRise(X) Then
                        AUp = PRise(X) * PSpan(X)
                        Wp = 2 * PRise(X) + 2 * PSpan(X)
                    Else
                        AUp = VINTA * PSpan(X)
                        Wp = 2 * VINTA + PSpan(X)
                    End If
                    HrUp = AUp / Wp
                    Tcr = CritDepth(X)
            End Select

            VelUp = ChannelFlow(X) / AUp
            SfUp = ChannelFlow(X) * CulvertManningN(X) / (ManningEquationConstant * AUp * HrUp ^ 0.667)
            SfUp *= SfUp
            HvUpX = VelUp * VelUp / (2 * Gravity)
            YJ(J) = YJ(J - 1)
            If YJ(J) > PRise(X) Then YJ(J) = PRise(X)

            Fin = 0
            TLess = 0
            D14 = 10000000.0#
            Stp = 0
            ' Starting at zero and stopping at Tcr − 0.01 restricts this march to depths below
            ' critical.
            T = 0
            GoTo 160
150:        T = T + 0.01
145:        If CuShape(X) = 1 Then
                VINTA = T
            Else
                VINTA = PRise(X) * 0.5 * (1 - Math.Cos(T * 0.5))
            End If

            ElA = VINTA + BotEl

            If CuShape(X) = 1 Then
                If VINTA >= PRise(X) Then
                    ADn = PRise(X) * PSpan(X)
                    Wp = 2 * PRise(X) + 2 * PSpan(X)
                Else
                    ADn = VINTA * PSpan(X)
                    Wp = 2 * VINTA + PSpan(X)
                End If
                HrDn = (ADn / Wp)
            Else
                ADn = PRise(X) * PRise(X) * 0.125 * (T - Math.Sin(T))
                HrDn = (PRise(X) * 0.25 * (1 - (Math.Sin(T) / T)))
            End If
            VelDn = ChannelFlow(X) / ADn
            SfDn = ChannelFlow(X) * CulvertManningN(X) / (ManningEquationConstant * ADn * HrDn ^ 0.667)
            SfDn *= SfDn
            HvDnX = VelDn ^ 2 / (2 * Gravity)
            SfAvg = (SfDn + SfUp) * 0.5
            ' Energy balance going downstream: the lower end carries the upper-end energy less the
            ' friction loss over one tenth of CulvLength.
            D22 = ElB + HvUpX - HvDnX - CulvLength(X) / Cv * SfAvg
            If T = Tcr Then GoTo 122
            ' On the second pass the best candidate is accepted without a tolerance test.
            If Fin = 1 Then GoTo 122
            D13 = Math.Abs(D22 - ElA)
            If D13 < D14 Then
                D14 = D13
                TLess = T
            End If
            If Stp = 1 Then GoTo 161
160:        If T <= Tcr - 0.01 Then GoTo 150
            Fin = 1
            T = TLess
            GoTo 145
161:        ElA = D22
            ' A full-flow grade below the crown or above the upstream grade sends the search back
            ' to critical.
            If D22 < BotEl + PRise(X) Or D22 > ElB Then
                T = Tcr
                GoTo 145
            End If
122:        D13 = 0
            Fin = 0
            TLess = 0
            YJ(J) = ElA - BotEl
            If YJ(J) > PRise(X) Then YJ(J) = PRise(X)
            If CuShape(X) = 1 Then
                ReK = YJ(J) * 0.5
            Else
                ReK = GetCentroid(YJ(J) / PRise(X))
                ReK *= PRise(X)
            End If
            MJ(J) = ChannelFlow(X) ^ 2 / (Gravity * ADn)
            MJ(J) = MJ(J) + ReK * ADn
            HJ(J) = VelDn ^ 2 / (2 * Gravity)
            ElB = ElA

        Next J
        HglJunction2(X) = 0
        HglJunction1(X) = 0
        JumpLocation(X) = 0
        JmpLen(X) = 0
        Jump(X) = False
        VelocityHeadJunction2(X) = 0
        VelocityHeadJunction1(X) = 0
        ' Station J from the outlet is the same place as station KJ = Cv − J from the inlet. J
        ' runs downward from Cv − 1, so the first match found is the one nearest the inlet.
        For J = Cv - 1 To 1 Step -1
            KJ = Cv - J

            'Find where the supercritical momentum first reaches the subcritical momentum
            If M(J) >= MJ(KJ) Then
                JumpLocation(X) = J / Cv * CulvLength(X)
                ' The jump length is taken as 5 times the depth at that station.
                JmpLen(X) = Y(J) * 5
                ' A jump that would end within the last tenth of the barrel is dropped, and the
                ' search ends.
                If JumpLocation(X) + JmpLen(X) > CulvLength(X) - CulvLength(X) / Cv Then
                    JumpLocation(X) = 0
                    JmpLen(X) = 0
                    Exit For
                End If
                If J = 0 Then
                    HglJunction2(X) = HglDown(X)
                    VelocityHeadJunction2(X) = VelocityHeadDown(X)
                Else
                    HglJunction2(X) = InvD(X) + SLInv(X) * JumpLocation(X) + Y(J)
                    VelocityHeadJunction2(X) = HV(J)
                End If
                ' The downstream end of the jump lies JmpLen further along, at the invert there
                ' plus the inlet-march depth.
                HglJunction1(X) = InvD(X) + SLInv(X) * (JumpLocation(X) + JmpLen(X)) + YJ(KJ)
                VelocityHeadJunction1(X) = HJ(KJ)
                Jump(X) = True
                Exit Sub
            End If
        Next J
        ' With no momentum match, the outlet takes the inlet march's final values if StartHG is
        ' critical or normal depth, or if that march reaches the outlet at or below critical
        ' depth.
        If StartHG(X) = "Critical Depth" Or StartHG(X) = "Normal Depth" Or ElA - InvD(X) <= CritDepth(X) Then
            'No jump: use the supercritical profile at the outlet
            HglDown(X) = ElA
            VelocityDown(X) = VelDn
            DepthDown(X) = ElA - InvD(X)
            AreaDown(X) = ADn
            VelocityHeadDown(X) = VelDn * VelDn / (2 * Gravity)
            EglDown(X) = HglDown(X) + VelocityHeadDown(X)
        Else
            ' Otherwise the jump is placed at the first outlet-march station within 0.01 ×
            ' SIFeetFactor of critical depth. Its length is trimmed so it ends 2 × SIFeetFactor
            ' short of CulvLength.
            For J = 1 To Cv - 1

                'Find where the depth first equals critical depth
                If Math.Abs(Y(J) - CritDepth(X)) <= 0.01 * SIFeetFactor Then
                    JumpLocation(X) = J / Cv * CulvLength(X)
                    JmpLen(X) = Y(J) * 5
                    If JumpLocation(X) + JmpLen(X) > CulvLength(X) - 2 * SIFeetFactor Then JmpLen(X) = CulvLength(X) - JumpLocation(X) - 2 * SIFeetFactor
                    If JmpLen(X) < 0 Then JmpLen(X) = 0
                    HglJunction2(X) = InvD(X) + SLInv(X) * JumpLocation(X) + Y(J)
                    VelocityHeadJunction2(X) = HV(J)
                    HglJunction1(X) = InvD(X) + SLInv(X) * (JumpLocation(X) + JmpLen(X)) + YJ(Cv - J)
                    VelocityHeadJunction1(X) = HJ(Cv - J)
                    Jump(X) = True
                    Exit For
                End If
            Next J
        End If
    End Sub
    Public Function GetCentroid(Cy As Single) As Single
        'Returns the centroid depth as a proportion of the culvert height, given
        'the proportional depth of water in the culvert.
        Dim I As Integer
        Dim RT As Single
        'Values are stored by percent
        I = CInt(Cy * 100)
        ' CInt rounds to the nearest percent, with halves going to the even number: 0.456 becomes
        ' 46 and 0.125 becomes 12.
        RT = Centroid(I)
        Return RT
    End Function
    Public Function WpArch(h As Single) As Single
        'Returns the wetted perimeter of an arch culvert for the given depth
        'measured from the invert of the full ellipse.

        Dim Rise_ch As Double
        Dim Span_ch As Double
        Dim RT, ALPH As Double
        Dim D, A As Single

        ' Rise_ch is the mean of the two semi-axes PRise and PSpan/2, used as one radius. Span_ch
        ' is the vertical semi-axis, and h is measured from the invert of the full ellipse.
        Rise_ch = (PRise(CulvNo) + PSpan(CulvNo) * 0.5) * 0.5
        Span_ch = PRise(CulvNo)
        A = Span_ch * 2 - h
        ' A is the distance from the crown down to the water. Example: rise 3, span 8, h = 4.5
        ' gives Rise_ch 3.5, A 1.5 and ALPH ≈ 2.094, so the wetted perimeter is 3.5 × (π − 2.094)
        ' + 8 ≈ 11.67.
        ALPH = 2 * Math.Acos((Span_ch - A) / Span_ch)
        D = Rise_ch * ALPH
        D = (Math.PI * Rise_ch - D)
        ' The span is added as the bed or springline width. At h = rise the arc term is zero, and
        ' at h = 2 × rise it equals π × Rise_ch, matching HalfWP.
        D = D + PSpan(CulvNo)
        RT = D

        Return RT
    End Function
    Public Sub GetCircEmbedProp(D As Single)
        'Sets the flow area and wetted perimeters of an embedded circular culvert at depth D
        Dim Area_ch, Wp_ch As Single
        Dim Tmax, Tx, ea As Single
        Dim TCrown As Double
        Dim embed_ch, embed_ac, rwp, embedyc As Single
        ' Works out the bed segment first and then the full-circle segment at depth D, and
        ' subtracts one from the other. Example: diameter 6 and bed 1.5 give angle ≈ 2.094, bed
        ' area ≈ 5.53, bed width 2√(1.5 × 4.5) ≈ 5.20 and bed arc ≈ 6.28.
        embed_ch = PSpan(CulvNo) - PRise(CulvNo)
        embed_ac = 0
        rwp = 0
        embedyc = 0
        'Area and perimeter of the embedded segment
        Tmax = PSpan(CulvNo)
        ea = Tmax * 0.5 - embed_ch
        Tx = ((Tmax * 0.5) ^ 2 - ea * ea) ^ 0.5
        TCrown = 0
        Select Case ea
            Case 0
                TCrown = Math.PI
            Case Is < 0
                ea *= -1
                TCrown = Math.PI + 2 * Math.Atan(ea / Tx)
            Case Else
                TCrown = 2 * Math.Atan(Tx / ea)
        End Select
        embed_ac = Tmax ^ 2 * 0.125 * (TCrown - Math.Sin(TCrown))
        rwp = 2 * Math.Sqrt(embed_ch * (Tmax - embed_ch))
        embedyc = TCrown * 0.5 * Tmax
        'Area and perimeter of the full circle below depth D
        If D >= Tmax Then
            ' At full depth the example above gives 28.27 − 5.53 ≈ 22.74 of open area and π × 6 −
            ' 6.28 ≈ 12.57 of wall perimeter.
            Area_ch = Tmax ^ 2 * 0.78525
            Wp_ch = Math.PI * Tmax
        Else
            ea = Tmax * 0.5 - D
            Tx = ((Tmax * 0.5) ^ 2 - ea * ea) ^ 0.5
            TCrown = 0
            Select Case ea
                Case 0
                    TCrown = Math.PI
                Case Is < 0
                    ea *= -1
                    TCrown = Math.PI + 2 * Math.Atan(ea / Tx)
                Case Else
                    TCrown = 2 * Math.Atan(Tx / ea)
            End Select
            Area_ch = Tmax ^ 2 * 0.125 * (TCrown - Math.Sin(TCrown))
            Wp_ch = TCrown * 0.5 * Tmax
        End If
        'Subtract the embedded segment
        EmbedArea = Area_ch - embed_ac
        EmbedWpBot = rwp
        EmbedWpSide = Wp_ch - embedyc
        ' These fields are module state, so every call, including the ones GetCompNv makes,
        ' overwrites what the previous call stored.
        EmbedDepth = embed_ch
        AreaOfEmbed = embed_ac
        'Make sure area and wetted perimeters are not negative
        If EmbedArea < 0 Then EmbedArea = 0
        If EmbedWpBot < 0 Then EmbedWpBot = 0
        If EmbedWpSide < 0 Then EmbedWpSide = 0
        ' A D at or below the bed would give a negative area; clamping it to zero keeps later
        ' divisions by perimeter from seeing negative values.
        If AreaOfEmbed < 0 Then AreaOfEmbed = 0
    End Sub
    Public Function GetCompNv(h As Single) As Object
        'Returns the composite value of n depending on the culvert
        Dim NvOpenBottom As Single = My.Settings.nvOpenBottom
        Dim wp_l, wp_b As Single
        ' Blends wall and bed roughness as ((Pwall·n^1.5 + Pbed·nbed^1.5)/P)^0.667. Example: a 10
        ' ft wall at 0.024 and a 6 ft bed at 0.035 give about 0.0283.
        Select Case CuShape(CulvNo)
            Case 4 'Arch - open bottom
                wp_l = WpArch(h) - PSpan(CulvNo)
                wp_b = PSpan(CulvNo)
            Case 6 'Embedded circular
                ' For embedded pipes this call also refreshes the shared Embed fields, which
                ' NormalDepthCirEmbed reads right after calling GetCompNv.
                GetCircEmbedProp(h)
                wp_l = EmbedWpSide
                wp_b = EmbedWpBot
            Case 7 'Rectangular open bottom
                wp_l = h * 2
                ' An open-bottom box adds its roof to the wall perimeter only once h reaches the
                ' rise.
                If h >= PRise(CulvNo) Then wp_l = wp_l + PSpan(CulvNo)
                wp_b = PSpan(CulvNo)

            Case Else
                ' Closed shapes other than 4, 6 and 7 use the culvert's own n without blending.
                Return CulvertManningN(CulvNo)
        End Select
        Dim x As Object = (wp_l * CulvertManningN(CulvNo) ^ 1.5 + wp_b * NvOpenBottom ^ 1.5) / (wp_l + wp_b)
        x = x ^ 0.667
        Return x
    End Function

    Public Function GetHgDn(Z As Integer) As Single
        'Returns the hydraulic grade elevation in downstream channel Z for the culvert flow
        Dim RT As Single = 0
        Dim Totq_ch, VNC As Single
        Dim ChZ As Integer
        Dim u, TotAr As Single
        Dim BotEl, TopEl, Dep As Single
        ' Uses QTotal when it is set; otherwise it uses ChannelFlow times BarrelCount, so the
        ' channel carries every barrel's flow.
        If QTotal(CulvNo) > 0 Then
            Totq_ch = QTotal(CulvNo)
        Else
            Totq_ch = ChannelFlow(CulvNo) * BarrelCount(CulvNo)
        End If

        VNC = ChannelFlow(CulvNo) / BarrelCount(CulvNo)
        ChZ = ChannelNumber
        ' ChannelNumber is switched to Z for the scan and restored afterwards, so its value is
        ' unchanged when the function returns.
        ChannelNumber = Z
        BotEl = 0.01
        TopEl = ChDepthDia(ChannelNumber)
        ' Depth steps by 0.01 up to the channel's full depth, and the first depth whose Manning
        ' capacity reaches the total flow gives the water surface.
        For Dep = BotEl To TopEl + 0.001 Step BotEl
            Call ComputeArea(Dep)
            If ChType(ChannelNumber) = 3 Then
                ' For channel type 3 the composite n is recomputed from the per-depth tables
                ' before the capacity is computed.
                ChannelManningN(ChannelNumber) = (CompNV(ChannelNumber) / ChannelWettedPerimeterTable(ChannelNumber, 0)) ^ 0.667
                ChannelCompositeNTable(ChannelNumber, 0) = ChannelManningN(ChannelNumber)
            End If
            TotAr = ManningEquationConstant * ChArea(ChannelNumber, 0) * (ChArea(ChannelNumber, 0) / ChannelWettedPerimeterTable(ChannelNumber, 0)) ^ 0.667
            ' ChSlinv is a percent, so 0.01 converts it to a slope before the square root.
            TotAr *= (ChSlinv(ChannelNumber) * 0.01) ^ 0.5
            TotAr /= ChannelManningN(ChannelNumber)
            If TotAr >= Totq_ch Then
                'Return the water surface elevation in the channel
                RT = Dep + ChInvEl(ChannelNumber)
                ChannelHgl(CulvNo) = RT
                ChannelVelocity(CulvNo) = Totq_ch / ChArea(ChannelNumber, 0)
                u = ChannelVelocity(CulvNo)
                ChannelEgl(CulvNo) = ChannelHgl(CulvNo) + u ^ 2 / (2 * Gravity)
                Exit For
            End If
        Next Dep
        ChannelNumber = ChZ
        ' A section depth of zero means the loop never ran, so RT is still 0 and the missing-data
        ' message is shown.
        If RT = 0 And TopEl = 0 Then
            'Channel without section data
            Msg = "Incomplete downstream channel data."
            MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK, MessageBoxImage.Information)
            ErrorCalcStop = True
            Return RT
        End If
        ' Dep past the section depth means no depth carried the flow; the message is shown and RT
        ' stays 0.
        If Dep > TopEl And TopEl > 0 Then 'Channel too shallow to carry the flow
            Msg = "Total depth in downstream channel exceeded."
            MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK, MessageBoxImage.Information)
            ErrorCalcStop = True
            Return RT

        End If
        Return RT
    End Function
    Public Function GetAveDepth(D As Single) As Object
        'Returns the average flow depth over the roadway section and sets its top width
        Dim RT As Object
        ' D is a water-surface level compared directly with the point elevations. Each wet segment
        ' adds a trapezoid, and partly wet segments interpolate their wet width.
        Dim j, Tus, TArea, hyd As Single
        Dim hm_ch, hd_ch, au, cu As Single
        au = 0
        TArea = 0
        hm_ch = D
        'Summation of area and top width
        For ItemIndex = 1 To MaxSecPts
            ' A point whose station and elevation are both zero is treated as empty and skipped.
            If TopStaEl(ItemIndex, 0, CulvNo) > 0 Or TopStaEl(ItemIndex, 1, CulvNo) > 0 Then
                If hm_ch > TopStaEl(ItemIndex, 1, CulvNo) And ItemIndex > 1 Then
                    hd_ch = hm_ch - TopStaEl(ItemIndex, 1, CulvNo)
                    ' Water below the previous point's elevation wets only part of the segment,
                    ' found by interpolating along it. Example: points (0,10), (10,8), (20,10)
                    ' with D = 9 give 5 wet units here, at mean depth 0.5.
                    If hm_ch <= TopStaEl(ItemIndex - 1, 1, CulvNo) Then
                        Tus = TopStaEl(ItemIndex, 0, CulvNo) - TopStaEl(ItemIndex - 1, 0, CulvNo)
                        Tus *= TopStaEl(ItemIndex - 1, 1, CulvNo) - hm_ch
                        Tus /= Math.Abs(TopStaEl(ItemIndex, 1, CulvNo) - TopStaEl(ItemIndex - 1, 1, CulvNo))
                        j = 0
                        cu = TopStaEl(ItemIndex, 0, CulvNo) - (TopStaEl(ItemIndex - 1, 0, CulvNo) + Tus)
                    Else
                        j = hm_ch - TopStaEl(ItemIndex - 1, 1, CulvNo)
                        cu = TopStaEl(ItemIndex, 0, CulvNo) - TopStaEl(ItemIndex - 1, 0, CulvNo)
                    End If
                    hyd = (hd_ch + j) * 0.5
                    au = au + (cu * hyd)
                    TArea = TArea + cu
                ElseIf hm_ch <= TopStaEl(ItemIndex, 1, CulvNo) And ItemIndex > 1 And hm_ch > TopStaEl(ItemIndex - 1, 1, CulvNo) Then
                    ' A rising segment that is partly wet is handled the same way. The example's
                    ' second segment adds another 5 units at 0.5, so the average depth is 5/10 =
                    ' 0.5 and RdTopWid is 10.
                    j = hm_ch - TopStaEl(ItemIndex - 1, 1, CulvNo)
                    If hm_ch <= TopStaEl(ItemIndex, 1, CulvNo) Then
                        Tus = TopStaEl(ItemIndex, 0, CulvNo) - TopStaEl(ItemIndex - 1, 0, CulvNo)
                        Tus *= TopStaEl(ItemIndex, 1, CulvNo) - hm_ch
                        Tus /= TopStaEl(ItemIndex, 1, CulvNo) - TopStaEl(ItemIndex - 1, 1, CulvNo)
                        hd_ch = 0
                        cu = TopStaEl(ItemIndex, 0, CulvNo) - Tus - TopStaEl(ItemIndex - 1, 0, CulvNo)
                    Else
                        hd_ch = hm_ch - TopStaEl(ItemIndex, 1, CulvNo)
                        cu = TopStaEl(ItemIndex, 0, CulvNo) - TopStaEl(ItemIndex - 1, 0, CulvNo)
                    End If
                    hyd = (hd_ch + j) * 0.5
                    au = au + (cu * hyd)
                    TArea = TArea + cu
                End If
            End If
        Next ItemIndex
        ' With no wet width, both results are zero, which avoids dividing by zero.
        If TArea > 0 Then
            RT = au / TArea
            RdTopWid(CulvNo) = TArea
        Else
            RT = 0
            RdTopWid(CulvNo) = 0
        End If
        Return RT
    End Function
    Public Function FindMaxSta(Z As Integer) As Single
        'Returns the largest station of section Z and sets the elevation there
        Dim RT As Single
        ' Keeps the largest station among points with a positive elevation and the elevation at
        ' that point. With no such point, both the result and ElAtMaxSta are 0.
        Dim I As Integer
        RT = 0
        ElAtMaxSta = 0
        For I = 1 To MaxSecPts
            If TopStaEl(I, 1, Z) > 0 Then
                If TopStaEl(I, 0, Z) > RT Then
                    RT = TopStaEl(I, 0, Z)
                    ElAtMaxSta = TopStaEl(I, 1, Z)
                End If
            End If
        Next
        Return RT
    End Function
End Module
