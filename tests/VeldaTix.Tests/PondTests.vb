Imports Xunit
Imports VeldaTix

' PondRoute goes through the level-pool routing that Run all calls (its message boxes go to the
' test stand-in); the other tests through the stage-discharge table, the stage and drain-time
' lookups and the storage estimate.
' Expected flows come from Q = C A sqrt(2 g h) and Q = C L H^1.5 with g = 32.2 ft/s².
Public Class PondTests
    ''' <summary>Culvert d of pond 1: invert 100, C 0.6, one barrel; span and rise in inches, length in feet.</summary>
    Private Sub Outlet(d As Integer, shape As Integer, span As Single, rise As Single, Optional length As Single = 0)
        CulvShape(d, 1) = shape : CSS(d, 1) = span : CSR(d, 1) = rise : RL(d, 1) = length
        CSI(d, 1) = 100 : CSC(d, 1) = 0.6 : CSN(d, 1) = 1 : ActiveCulv(d, 1) = True
    End Sub

    Private Sub Weir(d As Integer, type As String, crest As Single, c As Single, length As Single)
        WType(d, 1) = type : WSEL(d, 1) = crest : WSC(d, 1) = c : WSL(d, 1) = length : ActiveWeir(d, 1) = True
    End Sub

    <Fact>
    Public Sub CulvertTakesTheSmallerOfInletAndOutletControl()
        AllocateArrays() : Pond(40)
        Outlet(1, 0, 12, 12, 100) : NV(1, 1) = 0.013 : SINV(1, 1) = 1
        ComputeDischarge(1, 0)
        ' Stage 102, 1-ft pipe full: inlet 0.6 (π/4) sqrt(2g × 1.5) = 4.63; outlet (fall 102 - 99 - 1,
        ' R = 0.25) A sqrt(2g × 2 / (1.5 + 29 n² L / R^1.33)) = 4.16 governs.
        Dim oc As Double = Math.PI / 4 * Math.Sqrt(64.4 * 2 / (1.5 + 29 * 0.013 ^ 2 * 100 / 0.25 ^ 1.33))
        Assert.Equal(oc, QCulv(20, 1, 1), 0.01)
        Assert.Equal("oc", Regime(20, 1, 1))
        Assert.Equal(oc / (Math.PI / 4), VelCulv(20, 1, 1), 0.02)
        Assert.Equal(oc, Dis(20, 1), 0.01)
        ' Stage 100.5, half full: inlet 0.6 (π/8) sqrt(2g × 0.25) = 0.95 is under the outlet's 1.47.
        Assert.Equal(0.6 * Math.PI / 8 * Math.Sqrt(64.4 * 0.25), QCulv(5, 1, 1), 0.01)
        Assert.Equal("ic", Regime(5, 1, 1))
        Assert.Equal(0, Dis(0, 1))
    End Sub

    <Fact>
    Public Sub BoxEllipseOrificePlateAndPerforatedRiser()
        AllocateArrays() : Pond(40)
        Outlet(1, 0, 24, 24) : CSRPType(1, 1) = 2 : CSRPDia(1, 1) = 6 : CSRP(1, 1) = 100 ' 6-in orifice plate at the inlet
        Outlet(2, 1, 24, 12)                    ' 2 ft wide, 1 ft high box
        Outlet(3, 2, 36, 24)                    ' 3 ft span, 2 ft rise ellipse
        Outlet(5, 0, 2, 2, 2) : CSN(5, 1) = 20  ' twenty 2-in holes over a 2-ft riser
        ComputeDischarge(1, 0)
        ' Stage 102, each opening full, head to its centre.
        Assert.Equal(0.6 * Math.PI / 16 * Math.Sqrt(64.4 * 1.75), QCulv(20, 1, 1), 0.01)
        Assert.Equal(0.6 * 2 * Math.Sqrt(64.4 * 1.5), QCulv(20, 2, 1), 0.02)
        Assert.Equal(0.6 * Math.PI * 1.5 * 1 * Math.Sqrt(64.4 * 1), QCulv(20, 3, 1), 0.02)
        ' Perforated riser: Q = C (2A / 3L) sqrt(2g) H^1.5, A the holes' area, L their height.
        Assert.Equal(0.6 * (2 * 20 * Math.PI / 144) / (3 * 2) * Math.Sqrt(64.4) * 2 ^ 1.5, QCulv(20, 5, 1), 0.01)
    End Sub

    <Fact>
    Public Sub WeirTypes()
        AllocateArrays() : Pond(40)
        Weir(1, "Rectangular", 100.5, 3.33, 10)
        Weir(2, "Compound", 100.5, 3, 10) : WSEX(2, 1) = 2 : WSELUp(2, 1) = 101.5
        Weir(3, "Broad Crested", 100.5, 2.6, 5) : WSEX(3, 1) = 1
        Weir(4, "V-notch", 100.5, 2.5, 0)
        Weir(5, "Cipoletti", 100.5, 3.37, 10)
        ComputeDischarge(1, 0)
        ' H = 1.5 at stage 102. The compound weir's 2-ft notch flows from its crest and the other
        ' 8 ft above 101.5; the broad-crested ends add 2 × 0.4 C WSEX H^2.5; a V-notch gives C H^2.5.
        Dim h As Double = 1.5
        Assert.Equal(3.33 * 10 * h ^ 1.5, QWeir(20, 1, 1), 0.01)
        Assert.Equal(3 * 2 * h ^ 1.5 + 3 * 8 * 0.5 ^ 1.5, QWeir(20, 2, 1), 0.01)
        Assert.Equal(2.6 * 5 * h ^ 1.5 + 2 * 0.4 * 2.6 * 1 * h ^ 2.5, QWeir(20, 3, 1), 0.01)
        Assert.Equal(2.5 * h ^ 2.5, QWeir(20, 4, 1), 0.01)
        ' The Cipoletti's 1:4 sides widen the flow area by H²/4.
        Assert.Equal(3.37 * 10 * h ^ 1.5 / (10 * h + 0.25 * h ^ 2), VelWeir(20, 5, 1), 0.001)
        Assert.Equal(0, Dis(4, 1))
    End Sub

    <Fact>
    Public Sub TailwaterSubmergesWeirsAndCulverts()
        AllocateArrays() : Pond(40)
        Weir(1, "Rectangular", 100, 3, 10)
        Outlet(2, 0, 12, 12)
        ComputeDischarge(1, 101)
        ' Villemonte at stage 102: C L H1^1.5 (1 - (H2/H1)^1.5)^0.385 with H1 = 2, H2 = 1.
        Assert.Equal(3 * 10 * 2 ^ 1.5 * (1 - 0.5 ^ 1.5) ^ 0.385, QWeir(20, 1, 1), 0.01)
        Assert.Equal("s", WeirRegime(20, 1, 1))
        ' A pipe whose centre is under the tailwater works on pond level less tailwater.
        Assert.Equal(0.6 * Math.PI / 4 * Math.Sqrt(64.4 * 1), QCulv(20, 2, 1), 0.01)
        ' Below the tailwater nothing leaves.
        Assert.Equal(0, Dis(9, 1))
    End Sub

    <Fact>
    Public Sub BoxRiserOverBarrelTurnsToOrificeControl()
        AllocateArrays() : Pond(40)
        Outlet(1, 0, 36, 36) : CulvType(1, 1) = "Circular"                      ' 3-ft barrel
        Weir(1, "Riser", 102, 3, 4) : RiserShape(1) = "Box" : WSM(1, 1) = True   ' 1 ft × 1 ft box
        ComputeDischarge(1, 0)
        ' The barrel carries what the riser takes in with its water under the crest: 0.5 ft over
        ' the crest the weir, C L H^1.5; 2 ft over it the opening, 0.67 (L/4)² sqrt(2g H).
        Assert.Equal(3 * 4 * 0.5 ^ 1.5, Dis(25, 1), 0.01)
        Assert.Equal(0.67 * 1 * Math.Sqrt(64.4 * 2), Dis(40, 1), 0.01)
        Assert.Equal("ic", WeirRegime(40, 1, 1))
        Assert.InRange(RiserHG(40, 1), 100, 102)
    End Sub

    <Fact>
    Public Sub ExfiltrationAndKnownFlowsAddToTheTable()
        AllocateArrays() : Pond(20)
        ExfilRate(1) = 4.32   ' in/hr over 1000 sq ft: 1000 × 4.32 / 12 / 3600 = 0.1 cfs
        KnownQ(10, 1) = 5
        ComputeDischarge(1, 0)
        ' Every tenth row takes area × rate, raised 0.001 over the row before where the area is
        ' level; rows between are straight-line; the bottom row has none.
        Assert.Equal(0.101, QExfil(10, 1), 0.00001)
        Assert.Equal(0.1005, QExfil(5, 1), 0.00001)
        Assert.Equal(0, QExfil(0, 1))
        ' A known flow of 5 at row 10 gives row 5 half of it.
        Assert.Equal(2.5 + 0.1005, Dis(5, 1), 0.00001)
    End Sub

    <Fact>
    Public Sub ExfiltrationTakenFromAnEventsOutflow()
        AllocateArrays() : Pond(20)
        For i As Integer = 0 To 20 : Dis(i, 1) = i : QExfil(i, 1) = 0.01 * i : Next
        HNo = 2 : Rn(2) = 1 : ExtractExfilOutflow(1) = True
        Hyd(3, 2, 1) = 2.5
        RemoveExfil(1)
        ' 2.5 cfs stands at stage 0.25 ft, where exfiltration is 0.025 cfs; it comes off the outflow.
        Assert.Equal(0.025, HExfil(3, 1), 0.0001)
        Assert.Equal(2.475, Hyd(3, 2, 1), 0.0001)
    End Sub

    <Fact>
    Public Sub DrainTime()
        AllocateArrays() : Pond(4)
        Dim q() As Single = {0, 0, 0.1, 0.1, 0.3}
        For i As Integer = 0 To 4 : Dis(i, 1) = q(i) : Next
        ComputeDrawDown(1)
        ' Each row's 100 cu ft over the mean outflow: row 1 has none and adds nothing, then 2000,
        ' 1000 and 500 s.
        Assert.Equal(0, DrawDnTm(1, 1))
        Assert.Equal(3500 / 3600.0, DrawDnTm(4, 1), 0.0001)
        Assert.Equal(3250 / 3600.0, GetDrainTime(0.35, 1), 0.001)
    End Sub

    <Fact>
    Public Sub StageStorageDischargeLookups()
        AllocateArrays() : Pond(40)
        For i As Integer = 0 To 40 : Dis(i, 1) = i : Next
        ' Straight lines between rows: 100.25 ft holds 250 cu ft and passes 2.5 cfs.
        Assert.Equal(250, GetVolFromStage(100.25, 1), 0.1)
        Assert.Equal(0.25, GetFSPStage(250, 1), 0.001)
        Assert.Equal(2.5, GetQatElev(100.25), 0.001)
        Assert.Equal(0, GetVolFromStage(0, 1) + GetFSPStage(0, 1) + GetQatElev(0))
    End Sub

    <Fact>
    Public Sub PondRoute()
        AllocateArrays() : Pond(40)
        For i As Integer = 10 To 40 Step 10 : KnownQ(i, 1) = i : Next   ' 1 cfs a row: O = S / 100
        Triangle(1, 10)
        HNo = 2 : InflowA(2) = 1 : Rn(2) = 1
        ComputePondRoute(False)
        ' Storage indication: 2S/dt + O = 13 O / 3 down the table, so each step O = 3/13 (I1 + I2 +
        ' 2S/dt - O of the step before).
        Assert.Equal(3 / 13.0, Hyd(1, 2, 1), 0.0001)
        Assert.Equal(3 / 13.0 * (1 + 2 + 7 / 13.0), Hyd(2, 2, 1), 0.0001)
        ' The peak is where the outflow meets the falling inflow (9.5 cfs at minute 11, 9 at 12); the
        ' pond then holds 100 Qpk cu ft, and all 9000 cu ft have left by minute 100.
        Assert.Equal(12, Tpk(2, 1))
        Assert.InRange(Qpk(2, 1), 9, 9.5)
        Assert.Equal(100 * Qpk(2, 1), Mstor(2, 1), 0.01)
        Assert.Equal(9000, Vol(2, 1), 1.0)
        ' Stage over time from the running mass balance on 1000 sq ft; Mel is its highest point.
        Assert.Equal(100 + (1 - 3 / 13.0) * 60 / 1000, EvT(1, 2, 1), 0.0001)
        Assert.Equal(Enumerable.Range(0, 100).Max(Function(i) EvT(i, 2, 1)), Mel(2, 1))
    End Sub

    <Fact>
    Public Sub ConnectedPondsRouteEachEventFromAnEmptyLowerPond()
        AllocateArrays() : Pond(40)
        Weir(1, "Rectangular", 100, 3, 1)
        ' Lower pond 2: 1000 cu ft a row from elevation 100, draining slowly, so it still holds
        ' water when the first event ends.
        For i As Integer = 0 To 40
            Ele(i, 2) = 100 + i / 10 : Acst(i, 2) = 1000 * i : Dis(i, 2) = 0.05 * i
        Next
        Triangle(1, 10)
        ActiveP(2) = True
        For x As Integer = 0 To 30 : Hyd(x, 1, 2) = Hyd(x, 1, 1) : Next
        Qpk(1, 2) = Qpk(1, 1)
        HNo = 2 : InflowA(2) = 1 : Rn(2) = 1 : PondConnect(2) = True : LowerRn(2) = 2
        ComputePondRoute(False)
        ' The lower pond's level is the upper weir's tailwater; two equal events route alike.
        Assert.True(Qpk(2, 1) > 0)
        Assert.Equal(Enumerable.Range(0, 101).Select(Function(x) Hyd(x, 2, 1)), Enumerable.Range(0, 101).Select(Function(x) Hyd(x, 2, 2)))
    End Sub

    <Fact>
    Public Sub StorageEstimate()
        AllocateArrays()
        Triangle(1, 20) : MRQT(1, 1) = 8
        QuickStorEstimate(1, 1)
        ' Inflow volume less an outflow triangle that reaches the 8 cfs target where the falling
        ' limb meets it (minute 22) and ends with the inflow (minute 30): 18000 - 30 × 60 × 8 / 2.
        Dim estStor = GetType(MainMod).GetField("EstStor", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing)
        Assert.Equal(10800.0F, estStor)
        ' The inflow, scaled to the target, peaks there.
        Assert.Equal(8, Hyd(22, 0, 1), 3)
    End Sub
End Class
