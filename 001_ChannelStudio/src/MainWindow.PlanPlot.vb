' Draws the plan view of the river model onto CanvasPl as WPF Path and TextBlock elements and
' records the same world coordinates in DXFPlan. PlotPlan runs in a fixed order, and later
' children paint over earlier ones on the Canvas. The order is: reach centerlines, the channel
' bank polygon, the blocked (ineffective) lines, structures carrying flow, blocked obstructions,
' the water-surface polygon and flow paths, the remaining structures, the section lines with ID
' circles, user labels and the legend. Each section's line is placed from its centerline point
' (XcrdSCL, YcrdSCL) along the bearing from XcrdSB/YcrdSB to XcrdST/YcrdST. Offsets along that
' line are differences of stations against CLSta. Every canvas point goes through
' XCanvasPl/YCanvasPl and is written into path-markup strings that Geometry.Parse turns into
' geometry.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

#Region "CreatePointSet"

    ''' <summary>
    ''' Rebuilds every plan element from the shared section, reach and results arrays. It writes
    ''' DXFPlan, ChEdge*, WSEdge*, TINSurfaceWS, LOBCent and ROBCent as side effects, and uses
    ''' class-level X, Y, Z, DX, DY, X1..Y2 and sData as scratch. Any routine called here that also
    ''' uses those scratch variables can change them between steps.
    ''' </summary>
    Private Sub PlotPlan()
        'Draws the full plan
        Dim S As Integer

        ' A zero maximum means the extents were never computed, so they are found before any
        ' world-to-canvas conversion or any CanvasPl.Width / (xMaxP - xMinP) scale factor below is
        ' used.
        If xMaxP = 0 Or yMaxP = 0 Then DrawingExtentsPlan()

        Dim I, N, M, N2 As Integer
        Dim SVal As Single
        Dim AngDir, Ixs As Double
        Dim D, TestD, DX1, DY1 As Double
        Dim C1x, C1y, C2x, C2y As Double
        Dim P1, P2, P3, P4, PT As Point
        Dim Pn As Path

        ' DXFPlan is indexed (layer S, field, section). Layer 1 is the centerline, 2 and 3 are the
        ' left and right bank edges, 4 and 5 are the blocked lines, and 6 and 7 are the
        ' water-surface edges. Field 1 is X, field 2 is Y, and fields 3 to 5 are stored as zero.
        ' Sections run 1..TotSec.
        I = TotSec
        ' ReDim without Preserve clears every entry to zero, so DXFPlan rows past a section where
        ' drawing stops stay zero.
        ReDim DXFPlan(7, 5, I)

        ' Copies of the section centerline coordinates, indexed 1..TotSec like every section array
        ' here; index 0 is not filled.
        Dim CLX(I), CLY(I) As Double
        Dim Dpth(TotRch) As Single

        ' X is a class-level variable, not a local loop counter, so its final value after each
        ' loop is visible to later code that tests it.
        For X = 1 To TotSec
            CLX(X) = XcrdSCL(X) : CLY(X) = YcrdSCL(X)
        Next X

        '*********************Main Reach Line***********************
        If ShowChannelPl = True Then
            ' S = 1 marks the centerline layer in DXFPlan; S is incremented once per side for each
            ' later layer.
            Pn = New Path
            S = 1
            sData = ""

            ' The first section's canvas point is taken on its own because the loop that follows
            ' starts at the second section.
            X = 1                       'First section to define beginning of main channel line

            X1 = XCanvasPl(CLX(X))      'XP value for first section
            Y1 = YCanvasPl(CLY(X))      'YP value for first section

            ' Stores the world coordinates, not the canvas coordinates, so the export is
            ' independent of zoom and canvas size.
            DXFPlan(S, 1, X) = CLX(X) : DXFPlan(S, 2, X) = CLY(X) : DXFPlan(S, 3, X) = 0 : DXFPlan(S, 4, X) = 0 : DXFPlan(S, 5, X) = 0

            For X = 2 To I                'Each sect after first
                X2 = XCanvasPl(CLX(X))
                Y2 = YCanvasPl(CLY(X))

                DXFPlan(S, 1, X) = CLX(X) : DXFPlan(S, 2, X) = CLY(X) : DXFPlan(S, 3, X) = 0 : DXFPlan(S, 4, X) = 0 : DXFPlan(S, 5, X) = 0
            Next X

            ' One stroked Path per reach, from the point given by XcrdRD/YcrdRD to the point given
            ' by XcrdR/YcrdR. Every reach Path carries the same Name "Reach".
            For X = 1 To TotRch
                Pn = New Path
                Pn.Stroke = ReachColor
                Pn.StrokeStartLineCap = PenLineCap.Round
                Pn.StrokeThickness = 4.0
                Pn.Name = "Reach"

                ' World coordinates are converted to canvas pixels before being written into the
                ' markup string.
                X1 = XCanvasPl(XcrdRD(X))            'XP value for start of reach
                Y1 = YCanvasPl(YcrdRD(X))            'YP value for start of reach

                X2 = XCanvasPl(XcrdR(X))      'XP value for end of reach
                Y2 = YCanvasPl(YcrdR(X))      'YP value for end of reach

                ' InvariantCulture keeps "." as the decimal separator, because path markup
                ' separates numbers with commas. A culture that writes "12,5" would split one
                ' coordinate into two and corrupt the geometry.
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                ' A reach is drawn as a quadratic Bezier whose control point is XCrdRPI/YCrdRPI
                ' only when all three tests pass: it is longer than MinChannelLength, DnsRn is
                ' positive, and its deflection magnitude exceeds MinCurvAng. Otherwise it is a
                ' straight segment.
                If Rlc(X) > MinChannelLength And DnsRn(X) > 0 And Math.Abs(AngRPt(X)) > MinCurvAng Then
                    sData = sData & " Q " & Convert.ToString(XCanvasPl(XCrdRPI(X)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasPl(YCrdRPI(X)), CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Else
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                End If

                ' Only the first reach gets a direction arrow. Note the argument order is x1, x2,
                ' y1, y2.
                If X = 1 Then
                    DrawLineArrow(XCanvasPl(XcrdRD(X)), XCanvasPl(XcrdR(X)), YCanvasPl(YcrdRD(X)), YCanvasPl(YcrdR(X)))
                    sData = sData & " M " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                End If
                ' Each reach's markup is parsed and added right away, so reaches sit under
                ' everything drawn later.
                Pn.Data = Geometry.Parse(sData)
                CanvasPl.Children.Add(Pn)
            Next

            '*******************************Channel Polygon********************************************
            ReDim ChEdgeLX(I), ChEdgeLY(I), ChEdgeRX(I), ChEdgeRY(I)
            ' XL/YL are reusable buffers holding whichever bank side is being traced. BottomSta
            ' and TopSta keep each section's left and right offsets from the centerline for the
            ' undefined-section test in the drawing loop.
            Dim XL(I), YL(I), BottomSta(I), TopSta(I) As Single
            Dim GridAngle As Single = 45
            Dim TotDistance As Single = 0

            ' For each section, the bank edges are the section's two ends. The left edge is CLSta
            ' along the bearing from the centerline, and the right edge is (FindMaxSta - CLSta)
            ' the opposite way. Example: a width of 100 and CLSta of 40 put the left edge 40 units
            ' one way and the right edge 60 units the other.
            For X = 1 To I
                TotDistance = 0
                TotDistance = FindMaxSta(X)

                ' The bearing runs from the section's SB point toward its ST point.
                DX = XcrdST(X) - XcrdSB(X)     'Change in X
                DY = YcrdST(X) - YcrdSB(X)     'Change in Y
                ' Math.Atan only returns -π/2..π/2, so the Select below adds or subtracts π when
                ' DX is negative, giving the full-circle bearing. Example: DX = -1, DY = 1 gives
                ' Atan = -π/4, and adding π gives 3π/4 (135°).
                AngDir = Math.Atan(DY / DX)         'Angle in direction of main channel pass

                Select Case DX
                    Case Is < 0
                        If DY >= 0 Then
                            AngDir = Math.PI + AngDir       'West facing, Northerly declination
                        Else
                            AngDir = -Math.PI + AngDir      'West facing, Southerly declination
                        End If
                    Case Is >= 0

                End Select

                ' CLSta is the station of the centerline measured from the section's start, so it
                ' is also the distance from the centerline to that end.
                BottomSta(X) = CLSta(X)        'distance from center to left edge

                ' Moving a positive distance along AngDir goes toward the ST side; this is the
                ' side stored as the left edge.
                DX = BottomSta(X) * Math.Cos(AngDir)   'Change in X for ch bank 
                DY = BottomSta(X) * Math.Sin(AngDir)   'Change in Y for  ch bank 

                ChEdgeLX(X) = XcrdSCL(X) + DX       'X-crd for ch bank
                ChEdgeLY(X) = YcrdSCL(X) + DY       'Y-crd for ch bank

                ' Remaining width on the far side of the centerline; it is zero when the whole
                ' section lies left of the centerline.
                TopSta(X) = TotDistance - CLSta(X)

                DX = TopSta(X) * Math.Cos(AngDir)      'Change in X for ch bank right 
                DY = TopSta(X) * Math.Sin(AngDir)      'Change in Y for  ch bank right

                ' Subtracting the offset places the right edge on the opposite side of the
                ' centerline from the left edge.
                ChEdgeRX(X) = XcrdSCL(X) - DX       'X-crd for ch bank right 
                ChEdgeRY(X) = YcrdSCL(X) - DY       'Y-crd for ch bank right

            Next

            ' Stops the bank outline from folding over where consecutive section lines cross. When
            ' section X and section X+1 intersect, one end of X+1 is snapped onto the same end of
            ' X. The snapped values are then used when X+1 is tested against X+2, so corrections
            ' can carry downstream.
            For X = 1 To I - 1          'For every section
                P1.X = ChEdgeRX(X) : P1.Y = ChEdgeRY(X)                            'Left station for cross pass - Right bank
                P2.X = ChEdgeLX(X) : P2.Y = ChEdgeLY(X)                            'Right station for cross pass - Left bank
                Y = X + 1
                P3.X = ChEdgeRX(Y) : P3.Y = ChEdgeRY(Y)                            'Left station for next cross pass - Right bank
                P4.X = ChEdgeLX(Y) : P4.Y = ChEdgeLY(Y)                            'Right station for next cross pass - Left bank

                ' GetIntersectionPt reports no crossing as (-1, -1). Such pairs are left
                ' untouched.
                PT = GetIntersectionPt(P1, P2, P3, P4)                          'Look for intersecting section lines
                ' A real crossing exactly at canvas-independent world point (-1, -1) would be read
                ' as no crossing.
                If PT.X = -1 And PT.Y = -1 Then Continue For                    'NO intersection

                ' D is the gap between the two right-edge points and TestD, below, the gap between
                ' the two left-edge points.
                DX1 = P3.X - P1.X                                                'Intersected P3 & P1 - get distance of line1
                DY1 = P3.Y - P1.Y
                D = Math.Sqrt(DX1 * DX1 + DY1 * DY1)

                DX1 = P4.X - P2.X                                                'Intersected P4 & P2 - get distance of line2
                DY1 = P4.Y - P2.Y
                TestD = Math.Sqrt(DX1 * DX1 + DY1 * DY1)

                ' The side with the shorter gap is collapsed. If the left gap is longer, the next
                ' section's right edge is copied from this section; otherwise its left edge is.
                If TestD > D Then                                               'Line2 is longer - move right bank point of next section
                    ChEdgeRX(Y) = ChEdgeRX(X) : ChEdgeRY(Y) = ChEdgeRY(X)
                Else                                                            'Line1 is longer - move left bank point of next section
                    ChEdgeLX(Y) = ChEdgeLX(X) : ChEdgeLY(Y) = ChEdgeLY(X)
                End If
            Next

            ' sData is assigned, not appended, at the start of the Z = 1 pass, so both passes
            ' build one string holding two figures.
            sData = ""                                               'Initialize Data$ variable for Path

            ' Z = 1 traces the left edges, S = 2, and Z = 2 traces the right edges, S = 3. Each
            ' pass appends a figure to the shared sData.
            For Z = 1 To 2

                ' S is incremented before use, so the two passes write DXFPlan layers 2 and 3.
                S = S + 1
                If Z = 1 Then     'From left bank to right bank(top)
                    For X = 1 To I
                        XL(X) = ChEdgeLX(X) : YL(X) = ChEdgeLY(X)
                    Next
                    X1 = XCanvasPl(ChEdgeRX(1))
                    Y1 = YCanvasPl(ChEdgeRY(1))

                    ' The first figure starts at section 1's right edge and crosses to its left
                    ' edge before running down the left bank. With the closing line to the last
                    ' right edge, the figure spans the channel and fills as one area.
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    X1 = XCanvasPl(XL(1))
                    Y1 = YCanvasPl(YL(1))
                    sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                Else                        'From right bank to left bank(top)
                    ' The second figure is a new subpath (M) along the right edges. A filled
                    ' figure is closed implicitly back to its start.
                    For X = 1 To I
                        XL(X) = ChEdgeRX(X) : YL(X) = ChEdgeRY(X)
                    Next
                    X1 = XCanvasPl(XL(1))
                    Y1 = YCanvasPl(YL(1))
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                End If

                ' DXFPlan is filled from the straight-line vertices in both drawing modes, since
                ' this loop runs before the curved branch is chosen.
                DXFPlan(S, 1, 1) = XL(1) : DXFPlan(S, 2, 1) = YL(1) : DXFPlan(S, 3, 1) = 0 : DXFPlan(S, 4, 1) = 0 : DXFPlan(S, 5, 1) = 0
                Pn = New Path
                Pn.Stroke = Brushes.DarkGreen
                Pn.Fill = GreenReachBrushPlan
                Pn.Opacity = 0.7
                Pn.StrokeThickness = 1.0
                ' Runs to the first undefined section at most.
                For X = 2 To I
                    ' A section with zero width on both sides counts as undefined. It and every
                    ' section after it are left out of this outline and out of DXFPlan layers 2
                    ' and 3.
                    If BottomSta(X) = 0 And TopSta(X) = 0 Then Exit For      'This section is not defined

                    X2 = XCanvasPl(XL(X))
                    Y2 = YCanvasPl(YL(X))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    DXFPlan(S, 1, X) = XL(X) : DXFPlan(S, 2, X) = YL(X) : DXFPlan(S, 3, X) = 0 : DXFPlan(S, 4, X) = 0 : DXFPlan(S, 5, X) = 0
                Next
                ' After a For that completes, X is I + 1, so M is I. After Exit For, M is the last
                ' section drawn. Example: I = 10 with section 7 undefined exits at X = 7, giving M
                ' = 6.
                If X > I Then
                    M = I
                Else
                    M = X - 1
                End If

                ' Only the left-side figure closes across to the right edge of section M,
                ' completing the spanning outline.
                If Z = 1 Then     'From left bank to right bank(top)
                    X2 = XCanvasPl(ChEdgeRX(M))
                    Y2 = YCanvasPl(ChEdgeRY(M))

                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                End If

            Next

            ' Pn is the Path created in the Z = 2 pass, and its Data carries both figures, so a
            ' single filled Path is added.
            If Not DrawCurvedPl Then                                                                   'Draw straight, no need to smooth *****
                Pn.Data = Geometry.Parse(sData)
                CanvasPl.Children.Add(Pn)
            Else                                                                                    'Draw curved path
                ' The curved outline uses every section 1..I with no undefined-section cutoff. It
                ' is one closed figure: down the left edges with cubic curves, across to the last
                ' right edge, back up the right edges in reverse, and across to the first left
                ' edge.
                Dim LastValues(I), Values1(0), Values2(0) As Point

                For K As Integer = 1 To I
                    LastValues(K).X = ChEdgeLX(K) : LastValues(K).Y = ChEdgeLY(K)
                Next
                ' Index 0 repeats point 1 rather than staying at the origin.
                LastValues(0).X = ChEdgeLX(1) : LastValues(0).Y = ChEdgeLY(1)

                ' GetCurveControlPoints fills Values1/Values2. Values1(K-1) and Values2(K-1) are
                ' used as the two control points of the segment that ends at point K.
                GetCurveControlPoints(LastValues, Values1, Values2)

                Pn = New Path
                Pn.Stroke = Brushes.DarkGreen
                Pn.StrokeThickness = 1.0
                Pn.Fill = GreenReachBrushPlan
                Pn.Opacity = 0.7

                ' The figure starts at section 1's left edge.
                X1 = XCanvasPl(LastValues(1).X) : Y1 = YCanvasPl(LastValues(1).Y)
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)


                ' One cubic "C" segment per pair of consecutive left edges.
                For K As Integer = 2 To I
                    X2 = XCanvasPl(LastValues(K).X) : Y2 = YCanvasPl(LastValues(K).Y)

                    C1x = XCanvasPl(Values1(K - 1).X) : C1y = YCanvasPl(Values1(K - 1).Y)
                    C2x = XCanvasPl(Values2(K - 1).X) : C2y = YCanvasPl(Values2(K - 1).Y)
                    sData = sData & " C " & Convert.ToString(C1x, CultureInfo.InvariantCulture) & "," & Convert.ToString(C1y, CultureInfo.InvariantCulture) & "," & Convert.ToString(C2x, CultureInfo.InvariantCulture) & "," & Convert.ToString(C2y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Next

                ' A straight line crosses from the last left edge to the last right edge.
                X2 = XCanvasPl(ChEdgeRX(I)) : Y2 = YCanvasPl(ChEdgeRY(I))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                ' The arrays are reset so the right-edge control points are computed from a fresh
                ' point list.
                ReDim LastValues(I), Values1(0), Values2(0)

                Dim A1 As Integer = I + 1
                For K As Integer = 1 To I
                    A1 -= 1
                    LastValues(K).X = ChEdgeRX(A1)     'Filled polygons do not stroke properly with curved lines.
                    LastValues(K).Y = ChEdgeRY(A1)
                Next
                ' Index 0 repeats the first point of the reversed list, which is section I.
                LastValues(0).X = ChEdgeRX(I) : LastValues(0).Y = ChEdgeRY(I)

                GetCurveControlPoints(LastValues, Values1, Values2)

                ' The reversed right side continues the same figure, so no new M is emitted.
                For K As Integer = 2 To I
                    X2 = XCanvasPl(LastValues(K).X) : Y2 = YCanvasPl(LastValues(K).Y)

                    C1x = XCanvasPl(Values1(K - 1).X) : C1y = YCanvasPl(Values1(K - 1).Y)
                    C2x = XCanvasPl(Values2(K - 1).X) : C2y = YCanvasPl(Values2(K - 1).Y)
                    sData = sData & " C " & Convert.ToString(C1x, CultureInfo.InvariantCulture) & "," & Convert.ToString(C1y, CultureInfo.InvariantCulture) & "," & Convert.ToString(C2x, CultureInfo.InvariantCulture) & "," & Convert.ToString(C2y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Next

                ' The outline closes on section 1's left edge, where it began.
                X2 = XCanvasPl(ChEdgeLX(1)) : Y2 = YCanvasPl(ChEdgeLY(1))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                ' The curved branch discards the straight sData built earlier and adds only this
                ' Path.
                Pn.Data = Geometry.Parse(sData)
                CanvasPl.Children.Add(Pn)
            End If
            '*******************************Ineff / Blocked Polygon********************************************
            Dim IneffLX(I), IneffLY(I), IneffRX(I), IneffRY(I) As Single
            ' Blocked lines use the same bearing construction as the bank edges, but start from
            ' the blocked stations BStaL and BStaR instead of the section ends.
            Dim SIneffX(I), SIneffY(I), BlockL(I), BlockR(I) As Single

            ' For each section, the left blocked point is (CLSta - BStaL) along the bearing and
            ' the right one is (BStaR - CLSta) the opposite way.
            For X = 1 To I

                TotDistance = 0
                TotDistance = FindMaxSta(X)

                DX = XcrdST(X) - XcrdSB(X)     'Change in X
                DY = YcrdST(X) - YcrdSB(X)     'Change in Y

                ' The If below applies the same ±π correction for negative DX as in the bank-edge
                ' loop.
                AngDir = Math.Atan(DY / DX)         'Angle in direction of main channel pass
                Ixs = DX

                If Ixs < 0 Then
                    If DY >= 0 Then
                        AngDir = Math.PI + AngDir       'West facing, Northerly declination
                    Else
                        AngDir = -Math.PI + AngDir      'West facing, Southerly declination
                    End If
                End If

                ' Example: CLSta = 40 and BStaL = 15 put the left blocked point 25 units from the
                ' centerline on the left-edge side.
                BlockL(X) = CLSta(X) - BStaL(X)        'distance from c/l center to start of lob
                DX = BlockL(X) * Math.Cos(AngDir)   'Change in X for ch bank left
                DY = BlockL(X) * Math.Sin(AngDir)   'Change in Y for  ch bank left

                IneffLX(X) = XcrdSCL(X) + DX       'X-crd for ch bank left
                IneffLY(X) = YcrdSCL(X) + DY       'Y-crd for ch bank left

                ' Example: CLSta = 40 and BStaR = 70 put the right blocked point 30 units from the
                ' centerline on the right-edge side.
                BlockR(X) = BStaR(X) - CLSta(X)  'distance from center to start of rob

                DX = BlockR(X) * Math.Cos(AngDir)      'Change in X for ch bank right
                DY = BlockR(X) * Math.Sin(AngDir)      'Change in Y for  ch bank right

                IneffRX(X) = XcrdSCL(X) - DX       'X-crd for ch bank right
                IneffRY(X) = YcrdSCL(X) - DY       'Y-crd for ch bank right

            Next X

            ' The blocked lines follow the same two-pass layout as the bank outline, writing
            ' layers 4 and 5. The left figure has no closing line to the last right point, and the
            ' Path has no Fill, so only the lines are stroked.
            sData = ""
            For Z = 1 To 2        'Once for each side

                S = S + 1

                ' Section 1's right blocked point is joined to its left one before the left line
                ' continues downstream.
                If Z = 1 Then     'From left bank to right bank(top)
                    For X = 1 To I
                        SIneffX(X) = IneffLX(X) : SIneffY(X) = IneffLY(X)
                    Next
                    X1 = XCanvasPl(IneffRX(1))
                    Y1 = YCanvasPl(IneffRY(1))

                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    X1 = XCanvasPl(SIneffX(1))
                    Y1 = YCanvasPl(SIneffY(1))
                    sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                Else                        'From right bank to left bank(top)
                    For X = 1 To I
                        SIneffX(X) = IneffRX(X) : SIneffY(X) = IneffRY(X)
                    Next
                    X1 = XCanvasPl(SIneffX(1))
                    Y1 = YCanvasPl(SIneffY(1))
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                End If
                ' As with the banks, DXFPlan holds the straight vertices whichever drawing mode is
                ' chosen.
                DXFPlan(S, 1, 1) = SIneffX(1) : DXFPlan(S, 2, 1) = SIneffY(1) : DXFPlan(S, 3, 1) = 0 : DXFPlan(S, 4, 1) = 0 : DXFPlan(S, 5, 1) = 0

                Pn = New Path
                Pn.Stroke = Brushes.DarkGreen
                Pn.Opacity = 0.9
                Pn.StrokeThickness = 1.0

                ' The loop stops at the first section where both offsets are zero, that is where
                ' BStaL and BStaR both equal CLSta.
                For X = 2 To I
                    If BlockL(X) = 0 And BlockR(X) = 0 Then Exit For      'This section is not defined

                    X2 = XCanvasPl(SIneffX(X))
                    Y2 = YCanvasPl(SIneffY(X))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    DXFPlan(S, 1, X) = SIneffX(X) : DXFPlan(S, 2, X) = SIneffY(X) : DXFPlan(S, 3, X) = 0 : DXFPlan(S, 4, X) = 0 : DXFPlan(S, 5, X) = 0
                Next
            Next

            ' Straight mode adds one Path holding both figures, taken from the last pass.
            If Not DrawCurvedPl Then                                                                   'Draw straight, no need to smooth *****
                Pn.Data = Geometry.Parse(sData)
                CanvasPl.Children.Add(Pn)
            Else                                                                                    'Draw curved path
                ' Curved mode draws each side as its own open, unfilled Path over all sections
                ' 1..I. It has no connecting line between sides and no zero-offset cutoff.
                For Z = 1 To 2        'Once for each side
                    ' Declared inside the loop, so each side starts with fresh arrays.
                    Dim LastValues(I), Values1(0), Values2(0) As Point
                    If Z = 1 Then     'Left side

                        For K As Integer = 1 To I
                            LastValues(K).X = IneffLX(K) : LastValues(K).Y = IneffLY(K)
                        Next
                        LastValues(0).X = IneffLX(1) : LastValues(0).Y = IneffLY(1)
                    Else                        'Right side

                        For K As Integer = 1 To I
                            LastValues(K).X = IneffRX(K) : LastValues(K).Y = IneffRY(K)
                        Next
                        LastValues(0).X = IneffRX(1) : LastValues(0).Y = IneffRY(1)
                    End If

                    ' The returned control points are used the same way as for the bank outline:
                    ' pair K-1 shapes the segment ending at point K.
                    GetCurveControlPoints(LastValues, Values1, Values2)
                    Pn = New Path
                    Pn.Stroke = Brushes.DarkGreen
                    Pn.Opacity = 0.9
                    Pn.StrokeThickness = 1.0

                    X1 = XCanvasPl(LastValues(1).X) : Y1 = YCanvasPl(LastValues(1).Y)
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    For K As Integer = 2 To I
                        X2 = XCanvasPl(LastValues(K).X) : Y2 = YCanvasPl(LastValues(K).Y)

                        C1x = XCanvasPl(Values1(K - 1).X) : C1y = YCanvasPl(Values1(K - 1).Y)
                        C2x = XCanvasPl(Values2(K - 1).X) : C2y = YCanvasPl(Values2(K - 1).Y)
                        sData = sData & " C " & Convert.ToString(C1x, CultureInfo.InvariantCulture) & "," & Convert.ToString(C1y, CultureInfo.InvariantCulture) & "," & Convert.ToString(C2x, CultureInfo.InvariantCulture) & "," & Convert.ToString(C2y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    Next

                    Pn.Data = Geometry.Parse(sData)
                    CanvasPl.Children.Add(Pn)
                Next
            End If
        End If

        '************************************************Bridges and Culverts
        For X As Integer = 1 To TotSec
            ' Structures carrying flow are drawn before the water surface only when results are
            ' current, so the water polygon paints over them.
            If QOT(X) > 0 And ResultsAreCurrent Then DrawBrCulvPlan(X)
        Next X

        ' SecNo is held in Z across DrawBlockedObstrPlan and restored afterwards. The red
        ' highlight of the selected section further down compares against SecNo.
        Z = SecNo

        ' Runs after the bank and blocked layers, so obstructions appear above them.
        DrawBlockedObstrPlan()      'Create the dynamic lines for blocked obstructions

        SecNo = Z

        '**********************************Show WSEL Surface*******************************************
        If ResultsAreCurrent Then
            ' WSEdge arrays are class-level and are rebuilt here for every section. TINSurfaceWS
            ' and the flow-path animation read from them.
            ReDim WSEdgeLX(I), WSEdgeLY(I), WSEdgeRX(I), WSEdgeRY(I)
            ' XPW/YPW1 are side buffers like XL/YL. BStaLW/BStaRW keep each side's wet offset from
            ' the centerline for the undefined-section test.
            Dim XPW(I), YPW1(I), BStaLW(I), BStaRW(I) As Single

            Dim ElevL As Single = 0
            Dim ElevDist As Single = 0
            Dim StaEff As Single = 0
            Dim Path3 As New Path
            For X = 1 To I

                DX = XcrdST(X) - XcrdSB(X)     'Change in X
                DY = YcrdST(X) - YcrdSB(X)     'Change in Y
                AngDir = Math.Atan(DY / DX)         'Angle in direction of main channel pass

                Select Case DX
                    Case Is < 0
                        If DY >= 0 Then
                            AngDir = Math.PI + AngDir       'West facing, Northerly declination
                        Else
                            AngDir = -Math.PI + AngDir      'West facing, Southerly declination
                        End If
                    Case Is >= 0

                End Select

                ' Water elevation at the section comes from ChHGL. Bridges and culverts use the
                ' mean of the neighbouring sections X-1 and X+1. Any other type leaves ElevL at
                ' the value from the previous section.
                Select Case SectionType(X)
                    Case "Channel", "Weir"
                        ElevL = ChHGL(X)
                    Case "Bridge"
                        ElevL = (ChHGL(X + 1) + ChHGL(X - 1)) * 0.5
                    Case "Culvert"
                        ElevL = (ChHGL(X + 1) + ChHGL(X - 1)) * 0.5
                End Select

                ' If no ground point is found below the water, StaEff stays 0 and the left wet
                ' edge falls on station 0, the section's left end.
                StaEff = 0

                ' StaEl(Z, 0, X) is station and StaEl(Z, 1, X) is elevation. A point counts as
                ' defined when either is positive. The scan stops at the first defined point, from
                ' the left, that lies below the water.
                For Z = 1 To MaxSecPts                'Points at the ends of each side - left pt
                    If StaEl(Z, 0, X) > 0 Or StaEl(Z, 1, X) > 0 Then     'Point is defined
                        ' The Z > 0 test is always true in this loop, which starts at 1.
                        If ElevL > StaEl(Z, 1, X) And Z > 0 Then

                            ' When the previous point is at or above the water, the crossing is
                            ' interpolated linearly between the two points. Example: (sta 10, el
                            ' 105) then (sta 20, el 100) with water at 103 gives 10 * 3 / 5 = 6,
                            ' so StaEff = 20 - 6 = 14.
                            If ElevL <= StaEl(Z - 1, 1, X) Then
                                ElevDist = StaEl(Z, 0, X) - StaEl(Z - 1, 0, X)              'Calc dist between
                                ElevDist = ElevDist * (ElevL - StaEl(Z, 1, X))            'Per rise
                                ElevDist = ElevDist / Math.Abs(StaEl(Z, 1, X) - StaEl(Z - 1, 1, X))
                                StaEff = StaEl(Z, 0, X) - ElevDist

                                ' If the left ineffective option is on, the wet edge lies left of
                                ' the ineffective station, and the water does not exceed the
                                ' ineffective elevation, the edge is pulled in to the ineffective
                                ' station.
                                If StaEff < StaInEffL(0, X) And ElevL <= StaInEffL(1, X) And InEffLB(X) Then StaEff = StaInEffL(0, X)
                                Exit For
                            Else
                                ' When the previous point is also below the water, no crossing is
                                ' interpolated and the point's own station is the edge.
                                StaEff = StaEl(Z, 0, X)

                                If StaEff < StaInEffL(0, X) And ElevL <= StaInEffL(1, X) And InEffLB(X) Then StaEff = StaInEffL(0, X)
                                Exit For
                            End If

                        End If
                    End If
                Next Z

                ' The left wet offset is measured from the centerline; it is placed on the ST side
                ' like the bank's left edge.
                BStaLW(X) = CLSta(X) - StaEff       'distance from c/l center to start of lob

                DX = BStaLW(X) * Math.Cos(AngDir)          'Change in X for ch edge left
                DY = BStaLW(X) * Math.Sin(AngDir)          'Change in Y for  ch edge left

                WSEdgeLX(X) = XcrdSCL(X) + DX           'X-crd for ch edge left
                WSEdgeLY(X) = YcrdSCL(X) + DY           'Y-crd for ch edge left

                ' Flow-path centroids are only adjusted for channel and bridge sections when flow
                ' paths are shown.
                If DrawFlowPaths And (SectionType(X) = "Channel" Or SectionType(X) = "Bridge") Then
                    ' A left-overbank centroid lying farther from the centerline than the wet edge
                    ' is moved to one SIFt from the edge, back toward the centerline. This keeps
                    ' the flow path on water.
                    If CLSta(X) - CentroidLOBX(X) > BStaLW(X) Then
                        LOBCent(X).X = WSEdgeLX(X) - 1.0 * SIFt * Math.Cos(AngDir)
                        LOBCent(X).Y = WSEdgeLY(X) - 1.0 * SIFt * Math.Sin(AngDir)
                    End If
                End If

                ' The right side is scanned from the last point slot downward. Z = 0 never matches
                ' because of the Z > 0 test.
                StaEff = 0
                ' This mirrors the left scan. The first defined point from the right that lies
                ' below the water marks the right wet edge.
                For Z = MaxSecPts To 0 Step -1     'Points at the ends of each side - right pt
                    If StaEl(Z, 0, X) > 0 Or StaEl(Z, 1, X) > 0 Then    'Point is defined
                        If ElevL > StaEl(Z, 1, X) And Z > 0 Then

                            ' The mirror interpolation adds the run toward the next point.
                            ' Example: (sta 80, el 100) then (sta 90, el 105) with water at 103
                            ' gives 10 * 3 / 5 = 6, so StaEff = 86.
                            If ElevL <= StaEl(Z + 1, 1, X) Then
                                ElevDist = StaEl(Z + 1, 0, X) - StaEl(Z, 0, X)              'Total dist between
                                ElevDist = ElevDist * (ElevL - StaEl(Z, 1, X))    'per rise
                                ElevDist = ElevDist / Math.Abs(StaEl(Z + 1, 1, X) - StaEl(Z, 1, X))
                                StaEff = StaEl(Z, 0, X) + ElevDist

                                ' The right ineffective clamp uses >=, so an edge exactly at the
                                ' ineffective station is also clamped.
                                If StaEff >= StaInEffR(0, X) And ElevL <= StaInEffR(1, X) And InEffRB(X) Then _
                                    StaEff = StaInEffR(0, X)
                                Exit For
                            Else
                                StaEff = StaEl(Z, 0, X)

                                If StaEff >= StaInEffR(0, X) And ElevL <= StaInEffR(1, X) And InEffRB(X) Then _
                                    StaEff = StaInEffR(0, X)
                                Exit For
                            End If

                        End If
                    End If
                Next

                ' Example: StaEff = 86 with CLSta = 40 gives a right wet offset of 46.
                BStaRW(X) = (StaEff - CLSta(X))    'distance from center to start of rob


                DX = BStaRW(X) * Math.Cos(AngDir)    'Change in X for ch edge right
                DY = BStaRW(X) * Math.Sin(AngDir)    'Change in Y for  ch edge right

                ' The offset is subtracted, putting the right wet edge on the SB side like the
                ' bank's right edge.
                WSEdgeRX(X) = XcrdSCL(X) - DX            'X-crd for ch edge right
                WSEdgeRY(X) = YcrdSCL(X) - DY            'Y-crd for ch edge right

                ' A right-overbank centroid beyond the right wet edge is moved to one SIFt inside
                ' that edge, back toward the centerline.
                If DrawFlowPaths And (SectionType(X) = "Channel" Or SectionType(X) = "Bridge") Then
                    If CLSta(X) + BStaRW(X) < CentroidROBX(X) Then
                        ROBCent(X).X = WSEdgeRX(X) + 1.0 * SIFt * Math.Cos(AngDir)
                        ROBCent(X).Y = WSEdgeRY(X) + 1.0 * SIFt * Math.Sin(AngDir)
                    End If
                End If

            Next X

            ' The water surface reuses the two-pass outline of the bank polygon: a spanning left
            ' figure plus a right-edge figure in one string.
            sData = ""                                        'Initialize Data$ variable for Path

            ' Without the channel layers S is still 0 here. Setting it to 5 makes the
            ' water-surface edges always land in DXFPlan layers 6 and 7.
            If Not ShowChannelPl Then S = 5
            '****************************************************************
            For Z = 1 To 2        'Once for each side
                S = S + 1
                If Z = 1 Then     'From left bank to right bank(top)
                    For X = 1 To I
                        XPW(X) = WSEdgeLX(X) : YPW1(X) = WSEdgeLY(X)
                    Next

                    X1 = XCanvasPl(WSEdgeRX(1))
                    Y1 = YCanvasPl(WSEdgeRY(1))

                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    X1 = XCanvasPl(XPW(1))
                    Y1 = YCanvasPl(YPW1(1))
                    sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                Else                        'From right bank to left bank(top)
                    For X = 1 To I
                        XPW(X) = WSEdgeRX(X) : YPW1(X) = WSEdgeRY(X)
                    Next
                    X1 = XCanvasPl(XPW(1))
                    Y1 = YCanvasPl(YPW1(1))
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                End If

                DXFPlan(S, 1, 1) = XPW(1) : DXFPlan(S, 2, 1) = YPW1(1) : DXFPlan(S, 3, 1) = 0 : DXFPlan(S, 4, 1) = 0 : DXFPlan(S, 5, 1) = 0

                ' TINSurfaceWS holds the left wet edges at 1..I and the right wet edges at
                ' I+1..2I, each with the water elevation as Z. It is rebuilt with the same content
                ' on both passes.
                ReDim TINSurfaceWS(I * 2)          'Each side gets its own array
                For X = 1 To I
                    TINSurfaceWS(X).X = WSEdgeLX(X)
                    TINSurfaceWS(X).Y = WSEdgeLY(X)
                    Select Case SectionType(X)
                        Case "Channel", "Weir"
                            ElevL = ChHGL(X)
                        Case "Bridge"
                            ElevL = (ChHGL(X + 1) + ChHGL(X - 1)) * 0.5
                        Case "Culvert"
                            ElevL = (ChHGL(X + 1) + ChHGL(X - 1)) * 0.5
                    End Select
                    TINSurfaceWS(X).Z = ElevL
                Next

                ' Example: with I = 10, section 3's right edge is stored at index 13.
                For X = 1 To I
                    N2 = I + X
                    TINSurfaceWS(N2).X = WSEdgeRX(X)
                    TINSurfaceWS(N2).Y = WSEdgeRY(X)

                    Select Case SectionType(X)
                        Case "Channel", "Weir"
                            ElevL = ChHGL(X)
                        Case "Bridge"
                            ElevL = (ChHGL(X + 1) + ChHGL(X - 1)) * 0.5
                        Case "Culvert"
                            ElevL = (ChHGL(X + 1) + ChHGL(X - 1)) * 0.5
                    End Select
                    TINSurfaceWS(N2).Z = ElevL
                Next

                Path3 = New Path
                Path3.Stroke = Brushes.DodgerBlue
                Path3.Fill = HGLBrush
                Path3.Opacity = 0.7
                Path3.StrokeThickness = 0
                ' As with the banks, the outline stops at the first section with zero wet width on
                ' both sides.
                For X = 2 To I
                    If BStaLW(X) = 0 And BStaRW(X) = 0 Then Exit For      'This section is not defined

                    X2 = XCanvasPl(XPW(X))
                    Y2 = YCanvasPl(YPW1(X))

                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    DXFPlan(S, 1, X) = XPW(X) : DXFPlan(S, 2, X) = YPW1(X) : DXFPlan(S, 3, X) = 0 : DXFPlan(S, 4, X) = 0 : DXFPlan(S, 5, X) = 0
                Next

                ' N is the last section drawn, found the same way as M for the bank outline.
                If X > I Then
                    N = I
                Else
                    N = X - 1
                End If
                If Z = 1 Then
                    X2 = XCanvasPl(WSEdgeRX(N))
                    Y2 = YCanvasPl(WSEdgeRY(N))

                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                End If
            Next

            ' Straight mode adds one filled Path with no stroke holding both figures.
            If Not DrawCurvedPl Then                                                                    'Draw straight, no need to smooth
                Path3.Data = Geometry.Parse(sData)
                CanvasPl.Children.Add(Path3)
            Else                                                                                    'Draw curved path

                ' The curved water surface follows the curved bank outline: left edges forward,
                ' across, right edges reversed, and back to the start.
                Dim LastValues(I), Values1(0), Values2(0) As Point

                For K As Integer = 1 To I
                    LastValues(K).X = WSEdgeLX(K)
                    LastValues(K).Y = WSEdgeLY(K)
                Next
                LastValues(0).X = WSEdgeLX(1) : LastValues(0).Y = WSEdgeLY(1)

                GetCurveControlPoints(LastValues, Values1, Values2)

                Path3 = New Path
                Path3.Stroke = Brushes.DodgerBlue
                Path3.Fill = HGLBrush
                Path3.Opacity = 0.7
                Path3.StrokeThickness = 0

                X1 = XCanvasPl(LastValues(1).X) : Y1 = YCanvasPl(LastValues(1).Y)
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                For K As Integer = 2 To I
                    X2 = XCanvasPl(LastValues(K).X) : Y2 = YCanvasPl(LastValues(K).Y)

                    ' Where the left ineffective option is on at section K, the segment into that
                    ' point is a straight line, so edges clamped to an ineffective station are not
                    ' smoothed.
                    If Not InEffLB(K) Then
                        C1x = XCanvasPl(Values1(K - 1).X) : C1y = YCanvasPl(Values1(K - 1).Y)
                        C2x = XCanvasPl(Values2(K - 1).X) : C2y = YCanvasPl(Values2(K - 1).Y)
                        sData = sData & " C " & Convert.ToString(C1x, CultureInfo.InvariantCulture) & "," & Convert.ToString(C1y, CultureInfo.InvariantCulture) & "," & Convert.ToString(C2x, CultureInfo.InvariantCulture) & "," & Convert.ToString(C2y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    Else
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    End If

                Next

                ' A straight line crosses from the last left wet edge to the last right wet edge.
                X2 = XCanvasPl(WSEdgeRX(I)) : Y2 = YCanvasPl(WSEdgeRY(I))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                ' The arrays are reset before the reversed right-side points are loaded.
                ReDim LastValues(I), Values1(0), Values2(0)
                Dim A As Integer = I + 1

                For K As Integer = 1 To I
                    A = A - 1
                    LastValues(K).X = WSEdgeRX(A)     'Filled polygons do not stroke properly with curved lines.
                    LastValues(K).Y = WSEdgeRY(A)
                Next

                LastValues(0).X = WSEdgeRX(I) : LastValues(0).Y = WSEdgeRY(I)

                GetCurveControlPoints(LastValues, Values1, Values2)

                ' A falls I, I-1, ..., 2 as K runs 2..I. The flag tested is that of the section at
                ' the start of the reversed segment. Example: with I = 5, K = 2 draws to section 4
                ' and tests InEffRB(5).
                A = I + 1
                For K As Integer = 2 To I
                    A = A - 1
                    X2 = XCanvasPl(LastValues(K).X) : Y2 = YCanvasPl(LastValues(K).Y)

                    ' A set right ineffective flag turns that segment into a straight line, like
                    ' the left side.
                    If Not InEffRB(A) Then
                        C1x = XCanvasPl(Values1(K - 1).X) : C1y = YCanvasPl(Values1(K - 1).Y)
                        C2x = XCanvasPl(Values2(K - 1).X) : C2y = YCanvasPl(Values2(K - 1).Y)
                        sData = sData & " C " & Convert.ToString(C1x, CultureInfo.InvariantCulture) & "," & Convert.ToString(C1y, CultureInfo.InvariantCulture) & "," & Convert.ToString(C2x, CultureInfo.InvariantCulture) & "," & Convert.ToString(C2y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    Else
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    End If
                Next

                ' The outline closes on section 1's left wet edge.
                X2 = XCanvasPl(WSEdgeLX(1)) : Y2 = YCanvasPl(WSEdgeLY(1))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                Path3.Data = Geometry.Parse(sData)
                CanvasPl.Children.Add(Path3)
            End If

            ' Animation runs only after the wet edges and centroids above have been recomputed.
            If DrawFlowPaths Then AnimatePlanFlowPaths()

        End If
        ' Structures not drawn before the water surface are drawn now, on top of it. These are
        ' sections whose QOT is zero or whose results are not current.
        For X As Integer = 1 To TotSec
            If QOT(X) = 0 Or ResultsAreCurrent = False Then DrawBrCulvPlan(X)
        Next

        '******************************************************************************************************

        If ShowSectionPl Then               'Draw section ID circle and line
            ' The section lines extend past the section's own width by LeftSMul on each side, and
            ' an ID circle sits beyond the left end.
            Dim LeftSMul, XL, XR, YL, YR, XR1, YR1 As Double
            Dim SecCirWid As Single
            SecCirWid = SecCirRad
            Dim SecPath As New Path
            Dim LeftSta, RightSta As Single

            LeftSta = 0
            RightSta = 0

            For X = 1 To TotSec                        'Each section
                Z = X
                DY = YcrdST(Z) - YcrdSB(Z)     'Change in Y
                DX = XcrdST(Z) - XcrdSB(Z)     'Change in X
                AngDir = Math.Atan(DY / DX)         'Angle in direction of main channel pass

                ' Structure sections get a longer line (1.8 times) than plain sections (1.5
                ' times).
                Select Case SectionType(Z)
                    Case "Bridge", "Culvert", "Weir"
                        LeftSMul = 1.8
                    Case Else
                        LeftSMul = 1.5
                End Select

                ' Example: CLSta = 40 and a width of 100 at 1.5 give 60 to the left and 90 to the
                ' right.
                LeftSta = CLSta(Z) * LeftSMul
                RightSta = (FindMaxSta(Z) - CLSta(Z)) * LeftSMul

                ' AngDir here is the raw Atan value. When DX is negative the signs of cos and sin
                ' are flipped, which equals adding π. Both branches therefore place the left end
                ' on the ST side.
                If LeftSMul > 0 Then
                    ' XR1/YR1, the circle centre, lies SecCirWid beyond the left end of the line.
                    Select Case DX
                        Case Is < 0
                            XL = XcrdSCL(Z) - LeftSta * Math.Cos(AngDir)          'X-crd on left of centerline for length of distance
                            YL = YcrdSCL(Z) - LeftSta * Math.Sin(AngDir)          'Y-crd on left of centerline for length of distance
                            XR = XcrdSCL(Z) + RightSta * Math.Cos(AngDir)         'X-crd on right of centerline for length of distance
                            YR = YcrdSCL(Z) + RightSta * Math.Sin(AngDir)         'Y-crd on right of centerline for length of distance


                            XR1 = XcrdSCL(Z) - (LeftSta + SecCirWid) * Math.Cos(AngDir)     'X-crd of circle center
                            YR1 = YcrdSCL(Z) - (LeftSta + SecCirWid) * Math.Sin(AngDir)     'Y-crd of circle center

                        ' For DX of zero or positive the raw angle already points toward ST.
                        Case Else
                            XL = XcrdSCL(Z) + LeftSta * Math.Cos(AngDir)          'X-crd on left of centerline for length of distance
                            YL = YcrdSCL(Z) + LeftSta * Math.Sin(AngDir)          'Y-crd on left of centerline for length of distance
                            XR = XcrdSCL(Z) - RightSta * Math.Cos(AngDir)         'X-crd on right of centerline for length of distance
                            YR = YcrdSCL(Z) - RightSta * Math.Sin(AngDir)         'Y-crd on right of centerline for length of distance


                            XR1 = XcrdSCL(Z) + (LeftSta + SecCirWid) * Math.Cos(AngDir)
                            YR1 = YcrdSCL(Z) + (LeftSta + SecCirWid) * Math.Sin(AngDir)
                    End Select
                    sData = ""
                    SecPath = New Path
                    If X = SecNo Then       'Change color for selected section
                        SecPath.Stroke = Brushes.Red
                        SecPath.Opacity = 1.0
                    Else
                        SecPath.Stroke = Brushes.DarkSlateBlue
                        SecPath.Opacity = 1.0
                        SecPath.IsHitTestVisible = True
                    End If

                    ' Thickness scales with the world-to-canvas ratio, then is held between 1.5
                    ' and 2 pixels.
                    SecPath.StrokeThickness = ChThickness * 0.5 * CanvasPl.Width / (xMaxP - xMinP)

                    If SecPath.StrokeThickness > 2 Then SecPath.StrokeThickness = 2
                    If SecPath.StrokeThickness < 1.5 Then SecPath.StrokeThickness = 1.5

                    ' The path and its number TextBlock share the name "Section" plus the
                    ' three-digit section number.
                    SecPath.Name = "Section" & Format(X, "000")
                    SVal = FindMaxSta(X)

                    ' A section whose maximum station is zero has no cross-section data. It gets a
                    ' yellow circle and a tooltip saying so.
                    If SVal = 0 Then
                        SecPath.Fill = Brushes.LightYellow
                        SecPath.ToolTip = "Section " & X.ToString & ", River Sta " & RiverSta(X).ToString
                        SecPath.ToolTip = SecPath.ToolTip & Chr(13) & "Needs X-Section Data"
                    Else
                        SecPath.Fill = Brushes.White

                        SecPath.ToolTip = "Section " & X.ToString & ", River Sta " & RiverSta(X).ToString
                        If ResultsAreCurrent Then
                            SecPath.ToolTip = SecPath.ToolTip & Chr(13) & "W.S. Width = " & Format(TopWid(X), UnitFormat) & " (" & UnitFeet & ")"

                            ' Average velocity is total flow divided by the sum of channel and
                            ' both overbank areas.
                            SecPath.ToolTip = SecPath.ToolTip & Chr(13) & "Ave. Vel = " & Format(QTot(X) / (ArCh(X) + ArLOB(X) + ArROB(X)), UnitFormat) & " (" & UnitVel & ")"
                        Else
                            SecPath.ToolTip = SecPath.ToolTip & Chr(13) & "Total Width = " & Fix(SVal).ToString & " (" & UnitFeet & ")"
                        End If

                    End If

                    ' The hand cursor shows on every section line, but only unselected lines set
                    ' IsHitTestVisible explicitly.
                    SecPath.Cursor = Cursors.Hand
                    SecPath.StrokeStartLineCap = PenLineCap.Triangle
                    SecPath.StrokeEndLineCap = PenLineCap.Triangle

                    X1 = XCanvasPl(XR) : Y1 = YCanvasPl(YR)
                    X2 = XCanvasPl(XL) : Y2 = YCanvasPl(YL)

                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    ' The circle radius in canvas pixels is SecCirWid times the same
                    ' world-to-canvas ratio used for the stroke.
                    If MenuSectionNumbers.IsChecked Then
                        ' Example: a radius of 5 world units on a 1000-pixel canvas spanning 500
                        ' units gives 10 pixels.
                        Dim CircWid As Single = SecCirWid * CanvasPl.Width / (xMaxP - xMinP)

                        X2 = XCanvasPl(XR1) + CircWid
                        Y2 = YCanvasPl(YR1)


                        ' The circle starts at its rightmost point, shifted up by 0.01. An arc
                        ' whose end point equals its start point is not drawn, so the offset makes
                        ' the arc below render as a full circle.
                        sData = sData & " M " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2 - 0.01, CultureInfo.InvariantCulture)

                        ' The arc uses radius CircWid on both axes, rotation 0, the large-arc flag
                        ' set and sweep 0, and ends back at the rightmost point.
                        sData = sData & " A " & Convert.ToString(CircWid, CultureInfo.InvariantCulture) & "," & Convert.ToString(CircWid, CultureInfo.InvariantCulture) & ",0,1,0," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    End If

                    SecPath.Data = Geometry.Parse(sData)
                    CanvasPl.Children.Add(SecPath)

                    ' The number label is only added when the circles are, so it always has a
                    ' circle to sit in.
                    If MenuSectionNumbers.IsChecked Then
                        Dim tbx As New TextBlock
                        tbx.Name = "Section" & Format(X, "000")
                        tbx.IsHitTestVisible = False
                        tbx.Text = X.ToString
                        tbx.Cursor = Cursors.Hand
                        tbx.Foreground = Brushes.Black
                        tbx.FontFamily = New FontFamily("Arial")
                        ' The font size equals the circle radius in pixels, with a floor of 4 so
                        ' that very small scales stay legible.
                        Dim FS As Double = SecCirWid * CanvasPl.Width / (xMaxP - xMinP)
                        If FS < 4 Then FS = 4
                        tbx.FontSize = FS

                        ' Measuring with unlimited space gives the text's natural size, which is
                        ' then used to centre it on the circle centre.
                        tbx.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim x3 As Size = tbx.DesiredSize

                        ' The label's top uses Y2, which is the circle centre's canvas Y from the
                        ' arc computation above.
                        Canvas.SetLeft(tbx, XCanvasPl(XR1) - x3.Width * 0.5)
                        Canvas.SetTop(tbx, Y2 - x3.Height * 0.5)
                        CanvasPl.Children.Add(tbx)

                    End If
                End If
            Next X
        End If

        '****************************************************************************************************************
        If MenuUserDefinedLables.IsChecked Then
            ' User labels are stored 1..LbIndex in world coordinates, and their top-left corner is
            ' placed through the same canvas conversion.
            For X = 1 To LbIndex
                Dim tbx As New TextBlock

                tbx.Name = "UserLab" & Format(X, "00")
                tbx.Text = MyLabel(X).Text
                tbx.FontFamily = MyLabel(X).FName
                tbx.FontSize = MyLabel(X).FSize
                tbx.Foreground = MyLabel(X).FColor
                Canvas.SetLeft(tbx, XCanvasPl(MyLabel(X).X))
                Canvas.SetTop(tbx, YCanvasPl(MyLabel(X).Y))

                CanvasPl.Children.Add(tbx)
                tbx.Cursor = Cursors.Hand
            Next
        End If

        ' The legend is drawn last so it sits above every other plan element.
        PlotLegendPlan()
    End Sub
#End Region


End Class
