Imports Xunit
Imports ChannelStudio

' The tests share MainMod's global state, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Builds a model in the globals as the project file's reader and the section input fill them.</summary>
Friend Module Model

    ''' <summary>A new metric project (StartUp) starting profile 1 from start (the ChTw choice) and known elevation known.</summary>
    Sub NewModel(start As String, Optional known As Single = 0)
        MainMod.GoMetric = True
        ProjectMod.StartUp()
        MainMod.StartHG = start : MainMod.KnownEl(1) = known : MainMod.KnownElev = known
    End Sub

    ''' <summary>Section X of type typ: flow q in profile 1, one n value, reach length rl in all three subsections, coefficients 0.1/0.3.</summary>
    Private Sub Common(X As Integer, typ As String, q As Single, rl As Single, n As Single)
        MainMod.TotSec = Math.Max(MainMod.TotSec, X) : MainMod.SecNo = X
        MainMod.SectionType(X) = typ : MainMod.ChFlow(1, X) = q
        MainMod.NvLOB(X) = n : MainMod.NvCh(X) = n : MainMod.NvROB(X) = n
        MainMod.RlLOB(X) = rl : MainMod.RlCh(X) = rl : MainMod.RlROB(X) = rl
        MainMod.CContr(X) = 0.1 : MainMod.CExp(X) = 0.3
    End Sub

    ''' <summary>A station-elevation section (pairs of pts), its banks at the end stations.</summary>
    Sub Sec(X As Integer, typ As String, q As Single, rl As Single, n As Single, ParamArray pts() As Single)
        Common(X, typ, q, rl, n)
        MainMod.ChType(X) = 1
        For I As Integer = 0 To pts.Length \ 2 - 1
            MainMod.StaEl(I + 1, 0, X) = pts(2 * I) : MainMod.StaEl(I + 1, 1, X) = pts(2 * I + 1)
        Next
        MainMod.BStaL(X) = pts(0) : MainMod.BStaR(X) = pts(pts.Length - 2)
        Hydraulics.ComputeChCoords()
    End Sub

    ''' <summary>A trapezoid 3 deep (bottom width b, side slopes z, invert inv) as the channel input builds it, all of it channel.</summary>
    Sub Trap(X As Integer, typ As String, q As Single, rl As Single, n As Single, inv As Single, b As Single, Optional z As Single = 0)
        Common(X, typ, q, rl, n)
        MainMod.ChType(X) = 0 : MainMod.ChBWidth(X) = b : MainMod.SideSlopeL(X) = z : MainMod.SideSlopeR(X) = z
        MainMod.ChDepth(X) = 3 : MainMod.ChInvEl(X) = inv
        Hydraulics.ComputeChCoords()
        MainMod.BStaL(X) = 0 : MainMod.BStaR(X) = b + 6 * z
    End Sub

End Module
