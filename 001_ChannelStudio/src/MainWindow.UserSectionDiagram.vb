' Draws onto the window's WPF canvases and switches its tabs: PlotChUserDefDiagram paints a fixed
' sketch of a user-defined channel section on CanvasCh, DrawBrCulvSectionLine paints a bridge,
' culvert or weir marker for section Z on Canvas1, GetScx picks an axis step from a coordinate
' range, and the tab and resize handlers size canvases to their scroll viewers and replot. Every
' shape is built the same way: the shared string field sData is reset, path commands (" M x,y", "
' L x,y", " Z") are appended to it, and the finished string becomes a Path through Geometry.Parse.
' DrawLineArrow only appends to sData, so it has to run after sData is reset for a path and before
' that path's Parse, or its arrowhead lands in the wrong shape. Coordinates are written with the
' invariant culture so the decimal separator is always a point, because Parse would read a comma
' as a coordinate separator.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Controls


Imports C1.WPF.FlexGrid

Imports C1.WPF


Imports System.Windows.Media.Animation
Imports System.Windows.Shapes
Imports System.Windows.Markup
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window


#Region "Variable Declarations"

    'Variables for Section drawing

#End Region

    ''' <summary>
    ''' Builds the sketch entirely from hard-coded diagram units, each passed through XCanvasCh or
    ''' YCanvasCh before use, and clears CanvasCh first so repeated calls do not stack copies.
    ''' Elements are added in order (axes, level line, arrowhead, short strokes, outline, dots,
    ''' labels), so later ones are painted over earlier ones.
    ''' </summary>
    Public Sub PlotChUserDefDiagram()
        Dim MyLabel As Label
        Dim MyLabelSize As System.Windows.Size

        Dim sFontSize As Double = 12

        Dim DiagramPath As New Path

        CanvasCh.Children.Clear()

        'Setting up of drawing
        yMaxS = 60 : yMinS = 0 : xMaxS = 100 : xMinS = 0
        DiagramPath = New Path : sData = ""
        DiagramPath.Stroke = Brushes.DimGray
        DiagramPath.StrokeThickness = 3

        'Draw the y and x axis
        X1 = XCanvasCh(10) : Y1 = YCanvasCh(55) : X2 = X1 : Y2 = YCanvasCh(14)
        ' The vertical axis runs from 55 down to 14, and DrawLineArrow appends its head to the
        ' same sData with the tip at the first point (10,55), so the axis line and its head are
        ' stroked as one path.
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DrawLineArrow(X1, X2, Y1, Y2)
        X1 = XCanvasCh(9) : Y1 = YCanvasCh(15) : X2 = XCanvasCh(90) : Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ' The arguments are swapped relative to the call above so the tip sits at the far end
        ' (90,15) of the horizontal axis rather than at its start.
        DrawLineArrow(X2, X1, Y2, Y1)
        DiagramPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(DiagramPath)
        'Draw the Label
        MyLabel = New Label()
        MyLabel.Content = "Elev"
        MyLabel.Foreground = Brushes.DimGray
        MyLabel.FontFamily = New FontFamily("Arial")
        MyLabel.FontSize = 14
        ' Measuring with unlimited space gives the label's natural DesiredSize, which the
        ' placement below uses: subtracting the full width puts the label's right edge on the
        ' point and subtracting half the height centres it vertically, so "Elev" sits just left of
        ' the top of the vertical axis.
        MyLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        MyLabelSize = MyLabel.DesiredSize
        X1 = XCanvasCh(9) : Y1 = YCanvasCh(55)
        Canvas.SetLeft(MyLabel, X1 - 1 * (MyLabelSize.Width)) : Canvas.SetTop(MyLabel, Y1 - 0.5 * MyLabelSize.Height)
        CanvasCh.Children.Add(MyLabel)

        'Draw the lables of the axis
        MyLabel = New Label()
        MyLabel.Content = "0"
        MyLabel.Foreground = Brushes.DimGray
        MyLabel.FontFamily = New FontFamily("Arial")
        MyLabel.FontSize = 14
        MyLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        MyLabelSize = MyLabel.DesiredSize
        X1 = XCanvasCh(9) : Y1 = YCanvasCh(15)
        Canvas.SetLeft(MyLabel, X1 - 1 * (MyLabelSize.Width)) : Canvas.SetTop(MyLabel, Y1 - 0.5 * MyLabelSize.Height)
        CanvasCh.Children.Add(MyLabel)

        MyLabel = New Label()
        MyLabel.Content = "0"
        MyLabel.Foreground = Brushes.DimGray
        MyLabel.FontFamily = New FontFamily("Arial")
        MyLabel.FontSize = 14
        MyLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        MyLabelSize = MyLabel.DesiredSize
        X1 = XCanvasCh(10) : Y1 = YCanvasCh(14)
        ' This "0" is centred horizontally under the bottom of the vertical axis with its top edge
        ' on the point, while the previous "0" is right-aligned beside the left end of the
        ' horizontal axis.
        Canvas.SetLeft(MyLabel, X1 - 0.5 * (MyLabelSize.Width)) : Canvas.SetTop(MyLabel, Y1 + 0 * MyLabelSize.Height)
        CanvasCh.Children.Add(MyLabel)

        MyLabel = New Label()
        MyLabel.Content = "Station"
        MyLabel.Foreground = Brushes.DimGray
        MyLabel.FontFamily = New FontFamily("Arial")
        MyLabel.FontSize = 14
        MyLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        MyLabelSize = MyLabel.DesiredSize
        X1 = XCanvasCh(90) : Y1 = YCanvasCh(14)
        Canvas.SetLeft(MyLabel, X1 - 0.5 * (MyLabelSize.Width)) : Canvas.SetTop(MyLabel, Y1 - 0 * MyLabelSize.Height)
        CanvasCh.Children.Add(MyLabel)

        DiagramPath = New Path
        sData = ""
        DiagramPath.Stroke = HGLBrush
        DiagramPath.StrokeThickness = 3
        ' Level line drawn with HGLBrush across stations 30 to 70 at elevation 35, inside the
        ' channel outline drawn further down.
        X1 = XCanvasCh(30) : Y1 = YCanvasCh(35) : X2 = XCanvasCh(70) : Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DiagramPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(DiagramPath)

        DiagramPath = New Path
        sData = ""
        DiagramPath.Stroke = HGLBrush
        DiagramPath.StrokeThickness = 4
        DiagramPath.Fill = HGLBrush
        X1 = XCanvasCh(50) : Y1 = YCanvasCh(36.25) : X2 = X1 : Y2 = YCanvasCh(46)
        ' sData was just emptied, so this path holds only the closed arrowhead triangle and no
        ' shaft; with Fill also set it renders as a solid head whose tip is at (50,36.25),
        ' pointing along the direction from (50,46) toward that tip, just beyond the line at 35.
        DrawLineArrow(X1, X2, Y1, Y2)
        DiagramPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(DiagramPath)

        'Measure
        DiagramPath = New Path
        sData = ""
        DiagramPath.Stroke = HGLBrush
        DiagramPath.StrokeThickness = 1
        ' Two thin strokes under the level line, each shorter than the one above it (45 to 55 at
        ' 34, then 47 to 53 at 33), share one path because each starts with its own M command.
        X1 = XCanvasCh(45) : Y1 = YCanvasCh(34) : X2 = XCanvasCh(55) : Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X1 = XCanvasCh(47) : Y1 = YCanvasCh(33) : X2 = XCanvasCh(53) : Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DiagramPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(DiagramPath)

        DiagramPath = New Path
        sData = ""
        DiagramPath.Stroke = Brushes.DarkSlateGray
        DiagramPath.StrokeThickness = 3
        ' One open polyline: after the first M every point is an L from the previous one, and only
        ' the coordinate that changes is reassigned between steps, so X2 or Y2 carries over. The
        ' vertices in order are (20,40), (30,40), (30,30), (40,30), (45,20), (60,20), (60,25),
        ' (70,25), (70,40), (80,40).
        X1 = XCanvasCh(20) : Y1 = YCanvasCh(40) : X2 = XCanvasCh(30) : Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y2 = YCanvasCh(30)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(40)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(45) : Y2 = YCanvasCh(20)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(60)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y2 = YCanvasCh(25)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(70)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y2 = YCanvasCh(40)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(80)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DiagramPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(DiagramPath)

        'The user defined channel with ten points is drawn
        Dim xPt() As Single = {20, 30, 30, 40, 45, 60, 60, 70, 70, 80}
        ' These ten pairs are the outline's vertices above, index by index, so each dot lands on a
        ' corner of that outline; editing one list without the other moves dots off the line.
        Dim yPt() As Single = {40, 40, 30, 30, 20, 20, 25, 25, 40, 40}
        Dim MyEllipse As Ellipse = New Ellipse
        ' A fresh ellipse is created at the end of each pass because a WPF element can have only
        ' one parent, so adding the same instance twice would throw. Width is copied from Height
        ' so each dot is a circle, centred on its point by subtracting half its size.
        For X = 0 To UBound(xPt)
            MyEllipse.Stroke = Brushes.DarkRed
            MyEllipse.StrokeThickness = 1
            MyEllipse.Fill = Brushes.DarkRed
            MyEllipse.Height = XCanvasCh(1)
            MyEllipse.Width = MyEllipse.Height
            X1 = XCanvasCh(xPt(X)) : Y1 = YCanvasCh(yPt(X))
            Canvas.SetLeft(MyEllipse, X1 - 0.5 * MyEllipse.Width) : Canvas.SetTop(MyEllipse, Y1 - 0.5 * MyEllipse.Height)
            CanvasCh.Children.Add(MyEllipse)
            MyEllipse = New Ellipse
        Next

        'Draw the labels for the coordinates
        MyLabel = New Label()
        MyLabel.Content = "(Sta, Elev)"
        MyLabel.Foreground = Brushes.DimGray
        MyLabel.FontFamily = New FontFamily("Arial")
        MyLabel.FontSize = 14
        MyLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        MyLabelSize = MyLabel.DesiredSize
        X1 = XCanvasCh(71) : Y1 = YCanvasCh(25)
        ' Left edge at station 71, one unit right of vertex (70,25), and vertically centred on it,
        ' so the caption reads beside that corner.
        Canvas.SetLeft(MyLabel, X1 - 0 * (MyLabelSize.Width)) : Canvas.SetTop(MyLabel, Y1 - 0.5 * MyLabelSize.Height)
        CanvasCh.Children.Add(MyLabel)

        'Draw the looking upstream label
        MyLabel = New Label()
        MyLabel.Content = "User-defined"
        MyLabel.Foreground = Brushes.DimGray
        MyLabel.FontFamily = New FontFamily("Arial Bold")
        MyLabel.FontSize = 24
        MyLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        MyLabelSize = MyLabel.DesiredSize
        X1 = XCanvasCh(50) : Y1 = YCanvasCh(3)
        ' The title is centred horizontally on station 50 with its bottom edge on the canvas point
        ' for elevation 3, and the smaller caption below is centred on elevation 2.
        Canvas.SetLeft(MyLabel, X1 - 0.5 * (MyLabelSize.Width)) : Canvas.SetTop(MyLabel, Y1 - 1 * MyLabelSize.Height)
        CanvasCh.Children.Add(MyLabel)

        MyLabel = New Label()
        MyLabel.Content = "Looking upstream"
        MyLabel.Foreground = Brushes.DimGray
        MyLabel.FontFamily = New FontFamily("Arial Italic")
        MyLabel.FontSize = 10
        MyLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        MyLabelSize = MyLabel.DesiredSize
        X1 = XCanvasCh(50) : Y1 = YCanvasCh(2)
        Canvas.SetLeft(MyLabel, X1 - 0.5 * (MyLabelSize.Width)) : Canvas.SetTop(MyLabel, Y1 - 0.5 * MyLabelSize.Height)
        CanvasCh.Children.Add(MyLabel)

    End Sub

    ''' <summary>
    ''' Appends a closed arrowhead triangle to sData with its tip at (DnXcrd, DnYcrd), pointing
    ''' along the direction from the Up point to the Dn point; the parameter order is tip x, tail x,
    ''' tip y, tail y. No shaft is drawn. Example: tip (10,0), tail (0,0) gives dx 10, dy 0, Theta
    ''' 0, wing angles ±π/4 and wing points about (6.46,−3.54) and (6.46,3.54), so the markup is "M
    ''' 6.46,-3.54 L 10,0 L 6.46,3.54 Z".
    ''' </summary>
    Private Sub DrawLineArrow(ByVal DnXcrd As Single, ByVal UpXcrd As Single, ByVal DnYcrd As Single, ByVal UpYcrd As Single)

        'The length of the arrow is "arlen"
        Dim arlen As Single = 5
        Dim Theta As Double
        Dim angle1 As Double
        Dim angle2 As Double
        Dim AndWdcr, YdWidcr, XmyDn1cr, YmyDn1cr, XmyDn2cr, YmyDn2cr As Single

        'Get thedeltas.
        Dim dx As Single = DnXcrd - UpXcrd
        Dim dy As Single = DnYcrd - UpYcrd

        'Get the angle.
        If dx <> 0 Then
            ' Atan alone returns only angles between −π/2 and π/2, so π is added when dx is
            ' negative to reach the left half-plane; dx of zero would divide by zero and is
            ' instead resolved to straight up or down by the sign of dy, and negative results are
            ' then folded into 0 to 2π.
            Theta = Math.Atan(dy / dx)
            If dx < 0 Then Theta += Math.PI
        Else
            If dy < 0 Then
                Theta = 3 * Math.PI / 2
            Else
                Theta = Math.PI / 2
            End If
        End If
        If Theta < 0 Then Theta += 2 * Math.PI


        'Get the points.
        angle1 = Theta + Math.PI / 4
        angle2 = Theta - Math.PI / 4
        ' Subtracting the offsets at Theta ± 45° puts both wing ends behind the tip, back toward
        ' the tail, arlen units away; arlen is in canvas units, so the head keeps its size
        ' whatever the diagram scale.
        YmyDn1cr = DnYcrd - arlen * Math.Sin(angle1)
        YmyDn2cr = DnYcrd - arlen * Math.Sin(angle2)
        XmyDn1cr = DnXcrd - arlen * Math.Cos(angle1)
        XmyDn2cr = DnXcrd - arlen * Math.Cos(angle2)

        sData = sData & " M " & Convert.ToString(XmyDn1cr, CultureInfo.InvariantCulture) & "," & Convert.ToString(YmyDn1cr, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(DnXcrd, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnYcrd, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(XmyDn2cr, CultureInfo.InvariantCulture) & "," & Convert.ToString(YmyDn2cr, CultureInfo.InvariantCulture) & " Z"


    End Sub

    ''' <summary>
    ''' Draws the marker for structure Z on Canvas1 from the point pairs XcrdSB/YcrdSB and
    ''' XcrdST/YcrdST and the centre point XcrdSCL/YcrdSCL: a main line through the centre point
    ''' lying along the direction between the two other points, plus, for narrow structures, a
    ''' thinner path of chevrons at its ends.
    ''' </summary>
    Public Sub DrawBrCulvSectionLine(ByVal Z As Integer)

        Dim SXXb, SXXt, SYYb, SYYt, LXb, LYb, LXt, LYt As Single

        ' Marker width in pixels, converting OverBThickness from model units by the
        ' canvas-width-to-x-range ratio; for example 2 units on an 800-pixel canvas spanning 400
        ' units gives 4, which the next line raises to the 10-pixel minimum.
        sData = "" : Dim lnW As Single = OverBThickness * Canvas1.Width / (xMax - xMin) ' This is line with in pixles

        If lnW < 10F Then lnW = 10.0F

        ' Two passes with the points swapped: pass 0 sets TTheta as the direction from the ST
        ' point toward the SB point, pass 1 the reverse, so each pass works on the opposite side
        ' of the centre point.
        For Y = 0 To 1

            Select Case Y
                Case 0
                    SXXb = XCanvas(XcrdSB(Z)) : SXXt = XCanvas(XcrdST(Z)) : SYYb = YCanvas(YcrdSB(Z)) : SYYt = YCanvas(YcrdST(Z))
                Case 1
                    SXXt = XCanvas(XcrdSB(Z)) : SXXb = XCanvas(XcrdST(Z)) : SYYt = YCanvas(YcrdSB(Z)) : SYYb = YCanvas(YcrdST(Z))
            End Select
            'Get the angle Theta between the up stream arrow and the line.
            Dim dx As Single = SXXb - SXXt
            Dim dy As Single = SYYb - SYYt
            Dim TTheta As Double
            ' Same quadrant handling as in DrawLineArrow: Atan plus π for negative dx, a vertical
            ' direction chosen by the sign of dy when dx is zero, and negative angles moved into 0
            ' to 2π.
            If dx <> 0 Then
                TTheta = Math.Atan(dy / dx)
                If dx < 0 Then TTheta += Math.PI
            Else
                If dy < 0 Then
                    TTheta = 3 * Math.PI / 2
                Else
                    TTheta = Math.PI / 2
                End If
            End If
            If TTheta < 0 Then TTheta += 2 * Math.PI
            'Get the points.
            Dim angle1 As Double = TTheta + Math.PI / 4
            Dim angle2 As Double = TTheta - Math.PI / 4


            Dim XmyD1crX, YmyD1crY, XmyD2crX, YmyD2crY, Xpkr, Ypkr As Single
            ' The chevron vertex sits 1.25·lnW from the centre point along TTheta; its wings are
            ' added, not subtracted, at ±45° and 0.65·lnW long, so each chevron opens away from
            ' the centre. With no Z it stays open, and sData is not reset between passes, so after
            ' both passes it holds one chevron per end.
            Xpkr = XCanvas(XcrdSCL(Z)) + lnW * 1.25 * Math.Cos(TTheta) : Ypkr = YCanvas(YcrdSCL(Z)) + lnW * 1.25 * Math.Sin(TTheta)
            YmyD1crY = Ypkr + lnW * 0.65 * Math.Sin(angle1) : YmyD2crY = Ypkr + lnW * 0.65 * Math.Sin(angle2)
            XmyD1crX = Xpkr + lnW * 0.65 * Math.Cos(angle1) : XmyD2crX = Xpkr + lnW * 0.65 * Math.Cos(angle2)


            sData = sData & " M " & Convert.ToString(XmyD1crX, CultureInfo.InvariantCulture) & "," & Convert.ToString(YmyD1crY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(Xpkr, CultureInfo.InvariantCulture) & "," & Convert.ToString(Ypkr, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(XmyD2crX, CultureInfo.InvariantCulture) & "," & Convert.ToString(YmyD2crY, CultureInfo.InvariantCulture)

            'Exceptional cases where the weir option is selected
            Dim Leng As Single
            ' For a weir sData is emptied on each pass, so no chevrons survive into LPath1, and
            ' the main line reaches only 0.5·lnW to each side instead of 1.25.
            If SectionType(Z) = "Weir" Then sData = "" : Leng = 0.5 Else Leng = 1.25

            ' Pass 0 stores the end on the SB side in LXb/LYb and pass 1 the end on the ST side in
            ' LXt/LYt, so the main line spans 2·Leng·lnW through the centre point; with lnW 10
            ' that is 25 pixels, or 10 for a weir.
            If Y = 0 Then
                LXb = XCanvas(XcrdSCL(Z)) + lnW * Leng * Math.Cos(TTheta) : LYb = YCanvas(YcrdSCL(Z)) + lnW * Leng * Math.Sin(TTheta)
            Else
                LXt = XCanvas(XcrdSCL(Z)) + lnW * Leng * Math.Cos(TTheta) : LYt = YCanvas(YcrdSCL(Z)) + lnW * Leng * Math.Sin(TTheta)
            End If
        Next

        Dim LPath1 As New Path
        LPath1.Stroke = Brushes.Gray
        LPath1.Opacity = 1.0
        LPath1.IsHitTestVisible = True

        'Channel Thickness for Bridge/Culvert/Weir.
        LPath1.StrokeThickness = ChThickness * 0.25 * Canvas1.Width / (xMax - xMin)
        ' The stroke thickness just set scales ChThickness by the same pixel-per-unit ratio as
        ' lnW, at a quarter of it, but without the 10-pixel minimum.
        LPath1.Data = System.Windows.Media.Geometry.Parse(sData)

        Dim LPath As New Path
        ' Colour identifies the structure type; a type outside these three leaves Stroke unset, so
        ' the main line is not painted.
        Select Case SectionType(Z)
            Case "Bridge"
                LPath.Stroke = Brushes.LightGray
            Case "Culvert"
                LPath.Stroke = Brushes.LightGreen
            Case "Weir"
                LPath.Stroke = Brushes.DarkGray
        End Select

        'This code will generate the bridge/culvert lines.
        If BrWid(Z) > 10 * SIFt Then
            ' Structures wider than 10·SIFt are drawn at their width converted to pixels and
            ' without chevrons; narrower ones get a fixed half-lnW width, and LPath1 is added
            ' before LPath so the main line is painted over the chevrons.
            LPath.StrokeThickness = BrWid(Z) * Canvas1.Width / (xMax - xMin)
        Else
            LPath.StrokeThickness = lnW * 0.5
            Canvas1.Children.Add(LPath1)
        End If

        LPath.Opacity = 0.85
        LPath.IsHitTestVisible = True
        ' Name and ToolTip carry the type string, so hovering the line shows it.
        LPath.Name = SectionType(Z)
        LPath.ToolTip = SectionType(Z)
        ' sData is rebuilt from scratch, replacing the chevron markup already parsed into LPath1,
        ' so the main line is a single M–L segment between the two stored ends.
        sData = " M " & Convert.ToString(LXb, CultureInfo.InvariantCulture) & "," & Convert.ToString(LYb, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(LXt, CultureInfo.InvariantCulture) & "," & Convert.ToString(LYt, CultureInfo.InvariantCulture)
        LPath.Data = System.Windows.Media.Geometry.Parse(sData)

        Canvas1.Children.Add(LPath)

    End Sub

    ''' <summary>
    ''' Picks an axis step for the range xMX − xMN from an imperial ladder when GoMetric is False
    ''' and a metric ladder when it equals Error0, which is True; the step is stored in the shared
    ''' field Scx and returned. Bands share end values, but ElseIf takes the first match, so a
    ''' boundary gets the smaller step: an imperial range of exactly 1.0 gives 0.25, and 1200 − 200
    ''' = 1000 gives 50. A zero or negative range falls in the first band; a NaN range fails every
    ''' comparison and reaches the final Else.
    ''' </summary>
    Public Function GetScx(xMX As Double, xMN As Double) As Single
        'Determine plan plot scales
        Dim Error0 As Boolean = True
        ' The return value is always replaced by Scx at the end, so this initial 0.5 is never what
        ' the caller receives.
        GetScx = 0.5

        If GoMetric = False Then
            Dim BSelect As Double = xMX - xMN
            If BSelect <= 0.5 Then
                Scx = 0.1
            ElseIf BSelect >= 0.5 And BSelect <= 1.0 Then
                Scx = 0.25
            ElseIf BSelect >= 1.0 And BSelect <= 4.5 Then
                Scx = 0.5
            ElseIf BSelect >= 4.5 And BSelect <= 15.0 Then
                Scx = 1.0
            ElseIf BSelect >= 15 And BSelect <= 30 Then
                Scx = 2
            ElseIf BSelect >= 30 And BSelect <= 75 Then
                Scx = 5
            ElseIf BSelect >= 75 And BSelect <= 150 Then
                Scx = 10
            ElseIf BSelect >= 150 And BSelect <= 300 Then
                Scx = 20
            ElseIf BSelect >= 300 And BSelect <= 500 Then
                Scx = 25
            ElseIf BSelect >= 500 And BSelect <= 1000 Then
                Scx = 50
            ElseIf BSelect >= 1000 And BSelect <= 2000 Then
                Scx = 100 'Fifth level
            ElseIf BSelect >= 2000 And BSelect <= 4000 Then
                Scx = 200 'Fifth level
            ElseIf BSelect >= 4000 And BSelect <= 5000 Then
                Scx = 250 'Fifth level
            ElseIf BSelect > 5000 Then
                Scx = 500 'Fifth level
            Else
                Scx = 0.5
            End If
        ElseIf GoMetric = Error0 Then

            ' Metric steps grow faster with range than imperial ones: a range of 20 gives 2 in
            ' both ladders, but 60 gives 10 here and 5 in the imperial ladder.
            Dim BSelect As Double = xMX - xMN
            If BSelect <= 0.25 Then
                Scx = 0.05
            ElseIf BSelect >= 0.25 And BSelect <= 1.0 Then
                Scx = 0.1
            ElseIf BSelect >= 1.0 And BSelect <= 4.5 Then
                Scx = 0.25
            ElseIf BSelect >= 4.5 And BSelect <= 10.0 Then
                Scx = 0.5
            ElseIf BSelect >= 10 And BSelect <= 15 Then
                Scx = 1
            ElseIf BSelect >= 15 And BSelect <= 25 Then
                Scx = 2
            ElseIf BSelect >= 25 And BSelect <= 50 Then
                Scx = 5
            ElseIf BSelect >= 50 And BSelect <= 150 Then
                Scx = 10
            ElseIf BSelect >= 150 And BSelect <= 300 Then
                Scx = 20
            ElseIf BSelect >= 300 And BSelect <= 600 Then
                Scx = 50
            ElseIf BSelect > 600 Then
                Scx = 100
            Else
                Scx = 0.5
            End If

        End If

        GetScx = Scx

    End Function
    'Resizing of Canvas space
    Private Sub MainWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        ' Keeps each of the four canvases the same size as its paired scroll viewer, so drawing
        ' that scales by canvas size, as DrawBrCulvSectionLine does with Canvas1.Width, follows
        ' the window.
        Canvas1.Height = ScrollViewer1.ActualHeight
        Canvas1.Width = ScrollViewer1.ActualWidth
        CanvasCh.Height = ScrollViewerSec.ActualHeight
        CanvasCh.Width = ScrollViewerSec.ActualWidth
        CanvasPl.Height = ScrollViewer3.ActualHeight
        CanvasPl.Width = ScrollViewer3.ActualWidth
        CanvasPr.Height = ScrollViewer4.ActualHeight
        CanvasPr.Width = ScrollViewer4.ActualWidth
    End Sub

    ''' <summary>
    ''' Hides every plan and surface option group, sizes CanvasCh to its scroll viewer so the replot
    ''' uses the current size, then replots the section.
    ''' </summary>
    Private Sub TabXSections_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles TabXSections.MouseUp

        PlanViewOptions.Visibility = Windows.Visibility.Hidden
        GroupFont.Visibility = Windows.Visibility.Hidden
        StaIncGroup.Visibility = Windows.Visibility.Hidden
        ChannelWidth.Visibility = Windows.Visibility.Hidden
        TINSurfaceOptions.Visibility = Windows.Visibility.Hidden
        ZText.Visibility = Windows.Visibility.Hidden

        CanvasCh.Height = ScrollViewerSec.ActualHeight
        CanvasCh.Width = ScrollViewerSec.ActualWidth

        ' When SecNo is still 0, section 1 is selected and the input grid set up before plotting;
        ' later visits keep whatever section is current. The Plan and Profile tabs apply the same
        ' rule.
        If SecNo = 0 Then
            SecNo = 1
            SetupSectionInputGrid()
        End If

        PlotChSec()

    End Sub

    Private Sub TabPlan_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles TabPlan.MouseUp

        PlanViewOptions.Visibility = Windows.Visibility.Hidden
        GroupFont.Visibility = Windows.Visibility.Hidden
        StaIncGroup.Visibility = Windows.Visibility.Hidden
        ChannelWidth.Visibility = Windows.Visibility.Hidden

        ' The surface options and ZText follow SurfaceON on this tab and the Model tab, while the
        ' section and profile tabs always hide them.
        If SurfaceON Then TINSurfaceOptions.Visibility = Windows.Visibility.Visible : ZText.Visibility = Windows.Visibility.Visible Else TINSurfaceOptions.Visibility = Windows.Visibility.Hidden : ZText.Visibility = Windows.Visibility.Hidden

        CanvasPl.Height = ScrollViewer3.ActualHeight
        CanvasPl.Width = ScrollViewer3.ActualWidth

        If SecNo = 0 Then
            SecNo = 1
            SetupSectionInputGrid()
        End If

        PlotPlanNew()

    End Sub

    ''' <summary>
    ''' Only resizes Canvas1 and shows the plan-view option groups; unlike the other tab handlers it
    ''' neither replots nor touches SecNo.
    ''' </summary>
    Private Sub TabModel_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles TabModel.MouseUp

        Canvas1.Height = ScrollViewer1.ActualHeight
        Canvas1.Width = ScrollViewer1.ActualWidth

        PlanViewOptions.Visibility = Windows.Visibility.Visible
        GroupFont.Visibility = Windows.Visibility.Visible
        StaIncGroup.Visibility = Windows.Visibility.Visible
        ChannelWidth.Visibility = Windows.Visibility.Visible

        If SurfaceON Then TINSurfaceOptions.Visibility = Windows.Visibility.Visible : ZText.Visibility = Windows.Visibility.Visible Else TINSurfaceOptions.Visibility = Windows.Visibility.Hidden : ZText.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub TabProfile_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles TabProfile.MouseUp

        PlanViewOptions.Visibility = Windows.Visibility.Hidden
        GroupFont.Visibility = Windows.Visibility.Hidden
        StaIncGroup.Visibility = Windows.Visibility.Hidden
        ChannelWidth.Visibility = Windows.Visibility.Hidden
        TINSurfaceOptions.Visibility = Windows.Visibility.Hidden
        ZText.Visibility = Windows.Visibility.Hidden

        CanvasPr.Height = ScrollViewer4.ActualHeight
        CanvasPr.Width = ScrollViewer4.ActualWidth

        If SecNo = 0 Then

            SecNo = 1
            SetupSectionInputGrid()

        End If

        PlotProf()

    End Sub

End Class
