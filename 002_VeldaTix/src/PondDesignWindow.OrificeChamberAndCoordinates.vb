' Draws the outlet chamber of the pond schematic and the red resize handles onto the
' SchematicDiagram canvas, and converts design coordinates into canvas pixels. Each shape is built
' as a path-markup string in the shared sData field, using the shared X1/Y1/X2/Y2 fields as
' scratch points, then parsed with Geometry.Parse and added to the canvas children. Every position
' passes through XCanvas and YCanvas, so xMin, xMax, yMin, yMax and the canvas size must be set
' before drawing. Invariant culture keeps periods as decimal separators, because commas already
' separate the coordinates in the markup.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes

Partial Public Class PondDesignWindow
    Inherits Window

    ''' <summary>
    ''' Adj shifts the whole structure sideways in design units. The routine draws the chamber body,
    ''' then both outside walls as one path, then an inner wall if the side view shows another
    ''' outlet.
    ''' </summary>
    Private Sub DrawChamberStructure(ByVal Adj As Single)

        Dim ChamberFillBrush As New SolidColorBrush(Color.FromRgb(230, 230, 230))
        Dim r As New Path

        'Draw Orifice Chamber
        If Resize = True Then
            r.IsHitTestVisible = False
        Else
            r.IsHitTestVisible = True
        End If
        r.ToolTip = "Chamber Outlet Structure"
        sData = ""
        r.Stroke = Brushes.Gray
        r.Fill = ChamberFillBrush
        r.Opacity = 1.0
        r.StrokeThickness = 2

        'Draw chamber 
        X1 = XCanvas(-1.0 * RiserWid * 0.5 + Adj)
        Y1 = YCanvas(CurrentTopOfPond(Rno))

        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        X2 = XCanvas(1.0 * RiserWid * 0.5 + Adj)
        Y2 = Y1
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Dim Hstr As Single
        ' The bottom is the CSI(1, Rno) level only when outlet 1 has a positive CSR, is active,
        ' and its CSI lies strictly between 0 and Ele(0, Rno). Otherwise the bottom is Ele(0,
        ' Rno). For example, with Ele 100 and CSI 98 the bottom is 98, and with CSI 0 it is 100.
        If CSR(1, Rno) > 0 And ActiveCulv(1, Rno) = True And CSI(1, Rno) < Ele(0, Rno) And CSI(1, Rno) > 0 Then
            Hstr = YCanvas(CSI(1, Rno))
        Else
            Hstr = YCanvas(Ele(0, Rno))
        End If
        Y2 = Hstr
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = X1
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        r.Data = Geometry.Parse(sData)
        SchematicDiagram.Children.Add(r)

        ' Both walls share one Path; the second " M " in the string starts a separate closed
        ' figure.
        r = New Path
        r.ToolTip = "Chamber Structure Outside Walls"
        sData = ""
        r.Stroke = Brushes.Gray
        r.Fill = Brushes.WhiteSmoke
        r.StrokeThickness = 2
        'From left corner of structure 
        X1 = XCanvas(-1.0 * RiserWid * 0.5 - (0.33 * SIFeetFactor) + Adj)
        Y1 = YCanvas(CurrentTopOfPond(Rno))
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        X2 = XCanvas(-1.0 * RiserWid * 0.5 + Adj)
        Y2 = Y1
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y2 = Hstr
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = X1
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        'From right corner of structure 
        X1 = XCanvas(1.0 * RiserWid * 0.5 + Adj)
        Y1 = YCanvas(CurrentTopOfPond(Rno))
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        X2 = XCanvas(1.0 * RiserWid * 0.5 + (0.33 * SIFeetFactor) + Adj)
        Y2 = Y1
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y2 = Hstr
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = X1
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        r.Data = Geometry.Parse(sData)
        SchematicDiagram.Children.Add(r)

        ' Only outlets 2 through MaxOutlets are scanned. The first active outlet with a positive
        ' CSR, or the first active weir with a positive WSL, sets the flag and ends the loop.
        Dim WeirFacingOrifce As Boolean
        WeirFacingOrifce = False
        For j As Integer = 2 To MaxOutlets
            If CSR(j, Rno) > 0 And ActiveCulv(j, Rno) = True Then
                WeirFacingOrifce = True
                Exit For
            End If
            If ActiveWeir(j, Rno) = True And WSL(j, Rno) > 0 Then
                WeirFacingOrifce = True
                Exit For
            End If
        Next


        ' The inner wall is 0.25 * SIFeetFactor wide and centred on Adj. It is drawn only in the
        ' side view.
        If SideView = True And WeirFacingOrifce = True Then

            r = New Path
            r.ToolTip = "Inside Weir Wall"
            sData = ""
            r.Stroke = Brushes.Gray
            r.Fill = Brushes.WhiteSmoke
            r.StrokeThickness = 2
            X1 = XCanvas(-1.0 * 0.125 * SIFeetFactor + Adj)
            Y1 = YCanvas(CurrentTopOfPond(Rno))
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            X2 = XCanvas(1.0 * 0.125 * SIFeetFactor + Adj)
            Y2 = Y1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Y2 = Hstr
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            X2 = X1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            r.Data = Geometry.Parse(sData)
            SchematicDiagram.Children.Add(r)
        End If

    End Sub

    ''' <summary>
    ''' HxL and HxR are left and right design x positions, and Hy is a design height. The right
    ''' handle is a line from 1% to 5% of the canvas width beyond XCanvas(HxR), ending in a dot. For
    ''' example, a canvas 800 wide gives a line from +8 to +40 px and a dot 12 px across.
    ''' </summary>
    Private Sub AddHResizeHandle(ByVal HxL As Single, ByVal HxR As Single, ByVal Hy As Single)
        ' HhandleRt is stored in a field even when HxR is not positive and the path is never added
        ' to the canvas.
        HhandleRt = New Path
        HhandleRt.Name = "HhandleRt"
        HhandleRt.Stroke = Brushes.Red
        HhandleRt.StrokeThickness = 1
        HhandleRt.Opacity = 0.75
        ' The handles ignore mouse input, so they act only as visual markers.
        HhandleRt.IsHitTestVisible = False
        sData = ""
        sData = " M " & Convert.ToString(XCanvas(HxR) + (0.01 * SchematicDiagram.Width), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Hy), CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(XCanvas(HxR) + (0.05 * SchematicDiagram.Width), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Hy), CultureInfo.InvariantCulture)
        If HxR > 0 Then
            HhandleRt.Data = Geometry.Parse(sData)
            SchematicDiagram.Children.Add(HhandleRt)
            ' A z-index of 99 lifts the handle above shapes that have a lower z-index.
            Panel.SetZIndex(HhandleRt, 99)
        End If

        Dim ChandleRt As New Ellipse
        ChandleRt.Name = "ChandleRt"
        ChandleRt.Fill = Brushes.Red
        ChandleRt.Stroke = Brushes.Red
        ChandleRt.StrokeThickness = 1
        ChandleRt.IsHitTestVisible = False
        Y1 = YCanvas(Hy)
        X1 = XCanvas(HxR) + (0.05 * SchematicDiagram.Width)
        ChandleRt.Height = 0.015 * SchematicDiagram.Width
        ChandleRt.Width = 0.015 * SchematicDiagram.Width
        Canvas.SetLeft(ChandleRt, X1)
        ' Subtracting half the dot height centres the dot vertically on the Hy line.
        Canvas.SetTop(ChandleRt, Y1 - (ChandleRt.Height * 0.5))
        If HxR > 0 Then
            SchematicDiagram.Children.Add(ChandleRt)
            Panel.SetZIndex(ChandleRt, 99)
        End If

        ' A left handle is drawn only when HxL is nonzero, so a zero HxL means there is no left
        ' handle.
        If HxL <> 0 Then
            Dim HhandleLt As New Path
            HhandleLt.Name = "HhandleLt"
            HhandleLt.Stroke = Brushes.Red
            HhandleLt.StrokeThickness = 1
            HhandleLt.Opacity = 0.75
            HhandleLt.IsHitTestVisible = False
            sData = ""
            sData = " M " & Convert.ToString(XCanvas(HxL) - (0.01 * SchematicDiagram.Width), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Hy), CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(XCanvas(HxL) - (0.05 * SchematicDiagram.Width), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Hy), CultureInfo.InvariantCulture)

            HhandleLt.Data = Geometry.Parse(sData)
            SchematicDiagram.Children.Add(HhandleLt)
            Panel.SetZIndex(HhandleLt, 99)

            Dim ChandleLt As New Ellipse
            ChandleLt.Name = "ChandleLt"
            ChandleLt.Fill = Brushes.Red
            ChandleLt.Stroke = Brushes.Red
            ChandleLt.StrokeThickness = 1
            ChandleLt.IsHitTestVisible = False
            Y1 = YCanvas(Hy)
            X1 = XCanvas(HxL) - (0.05 * SchematicDiagram.Width)
            ChandleLt.Height = 0.015 * SchematicDiagram.Width
            ChandleLt.Width = 0.015 * SchematicDiagram.Width
            ' Shifting left by the dot width places the dot outside the line end, mirroring the
            ' right dot, whose left edge starts at its line end.
            Canvas.SetLeft(ChandleLt, X1 - ChandleLt.Width)
            Canvas.SetTop(ChandleLt, Y1 - (ChandleLt.Height * 0.5))
            Panel.SetZIndex(ChandleLt, 99)
            SchematicDiagram.Children.Add(ChandleLt)
        End If

    End Sub


#Region "Canvas Coordinate Conversions"
    ''' <summary>
    ''' Maps x linearly onto CanvasUGL, so xMinC lands at 0 and xMaxC lands at the canvas width.
    ''' </summary>
    Public Function XCanvasUGL(ByVal X As Single)
        Return (X - xMinC) * CanvasUGL.Width / (xMaxC - xMinC)
    End Function

    ''' <summary>
    ''' This is a linear map from the range xMin to xMax onto 0 to the canvas width. For example,
    ''' with xMin 0, xMax 50 and width 500, an X of 10 becomes 100.
    ''' </summary>
    Public Function XCanvas(ByVal X As Single)
        Return (X - xMin) * SchematicDiagram.Width / (xMax - xMin)
    End Function
    ''' <summary>
    ''' Canvas y grows downward, so the result is flipped: yMin maps to the canvas height and yMax
    ''' maps to 0. For example, with yMin 90, yMax 110 and height 400, a Y of 100 gives 400 - 200 =
    ''' 200.
    ''' </summary>
    Public Function YCanvas(ByVal Y As Single)
        Return SchematicDiagram.Height - ((Y - yMin) * SchematicDiagram.Height / (yMax - yMin))
    End Function
#End Region

End Class
