' Draws the current riser's hydraulic grade line (index Rno) onto the SchematicDiagram canvas as
' WPF Path shapes. DrawRiserHG chooses a shape from three things: the storage type, the riser
' shape, and the first outlet whose weir or culvert data qualify. It builds path-markup text in
' sData and passes that text to Geometry.Parse. World elevations and offsets are mapped to canvas
' units by XCanvas and YCanvas. PlotElev and RiserElev must be set before the call, since every
' curve and line runs between or along them.
Imports System.Globalization
Imports System.Windows.Media.Animation
Imports System.Security
Imports System.Security.Permissions
Imports System.Deployment.Application
Imports System.Windows.Threading
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Elevation where each grade curve starts and where the horizontal plot-elevation lines sit;
    ''' DrawRiserHG only reads it.
    ''' </summary>
    Private PlotElev As Single
    ''' <summary>
    ''' Elevation at which every curve ends and the fallback flat line is drawn; DrawRiserHG only
    ''' reads it.
    ''' </summary>
    Private RiserElev As Single

    ''' <summary>
    ''' adj shifts every x value sideways, and wallthick extends the Circular/Box curves leftward
    ''' past the riser edge; each call adds one or two new paths to SchematicDiagram without
    ''' removing earlier ones.
    ''' </summary>
    Public Sub DrawRiserHG(adj As Single, wallthick As Single)

        ' This subroutine draws the riser hydraulic grade line (HGL)
        ' This is adjusted side-to-side based on the adj parameter
        Dim RiserX(1) As Single, RiserY(1) As Single, i1 As Integer, p As Path, gr As SolidColorBrush
        ' PInner1 and PInner2 are the y values of the two Bézier control points and PWall1/PWall2
        ' the x of the first; YPT, whatever its name, is passed to XCanvas as the x of the second
        ' control point.
        Dim PInner1 As Single, PInner2 As Single, PWall1 As Single, PWall2 As Single, YPT As Single

        ' One brush is shared by every path drawn in this call.
        gr = New SolidColorBrush(Color.FromRgb(32, 170, 190))

        ' Riser data      
        RiserX(0) = -RiserWid * 0.5
        ' Fallback segment: the riser width centred on 0 at RiserElev, with adj added only when it
        ' is drawn.
        RiserY(0) = RiserElev
        RiserX(1) = RiserX(0) + RiserWid
        RiserY(1) = RiserY(0)

        ' Outlets are scanned in index order; the first one that meets a branch's conditions
        ' writes sData, and Exit For stops the scan.
        If StorageType(2, Rno) = False Then           ' Hydraulic structure
            Dim DrawnGen As Boolean
            DrawnGen = False
            p = New Path
            Dim npts As Integer = 1
            ' sData is a shared field, so it is cleared first to keep markup from an earlier
            ' drawing out of this path.
            sData = ""

            p.Stroke = gr
            p.StrokeThickness = 3
            p.Opacity = 0.7

            For i1 = 1 To MaxOutlets
                Select Case RiserShape(Rno)
                    Case "Sloped"
                        ' Sloped risers consider only outlet 1, and only when WSEL lies below
                        ' PlotElev while WSELUp lies above it.
                        If SideView = True And i1 = 1 And WSM(1, Rno) = True And WSEL(1, Rno) > 0 And ActiveWeir(1, Rno) = True And WSEL(1, Rno) < PlotElev And WSEL(1, Rno) < WSELUp(1, Rno) And WSELUp(1, Rno) > PlotElev Then
                            ' draw full conduit
                            Dim FullWid, YPerpen, XPerpen, XMajor2 As Single
                            FullWid = RiserWid
                            YPerpen = (WSELUp(1, Rno) - WSEL(1, Rno))
                            XPerpen = PlotElev - WSEL(1, Rno)
                            ' XMajor2 scales the riser width by where PlotElev falls between WSEL
                            ' and WSELUp: width 4, WSEL 100, WSELUp 110, PlotElev 105 gives 5*4/10
                            ' = 2, so X1 = adj.
                            XMajor2 = XPerpen * FullWid / YPerpen
                            Y1 = PlotElev
                            X1 = -RiserWid * 0.5 + adj + XMajor2
                            PInner1 = Y1
                            Y2 = RiserElev
                            PInner2 = Y2
                            ' The control point sits halfway across the width left over after
                            ' XMajor2; in the example above that is adj + 1.
                            PWall1 = X1 + (FullWid - XMajor2) * 0.5
                            YPT = PWall1

                            X2 = 0 + RiserWid * 0.5 + adj

                            ' InvariantCulture keeps the decimal point a period, because commas
                            ' separate the numbers in path markup; the L repeats the M point, so
                            ' only the C curve shows. Endpoints get the +1.5 canvas offset,
                            ' control points do not.
                            sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) + 1.5, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) + 1.5, CultureInfo.InvariantCulture)
                            ' Cubic Bézier: control points (PWall1, PlotElev) and (YPT,
                            ' RiserElev), ending at the right riser edge on RiserElev.
                            sData = sData & " C " & Convert.ToString(XCanvas(PWall1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(PInner1), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvas(YPT), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(PInner2), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2) + 1.5, CultureInfo.InvariantCulture)
                            DrawnGen = True
                            Exit For
                        End If
                    Case "Circular", "Box"
                        ' Circular/Box weir case skips outlet 1 and needs this outlet's WSEL below
                        ' both PlotElev and outlet 1's WSEL.
                        If SideView = True And i1 > 1 And WSM(i1, Rno) = True And WSEL(i1, Rno) > 0 And ActiveWeir(i1, Rno) = True And WSEL(i1, Rno) < PlotElev And WSEL(i1, Rno) < WSEL(1, Rno) Then
                            ' draw full conduit
                            Y1 = PlotElev
                            ' Starting one wall thickness left of the riser adds a short flat run
                            ' through the wall. With width 4, wall 0.5 and adj 0, the run goes
                            ' from -2.5 to -2, the control x is 0 and the curve ends at 2.
                            X1 = -RiserWid * 0.5 + adj - wallthick
                            PInner1 = Y1
                            Y2 = RiserElev
                            PInner2 = Y2
                            PWall2 = X1 + wallthick + RiserWid * 0.5
                            YPT = PWall2

                            X2 = 0 + RiserWid * 0.5 + adj

                            sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) + 1.5, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(XCanvas(X1 + wallthick), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) + 1.5, CultureInfo.InvariantCulture)
                            sData = sData & " C " & Convert.ToString(XCanvas(PWall2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(PInner1), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvas(YPT), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(PInner2), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2) + 1.5, CultureInfo.InvariantCulture)
                            DrawnGen = True
                            Exit For
                        ElseIf SideView = True And i1 > 1 And CSM(i1, Rno) = True And CSI(i1, Rno) > 0 And ActiveCulv(i1, Rno) = True And CSI(i1, Rno) < PlotElev Then
                            ' draw full conduit
                            Y1 = PlotElev
                            ' The culvert top is CSI plus CSR converted by InchesPerFt. With CSI
                            ' 100, CSR 24 and InchesPerFt 12 the top is 102. The outlet is skipped
                            ' if both PlotElev and RiserElev are above 102; otherwise a PlotElev
                            ' of 105 is clamped down to 102.
                            If Y1 > CSI(i1, Rno) + CSR(i1, Rno) / InchesPerFt And RiserElev > CSI(i1, Rno) + CSR(i1, Rno) / InchesPerFt Then Continue For
                            If Y1 > CSI(i1, Rno) + CSR(i1, Rno) / InchesPerFt Then Y1 = CSI(i1, Rno) + CSR(i1, Rno) / InchesPerFt
                            X1 = -RiserWid * 0.5 + adj - wallthick
                            PInner1 = Y1
                            Y2 = RiserElev
                            PInner2 = Y2
                            PWall2 = X1 + wallthick + RiserWid * 0.5
                            YPT = PWall2

                            X2 = 0 + RiserWid * 0.5 + adj

                            sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) + 1.5, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(XCanvas(X1 + wallthick), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) + 1.5, CultureInfo.InvariantCulture)
                            sData = sData & " C " & Convert.ToString(XCanvas(PWall2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(PInner1), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvas(YPT), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(PInner2), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2) + 1.5, CultureInfo.InvariantCulture)
                            DrawnGen = True
                            Exit For
                        ElseIf i1 = 1 And WSEL(i1, Rno) > 0 And ActiveWeir(i1, Rno) = True And WSEL(i1, Rno) < PlotElev Then
                            ' draw truncated conduit
                            Dim PConst As Single
                            ' Truncated case: outlet 1 only, with no SideView test. Because outlet
                            ' 1 is checked first, a qualifying outlet 1 wins over every later
                            ' outlet.
                            Y1 = PlotElev
                            X1 = -RiserWid * 0.5 + adj
                            PInner1 = Y1
                            Y2 = RiserElev
                            PInner2 = Y2
                            PWall1 = X1 + RiserWid * 0.2
                            PConst = PWall1

                            ' The shape dips to RiserElev and back up. With width 4 and adj 0, it
                            ' curves from -2 down to -0.4, runs flat to 0.4, then curves from 0.4
                            ' up to 2 at PlotElev.
                            X2 = X1 + RiserWid * 0.4

                            sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) + 1.5, CultureInfo.InvariantCulture)
                            sData = sData & " C " & Convert.ToString(XCanvas(PWall1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(PInner1), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvas(PConst), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(PInner2), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2) + 1.5, CultureInfo.InvariantCulture)

                            X2 = X1 + RiserWid * 0.6
                            sData = sData & " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2) + 1.5, CultureInfo.InvariantCulture)
                            Y1 = RiserElev
                            PInner1 = Y1
                            X1 = X2
                            ' The second curve mirrors the first, starting at RiserElev and rising
                            ' to the right edge at PlotElev.
                            PWall1 = X1 + RiserWid * 0.2
                            PConst = PWall1
                            X2 = 0 + RiserWid * 0.5 + adj
                            Y2 = PlotElev
                            PInner2 = Y2
                            sData = sData & " C " & Convert.ToString(XCanvas(PWall1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(PInner1), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvas(PConst), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(PInner2), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2) + 1.5, CultureInfo.InvariantCulture)
                            DrawnGen = True
                            Exit For
                        End If
                End Select
            Next i1

            ' No outlet qualified, or the shape matched no case, so a flat line is drawn across
            ' the riser at RiserElev.
            If DrawnGen = False Then
                sData = sData & " M " & Convert.ToString(XCanvas(RiserX(0) + adj), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(RiserY(0)) + 1.5, CultureInfo.InvariantCulture)
                ' npts is 1, so this writes a single L to the right end of the RiserX/RiserY
                ' segment.
                For Y = 1 To npts
                    sData = sData & " L " & Convert.ToString(XCanvas(RiserX(Y) + adj), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(RiserY(Y)) + 1.5, CultureInfo.InvariantCulture)
                Next Y
            End If

            ' sData always starts with an M at this point, because either a branch above set it or
            ' the fallback wrote one.
            p.Data = Media.Geometry.Parse(sData)
            SchematicDiagram.Children.Add(p)  ' riser outline

        ElseIf StorageType(2, Rno) = True Then        ' source of input inflow    
            ' Inflow-source branch: in side view the curve starts from a narrow segment centred on
            ' adj instead of the riser's left edge.
            Dim DrawnGen As Boolean
            DrawnGen = False

            p = New Path
            sData = ""

            p.Opacity = 0.7
            p.Stroke = gr
            p.StrokeThickness = 3
            Dim myDoubleCollection As Object = New DoubleCollection()

            If SideView = True Then
                For i1 = 1 To MaxOutlets
                    ' Unlike the hydraulic-structure case, this weir test does not compare against
                    ' outlet 1's WSEL.
                    If i1 > 1 And WSM(i1, Rno) = True And WSEL(i1, Rno) > 0 And ActiveWeir(i1, Rno) = True And WSEL(i1, Rno) < PlotElev Then
                        ' draw full conduit
                        Y1 = PlotElev
                        ' The narrow segment is 0.25*SIFeetFactor wide; with SIFeetFactor 1 and
                        ' adj 0 it runs from -0.125 to 0.125, and the control x is a quarter width
                        ' right of adj.
                        X1 = -0.25 * SIFeetFactor * 0.5 + adj
                        PInner1 = Y1
                        Y2 = RiserElev
                        PInner2 = Y2
                        PWall2 = 0 + RiserWid * 0.25 + adj
                        YPT = PWall2
                        X2 = 0 + RiserWid * 0.5 + adj

                        sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) + 1.5, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(XCanvas(X1 + 0.25 * SIFeetFactor), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) + 1.5, CultureInfo.InvariantCulture)
                        sData = sData & " C " & Convert.ToString(XCanvas(PWall2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(PInner1), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvas(YPT), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(PInner2), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2) + 1.5, CultureInfo.InvariantCulture)
                        DrawnGen = True
                        Exit For
                    ElseIf CSM(i1, Rno) = True And CSI(i1, Rno) > 0 And ActiveCulv(i1, Rno) = True And CSI(i1, Rno) < PlotElev Then
                        ' draw full conduit
                        Y1 = PlotElev
                        ' Same culvert-top skip and clamp as above, but outlet 1 is allowed here.
                        If Y1 > CSI(i1, Rno) + CSR(i1, Rno) / InchesPerFt And RiserElev > CSI(i1, Rno) + CSR(i1, Rno) / InchesPerFt Then Continue For
                        If Y1 > CSI(i1, Rno) + CSR(i1, Rno) / InchesPerFt Then Y1 = CSI(i1, Rno) + CSR(i1, Rno) / InchesPerFt
                        X1 = -0.25 * SIFeetFactor * 0.5 + adj
                        PInner1 = Y1
                        Y2 = RiserElev
                        PInner2 = Y2
                        PWall2 = 0 + RiserWid * 0.25 + adj
                        YPT = PWall2
                        X2 = 0 + RiserWid * 0.5 + adj

                        sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) + 1.5, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(XCanvas(X1 + 0.25 * SIFeetFactor), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) + 1.5, CultureInfo.InvariantCulture)
                        sData = sData & " C " & Convert.ToString(XCanvas(PWall2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(PInner1), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvas(YPT), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(PInner2), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2) + 1.5, CultureInfo.InvariantCulture)
                        DrawnGen = True
                        Exit For
                    End If
                Next i1

                If DrawnGen = False Then
                    ' X1..Y2 already hold canvas units here, so they are written to sData without
                    ' conversion; the line runs from the narrow segment's right end to the riser's
                    ' right edge.
                    X1 = XCanvas(0 + 0.25 * SIFeetFactor * 0.5 + adj)
                    Y1 = YCanvas(RiserElev) + 1.5
                    X2 = XCanvas(0 + RiserWid * 0.5 + adj)
                    Y2 = Y1
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                End If
            Else
                ' Out of side view, the inflow line spans the full riser width at RiserElev.
                X1 = XCanvas(-RiserWid * 0.5 + adj)
                Y1 = YCanvas(RiserElev) + 1.5
                X2 = XCanvas(0 + RiserWid * 0.5 + adj)
                Y2 = Y1
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            End If
            p.Data = Media.Geometry.Parse(sData)
            SchematicDiagram.Children.Add(p)  ' riser outline   

            ' A second path marks PlotElev in side view.
            If SideView = True Then
                p = New Path
                sData = ""

                p.Opacity = 0.7
                p.Stroke = gr
                p.StrokeThickness = 3
                ' draw plot elev
                X1 = XCanvas(-RiserWid * 0.5 + adj)
                If SideView = True Then
                    ' This ends at adj - 0.125*SIFeetFactor, the same x where the narrow segment
                    ' begins, so the two lines meet.
                    X2 = XCanvas(adj - 0.25 * SIFeetFactor * 0.5)
                Else
                    X2 = XCanvas(0 + RiserWid * 0.5 + adj)
                End If
                Y1 = YCanvas(PlotElev) + 1.5
                Y2 = Y1

                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                p.Data = Media.Geometry.Parse(sData)
                SchematicDiagram.Children.Add(p)  ' riser outline  
            End If
        Else
            ' A non-positive PlotElev draws nothing in this branch.
            If PlotElev > 0 Then
                p = New Path
                sData = ""

                p.Opacity = 0.7
                p.Stroke = gr
                p.StrokeThickness = 3
                Dim myDoubleCollection As Object = New DoubleCollection()
                ' draw plot elev
                X1 = XCanvas(-RiserWid * 0.5 + adj)
                ' Out of side view the PlotElev line is dashed 1-on-1-off; myDoubleCollection is
                ' typed Object, so these Add calls are late-bound.
                If SideView = False Then
                    myDoubleCollection.Add(1)
                    myDoubleCollection.Add(1)
                    p.StrokeDashArray = myDoubleCollection
                End If
                Y1 = YCanvas(PlotElev) + 1.5
                X2 = XCanvas(0 + RiserWid * 0.5 + adj)
                Y2 = Y1

                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                ' Full-width line at PlotElev, added on top of any paths already on
                ' SchematicDiagram.
                p.Data = Media.Geometry.Parse(sData)
                SchematicDiagram.Children.Add(p)  ' riser outline  
            End If
        End If
    End Sub

End Class
