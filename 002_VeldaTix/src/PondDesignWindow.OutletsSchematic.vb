Imports System.Globalization
Imports System.ComponentModel    'for BackgroundWorker
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid
Imports System.Data

Partial Public Class PondDesignWindow
    Inherits Window


    ''' <summary>
    ''' Names the kind of structure the handles edit. A double-click sets it to "Culvert", "Orifice"
    ''' or "Riser", to the weir's WType, or to CulvType(5, Rno) for the perforated riser.
    ''' </summary>
    Dim ResizeStructure As String

    '--New code for Gross Schem
    Private DragDeltaX As Double
    Private DragDeltaY As Double
    ''' <summary>
    ''' True draws the side elevation and False draws the front elevation. The Side and Front texts
    ''' set it. While it is True, a double-click on orifices or weirs 2 to 4 does not arm resizing.
    ''' </summary>
    Private SideView As Boolean
    Private HhandleRt As Path
    ''' <summary>
    ''' Width of the drawn structure in world units. PlotNewSchematic recomputes it on every redraw,
    ''' and it sets the horizontal extent of the drawing.
    ''' </summary>
    Dim RiserWid As Single
    ''' <summary>
    ''' Always three times RiserWid, the same span as xMin to xMax.
    ''' </summary>
    Dim TotalXd As Single
    ''' <summary>
    ''' World extents set in PlotNewSchematic. x runs from -1.5 to +1.5 RiserWid about the structure
    ''' centre. y runs from 15% of the depth below the lowest bottom to 25% of the depth above the
    ''' top of pond.
    ''' </summary>
    Dim xMax, xMin, yMax, yMin As Double

    ''' <summary>
    ''' A double-click on a structure arms resizing and records which structure and outlet index
    ''' (DeeCount) the handles will edit. A single press on a handle starts the drag. The press
    ''' point is stored in world units for the move handler.
    ''' </summary>
    Private Sub SchematicDiagram_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles SchematicDiagram.MouseDown
        ' Cleared on every press. A single click on a structure that is not a handle therefore
        ' redraws without handles, and a press on empty canvas leaves handles off.
        Resize = False
        ' Canvas pixel coordinates. They are converted to world units only when a handle drag
        ' starts.
        MousePoint = Mouse.GetPosition(SchematicDiagram)
        HitPathName = ""
        Dim res As HitTestResult = VisualTreeHelper.HitTest(SchematicDiagram, MousePoint)
        ' Path and Ellipse hits are shapes. TextBlock hits are the Front, Side and Plan view
        ' switches.
        If res.VisualHit.GetType Is GetType(Path) Or res.VisualHit.GetType Is GetType(Ellipse) Then
            HitPathName = res.VisualHit.GetValue(NameProperty)
            ' ClickCount above 1 is a double-click. Only a double-click chooses a structure to
            ' edit.
            If e.ClickCount > 1 Then
                ' Reset so a double-click that arms nothing leaves no stale outlet index. The
                ' drawing checks Resize And DeeCount = z, so 0 matches no outlet.
                DeeCount = 0
                Select Case HitPathName
                    Case "Culvert"
                        ' The culvert can only be edited graphically when it has a single barrel.
                        If CSN(1, Rno) = 1 Then
                            Resize = True
                            ResizeStructure = "Culvert"
                            DeeCount = 1
                        End If
                    Case "Orifice2"  'not used for Riser case
                        ' Orifices and weirs 2 to 4 cannot be resized in side view, so a
                        ' double-click there leaves Resize False.
                        If Not SideView Then
                            If CSN(2, Rno) = 1 Then
                                Resize = True
                                ResizeStructure = "Orifice"
                                DeeCount = 2
                            End If
                        End If
                    Case "Orifice3"  'not used for Riser case
                        If Not SideView Then
                            If CSN(3, Rno) = 1 Then
                                Resize = True
                                ResizeStructure = "Orifice"
                                DeeCount = 3
                            End If
                        End If
                    Case "Orifice4"  'not used for Riser case
                        If Not SideView Then
                            If CSN(4, Rno) = 1 Then
                                Resize = True
                                ResizeStructure = "Orifice"
                                DeeCount = 4
                            End If
                        End If
                    ' The riser needs no further check here. The drawing only names a shape
                    ' "Riser" when outlet 1 is an active riser weir with positive length and the
                    ' pond is not a chamber.
                    Case "Riser"
                        Resize = True
                        ResizeStructure = "Riser"
                        DeeCount = 1
                    Case "Weir2"
                        If Not SideView Then
                            ' Weirs pass their WType as ResizeStructure, which is what the
                            ' "Rectangular", "Broad Crested", "V-notch" and "Cipoletti" cases in
                            ' the move handler match on.
                            If WType(2, Rno) <> "Compound" Then
                                Resize = True
                                ResizeStructure = WType(2, Rno)
                                DeeCount = 2
                            Else
                                Msg = "Cannot graphically edit compound weirs." & vbCr &
                                    "Please use Input Table."
                                MessageBox.Show(Msg, "Edit Outlet Structure", MessageBoxButton.OK)
                            End If
                        End If
                    Case "Weir3"
                        If Not SideView Then
                            If WType(3, Rno) <> "Compound" Then
                                Resize = True
                                ResizeStructure = WType(3, Rno)
                                DeeCount = 3
                            Else
                                Msg = "Cannot graphically edit compound weirs." & vbCr &
                                    "Please use Input Table."
                                MessageBox.Show(Msg, "Edit Outlet Structure", MessageBoxButton.OK)
                            End If
                        End If
                    Case "Weir4"
                        If Not SideView Then
                            If WType(4, Rno) <> "Compound" Then
                                Resize = True
                                ResizeStructure = WType(4, Rno)
                                DeeCount = 4
                            Else
                                Msg = "Cannot graphically edit compound weirs." & vbCr &
                                    "Please use Input Table."
                                MessageBox.Show(Msg, "Edit Outlet Structure", MessageBoxButton.OK)
                            End If
                        End If
                    Case "PerfRiser"
                        Resize = True
                        ' The move handler's "Perf" case only applies when CulvType(5, Rno) is
                        ' "Perf".
                        ResizeStructure = CulvType(5, Rno)
                        DeeCount = 5
                    ' Tailwater, exfiltration and any other name, including "Orifice1" and weirs
                    ' past 4, leave Resize False, so no handles appear.
                    Case "Tailwater"
                    Case "Exfiltration"
                    Case Else
                End Select
                ' CurrentOutlet only changes when resizing was armed. A failed double-click keeps
                ' the previous outlet.
                If Resize Then CurrentOutlet = DeeCount
            ElseIf HitPathName.Contains("handle") Then
                ' Resize was cleared above, so it is set again here. DeeCount still holds the
                ' outlet from the earlier double-click, which keeps the same structure's handles
                ' drawn during the drag.
                Resize = True
                IsDragging = True 'Resize
                StartX = XWorld(MousePoint.X)
                StartY = YWorld(MousePoint.Y)
            End If
            ' Redraws after any shape hit, so handles appear, stay or vanish to match the new
            ' Resize state.
            PlotNewSchematic()
        ElseIf res.VisualHit.GetType Is GetType(TextBlock) Then
            HitPathName = res.VisualHit.GetValue(NameProperty)
            If HitPathName = "Front" Then
                ' Front and Side both clear PlanView before redrawing. Without that,
                ' PlotNewSchematic would hand over to the plan view again.
                SideView = False
                PlanView = False
                PlotNewSchematic()
            ElseIf HitPathName = "Side" Then
                SideView = True
                PlanView = False
                PlotNewSchematic()
            ElseIf HitPathName = "Plan" Then
                ' Plan leaves SideView as it was. Front and Side both clear PlanView.
                PlanView = True
                ' The plan view is drawn directly, without going through PlotNewSchematic.
                PlotSchematicPlan()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Draws the outlet works of pond Rno on SchematicDiagram in front or side elevation
    ''' (SideView), or hands over to PlotSchematicPlan when PlanView is set. Heights are
    ''' elevations from below the lowest invert to above the top of pond; across the canvas,
    ''' positions are offsets from the structure centre. Shapes carry the names the mouse
    ''' handlers test (Culvert, Orifice2 to Orifice4, Riser, Weir2 to Weir4, PerfRiser), the
    ''' Front, Side and Plan texts switch views, and while Resize is on the selected structure
    ''' gets its handles.
    ''' </summary>
    Public Sub PlotNewSchematic()
        ' Plan view takes over completely. Nothing below runs, and the elevation extents are not
        ' recomputed.
        If PlanView Then
            PlotSchematicPlan()
            Exit Sub
        End If
        ' Width and Height are NaN when not set explicitly. Copying the laid-out size gives the
        ' coordinate mapping and the full-width lines a real number.
        If Double.IsNaN(SchematicDiagram.Width) OrElse SchematicDiagram.Width = 0 Then SchematicDiagram.Width = SchematicDiagram.ActualWidth
        If Double.IsNaN(SchematicDiagram.Height) OrElse SchematicDiagram.Height = 0 Then SchematicDiagram.Height = SchematicDiagram.ActualHeight
        ' The canvas is cleared before the size check, so an unsized canvas ends up empty rather
        ' than showing a stale drawing.
        SchematicDiagram.Children.Clear()
        If SchematicDiagram.Width = 0 Or SchematicDiagram.Height = 0 Then Exit Sub

        Dim z, r As Integer
        Dim Lbl As Label
        Dim LblSize As Size
        Dim p As Path
        Dim Span, Rise, Inv, Wid, Left As Single
        Dim WaterBrush As New SolidColorBrush(Color.FromRgb(37, 141, 218))
        ' True when outlet 1 is an active weir of type "Riser" with positive length. The structure
        ' is then drawn as that riser, topped at its crest, instead of a headwall.
        Dim RiserOnly As Boolean = WType(1, Rno) = "Riser" And ActiveWeir(1, Rno) And WSL(1, Rno) > 0

        'Structure width: a riser as in the plan view, else the widest row of barrels
        RiserWid = 0
        ' The riser's plan width comes from its crest length WSL(1) plus the length of every other
        ' active weir that has WSM set and positive crest and length. Example: WSL(1) = 12 plus
        ' one such weir of 4 gives 16. A Box riser is then 16 × 0.25 = 4 wide, a Circular one 16 /
        ' π ≈ 5.09, and any other shape uses WSL(1) alone.
        If RiserOnly Then
            Dim Gap As Single = 0
            For z = 2 To MaxOutlets
                If WSM(z, Rno) And WSEL(z, Rno) > 0 And WSL(z, Rno) > 0 And ActiveWeir(z, Rno) Then Gap += WSL(z, Rno)
            Next
            Select Case RiserShape(Rno)
                Case "Circular" : RiserWid = (WSL(1, Rno) + Gap) / Math.PI
                Case "Box" : RiserWid = (WSL(1, Rno) + Gap) * 0.25
                Case Else : RiserWid = WSL(1, Rno)
            End Select
        End If
        ' Bottom starts at the pond bottom and drops to any lower positive culvert invert, so a
        ' barrel set below the pond floor stays inside the y range.
        Dim Bottom As Single = Ele(0, Rno)
        For z = 1 To MaxOutlets
            If ActiveCulv(z, Rno) And CSR(z, Rno) > 0 And CSN(z, Rno) > 0 Then
                ' The barrel span is converted with InchesPerFt, and the rise is used when no span
                ' is given. A row of N barrels needs (1.5N + 0.5) spans. Example: 3 barrels of 24
                ' with InchesPerFt 12 give span 2 and width (4.5 + 0.5) × 2 = 10.
                Span = If(CSS(z, Rno) > 0, CSS(z, Rno), CSR(z, Rno)) / InchesPerFt
                Wid = (CSN(z, Rno) * 1.5 + 0.5) * Span
                If Wid > RiserWid Then RiserWid = Wid
                If CSI(z, Rno) > 0 And CSI(z, Rno) < Bottom Then Bottom = CSI(z, Rno)
            End If
        Next
        For z = 2 To MaxOutlets
            ' Each active weir except a V-notch widens the structure to 1.5 times its crest
            ' length. A V-notch is skipped because its WSL is the notch angle in degrees (see the
            ' Tan below).
            If ActiveWeir(z, Rno) And WSL(z, Rno) > 0 And WType(z, Rno) <> "V-notch" And WSL(z, Rno) * 1.5 > RiserWid Then RiserWid = WSL(z, Rno) * 1.5
        Next
        ' Floor of 4 units scaled by SIFeetFactor, so a tiny or empty outlet set still gets a
        ' visible structure.
        If RiserWid < 4.0F * SIFeetFactor Then RiserWid = 4.0F * SIFeetFactor
        TotalXd = RiserWid * 3
        xMin = -1.5 * RiserWid : xMax = 1.5 * RiserWid
        ' If the top of pond is not above the bottom, a depth of 1 unit keeps the y range from
        ' being empty or inverted. Example: bottom 100 and top 110 give depth 10, yMin 98.5 and
        ' yMax 112.5.
        Dim Depth As Single = CurrentTopOfPond(Rno) - Bottom
        If Depth <= 0 Then Depth = 1.0F * SIFeetFactor
        yMin = Bottom - 0.15 * Depth : yMax = CurrentTopOfPond(Rno) + 0.25 * Depth

        'Ground at the pond bottom and the top of pond
        p = New Path : p.Stroke = Brushes.SaddleBrown : p.StrokeThickness = 3
        ' Coordinates are written with InvariantCulture because the path mini-language needs "."
        ' as the decimal point and uses "," between x and y. The ground line is drawn at Ele(0),
        ' not at the lowered Bottom.
        p.Data = Geometry.Parse(" M 0," & Convert.ToString(YCanvas(Ele(0, Rno)), CultureInfo.InvariantCulture) & " L " & Convert.ToString(SchematicDiagram.Width, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Ele(0, Rno)), CultureInfo.InvariantCulture))
        SchematicDiagram.Children.Add(p)
        p = New Path : p.Stroke = Brushes.DarkGreen : p.StrokeThickness = 1 : p.StrokeDashArray = New DoubleCollection({4, 4})
        p.ToolTip = "Top of Pond " & Format(CurrentTopOfPond(Rno), UnitFormat) & " " & UnitFeet
        p.Data = Geometry.Parse(" M 0," & Convert.ToString(YCanvas(CurrentTopOfPond(Rno)), CultureInfo.InvariantCulture) & " L " & Convert.ToString(SchematicDiagram.Width, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(CurrentTopOfPond(Rno)), CultureInfo.InvariantCulture))
        SchematicDiagram.Children.Add(p)

        'Water surface of the return period picked in the trial route table
        If HGLOn And ActiveP(IdfIndex) And Mel(0, IdfIndex) > Ele(0, Rno) Then
            Dim w As New Rectangle
            ' The overlay is not hit-testable, so it is never what the hit test in
            ' SchematicDiagram_MouseDown returns.
            w.Fill = WaterBrush : w.Opacity = 0.3 : w.IsHitTestVisible = False
            w.Width = SchematicDiagram.Width : w.Height = YCanvas(Ele(0, Rno)) - YCanvas(Mel(0, IdfIndex))
            Canvas.SetTop(w, YCanvas(Mel(0, IdfIndex)))
            SchematicDiagram.Children.Add(w)
        End If

        'The structure: chamber, riser, or a headwall
        If StorageType(2, Rno) Then
            DrawChamberStructure(0)
        Else
            p = New Path : p.Stroke = Brushes.Gray : p.Fill = Brushes.WhiteSmoke : p.StrokeThickness = 2
            Dim Top As Single = CurrentTopOfPond(Rno)
            If RiserOnly Then
                p.Name = "Riser" : p.Cursor = Cursors.Hand : p.ToolTip = RiserShape(Rno) & " Riser"
                ' A riser's top is its crest elevation. A headwall instead rises to the top of
                ' pond.
                Top = WSEL(1, Rno)
            Else
                p.ToolTip = "Headwall"
            End If
            X1 = XCanvas(-0.5 * RiserWid) : X2 = XCanvas(0.5 * RiserWid)
            Y1 = YCanvas(Top) : Y2 = YCanvas(Bottom)
            ' Only for a Sloped riser in side view, the right top corner moves to WSELUp(1) while
            ' the left stays at WSEL(1), giving a sloped top edge.
            If RiserOnly And RiserShape(Rno) = "Sloped" And SideView Then Y1 = YCanvas(WSELUp(1, Rno))
            p.Data = Geometry.Parse(" M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Top), CultureInfo.InvariantCulture) & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture) & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture) & " Z")
            SchematicDiagram.Children.Add(p)
        End If

        'Weirs cut into the structure wall, from the crest up
        For z = 2 To MaxOutlets
            If ActiveWeir(z, Rno) And WSL(z, Rno) > 0 And WSEL(z, Rno) > 0 Then
                ' Names "Weir2" to "Weir4" match the mouse-down cases. Higher outlet numbers draw
                ' but fall to Case Else there.
                p = New Path : p.Name = "Weir" & Format(z, "0") : p.Cursor = Cursors.Hand
                p.Stroke = Brushes.Black : p.Fill = Brushes.White : p.StrokeThickness = 1
                p.ToolTip = WType(z, Rno) & " Weir, crest " & Format(WSEL(z, Rno), UnitFormat) & " " & UnitFeet
                ' Each weir opening runs from its crest up to the top of pond. It is filled white
                ' and added after the structure, so it reads as a notch cut into the wall.
                Y1 = YCanvas(WSEL(z, Rno)) : Y2 = YCanvas(CurrentTopOfPond(Rno))
                If SideView Then
                    ' In side view every weir is the same thin slab 0.33 × SIFeetFactor wide on
                    ' the left wall, so weirs at different crests overlap in x.
                    X1 = XCanvas(-0.5 * RiserWid - 0.33 * SIFeetFactor) : X2 = XCanvas(-0.5 * RiserWid)
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture) & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture) & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) & " Z"
                ElseIf WType(z, Rno) = "V-notch" Then
                    ' WSL is the full notch angle in degrees, so the half-width at the top of pond
                    ' is the head times tan(angle/2). Example: 90° with 2 of head gives a
                    ' half-width of 2.
                    Wid = (CurrentTopOfPond(Rno) - WSEL(z, Rno)) * Math.Tan(WSL(z, Rno) * 0.5 * Math.PI / 180)
                    sData = " M " & Convert.ToString(XCanvas(-Wid), CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture) & " L " & Convert.ToString(XCanvas(Wid), CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture) & " L " & Convert.ToString(XCanvas(0), CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) & " Z"
                Else
                    ' Every other weir type is drawn as a rectangle of width WSL centred on the
                    ' structure.
                    sData = " M " & Convert.ToString(XCanvas(-0.5 * WSL(z, Rno)), CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture) & " L " & Convert.ToString(XCanvas(0.5 * WSL(z, Rno)), CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture) & " L " & Convert.ToString(XCanvas(0.5 * WSL(z, Rno)), CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) & " L " & Convert.ToString(XCanvas(-0.5 * WSL(z, Rno)), CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) & " Z"
                End If
                p.Data = Geometry.Parse(sData)
                SchematicDiagram.Children.Add(p)
                ' The crest handle spans from the centre to half the crest length at the crest
                ' elevation.
                If Resize And DeeCount = z Then AddHResizeHandle(0, 0.5 * WSL(z, Rno), WSEL(z, Rno))
            End If
        Next

        'Culverts, orifices and the perforated riser, row by row from their inverts
        For z = 1 To MaxOutlets
            If ActiveCulv(z, Rno) And CSR(z, Rno) > 0 And CSN(z, Rno) > 0 Then
                Rise = CSR(z, Rno) / InchesPerFt
                ' Unlike the width pass above, the span is only used when CulvShape is not 0. A
                ' shape-0 barrel is drawn Rise by Rise.
                Span = If(CSS(z, Rno) > 0 And CulvShape(z, Rno) <> 0, CSS(z, Rno), CSR(z, Rno)) / InchesPerFt
                Inv = CSI(z, Rno)
                ' A zero or negative invert falls back to the pond bottom.
                If Inv <= 0 Then Inv = Ele(0, Rno)
                ' The perforated riser is one column, Rise wide and RL tall (Rise when RL is not
                ' positive), centred a quarter RiserWid right of centre. Continue For skips the
                ' barrel loop for it.
                If CulvType(z, Rno) = "Perf" Then
                    p = New Path : p.Name = "PerfRiser" : p.Cursor = Cursors.Hand
                    p.Stroke = Brushes.DimGray : p.Fill = Brushes.LightGray : p.StrokeThickness = 1
                    p.ToolTip = "Perforated Riser"
                    Dim Ht As Single = If(RL(z, Rno) > 0, RL(z, Rno), Rise)
                    X1 = XCanvas(0.25 * RiserWid - 0.5 * Rise) : X2 = XCanvas(0.25 * RiserWid + 0.5 * Rise)
                    p.Data = Geometry.Parse(" M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Inv + Ht), CultureInfo.InvariantCulture) & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Inv + Ht), CultureInfo.InvariantCulture) & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Inv), CultureInfo.InvariantCulture) & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Inv), CultureInfo.InvariantCulture) & " Z")
                    SchematicDiagram.Children.Add(p)
                    If Resize And DeeCount = z Then AddHResizeHandle(0.25 * RiserWid - 0.5 * Rise, 0.25 * RiserWid + 0.5 * Rise, Inv + Ht)
                    Continue For
                End If
                ' One shape per barrel, all with the same name, so clicking any barrel selects the
                ' outlet.
                For r = 1 To CInt(CSN(z, Rno))
                    p = New Path : p.Cursor = Cursors.Hand
                    ' Only outlet 1 of type "Culvert" gets the name "Culvert". Outlet 1 of any
                    ' other type becomes "Orifice1", which the mouse-down handler ignores.
                    p.Name = If(CulvType(z, Rno) = "Culvert" And z = 1, "Culvert", "Orifice" & Format(z, "0"))
                    p.Stroke = Brushes.Black : p.Fill = Brushes.DarkGray : p.StrokeThickness = 1
                    p.ToolTip = CulvType(z, Rno) & " " & Format(z, "0") & ", invert " & Format(Inv, UnitFormat) & " " & UnitFeet
                    If SideView Then
                        'Barrel seen from the side, leaving the structure to the right
                        X1 = XCanvas(0.5 * RiserWid) : X2 = XCanvas(1.4 * RiserWid)
                        If z > 1 Then X2 = XCanvas(0.5 * RiserWid + 0.33 * SIFeetFactor)
                        p.Data = Geometry.Parse(" M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Inv + Rise), CultureInfo.InvariantCulture) & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Inv + Rise), CultureInfo.InvariantCulture) & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Inv), CultureInfo.InvariantCulture) & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Inv), CultureInfo.InvariantCulture) & " Z")
                    Else
                        ' Barrels sit 1.5 spans apart, with the row centred on 0. Example: 3
                        ' barrels of span 2 start at -4, -1 and 2, so the row covers -4 to 4.
                        Left = -0.5 * (CSN(z, Rno) * 1.5 - 0.5) * Span + (r - 1) * 1.5 * Span
                        ' CulvShape 1 is drawn as a box. Any other value is drawn as an ellipse
                        ' that fills the same span-by-rise cell.
                        If CulvShape(z, Rno) = 1 Then
                            p.Data = Geometry.Parse(" M " & Convert.ToString(XCanvas(Left), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Inv + Rise), CultureInfo.InvariantCulture) & " L " & Convert.ToString(XCanvas(Left + Span), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Inv + Rise), CultureInfo.InvariantCulture) & " L " & Convert.ToString(XCanvas(Left + Span), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Inv), CultureInfo.InvariantCulture) & " L " & Convert.ToString(XCanvas(Left), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Inv), CultureInfo.InvariantCulture) & " Z")
                        Else
                            p.Data = New EllipseGeometry(New Point((XCanvas(Left) + XCanvas(Left + Span)) * 0.5, (YCanvas(Inv) + YCanvas(Inv + Rise)) * 0.5), (XCanvas(Left + Span) - XCanvas(Left)) * 0.5, (YCanvas(Inv) - YCanvas(Inv + Rise)) * 0.5)
                        End If
                    End If
                    SchematicDiagram.Children.Add(p)
                Next
                If Resize And DeeCount = z Then
                    ' The half-width is the row's half-extent in front view, or the half structure
                    ' width in side view. The handles sit at the crown and at the invert.
                    Wid = If(SideView, 0.5 * RiserWid, 0.5 * (CSN(z, Rno) * 1.5 - 0.5) * Span)
                    AddHResizeHandle(0, Wid, Inv + Rise)
                    AddVResizeHandle(0, Wid, Inv)
                End If
            End If
        Next
        ' For the riser, handles span its full width at the crest and at the pond bottom.
        If Resize And DeeCount = 1 And RiserOnly Then
            AddHResizeHandle(-0.5 * RiserWid, 0.5 * RiserWid, WSEL(1, Rno))
            AddVResizeHandle(-0.5 * RiserWid, 0.5 * RiserWid, Ele(0, Rno))
        End If

        'Title and the view switches
        Lbl = New Label
        Lbl.Content = Rv(Rno) & " - Pond Outlet Schematic (" & If(SideView, "Side", "Front") & ")"
        Lbl.Foreground = Brushes.Gray : Lbl.FontFamily = New Media.FontFamily("Arial") : Lbl.FontSize = 18
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LblSize = Lbl.DesiredSize
        Canvas.SetLeft(Lbl, 0.5 * (SchematicDiagram.Width - LblSize.Width))
        Canvas.SetTop(Lbl, 0)
        SchematicDiagram.Children.Add(Lbl)
        Dim Views() As String = {"Front", "Side", "Plan"}
        For r = 0 To 2
            Dim ViewText As New TextBlock
            ViewText.Text = Views(r) : ViewText.Name = Views(r)
            ViewText.Cursor = Cursors.Hand : ViewText.IsHitTestVisible = True
            ' The active view's text is black. Plan is always grey here because this method only
            ' draws elevations.
            ViewText.Foreground = If((r = 0 And Not SideView) Or (r = 1 And SideView), Brushes.Black, Brushes.Gray)
            ViewText.FontFamily = New Media.FontFamily("Arial Bold") : ViewText.FontSize = 18
            ViewText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            ' The three switches are centred at 30%, 50% and 70% of the width, near the bottom
            ' edge. Their names are what the mouse-down handler tests.
            Canvas.SetLeft(ViewText, SchematicDiagram.Width * (0.3 + 0.2 * r) - 0.5 * ViewText.DesiredSize.Width)
            Canvas.SetTop(ViewText, SchematicDiagram.Height * 0.95 - ViewText.DesiredSize.Height * 0.5)
            SchematicDiagram.Children.Add(ViewText)
        Next
    End Sub

End Class
