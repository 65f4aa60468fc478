Imports Microsoft.Win32

Imports System.Math
Imports C1.WPF

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Windows.Shapes


Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Friend WithEvents CanvasPlPr As System.Windows.Controls.Canvas

    Private Sub DrawChamberStructure(ByVal Adj As Single)
        Dim RectBrush As New SolidColorBrush(Color.FromRgb(230, 230, 230))
        Dim RectPath = New Path()

        ' While resizing, the chamber fill is skipped by hit testing, so a press is not taken as a
        ' click on the chamber.
        If Resize Then
            RectPath.IsHitTestVisible = False
        Else : RectPath.IsHitTestVisible = True
        End If

        RectPath.ToolTip = "Chamber Outlet Structure"
        sData = ""
        RectPath.Stroke = Brushes.Gray
        RectPath.Fill = RectBrush
        RectPath.Opacity = 1
        RectPath.StrokeThickness = 2

        ' Left Wall
        X1 = XCanvas(0 - RiserWid * 0.5 + Adj)
        Y1 = YCanvas(CurrentTopOfPond(Rno))
        sData = " M " & X1 & "," & Y1
        X2 = XCanvas(0 + RiserWid * 0.5 + Adj)
        Y2 = Y1
        sData &= " L " & X2 & "," & Y2
        ' The chamber bottom drops to outlet 1's CSI only when that outlet has a positive CSR, is
        ' active, and its CSI lies above zero and below Ele(0, Rno). Otherwise the bottom is
        ' Ele(0, Rno).
        Dim CSI_bot As Single
        If (CSR(1, Rno) > 0 And ActiveCulv(1, Rno) = True _
            And CSI(1, Rno) < Ele(0, Rno) And (CSI(1, Rno) > 0)) Then
            CSI_bot = YCanvas(CSI(1, Rno))
        Else : CSI_bot = YCanvas(Ele(0, Rno))
        End If
        Y2 = CSI_bot
        ' Draw Culvert Outlet to Invert
        sData &= " L " & X2 & "," & Y2
        X2 = X1
        sData &= " L " & X2 & "," & Y2
        sData &= " L " & X1 & "," & Y1
        RectPath.Data = Geometry.Parse(sData)
        SchematicDiagram.Children.Add(RectPath)

        ' Draw Outside Path Lines to give Thickness to Wall
        RectPath = New Path()
        RectPath.ToolTip = "Chamber Structure Outside Walls"
        sData = ""
        RectPath.Stroke = Brushes.Gray
        RectPath.Fill = Brushes.WhiteSmoke
        RectPath.StrokeThickness = 2

        ' Each outer wall is 0.33 * SIFeetFactor thick. For example, with RiserWid = 4 and Adj =
        ' 0, the left wall spans -2.33 to -2 and the right wall spans 2 to 2.33.
        X1 = XCanvas(0 - RiserWid * 0.5 - 0.33 * SIFeetFactor + Adj)
        Y1 = YCanvas(CurrentTopOfPond(Rno))
        sData = " M " & X1 & "," & Y1
        X2 = XCanvas(0 - RiserWid * 0.5 + Adj)
        Y2 = Y1
        sData &= " L " & X2 & "," & Y2
        Y2 = CSI_bot
        sData &= " L " & X2 & "," & Y2
        X2 = X1
        sData &= " L " & X2 & "," & Y2
        sData &= " L " & X1 & "," & Y1
        ' Draw Right Side of Diagram
        X1 = XCanvas(0 + RiserWid * 0.5 + Adj)
        Y1 = YCanvas(CurrentTopOfPond(Rno))
        ' A second M starts a new figure, so both walls share one Path and one tooltip.
        sData &= " M " & X1 & "," & Y1
        X2 = XCanvas(0 + RiserWid * 0.5 + 0.33 * SIFeetFactor + Adj)
        Y2 = Y1
        sData &= " L " & X2 & "," & Y2
        Y2 = CSI_bot
        sData &= " L " & X2 & "," & Y2
        X2 = X1
        sData &= " L " & X2 & "," & Y2
        sData &= " L " & X1 & "," & Y1
        RectPath.Data = Geometry.Parse(sData)
        SchematicDiagram.Children.Add(RectPath)

        ' Check for any active outlet besides the culvert
        Dim WeirFound As Boolean = False
        ' The loop stops at the first active outlet above 1. The result only matters for the side
        ' view.
        For o = 2 To MaxOutlets
            If (CSR(o, Rno) > 0 And ActiveCulv(o, Rno) = True) Then
                WeirFound = True
                Exit For
            ElseIf (ActiveWeir(o, Rno) = True And WSL(o, Rno) > 0) Then
                WeirFound = True
                Exit For
            End If
        Next
        If SideView And WeirFound = True Then
            ' Draw Inside Weir Wall
            RectPath = New Path()
            RectPath.ToolTip = "Inside Weir Wall"
            sData = ""
            RectPath.Stroke = Brushes.Gray
            RectPath.Fill = Brushes.WhiteSmoke
            RectPath.StrokeThickness = 2
            ' The inner weir wall is 0.25 * SIFeetFactor thick, centred on Adj, and runs from the
            ' top of the pond down to the same bottom as the chamber.
            X1 = XCanvas(0 - 0.125 * SIFeetFactor + Adj)
            Y1 = YCanvas(CurrentTopOfPond(Rno))
            sData &= " M " & X1 & "," & Y1
            X2 = XCanvas(0 + 0.125 * SIFeetFactor + Adj)
            Y2 = Y1
            sData &= " L " & X2 & "," & Y2
            Y2 = CSI_bot
            sData &= " L " & X2 & "," & Y2
            X2 = X1
            sData &= " L " & X2 & "," & Y2
            sData &= " L " & X1 & "," & Y1
            RectPath.Data = Geometry.Parse(sData)
            SchematicDiagram.Children.Add(RectPath)
        End If
    End Sub
    ''' <summary>
    ''' Bars start 1% and end 5% of the canvas width outside HxR or HxL, and the end circles are
    ''' 1.5% across. With Width = 800, that is 8 to 40 px out with a 12 px circle. The right handle
    ''' is drawn only when HxR &gt; 0; the left one is drawn whenever HxL is not zero.
    ''' </summary>
    Private Sub AddHResizeHandle(ByVal HxL As Single, ByVal HxR As Single, ByVal Hy As Single)
        ' Plot the right side resizing handle, and the left one when given
        HhandleRt = New Path()
        HhandleRt.Name = "HhandleRt"
        HhandleRt.Stroke = Brushes.Red
        HhandleRt.StrokeThickness = 1
        HhandleRt.Opacity = 0.75
        HhandleRt.IsHitTestVisible = False
        sData = ""
        ' Draw horizontal bar
        sData = " M " & XCanvas(HxR) + 0.01 * SchematicDiagram.Width & "," & YCanvas(Hy)
        sData &= " L " & XCanvas(HxR) + 0.05 * SchematicDiagram.Width & "," & YCanvas(Hy)
        If HxR > 0 Then
            HhandleRt.Data = Geometry.Parse(sData)
            SchematicDiagram.Children.Add(HhandleRt)
            Canvas.SetZIndex(HhandleRt, 99)
        End If
        ' Draw handle end circle Right
        Dim CHandle As New Ellipse
        CHandle.Name = "ChandleRt"
        CHandle.Fill = Brushes.Red
        CHandle.Stroke = Brushes.Red
        CHandle.StrokeThickness = 1
        CHandle.IsHitTestVisible = False
        Y1 = YCanvas(Hy)
        X1 = XCanvas(HxR) + 0.05 * SchematicDiagram.Width
        CHandle.Height = 0.015 * SchematicDiagram.Width
        CHandle.Width = 0.015 * SchematicDiagram.Width
        ' The right circle's left edge sits at the bar end, so it extends outward. The left circle
        ' is shifted by its own width to mirror this.
        Canvas.SetLeft(CHandle, X1)
        Canvas.SetTop(CHandle, Y1 - CHandle.Height * 0.5)
        If HxR > 0 Then
            SchematicDiagram.Children.Add(CHandle)
            Canvas.SetZIndex(CHandle, 99)
        End If

        If HxL <> 0 Then
            Dim HhandleLt As Object = New Path()
            HhandleLt.Name = "HhandleLt"
            HhandleLt.Stroke = Brushes.Red
            HhandleLt.StrokeThickness = 1
            HhandleLt.Opacity = 0.75
            HhandleLt.IsHitTestVisible = False
            sData = ""
            ' Draw horizontal bar Left
            sData = " M " & XCanvas(HxL) - 0.01 * SchematicDiagram.Width & "," & YCanvas(Hy)
            sData &= " L " & XCanvas(HxL) - 0.05 * SchematicDiagram.Width & "," & YCanvas(Hy)
            HhandleLt.Data = Geometry.Parse(sData)
            SchematicDiagram.Children.Add(HhandleLt)
            Canvas.SetZIndex(HhandleLt, 99)
            ' Draw handle end circle Left
            CHandle = New Ellipse
            CHandle.Name = "ChandleLt"
            CHandle.Fill = Brushes.Red
            CHandle.Stroke = Brushes.Red
            CHandle.StrokeThickness = 1
            CHandle.IsHitTestVisible = False
            Y1 = YCanvas(Hy)
            X1 = XCanvas(HxL) - 0.05 * SchematicDiagram.Width
            CHandle.Height = 0.015 * SchematicDiagram.Width
            CHandle.Width = 0.015 * SchematicDiagram.Width
            Canvas.SetLeft(CHandle, X1 - (CHandle.Width))
            Canvas.SetTop(CHandle, Y1 - CHandle.Height * 0.5)
            Canvas.SetZIndex(CHandle, 99)
            SchematicDiagram.Children.Add(CHandle)
        End If
    End Sub
    ''' <summary>
    ''' Unlike the horizontal version, the right handle is always drawn. The left one needs HxL &gt;
    ''' 0.
    ''' </summary>
    Private Sub AddVResizeHandle(ByVal HxL As Single, ByVal HxR As Single, ByVal Hy As Single)
        ' Plot the right side resizing handle, and the left one when given
        Dim Mult As Integer = -1
        ' These items only satisfactory to edit by dragging handle left or right
        If ResizeStructure = "Riser" Or ResizeStructure = "Culvert" Or _
            ResizeStructure = "Orifice" Then Mult = 1
        Dim VhandleRt As New Path()
        VhandleRt.Name = "VhandleRt"
        VhandleRt.Stroke = Brushes.Red
        VhandleRt.StrokeThickness = 1
        VhandleRt.Opacity = 0.75
        VhandleRt.IsHitTestVisible = False
        sData = ""
        ' Draw vertical bar
        sData = " M " & XCanvas(HxR) & "," & YCanvas(Hy) - 0.01 * Mult * SchematicDiagram.Width
        sData &= " L " & XCanvas(HxR) & "," & YCanvas(Hy) - 0.05 * Mult * SchematicDiagram.Width
        VhandleRt.Data = Geometry.Parse(sData)
        SchematicDiagram.Children.Add(VhandleRt)
        Canvas.SetZIndex(VhandleRt, 99)

        ' Draw handle end circle Right
        Dim CVhandle As New Ellipse
        CVhandle.Name = "CVhandleRt"
        CVhandle.Fill = Brushes.Red
        CVhandle.Stroke = Brushes.Red
        CVhandle.StrokeThickness = 1
        CVhandle.IsHitTestVisible = False
        Y1 = YCanvas(Hy) - 0.05 * Mult * SchematicDiagram.Width
        X1 = XCanvas(HxR)
        CVhandle.Height = 0.015 * SchematicDiagram.Width
        CVhandle.Width = 0.015 * SchematicDiagram.Width
        Canvas.SetLeft(CVhandle, X1 - CVhandle.Width * 0.5)
        Canvas.SetTop(CVhandle, Y1 - CVhandle.Height * 0.5)
        Canvas.SetZIndex(CVhandle, 99)
        SchematicDiagram.Children.Add(CVhandle)

        If HxL > 0 Then
            Dim VhandleLt As New Path()
            VhandleLt = New Path()
            VhandleLt.Name = "VhandleLt"
            VhandleLt.Stroke = Brushes.Red
            VhandleLt.StrokeThickness = 1
            VhandleLt.Opacity = 0.75
            VhandleLt.IsHitTestVisible = False
            sData = ""
            ' Draw vertical bar
            sData = " M " & XCanvas(HxL) & "," & YCanvas(Hy) - 0.01 * Mult * SchematicDiagram.Width
            sData &= " L " & XCanvas(HxL) & "," & YCanvas(Hy) - 0.05 * Mult * SchematicDiagram.Width
            VhandleLt.Data = Geometry.Parse(sData)
            SchematicDiagram.Children.Add(VhandleLt)
            Canvas.SetZIndex(VhandleLt, 99)

            ' Draw handle end circle Left
            CVhandle = New Ellipse
            CVhandle.Name = "CVhandleLt"
            CVhandle.Fill = Brushes.Red
            CVhandle.Stroke = Brushes.Red
            CVhandle.StrokeThickness = 1
            CVhandle.IsHitTestVisible = False
            Y1 = YCanvas(Hy) - 0.05 * Mult * SchematicDiagram.Width
            X1 = XCanvas(HxL)
            CVhandle.Height = 0.015 * SchematicDiagram.Width
            CVhandle.Width = 0.015 * SchematicDiagram.Width
            Canvas.SetLeft(CVhandle, X1 - CVhandle.Width * 0.5)
            Canvas.SetTop(CVhandle, Y1 - CVhandle.Height * 0.5)
            Canvas.SetZIndex(CVhandle, 99)
            SchematicDiagram.Children.Add(CVhandle)
        End If

    End Sub
    ''' <summary>
    ''' These use their own extents (xMinC..yMaxC) rather than the ones shared by the schematic,
    ''' plan and Sch canvases.
    ''' </summary>
    Public Function XCanvasUGL(ByVal X As Single) As Single
        XCanvasUGL = (X - xMinC) * CanvasUGL.Width / (xMaxC - xMinC)
    End Function
    Public Function YCanvasUGL(ByVal Y As Single) As Single
        YCanvasUGL = CanvasUGL.Height - (Y - yMinC) * _
            CanvasUGL.Height / (yMaxC - yMinC)
    End Function
    Public Function XWorldUGL(ByVal X As Single) As Single
        XWorldUGL = X * (xMaxC - xMinC) / CanvasUGL.Width + xMinC
    End Function
    Public Function YWorldUGL(ByVal Y As Single) As Single
        YWorldUGL = yMinC - (Y - CanvasUGL.Height) * _
            (yMaxC - yMinC) / CanvasUGL.Height
    End Function
    ''' <summary>
    ''' This is a linear map from the world range xMin..xMax onto the canvas width. For example,
    ''' with xMin = -10, xMax = 10 and Width = 400, X = 0 maps to 200. xMax must differ from xMin,
    ''' or the floating-point division gives infinite or NaN coordinates.
    ''' </summary>
    Public Function XCanvas(ByVal X As Single) As Single
        XCanvas = (X - xMin) * SchematicDiagram.Width / _
            (xMax - xMin)
    End Function
    ''' <summary>
    ''' Canvas Y grows downward, so elevation is flipped against the height. For example, with yMin
    ''' = 0, yMax = 20 and Height = 300, Y = 5 maps to 300 - 75 = 225, and YWorld(225) gives back 5.
    ''' </summary>
    Public Function YCanvas(ByVal Y As Single) As Single
        YCanvas = SchematicDiagram.Height - (Y - yMin) * _
            SchematicDiagram.Height / (yMax - yMin)
    End Function
    Public Function XWorld(ByVal X As Single) As Single
        XWorld = X * (xMax - xMin) / SchematicDiagram.Width + xMin
    End Function
    Public Function YWorld(ByVal Y As Single) As Single
        YWorld = yMin - (Y - SchematicDiagram.Height) * _
            (yMax - yMin) / SchematicDiagram.Height
    End Function

    ''' <summary>
    ''' This shares the schematic's world extents but scales to CanvasPlPr's own size.
    ''' </summary>
    Public Function XCanvasPlPr(ByVal X As Single) As Single
        XCanvasPlPr = (X - xMin) * CanvasPlPr.Width / _
            (xMax - xMin)
    End Function
    Public Function YCanvasPlPr(ByVal Y As Single) As Single
        YCanvasPlPr = CanvasPlPr.Height - (Y - yMin) * _
            CanvasPlPr.Height / (yMax - yMin)
    End Function
    Public Function XWorldPlPr(ByVal X As Single) As Single
        XWorldPlPr = X * (xMax - xMin) / CanvasPlPr.Width + xMin
    End Function
    Public Function YWorldPlPr(ByVal Y As Single) As Single
        YWorldPlPr = yMin - (Y - CanvasPlPr.Height) * _
            (yMax - yMin) / CanvasPlPr.Height
    End Function
    Public Function XCanvasSch(ByVal X As Single) As Single
        XCanvasSch = (X - xMin) * CanvasSch.Width / _
            (xMax - xMin)
    End Function
    Public Function YCanvasSch(ByVal Y As Single) As Single
        YCanvasSch = CanvasSch.Height - (Y - yMin) * _
            CanvasSch.Height / (yMax - yMin)
    End Function
    Public Function XWorldSch(ByVal X As Single) As Single
        XWorldSch = X * (xMax - xMin) / CanvasSch.Width + xMin
    End Function
    Public Function YWorldSch(ByVal Y As Single) As Single
        YWorldSch = yMin - (Y - CanvasSch.Height) * _
            (yMax - yMin) / CanvasSch.Height
    End Function

    Private Sub SchematicDiagram_MouseDown(ByVal sender As Object, _
           ByVal e As System.Windows.Input.MouseButtonEventArgs) _
           Handles SchematicDiagram.MouseDown
        ' Resize is cleared on every press, so a click that selects nothing drops any resize in
        ' progress on the redraw.
        Resize = False
        MousePoint = Mouse.GetPosition(SchematicDiagram)
        HitPathName = ""
        Dim HitResultObject As HitTestResult = VisualTreeHelper.HitTest(SchematicDiagram, MousePoint)
        If HitResultObject.VisualHit.GetType() = GetType(Path) Or HitResultObject.VisualHit.GetType() = GetType(Ellipse) Then
            ' NameProperty is shared by all framework elements, so reading it through Path also
            ' returns the name of a hit Ellipse.
            HitPathName = HitResultObject.VisualHit.GetValue(Path.NameProperty)
            ' A double-click chooses which structure to resize. A single click only matters on a
            ' handle.
            If e.ClickCount > 1 Then
                ' CurrentOutlet stays 0 when the hit part is not editable. Culvert and Riser both
                ' edit outlet 1.
                CurrentOutlet = 0
                Select Case HitPathName
                    Case "Culvert"
                        If CSN(1, Rno) = 1 Then Resize = True : ResizeStructure = "Culvert" : CurrentOutlet = 1
                    Case "Orifice2"
                        ' Orifices and weirs are not editable in the side view.
                        If SideView = True Then Exit Select
                        If CSN(2, Rno) = 1 Then Resize = True : ResizeStructure = "Orifice" : CurrentOutlet = 2
                    Case "Orifice3"
                        If SideView = True Then Exit Select
                        If CSN(3, Rno) = 1 Then Resize = True : ResizeStructure = "Orifice" : CurrentOutlet = 3
                    Case "Orifice4"
                        If SideView = True Then Exit Select
                        If CSN(4, Rno) = 1 Then Resize = True : ResizeStructure = "Orifice" : CurrentOutlet = 4
                    Case "Riser"
                        Resize = True : ResizeStructure = "Riser" : CurrentOutlet = 1
                    Case "Weir2"
                        If SideView = True Then Exit Select
                        If WType(2, Rno) <> "Compound" Then
                            ' For weirs, ResizeStructure holds the weir type itself. Compound
                            ' weirs are refused and left to the input table.
                            Resize = True : ResizeStructure = WType(2, Rno) : CurrentOutlet = 2
                        Else
                            Msg = "Cannot graphically edit compound weirs." & vbCr & "Please use Input Table."
                            MessageBox.Show(Msg, "Edit Outlet Structure", MessageBoxButton.OK)
                        End If
                    Case "Weir3"
                        If SideView = True Then Exit Select
                        If WType(3, Rno) <> "Compound" Then
                            Resize = True : ResizeStructure = WType(3, Rno) : CurrentOutlet = 3
                        Else
                            Msg = "Cannot graphically edit compound weirs." & vbCr & "Please use Input Table."
                            MessageBox.Show(Msg, "Edit Outlet Structure", MessageBoxButton.OK)
                        End If
                    Case "Weir4"
                        If SideView = True Then Exit Select
                        If WType(4, Rno) <> "Compound" Then
                            Resize = True : ResizeStructure = WType(4, Rno) : CurrentOutlet = 4
                        Else
                            Msg = "Cannot graphically edit compound weirs." & vbCr & "Please use Input Table."
                            MessageBox.Show(Msg, "Edit Outlet Structure", MessageBoxButton.OK)
                        End If
                    Case "PerfRiser"
                        ' PerfRiser edits outlet 5, using CulvType(5, Rno) as the structure kind.
                        Resize = True : ResizeStructure = CulvType(5, Rno) : CurrentOutlet = 5
                    Case "Tailwater"

                    Case "Exfiltration"

                End Select
            Else
                If HitPathName.Contains("handle") Then
                    Resize = True
                    IsDragging = True
                    ' The drag start is stored in world units, not pixels.
                    StartX = XWorld(MousePoint.X)
                    StartY = YWorld(MousePoint.Y)
                End If
            End If
            ' This redraws after any path or ellipse hit, so handles appear or vanish to match
            ' Resize.
            PlotNewSchematic()

        ElseIf HitResultObject.VisualHit.GetType() = GetType(TextBlock) Then
            HitPathName = HitResultObject.VisualHit.GetValue(TextBlock.NameProperty)
            If HitPathName = "Front" Then
                SideView = False : PlanView = False
                PlotNewSchematic()
                StructurePlotGrid.ShowMarquee = True
                SetupOutletsOutputGrid()
            ElseIf HitPathName = "Side" Then
                SideView = True : PlanView = False
                PlotNewSchematic()
                StructurePlotGrid.ShowMarquee = True
                SetupOutletsOutputGrid()
            ElseIf HitPathName = "Plan" Then
                ' The plan view leaves SideView as it was. Front and Side both clear PlanView.
                PlanView = True
                PlotSchematicPlan()
                StructurePlotGrid.ShowMarquee = False
                SetupOutletsOutputGrid()
            End If
        End If
    End Sub


End Class
