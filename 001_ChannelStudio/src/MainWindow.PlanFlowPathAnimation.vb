' Draws animated flow lines on the plan-view canvas CanvasPl for three flow paths: the main
' channel, the left overbank and the right overbank. For every culvert or bridge section,
' AnimatePlanFlowPaths first works out points offset half the structure width to each side of the
' section line. It then builds each path's knot list from the MainMod section centres in reverse
' section order and splices those extra points in around each structure. GetCurveControlPoints
' supplies Bezier control points when DrawCurvedPl is set. Each segment becomes its own dashed
' Path plus a white arrow that loops along it, timed by average reach length over average
' velocity, with InvStr formatting every coordinate for the path markup.
Imports System.Data.SqlClient
Imports System.Xml.Serialization
Imports System.Xml, System.Xml.XPath
Imports System.Deployment.Application
Imports System.Windows
Imports System.Windows.Media
Imports C1.WPF.FlexGrid
Imports System.Windows.Media.Animation
Imports System.Windows.Shapes
Imports System.Windows.Threading

Partial Public Class MainWindow
    Inherits Window

    'Animations
    Public Sub AnimatePlanFlowPaths()
        ' Everything below runs inside one handler that discards any exception, so a failure
        ' partway through leaves on CanvasPl whatever lines and arrows were already added and
        ' draws nothing further.
        Try

            ' Ndx is reused, first as a reverse section index while filling knots and later as the
            ' count of sections with positive overbank velocity.
            Dim i, Ndx As Integer

            ' Per-section structure points, indexed 1 to TotSec like the MainMod arrays, with
            ' index 0 never filled. CrestLEndL and CrestREndR are spliced into the channel line,
            ' LOBStartL, CrstLStartL and LOBEndL into the left overbank line, and CrstRStartL,
            ' ROBStartL and ROBEndL into the right overbank line; CrestRStartR only holds the
            ' channel centre the crest points are offset from.
            Dim LOBStartL(), CrstLStartL(), CrstRStartL(), ROBStartL() As Windows.Point
            Dim CrestRStartR() As Windows.Point
            Dim LOBEndL(), CrestLEndL(), ROBEndL() As Windows.Point
            Dim CrestREndR() As Windows.Point

            ReDim LOBStartL(MainMod.TotSec)
            ReDim CrstLStartL(MainMod.TotSec)
            ReDim CrstRStartL(MainMod.TotSec)
            ReDim ROBStartL(MainMod.TotSec)

            ReDim CrestRStartR(MainMod.TotSec)

            ReDim LOBEndL(MainMod.TotSec)
            ReDim CrestLEndL(MainMod.TotSec)
            ReDim ROBEndL(MainMod.TotSec)

            ReDim CrestREndR(MainMod.TotSec)

            ' Only sections whose SectionType is exactly "Culvert" or "Bridge" get points; the
            ' other entries stay at (0,0), and the passes below never read them because they use
            ' the MainMod centres for those sections.
            For i = 1 To MainMod.TotSec
                If MainMod.SectionType(i) = "Culvert" Then
                    Dim Dx As Double = 0
                    Dim Dy As Double = 0
                    ' Dz is half the structure width, the distance each structure point lies from
                    ' the section line.
                    Dim Dz As Single = (MainMod.BrWid(i) * 0.5)
                    ' BackOff is how far the overbank crossing points move from their centroids
                    ' along the section line, 30% of PSpan times Nb, e.g. PSpan 20 and Nb 3 give
                    ' 18.
                    Dim BackOff As Single = (MainMod.PSpan(i) * MainMod.Nb(i)) * 0.3
                    ' Dx, Dy run from the B end to the T end of the section line; the three
                    ' branches below keep the slope Dy / Dx from being formed unless both are
                    ' nonzero.
                    Dy = MainMod.YcrdST(i) - MainMod.YcrdSB(i)
                    Dx = MainMod.XcrdST(i) - MainMod.XcrdSB(i)
                    'calculate perpendicular line
                    If Dy = 0 Then
                        ' On a horizontal section line the structure offsets go in Y. Both offsets
                        ' flip sign when the previous section's centreline Y is higher; for i = 1
                        ' this compares with index 0 of YcrdSCL.
                        If MainMod.YcrdSCL(i - 1) > MainMod.YcrdSCL(i) Then
                            Dz = Dz * -1
                            BackOff = BackOff * -1
                        End If

                        ' The left overbank trio sits BackOff to the smaller-X side of the LOB
                        ' centroid: the +Dz point, the crossing point on the line, then the −Dz
                        ' point.
                        LOBStartL(i).X = MainMod.LOBCent(i).X - BackOff
                        LOBStartL(i).Y = MainMod.LOBCent(i).Y + Dz
                        CrstLStartL(i).X = MainMod.LOBCent(i).X - BackOff
                        CrstLStartL(i).Y = MainMod.LOBCent(i).Y
                        LOBEndL(i).X = MainMod.LOBCent(i).X - BackOff
                        LOBEndL(i).Y = MainMod.LOBCent(i).Y - Dz

                        CrestLEndL(i).X = MainMod.ChCent(i).X
                        CrestLEndL(i).Y = MainMod.ChCent(i).Y + Dz
                        CrestRStartR(i).X = MainMod.ChCent(i).X
                        CrestRStartR(i).Y = MainMod.ChCent(i).Y
                        CrestREndR(i).X = MainMod.ChCent(i).X
                        CrestREndR(i).Y = MainMod.ChCent(i).Y - Dz

                        ' The right overbank trio sits BackOff to the larger-X side of the ROB
                        ' centroid, with its +Dz point stored in CrstRStartL.
                        CrstRStartL(i).X = MainMod.ROBCent(i).X + BackOff
                        CrstRStartL(i).Y = MainMod.ROBCent(i).Y + Dz
                        ROBStartL(i).X = MainMod.ROBCent(i).X + BackOff
                        ROBStartL(i).Y = MainMod.ROBCent(i).Y
                        ROBEndL(i).X = MainMod.ROBCent(i).X + BackOff
                        ROBEndL(i).Y = MainMod.ROBCent(i).Y - Dz
                    ElseIf Dx = 0 Then 'vertical line
                        ' On a vertical section line the same flip rule uses X, and the axes swap:
                        ' Dz goes into X, the LOB points move +BackOff in Y and the ROB points
                        ' −BackOff.
                        If MainMod.XcrdSCL(i - 1) > MainMod.XcrdSCL(i) Then
                            Dz = Dz * -1
                            BackOff = BackOff * -1
                        End If

                        LOBStartL(i).X = MainMod.LOBCent(i).X + Dz
                        LOBStartL(i).Y = MainMod.LOBCent(i).Y + BackOff
                        CrstLStartL(i).X = MainMod.LOBCent(i).X
                        CrstLStartL(i).Y = MainMod.LOBCent(i).Y + BackOff
                        LOBEndL(i).X = MainMod.LOBCent(i).X - Dz
                        LOBEndL(i).Y = MainMod.LOBCent(i).Y + BackOff

                        CrestLEndL(i).X = MainMod.ChCent(i).X + Dz
                        CrestLEndL(i).Y = MainMod.ChCent(i).Y
                        CrestRStartR(i).X = MainMod.ChCent(i).X
                        CrestRStartR(i).Y = MainMod.ChCent(i).Y
                        CrestREndR(i).X = MainMod.ChCent(i).X - Dz
                        CrestREndR(i).Y = MainMod.ChCent(i).Y

                        CrstRStartL(i).X = MainMod.ROBCent(i).X + Dz
                        CrstRStartL(i).Y = MainMod.ROBCent(i).Y - BackOff
                        ROBStartL(i).X = MainMod.ROBCent(i).X
                        ROBStartL(i).Y = MainMod.ROBCent(i).Y - BackOff
                        ROBEndL(i).X = MainMod.ROBCent(i).X - Dz
                        ROBEndL(i).Y = MainMod.ROBCent(i).Y - BackOff
                    Else
                        Dim xLnDz As Double = 0
                        Dim yLnDz As Double = 0
                        Dim xRnDz As Double = 0
                        Dim yRnDz As Double = 0
                        'inclined line
                        Dim Theta As Double = Math.Atan(Dy / Dx)
                        Dim Dxx As Double = Dx
                        If Dxx < 0 Then
                            If Dy >= 0 Then
                                Theta = (Math.PI / 1) + Theta
                            Else
                                Theta = (-Math.PI / 1) + Theta
                            End If
                        End If
                        'end line for LOB
                        xLnDz = MainMod.LOBCent(i).X + BackOff * Math.Cos(Theta)
                        yLnDz = MainMod.LOBCent(i).Y + BackOff * Math.Sin(Theta)
                        CrstLStartL(i).X = xLnDz
                        CrstLStartL(i).Y = yLnDz
                        'end line for crest
                        CrestRStartR(i).X = MainMod.ChCent(i).X
                        CrestRStartR(i).Y = MainMod.ChCent(i).Y
                        'end line for ROB
                        xRnDz = MainMod.ROBCent(i).X - BackOff * Math.Cos(Theta)
                        yRnDz = MainMod.ROBCent(i).Y - BackOff * Math.Sin(Theta)
                        ROBStartL(i).X = xRnDz
                        ROBStartL(i).Y = yRnDz

                        ' s is the section slope and ss the perpendicular slope; r is chosen so
                        ' the offset (r, ss·r) has length |Dz|. Example Dx = 3, Dy = 4, Dz = 5: s
                        ' = 4/3, ss = −0.75, r = √(25 / 1.5625) = 4, giving offset (4, −3) of
                        ' length 5.
                        Dim s As Single = (Dy / Dx)
                        Dim ss As Single = -1 / s
                        Dim r As Double = Math.Sqrt(Math.Pow(Dz, 2) / (1 + Math.Pow(ss, 2)))
                        ' Negating r for negative Dy keeps the +r offset pointing along (Dy, −Dx)
                        ' in every quadrant, e.g. Dx = 3, Dy = −4 gives ss = 0.75, r = −4 and
                        ' offset (−4, −3). So each +r point lies on the same side relative to the
                        ' B-to-T direction.
                        If Dy < 0 Then
                            r = r * -1
                        End If
                        ' Each structure point is its crossing point shifted by ±(r, ss·r): +r
                        ' gives CrstRStartL, LOBStartL and CrestLEndL, and −r gives ROBEndL,
                        ' LOBEndL and CrestREndR.
                        CrstRStartL(i).X = xRnDz + r
                        CrstRStartL(i).Y = yRnDz + (ss * r)

                        ROBEndL(i).X = xRnDz - r
                        ROBEndL(i).Y = yRnDz - (ss * r)

                        LOBStartL(i).X = xLnDz + r
                        LOBStartL(i).Y = yLnDz + (ss * r)

                        LOBEndL(i).X = xLnDz - r
                        LOBEndL(i).Y = yLnDz - (ss * r)

                        CrestLEndL(i).X = CrestRStartR(i).X + r
                        CrestLEndL(i).Y = CrestRStartR(i).Y + (ss * r)

                        CrestREndR(i).X = CrestRStartR(i).X - r
                        CrestREndR(i).Y = CrestRStartR(i).Y - (ss * r)

                    End If
                ElseIf MainMod.SectionType(i) = "Bridge" Then
                    Dim Dx As Double = 0
                    Dim Dy As Double = 0
                    Dim Dz As Single = (MainMod.BrWid(i) * 0.5)
                    Dim LOBAbLength As Single
                    Dim ROBAbLength As Single
                    ' Bridge offsets along the section come from stations: the distance from CLSta
                    ' to each overbank centroid. When the centroid lies beyond its abutment, 75%
                    ' of the centreline-to-abutment distance is used instead. Example: CLSta 100,
                    ' CentroidLOBX 40 and StaAbL 60 give (100 − 60) × 0.75 = 30 rather than 60.
                    LOBAbLength = MainMod.CLSta(i) - MainMod.CentroidLOBX(i)
                    ROBAbLength = MainMod.CentroidROBX(i) - MainMod.CLSta(i)
                    If MainMod.CentroidLOBX(i) < MainMod.StaAbL(i) Then
                        LOBAbLength = MainMod.CLSta(i) - MainMod.StaAbL(i)
                        LOBAbLength = LOBAbLength * 0.75
                    End If
                    If MainMod.CentroidROBX(i) > MainMod.StaAbR(i) Then
                        ROBAbLength = MainMod.StaAbR(i) - MainMod.CLSta(i)
                        ROBAbLength = ROBAbLength * 0.75
                    End If
                    Dy = MainMod.YcrdST(i) - MainMod.YcrdSB(i)
                    Dx = MainMod.XcrdST(i) - MainMod.XcrdSB(i)
                    'calculate perpendicular line
                    If Dy = 0 Then
                        ' Same flip rule as for culverts, applied to Dz and both abutment lengths.
                        If MainMod.YcrdSCL(i - 1) > MainMod.YcrdSCL(i) Then
                            Dz = Dz * -1
                            LOBAbLength = LOBAbLength * -1
                            ROBAbLength = ROBAbLength * -1
                        End If

                        ' Bridge points are measured from the section centreline coordinates
                        ' XcrdSCL/YcrdSCL, not from the overbank centroids, with each side using
                        ' its own abutment-based distance.
                        LOBStartL(i).X = MainMod.XcrdSCL(i) - LOBAbLength
                        LOBStartL(i).Y = MainMod.YcrdSCL(i) + Dz
                        CrstLStartL(i).X = MainMod.XcrdSCL(i) - LOBAbLength
                        CrstLStartL(i).Y = MainMod.YcrdSCL(i)
                        LOBEndL(i).X = MainMod.XcrdSCL(i) - LOBAbLength
                        LOBEndL(i).Y = MainMod.YcrdSCL(i) - Dz

                        CrestLEndL(i).X = MainMod.ChCent(i).X
                        CrestLEndL(i).Y = MainMod.ChCent(i).Y + Dz
                        CrestRStartR(i).X = MainMod.ChCent(i).X
                        CrestRStartR(i).Y = MainMod.ChCent(i).Y
                        CrestREndR(i).X = MainMod.ChCent(i).X
                        CrestREndR(i).Y = MainMod.ChCent(i).Y - Dz

                        CrstRStartL(i).X = MainMod.XcrdSCL(i) + ROBAbLength
                        CrstRStartL(i).Y = MainMod.YcrdSCL(i) + Dz
                        ROBStartL(i).X = MainMod.XcrdSCL(i) + ROBAbLength
                        ROBStartL(i).Y = MainMod.YcrdSCL(i)
                        ROBEndL(i).X = MainMod.XcrdSCL(i) + ROBAbLength
                        ROBEndL(i).Y = MainMod.YcrdSCL(i) - Dz
                    ElseIf Dx = 0 Then 'vertical line
                        If MainMod.XcrdSCL(i - 1) > MainMod.XcrdSCL(i) Then
                            Dz = Dz * -1
                            LOBAbLength = LOBAbLength * -1
                            ROBAbLength = ROBAbLength * -1
                        End If

                        LOBStartL(i).X = MainMod.XcrdSCL(i) + Dz
                        LOBStartL(i).Y = MainMod.YcrdSCL(i) + LOBAbLength
                        CrstLStartL(i).X = MainMod.XcrdSCL(i)
                        CrstLStartL(i).Y = MainMod.YcrdSCL(i) + LOBAbLength
                        LOBEndL(i).X = MainMod.XcrdSCL(i) - Dz
                        LOBEndL(i).Y = MainMod.YcrdSCL(i) + LOBAbLength

                        CrestLEndL(i).X = MainMod.ChCent(i).X + Dz
                        CrestLEndL(i).Y = MainMod.ChCent(i).Y
                        CrestRStartR(i).X = MainMod.ChCent(i).X
                        CrestRStartR(i).Y = MainMod.ChCent(i).Y
                        CrestREndR(i).X = MainMod.ChCent(i).X - Dz
                        CrestREndR(i).Y = MainMod.ChCent(i).Y

                        CrstRStartL(i).X = MainMod.XcrdSCL(i) + Dz
                        CrstRStartL(i).Y = MainMod.YcrdSCL(i) - ROBAbLength
                        ROBStartL(i).X = MainMod.XcrdSCL(i)
                        ROBStartL(i).Y = MainMod.YcrdSCL(i) - ROBAbLength
                        ROBEndL(i).X = MainMod.XcrdSCL(i) - Dz
                        ROBEndL(i).Y = MainMod.YcrdSCL(i) - ROBAbLength
                    Else
                        Dim xLnDz As Double = 0
                        Dim yLnDz As Double = 0
                        Dim xRnDz As Double = 0
                        Dim yRnDz As Double = 0
                        'inclined line
                        Dim Theta As Double = Math.Atan(Dy / Dx)
                        Dim Dxx As Double = Dx
                        If Dxx < 0 Then
                            If Dy >= 0 Then
                                Theta = (Math.PI / 1) + Theta
                            Else
                                Theta = (-Math.PI / 1) + Theta
                            End If
                        End If
                        'end line for LOB
                        xLnDz = MainMod.XcrdSCL(i) + LOBAbLength * Math.Cos(Theta)
                        yLnDz = MainMod.YcrdSCL(i) + LOBAbLength * Math.Sin(Theta)
                        CrstLStartL(i).X = xLnDz
                        CrstLStartL(i).Y = yLnDz
                        'end line for crest
                        CrestRStartR(i).X = MainMod.ChCent(i).X
                        CrestRStartR(i).Y = MainMod.ChCent(i).Y

                        xRnDz = MainMod.XcrdSCL(i) - ROBAbLength * Math.Cos(Theta)
                        yRnDz = MainMod.YcrdSCL(i) - ROBAbLength * Math.Sin(Theta)

                        'changing the above start of ROB line to continue to apron slab
                        ROBStartL(i).X = MainMod.XcrdSCL(i) - (ROBAbLength - (1 * SIFt)) * Math.Cos(Theta)
                        ROBStartL(i).Y = MainMod.YcrdSCL(i) - (ROBAbLength - (1 * SIFt)) * Math.Sin(Theta)

                        Dim s As Single = (Dy / Dx)
                        Dim ss As Single = -1 / s
                        Dim r As Double = Math.Sqrt(Math.Pow(Dz, 2) / (1 + Math.Pow(ss, 2)))
                        If Dy < 0 Then
                            r = r * -1
                        End If
                        CrstRStartL(i).X = xRnDz + r
                        CrstRStartL(i).Y = yRnDz + (ss * r)

                        ROBEndL(i).X = xRnDz - r
                        ROBEndL(i).Y = yRnDz - (ss * r)

                        LOBStartL(i).X = xLnDz + r
                        LOBStartL(i).Y = yLnDz + (ss * r)

                        LOBEndL(i).X = xLnDz - r
                        LOBEndL(i).Y = yLnDz - (ss * r)

                        CrestLEndL(i).X = CrestRStartR(i).X + r
                        CrestLEndL(i).Y = CrestRStartR(i).Y + (ss * r)

                        CrestREndR(i).X = CrestRStartR(i).X - r
                        CrestREndR(i).Y = CrestRStartR(i).Y - (ss * r)

                    End If
                End If
            Next i

            'first section
            Dim IncX As Integer
            ' ChLstLn holds the knots of the line being built, slots 0 to IncX. CrestEndL and
            ' CrestEndR start with one slot and are filled by GetCurveControlPoints.
            Dim ChLstLn(MainMod.TotSec) As Windows.Point
            Dim CrestEndL(0) As Windows.Point
            Dim CrestEndR(0) As Windows.Point

            ' IncX tracks the last used ChLstLn slot as structure points are spliced in.
            IncX = MainMod.TotSec
            Dim pathStr As String = ""
            Dim vell As Single = 0
            Dim RchAv As Single = 0
            Dim vel As Single = 0
            Dim Rch As Single = 0
            Dim LoopTime1 As Single = 0
            ' Channel arrow cycle time is mean reach length over mean velocity across all
            ' sections, e.g. mean RlCh 200 and mean VelCh 2 give LoopTime1 = 100 s, played in 10 s
            ' at SpeedRatio 10. A non-positive mean ends the whole method, so both overbank passes
            ' are skipped too.
            For j As Integer = 1 To MainMod.TotSec
                vel = vel + MainMod.VelCh(j)
                Rch = Rch + MainMod.RlCh(j)
            Next j

            vell = vel / MainMod.TotSec
            If vell <= 0 Then
                Exit Sub
            End If
            RchAv = Rch / IncX
            LoopTime1 = RchAv / vell

            ' Knots run from the last section down to the first: ChLstLn(1) is ChCent(TotSec) and
            ' ChLstLn(TotSec) is ChCent(1); slot 0 repeats the first knot.
            Ndx = IncX + 1
            For l As Integer = 1 To IncX
                Ndx = Ndx - 1
                ChLstLn(l).X = MainMod.ChCent(Ndx).X
                ChLstLn(l).Y = MainMod.ChCent(Ndx).Y
            Next

            ChLstLn(0).X = MainMod.ChCent(IncX).X
            ChLstLn(0).Y = MainMod.ChCent(IncX).Y

            ' Sections are visited in ascending order, so Ndx1, the slot section j held before any
            ' splicing, keeps decreasing. Each splice shifts only slots above Ndx1, which belong
            ' to sections already handled, so the slots of sections still to come stay valid.
            For j As Integer = 1 To MainMod.TotSec
                If MainMod.SectionType(j) = "Culvert" Or MainMod.SectionType(j) = "Bridge" Then
                    Dim Ndx1 As Integer = MainMod.TotSec + 1 - j
                    IncX = IncX + 1
                    ReDim Preserve ChLstLn(IncX)
                    ' Copying from the top down moves every knot after Ndx1 up one slot without
                    ' overwriting any, freeing Ndx1 + 1.
                    For inde As Integer = ChLstLn.Length - 1 To Ndx1 + 2 Step -1
                        ChLstLn(inde).X = ChLstLn(inde - 1).X
                        ChLstLn(inde).Y = ChLstLn(inde - 1).Y
                    Next
                    ChLstLn(Ndx1 + 1).X = CrestREndR(j).X
                    ChLstLn(Ndx1 + 1).Y = CrestREndR(j).Y

                    IncX = IncX + 1
                    ReDim Preserve ChLstLn(IncX)
                    ' The second shift moves the section's own centre up too, so the final order
                    ' is CrestLEndL(j), ChCent(j), CrestREndR(j), and the line crosses the
                    ' structure width.
                    For inde As Integer = ChLstLn.Length - 1 To Ndx1 + 1 Step -1
                        ChLstLn(inde).X = ChLstLn(inde - 1).X
                        ChLstLn(inde).Y = ChLstLn(inde - 1).Y
                    Next
                    ChLstLn(Ndx1).X = CrestLEndL(j).X
                    ChLstLn(Ndx1).Y = CrestLEndL(j).Y

                End If
            Next j
            ' The loop below reads CrestEndL/CrestEndR at j − 1 for j up to IncX when DrawCurvedPl
            ' is set, so this call has to leave at least IncX entries in each.
            GetCurveControlPoints(ChLstLn, CrestEndL, CrestEndR)
            ' The starting point is ChCent(TotSec), the same point as knot 1.
            X1 = XCanvasPl(MainMod.ChCent(MainMod.TotSec).X)
            Y1 = YCanvasPl(MainMod.ChCent(MainMod.TotSec).Y)

            pathStr = " M " & InvStr(X1) & "," & InvStr(Y1)
            Ndx = IncX + 1
            ' Each iteration draws one segment, from the previous knot to knot j, as its own Path.
            ' pathStr is then reset to a move to the segment end, so every Path holds exactly one
            ' L or C command.
            For j As Integer = 2 To IncX
                Ndx = Ndx - 1
                X2 = XCanvasPl(ChLstLn(j).X)
                Y2 = YCanvasPl(ChLstLn(j).Y)

                ' C builds a cubic Bezier whose two control points come from GetCurveControlPoints
                ' for this segment.
                If DrawCurvedPl Then
                    Dim x3 As Double = XCanvasPl(CrestEndL(j - 1).X)
                    Dim y3 As Double = YCanvasPl(CrestEndL(j - 1).Y)
                    Dim x4 As Double = XCanvasPl(CrestEndR(j - 1).X)
                    Dim y4 As Double = YCanvasPl(CrestEndR(j - 1).Y)
                    pathStr = pathStr & " C " & InvStr(x3) & "," & InvStr(y3) & "," & InvStr(x4) & "," & InvStr(y4) & "," & InvStr(X2) & "," & InvStr(Y2)
                Else
                    pathStr = pathStr & " L " & InvStr(X2) & "," & InvStr(Y2)
                End If

                ' Dashed, half-transparent guide line for the segment, using the shared
                ' LineDashArray.
                Dim lineflow As Object = New Path
                With lineflow
                    .Stroke = Brushes.WhiteSmoke
                    .StrokeThickness = 1
                    .Opacity = 0.5
                    .StrokeDashArray = LineDashArray
                    .Data = Geometry.Parse(pathStr)
                    CanvasPl.Children.Add(lineflow)
                End With
                pathStr = " M " & InvStr(X2) & "," & InvStr(Y2)
                ' The segment geometry, copied into a frozen PathGeometry, is what the arrow
                ' follows.
                Dim path1 As Object = New PathGeometry
                path1.AddGeometry(lineflow.Data)
                path1.Freeze()

                Dim spoey As New Path()
                spoey.Fill = Brushes.White
                ' The arrowhead has its tip at x = 8, pointing along +x; DoesRotateWithTangent
                ' turns that axis along the path.
                spoey.Data = Geometry.Parse("M 0 0 L -1 -4 L 8 0 L -1 4 L 0 0")
                Dim trans As New MatrixTransform
                spoey.RenderTransform = trans
                CanvasPl.Children.Add(spoey)
                ' Every segment's arrow gets the same Duration whatever the segment length, so
                ' arrows move faster on longer segments; RepeatBehavior.Forever restarts each one
                ' at its segment start.
                Dim animation2 As New MatrixAnimationUsingPath()
                animation2.Duration = TimeSpan.FromSeconds(LoopTime1)
                animation2.SpeedRatio = 10
                animation2.RepeatBehavior = RepeatBehavior.Forever
                animation2.PathGeometry = path1
                animation2.DoesRotateWithTangent = True
                trans.BeginAnimation(MatrixTransform.MatrixProperty, animation2)
            Next

            ' Reset for the left overbank pass: ChLstLn goes back to TotSec + 1 slots and the
            ' control arrays to one.
            IncX = MainMod.TotSec
            ReDim ChLstLn(MainMod.TotSec)
            ReDim CrestEndL(0)
            ReDim CrestEndR(0)
            vel = 0
            vell = 0
            Rch = 0
            RchAv = 0
            Ndx = 0
            ' Only sections with positive VelLOB count toward both averages. If there are none,
            ' vell stays 0 and the method ends, skipping the right overbank pass as well.
            For j As Integer = 1 To MainMod.TotSec
                If MainMod.VelLOB(j) > 0 Then

                    vel = vel + MainMod.VelLOB(j)
                    Rch = Rch + MainMod.RlLOB(j)
                    Ndx = Ndx + 1
                End If

            Next j
            If Ndx > 0 Then
                vell = vel / Ndx
            End If

            If vell <= 0 Then
                Exit Sub
            End If
            ' Ndx is positive here, because a positive vell needs at least one counted section.
            RchAv = Rch / Ndx
            LoopTime1 = RchAv / vell
            Ndx = IncX + 1
            For l As Integer = 1 To IncX
                Ndx = Ndx - 1
                ' Structure sections use the crossing point CrstLStartL instead of the LOB
                ' centroid.
                If MainMod.SectionType(Ndx) = "Culvert" Or MainMod.SectionType(Ndx) = "Bridge" Then
                    ChLstLn(l).X = CrstLStartL(Ndx).X
                    ChLstLn(l).Y = CrstLStartL(Ndx).Y
                Else
                    ChLstLn(l).X = MainMod.LOBCent(Ndx).X
                    ChLstLn(l).Y = MainMod.LOBCent(Ndx).Y
                End If

            Next

            ChLstLn(0).X = MainMod.LOBCent(IncX).X
            ChLstLn(0).Y = MainMod.LOBCent(IncX).Y

            ' Same splice as in the channel pass, giving the order LOBStartL(j), CrstLStartL(j),
            ' LOBEndL(j).
            For j As Integer = 1 To MainMod.TotSec
                If MainMod.SectionType(j) = "Culvert" Or MainMod.SectionType(j) = "Bridge" Then
                    Dim Ndx1 As Integer = MainMod.TotSec + 1 - j
                    IncX = IncX + 1
                    ReDim Preserve ChLstLn(IncX)
                    For inde As Integer = ChLstLn.Length - 1 To Ndx1 + 2 Step -1
                        ChLstLn(inde).X = ChLstLn(inde - 1).X
                        ChLstLn(inde).Y = ChLstLn(inde - 1).Y
                    Next
                    ChLstLn(Ndx1 + 1).X = LOBEndL(j).X
                    ChLstLn(Ndx1 + 1).Y = LOBEndL(j).Y

                    IncX = IncX + 1
                    ReDim Preserve ChLstLn(IncX)
                    For inde As Integer = ChLstLn.Length - 1 To Ndx1 + 1 Step -1
                        ChLstLn(inde).X = ChLstLn(inde - 1).X
                        ChLstLn(inde).Y = ChLstLn(inde - 1).Y
                    Next
                    ChLstLn(Ndx1).X = LOBStartL(j).X
                    ChLstLn(Ndx1).Y = LOBStartL(j).Y

                End If
            Next j
            ' Control points are recomputed for the left overbank knots.
            GetCurveControlPoints(ChLstLn, CrestEndL, CrestEndR)
            X1 = XCanvasPl(MainMod.LOBCent(MainMod.TotSec).X)
            Y1 = YCanvasPl(MainMod.LOBCent(MainMod.TotSec).Y)

            pathStr = " M " & InvStr(X1) & "," & InvStr(Y1)
            Ndx = IncX + 1
            ' Same per-segment line and arrow as in the channel pass, timed with the left overbank
            ' LoopTime1.
            For j As Integer = 2 To IncX
                Ndx = Ndx - 1
                X2 = XCanvasPl(ChLstLn(j).X)
                Y2 = YCanvasPl(ChLstLn(j).Y)
                If DrawCurvedPl Then
                    Dim x3 As Double = XCanvasPl(CrestEndL(j - 1).X)
                    Dim y3 As Double = YCanvasPl(CrestEndL(j - 1).Y)
                    Dim x4 As Double = XCanvasPl(CrestEndR(j - 1).X)
                    Dim y4 As Double = YCanvasPl(CrestEndR(j - 1).Y)
                    pathStr = pathStr & " C " & InvStr(x3) & "," & InvStr(y3) & "," & InvStr(x4) & "," & InvStr(y4) & "," & InvStr(X2) & "," & InvStr(Y2)
                Else
                    pathStr = pathStr & " L " & InvStr(X2) & "," & InvStr(Y2)
                End If

                Dim lineflow As New Path
                With lineflow
                    .Stroke = Brushes.WhiteSmoke
                    .StrokeThickness = 1
                    .StrokeDashArray = LineDashArray
                    .Opacity = 0.5
                    .Data = Geometry.Parse(pathStr)
                    CanvasPl.Children.Add(lineflow)
                End With
                pathStr = " M " & InvStr(X2) & "," & InvStr(Y2)
                Dim path1 As Object = New PathGeometry
                path1.AddGeometry(lineflow.Data)
                path1.Freeze()
                Dim spoey As New Path()
                spoey.Fill = Brushes.White
                spoey.Data = Geometry.Parse("M 0 0 L -1 -4 L 8 0 L -1 4 L 0 0")
                Dim trans As New MatrixTransform
                spoey.RenderTransform = trans
                CanvasPl.Children.Add(spoey)
                Dim animation2 As New MatrixAnimationUsingPath()
                animation2.Duration = TimeSpan.FromSeconds(LoopTime1)
                animation2.SpeedRatio = 10
                animation2.RepeatBehavior = RepeatBehavior.Forever
                animation2.PathGeometry = path1
                animation2.DoesRotateWithTangent = True
                trans.BeginAnimation(MatrixTransform.MatrixProperty, animation2)
            Next

            ' Reset for the right overbank pass, as before the left one.
            IncX = MainMod.TotSec
            ReDim ChLstLn(MainMod.TotSec)
            ReDim CrestEndL(0)
            ReDim CrestEndR(0)
            vel = 0
            vell = 0
            Rch = 0
            RchAv = 0
            Ndx = 0
            ' Only sections with positive VelROB count; with none, the method ends here.
            For j As Integer = 1 To MainMod.TotSec
                If MainMod.VelROB(j) > 0 Then
                    vel = vel + MainMod.VelROB(j)
                    Rch = Rch + MainMod.RlROB(j)

                    Ndx = Ndx + 1
                End If

            Next j

            If Ndx > 0 Then
                vell = vel / Ndx
            End If

            If vell <= 0 Then
                Exit Sub
            End If
            RchAv = Rch / Ndx
            LoopTime1 = RchAv / vell
            Ndx = IncX + 1
            For l As Integer = 1 To IncX
                Ndx = Ndx - 1
                ' Structure sections use ROBStartL instead of the ROB centroid.
                If MainMod.SectionType(Ndx) = "Culvert" Or MainMod.SectionType(Ndx) = "Bridge" Then
                    ChLstLn(l).X = ROBStartL(Ndx).X
                    ChLstLn(l).Y = ROBStartL(Ndx).Y
                Else
                    ChLstLn(l).X = MainMod.ROBCent(Ndx).X
                    ChLstLn(l).Y = MainMod.ROBCent(Ndx).Y
                End If

            Next

            ChLstLn(0).X = MainMod.ROBCent(IncX).X
            ChLstLn(0).Y = MainMod.ROBCent(IncX).Y

            ' Same splice again, giving the order CrstRStartL(j), ROBStartL(j), ROBEndL(j).
            For j As Integer = 1 To MainMod.TotSec
                If MainMod.SectionType(j) = "Culvert" Or MainMod.SectionType(j) = "Bridge" Then
                    Dim Ndx1 As Integer = MainMod.TotSec + 1 - j
                    IncX = IncX + 1
                    ReDim Preserve ChLstLn(IncX)
                    For inde As Integer = ChLstLn.Length - 1 To Ndx1 + 2 Step -1
                        ChLstLn(inde).X = ChLstLn(inde - 1).X
                        ChLstLn(inde).Y = ChLstLn(inde - 1).Y
                    Next
                    ChLstLn(Ndx1 + 1).X = ROBEndL(j).X
                    ChLstLn(Ndx1 + 1).Y = ROBEndL(j).Y

                    IncX = IncX + 1
                    ReDim Preserve ChLstLn(IncX)
                    For inde As Integer = ChLstLn.Length - 1 To Ndx1 + 1 Step -1
                        ChLstLn(inde).X = ChLstLn(inde - 1).X
                        ChLstLn(inde).Y = ChLstLn(inde - 1).Y
                    Next
                    ChLstLn(Ndx1).X = CrstRStartL(j).X
                    ChLstLn(Ndx1).Y = CrstRStartL(j).Y

                End If
            Next j
            GetCurveControlPoints(ChLstLn, CrestEndL, CrestEndR)
            X1 = XCanvasPl(MainMod.ROBCent(MainMod.TotSec).X)
            Y1 = YCanvasPl(MainMod.ROBCent(MainMod.TotSec).Y)

            pathStr = " M " & InvStr(X1) & "," & InvStr(Y1)
            Ndx = IncX + 1
            ' Same per-segment line and arrow, timed with the right overbank LoopTime1.
            For j As Integer = 2 To IncX
                Ndx = Ndx - 1
                X2 = XCanvasPl(ChLstLn(j).X)
                Y2 = YCanvasPl(ChLstLn(j).Y)
                If DrawCurvedPl Then
                    Dim x3 As Double = XCanvasPl(CrestEndL(j - 1).X)
                    Dim y3 As Double = YCanvasPl(CrestEndL(j - 1).Y)
                    Dim x4 As Double = XCanvasPl(CrestEndR(j - 1).X)
                    Dim y4 As Double = YCanvasPl(CrestEndR(j - 1).Y)
                    pathStr = pathStr & " C " & InvStr(x3) & "," & InvStr(y3) & "," & InvStr(x4) & "," & InvStr(y4) & "," & InvStr(X2) & "," & InvStr(Y2)
                Else
                    pathStr = pathStr & " L " & InvStr(X2) & "," & InvStr(Y2)
                End If

                Dim lineflow As New Path
                With lineflow
                    .Stroke = Brushes.WhiteSmoke
                    .StrokeThickness = 1
                    .StrokeDashArray = LineDashArray
                    .Opacity = 0.5
                    .Data = Geometry.Parse(pathStr)
                    CanvasPl.Children.Add(lineflow)
                End With
                pathStr = " M " & InvStr(X2) & "," & InvStr(Y2)
                Dim path1 As Object = New PathGeometry
                path1.AddGeometry(lineflow.Data)
                path1.Freeze()
                Dim spoey As New Path()
                spoey.Fill = Brushes.White
                spoey.Data = Geometry.Parse("M 0 0 L -1 -4 L 8 0 L -1 4 L 0 0")
                Dim trans As New MatrixTransform
                spoey.RenderTransform = trans
                CanvasPl.Children.Add(spoey)
                Dim animation2 As New MatrixAnimationUsingPath()
                animation2.Duration = TimeSpan.FromSeconds(LoopTime1)
                animation2.SpeedRatio = 10
                animation2.RepeatBehavior = RepeatBehavior.Forever
                animation2.PathGeometry = path1
                animation2.DoesRotateWithTangent = True
                trans.BeginAnimation(MatrixTransform.MatrixProperty, animation2)
            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Invariant formatting always writes "." as the decimal mark, so a culture's decimal comma
    ''' cannot be confused with the comma separating coordinates in the strings given to
    ''' Geometry.Parse.
    ''' </summary>
    Private Function InvStr(ByVal v As Double) As String
        Return v.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function


End Class
