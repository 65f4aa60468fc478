Imports System.Globalization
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
        ' Mult sets which way the bars point. Each bar runs from 0.01 to 0.05 of the diagram width
        ' away from Hy's canvas y. With Mult = 1 it goes toward smaller canvas y, and with -1
        ' toward larger.
        Dim VhandleRt As New Path()
        VhandleRt.Name = "VhandleRt"
        VhandleRt.Stroke = Brushes.Red
        VhandleRt.StrokeThickness = 1
        VhandleRt.Opacity = 0.75
        ' Clicks pass through the handle shapes. The drag code identifies a handle by the Name
        ' given here, matching "VhandleRt", "CVhandleRt" and their Lt twins.
        VhandleRt.IsHitTestVisible = False
        ' sData and the X1 and Y1 fields are shared across the class, so each drawing step
        ' rebuilds them before use.
        sData = ""
        ' Draw vertical bar
        sData = " M " & Convert.ToString(XCanvas(HxR), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Hy) - 0.01 * Mult * SchematicDiagram.Width, CultureInfo.InvariantCulture)
        sData &= " L " & Convert.ToString(XCanvas(HxR), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Hy) - 0.05 * Mult * SchematicDiagram.Width, CultureInfo.InvariantCulture)
        ' InvariantCulture keeps '.' as the decimal mark. A comma decimal would clash with the
        ' commas separating each x,y pair that Geometry.Parse reads.
        VhandleRt.Data = Geometry.Parse(sData)
        SchematicDiagram.Children.Add(VhandleRt)
        ' A z index of 99 keeps the handle above children left at the default of 0.
        Canvas.SetZIndex(VhandleRt, 99)

        ' Draw handle end circle Right
        Dim CVhandle As New Ellipse
        CVhandle.Name = "CVhandleRt"
        CVhandle.Fill = Brushes.Red
        CVhandle.Stroke = Brushes.Red
        CVhandle.StrokeThickness = 1
        CVhandle.IsHitTestVisible = False
        ' The circle is centred on the bar's far end. With a diagram width of 600 it is 9 px
        ' across, so it is offset 4.5 px left and up.
        Y1 = YCanvas(Hy) - 0.05 * Mult * SchematicDiagram.Width
        X1 = XCanvas(HxR)
        CVhandle.Height = 0.015 * SchematicDiagram.Width
        CVhandle.Width = 0.015 * SchematicDiagram.Width
        Canvas.SetLeft(CVhandle, X1 - CVhandle.Width * 0.5)
        Canvas.SetTop(CVhandle, Y1 - CVhandle.Height * 0.5)
        Canvas.SetZIndex(CVhandle, 99)
        SchematicDiagram.Children.Add(CVhandle)

        ' A left position of zero or less means no left handle, so only the right pair is drawn.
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
            sData = " M " & Convert.ToString(XCanvas(HxL), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Hy) - 0.01 * Mult * SchematicDiagram.Width, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(XCanvas(HxL), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Hy) - 0.05 * Mult * SchematicDiagram.Width, CultureInfo.InvariantCulture)
            VhandleLt.Data = Geometry.Parse(sData)
            SchematicDiagram.Children.Add(VhandleLt)
            Canvas.SetZIndex(VhandleLt, 99)

            ' Draw handle end circle Left
            CVhandle = New Ellipse
            ' The right ellipse is already on the canvas, so reusing the variable for the left one
            ' leaves the right one in place.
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
    ''' CanvasUGL uses its own extents, xMinC to yMaxC, and flips y so that larger values sit
    ''' higher. With yMinC 0, yMaxC 10 and height 200, y = 2.5 maps to 200 - 50 = 150.
    ''' </summary>
    Public Function YCanvasUGL(ByVal Y As Single) As Single
        YCanvasUGL = CanvasUGL.Height - (Y - yMinC) * _
            CanvasUGL.Height / (yMaxC - yMinC)
    End Function
    ''' <summary>
    ''' This inverts the x mapping. With xMinC 0, xMaxC 50 and width 500, pixel 100 gives 10.
    ''' </summary>
    Public Function XWorldUGL(ByVal X As Single) As Single
        XWorldUGL = X * (xMaxC - xMinC) / CanvasUGL.Width + xMinC
    End Function
    ''' <summary>
    ''' With the numbers above, pixel 150 gives 0 - (150 - 200) * 10 / 200 = 2.5, which undoes
    ''' YCanvasUGL.
    ''' </summary>
    Public Function YWorldUGL(ByVal Y As Single) As Single
        YWorldUGL = yMinC - (Y - CanvasUGL.Height) * _
            (yMaxC - yMinC) / CanvasUGL.Height
    End Function
    ''' <summary>
    ''' The schematic's pointer readout and drag deltas in this class come from XWorld and YWorld,
    ''' which use the xMin to yMax extents.
    ''' </summary>
    Public Function XWorld(ByVal X As Single) As Single
        XWorld = X * (xMax - xMin) / SchematicDiagram.Width + xMin
    End Function
    ''' <summary>
    ''' Pixel y equal to Height gives yMin, and pixel 0 gives yMax.
    ''' </summary>
    Public Function YWorld(ByVal Y As Single) As Single
        YWorld = yMin - (Y - SchematicDiagram.Height) * _
            (yMax - yMin) / SchematicDiagram.Height
    End Function

    ''' <summary>
    ''' This shares the schematic's world extents but scales to CanvasPlPr's own size.
    ''' </summary>
    Public Function XCanvasPlPr(ByVal X As Single) As Single
        ' If xMax equals xMin, Single division yields Infinity or NaN rather than raising an
        ' exception.
        XCanvasPlPr = (X - xMin) * CanvasPlPr.Width / _
            (xMax - xMin)
    End Function
    ''' <summary>
    ''' With yMin 100, yMax 110 and height 300, y = 104 maps to 300 - 120 = 180.
    ''' </summary>
    Public Function YCanvasPlPr(ByVal Y As Single) As Single
        YCanvasPlPr = CanvasPlPr.Height - (Y - yMin) * _
            CanvasPlPr.Height / (yMax - yMin)
    End Function
    ''' <summary>
    ''' This is the exact inverse of XCanvasPlPr, so a round trip returns the input up to Single
    ''' rounding.
    ''' </summary>
    Public Function XWorldPlPr(ByVal X As Single) As Single
        XWorldPlPr = X * (xMax - xMin) / CanvasPlPr.Width + xMin
    End Function
    Public Function YWorldPlPr(ByVal Y As Single) As Single
        YWorldPlPr = yMin - (Y - CanvasPlPr.Height) * _
            (yMax - yMin) / CanvasPlPr.Height
    End Function
    ''' <summary>
    ''' These repeat the PlPr formulas against CanvasSch's size. One world point therefore lands at
    ''' the same proportional place on each canvas.
    ''' </summary>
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
    ''' <summary>
    ''' Pixel 0 maps to yMax, and pixel Height maps to yMin.
    ''' </summary>
    Public Function YWorldSch(ByVal Y As Single) As Single
        YWorldSch = yMin - (Y - CanvasSch.Height) * _
            (yMax - yMin) / CanvasSch.Height
    End Function


End Class
