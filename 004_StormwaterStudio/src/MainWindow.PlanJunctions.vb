Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows
Imports System.Windows.Threading
Imports System.Windows.Shapes
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Documents
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Draws the plan symbol for node L onto Canvas1 and sets DaOffset(L). Pieces are named
    ''' from L padded to three digits, for example L = 7 gives Junct007.
    ''' </summary>
    Public Sub DrawGraphicJunctions(L As Integer)
        ' DW is only assigned inside the outfall block near the end. It first holds the
        ' free-outfall dot diameter, then the distance behind the outfall where the flow arrow
        ' starts. An OutFallType outside 0 to 4 leaves it at its default of 0, so the arrow then
        ' starts right at the reach start.
        Dim DW As Single
        ' LL and LM hold the pixel width and height of the shape being placed, but the inlet
        ' branch reuses LL to hold a rotation angle in degrees. c is the minimum size in pixels:
        ' 10 for manholes, inlets and round or rectangular outfalls, and c × 0.5 (5 pixels) for
        ' outlet and outfall approach widths.
        Dim LM As Double, LL As Double, c As Single = 10, d As Double = 2
        ' s collects the tooltip text for the current node, so later shapes such as the depression
        ' rings show whatever the body set. ss holds the path data for the second inlet strip
        ' only.
        Dim s As String, ss As String
        ' LR is reassigned to a New RotateTransform before every use, so no two shapes share a
        ' transform object and changing one angle never moves another shape.
        Dim LR As RotateTransform
        ' Span is the width of one barrel. It is multiplied by BaseNodeCount below to get the
        ' combined width across all barrels.
        Dim Span As Single = PSpan(L)
        ' A zero span falls back to MnPS / InchesPerFt, so every later size and the
        ' minimum-pixel checks start from a nonzero width.
        If Span = 0 Then Span = MnPS / InchesPerFt
        ' Total width of all barrels side by side. Example: span 3 with BaseNodeCount 2 gives
        ' PipeSpan 6. All later sizing assumes this combined width.
        PipeSpan = Span * BaseNodeCount(L)    'Outfall or junction only
        ' s starts empty. If a manhole's DStrType is neither Cir nor Rect, no body is drawn and
        ' both depression rings carry this empty tooltip.
        s = ""

        ' Inltype 0 and 8 are manholes, 1 to 6 are inlets and 7 is an outlet. Any other value
        ' draws no structure and leaves DaOffset(L) unchanged.
        Select Case Inltype(L)
            ' Type 8 shares this branch only so that DaOffset is set the same way as for a plain
            ' manhole.
            Case 0, 8   'Manhole, open throat
                ' L1 becomes the manhole size in drawing units. It is the diameter for Cir and the
                ' half-side for Rect, and it ends up in DaOffset unless LType is 3.
                Dim L1 As Single = 0
                ' L1 starts at PipeSpan. For Inltype 8, and for the Rect shape, the lookup
                ' tables below never run, so PipeSpan stays as the size and later becomes
                ' DaOffset.
                If PipeSpan > L1 Then L1 = PipeSpan
                ' Open-throat type 8 skips the manhole body and rings, but still gets its
                ' DaOffset set.
                If Inltype(L) = 0 Then   'Manhole. Skip if a weir flow device
                    ' One Ellipse variable is reused for the circular body and then for both
                    ' depression rings. Each use starts with New, so the earlier shapes stay on
                    ' the canvas.
                    Dim Ell As Ellipse
                    ' DStrType takes no index, so the shape choice is the same for every node
                    ' drawn, whatever L is.
                    Select Case DStrType
                        Case "Cir"
                            ' GoMetric selects the table whose thresholds match the span's units.
                            ' The imperial table divides inch thresholds by InchesPerFt, while the
                            ' metric table compares metres directly.
                            If GoMetric Then
                                ' Metric lookup by combined span in metres. Example: a 0.6
                                ' span falls in the 0.75 band and gives 1.52. Above 2.4 the
                                ' size scales as 1.5 × span, so 3.0 gives 4.5.
                                Select Case PipeSpan
                                    Case Is <= 0.525
                                        L1 = 1.235
                                    Case Is <= 0.75
                                        L1 = 1.52
                                    Case Is <= 1.05
                                        L1 = 1.83
                                    Case Is <= 1.35
                                        L1 = 2.1
                                    Case Is <= 1.8
                                        L1 = 2.45
                                    Case Is <= 2.1
                                        L1 = 3
                                    Case Is <= 2.4
                                        L1 = 3.65
                                    Case Else
                                        L1 = PipeSpan * 1.5
                                End Select    'Round to 10cm increments
                            Else
                                ' Thresholds are in inches, converted by InchesPerFt. Example:
                                ' a 30-inch span (2.5 ft) is under 36/12 = 3 and gives 6. Past
                                ' 90 inches the size is 1.5 × span.
                                Select Case PipeSpan       'Round to industry standard
                                    Case Is <= 15 / InchesPerFt
                                        L1 = 4
                                    Case Is <= 24 / InchesPerFt
                                        L1 = 5
                                    Case Is <= 36 / InchesPerFt
                                        L1 = 6
                                    Case Is <= 48 / InchesPerFt
                                        L1 = 7
                                    Case Is <= 60 / InchesPerFt
                                        L1 = 8
                                    Case Is <= 90 / InchesPerFt
                                        L1 = 10
                                    Case Else
                                        L1 = PipeSpan * 1.5
                                End Select
                            End If
                            ' Canvas1.Width / (xMax - xMin) is pixels per drawing unit. A
                            ' manhole under c (10) pixels is grown to exactly 10 pixels.
                            ' Example: 1000 px over 500 units is 2 px/unit, so L1 = 4 (8 px)
                            ' becomes 5.
                            If L1 * Canvas1.Width / (xMax - xMin) < c Then
                                L1 = c * (xMax - xMin) / Canvas1.Width
                            End If
                            ' The circle body gets a fresh Ellipse, so the rings below can reuse
                            ' the variable without touching it.
                            Ell = New Ellipse
                            ' A diverting manhole is marked by a 2-pixel orange outline. The
                            ' tooltip gives the mate line number from DivMateLine(L).
                            If IsDiversion(L) Then
                                Ell.Stroke = Brushes.Orange
                                Ell.StrokeThickness = 2
                                s = "Splits Flows With Line " & DivMateLine(L).ToString
                            Else
                                Ell.Stroke = Brushes.DarkGray
                                ' A thickness of 0 hides the DarkGray stroke, so a normal circular
                                ' manhole shows only its MHBrush fill.
                                Ell.StrokeThickness = 0
                                s = "Circular Manhole"
                            End If
                            Ell.Fill = MHBrush
                            ' Junction pieces use the Hand cursor, while outfall pieces further
                            ' down use Cross. This lets the two kinds of symbol be told apart
                            ' under the pointer.
                            Ell.Cursor = Input.Cursors.Hand
                            ' Every piece of one node carries the same name, so the name alone
                            ' leads back to L.
                            Ell.Name = "Junct" & Format(L, "000")
                            Ell.ToolTip = s
                            ' The circle spans ±L1/2 around the node, so L1 is the diameter.
                            CurrentX = XCanvas(ReachEndXs(L) - L1 * 0.5)
                            EndX = XCanvas(ReachEndXs(L) + L1 * 0.5)
                            CurrentY = YCanvas(Ycrd(L) + L1 * 0.5)
                            EndY = YCanvas(Ycrd(L) - L1 * 0.5)
                            LL = EndX - CurrentX
                            LM = Math.Abs(EndY - CurrentY)
                            ' Width is set from the Y extent as well, so the symbol stays a
                            ' circle even if the X and Y canvas scales differ.
                            Ell.Height = LM
                            Ell.Width = LM
                            Canvas.SetLeft(Ell, CurrentX)
                            Canvas.SetTop(Ell, CurrentY)
                            Canvas1.Children.Add(Ell)   'top left location
                        ' The rectangle branch uses the same 10-pixel clamp as the circle. Because
                        ' it is drawn ±L1, a clamped rectangle ends up 20 pixels on a side, not
                        ' 10.
                        Case "Rect"
                            Dim Rect As New Rectangle
                            If L1 * Canvas1.Width / (xMax - xMin) < c Then
                                L1 = c * (xMax - xMin) / Canvas1.Width
                            End If
                            ' Unlike the circle, the rectangle fills with WhiteSmoke rather than
                            ' MHBrush, and it always keeps a 2-pixel outline.
                            Rect.Fill = Brushes.WhiteSmoke
                            ' Diversion nodes get an orange outline in both shapes, and the
                            ' tooltip names the mate line.
                            If IsDiversion(L) Then
                                Rect.Stroke = Brushes.Orange
                                Rect.StrokeThickness = 2
                                s = "Splits Flows With Line " & DivMateLine(L).ToString
                            Else
                                ' Non-diverting rectangles still get a visible LightGray outline
                                ' of thickness 2, where the circle's DarkGray outline has
                                ' thickness 0.
                                Rect.Stroke = Brushes.LightGray
                                Rect.StrokeThickness = 2
                                s = "Rectangular Manhole"
                            End If
                            Rect.Cursor = Input.Cursors.Hand
                            Rect.Name = "Junct" & Format(L, "000")
                            Rect.ToolTip = s
                            ' The rectangle spans ±L1 around the node, so its side is 2 × L1,
                            ' twice the circle for the same L1.
                            CurrentX = XCanvas(ReachEndXs(L) - L1 * 1)
                            EndX = XCanvas(ReachEndXs(L) + L1 * 1)
                            CurrentY = YCanvas(Ycrd(L) + L1 * 1)
                            EndY = YCanvas(Ycrd(L) - L1 * 1)
                            LL = EndX - CurrentX
                            LM = Math.Abs(CurrentY - EndY)
                            ' Height comes from the Y extent and width from the X extent. If the
                            ' two canvas scales differ, the rectangle is not square, unlike the
                            ' circle, which uses LM for both.
                            Rect.Height = LM
                            Rect.Width = LL
                            Canvas.SetLeft(Rect, CurrentX)
                            Canvas.SetTop(Rect, CurrentY)
                            ' The render transform is set after the Add. WPF applies property
                            ' changes to elements already on the canvas, so this order still
                            ' rotates the shape.
                            Canvas1.Children.Add(Rect)   'top left location
                            ' The origin at 0.5, 0.5 makes the rotation turn about the
                            ' rectangle's own centre rather than its top-left corner.
                            Rect.RenderTransformOrigin = New Point(0.5, 0.5)
                            ' The angle comes from the Bearing entry at CursorX, not at L, so this
                            ' rotation follows whichever line CursorX holds when the method runs.
                            Rect.RenderTransform = New Windows.Media.RotateTransform(Bearing(CursorX))
                    End Select

                    ' The depression rings are added after the structure body. Later children
                    ' draw over earlier ones, so the rings stay visible on top.
                    Ell = New Ellipse     'Depression
                    ' Outer ring 2.7 × SiFeetFactor across. The inner ring below is 1.8, so it
                    ' sits inside this one.
                    Dim L2 As Single = 2.7 * SiFeetFactor   'Diameter
                    ' With thickness 0 the gray stroke never shows, so the ring is fill only.
                    Ell.Stroke = Brushes.Gray
                    Ell.StrokeThickness = 0
                    Ell.ToolTip = s
                    ' Without current flooding results the outer ring keeps this fixed gray, which
                    ' is slightly darker than the inner ring's color below.
                    Ell.Fill = New SolidColorBrush(Color.FromRgb(92, 85, 97))   'Gray
                    ' HGL at or above the rim floods the outer ring. A rim of 0 is treated as
                    ' missing and never flags flooding.
                    If ResultsAreCurrent And HgJa(L) >= EndElevations(L) And EndElevations(L) <> 0 Then
                        Ell.Fill = HGLBrush
                        Ell.ToolTip = s & vbCr & "HGL above Rim"
                    End If
                    Ell.Cursor = Input.Cursors.Hand
                    ' The ring has the same Junct name as the body, so a lookup by name finds
                    ' every piece of the manhole.
                    Ell.Name = "Junct" & Format(L, "000")
                    CurrentX = XCanvas(ReachEndXs(L) - L2 * 0.5)
                    EndX = XCanvas(ReachEndXs(L) + L2 * 0.5)
                    CurrentY = YCanvas(Ycrd(L) + L2 * 0.5)
                    EndY = YCanvas(Ycrd(L) - L2 * 0.5)
                    LL = EndX - CurrentX
                    LM = Math.Abs(EndY - CurrentY)
                    ' Both rings are sized from the Y extent only, like the circular body. Neither
                    ' ring goes through the pixel minimum, so at small zoom they can draw smaller
                    ' than the clamped body.
                    Ell.Height = LM
                    Ell.Width = LM
                    Canvas.SetLeft(Ell, CurrentX)
                    Canvas.SetTop(Ell, CurrentY)
                    Canvas1.Children.Add(Ell)   'top left location

                    ' The inner ring reuses L2 at 1.8 × SiFeetFactor. With a factor of 1 it is 1.8
                    ' across, inside the 2.7 outer ring.
                    L2 = 1.8 * SiFeetFactor   'Diameter
                    Ell = New Ellipse     'Depression
                    Ell.Stroke = Brushes.Gray
                    Ell.StrokeThickness = 0
                    Ell.ToolTip = s
                    ' The inner ring repeats the flood test. The missing-elevation note only
                    ' shows when the node is not flooded.
                    If ResultsAreCurrent And HgJa(L) >= EndElevations(L) And EndElevations(L) <> 0 Then
                        ' When flooded, the manhole shows HGLBrush on the outer ring and LightBlue
                        ' on the inner ring.
                        Ell.Fill = Brushes.LightBlue
                        Ell.ToolTip = s & vbCr & "HGL above Rim"
                    Else
                        Ell.Fill = New SolidColorBrush(Color.FromRgb(115, 107, 120))  'Darker gray
                        ' Surface data counts as missing when the rim is 0, or when a node
                        ' with no downstream line has no downstream ground elevation.
                        If EndElevations(L) = 0 Or (GroundElevationDown(L) = 0 And DnsLn(L) = 0) Then
                            Ell.ToolTip = s & vbCr & "Missing Surface Elevation"
                        End If
                    End If
                    Ell.Cursor = Input.Cursors.Hand
                    Ell.Name = "Junct" & Format(L, "000")
                    CurrentX = XCanvas(ReachEndXs(L) - L2 * 0.5)
                    EndX = XCanvas(ReachEndXs(L) + L2 * 0.5)
                    CurrentY = YCanvas(Ycrd(L) + L2 * 0.5)
                    EndY = YCanvas(Ycrd(L) - L2 * 0.5)
                    LL = EndX - CurrentX
                    LM = Math.Abs(EndY - CurrentY)
                    Ell.Height = LM
                    Ell.Width = LM
                    Canvas.SetLeft(Ell, CurrentX)
                    Canvas.SetTop(Ell, CurrentY)
                    Canvas1.Children.Add(Ell)   'top left location
                End If
                ' For LType 3 the offset is half the top width plus half the structure width.
                ' Example: PSpan 4, InSx 2, PRise 1 and DStrWid 4 give (4 + 4)/2 + 2 = 6.
                If LType(L) = 3 Then
                    DaOffset(L) = ((PSpan(L) + 2 * (InSx(L) * PRise(L))) * 0.5) + DStrWid * 0.5
                Else
                    ' Otherwise the offset is the manhole size after the minimum-pixel clamp.
                    DaOffset(L) = L1
                End If

            ' Inltype values 1 through 6 share one sizing path. Their bar patterns split apart in
            ' the inner Select on Inltype below.
            Case 1, 2, 3, 4, 5, 6    'Grate, Curb, Slotted, Combo, Multi-slot Curb, Multi-slot grate
                ' Default inlet sizes are replaced only by positive per-node values. A zero or
                ' negative entry keeps the default.
                Dim IL1 As Single = DInletLength, GL1 As Single = DGrateLength, GW As Single = DGrateWidth
                If GtL(L) > 0 Then GL1 = GtL(L)
                If GtW(L) > 0 Then GW = GtW(L)
                If InL(L) > 0 Then IL1 = InL(L)
                ' W2 and L2 start from the default structure width and length. The checks below
                ' only ever enlarge them, never shrink them.
                Dim W2 As Single = DStrWid, L2 As Single = DStrLen

                ' The box must clear the pipes by one SiFeetFactor on each side. Example:
                ' PipeSpan 3 and factor 1 give at least 5 in both directions.
                If PipeSpan + 2 * SiFeetFactor > W2 Then W2 = PipeSpan + 2 * SiFeetFactor
                If PipeSpan + 2 * SiFeetFactor > L2 Then L2 = PipeSpan + 2 * SiFeetFactor
                ' Same 10-pixel minimum as the manholes, applied to width and length
                ' separately.
                If W2 * Canvas1.Width / (xMax - xMin) < c Then W2 = c * (xMax - xMin) / Canvas1.Width
                If L2 * Canvas1.Width / (xMax - xMin) < c Then L2 = c * (xMax - xMin) / Canvas1.Width

                ' Path1 carries the outline and every bar as one geometry. That gives them one
                ' fill, one stroke and one rotation.
                Dim Path1 As New Path
                Path1.Stroke = Brushes.DimGray
                ' The 1.5 thickness is copied later to the lower-strip path, so the two outlines
                ' match.
                Path1.StrokeThickness = 1.5
                Path1.Cursor = Input.Cursors.Hand

                ' Tooltip lines are added in this order: type and sag or grade, missing
                ' elevation, diversion mate, spread warning. Later checks append to the end.
                s = GetInletName(Inltype(L)) & " Inlet"
                ' Only an InlSag value of exactly 1 counts as sag. Every other value is reported
                ' as on grade.
                If InlSag(L) = 1 Then
                    s += " In Sag"
                Else
                    s += " On Grade"
                End If
                ' This is the same missing-surface test as the manhole's inner ring, so both kinds
                ' of node flag the same data gap.
                If EndElevations(L) = 0 Or (GroundElevationDown(L) = 0 And DnsLn(L) = 0) Then
                    s += vbCr & "Missing Surface Elevation"
                End If
                If IsDiversion(L) Then s = s & vbCr & "Splits Flows With Line " & DivMateLine(L).ToString
                ' Diversion orange takes priority over every results-based fill.
                If IsDiversion(L) Then
                    Path1.Fill = Brushes.Orange
                Else
                    ' With stale results or no inflow the inlet stays plain WhiteSmoke, so
                    ' colours never reflect old analysis.
                    If ResultsAreCurrent And QIn(L) > 0 Then   'Only color depressions if results are current
                        ' Spread warnings apply only to types 1 to 3. The same spread test
                        ' appears again for the strip drawn over grate, curb and slotted
                        ' inlets.
                        If NotifySpread.IsChecked And Inltype(L) < 4 And (GutterSpread(L) > MaxSpread Or InletSpread(L) > MaxSpread) Then
                            ' Gold marks spread over MaxSpread. The stroke stays the DimGray set
                            ' above, while the under-limit case below also changes the stroke.
                            Path1.Fill = Brushes.Gold
                            If InlSag(L) = 1 Then
                                s += vbCr & "Exceeds Max Ponding Width"
                            Else
                                s += vbCr & "Exceeds Max Spread Width"
                            End If
                        Else
                            ' Flow within the spread limit gives a LightBlue body with an HGLBrush
                            ' outline.
                            Path1.Fill = Brushes.LightBlue
                            Path1.Stroke = HGLBrush
                        End If
                    Else
                        Path1.Fill = Brushes.WhiteSmoke
                    End If
                End If
                ' Every inlet piece is named Junct plus L in three digits, for example Junct012
                ' for L = 12.
                Path1.Name = "Junct" & Format(L, "000")
                Path1.ToolTip = s
                ' sData is not declared in this method, so it is shared state. The first subpath
                ' below reassigns it outright, so this reset only matters if that line changes.
                sData = ""   'Start at TL

                ' The outline is a closed rectangle: L2 along x and W2 along y, centred on the
                ' node, built before rotation. Rotation is applied afterwards by the
                ' transform.
                CurrentX = XCanvas(ReachEndXs(L) - L2 * 0.5)
                ' The outline starts at the corner (-L2/2, -W2/2) from the node and runs to
                ' (-L2/2, +W2/2), (+L2/2, +W2/2), (+L2/2, -W2/2) and back. Example: L2 8 and W2 6
                ' give a box from -4 to 4 by -3 to 3.
                CurrentY = YCanvas(Ycrd(L) - W2 * 0.5)
                ' InvariantCulture always writes a dot as the decimal mark. Under a comma-decimal
                ' culture the number would collide with the comma that separates X from Y, and
                ' Geometry.Parse would misread the point.
                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                EndX = CurrentX
                EndY = YCanvas(Ycrd(L) + W2 * 0.5)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndX = XCanvas(ReachEndXs(L) + L2 * 0.5)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndY = CurrentY
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

                'Catch horiz bars
                LL = Bearing(L)
                Select Case Inltype(L)   'Subract from depression
                    Case 1, 2, 3  'Grate, curb, slotted
                        CurrentX = XCanvas(ReachEndXs(L) - L2 * 0.5)
                        ' A bar at +0.166 × W2 splits off the strip that the results path
                        ' below covers.
                        CurrentY = YCanvas(Ycrd(L) + W2 * 0.166)
                        EndX = XCanvas(ReachEndXs(L) + L2 * 0.5)
                        EndY = CurrentY
                        ' Each M starts a new figure inside the same geometry. A two-point figure
                        ' encloses no area, so it shows only as a stroked bar over the fill.
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        ' A grate with DepInl > 0 adds two diagonals from the outer corners to
                        ' the quarter points of the bar.
                        If DepInl(L) > 0 And Inltype(L) = 1 Then
                            ' The first diagonal runs from the corner at (-L2/2, -W2/2) to (-L2/4,
                            ' +0.166 × W2). The second mirrors it on the +X side.
                            CurrentX = XCanvas(ReachEndXs(L) - L2 * 0.5)
                            CurrentY = YCanvas(Ycrd(L) - W2 * 0.5)
                            EndX = XCanvas(ReachEndXs(L) - L2 * 0.25)
                            EndY = YCanvas(Ycrd(L) + W2 * 0.166)
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            CurrentX = XCanvas(ReachEndXs(L) + L2 * 0.5)
                            CurrentY = YCanvas(Ycrd(L) - W2 * 0.5)
                            EndX = XCanvas(ReachEndXs(L) + L2 * 0.25)
                            EndY = YCanvas(Ycrd(L) + W2 * 0.166)
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        End If
                        ' Three bars sit at 0.166 × W2 steps from the edge. With W2 = 6 they
                        ' fall at -2.0, -1.0 and 0.0 from the centre. Three cross bars sit at
                        ' the quarter points of L2.
                        If Inltype(L) = 2 Or Inltype(L) = 3 Then   'Vert curb, Slotted; bars stick out
                            CurrentX = XCanvas(ReachEndXs(L) - L2 * 0.5)
                            EndX = XCanvas(ReachEndXs(L) + L2 * 0.5)
                            ' ConnectingScanIndex is not declared here either, so these loops
                            ' write to a variable that lives outside the method.
                            For ConnectingScanIndex = 1 To 3
                                CurrentY = YCanvas(Ycrd(L) - W2 * 0.5 + W2 * 0.166 * ConnectingScanIndex)
                                EndY = CurrentY
                                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            Next
                            ' These cross bars run from the -W2/2 edge only as far as the split
                            ' bar. Example: with W2 6 they span -3 to about +1.0.
                            CurrentY = YCanvas(Ycrd(L) - W2 * 0.5)
                            EndY = YCanvas(Ycrd(L) + W2 * 0.166)
                            For ConnectingScanIndex = 1 To 3
                                ' The bars sit at the quarter points of L2. Example: L2 8 puts
                                ' them at -2, 0 and 2 from the node.
                                CurrentX = XCanvas(ReachEndXs(L) - L2 * 0.5 + L2 * 0.25 * ConnectingScanIndex)
                                EndX = CurrentX
                                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            Next
                        End If
                    Case 4 'Combo,bars
                        ' Takes the first later line of LType 3 whose downstream line is L. If
                        ' none is found, the inlet keeps Bearing(L).
                        For LN As Integer = L + 1 To Max   'Look for a following culvert
                            If LType(LN) = 3 And DnsLn(LN) = L Then
                                LL = Bearing(LN)
                                Exit For
                            End If
                        Next
                        ' The water patch is added before Path1, so the inlet outline draws
                        ' over it.
                        If ResultsAreCurrent And QIn(L) > 0 Then   'Catch basins and water
                            ' The water patch carries the node's Junct name, so a click on it
                            ' resolves to the same node as the outline.
                            Dim pathC As New Path
                            pathC.Name = "Junct" & Format(L, "000")
                            pathC.Stroke = HGLBrush
                            ' Stroke and fill share HGLBrush, and with opacity 0.4 the box outline
                            ' stays visible through the patch.
                            pathC.Fill = pathC.Stroke
                            pathC.Opacity = 0.4
                            Dim dataC As String = ""
                            ' The ±4 offsets are added after conversion to canvas units, so
                            ' they stay fixed in pixels at any zoom.
                            CurrentX = XCanvas(ReachEndXs(L) - L2 * 0.5) - 4
                            ' In X the patch reaches 4 pixels past each side of the box. Because
                            ' the offset is in pixels, it looks the same at any zoom.
                            CurrentY = YCanvas(Ycrd(L) - W2 * 0.5) + 4
                            dataC = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            EndX = CurrentX
                            EndY = YCanvas(Ycrd(L) + W2 * 0.5) - 4
                            dataC = dataC & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas(ReachEndXs(L) + L2 * 0.5) + 4
                            dataC = dataC & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndY = CurrentY
                            dataC = dataC & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            dataC = dataC & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            pathC.Data = Media.Geometry.Parse(dataC)
                            LR = New RotateTransform
                            ' The patch turns about the node centre by LL, which is the culvert
                            ' bearing when one was found. That keeps it aligned with the outline
                            ' rotated below.
                            LR.CenterX = XCanvas(ReachEndXs(L))
                            LR.CenterY = YCanvas(Ycrd(L))
                            LR.Angle = LL
                            pathC.RenderTransform = LR
                            Canvas1.Children.Add(pathC)
                        End If

                        ' The combo outline is always reset to plain colours, replacing any
                        ' diversion or spread fill chosen above. Flow shows only through the
                        ' patch underneath.
                        Path1.Fill = Brushes.WhiteSmoke       'Reset
                        Path1.Stroke = Brushes.DimGray
                        ' The first two vanes run the full L2 length at 0.5 × SiFeetFactor in from
                        ' the -W2/2 and +W2/2 edges.
                        CurrentX = XCanvas(ReachEndXs(L) - L2 * 0.5) 'Replace Gutter with vanes on pos 2 (Combo)
                        EndX = XCanvas(ReachEndXs(L) + L2 * 0.5)
                        ' Vanes are inset 0.5 × SiFeetFactor from each of the four edges.
                        CurrentY = YCanvas(Ycrd(L) - W2 * 0.5 + 0.5 * SiFeetFactor)
                        EndY = CurrentY
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        ' Example: with W2 6 and a factor of 1, the two horizontal vanes sit at
                        ' -2.5 and +2.5 from the node.
                        CurrentY = YCanvas(Ycrd(L) + W2 * 0.5 - 0.5 * SiFeetFactor)
                        EndY = CurrentY
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        ' The last two vanes run the full W2 height at 0.5 × SiFeetFactor in from
                        ' each end of L2. Example: L2 8 puts them at -3.5 and +3.5.
                        CurrentY = YCanvas(Ycrd(L) - W2 * 0.5)
                        EndY = YCanvas(Ycrd(L) + W2 * 0.5)
                        CurrentX = XCanvas(ReachEndXs(L) - L2 * 0.5 + 0.5 * SiFeetFactor)
                        EndX = CurrentX
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        CurrentX = XCanvas(ReachEndXs(L) + L2 * 0.5 - 0.5 * SiFeetFactor)
                        EndX = CurrentX
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    ' A multi-slot curb uses the same search as the combo inlet: the first later
                    ' LType 3 line draining to L sets the angle.
                    Case 5  'Multi-slot curb
                        For LN As Integer = L + 1 To Max   'Look for a following culvert
                            If LType(LN) = 3 And DnsLn(LN) = L Then
                                LL = Bearing(LN)
                                Exit For
                            End If
                        Next

                        CurrentX = XCanvas(ReachEndXs(L) - L2 * 0.5)
                        EndX = XCanvas(ReachEndXs(L) + L2 * 0.5)
                        ' Multi-slot curb uses a grid at the quarter points in both
                        ' directions, not the 0.166 steps of the single curb.
                        For ConnectingScanIndex = 1 To 3
                            ' Example: W2 8 puts the three long bars at -2, 0 and 2 from the node.
                            CurrentY = YCanvas(Ycrd(L) - W2 * 0.5 + W2 * 0.25 * ConnectingScanIndex)
                            EndY = CurrentY
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        Next
                        ' Unlike the single curb and slotted types, these cross bars run the full
                        ' W2 height and do not stop at a split bar.
                        CurrentY = YCanvas(Ycrd(L) - W2 * 0.5)
                        EndY = YCanvas(Ycrd(L) + W2 * 0.5)
                        For ConnectingScanIndex = 1 To 3
                            CurrentX = XCanvas(ReachEndXs(L) - L2 * 0.5 + L2 * 0.25 * ConnectingScanIndex)
                            EndX = CurrentX
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        Next
                End Select
                ' Every subpath is collected in sData and parsed once, so all bars share one
                ' stroke and one rotation about the node centre.
                Path1.Data = Media.Geometry.Parse(sData)
                ' The rotation centre is the node in canvas units, so the box turns in place
                ' rather than about the canvas origin.
                LR = New RotateTransform
                LR.CenterX = XCanvas(ReachEndXs(L))
                LR.CenterY = YCanvas(Ycrd(L))
                LR.Angle = LL
                Path1.RenderTransform = LR
                ' Path1 is added before the lower strip, so the strip can cover the bottom of the
                ' body.
                Canvas1.Children.Add(Path1)   'top left location
                ' With flow, a second path covers the strip from +0.166 to +0.5 of W2. It is
                ' added after Path1 so its gold or WhiteSmoke fill sits on top.
                If Inltype(L) = 1 Or Inltype(L) = 2 Or Inltype(L) = 3 Then    'Grate, curb or slotted
                    ' ss is cleared even when no strip is drawn, so no old strip data carries
                    ' over.
                    ss = ""
                    If ResultsAreCurrent And QIn(L) > 0 Then   'Catch basins and water
                        Dim pathI As New Path
                        pathI.Name = "Junct" & Format(L, "000")
                        pathI.ToolTip = s
                        ' Unlike the body fill test, this one does not check IsDiversion. A
                        ' diverting inlet whose spread is over the limit therefore gets a gold
                        ' strip over its orange body.
                        If NotifySpread.IsChecked And (GutterSpread(L) > MaxSpread Or InletSpread(L) > MaxSpread) Then
                            pathI.Stroke = Brushes.DimGray
                            pathI.StrokeThickness = Path1.StrokeThickness
                            pathI.Fill = Brushes.Gold
                        Else
                            pathI.Stroke = Brushes.DimGray
                            pathI.StrokeThickness = Path1.StrokeThickness
                            ' With flow under the limit the strip is WhiteSmoke, so the LightBlue
                            ' body shows only between -W2/2 and the split bar.
                            pathI.Fill = Brushes.WhiteSmoke
                        End If
                        ' The strip runs the full L2 length from +0.166 × W2 to +W2/2. Example:
                        ' with W2 6 it covers about +1.0 to +3.0.
                        CurrentX = XCanvas(ReachEndXs(L) - L2 * 0.5)
                        CurrentY = YCanvas(Ycrd(L) + W2 * 0.166)
                        EndX = XCanvas(ReachEndXs(L) + L2 * 0.5)
                        EndY = CurrentY
                        ss = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        ss = ss & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        EndY = YCanvas(Ycrd(L) + W2 * 0.5)
                        ss = ss & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        EndX = CurrentX
                        ss = ss & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        ss = ss & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        pathI.Data = Media.Geometry.Parse(ss)
                        LR = New RotateTransform
                        LR.CenterX = XCanvas(ReachEndXs(L))
                        LR.CenterY = YCanvas(Ycrd(L))
                        LR.Angle = LL
                        ' The strip uses the same angle LL as the body, so both stay aligned after
                        ' rotation.
                        pathI.RenderTransform = LR
                        Canvas1.Children.Add(pathI)
                    End If
                End If
                ' The offset is the larger plan dimension of the inlet box.
                If L2 > W2 Then
                    ' Example: L2 8 and W2 6 give a DaOffset of 8.
                    DaOffset(L) = L2
                Else
                    DaOffset(L) = W2
                End If


            Case 7   'Outlet structure
                ' DL is the outlet length across the reach and W2 is the flared wing length. W2 =
                ' 0 is used below as the marker that a culvert joins this node.
                Dim DL As Single, W2 As Single
                ' OutWid scales the headwall length and the water reach. It is 1.5 by default and
                ' drops to 1 for an InlEdge 2 headwall.
                Dim OutWid As Single = 1.5
                ' shifted records that a joined culvert was found, and the headwall branch halves
                ' DL when it is set.
                Dim shifted As Boolean = False
                ' Shft is the wall thickness: 0.5 × SiFeetFactor. The weir margins and the
                ' flared-end wing ends reuse it.
                Dim Shft As Single = 0.5 * SiFeetFactor
                Dim Add2SpanSW As Boolean = False
                ' Bre is the angle for the outlet shapes. It starts as the outlet's own bearing
                ' and switches to a joined culvert's bearing unless a weir applies.
                Dim Bre As Double = Bearing(L)
                DL = PipeSpan
                ' With an overtopping weir the outlet grows to the weir length plus Shft each
                ' side. Example: WeirLen 10 and SiFeetFactor 1 give DL 11 and W2 8.25.
                If WeirOvertop(L) = 1 And WeirLen(L) > 0 Then
                    ' DL grows only when it is shorter than the weir. Example: PipeSpan 12 with
                    ' WeirLen 10 keeps DL at 12, and W2 becomes 9.
                    If DL < WeirLen(L) Then DL = WeirLen(L) + Shft * 2
                    W2 = DL * 0.75
                Else
                    ' Without a weir the wings are 1.5 × DL. Example: PipeSpan 4 gives W2 6.
                    W2 = DL * 1.5
                End If
                ' The outlet is never drawn smaller than the combined pipe span. W2 is
                ' recomputed at 1.5 × DL.
                If DL < PipeSpan Then
                    DL = PipeSpan     'Don't show less than pipe
                    W2 = DL * 1.5
                End If
                ' The minimum here is half of c, so 5 pixels rather than the 10 used for
                ' manholes and inlets.
                If DL * Canvas1.Width / (xMax - xMin) < c * 0.5 Then
                    ' The 5-pixel clamp sets DL exactly and recomputes W2. Example: 2 px per unit
                    ' with DL 1 (2 pixels) raises DL to 2.5 and W2 to 3.75.
                    DL = c * (xMax - xMin) / Canvas1.Width * 0.5
                    W2 = DL * 1.5     'Set to min canvas width
                End If
                'OK now draw it

                For LN As Integer = L + 1 To LastLineNo
                    If LType(LN) = 3 And DnsLn(LN) = L Then
                        Bre = Bearing(LN)
                        ' A joined culvert replaces DL with its top width. Example: PSpan 4, InSx
                        ' 2 and PRise 1 give 8. The pipe-span and pixel minimums applied above no
                        ' longer hold for it.
                        DL = PSpan(LN) + 2 * InSx(LN) * PRise(LN)
                        shifted = True
                        ' A culvert with zero width falls back to the same MnPS-based width as
                        ' the span fallback above.
                        If DL = 0 Then DL = MnPS / InchesPerFt
                        ' With a weir, the culvert width is still widened to the weir length plus
                        ' 2 × Shft, and Bre goes back to the outlet's own bearing.
                        If WeirOvertop(L) = 1 And WeirLen(L) > 0 Then
                            If DL < WeirLen(L) Then DL = WeirLen(L) + Shft * 2
                            Bre = Bearing(L)
                        End If
                        ' Setting W2 to 0 sends the non-headwall drawing to the straight-plate
                        ' form rather than the flared wings.
                        W2 = 0
                        Add2SpanSW = True
                        Exit For
                    End If
                Next
                ' A headwall with a weir or a culvert draws at half length with OutWid 1.
                ' Example: DL 12 becomes 6.
                If (InlEdge(L) = 2 And WeirOvertop(L) = 1 And WeirLen(L) > 0) Or (shifted And InlEdge(L) = 2) Then
                    ' Example: a culvert DL of 8 becomes 4 here. The headwall length below then
                    ' takes the larger of 4 and 1.075 × PipeSpan.
                    Add2SpanSW = False
                    DL = DL * 0.5
                    OutWid = 1
                Else
                    ' A headwall with neither weir nor culvert keeps its full DL but still uses an
                    ' OutWid of 1.
                    If InlEdge(L) = 2 Then OutWid = 1
                End If
                ' DepBBrush is shared across branches. Each shape reads whatever value was
                ' assigned most recently, so moving an assignment changes later fills.
                DepBBrush = New LinearGradientBrush(Colors.WhiteSmoke, Colors.LightGray, 0)
                ' Only InlEdge 2 draws the headwall block. Every other value, including
                ' negative ones, falls to the end-section drawing.
                Select Case InlEdge(L)
                    Case 2  'Headwall
                        ' Headwall width is 2.5 × PRise. Its length covers at least 1.075 ×
                        ' PipeSpan and is drawn ±FL1, so the full length is 2 × FL1. Example:
                        ' PRise 2 and PipeSpan 6 give 5 by 12.9.
                        Dim FW1 As Single = 2.5 * PRise(L)    'HW width
                        If PRise(L) = 0 Then FW1 = MnPS / InchesPerFt * 2.5
                        Dim FL1 As Single = DL * OutWid  'HW length
                        ' FL1 can only grow here, so a short DL never draws a headwall shorter
                        ' than the barrels it holds.
                        If FL1 < PipeSpan * 1.075 Then FL1 = PipeSpan * 1.075
                        ' path1 here is local to the headwall case. It is a separate variable from
                        ' the inlet branch's Path1 because each Case has its own scope.
                        Dim path1 As New Path
                        sData = ""
                        path1.Stroke = Brushes.DimGray
                        path1.Name = "Junct" & Format(L, "000")
                        s = "Headwall - " & GetHeadwallEdge(InlEdge(L))
                        path1.ToolTip = s
                        path1.Cursor = Input.Cursors.Hand
                        'Draw headwall/wingwall overdepression line
                        DepBBrush = New LinearGradientBrush(Colors.LightGray, Colors.WhiteSmoke, 0)
                        path1.Fill = Brushes.WhiteSmoke
                        path1.StrokeThickness = 1
                        ' The outline runs from (-FW1/2, 0) to (-FW1/2, +FL1), then to (+FW1/2,
                        ' +FL1), (+FW1/2, -FL1), (-FW1/2, -FL1) and back. That gives a closed box
                        ' FW1 by 2 × FL1.
                        CurrentX = XCanvas(ReachEndXs(L) - FW1 * 0.5)
                        CurrentY = YCanvas(Ycrd(L))
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        EndX = CurrentX
                        EndY = YCanvas(Ycrd(L) + FL1)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        EndX = XCanvas(ReachEndXs(L) + FW1 * 0.5)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        EndY = YCanvas(Ycrd(L) - FL1)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        EndX = CurrentX
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        path1.Data = Media.Geometry.Parse(sData)
                        LR = New RotateTransform
                        LR.CenterX = XCanvas(ReachEndXs(L))
                        LR.CenterY = YCanvas(Ycrd(L))
                        ' The headwall turns about the node by Bre, so it lines up with a joined
                        ' culvert unless a weir reset Bre.
                        LR.Angle = Bre
                        path1.RenderTransform = LR
                        Canvas1.Children.Add(path1)

                        'Draw ponding area 
                        DaOffset(L) = FL1 + DStrWid * 0.5
                        ' Ponding width is 1.41 × PRise, capped at the headwall width.
                        ' Example: PRise 2 gives 2.82, under an FW1 of 5.
                        Dim L1 As Single = PRise(L) * 1.41  'ponding width
                        ' With no rise, the ponding width falls back to 1.41 × MnPS / InchesPerFt,
                        ' matching the MnPS fallbacks used elsewhere.
                        If PRise(L) = 0 Then L1 = MnPS / InchesPerFt * 1.41
                        ' Example: PRise 4 gives 5.64, which is capped to an FW1 of 10 only if FW1
                        ' is smaller. With FW1 = 2.5 × 4 = 10 the cap does not apply.
                        If L1 > FW1 Then L1 = FW1
                        ' Barrel offsets are centred on the node. m starts at -(n-1)/2 - 1 and
                        ' is raised before first use, so with n = 3 barrels m runs -1, 0, 1.
                        ' With n = 2 it runs -0.5, 0.5.
                        Dim W1 As Single = 0, m As Single = BaseNodeCount(L) - 1   'deltacanvas
                        m = m * -0.5 - 1
                        ' ColumnIndex is not declared locally. The loop runs BaseNodeCount(L)
                        ' times, so a count of 0 draws no barrel openings.
                        For ColumnIndex = BaseNodeCount(L) To 1 Step -1
                            m += 1
                            ' Each barrel outline is shifted by 1.075 spans per step, which
                            ' leaves a 7.5% gap between barrels. Example: PSpan 4 with three
                            ' barrels gives offsets of -4.3, 0 and 4.3.
                            W1 = PSpan(L) * 1.075 * m
                            ' The opening shape follows the line type of L. Each barrel gets its
                            ' own path, all with the same headwall tooltip.
                            Select Case LType(L)

                                ' Round and arch barrels draw a full ellipse: half-width Dc1 =
                                ' L1/2 across the wall and half-length Dc2 = PSpan/2 along it.
                                Case 0, 2  'pipe, p-arch - round or Arch headwall
                                    Dim path3 As New Path
                                    path3.Name = "Junct" & Format(L, "000")
                                    path3.ToolTip = "Headwall - " & GetHeadwallEdge(InlEdge(L))
                                    path3.StrokeThickness = 1.5
                                    path3.Fill = Brushes.White
                                    path3.Stroke = Brushes.DimGray
                                    Dim numpts As Integer = 40
                                    ' VB arrays declared with numpts hold indices 0 to numpts, so
                                    ' each array has 41 slots for the 40 segments plus the closing
                                    ' point.
                                    Dim x(numpts) As Single, y(numpts) As Single
                                    ' Example: L1 2.82 and PSpan 4 give Dc1 1.41 and Dc2 2, so the
                                    ' opening is 2.82 across by 4 along the wall.
                                    Dim Dc1 As Single = L1 * 0.5, Dc2 As Single = PSpan(L) * 0.5, dr As Double, r As Double
                                    Dim count As Integer = -1
                                    ' A full ellipse in 40 segments. Point 40 lands back at
                                    ' angle 2π, so the outline closes on itself without a
                                    ' separate closing line.
                                    dr = 2 * Math.PI / numpts

                                    For r = 0 To 2 * Math.PI Step dr
                                        count += 1
                                        ' The loop steps by a Double, so rounding can add one
                                        ' extra pass. This guard keeps the index within the 41
                                        ' slots (0 to numpts) of x and y.
                                        If count <= numpts Then
                                            x(count) = Dc1 * Math.Cos(r)
                                            y(count) = Dc2 * Math.Sin(r)
                                        End If
                                    Next
                                    ' Points are offset in drawing units before XCanvas and
                                    ' YCanvas convert them. W1 shifts each barrel along the Y
                                    ' axis.
                                    CurrentX = x(0) + ReachEndXs(L)
                                    CurrentY = y(0) + Ycrd(L) + W1
                                    sData = " M " & Convert.ToString(XCanvas(CurrentX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(CurrentY), CultureInfo.InvariantCulture)
                                    For count = 1 To numpts
                                        EndX = x(count) + ReachEndXs(L)
                                        EndY = y(count) + Ycrd(L) + W1
                                        sData = sData & " L " & Convert.ToString(XCanvas(EndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(EndY), CultureInfo.InvariantCulture)
                                    Next
                                    path3.Data = Media.Geometry.Parse(sData)
                                    ' The rotation centre is the node, not the barrel centre, so
                                    ' the whole row of openings turns together with the headwall.
                                    CurrentX = XCanvas(ReachEndXs(L))
                                    CurrentY = YCanvas(Ycrd(L))
                                    LR = New RotateTransform
                                    LR.CenterX = CurrentX
                                    LR.CenterY = CurrentY
                                    LR.Angle = Bre
                                    path3.RenderTransform = LR
                                    Canvas1.Children.Add(path3)
                                ' Semicircular barrels use 20 steps of the half ellipse. The full
                                ' L1 serves as the depth, where round barrels use half of it.
                                Case 4  'Semicircular culvert
                                    Dim path3 As New Path
                                    path3.Name = "Junct" & Format(L, "000")
                                    path3.ToolTip = "Headwall - " & GetHeadwallEdge(InlEdge(L))
                                    path3.StrokeThickness = 1.5
                                    path3.Fill = Brushes.White
                                    path3.Stroke = Brushes.DimGray
                                    Dim numpts As Integer = 20
                                    Dim x(numpts) As Single, y(numpts) As Single
                                    ' Dc1 is the whole ponding width L1. The half shape therefore
                                    ' reaches L1 deep, then is shifted by L1/2 to centre it.
                                    Dim Dc1 As Single = L1, Dc2 As Single = PSpan(L) * 0.5, dr As Double, r As Double
                                    Dim count As Integer = -1
                                    ' dr is π/20, so the loop from π/2 to 3π/2 fills indices 0 to
                                    ' 20.
                                    dr = Math.PI / numpts

                                    ' A half ellipse from π/2 to 3π/2, so every x is at or
                                    ' below zero. With 20 steps of π/20 that gives 21 points.
                                    For r = Math.PI * 0.5 To 3 * Math.PI / 2 Step dr
                                        count += 1
                                        If count <= numpts Then
                                            x(count) = Dc1 * Math.Cos(r)
                                            y(count) = Dc2 * Math.Sin(r)
                                        End If
                                    Next
                                    ' Shifting by Dc1/2 centres the half shape on the node.
                                    ' With Dc1 = L1 = 2.82, x runs from -2.82..0 to
                                    ' -1.41..1.41.
                                    CurrentX = x(0) + ReachEndXs(L) + Dc1 * 0.5
                                    CurrentY = y(0) + Ycrd(L) + W1
                                    sData = " M " & Convert.ToString(XCanvas(CurrentX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(CurrentY), CultureInfo.InvariantCulture)
                                    For count = 1 To numpts
                                        EndX = x(count) + ReachEndXs(L) + Dc1 * 0.5
                                        EndY = y(count) + Ycrd(L) + W1
                                        sData = sData & " L " & Convert.ToString(XCanvas(EndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(EndY), CultureInfo.InvariantCulture)
                                    Next
                                    ' The half ellipse is open, so a line back to the first
                                    ' point closes the flat side.
                                    sData = sData & " L " & Convert.ToString(XCanvas(CurrentX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(CurrentY), CultureInfo.InvariantCulture)
                                    path3.Data = Media.Geometry.Parse(sData)
                                    CurrentX = XCanvas(ReachEndXs(L))
                                    CurrentY = YCanvas(Ycrd(L))
                                    LR = New RotateTransform
                                    LR.CenterX = CurrentX
                                    LR.CenterY = CurrentY
                                    LR.Angle = Bre
                                    path3.RenderTransform = LR
                                    Canvas1.Children.Add(path3)

                                ' A box barrel's opening is L1 across and PSpan along the
                                ' wall. LType values other than 0, 1, 2 and 4 draw no opening.
                                Case 1 'Box
                                    Dim pathR As New Path
                                    pathR.Stroke = Brushes.DimGray
                                    pathR.Fill = Brushes.White
                                    pathR.StrokeThickness = 1.5
                                    pathR.Name = "Junct" & Format(L, "000")
                                    pathR.ToolTip = "Headwall - " & GetHeadwallEdge(InlEdge(L))
                                    ' The box opening spans ±L1/2 across the wall and ±PSpan/2
                                    ' along it, shifted by W1. Example: L1 2.82 and PSpan 4 give
                                    ' 2.82 by 4.
                                    CurrentX = XCanvas(ReachEndXs(L) - L1 * 0.5)
                                    CurrentY = YCanvas(Ycrd(L) + PSpan(L) * 0.5 + W1)
                                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                    EndX = XCanvas(ReachEndXs(L) + L1 * 0.5)
                                    EndY = CurrentY
                                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                    EndY = YCanvas(Ycrd(L) - PSpan(L) * 0.5 + W1)
                                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                    EndX = CurrentX
                                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                    sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                    pathR.Data = Media.Geometry.Parse(sData)
                                    LR = New RotateTransform
                                    LR.CenterX = XCanvas(ReachEndXs(L))
                                    LR.CenterY = YCanvas(Ycrd(L))
                                    LR.Angle = Bre
                                    pathR.RenderTransform = LR
                                    ' The opening is added after the headwall path, so it draws on
                                    ' top of it.
                                    Canvas1.Children.Add(pathR)
                            End Select
                        Next

                        ' The headwall water path reuses the headwall's name and tooltip, so
                        ' hovering over it reads the same as the wall.
                        If ResultsAreCurrent And QCh(L) > 0 Then   'Catch basins and water
                            ' The water shape only appears with current results and QCh(L) > 0,
                            ' and it is added after the openings so it covers them at 0.5 opacity.
                            Dim pathW As New Path
                            pathW.Stroke = HGLBrush
                            pathW.StrokeThickness = 0
                            pathW.Fill = HGLBrush
                            pathW.Opacity = 0.5
                            pathW.Name = path1.Name
                            pathW.ToolTip = path1.ToolTip
                            pathW.Cursor = Input.Cursors.Hand
                            sData = ""
                            ' The trapezoid form needs a weir and weir flow Qby(L) > 0. Otherwise
                            ' the rectangle in the Else branch shows ponding from the depth.
                            If WeirOvertop(L) = 1 And WeirLen(L) > 0 And Qby(L) > 0 Then
                                ' The weir water is a trapezoid: LC wide at the +FW1/2 face
                                ' and WeirLen wide at the -FW1/2 face. LC defaults to 2 × DL ×
                                ' OutWid.
                                Dim LC As Single = DL * OutWid * 2
                                Dim WtrW As Single = WeirLen(L)
                                ' A joined culvert is searched again up to Max. The first match
                                ' sets LC from its width at DepD.
                                For LN As Integer = L + 1 To Max    'Look for PIPE joined to an endsection inlet
                                    If LType(LN) = 3 And DnsLn(LN) = L Then
                                        ' A joined culvert replaces LC with its width at depth
                                        ' DepD rather than at rise PRise.
                                        LC = PSpan(LN) + InSx(LN) * DepD(LN) * 2 'PSpan(LM) vs L as first junction in line
                                        Exit For
                                    End If
                                Next
                                ' The points run from (+FW1/2, +LC/2) to (-FW1/2, +WtrW/2),
                                ' (-FW1/2, -WtrW/2), (+FW1/2, -LC/2) and back. Example: LC 8 and
                                ' WeirLen 10 widen from ±4 to ±5.
                                CurrentX = XCanvas(ReachEndXs(L) + FW1 * 0.5)
                                CurrentY = YCanvas(Ycrd(L) + LC * 0.5)            'TR
                                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                EndX = XCanvas(ReachEndXs(L) - FW1 * 0.5)
                                EndY = YCanvas(Ycrd(L) + WtrW * 0.5)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                EndY = YCanvas(Ycrd(L) - WtrW * 0.5)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                EndX = CurrentX
                                EndY = YCanvas(Ycrd(L) - LC * 0.5)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                pathW.Data = Media.Geometry.Parse(sData)
                            Else
                                ' The water reach is 1.41 × depth above the invert plus half
                                ' the wall left beside the pond, capped at FW1. Example: a
                                ' depth of 2 with FW1 5 and L1 2.82 gives 2.82 + 1.09 = 3.91.
                                Dim y6 As Single = ((HgJa(L) - InvU(L)) * 1.41 + (FW1 - L1) * 0.5)   'water surface at end structure
                                ' The cap keeps the water from reaching past the back of the
                                ' headwall.
                                If y6 > FW1 Then y6 = FW1
                                ' The rectangle runs ±DL × OutWid along the wall and reaches back
                                ' from the +FW1/2 face by y6. Example: y6 3.91 with FW1 5 spans X
                                ' from +2.5 to -1.41.
                                CurrentX = XCanvas(ReachEndXs(L) + FW1 * 0.5)
                                CurrentY = YCanvas(Ycrd(L) + DL * OutWid)
                                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                EndX = CurrentX
                                EndY = YCanvas(Ycrd(L) - DL * OutWid)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                EndX = XCanvas(ReachEndXs(L) + FW1 * 0.5 - y6)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                EndY = CurrentY
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                pathW.Data = Media.Geometry.Parse(sData)
                            End If

                            LR = New RotateTransform
                            LR.CenterX = XCanvas(ReachEndXs(L))
                            LR.CenterY = YCanvas(Ycrd(L))
                            LR.Angle = Bre
                            pathW.RenderTransform = LR
                            Canvas1.Children.Add(pathW)
                        End If

                        ' The weir body is drawn whether or not results are current. Only its
                        ' water layer depends on results.
                        If WeirOvertop(L) = 1 And WeirLen(L) > 0 Then
                            Dim path3 As New Path
                            sData = ""
                            path3.Stroke = Brushes.DarkGray
                            path3.Fill = Brushes.LightGray
                            path3.StrokeThickness = 2
                            path3.Opacity = 0.6
                            path3.Name = "Weir" & Format(L, "000")
                            path3.ToolTip = "Overtopping Weir"
                            path3.Cursor = Input.Cursors.Hand
                            sData = ""
                            ' The weir runs from the reach start to FW1/2 short of the reach
                            ' end. It is WeirLen + 2 × Shft wide and rotated about the reach
                            ' start rather than the node.
                            CurrentX = XCanvas(ReachStartXs(L))
                            ' The weir is placed from the reach start at ReachStartXs and YcrdD,
                            ' not from the node at ReachEndXs and Ycrd, and it spans the reach
                            ' length.
                            CurrentY = YCanvas(YcrdD(L) + WeirLen(L) * 0.5 + Shft)
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            EndX = XCanvas(ReachStartXs(L) + ReachLengths(L) - FW1 * 0.5)
                            EndY = CurrentY
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndY = YCanvas(YcrdD(L) - WeirLen(L) * 0.5 - Shft)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = CurrentX
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            LR = New RotateTransform
                            LR.CenterX = XCanvas(ReachStartXs(L))
                            LR.CenterY = YCanvas(YcrdD(L))
                            ' The weir turns by Bearing(L), not Bre, so it follows the outlet's
                            ' own line even when a culvert bearing was used for the headwall.
                            LR.Angle = Bearing(L)
                            path3.RenderTransform = LR
                            path3.Data = Media.Geometry.Parse(sData)
                            Canvas1.Children.Add(path3)


                            ' The water path is added after the weir body, so it sits on top
                            ' at 0.5 opacity.
                            If ResultsAreCurrent And Qby(L) > 0 Then
                                ' WtrW starts at the weir length and is replaced by the first
                                ' joined culvert's width at depth DepD.
                                Dim WtrW As Single = WeirLen(L)
                                For LN As Integer = L + 1 To Max    'Look for PIPE joined to an endsection inlet
                                    If LType(LN) = 3 And DnsLn(LN) = L Then
                                        WtrW = PSpan(LN) + InSx(LN) * DepD(LN) * 2 'PSpan(LM) vs L as first junction in line
                                        Exit For
                                    End If
                                Next
                                ' Example: a culvert width of 12 under a WeirLen of 10 is cut to
                                ' 10.
                                If WtrW > WeirLen(L) Then WtrW = WeirLen(L)
                                path3 = New Path
                                sData = ""
                                path3.Stroke = HGLBrush
                                path3.StrokeThickness = 0
                                path3.Fill = HGLBrush
                                path3.Opacity = 0.5
                                path3.Name = "WeirWtr" & Format(L, "000")
                                path3.ToolTip = "Overtopping Weir Flow"
                                path3.Cursor = Input.Cursors.Hand
                                ' The water shape spans ±WeirLen/2 from the reach start to FW1/2
                                ' short of the reach end. That is Shft narrower on each side than
                                ' the weir body drawn above.
                                CurrentX = XCanvas(ReachStartXs(L))
                                CurrentY = YCanvas(YcrdD(L) + WeirLen(L) * 0.5)
                                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                EndX = XCanvas(ReachStartXs(L) + ReachLengths(L) - FW1 * 0.5)
                                EndY = CurrentY
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)   'TR
                                EndX = XCanvas(ReachStartXs(L) + ReachLengths(L) - FW1 * 0.5)
                                EndY = YCanvas(YcrdD(L) + WeirLen(L) * 0.5)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                EndY = YCanvas(YcrdD(L) - WeirLen(L) * 0.5)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                EndX = XCanvas(ReachStartXs(L) + ReachLengths(L) - FW1 * 0.5)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                EndY = YCanvas(YcrdD(L) - WeirLen(L) * 0.5)
                                EndX = CurrentX
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                path3.Data = Media.Geometry.Parse(sData)
                                LR = New RotateTransform
                                LR.CenterX = XCanvas(ReachStartXs(L))
                                LR.CenterY = YCanvas(YcrdD(L))
                                LR.Angle = Bearing(L)
                                path3.RenderTransform = LR
                                Canvas1.Children.Add(path3)
                            End If
                        End If

                    ' Every InlEdge other than 2 lands here, including 0 and negative values, and
                    ' draws either a plate or a flared end.
                    Case Else   'Pipe
                        Dim path1 As New Path
                        sData = ""
                        path1.Stroke = Brushes.DarkGray
                        ' DepBBrush still holds the WhiteSmoke-to-LightGray gradient set before
                        ' the Select at this point, because only the headwall case reassigns it
                        ' first.
                        path1.Fill = DepBBrush
                        path1.StrokeThickness = 2
                        path1.Name = "Junct" & Format(L, "000")
                        path1.ToolTip = "Headwall - " & GetHeadwallEdge(InlEdge(L))
                        path1.Cursor = Input.Cursors.Hand
                        ' W2 = 0 means a culvert joins here. The end is a straight plate 2 ×
                        ' Shft deep and DL tall, and DaOffset becomes 0.75 × DL.
                        If W2 = 0 Then
                            ' The plate runs from the node up DL/2, across 2 × Shft, down to -DL/2
                            ' and back. Example: DL 8 and Shft 0.5 give a plate 1 by 8.
                            CurrentX = XCanvas(ReachEndXs(L))
                            CurrentY = YCanvas(Ycrd(L))
                            EndX = XCanvas(ReachEndXs(L))
                            EndY = YCanvas(Ycrd(L) + DL * 0.5)
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas(ReachEndXs(L) + Shft * 2)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndY = YCanvas(Ycrd(L) - DL * 0.5)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas(ReachEndXs(L))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            path1.Data = Media.Geometry.Parse(sData)
                            LR = New RotateTransform
                            LR.CenterX = XCanvas(ReachEndXs(L))
                            LR.CenterY = YCanvas(Ycrd(L))
                            LR.Angle = Bre
                            path1.RenderTransform = LR
                            Canvas1.Children.Add(path1)
                            ' Example: DL 8 gives a DaOffset of 6. A weir then adds 2 × Shft more.
                            DaOffset(L) = DL * 0.75

                            If WeirOvertop(L) = 1 And WeirLen(L) > 0 Then
                                Dim path3 As New Path
                                sData = ""
                                path3.Stroke = Brushes.DarkGray
                                path3.Fill = Brushes.LightGray
                                path3.StrokeThickness = 2
                                path3.Opacity = 0.6
                                path3.Name = "Weir" & Format(L, "000")
                                path3.ToolTip = "Overtopping Weir"
                                path3.Cursor = Input.Cursors.Hand
                                sData = ""
                                CurrentX = XCanvas(ReachStartXs(L))
                                ' The weir body here is WeirLen + 2 × Shft wide and runs the whole
                                ' reach length, unlike the headwall case, which stops FW1/2 short.
                                CurrentY = YCanvas(YcrdD(L) + WeirLen(L) * 0.5 + Shft * 1)
                                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                EndX = XCanvas(ReachStartXs(L) + ReachLengths(L) + Shft * 0)
                                EndY = CurrentY
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                EndY = YCanvas(YcrdD(L) - WeirLen(L) * 0.5 - Shft * 1)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                EndX = CurrentX
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                LR = New RotateTransform
                                LR.CenterX = XCanvas(ReachStartXs(L))
                                LR.CenterY = YCanvas(YcrdD(L))
                                LR.Angle = Bearing(L)
                                path3.RenderTransform = LR
                                path3.Data = Media.Geometry.Parse(sData)
                                Canvas1.Children.Add(path3)
                                ' The weir pushes the offset out by its 2 × Shft margin.
                                DaOffset(L) += Shft * 2

                                If ResultsAreCurrent And Qby(L) > 0 Then
                                    ' This water width follows the same rule as the headwall case:
                                    ' the first joined culvert's width at depth DepD.
                                    Dim WtrW As Single = WeirLen(L)
                                    For LN As Integer = L + 1 To Max    'Look for PIPE join
                                        If LType(LN) = 3 And DnsLn(LN) = L Then
                                            WtrW = PSpan(LN) + InSx(LN) * DepD(LN) * 2
                                            Exit For
                                        End If
                                    Next
                                    ' The water width never exceeds the weir length. The
                                    ' polygon narrows from WeirLen at the reach end to WtrW at
                                    ' the plate.
                                    If WtrW > WeirLen(L) Then WtrW = WeirLen(L)
                                    path3 = New Path
                                    sData = ""
                                    path3.Stroke = HGLBrush
                                    path3.StrokeThickness = 0
                                    path3.Fill = HGLBrush
                                    path3.Opacity = 0.5
                                    path3.Name = "WeirWtr" & Format(L, "000")
                                    path3.ToolTip = "Overtopping Weir Flow"
                                    path3.Cursor = Input.Cursors.Hand
                                    ' The points run along +WeirLen/2 to the reach end, jog out to
                                    ' +WtrW/2 at 2 × Shft plus one pixel beyond it, cross to
                                    ' -WtrW/2, and return along -WeirLen/2. Example: WeirLen 10
                                    ' and WtrW 6 narrow from ±5 to ±3.
                                    CurrentX = XCanvas(ReachStartXs(L))
                                    CurrentY = YCanvas(YcrdD(L) + WeirLen(L) * 0.5)
                                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                    EndX = XCanvas(ReachStartXs(L) + ReachLengths(L))
                                    EndY = CurrentY
                                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)   'TR
                                    EndX = XCanvas(ReachStartXs(L) + ReachLengths(L) + Shft * 2) + 1  '+1 gives a continuous line
                                    EndY = YCanvas(YcrdD(L) + WtrW * 0.5)
                                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                    EndY = YCanvas(YcrdD(L) - WtrW * 0.5)
                                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                    EndX = XCanvas(ReachStartXs(L) + ReachLengths(L))
                                    EndY = YCanvas(YcrdD(L) - WeirLen(L) * 0.5)
                                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                    EndX = CurrentX
                                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                    sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                    path3.Data = Media.Geometry.Parse(sData)
                                    LR = New RotateTransform
                                    LR.CenterX = XCanvas(ReachStartXs(L))
                                    LR.CenterY = YCanvas(YcrdD(L))
                                    LR.Angle = Bearing(L)
                                    path3.RenderTransform = LR
                                    Canvas1.Children.Add(path3)
                                End If
                            End If
                        Else
                            ' Flared end: DL gains Shft on each side. The wings of length W2
                            ' run out at 45°, about 0.7071 × W2 in each axis. Example: W2 6
                            ' puts each wing tip 4.24 out.
                            DL = DL + 2 * Shft
                            ' sData was cleared when path1 was created, so appending here starts a
                            ' fresh outline from the node centre.
                            CurrentX = XCanvas(ReachEndXs(L))
                            CurrentY = YCanvas(Ycrd(L))
                            EndX = XCanvas(ReachEndXs(L))
                            EndY = YCanvas(Ycrd(L) + DL * 0.5)
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            ' The upper wing runs from (0, +DL/2) at 45°. Example: W2 6 puts its
                            ' tip about 4.24 out in X and 4.24 further up in Y.
                            EndX = XCanvas(ReachEndXs(L) + W2 * Math.Cos(45 * Math.PI / 180))
                            EndY = YCanvas(Ycrd(L) + DL * 0.5 + W2 * Math.Sin(45 * Math.PI / 180))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            ' The wing end steps back Shft along the other 45° direction, so the
                            ' wall is Shft thick. Example: Shft 0.5 gives about 0.354 in each
                            ' axis.
                            EndX = XCanvas(ReachEndXs(L) + W2 * Math.Cos(45 * Math.PI / 180) + Shft * Math.Cos(45 * Math.PI / 180))
                            EndY = YCanvas(Ycrd(L) + DL * 0.5 + W2 * Math.Sin(45 * Math.PI / 180) - Shft * Math.Sin(45 * Math.PI / 180))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas(ReachEndXs(L) + Shft)
                            ' The inner return is set back by Shft × sin 22.5°, about 0.383 ×
                            ' Shft, so the wing wall shows thickness.
                            EndY = YCanvas(Ycrd(L) + DL * 0.5 - Shft * Math.Sin(22.5 * Math.PI / 180))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndY = YCanvas(Ycrd(L) - DL * 0.5 + Shft * Math.Sin(22.5 * Math.PI / 180))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas(ReachEndXs(L) + W2 * Math.Cos(45 * Math.PI / 180) + Shft * Math.Cos(45 * Math.PI / 180))
                            ' The lower wing mirrors the upper one through the node, so the
                            ' outline is symmetric about the reach line before rotation.
                            EndY = YCanvas(Ycrd(L) - DL * 0.5 - W2 * Math.Sin(45 * Math.PI / 180) + Shft * Math.Sin(45 * Math.PI / 180))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas(ReachEndXs(L) + W2 * Math.Cos(45 * Math.PI / 180))
                            EndY = YCanvas(Ycrd(L) - DL * 0.5 - W2 * Math.Sin(45 * Math.PI / 180))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas(ReachEndXs(L))
                            EndY = YCanvas(Ycrd(L) - DL * 0.5)
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            EndX = XCanvas(ReachEndXs(L))
                            EndY = YCanvas(Ycrd(L))
                            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                            path1.Data = Media.Geometry.Parse(sData)
                            LR = New RotateTransform
                            LR.CenterX = XCanvas(ReachEndXs(L))
                            LR.CenterY = YCanvas(Ycrd(L))
                            LR.Angle = Bre
                            path1.RenderTransform = LR

                            ' path2 is always built here. It is added only when InlEdge > 0 or
                            ' results are current, and always before path1, so the flared
                            ' outline draws over it.
                            If InlEdge(L) >= 0 Then
                                ' path2 fills the area between the two inner returns and the two
                                ' wing tips, which is the approach area in front of the end
                                ' section.
                                Dim path2 As New Path      'Draw headwall
                                sData = ""
                                path2.Name = "Junct" & Format(L, "000")
                                s = "Headwall - " & GetHeadwallEdge(InlEdge(L))
                                path2.ToolTip = s
                                path2.Cursor = Input.Cursors.Hand
                                path2.StrokeThickness = 1
                                ' With current results and channel flow QCh(L) > 0 the approach
                                ' area shows HGLBrush at half opacity. Otherwise it gets a
                                ' reversed gray gradient at full opacity.
                                If ResultsAreCurrent And QCh(L) > 0 Then  'HGL
                                    path2.Stroke = HGLBrush
                                    path2.Fill = HGLBrush
                                    path2.Opacity = 0.5
                                Else
                                    path2.Stroke = Brushes.DarkGray
                                    ' Assigning a new gradient to DepBBrush does not change path1,
                                    ' which already holds a reference to the brush object taken at
                                    ' creation.
                                    DepBBrush = New LinearGradientBrush(Colors.LightGray, Colors.WhiteSmoke, 0)
                                    path2.Fill = DepBBrush
                                    path2.Opacity = 1
                                End If

                                ' The fill runs from the upper inner return at (+Shft, +DL/2 -
                                ' 0.383 × Shft) to the upper wing tip, across to the lower wing
                                ' tip, and back to the lower inner return.
                                CurrentX = XCanvas(ReachEndXs(L) + Shft)
                                CurrentY = YCanvas(Ycrd(L) + DL * 0.5 - Shft * Math.Sin(22.5 * Math.PI / 180))
                                EndX = XCanvas(ReachEndXs(L) + W2 * Math.Cos(45 * Math.PI / 180) + Shft * Math.Cos(45 * Math.PI / 180))
                                EndY = YCanvas(Ycrd(L) + DL * 0.5 + W2 * Math.Sin(45 * Math.PI / 180) - Shft * Math.Sin(45 * Math.PI / 180))
                                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                EndX = XCanvas(ReachEndXs(L) + W2 * Math.Cos(45 * Math.PI / 180) + Shft * Math.Cos(45 * Math.PI / 180))
                                EndY = YCanvas(Ycrd(L) - DL * 0.5 - W2 * Math.Sin(45 * Math.PI / 180) + Shft * Math.Sin(45 * Math.PI / 180))
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                EndX = XCanvas(ReachEndXs(L) + Shft)
                                EndY = YCanvas(Ycrd(L) - DL * 0.5 + Shft * Math.Sin(22.5 * Math.PI / 180))
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                CurrentX = XCanvas(ReachEndXs(L) + Shft)
                                CurrentY = YCanvas(Ycrd(L) + DL * 0.5 - Shft * Math.Sin(22.5 * Math.PI / 180))
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                path2.Data = Media.Geometry.Parse(sData)
                                LR = New RotateTransform
                                LR.CenterX = XCanvas(ReachEndXs(L))
                                LR.CenterY = YCanvas(Ycrd(L))
                                LR.Angle = Bre
                                path2.RenderTransform = LR
                                ' InlEdge 0 with stale results builds path2 but leaves it off the
                                ' canvas, so only the flared outline shows.
                                If InlEdge(L) > 0 Or ResultsAreCurrent Then
                                    Canvas1.Children.Add(path2)
                                End If
                            End If

                            ' path1 goes on after path2 so the wing outline stays visible above
                            ' the approach fill.
                            Canvas1.Children.Add(path1)
                            ' The offset is the wing reach. Example: W2 6 and Shft 0.5 give (6
                            ' + 0.5) × 0.7071 ≈ 4.6.
                            DaOffset(L) = W2 * Math.Cos(45 * Math.PI / 180) + Shft * Math.Cos(45 * Math.PI / 180)

                            ' When W2 is nonzero the culvert search above found nothing, so Bre
                            ' has kept its starting value Bearing(L). This weir therefore turns
                            ' the same way as the weirs drawn with Bearing(L).
                            If WeirOvertop(L) = 1 And WeirLen(L) > 0 Then
                                Dim path3 As New Path
                                sData = ""
                                path3.Stroke = Brushes.DarkGray
                                path3.Fill = Brushes.LightGray
                                path3.StrokeThickness = 2
                                path3.Opacity = 0.6
                                path3.Name = "Weir" & Format(L, "000")
                                path3.ToolTip = "Overtopping Weir"
                                path3.Cursor = Input.Cursors.Hand
                                sData = ""
                                CurrentX = XCanvas(ReachStartXs(L))
                                CurrentY = YCanvas(YcrdD(L) + WeirLen(L) * 0.5 + Shft)
                                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                EndX = XCanvas(ReachStartXs(L) + ReachLengths(L) + Shft * 0)
                                EndY = CurrentY
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                EndY = YCanvas(YcrdD(L) - WeirLen(L) * 0.5 - Shft)
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                EndX = CurrentX
                                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                LR = New RotateTransform
                                LR.CenterX = XCanvas(ReachStartXs(L))
                                LR.CenterY = YCanvas(YcrdD(L))
                                LR.Angle = Bre
                                path3.RenderTransform = LR
                                path3.Data = Media.Geometry.Parse(sData)
                                Canvas1.Children.Add(path3)
                                ' Like the plate branch, the weir pushes the offset out by 2 ×
                                ' Shft. Example: a wing reach of 4.6 with Shft 0.5 becomes 5.6.
                                DaOffset(L) += Shft * 2

                                If ResultsAreCurrent And Qby(L) > 0 Then
                                    Dim WtrW As Single = WeirLen(L)
                                    For LN As Integer = L + 1 To Max    'Look for PIPE join
                                        If LType(LN) = 3 And DnsLn(LN) = L Then
                                            WtrW = PSpan(LN) + InSx(LN) * DepD(LN) * 2
                                            Exit For
                                        End If
                                    Next
                                    If WtrW > WeirLen(L) Then WtrW = WeirLen(L)
                                    path3 = New Path
                                    sData = ""
                                    path3.Stroke = HGLBrush
                                    path3.StrokeThickness = 0
                                    path3.Fill = HGLBrush
                                    path3.Opacity = 0.5
                                    path3.Name = "WeirWtr" & Format(L, "000")
                                    path3.ToolTip = "Overtopping Weir Flow"
                                    path3.Cursor = Input.Cursors.Hand
                                    CurrentX = XCanvas(ReachStartXs(L))
                                    CurrentY = YCanvas(YcrdD(L) + WeirLen(L) * 0.5)
                                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                    EndX = XCanvas(ReachStartXs(L) + ReachLengths(L))
                                    EndY = CurrentY
                                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)   'TR
                                    ' The water here juts out only one Shft past the reach end,
                                    ' plus one pixel, where the plate branch uses 2 × Shft.
                                    EndX = XCanvas(ReachStartXs(L) + ReachLengths(L) + Shft * 1) + 1  '+1 gives a continuous line
                                    EndY = YCanvas(YcrdD(L) + WtrW * 0.5)
                                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                    EndY = YCanvas(YcrdD(L) - WtrW * 0.5)
                                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                    EndX = XCanvas(ReachStartXs(L) + ReachLengths(L))
                                    EndY = YCanvas(YcrdD(L) - WeirLen(L) * 0.5)
                                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                    EndX = CurrentX
                                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                                    sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                    path3.Data = Media.Geometry.Parse(sData)

                                    LR = New RotateTransform
                                    LR.CenterX = XCanvas(ReachStartXs(L))
                                    LR.CenterY = YCanvas(YcrdD(L))
                                    LR.Angle = Bearing(L)
                                    path3.RenderTransform = LR
                                    Canvas1.Children.Add(path3)
                                End If

                            End If
                        End If
                End Select
        End Select

        ' An outfall marker is drawn only for a line with no downstream line, and not while
        ' ImMoving is set.
        If DnsLn(L) = 0 And Not ImMoving Then    'Isolated outfall
            ' DL is local to the outfall block. It is the approach half-width for headwall and
            ' apron outfalls and feeds the 5-pixel clamp.
            Dim DL As Single
            ' OutFallType 0 to 4 draw free, headwall, round, rectangular and apron outfalls. Any
            ' other value draws nothing and leaves DW as it was.
            Select Case OutFallType(L)
                Case 0  'free
                    ' The free outfall dot appears only for LType 3 with ShowSurface off. It
                    ' is a third of the top width, or the MnPS-based width when that is 0.
                    If LType(L) = 3 And Not ShowSurface Then   'Only shown in GIS modes
                        ' Example: PSpan 3, InSx 2 and PRise 1 give a top width of 7, and a dot
                        ' about 2.33 across.
                        DW = PSpan(L) + 2 * InSx(L) * PRise(L)
                        If DW = 0 Then
                            ' Doubling and then halving leaves the dot at MnPS / InchesPerFt.
                            DW = MnPS * 2 / InchesPerFt
                            DW = DW * 0.5
                        Else
                            DW = DW * 0.333
                        End If
                        Dim Ell2 As New Ellipse
                        Ell2.Stroke = Brushes.Red
                        Ell2.StrokeThickness = 1
                        Ell2.Fill = Brushes.YellowGreen
                        Ell2.Cursor = Input.Cursors.Cross
                        Ell2.Name = "Outfall" & Format(L, "000")
                        Ell2.ToolTip = "Outfall. Drag to move." & vbCr & "Unlock Junctions & Line Angles to move entire system."
                        ' Outfall shapes centre on the reach start at ReachStartXs and YcrdD,
                        ' where junction shapes use the reach end at ReachEndXs and Ycrd.
                        CurrentX = XCanvas(ReachStartXs(L) - DW * 0.5)
                        EndX = XCanvas(ReachStartXs(L) + DW * 0.5)
                        CurrentY = YCanvas(YcrdD(L) + DW * 0.5)
                        EndY = YCanvas(YcrdD(L) - DW * 0.5)
                        Ell2.Height = Math.Abs(EndY - CurrentY)
                        Ell2.Width = Ell2.Height
                        Canvas.SetLeft(Ell2, CurrentX)
                        Canvas.SetTop(Ell2, CurrentY)
                        Canvas1.Children.Add(Ell2)   'top left location

                        ' DW is reset to PipeSpan in both branches, so the flow arrow offset
                        ' does not depend on the dot size.
                        DL = PipeSpan
                        DW = DL * 1 'half approach width
                    Else
                        ' For other line types, or with ShowSurface on, no dot is drawn. Only DL
                        ' and DW are set for the flow arrow.
                        DL = PipeSpan
                        DW = DL * 1 'half approach width
                    End If

                Case 1  'headwall
                    ' The wall thickness is fixed at 0.5 × SiFeetFactor. The wings are 1.5 ×
                    ' DL, which is clamped to the 5-pixel minimum.
                    Dim FW1 As Single = 0.5 * SiFeetFactor    'HW width
                    DL = PipeSpan
                    ' The clamp applies only to the approach half-width DL. The wall thickness FW1
                    ' stays fixed at 0.5 × SiFeetFactor at any zoom.
                    If DL * Canvas1.Width / (xMax - xMin) < c * 0.5 Then
                        DL = c * (xMax - xMin) / Canvas1.Width * 0.5
                    End If
                    ' Example: DL 3 gives wings 4.5 long, whose tips reach about 3.18 out and 6.18
                    ' to the side.
                    DW = DL * 1.5
                    DepBBrush = New LinearGradientBrush(Colors.WhiteSmoke, Colors.LightGray, 0)
                    Dim path1 As New Path
                    sData = ""
                    path1.Stroke = Brushes.DarkGray
                    path1.Fill = DepBBrush
                    path1.StrokeThickness = 1
                    path1.Name = "Outfall" & Format(L, "000")
                    path1.ToolTip = "Outfall. Drag to move." & vbCr & "Unlock Junctions & Line Angles to move entire system."
                    path1.Cursor = Input.Cursors.Cross
                    ' The outline mirrors the flared end section, but opens ±DL rather than ±DL/2
                    ' and uses FW1 in place of Shft. It runs from the reach start up DL, out along
                    ' each wing and back.
                    CurrentX = XCanvas(ReachStartXs(L))
                    CurrentY = YCanvas(YcrdD(L))
                    EndX = XCanvas(ReachStartXs(L))
                    EndY = YCanvas(YcrdD(L) + DL)
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas(ReachStartXs(L) + DW * Math.Cos(45 * Math.PI / 180))  'Half wing wid
                    EndY = YCanvas(YcrdD(L) + DL + DW * Math.Sin(45 * Math.PI / 180))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas(ReachStartXs(L) + DW * Math.Cos(45 * Math.PI / 180) + FW1 * Math.Cos(45 * Math.PI / 180))
                    EndY = YCanvas(YcrdD(L) + DL + DW * Math.Sin(45 * Math.PI / 180) - FW1 * Math.Sin(45 * Math.PI / 180))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas(ReachStartXs(L) + FW1)
                    EndY = YCanvas(YcrdD(L) + DL - FW1 * Math.Sin(22.5 * Math.PI / 180))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndY = YCanvas(YcrdD(L) - DL + FW1 * Math.Sin(22.5 * Math.PI / 180))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas(ReachStartXs(L) + DW * Math.Cos(45 * Math.PI / 180) + FW1 * Math.Cos(45 * Math.PI / 180))
                    EndY = YCanvas(YcrdD(L) - DL - DW * Math.Sin(45 * Math.PI / 180) + FW1 * Math.Sin(45 * Math.PI / 180))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas(ReachStartXs(L) + DW * Math.Cos(45 * Math.PI / 180))
                    EndY = YCanvas(YcrdD(L) - DL - DW * Math.Sin(45 * Math.PI / 180))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas(ReachStartXs(L))
                    EndY = YCanvas(YcrdD(L) - DL)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas(ReachStartXs(L))
                    EndY = YCanvas(YcrdD(L))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    path1.Data = Media.Geometry.Parse(sData)
                    LR = New RotateTransform
                    LR.CenterX = XCanvas(ReachStartXs(L))
                    LR.CenterY = YCanvas(YcrdD(L))
                    ' The extra 180° turns the wings to face away from the line, out of the
                    ' outfall.
                    LR.Angle = Bearing(L) + 180     '180 degrees out
                    path1.RenderTransform = LR
                    Dim path2 As New Path
                    sData = ""
                    path2.Stroke = Brushes.DarkGray
                    path2.Name = "Outfall" & Format(L, "000")
                    path2.ToolTip = "Outfall. Drag to move." & vbCr & "Unlock Junctions & Line Angles to move entire system."
                    path2.Cursor = Input.Cursors.Cross
                    DepBBrush = New LinearGradientBrush(Colors.LightGray, Colors.WhiteSmoke, 0)
                    path2.Fill = DepBBrush
                    path2.StrokeThickness = 1
                    ' path2 fills between the inner returns and the wing tips, as the end-section
                    ' approach fill does. Its reversed gradient comes from the DepBBrush
                    ' assignment just above.
                    CurrentX = XCanvas(ReachStartXs(L) + FW1)
                    CurrentY = YCanvas(YcrdD(L) + DL - FW1 * Math.Sin(22.5 * Math.PI / 180))
                    EndX = XCanvas(ReachStartXs(L) + DW * Math.Cos(45 * Math.PI / 180) + FW1 * Math.Cos(45 * Math.PI / 180))
                    EndY = YCanvas(YcrdD(L) + DL + DW * Math.Sin(45 * Math.PI / 180) - FW1 * Math.Sin(45 * Math.PI / 180))
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas(ReachStartXs(L) + DW * Math.Cos(45 * Math.PI / 180) + FW1 * Math.Cos(45 * Math.PI / 180))
                    EndY = YCanvas(YcrdD(L) - DL - DW * Math.Sin(45 * Math.PI / 180) + FW1 * Math.Sin(45 * Math.PI / 180))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas(ReachStartXs(L) + FW1)
                    EndY = YCanvas(YcrdD(L) - DL + FW1 * Math.Sin(22.5 * Math.PI / 180))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    CurrentX = XCanvas(ReachStartXs(L) + FW1)
                    CurrentY = YCanvas(YcrdD(L) + DL - FW1 * Math.Sin(22.5 * Math.PI / 180))
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    path2.Data = Media.Geometry.Parse(sData)
                    LR = New RotateTransform
                    LR.CenterX = XCanvas(ReachStartXs(L))
                    LR.CenterY = YCanvas(YcrdD(L))
                    LR.Angle = Bearing(L) + 180
                    path2.RenderTransform = LR
                    ' LType 3 outfalls build these shapes but never add them. path2 goes first
                    ' so path1's outline draws over it.
                    If LType(L) <> 3 Then
                        Canvas1.Children.Add(path2)
                        Canvas1.Children.Add(path1)
                    End If
                    ' The water wedge needs only current results, not a flow value, so any current
                    ' run shows it. LType 3 outfalls still skip it below.
                    If ResultsAreCurrent Then      'HGL
                        path2 = New Path
                        path2.Stroke = HGLBrush
                        path2.StrokeThickness = 0
                        path2.Fill = HGLBrush
                        path2.Opacity = 1
                        path2.Name = "Outfall" & Format(L, "000")
                        path2.ToolTip = "Riprap Apron. Drag to move." & vbCr & "Unlock Junctions & Line Angles to move entire system."
                        path2.Cursor = Input.Cursors.Cross
                        sData = ""
                        ' The wedge starts at ±PipeSpan/2 at the wall face and ends at the
                        ' wing-tip X. Example: PipeSpan 3, DW 4.5 and FW1 0.5 widen it from ±1.5
                        ' to about ±3.19.
                        CurrentX = XCanvas(ReachStartXs(L) + FW1)
                        CurrentY = YCanvas(YcrdD(L) + PipeSpan * 0.5)
                        EndX = XCanvas(ReachStartXs(L) + DW * Math.Cos(45 * Math.PI / 180) + FW1 * Math.Cos(45 * Math.PI / 180))
                        ' The water wedge spreads at 25° across while advancing at 45° along,
                        ' so it stays inside the wings.
                        EndY = YCanvas(YcrdD(L) + PipeSpan * 0.5 + DW * Math.Sin(25 * Math.PI / 180) - FW1 * Math.Sin(25 * Math.PI / 180))
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)      'TL
                        EndX = XCanvas(ReachStartXs(L) + DW * Math.Cos(45 * Math.PI / 180) + FW1 * Math.Cos(45 * Math.PI / 180))
                        EndY = YCanvas(YcrdD(L) - PipeSpan * 0.5 - DW * Math.Sin(25 * Math.PI / 180) + FW1 * Math.Sin(25 * Math.PI / 180))
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        EndX = XCanvas(ReachStartXs(L) + FW1)
                        EndY = YCanvas(YcrdD(L) - PipeSpan * 0.5)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        path2.Data = Media.Geometry.Parse(sData)
                        LR = New RotateTransform
                        LR.CenterX = XCanvas(ReachStartXs(L))
                        LR.CenterY = YCanvas(YcrdD(L))
                        LR.Angle = Bearing(L) + 180
                        path2.RenderTransform = LR
                        If LType(L) <> 3 Then Canvas1.Children.Add(path2)
                    End If

                Case 2  'Round
                    Dim D1 As Single = 0       'Pipe diameter
                    ' D1 starts at PipeSpan, but every branch of the tables below replaces it, so
                    ' the span only matters through the band it falls in.
                    If PipeSpan > D1 Then D1 = PipeSpan      'Shape larger than pipe
                    If GoMetric Then
                        ' The outfall size comes from the same span bands as manholes. The top
                        ' band is a fixed 4 (metric) or 12 rather than 1.5 × span.
                        Select Case PipeSpan
                            Case Is <= 0.525
                                D1 = 1.235
                            Case Is <= 0.75
                                D1 = 1.52
                            Case Is <= 1.05
                                D1 = 1.83
                            Case Is <= 1.35
                                D1 = 2.1
                            Case Is <= 1.8
                                D1 = 2.45
                            Case Is <= 2.1
                                D1 = 3
                            Case Is <= 2.4
                                D1 = 3.65
                            Case Else
                                D1 = 4
                        End Select  'arbitrary
                    Else
                        ' Example: a 2.5 ft span is at most 36/12 = 3 and gives a round outfall 6
                        ' across.
                        Select Case PipeSpan
                            Case Is <= 15 / InchesPerFt
                                D1 = 4
                            Case Is <= 24 / InchesPerFt
                                D1 = 5
                            Case Is <= 36 / InchesPerFt
                                D1 = 6
                            Case Is <= 48 / InchesPerFt
                                D1 = 7
                            Case Is <= 60 / InchesPerFt
                                D1 = 8
                            Case Is <= 90 / InchesPerFt
                                D1 = 10
                            Case Else
                                D1 = 12
                        End Select
                    End If
                    ' The round outfall takes the full 10-pixel minimum, where its approach width
                    ' DL below uses half of that.
                    If D1 * Canvas1.Width / (xMax - xMin) < c Then D1 = c * (xMax - xMin) / Canvas1.Width
                    Dim Fig1 As New Ellipse
                    Fig1.Stroke = Brushes.DimGray
                    Fig1.StrokeThickness = 2
                    ' LineDashArray gives the outline a dashed stroke, which sets round and
                    ' rectangular outfalls apart from solid junction symbols.
                    Fig1.StrokeDashArray = LineDashArray
                    Fig1.Fill = Brushes.White
                    Fig1.Cursor = Input.Cursors.Cross
                    Fig1.Name = "Outfall" & Format(L, "000")
                    Fig1.ToolTip = "Outfall. Drag to move." & vbCr & "Unlock Junctions & Line Angles to move entire system."
                    ' The circle spans ±D1/2 about the reach start, so D1 is its diameter.
                    CurrentX = XCanvas(ReachStartXs(L) - D1 * 0.5)
                    EndX = XCanvas(ReachStartXs(L) + D1 * 0.5)
                    CurrentY = YCanvas(YcrdD(L) + D1 * 0.5)
                    EndY = YCanvas(YcrdD(L) - D1 * 0.5)
                    LL = EndX - CurrentX
                    LM = Math.Abs(EndY - CurrentY)
                    Fig1.Height = LM
                    Fig1.Width = LM
                    Canvas.SetLeft(Fig1, CurrentX)
                    Canvas.SetTop(Fig1, CurrentY)
                    Canvas1.Children.Add(Fig1)
                    Dim L2 As Single = 0.5 * SiFeetFactor 'Approach wall width
                    DL = PipeSpan
                    If DL * Canvas1.Width / (xMax - xMin) < c * 0.5 Then
                        DL = c * (xMax - xMin) / Canvas1.Width * 0.5
                    End If
                    ' DW is half the outfall diameter and sets how far behind the outfall the
                    ' flow arrow starts.
                    DW = D1 * 0.5 'half approach width

                ' The rectangle is drawn ±D1, so its side is 2 × PipeSpan after the 10-pixel
                ' clamp.
                Case 3  'Rectangular
                    ' The rectangular outfall has no size table. It uses PipeSpan directly,
                    ' clamped to 10 pixels.
                    Dim D1 As Single = 0       'Pipe diameter
                    If PipeSpan > D1 Then D1 = PipeSpan      'Shape larger than pipe
                    Dim Fig1 As New Rectangle
                    If D1 * Canvas1.Width / (xMax - xMin) < c Then D1 = c * (xMax - xMin) / Canvas1.Width
                    Fig1.Stroke = Brushes.DimGray
                    Fig1.Fill = Brushes.White
                    Fig1.StrokeThickness = 2
                    Fig1.StrokeDashArray = LineDashArray
                    Fig1.Cursor = Input.Cursors.Cross
                    Fig1.Name = "Outfall" & Format(L, "000")
                    Fig1.ToolTip = "Outfall. Drag to move." & vbCr & "Unlock Junctions & Line Angles to move entire system."
                    CurrentX = XCanvas(ReachStartXs(L) - D1 * 1)
                    EndX = XCanvas(ReachStartXs(L) + D1 * 1)
                    CurrentY = YCanvas(YcrdD(L) + D1 * 1)
                    EndY = YCanvas(YcrdD(L) - D1 * 1)
                    LL = EndX - CurrentX
                    LM = Math.Abs(CurrentY - EndY)
                    Fig1.Height = LM
                    Fig1.Width = LL
                    Canvas.SetLeft(Fig1, CurrentX)
                    Canvas.SetTop(Fig1, CurrentY)
                    Canvas1.Children.Add(Fig1)
                    Fig1.RenderTransformOrigin = New Point(0.5, 0.5)
                    ' Like the rectangular manhole, this rotation reads Bearing at CursorX and
                    ' turns about the shape's own centre.
                    Fig1.RenderTransform = New Windows.Media.RotateTransform(Bearing(CursorX))
                    Dim L2 As Single = 0.5 * SiFeetFactor 'Approach wall width
                    DL = PipeSpan
                    If DL * Canvas1.Width / (xMax - xMin) < c * 0.5 Then
                        DL = c * (xMax - xMin) / Canvas1.Width * 0.5
                    End If
                    ' DW equals D1 here, twice the half-diameter used for the round outfall, so
                    ' the arrow starts 2 × D1 × cos 45° back.
                    DW = D1 * 1 'half approach width

                Case 4  'Scour apron
                    DL = PipeSpan
                    If DL * Canvas1.Width / (xMax - xMin) < c * 0.5 Then
                        DL = c * (xMax - xMin) / Canvas1.Width * 0.5
                    End If
                    'scour apron lengh and width
                    If ScourApronL(L) > 0 And ResultsAreCurrent Then
                        DW = ScourApronL(L)
                    Else
                        DW = 8 * SiFeetFactor
                    End If

                    DepBBrush = New LinearGradientBrush(Colors.WhiteSmoke, Colors.LightGray, 0)
                    Dim L3 As Single
                    If ScourApronW(L) > 0 And ResultsAreCurrent Then
                        L3 = ScourApronW(L)
                    Else
                        L3 = DL + 0.67 * DW
                    End If

                    Dim path1 As New Path    'ScourApron
                    sData = ""
                    path1.Stroke = Brushes.DarkGray
                    path1.Name = "Outfall" & Format(L, "000")
                    path1.ToolTip = "Riprap Apron. Drag to move." & vbCr & "Unlock Junctions & Line Angles to move entire system."
                    path1.Cursor = Input.Cursors.Cross
                    ' The gradient is reassigned just before the fill, so the apron always shows
                    ' LightGray fading to WhiteSmoke, whatever DepBBrush held before.
                    DepBBrush = New LinearGradientBrush(Colors.LightGray, Colors.WhiteSmoke, 0)
                    path1.Fill = DepBBrush
                    path1.StrokeThickness = 1
                    ' The apron runs from ±DL at the reach start out to DW, before the 180° turn
                    ' flips it away from the line.
                    CurrentX = XCanvas(ReachStartXs(L))
                    CurrentY = YCanvas(YcrdD(L) + DL)
                    EndX = XCanvas(ReachStartXs(L) + DW)
                    ' The apron flares from ±DL at the outfall to ±(DL + 0.67 × DW × 0.25) at
                    ' DW out. Example: DL 3 and DW 8 give ±4.34.
                    EndY = YCanvas(YcrdD(L) + DL + 0.67 * DW * 0.25)
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)      'Top
                    EndX = XCanvas(ReachStartXs(L) + DW)
                    EndY = YCanvas(YcrdD(L) - DL - 0.67 * DW * 0.25)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas(ReachStartXs(L))
                    EndY = YCanvas(YcrdD(L) - DL)
                    sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    path1.Data = Media.Geometry.Parse(sData)
                    LR = New RotateTransform
                    LR.CenterX = XCanvas(ReachStartXs(L))
                    LR.CenterY = YCanvas(YcrdD(L))
                    LR.Angle = Bearing(L) + 180     '180 degrees out
                    path1.RenderTransform = LR
                    ' LType 3 outfalls build the apron but never add it, the same rule the
                    ' headwall outfall follows.
                    If LType(L) <> 3 Then Canvas1.Children.Add(path1)

                    ' The apron water, like the headwall wedge, needs only current results. It
                    ' draws at 0.6 opacity over the apron.
                    If ResultsAreCurrent Then      'HGL
                        path1 = New Path
                        path1.Stroke = HGLBrush
                        path1.StrokeThickness = 0
                        path1.Fill = HGLBrush
                        path1.Opacity = 0.6
                        path1.Name = "Outfall" & Format(L, "000")
                        path1.ToolTip = "Riprap Apron. Drag to move." & vbCr & "Unlock Junctions & Line Angles to move entire system."
                        path1.Cursor = Input.Cursors.Cross
                        sData = ""
                        CurrentX = XCanvas(ReachStartXs(L))
                        CurrentY = YCanvas(YcrdD(L) + PipeSpan * 0.5)
                        EndX = XCanvas(ReachStartXs(L) + DW)
                        ' The water starts at the pipe half-span and flares at 0.15 rather
                        ' than 0.25, so it stays inside the apron.
                        EndY = YCanvas(YcrdD(L) + DL + 0.67 * DW * 0.15)
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)      'TL
                        EndX = XCanvas(ReachStartXs(L) + DW)
                        ' Example: DL 3 and DW 8 put the water edge at about ±3.80, inside the
                        ' apron's ±4.34.
                        EndY = YCanvas(YcrdD(L) - DL - 0.67 * DW * 0.15)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        EndX = XCanvas(ReachStartXs(L))
                        EndY = YCanvas(YcrdD(L) - PipeSpan * 0.5)
                        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        path1.Data = Media.Geometry.Parse(sData)
                        LR = New RotateTransform
                        LR.CenterX = XCanvas(ReachStartXs(L))
                        LR.CenterY = YCanvas(YcrdD(L))
                        LR.Angle = Bearing(L) + 180
                        path1.RenderTransform = LR
                        If LType(L) <> 3 Then Canvas1.Children.Add(path1)
                    End If
            End Select

            ' The test uses the CursorX entry, not L. The arrow appears only when that line
            ' has no downstream line and QOutLineNo is 0.
            If DnsLn(CursorX) = 0 And QOutLineNo(CursorX) = 0 Then  'Attach it to a flow arrow
                ' W is three times the combined span. Example: PipeSpan 6 gives 18 before the
                ' 15-pixel minimum.
                Dim W As Single = PipeSpan * 3  'Will vary with pipespan
                ' The arrow is 3 × PipeSpan long with a 15-pixel minimum, and starts 2 × DW ×
                ' cos 45° behind the outfall.
                If W * Canvas1.Width / (xMax - xMin) < 15 Then W = 15 * (xMax - xMin) / Canvas1.Width
                Dim PathAr As New Path
                PathAr.Name = "WtrArrow" & Format(L, "000")
                sData = ""
                ' A current run draws the arrow in HGLBrush at 0.5 opacity. Otherwise it is
                ' LightBlue at 0.8.
                If ResultsAreCurrent Then
                    PathAr.Stroke = HGLBrush
                    PathAr.Opacity = 0.5
                Else
                    PathAr.Stroke = Brushes.LightBlue
                    PathAr.Opacity = 0.8
                End If
                ' The stroke is half of one barrel's span in pixels, with a 5-pixel minimum.
                ' Example: PipeSpan 6, 2 barrels and 2 px/unit give 3, raised to 5.
                PathAr.StrokeThickness = PipeSpan / BaseNodeCount(L) * 0.5 * Canvas1.Width / (xMax - xMin)
                If PathAr.StrokeThickness < 5 Then PathAr.StrokeThickness = 5
                ' The arrow lies at negative X from the reach start. Rotated by Bearing(L), that
                ' is the same side the +180° outfall shapes face. Example: DW 3 and W 18 run it
                ' from about 4.24 to 16.97 behind.
                CurrentX = XCanvas(ReachStartXs(L) - DW * 2 * Math.Cos(45 * Math.PI / 180))
                CurrentY = YCanvas(YcrdD(L))
                EndX = XCanvas(ReachStartXs(L) - W * 1 * Math.Cos(45 * Math.PI / 180) - DW * 2 * Math.Cos(45 * Math.PI / 180))
                EndY = CurrentY
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                ' DrawLineArrow receives the unrotated canvas end points. The rotation set on
                ' PathAr below is not passed to it.
                DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
                LR = New RotateTransform
                LR.CenterX = XCanvas(ReachStartXs(L))
                LR.CenterY = YCanvas(YcrdD(L))
                LR.Angle = Bearing(L)
                PathAr.RenderTransform = LR
                PathAr.Data = Media.Geometry.Parse(sData)
                ' The arrow is added last, so it draws over every outfall shape at this node.
                Canvas1.Children.Add(PathAr)
            End If
        End If
    End Sub
End Class
