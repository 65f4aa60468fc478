Imports System.Windows
Imports System.Windows.Media

''' <summary>
''' The water-surface profile and the routines it rests on: section geometry and conveyance,
''' the standard-step energy balance between sections, the flow through bridges, culverts and
''' over weirs, bridge scour, centroids and overbank reach lengths. Sections are numbered from
''' downstream (1) to upstream (TotSec); RlLOB/RlCh/RlROB(X) is the reach from X - 1 to X, and a
''' structure's reach ends at its face, half its width BrWid from its station.
''' </summary>
Module Hydraulics

    ''' <summary>Set when the culvert data change, so the base rating curve is recalculated.</summary>
    Friend HydModified As Boolean = True
    ''' <summary>Base rating curve of culvert SecNo: flow and headwater, points 0 to BaseCurvePts.</summary>
    Friend Const BaseCurvePts As Integer = 20
    Friend BaseCurveQ(BaseCurvePts), BaseCurveHW(BaseCurvePts) As Single

    ''' <summary>Wetted properties of a section at one water level; index 0 LOB, 1 channel, 2 ROB.</summary>
    Friend Class SecHyd
        Friend A(2), P(2), T(2), K(2), XA(2), DA(2) As Double
        Friend At, Tt, Kt, Alpha As Double
    End Class

    ''' <summary>The known end of a reach: level, energy, conveyance and the flow of each subsection.</summary>
    Friend Structure FlowState
        Friend Ws, Eg, Hv, K As Double
        Friend Q0, Q1, Q2 As Double
    End Structure

#Region " Section geometry "

    ''' <summary>Largest station of section Z among its present points (elevation above 0); sets MaxElevRt, the elevation there.</summary>
    Public Function FindMaxSta(Z As Integer) As Single
        Dim RT As Single = 0
        MaxElevRt = 0
        For I As Integer = 1 To MaxSecPts
            If StaEl(I, 1, Z) > 0 And StaEl(I, 0, Z) > RT Then RT = StaEl(I, 0, Z) : MaxElevRt = StaEl(I, 1, Z)
        Next
        Return RT
    End Function

    ''' <summary>The present points of a section, in station order.</summary>
    Friend Sub GetSecPts(sec As Integer, ByRef xs() As Double, ByRef zs() As Double)
        Dim n As Integer = 0
        ReDim xs(MaxSecPts), zs(MaxSecPts)
        For I As Integer = 1 To MaxSecPts
            If StaEl(I, 1, sec) > 0 Then
                xs(n) = StaEl(I, 0, sec) : zs(n) = StaEl(I, 1, sec) : n += 1
            End If
        Next
        ReDim Preserve xs(Math.Max(n - 1, 0)), zs(Math.Max(n - 1, 0))
        If n = 0 Then xs = New Double() {} : zs = New Double() {}
    End Sub

    ''' <summary>Ground elevation of a section at station x, linear between points.</summary>
    Friend Function GroundAt(xs() As Double, zs() As Double, x As Double) As Double
        If xs.Length = 0 Then Return 0
        If x <= xs(0) Then Return zs(0)
        For I As Integer = 1 To xs.Length - 1
            If x <= xs(I) Then
                If xs(I) = xs(I - 1) Then Return zs(I)
                Return zs(I - 1) + (zs(I) - zs(I - 1)) * (x - xs(I - 1)) / (xs(I) - xs(I - 1))
            End If
        Next
        Return zs(xs.Length - 1)
    End Function

    Friend Function MinElev(sec As Integer) As Double
        Dim xs(), zs() As Double
        GetSecPts(sec, xs, zs)
        If zs.Length = 0 Then Return ChInvEl(sec)
        Return zs.Min()
    End Function

    ''' <summary>The invert that the plots draw critical depth from: ChInvEl, else the lowest point.</summary>
    Private Function InvertOf(sec As Integer) As Double
        If ChInvEl(sec) > 0 Then Return ChInvEl(sec)
        Return MinElev(sec)
    End Function

    Private Function NOf(j As Integer, sec As Integer) As Double
        Dim n As Double = NvCh(sec)
        If j = 0 And NvLOB(sec) > 0 Then n = NvLOB(sec)
        If j = 2 And NvROB(sec) > 0 Then n = NvROB(sec)
        If n <= 0 Then n = 0.035
        Return n
    End Function

    ''' <summary>
    ''' Area, wetted perimeter, top width and conveyance of each subsection at level wse. The
    ''' bank stations split LOB, channel and ROB. An ineffective area (StaInEffL/R: station and
    ''' elevation) carries nothing until the water rises above its elevation; a blocked one
    ''' (InEffLB/RB) raises the ground to its elevation. With opening set, the bridge opening
    ''' alone counts: between the abutments, less the piers, and closed by the low chord.
    ''' </summary>
    Friend Function SectionProps(sec As Integer, wse As Double, Optional opening As Boolean = False) As SecHyd
        Dim h As New SecHyd
        Dim xs(), zs() As Double
        GetSecPts(sec, xs, zs)
        If xs.Length < 2 Then Return h
        Dim ineffL As Boolean = StaInEffL(0, sec) > 0 And StaInEffL(1, sec) > 0
        Dim ineffR As Boolean = StaInEffR(0, sec) > 0 And StaInEffR(1, sec) > 0
        Dim eL As Double = StaInEffL(1, sec), eR As Double = StaInEffR(1, sec)
        Dim bl As Double = BStaL(sec), br As Double = BStaR(sec)
        If br <= bl Then br = xs(xs.Length - 1)
        Dim lid As Double = Double.MaxValue
        If opening And LCrdEl(sec) > 0 Then lid = LCrdEl(sec)
        Dim w As Double = Math.Min(wse, lid)

        Dim brk As New List(Of Double)(xs)
        brk.Add(bl) : brk.Add(br)
        If ineffL Then brk.Add(StaInEffL(0, sec))
        If ineffR Then brk.Add(StaInEffR(0, sec))
        If opening Then
            If StaAbR(sec) > StaAbL(sec) Then brk.Add(StaAbL(sec)) : brk.Add(StaAbR(sec))
            For p As Integer = 1 To MaxPiers
                If PierStaWid(p, 0, sec) > 0 Then
                    brk.Add(PierStaWid(p, 0, sec) - 0.5 * PierStaWid(p, 1, sec))
                    brk.Add(PierStaWid(p, 0, sec) + 0.5 * PierStaWid(p, 1, sec))
                End If
            Next
        End If
        ' Where the ground crosses a blocked area's elevation, max(ground, elevation) bends.
        For I As Integer = 1 To xs.Length - 1
            For Each e As Double In New Double() {eL, eR}
                If e > 0 And (zs(I - 1) - e) * (zs(I) - e) < 0 Then
                    brk.Add(xs(I - 1) + (xs(I) - xs(I - 1)) * (e - zs(I - 1)) / (zs(I) - zs(I - 1)))
                End If
            Next
        Next
        brk = brk.Where(Function(v) v >= xs(0) And v <= xs(xs.Length - 1)).Distinct().OrderBy(Function(v) v).ToList()

        ' Each ground segment is cut at the break stations; a piece is classed by its middle. A
        ' vertical step (two points at one station) adds only its wetted height to the perimeter.
        Dim Piece = Sub(xa As Double, za As Double, xb As Double, zb As Double)
                        Dim mid As Double = 0.5 * (xa + xb)
                        Dim j As Integer = 1
                        If mid < bl Then j = 0 Else If mid > br Then j = 2
                        If ineffL And mid < StaInEffL(0, sec) Then
                            If InEffLB(sec) Then
                                za = Math.Max(za, eL) : zb = Math.Max(zb, eL)
                            ElseIf wse <= eL Then
                                Exit Sub
                            End If
                        End If
                        If ineffR And mid > StaInEffR(0, sec) Then
                            If InEffRB(sec) Then
                                za = Math.Max(za, eR) : zb = Math.Max(zb, eR)
                            ElseIf wse <= eR Then
                                Exit Sub
                            End If
                        End If
                        If opening Then
                            If StaAbR(sec) > StaAbL(sec) And (mid < StaAbL(sec) Or mid > StaAbR(sec)) Then Exit Sub
                            For p As Integer = 1 To MaxPiers
                                If PierStaWid(p, 0, sec) > 0 And Math.Abs(mid - PierStaWid(p, 0, sec)) < 0.5 * PierStaWid(p, 1, sec) Then Exit Sub
                            Next
                        End If
                        If xb > xa Then
                            AddWetStrip(h, j, xa, za, xb, zb, w)
                        Else
                            h.P(j) += Math.Max(0, Math.Min(w, Math.Max(za, zb)) - Math.Min(za, zb))
                        End If
                    End Sub
        For I As Integer = 1 To xs.Length - 1
            Dim x1 As Double = xs(I - 1), z1 As Double = zs(I - 1), x2 As Double = xs(I), z2 As Double = zs(I)
            If x2 <= x1 Then
                Piece(x1, z1, x1, z2)
                Continue For
            End If
            Dim cuts As New List(Of Double) From {x1}
            cuts.AddRange(brk.Where(Function(v) v > x1 And v < x2))
            cuts.Add(x2)
            For c As Integer = 1 To cuts.Count - 1
                Piece(cuts(c - 1), z1 + (z2 - z1) * (cuts(c - 1) - x1) / (x2 - x1), cuts(c), z1 + (z2 - z1) * (cuts(c) - x1) / (x2 - x1))
            Next
        Next
        ' Walls where the water stands above the end points, against the abutments and the piers
        Piece(xs(0), Math.Max(w, zs(0)), xs(0), zs(0))
        Piece(xs(xs.Length - 1), zs(zs.Length - 1), xs(xs.Length - 1), Math.Max(w, zs(zs.Length - 1)))
        If opening Then
            Dim walls As New List(Of Double)
            If StaAbR(sec) > StaAbL(sec) Then walls.Add(StaAbL(sec)) : walls.Add(StaAbR(sec))
            For p As Integer = 1 To MaxPiers
                If PierStaWid(p, 0, sec) > 0 Then
                    walls.Add(PierStaWid(p, 0, sec) - 0.5 * PierStaWid(p, 1, sec))
                    walls.Add(PierStaWid(p, 0, sec) + 0.5 * PierStaWid(p, 1, sec))
                End If
            Next
            For Each xw As Double In walls
                Dim jw As Integer = If(xw < bl, 0, If(xw > br, 2, 1))
                h.P(jw) += Math.Max(0, w - Math.Max(GroundAt(xs, zs, xw), GroundAt(xs, zs, xw + 0.000001)))
            Next
        End If
        If wse > lid Then
            For j As Integer = 0 To 2
                h.P(j) += h.T(j)
            Next
        End If

        Convey(h, sec)
        Return h
    End Function

    ''' <summary>Conveyance of each subsection of h by the n values of section sec, and the totals and alpha.</summary>
    Private Sub Convey(h As SecHyd, sec As Integer)
        Dim s3 As Double = 0
        For j As Integer = 0 To 2
            If h.A(j) > 0 And h.P(j) > 0 Then
                h.K(j) = ManEq / NOf(j, sec) * h.A(j) * (h.A(j) / h.P(j)) ^ (2 / 3)
                s3 += h.K(j) ^ 3 / h.A(j) ^ 2
            End If
            h.At += h.A(j) : h.Tt += h.T(j) : h.Kt += h.K(j)
        Next
        h.Alpha = 1
        If h.Kt > 0 And h.At > 0 Then h.Alpha = s3 / (h.Kt ^ 3 / h.At ^ 2)
    End Sub

    ''' <summary>
    ''' Adds the wet part of one straight ground strip to subsection j: area, perimeter, top
    ''' width and the first moments that the centroids need. Depth d runs linearly from d1 to d2,
    ''' so A = L(d1 + d2)/2, the station moment is L(x1(2d1 + d2) + x2(d1 + 2d2))/6 and the depth
    ''' moment (integral of d^2/2) is L(d1^2 + d1 d2 + d2^2)/6.
    ''' </summary>
    Private Sub AddWetStrip(h As SecHyd, j As Integer, x1 As Double, z1 As Double, x2 As Double, z2 As Double, w As Double)
        Dim d1 As Double = w - z1, d2 As Double = w - z2
        If d1 <= 0 And d2 <= 0 Then Exit Sub
        Dim lenFull As Double = Math.Sqrt((x2 - x1) ^ 2 + (z2 - z1) ^ 2)
        If d1 < 0 Then
            Dim xw As Double = x1 + (x2 - x1) * d1 / (d1 - d2)
            lenFull *= (x2 - xw) / (x2 - x1) : x1 = xw : d1 = 0
        ElseIf d2 < 0 Then
            Dim xw As Double = x1 + (x2 - x1) * d1 / (d1 - d2)
            lenFull *= (xw - x1) / (x2 - x1) : x2 = xw : d2 = 0
        End If
        Dim L As Double = x2 - x1
        h.A(j) += L * (d1 + d2) / 2
        h.P(j) += lenFull
        h.T(j) += L
        h.XA(j) += L * (x1 * (2 * d1 + d2) + x2 * (d1 + 2 * d2)) / 6
        h.DA(j) += L * (d1 * d1 + d1 * d2 + d2 * d2) / 6
    End Sub

    ''' <summary>Width of a section where the ground lies below elevation el.</summary>
    Friend Function WidthAt(sec As Integer, el As Double) As Double
        Dim xs(), zs() As Double
        GetSecPts(sec, xs, zs)
        Dim wdt As Double = 0
        For I As Integer = 1 To xs.Length - 1
            Dim d1 As Double = el - zs(I - 1), d2 As Double = el - zs(I)
            If d1 >= 0 And d2 >= 0 Then
                wdt += xs(I) - xs(I - 1)
            ElseIf d1 > 0 Or d2 > 0 Then
                wdt += (xs(I) - xs(I - 1)) * Math.Max(d1, d2) / Math.Abs(d1 - d2)
            End If
        Next
        Return wdt
    End Function

    Private Function VelHead(h As SecHyd, Q As Double) As Double
        If h.At <= 0 Then Return 1.0E+30
        Return h.Alpha * (Q / h.At) ^ 2 / (2 * g)
    End Function

    ''' <summary>Level of minimum specific energy: critical depth (a scan, then a golden-section search).</summary>
    Friend Function CriticalWs(sec As Integer, Q As Double, Optional opening As Boolean = False) As Double
        Dim lo As Double = MinElev(sec)
        Dim xs(), zs() As Double
        GetSecPts(sec, xs, zs)
        If zs.Length = 0 Then Return lo
        Dim hi As Double = zs.Max() + (zs.Max() - lo) + 10 * SIFt
        If opening And LCrdEl(sec) > lo Then hi = LCrdEl(sec)
        Dim best As Double = hi, bestE As Double = Double.MaxValue
        Dim st As Double = (hi - lo) / 200
        For I As Integer = 1 To 200
            Dim ws As Double = lo + I * st
            Dim e As Double = ws + VelHead(SectionProps(sec, ws, opening), Q)
            If e < bestE Then bestE = e : best = ws
        Next
        Dim a As Double = Math.Max(lo + 0.0001, best - st), b As Double = Math.Min(hi, best + st)
        Dim gr As Double = (Math.Sqrt(5) - 1) / 2
        For I As Integer = 1 To 40
            Dim c As Double = b - gr * (b - a), d As Double = a + gr * (b - a)
            If c + VelHead(SectionProps(sec, c, opening), Q) < d + VelHead(SectionProps(sec, d, opening), Q) Then b = d Else a = c
        Next
        Return 0.5 * (a + b)
    End Function

    ''' <summary>Normal depth level: Q = K * S^0.5, by bisection. Returns 0 when S is not positive.</summary>
    Friend Function NormalWs(sec As Integer, Q As Double, S As Double) As Double
        If S <= 0 Then Return 0
        Dim lo As Double = MinElev(sec), hi As Double = lo + 1
        Dim target As Double = Q / Math.Sqrt(S)
        Dim n As Integer = 0
        While SectionProps(sec, hi).Kt < target And n < 60
            hi = lo + (hi - lo) * 2 : n += 1
        End While
        For I As Integer = 1 To 60
            Dim m As Double = 0.5 * (lo + hi)
            If SectionProps(sec, m).Kt < target Then lo = m Else hi = m
        Next
        Return 0.5 * (lo + hi)
    End Function

    ''' <summary>Level with energy E, on the subcritical (or supercritical) branch.</summary>
    Friend Function WsFromEnergy(sec As Integer, E As Double, Q As Double, Optional super As Boolean = False) As Double
        Dim wc As Double = CriticalWs(sec, Q)
        If wc + VelHead(SectionProps(sec, wc), Q) >= E Then Return wc
        Dim lo As Double, hi As Double
        If super Then lo = MinElev(sec) + 0.00001 : hi = wc Else lo = wc : hi = E
        For I As Integer = 1 To 60
            Dim m As Double = 0.5 * (lo + hi)
            Dim f As Double = m + VelHead(SectionProps(sec, m), Q) - E
            If (f < 0) Xor super Then lo = m Else hi = m
        Next
        Return 0.5 * (lo + hi)
    End Function

    Friend Function StateAt(sec As Integer, ws As Double, Q As Double, Optional opening As Boolean = False) As FlowState
        Dim h As SecHyd = SectionProps(sec, ws, opening)
        Dim s As FlowState
        s.Ws = ws : s.Hv = VelHead(h, Q) : s.Eg = ws + s.Hv : s.K = h.Kt
        If h.Kt > 0 Then
            s.Q0 = Q * h.K(0) / h.Kt : s.Q1 = Q * h.K(1) / h.Kt : s.Q2 = Q * h.K(2) / h.Kt
        Else
            s.Q1 = Q
        End If
        Return s
    End Function

#End Region

#Region " Standard step "

    ''' <summary>Friction slope of a reach by the method FrSlMethod: 0 average conveyance, 1 average friction slope, 2 geometric mean.</summary>
    Friend Function ReachSf(Qa As Double, Ka As Double, Qb As Double, Kb As Double) As Double
        If Kb <= 0 Then Return If(Ka > 0, (Qa / Ka) ^ 2, 0)
        If Ka <= 0 Then Return (Qb / Kb) ^ 2
        Dim s1 As Double = (Qa / Ka) ^ 2, s2 As Double = (Qb / Kb) ^ 2
        Select Case FrSlMethod
            Case 1 : Return 0.5 * (s1 + s2)
            Case 2 : Return Math.Sqrt(s1 * s2)
            Case Else : Return ((Qa + Qb) / (Ka + Kb)) ^ 2
        End Select
    End Function

    ''' <summary>
    ''' The energy balance between a known end of a reach and section sec. Subcritical: sec lies
    ''' upstream and WS + hv = EG(known) + he; supercritical: sec lies downstream and WS + hv + he
    ''' = EG(known). he = L*Sf + C*|hv difference|, L weighted by the subsection flows over
    ''' the reach lengths Ll/Lc/Lr, C the contraction coefficient where the flow speeds up
    ''' downstream and the expansion one where it slows. Where no root lies on the asked branch,
    ''' critical depth is taken (crit set).
    ''' </summary>
    Friend Function StepTo(sec As Integer, Q As Double, known As FlowState, Ll As Double, Lc As Double, Lr As Double,
                           cc As Double, ce As Double, opening As Boolean, super As Boolean, ByRef crit As Boolean, ByRef Sf As Double) As FlowState
        If cc <= 0 Then cc = DefCContr
        If ce <= 0 Then ce = DefCExp
        Dim sfOut As Double
        Dim F = Function(ws As Double) As Double
                    Dim s As FlowState = StateAt(sec, ws, Q, opening)
                    Dim qk As Double = known.Q0 + known.Q1 + known.Q2
                    Dim ql As Double = s.Q0 + known.Q0, qc As Double = s.Q1 + known.Q1, qr As Double = s.Q2 + known.Q2
                    Dim L As Double = Lc
                    If ql + qc + qr > 0 Then L = (Ll * ql + Lc * qc + Lr * qr) / (ql + qc + qr)
                    sfOut = ReachSf(Q, s.K, qk, known.K)
                    Dim hvUp As Double = If(super, known.Hv, s.Hv), hvDn As Double = If(super, s.Hv, known.Hv)
                    Dim he As Double = L * sfOut + If(hvDn > hvUp, cc, ce) * Math.Abs(hvDn - hvUp)
                    Return If(super, s.Eg + he, s.Eg - he) - known.Eg
                End Function
        Dim wc As Double = CriticalWs(sec, Q, opening)
        crit = False
        If (Not super And F(wc) >= 0) Or (super And F(wc) > 0) Then
            crit = True
            F(wc) : Sf = sfOut
            Return StateAt(sec, wc, Q, opening)
        End If
        Dim lo As Double, hi As Double
        If super Then
            lo = MinElev(sec) + 0.00001 : hi = wc
        Else
            lo = wc : hi = Math.Max(wc, known.Ws) + 1 * SIFt
            Dim n As Integer = 0
            While F(hi) < 0 And n < 60
                hi += (hi - lo) : n += 1
            End While
        End If
        For I As Integer = 1 To 60
            Dim m As Double = 0.5 * (lo + hi)
            If (F(m) < 0) Xor super Then lo = m Else hi = m
        Next
        F(0.5 * (lo + hi)) : Sf = sfOut
        Return StateAt(sec, 0.5 * (lo + hi), Q, opening)
    End Function

    ''' <summary>Fills the result globals of a section from its subsections at level ws.</summary>
    Private Sub FillSectionResults(sec As Integer, Q As Double, ws As Double, eg As Double, Sf As Double, Optional opening As Boolean = False)
        Dim h As SecHyd = SectionProps(sec, ws, opening)
        ChHGL(sec) = CSng(ws) : ChEGL(sec) = CSng(eg) : QTot(sec) = CSng(Q)
        Dim qs(2) As Double
        For j As Integer = 0 To 2
            If h.Kt > 0 Then qs(j) = Q * h.K(j) / h.Kt
        Next
        QLOB(sec) = CSng(qs(0)) : QCh(sec) = CSng(qs(1)) : QROB(sec) = CSng(qs(2))
        ArLOB(sec) = CSng(h.A(0)) : ArCh(sec) = CSng(h.A(1)) : ArROB(sec) = CSng(h.A(2))
        WpLOB(sec) = CSng(h.P(0)) : WpCh(sec) = CSng(h.P(1)) : WpROB(sec) = CSng(h.P(2))
        VelLOB(sec) = If(h.A(0) > 0, CSng(qs(0) / h.A(0)), 0)
        VelCh(sec) = If(h.A(1) > 0, CSng(qs(1) / h.A(1)), 0)
        VelROB(sec) = If(h.A(2) > 0, CSng(qs(2) / h.A(2)), 0)
        TopWid(sec) = CSng(h.Tt) : TotConvey(sec) = CSng(h.Kt) : Alpha(sec) = CSng(h.Alpha)
        Dim gamma As Double = If(GoMetric, 9810, 62.4)
        Shear(sec) = If(h.P(1) > 0, CSng(gamma * h.A(1) / h.P(1) * Sf), 0)
    End Sub

#End Region

#Region " Profile "

    ''' <summary>
    ''' The water-surface profile of flow profile Pno (ChFlow(Pno, section)). Subcritical runs
    ''' from section 1 upstream, starting from StartHG (known elevation KnownElev, critical depth,
    ''' or normal depth on the bed slope of the first reach); supercritical runs from TotSec
    ''' downstream. Bridges, culverts and weirs are passed by their own routines.
    ''' </summary>
    Public Sub ComputeProfile(Pno As Integer, superCritical As Boolean)
        If TotSec < 1 Then Exit Sub
        For X As Integer = 1 To TotSec
            ClearResults(X)
        Next
        Dim first As Integer = If(superCritical, TotSec, 1)
        Dim Q As Double = ChFlow(Pno, first)
        Dim ws As Double
        Dim nxt As Integer = If(superCritical, TotSec - 1, 2)
        Dim S As Double = 0
        If nxt >= 1 And nxt <= TotSec Then
            Dim up As Integer = Math.Max(first, nxt), dn As Integer = Math.Min(first, nxt)
            If RlCh(up) > 0 Then S = (InvertOf(up) - InvertOf(dn)) / RlCh(up)
        End If
        Dim wc As Double = CriticalWs(first, Q)
        If StartHG = "Known Elevation" And KnownElev > MinElev(first) And Not superCritical Then
            ws = KnownElev
        ElseIf StartHG = "Critical Depth" Then
            ws = wc
        Else
            ws = NormalWs(first, Q, S)
            If ws = 0 Or (ws < wc And Not superCritical) Or (ws > wc And superCritical) Then ws = wc
        End If
        Dim st As FlowState = StateAt(first, ws, Q)
        FillSectionResults(first, Q, ws, st.Eg, (Q / Math.Max(st.K, 0.000001)) ^ 2)
        Cd(first) = CSng(wc - InvertOf(first))

        Dim stp As Integer = If(superCritical, -1, 1)
        Dim Sn As Integer = first + stp
        While Sn >= 1 And Sn <= TotSec
            Dim X As Integer = Sn
            Q = ChFlow(Pno, X)
            If Q <= 0 Then Q = st.Q0 + st.Q1 + st.Q2
            ' lengths of the reach between X and the known section: the upstream one holds them
            Dim R As Integer = If(superCritical, X + 1, X)
            Select Case SectionType(X)
                Case "Bridge"
                    st = ComputeBridge(X, Q, st, superCritical)
                Case "Culvert"
                    If Nb(X) > 0 And PRise(X) > 0 And (CuShape(X) = 0 Or PSpan(X) > 0) Then
                        st = ComputeCulvert(X, Q, st, superCritical)
                    Else
                        st = ComputeChannel(X, R, Q, st, superCritical)
                    End If
                Case "Weir"
                    st = ComputeWeir(X, Q, st, superCritical)
                Case Else
                    st = ComputeChannel(X, R, Q, st, superCritical)
            End Select
            Sn += stp
        End While
        ' scour last, once the approach sections upstream of each bridge hold their levels
        For X As Integer = 1 To TotSec
            If SectionType(X) = "Bridge" Then ComputeScour(X, QTot(X))
        Next
        ResultsAreCurrent = True
        INeedSaved = True
    End Sub

    Private Sub ClearResults(X As Integer)
        ChHGL(X) = 0 : ChEGL(X) = 0 : QTot(X) = 0 : QCh(X) = 0 : QLOB(X) = 0 : QROB(X) = 0 : QOT(X) = 0 : QBrCu(X) = 0
        ArCh(X) = 0 : ArLOB(X) = 0 : ArROB(X) = 0 : VelCh(X) = 0 : VelLOB(X) = 0 : VelROB(X) = 0
        WpCh(X) = 0 : WpLOB(X) = 0 : WpROB(X) = 0 : TopWid(X) = 0 : TotConvey(X) = 0 : Alpha(X) = 0 : Shear(X) = 0
        HgDn(X) = 0 : HgUp(X) = 0 : HgJ(X) = 0 : EgD(X) = 0 : EgU(X) = 0 : EgJ(X) = 0 : Cd(X) = 0
        Jump(X) = False : InlControl(X) = False
        ScourDepthAbutL(X) = 0 : ScourDepthAbutR(X) = 0 : ScourDepthBedCh(X) = 0 : ScourDepthBedLOB(X) = 0 : ScourDepthBedROB(X) = 0
        For p As Integer = 1 To MaxPiers
            ScourDepthPiers(p, X) = 0
        Next
    End Sub

    ''' <summary>A plain channel section: one energy balance over the reach lengths of section R.</summary>
    Private Function ComputeChannel(X As Integer, R As Integer, Q As Double, known As FlowState, super As Boolean) As FlowState
        Dim crit As Boolean, Sf As Double
        Dim st As FlowState = StepTo(X, Q, known, RlLOB(R), RlCh(R), RlROB(R), CContr(R), CExp(R), False, super, crit, Sf)
        FillSectionResults(X, Q, st.Ws, st.Eg, Sf)
        Cd(X) = CSng(CriticalWs(X, Q) - InvertOf(X))
        Return st
    End Function

    ''' <summary>
    ''' A bridge: the energy balance to the face nearest the known end over the reach (through
    ''' the opening), then across the deck width BrWid to the other face. When the upstream
    ''' level reaches the low chord, pressure flow (sluice gate, or orifice when the tailwater
    ''' submerges the chord) and weir flow over the deck share the flow at one upstream energy.
    ''' </summary>
    Private Function ComputeBridge(X As Integer, Q As Double, known As FlowState, super As Boolean) As FlowState
        Dim crit As Boolean, Sf As Double
        Dim R As Integer = If(super, X + 1, X)
        Dim f1 As FlowState = StepTo(X, Q, known, RlLOB(R), RlCh(R), RlROB(R), CContr(X), CExp(X), True, super, crit, Sf)
        Dim f2 As FlowState = StepTo(X, Q, f1, BrWid(X), BrWid(X), BrWid(X), CContr(X), CExp(X), True, super, crit, Sf)
        Dim dn As FlowState = If(super, f2, f1), up As FlowState = If(super, f1, f2)
        Dim qOver As Double = 0
        If Not super And LCrdEl(X) > 0 And up.Ws > LCrdEl(X) Then
            Dim tw As Double = known.Ws
            Dim zb As Double = MinElev(X)
            Dim Ao As Double = SectionProps(X, LCrdEl(X), True).At
            Dim hb As Double = LCrdEl(X) - zb
            Dim cb As Double = 0.5443 * Math.Sqrt(g)
            Dim Qp = Function(en As Double) As Double
                         Dim head As Double = If(tw >= LCrdEl(X), en - tw, en - zb - hb / 2)
                         Return If(tw >= LCrdEl(X), 0.8, 0.5) * Ao * Math.Sqrt(2 * g * Math.Max(0, head))
                     End Function
            Dim Qw = Function(en As Double) As Double
                         If HCrdEl(X) <= 0 Or en <= HCrdEl(X) Then Return 0
                         Dim sub1 As Double = 1
                         If tw > HCrdEl(X) Then sub1 = Math.Max(0, 1 - ((tw - HCrdEl(X)) / (en - HCrdEl(X))) ^ 1.5) ^ 0.385
                         Return cb * WidthAt(X, en) * (en - HCrdEl(X)) ^ 1.5 * sub1
                     End Function
            Dim lo As Double = Math.Max(LCrdEl(X), tw), hi As Double = lo + 1 * SIFt
            If Qp(lo) + Qw(lo) < Q Then
                Dim n As Integer = 0
                While Qp(hi) + Qw(hi) < Q And n < 60
                    hi += (hi - lo) : n += 1
                End While
                For I As Integer = 1 To 60
                    Dim m As Double = 0.5 * (lo + hi)
                    If Qp(m) + Qw(m) < Q Then lo = m Else hi = m
                Next
                Dim E As Double = 0.5 * (lo + hi)
                qOver = Math.Min(Q, Qw(E))
                If qOver > 0 Then CrestLen(X) = CSng(WidthAt(X, E))
                up = StateAt(X, WsFromEnergy(X, E, Q), Q)
                dn = StateAt(X, tw, Q)
            End If
        End If
        Dim hd As SecHyd = SectionProps(X, dn.Ws, True), hu As SecHyd = SectionProps(X, up.Ws, True)
        HgDn(X) = CSng(dn.Ws) : EgD(X) = CSng(dn.Eg) : HvDn(X) = CSng(dn.Hv) : ArDn(X) = CSng(hd.At) : TopWDn(X) = CSng(hd.Tt)
        HgUp(X) = CSng(up.Ws) : EgU(X) = CSng(up.Eg) : HvUp(X) = CSng(up.Hv) : ArUp(X) = CSng(hu.At) : TopWUp(X) = CSng(hu.Tt)
        QOT(X) = CSng(qOver) : QBrCu(X) = CSng(Q - qOver)
        VDn(X) = If(hd.At > 0, CSng((Q - qOver) / hd.At), 0) : VUp(X) = If(hu.At > 0, CSng((Q - qOver) / hu.At), 0)
        FillSectionResults(X, Q, up.Ws, up.Eg, Sf, True)
        TopWid(X) = CSng(hu.Tt)
        Cd(X) = CSng(CriticalWs(X, Q, True) - InvertOf(X))
        Return If(super, dn, up)
    End Function

    ''' <summary>
    ''' A culvert: CulvertMod.ComputeCulv with the tailwater of the known end (each barrel takes
    ''' Q/Nb). Where the headwater rises over the road (HCrdEl), the flow splits between the
    ''' barrels and the road, so that both give one headwater; then the normal depth of the barrel.
    ''' </summary>
    Private Function ComputeCulvert(X As Integer, Q As Double, known As FlowState, super As Boolean) As FlowState
        Dim tw As Single = CSng(If(super, InvD(X), known.Ws))
        Dim cb As Double = 0.5443 * Math.Sqrt(g)
        Dim HW = Function(qc As Double) As Double
                     QCh(X) = CSng(Math.Max(qc, 0.001) / Nb(X))
                     ComputeCulv(X, tw, super)
                     Return HgJ(X)
                 End Function
        Dim qcul As Double = Q
        If HCrdEl(X) > 0 AndAlso HW(Q) > HCrdEl(X) Then
            Dim lo As Double = 0, hi As Double = Q
            For I As Integer = 1 To 40
                Dim m As Double = 0.5 * (lo + hi)
                Dim hc As Double = HW(m)
                Dim L As Double = Math.Max(WidthAt(X, hc), 0.001)
                Dim hwRoad As Double = HCrdEl(X) + ((Q - m) / (cb * L)) ^ (2 / 3)
                If hc < hwRoad Then lo = m Else hi = m
            Next
            qcul = 0.5 * (lo + hi)
            CrestLen(X) = CSng(WidthAt(X, HW(qcul)))
        End If
        HW(qcul)
        QTot(X) = CSng(Q) : QBrCu(X) = CSng(qcul) : QOT(X) = CSng(Q - qcul)
        ChHGL(X) = HgJ(X) : ChEGL(X) = EgJ(X)
        SLInv(X) = If(BrWid(X) > 0, (InvU(X) - InvD(X)) / BrWid(X), 0)
        Dim keepAr As Single = ArDn(X)
        Select Case CuShape(X)
            Case 0 : NormalDepth(X)
            Case 1 : NormalDepthBox(X)
            Case Else : NormalDepthArch(X)
        End Select
        ArDn(X) = keepAr
        TopWid(X) = CSng(WidthAt(X, HgJ(X)))
        Dim s As FlowState
        If super Then
            s.Ws = HgDn(X) : s.Eg = EgD(X) : s.Hv = HvDn(X)
        Else
            s.Ws = HgJ(X) : s.Eg = EgJ(X) : s.Hv = Math.Max(0, EgJ(X) - HgJ(X))
        End If
        s.K = 0 : s.Q1 = Q
        Return s
    End Function

    ''' <summary>
    ''' A weir across the channel: Q = C * L * H^1.5 over the crest HCrdEl, L the crest length
    ''' (CrestLen), H the upstream energy head; C is Cscw for a sharp crest (width BrWid under half
    ''' the head) and Cbcw for a broad one. A tailwater over the crest drowns it (Villemonte).
    ''' </summary>
    Private Function ComputeWeir(X As Integer, Q As Double, known As FlowState, super As Boolean) As FlowState
        Cscw = CSng(0.4133 * Math.Sqrt(2 * g))
        Cbcw = CSng(0.5443 * Math.Sqrt(g))
        ComputeCrestLen(X)
        Dim L As Double = Math.Max(CrestLen(X), 0.001)
        Dim tw As Double = If(super, 0, known.Ws)
        Dim Qw = Function(en As Double) As Double
                     Dim H As Double = en - HCrdEl(X)
                     If H <= 0 Then Return 0
                     Dim C As Double = If(BrWid(X) < 0.5 * H, Cscw, Cbcw)
                     Dim sub1 As Double = 1
                     If tw > HCrdEl(X) Then sub1 = Math.Max(0, 1 - ((tw - HCrdEl(X)) / H) ^ 1.5) ^ 0.385
                     Return C * L * H ^ 1.5 * sub1
                 End Function
        Dim lo As Double = Math.Max(HCrdEl(X), tw), hi As Double = lo + 1 * SIFt
        Dim n As Integer = 0
        While Qw(hi) < Q And n < 60
            hi += (hi - lo) : n += 1
        End While
        For I As Integer = 1 To 60
            Dim m As Double = 0.5 * (lo + hi)
            If Qw(m) < Q Then lo = m Else hi = m
        Next
        Dim E As Double = 0.5 * (lo + hi)
        If Not super Then E = Math.Max(E, known.Eg)
        Dim ws As Double = WsFromEnergy(X, E, Q)
        FillSectionResults(X, Q, ws, E, 0)
        VelCh(X) = If(ArCh(X) + ArLOB(X) + ArROB(X) > 0, CSng(Q / (ArCh(X) + ArLOB(X) + ArROB(X))), 0)
        Cd(X) = CSng(CriticalWs(X, Q) - InvertOf(X))
        If super Then Return StateAt(X, WsFromEnergy(X, E, Q, True), Q)
        Return StateAt(X, ws, Q)
    End Function

#End Region

#Region " Scour "

    ''' <summary>
    ''' Bridge scour from the flow at the upstream face (needs ScourD50 > 0; D50 in inches, or
    ''' millimetres in metric units). Contraction scour in each subsection: clear water when
    ''' the approach velocity is under the critical velocity Vc = Ku y^(1/6) D50^(1/3), y2 =
    ''' (K Q^2 / (Dm^(2/3) W^2))^(3/7) with Dm = 1.25 D50; live bed y2 = y1 (Q2/Q1)^(6/7)
    ''' (W1/W2)^0.69; the scour is y2 less the depth in the opening. Piers: ys = 2 K1 K3 a^0.65
    ''' y^0.35 Fr^0.43. Abutments: ys = ya (2.27 K1 (L'/ya)^0.43 Fr^0.61 + 1), L' the blocked
    ''' width of the approach flow, Fr = Ve / (g ya)^0.5 with Ve = Qe / Ae the velocity of the
    ''' blocked flow, Qe its share of Q by conveyance.
    ''' </summary>
    Friend Sub ComputeScour(X As Integer, Q As Double)
        If ScourD50(X) <= 0 Or HgUp(X) <= 0 Then Exit Sub
        Dim D50 As Double = If(GoMetric, ScourD50(X) / 1000, ScourD50(X) / 12)
        Dim KuV As Double = If(GoMetric, 6.19, 11.17), Kc As Double = If(GoMetric, 0.025, 0.0077)
        Dim ap As Integer = If(X < TotSec, X + 1, X)
        Dim hB As SecHyd = SectionProps(X, HgUp(X), True)
        Dim ws1 As Double = If(ap <> X And ChHGL(ap) > 0, ChHGL(ap), HgUp(X))
        Dim h1 As SecHyd = SectionProps(ap, ws1, ap = X)
        Dim vc As Double = 0
        Dim res(2) As Double
        For j As Integer = 0 To 2
            If hB.A(j) <= 0 Or hB.T(j) <= 0 Or hB.Kt <= 0 Then Continue For
            Dim q2 As Double = Q * hB.K(j) / hB.Kt, y0 As Double = hB.A(j) / hB.T(j)
            Dim y2 As Double
            If h1.A(j) > 0 And h1.T(j) > 0 And h1.Kt > 0 Then
                Dim q1 As Double = Q * h1.K(j) / h1.Kt, y1 As Double = h1.A(j) / h1.T(j)
                Dim vcj As Double = KuV * y1 ^ (1 / 6) * D50 ^ (1 / 3)
                If j = 1 Then vc = vcj
                If q1 / h1.A(j) < vcj Then
                    y2 = (Kc * q2 ^ 2 / ((1.25 * D50) ^ (2 / 3) * hB.T(j) ^ 2)) ^ (3 / 7)
                Else
                    y2 = y1 * (q2 / q1) ^ (6 / 7) * (h1.T(j) / hB.T(j)) ^ 0.69
                End If
            Else
                y2 = (Kc * q2 ^ 2 / ((1.25 * D50) ^ (2 / 3) * hB.T(j) ^ 2)) ^ (3 / 7)
            End If
            res(j) = Math.Max(0, y2 - y0)
        Next
        ScourDepthBedLOB(X) = CSng(res(0)) : ScourDepthBedCh(X) = CSng(res(1)) : ScourDepthBedROB(X) = CSng(res(2))
        ScourVelCritical(X) = CSng(vc)

        Dim xs(), zs() As Double
        GetSecPts(X, xs, zs)
        Dim K1 As Double = 1.0
        Select Case ScourPierShp(X)
            Case 1 : K1 = 1.1
            Case 2 : K1 = 0.9
        End Select
        For p As Integer = 1 To MaxPiers
            Dim pc As Double = PierStaWid(p, 0, X), a As Double = PierStaWid(p, 1, X)
            If pc <= 0 Or a <= 0 Then Continue For
            Dim y As Double = HgUp(X) - GroundAt(xs, zs, pc)
            If y <= 0 Then Continue For
            Dim j As Integer = If(pc < BStaL(X), 0, If(pc > BStaR(X) And BStaR(X) > BStaL(X), 2, 1))
            Dim v As Double = If(hB.A(j) > 0 And hB.Kt > 0, Q * hB.K(j) / hB.Kt / hB.A(j), 0)
            Dim ys As Double = 2 * K1 * 1.1 * a ^ 0.65 * y ^ 0.35 * (v / Math.Sqrt(g * y)) ^ 0.43
            ScourDepthPiers(p, X) = CSng(ys)
            Dim xl As Double = pc - a / 2 - 2 * ys, xr As Double = pc + a / 2 + 2 * ys
            ScourPierStaElL(p, 0, X) = CSng(xl) : ScourPierStaElL(p, 1, X) = CSng(GroundAt(xs, zs, xl))
            ScourPierStaElR(p, 0, X) = CSng(xr) : ScourPierStaElR(p, 1, X) = CSng(GroundAt(xs, zs, xr))
        Next

        Dim Ka As Double = 1.0
        Select Case ScourAbutShp(X)
            Case 1 : Ka = 0.82
            Case 2 : Ka = 0.55
        End Select
        Dim full As SecHyd = SectionProps(X, HgUp(X))
        For side As Integer = 0 To 1
            Dim sta As Double = If(side = 0, StaAbL(X), StaAbR(X))
            If sta <= xs.FirstOrDefault() Or sta >= xs.LastOrDefault() Or StaAbR(X) <= StaAbL(X) Then Continue For
            ' the approach flow that the embankment blocks: the wet strips beyond the abutment
            Dim blk As New SecHyd
            For I As Integer = 1 To xs.Length - 1
                Dim xa As Double = xs(I - 1), xb As Double = xs(I)
                If side = 0 Then xb = Math.Min(xb, sta) Else xa = Math.Max(xa, sta)
                Dim sl As Double = If(xs(I) > xs(I - 1), (zs(I) - zs(I - 1)) / (xs(I) - xs(I - 1)), 0)
                Dim j As Integer = If(xa + xb < 2 * BStaL(X), 0, If(xa + xb > 2 * BStaR(X) And BStaR(X) > BStaL(X), 2, 1))
                If xb > xa Then AddWetStrip(blk, j, xa, zs(I - 1) + sl * (xa - xs(I - 1)), xb, zs(I - 1) + sl * (xb - xs(I - 1)), HgUp(X))
            Next
            Convey(blk, X)
            If blk.At <= 0 Or blk.Tt <= 0 Or full.Kt <= 0 Then Continue For
            Dim ya As Double = blk.At / blk.Tt
            Dim ve As Double = Q * blk.Kt / full.Kt / blk.At
            Dim ys As Double = ya * (2.27 * Ka * (blk.Tt / ya) ^ 0.43 * (ve / Math.Sqrt(g * ya)) ^ 0.61 + 1)
            Dim xl As Double = sta - ys / 2 - 2 * ys, xr As Double = sta + ys / 2 + 2 * ys
            Dim k As Integer = side + 1
            If side = 0 Then ScourDepthAbutL(X) = CSng(ys) Else ScourDepthAbutR(X) = CSng(ys)
            ScourAbutStaElL(k, 0, X) = CSng(xl) : ScourAbutStaElL(k, 1, X) = CSng(GroundAt(xs, zs, xl))
            ScourAbutStaElR(k, 0, X) = CSng(xr) : ScourAbutStaElR(k, 1, X) = CSng(GroundAt(xs, zs, xr))
        Next
    End Sub

#End Region

#Region " Centroids, reach lengths, ineffective areas, crest "

    ''' <summary>
    ''' Centroid of the flow area of each subsection at level hgl: CentroidX/LOBX/ROBX the
    ''' station, CentroidY/LOBY/ROBY its depth under the water surface (0 where dry).
    ''' </summary>
    Public Sub ComputeCentroids(hgl As Single, sec As Integer)
        Dim h As SecHyd = SectionProps(sec, hgl, SectionType(sec) = "Bridge")
        Dim cx(2), cy(2) As Single
        For j As Integer = 0 To 2
            If h.A(j) > 0 Then cx(j) = CSng(h.XA(j) / h.A(j)) : cy(j) = CSng(h.DA(j) / h.A(j))
        Next
        CentroidLOBX(sec) = cx(0) : CentroidLOBY(sec) = cy(0)
        CentroidX(sec) = cx(1) : CentroidY(sec) = cy(1)
        CentroidROBX(sec) = cx(2) : CentroidROBY(sec) = cy(2)
    End Sub

    ''' <summary>Plan point of station sta on the line of section sec (station 0 at its ST end, CLSta at its centre).</summary>
    Friend Function PlanPoint(sec As Integer, sta As Double) As Point
        Dim ang As Double = Math.Atan2(YcrdST(sec) - YcrdSB(sec), XcrdST(sec) - XcrdSB(sec))
        Return New Point(XcrdSCL(sec) + (CLSta(sec) - sta) * Math.Cos(ang), YcrdSCL(sec) + (CLSta(sec) - sta) * Math.Sin(ang))
    End Function

    ''' <summary>
    ''' Places the flow centroids of section I on the plan (LOBCent, ChCent, ROBCent) and takes
    ''' AutoRlLOB/AutoRlROB as the plan distance between the overbank centroids of I - 1 and I.
    ''' Where either section has no overbank flow, or a structure sits at either, the entered
    ''' length stays.
    ''' </summary>
    Public Sub ComputeOverBankReachLengths(I As Integer)
        If CentroidLOBX(I) > 0 Then LOBCent(I) = PlanPoint(I, CentroidLOBX(I))
        If CentroidX(I) > 0 Then ChCent(I) = PlanPoint(I, CentroidX(I))
        If CentroidROBX(I) > 0 Then ROBCent(I) = PlanPoint(I, CentroidROBX(I))
        AutoRlLOB(I) = RlLOB(I) : AutoRlROB(I) = RlROB(I)
        If I < 2 Or SectionType(I) <> "Channel" Or SectionType(I - 1) <> "Channel" Then Exit Sub
        If CentroidLOBX(I) > 0 And CentroidLOBX(I - 1) > 0 Then AutoRlLOB(I) = CSng((LOBCent(I) - LOBCent(I - 1)).Length)
        If CentroidROBX(I) > 0 And CentroidROBX(I - 1) > 0 Then AutoRlROB(I) = CSng((ROBCent(I) - ROBCent(I - 1)).Length)
    End Sub

    ''' <summary>
    ''' Ineffective flow areas in the sections next to each bridge and culvert (not the first or
    ''' last section): left of the opening's left edge and right of its right edge, up to the road
    ''' or deck top HCrdEl. The opening is the abutments for a bridge and the barrels about
    ''' CLStaCulv for a culvert.
    ''' </summary>
    Public Sub ComputeIneffAreas()
        For X As Integer = 2 To TotSec - 1
            Dim l As Single, r As Single
            Select Case SectionType(X)
                Case "Bridge"
                    l = StaAbL(X) : r = StaAbR(X)
                Case "Culvert"
                    SetCulvWallThickness(X)
                    Dim half As Single = 0.5 * Nb(X) * Math.Max(PSpan(X), PRise(X)) * PWT
                    l = CLStaCulv(X) - half : r = CLStaCulv(X) + half
                Case Else
                    Continue For
            End Select
            If r <= l Or HCrdEl(X) <= 0 Then Continue For
            For Each S As Integer In New Integer() {X - 1, X + 1}
                If SectionType(S) <> "Channel" Then Continue For
                If l > 0 Then StaInEffL(0, S) = l : StaInEffL(1, S) = HCrdEl(X) : InEffLB(S) = False
                If r < FindMaxSta(S) Then StaInEffR(0, S) = r : StaInEffR(1, S) = HCrdEl(X) : InEffRB(S) = False
            Next
        Next
    End Sub

    ''' <summary>Crest length of a weir (or road) X: the width of its section under the crest HCrdEl, or the whole section where none.</summary>
    Public Sub ComputeCrestLen(X As Integer)
        Dim L As Double = WidthAt(X, HCrdEl(X))
        If L <= 0 Then
            Dim xs(), zs() As Double
            GetSecPts(X, xs, zs)
            If xs.Length > 1 Then L = xs(xs.Length - 1) - xs(0)
        End If
        CrestLen(X) = CSng(L)
    End Sub

#End Region

#Region " Section data "

    ''' <summary>
    ''' Station-elevation points of section SecNo: a trapezoid (ChType 0: bottom width, side
    ''' slopes, depth, invert; left top, left toe, right toe, right top from station 0), or for
    ''' a station-elevation section (ChType 1) its invert and depth from its points.
    ''' </summary>
    Public Sub ComputeChCoords()
        Dim S As Integer = SecNo
        Select Case ChType(S)
            Case 0
                For I As Integer = 1 To MaxSecPts
                    StaEl(I, 0, S) = 0 : StaEl(I, 1, S) = 0
                Next
                StaEl(1, 0, S) = 0 : StaEl(1, 1, S) = ChInvEl(S) + ChDepth(S)
                StaEl(2, 0, S) = ChDepth(S) * SideSlopeL(S) : StaEl(2, 1, S) = ChInvEl(S)
                StaEl(3, 0, S) = StaEl(2, 0, S) + ChBWidth(S) : StaEl(3, 1, S) = ChInvEl(S)
                StaEl(4, 0, S) = StaEl(3, 0, S) + ChDepth(S) * SideSlopeR(S) : StaEl(4, 1, S) = ChInvEl(S) + ChDepth(S)
                If CLSta(S) <= 0 Or CLSta(S) > StaEl(4, 0, S) Then CLSta(S) = StaEl(4, 0, S) * 0.5
            Case 1
                Dim xs(), zs() As Double
                GetSecPts(S, xs, zs)
                If zs.Length > 0 Then
                    ChInvEl(S) = CSng(zs.Min()) : ChDepth(S) = CSng(zs.Max() - zs.Min())
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Section SecNo interpolated between its neighbours by river station: both neighbours'
    ''' points are taken at their stations as fractions of their widths, the elevations and
    ''' widths weighted by distance; the bank stations, n values and centre line the same way.
    ''' </summary>
    Public Sub Interpolate()
        Dim S As Integer = SecNo
        If S < 2 Or S >= TotSec Then Exit Sub
        Dim a As Integer = S - 1, b As Integer = S + 1
        Dim span As Double = RiverSta(b) - RiverSta(a)
        Dim f As Double = If(span > 0, (RiverSta(S) - RiverSta(a)) / span, 0.5)
        Dim xa(), za(), xb(), zb() As Double
        GetSecPts(a, xa, za) : GetSecPts(b, xb, zb)
        If xa.Length < 2 Or xb.Length < 2 Then Exit Sub
        Dim wa As Double = xa.Last() - xa(0), wb As Double = xb.Last() - xb(0)
        If wa <= 0 Or wb <= 0 Then Exit Sub
        Dim w As Double = (1 - f) * wa + f * wb
        For I As Integer = 1 To MaxSecPts
            StaEl(I, 0, S) = 0 : StaEl(I, 1, S) = 0
        Next
        If xa.Length = xb.Length Then
            ' As many points on both sides (one shape): point by point, which keeps walls and steps.
            For I As Integer = 0 To xa.Length - 1
                StaEl(I + 1, 0, S) = CSng((1 - f) * (xa(I) - xa(0)) + f * (xb(I) - xb(0)))
                StaEl(I + 1, 1, S) = CSng((1 - f) * za(I) + f * zb(I))
            Next
        Else
            Dim ts As New List(Of Double)
            For Each x As Double In xa : ts.Add((x - xa(0)) / wa) : Next
            For Each x As Double In xb : ts.Add((x - xb(0)) / wb) : Next
            ts = ts.Distinct().OrderBy(Function(v) v).ToList()
            While ts.Count > MaxSecPts
                ts.RemoveAt(ts.Count \ 2)
            End While
            For I As Integer = 0 To ts.Count - 1
                Dim t As Double = ts(I)
                StaEl(I + 1, 0, S) = CSng(t * w)
                StaEl(I + 1, 1, S) = CSng((1 - f) * GroundAt(xa, za, xa(0) + t * wa) + f * GroundAt(xb, zb, xb(0) + t * wb))
            Next
        End If
        Dim Lerp = Function(va As Single, vb As Single) CSng((1 - f) * va + f * vb)
        BStaL(S) = CSng(((1 - f) * (BStaL(a) - xa(0)) / wa + f * (BStaL(b) - xb(0)) / wb) * w)
        BStaR(S) = CSng(((1 - f) * (BStaR(a) - xa(0)) / wa + f * (BStaR(b) - xb(0)) / wb) * w)
        CLSta(S) = CSng(((1 - f) * (CLSta(a) - xa(0)) / wa + f * (CLSta(b) - xb(0)) / wb) * w)
        NvLOB(S) = Lerp(NvLOB(a), NvLOB(b)) : NvCh(S) = Lerp(NvCh(a), NvCh(b)) : NvROB(S) = Lerp(NvROB(a), NvROB(b))
        ChInvEl(S) = Lerp(ChInvEl(a), ChInvEl(b)) : ChDepth(S) = Lerp(ChDepth(a), ChDepth(b))
        ResultsAreCurrent = False
    End Sub

    ''' <summary>
    ''' The ground under section sec's line from the TIN surface (TINary3d points, TINOrder
    ''' faces): each face edge that the line crosses gives a point, station measured from the ST
    ''' end and shifted so that the first is 0, into GrndSta/GrndEl (0-based). Unless justLook, they become the section's points
    ''' (StaEl from index 1), with its invert, depth and centre-line station.
    ''' </summary>
    Public Sub GetGroundProfPts(sec As Integer, justLook As Boolean)
        Dim p1 As New Point(XcrdST(sec), YcrdST(sec)), p2 As New Point(XcrdSB(sec), YcrdSB(sec))
        Dim dl As Vector = p2 - p1
        Dim pts As New SortedDictionary(Of Double, Double)
        Dim faces As Integer = If(TINOrder Is Nothing OrElse TINary3d Is Nothing, 0, UBound(TINOrder))
        For t As Integer = 1 To faces
            Dim v() As Integer = {CInt(TINOrder(t).X), CInt(TINOrder(t).Y), CInt(TINOrder(t).Z)}
            For e As Integer = 0 To 2
                Dim a As Media.Media3D.Point3D = TINary3d(v(e)), b As Media.Media3D.Point3D = TINary3d(v((e + 1) Mod 3))
                Dim de As New Vector(b.X - a.X, b.Y - a.Y)
                Dim den As Double = dl.X * de.Y - dl.Y * de.X
                If Math.Abs(den) < 1.0E-12 Then Continue For
                Dim w As New Vector(a.X - p1.X, a.Y - p1.Y)
                Dim s As Double = (w.X * de.Y - w.Y * de.X) / den      ' along the section line
                Dim u As Double = (w.X * dl.Y - w.Y * dl.X) / den      ' along the face edge
                If s < 0 Or s > 1 Or u < 0 Or u > 1 Then Continue For
                Dim sta As Double = Math.Round(s * dl.Length, 3)
                If Not pts.ContainsKey(sta) Then pts.Add(sta, a.Z + u * (b.Z - a.Z))
            Next
        Next
        Dim n As Integer = Math.Min(pts.Count, MaxSecPts)
        ReDim GrndSta(Math.Max(n - 1, 0)), GrndEl(Math.Max(n - 1, 0))
        Dim k As Integer = 0, s0 As Double = If(n > 0, pts.Keys.First(), 0)
        For Each kv In pts
            If k >= n Then Exit For
            GrndSta(k) = CSng(kv.Key - s0) : GrndEl(k) = CSng(kv.Value) : k += 1
        Next
        If justLook Or n = 0 Then Exit Sub
        For I As Integer = 1 To MaxSecPts
            StaEl(I, 0, sec) = 0 : StaEl(I, 1, sec) = 0
        Next
        For I As Integer = 0 To n - 1
            StaEl(I + 1, 0, sec) = GrndSta(I) : StaEl(I + 1, 1, sec) = GrndEl(I)
        Next
        ChType(sec) = 1
        ChInvEl(sec) = GrndEl.Min() : ChDepth(sec) = GrndEl.Max() - ChInvEl(sec)
        CLSta(sec) = CSng((New Point(XcrdSCL(sec), YcrdSCL(sec)) - p1).Length - s0)
        If BStaR(sec) <= 0 Or BStaR(sec) > StaEl(n, 0, sec) Then BStaR(sec) = StaEl(n, 0, sec)
        ResultsAreCurrent = False
    End Sub

#End Region

#Region " Culverts "

    ''' <summary>Wall thickness ratio PWT (outside over inside size) of culvert SNo by its material.</summary>
    Public Sub SetCulvWallThickness(SNo As Integer)
        Select Case CulvMat(SNo)
            Case 0 : PWT = 1.2                  'concrete
            Case 1, 2 : PWT = 1.075             'corrugated steel, aluminium
            Case Else : PWT = 1.12              'PVC, HDPE, corrugated polyethylene
        End Select
    End Sub

    ''' <summary>Colour the culvert walls of SNo are drawn in: concrete grey, metal dark slate grey, plastic black.</summary>
    Public Sub GetCulvWallColor(SNo As Integer)
        Select Case CulvMat(SNo)
            Case 0 : CulvWallColor = Brushes.Gray
            Case 1, 2 : CulvWallColor = Brushes.DarkSlateGray
            Case Else : CulvWallColor = Brushes.Black
        End Select
    End Sub

    ''' <summary>
    ''' Base rating curve of culvert SecNo: the headwater HgJ for flows from 0 to twice its
    ''' profile-1 flow (or the full-barrel flow at 3 m/s / 10 ft/s) with the tailwater at the
    ''' outlet invert. Its flow and levels (QCh, HgJ, EgJ, HgUp, HgDn) are put back afterwards.
    ''' </summary>
    Public Sub CalcBaseCurve()
        Dim S As Integer = SecNo
        If S < 1 OrElse SectionType(S) <> "Culvert" OrElse Nb(S) <= 0 OrElse PRise(S) <= 0 Then Exit Sub
        Dim keepQ As Single = QCh(S), keepHgJ As Single = HgJ(S), keepEgJ As Single = EgJ(S), keepHgUp As Single = HgUp(S), keepHgDn As Single = HgDn(S)
        Dim qMax As Double = 2 * ChFlow(1, S)
        If qMax <= 0 Then qMax = Nb(S) * PRise(S) * Math.Max(PSpan(S), PRise(S)) * If(GoMetric, 3, 10)
        For I As Integer = 0 To BaseCurvePts
            BaseCurveQ(I) = CSng(qMax * I / BaseCurvePts)
            QCh(S) = CSng(Math.Max(BaseCurveQ(I), 0.001) / Nb(S))
            ComputeCulv(S, InvD(S), False)
            BaseCurveHW(I) = HgJ(S)
        Next
        QCh(S) = keepQ : HgJ(S) = keepHgJ : EgJ(S) = keepEgJ : HgUp(S) = keepHgUp : HgDn(S) = keepHgDn
        HydModified = False
    End Sub

#End Region

End Module
