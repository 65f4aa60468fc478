' Draws the line numbered LineNo onto Canvas3: its body, an optional water fill, a text label and
' a direction arrow, and the same set again for a diversion's mate line. Each shape is first built
' horizontally, running from CenterlineX minus the reach length to CenterlineX, and is then given
' a RotateTransform by the line's bearing about the centerline point. Positions go through
' XCanvas3/YCanvas3, and widths are scaled by Canvas3.Width / (xMax3 - xMin3). The method reads
' and overwrites class-level working fields (PipeSpan, PipeLen, CurrentX/Y, EndX/Y, sData,
' ConnectingScanIndex), so after the call they hold the values of the last shape drawn.
Imports System.IO
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports System.Windows
Imports System.Windows.Media
Imports System.Globalization


Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' LineNo, CenterlineX/Y and the xMin3/xMax3 extent must be set before the call, since every
    ''' coordinate is derived from them; the method only adds children to Canvas3 and never removes
    ''' any.
    ''' </summary>
    Public Sub DrawOutGoingPipe()

        Dim tf As New RotateTransform
        Dim lbl As System.Windows.Controls.Label
        Dim s As Size
        Dim p As System.Windows.Shapes.Path
        Dim pj As System.Windows.Shapes.Line
        Dim gr As System.Windows.Shapes.Path
        Dim Ds, DsU, DsD, DsJ As Single
        Dim BJ1, BJ2 As Single

        ' LType 3 gets the two-band body plus the optional water fill; every other type is drawn
        ' as one rectangle per barrel.
        If LType(LineNo) = 3 Then
            ' Outer width is the base span plus side slope times rise on each side; for example
            ' PSpan 2, InSx 3 and PRise 0.5 give 2 + 3 * 0.5 * 2 = 5.
            PipeSpan = PSpan(LineNo) + InSx(LineNo) * PRise(LineNo) * 2
            ' A zero width would draw nothing, so MnPS divided by InchesPerFt is used instead.
            If PipeSpan = 0 Then PipeSpan = MnPS / InchesPerFt
            PipeLen = ReachLengths(LineNo)
            pj = New System.Windows.Shapes.Line
            ' A Line's stroke thickness is the band's width across the line, so the world width is
            ' scaled to pixels; the 2-pixel floor keeps very narrow spans visible.
            pj.StrokeThickness = PipeSpan * Canvas3.Width / (xMax3 - xMin3)
            If pj.StrokeThickness < 2 Then pj.StrokeThickness = 2
            pj.Stroke = System.Windows.Media.Brushes.YellowGreen
            ' A flat cap at the far end and a round cap at CenterlineX give the band a rounded end
            ' at the centerline point only.
            pj.StrokeStartLineCap = PenLineCap.Flat
            pj.StrokeEndLineCap = PenLineCap.Round
            pj.X1 = XCanvas3(CenterlineX - PipeLen)
            pj.Y1 = YCanvas3(CenterlineY)
            pj.X2 = XCanvas3(CenterlineX)
            pj.Y2 = pj.Y1
            tf = New RotateTransform
            tf.CenterX = XCanvas3(CenterlineX)
            tf.CenterY = YCanvas3(CenterlineY)
            tf.Angle = Bearing(LineNo)
            pj.RenderTransform = tf
            Canvas3.Children.Add(pj)
            ' The inner band of width PSpan is added after the outer one, so it paints on top and
            ' the outer colour shows only as the side strips.
            pj = New System.Windows.Shapes.Line
            pj.StrokeThickness = PSpan(LineNo) * Canvas3.Width / (xMax3 - xMin3)
            If pj.StrokeThickness < 2 Then pj.StrokeThickness = 2
            pj.Stroke = System.Windows.Media.Brushes.OliveDrab
            pj.StrokeStartLineCap = PenLineCap.Flat
            pj.StrokeEndLineCap = PenLineCap.Round
            pj.X1 = XCanvas3(CenterlineX - PipeLen)
            pj.Y1 = YCanvas3(CenterlineY)
            pj.X2 = XCanvas3(CenterlineX)
            pj.Y2 = pj.Y1
            tf = New RotateTransform
            tf.CenterX = XCanvas3(CenterlineX)
            tf.CenterY = YCanvas3(CenterlineY)
            tf.Angle = Bearing(LineNo)
            pj.RenderTransform = tf
            Canvas3.Children.Add(pj)
            ' The fill needs current results, surface water display switched on and a positive
            ' DepU; And (not AndAlso) evaluates all three terms every time.
            If ResultsAreCurrent And SurfWaterOn And DepU(LineNo) > 0 Then
                gr = New System.Windows.Shapes.Path
                gr.Stroke = Brushes.DodgerBlue
                gr.Fill = Brushes.DodgerBlue
                gr.Opacity = 0.7
                MainMod.sData = ""
                ' Water widths use the same span-plus-slopes rule with depth in place of rise:
                ' DepD sets the width at the far end and DepU the width at CenterlineX.
                DsD = PSpan(LineNo) + InSx(LineNo) * DepD(LineNo) * 2
                DsU = PSpan(LineNo) + InSx(LineNo) * DepU(LineNo) * 2
                CurrentX = XCanvas3(CenterlineX - PipeLen)
                ' The outline starts at the far end on the plus half-width side, runs to the
                ' centerline, turns with an arc, and comes back along the minus side.
                CurrentY = YCanvas3(CenterlineY + DsD * 0.5)
                ' InvariantCulture keeps a period as the decimal separator, because
                ' Geometry.Parse's path syntax would misread a comma decimal produced under other
                ' cultures.
                sData = sData + " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                If Jump(LineNo) Then
                    ' Depth at the jump start is HgJ2 minus (InvD + SLInv * JmpLoc); for example
                    ' HgJ2 10, InvD 8, SLInv 0.01 and JmpLoc 50 give 10 - 8 - 0.5 = 1.5.
                    BJ1 = HgJ2(LineNo) - InvD(LineNo) - SLInv(LineNo) * JmpLoc(LineNo)
                    Ds = PSpan(LineNo) + InSx(LineNo) * BJ1 * 2
                    EndX = XCanvas3(CenterlineX - PipeLen + JmpLoc(LineNo))
                    EndY = YCanvas3(CenterlineY + Ds * 0.5)
                    sData = sData + " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    ' The jump end uses HgJ1 at JmpLoc + JmpLen, so the outline changes width over
                    ' the jump length instead of stepping at a single point.
                    BJ2 = HgJ1(LineNo) - InvD(LineNo) - SLInv(LineNo) * (JmpLoc(LineNo) + JmpLen(LineNo))
                    DsJ = PSpan(LineNo) + InSx(LineNo) * BJ2 * 2
                    EndX = XCanvas3(CenterlineX - PipeLen + JmpLoc(LineNo) + JmpLen(LineNo))
                    EndY = YCanvas3(CenterlineY + DsJ * 0.5)
                    sData = sData + " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                End If
                EndX = XCanvas3(CenterlineX)
                EndY = YCanvas3(CenterlineY + DsU * 0.5)
                sData = sData + " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                'Arc
                Dim x, y As Single
                ' The arc radius is half the centerline water width, converted with the horizontal
                ' scale; rx and ry are set equal.
                x = DsU * 0.5 * Canvas3.Width / (xMax3 - xMin3)
                y = x
                EndY = YCanvas3(CenterlineY - DsU * 0.5)
                ' EndX still holds CenterlineX from the previous point, so the arc joins plus
                ' DsU/2 to minus DsU/2 across the centerline end, with rotation 90 and the
                ' large-arc and sweep flags both 1.
                sData = sData + " A " & Convert.ToString(x, CultureInfo.InvariantCulture) & "," & Convert.ToString(y, CultureInfo.InvariantCulture) & ",90,1,1," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                ' The return side visits the jump points in reverse order so the polygon does not
                ' cross itself.
                If Jump(LineNo) Then
                    EndX = XCanvas3(CenterlineX - PipeLen + JmpLoc(LineNo) + JmpLen(LineNo))
                    EndY = YCanvas3(CenterlineY - DsJ * 0.5)
                    sData = sData + " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    EndX = XCanvas3(CenterlineX - PipeLen + JmpLoc(LineNo))
                    EndY = YCanvas3(CenterlineY - Ds * 0.5)
                    sData = sData + " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                End If

                ' CurrentX still holds the far-end x from the start of the outline.
                EndX = CurrentX
                EndY = YCanvas3(CenterlineY - DsD * 0.5)
                sData = sData + " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                sData = sData + " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)


                ' The whole fill rotates as one path, so the jump points and the arc turn with the
                ' body about the same centre.
                tf = New RotateTransform
                tf.CenterX = XCanvas3(CenterlineX)
                tf.CenterY = YCanvas3(CenterlineY)
                tf.Angle = Bearing(LineNo)
                gr.RenderTransform = tf

                gr.Data = Geometry.Parse(sData)
                Me.Canvas3.Children.Add(gr)
            End If

        Else
            ' Other line types draw BaseNodeCount(LineNo) parallel rectangles, one per barrel,
            ' side by side across the line.
            Dim Offset, b As Single
            b = (BaseNodeCount(LineNo) - 1)
            ' Offset starts one step early because the loop increments it before use; with 3
            ' barrels b is 2 and Offset takes -1, 0, 1, and with 2 barrels it takes -0.5, 0.5,
            ' which centres the group.
            Offset = b * -0.5 - 1
            ' ConnectingScanIndex is a shared field used here only as a counter; a count of zero
            ' or less draws no barrel.
            For ConnectingScanIndex = BaseNodeCount(LineNo) To 1 Step -1
                Offset = Offset + 1
                p = New System.Windows.Shapes.Path
                PipeLen = ReachLengths(LineNo)
                p.StrokeThickness = 1
                ' A zero PSpan is drawn at MnPS / InchesPerFt with a dashed LineColor outline.
                If PSpan(LineNo) = 0 Then
                    PipeSpan = MnPS / InchesPerFt
                    p.StrokeDashArray = LineDashArray
                    p.Stroke = LineColor
                Else
                    PipeSpan = PSpan(LineNo)
                    p.Stroke = System.Windows.Media.Brushes.LightGray
                End If
                ' LType 1 overrides the stroke colour but keeps any dash array set above, and it
                ' takes a fixed Gainsboro fill.
                If LType(LineNo) = 1 Then
                    p.Stroke = System.Windows.Media.Brushes.DarkGray
                    p.Fill = Brushes.Gainsboro
                Else
                    p.Fill = LineBrush
                End If
                sData = ""
                Dim y As Single
                ' Barrels sit 1.1 spans apart, which leaves a gap of 10% of a span between
                ' neighbours.
                y = PipeSpan * 1.1 * Offset
                CurrentX = XCanvas3(CenterlineX - PipeLen)
                CurrentY = YCanvas3(CenterlineY + PipeSpan * 0.5 + y)
                EndX = XCanvas3(CenterlineX)
                EndY = CurrentY
                ' Each barrel is a closed rectangle traced from far-end top to centerline top,
                ' centerline bottom, far-end bottom and back to the start.
                sData = sData + " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData + " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndY = YCanvas3(CenterlineY - PipeSpan * 0.5 + y)
                sData = sData + " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndX = CurrentX
                sData = sData + " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                sData = sData + " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                tf = New RotateTransform
                tf.CenterX = XCanvas3(CenterlineX)
                tf.CenterY = YCanvas3(CenterlineY)
                tf.Angle = Bearing(LineNo)
                p.RenderTransform = tf
                p.Data = Geometry.Parse(sData)
                Me.Canvas3.Children.Add(p)
            Next
        End If

        ' The label reads "Line N", with " - " and the LId text appended only when LId is not
        ' empty.
        lbl = New System.Windows.Controls.Label
        lbl.Content = "Line " & LineNo.ToString
        If LId(LineNo) <> "" Then lbl.Content = lbl.Content & " - " & LId(LineNo)
        lbl.Foreground = Brushes.Black
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = DefaultFontSize
        ' Measuring with unlimited space gives the label's natural DesiredSize before layout,
        ' which the placement below needs.
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        s = lbl.DesiredSize
        ' The label's right edge sits 6 * SiFeetFactor world units short of the centerline point,
        ' and the label is vertically centred on the centerline.
        CurrentX = XCanvas3(CenterlineX - 6 * SiFeetFactor) - s.Width
        CurrentY = YCanvas3(CenterlineY) - s.Height * 0.5
        tf = New RotateTransform
        ' A RenderTransform centre is in the element's own coordinates, so the pivot is the
        ' centerline point minus the label's top-left; this turns the label about the same point
        ' as the body.
        tf.CenterX = XCanvas3(CenterlineX) - CurrentX
        tf.CenterY = YCanvas3(CenterlineY) - CurrentY
        tf.Angle = Bearing(LineNo)
        lbl.RenderTransform = tf
        System.Windows.Controls.Canvas.SetLeft(lbl, CurrentX)
        System.Windows.Controls.Canvas.SetTop(lbl, CurrentY)
        Me.Canvas3.Children.Add(lbl)

        ' The arrow is black for LType 3 and DodgerBlue otherwise, at half opacity.
        p = New System.Windows.Shapes.Path
        sData = ""
        If LType(LineNo) = 3 Then
            p.Stroke = Brushes.Black
        Else
            p.Stroke = Brushes.DodgerBlue
        End If
        p.StrokeThickness = 4
        p.Opacity = 0.5
        ' CurrentX still holds the label's left edge, so before rotation the shaft runs along the
        ' centerline from 70 to 20 pixels left of the label.
        EndX = CurrentX - 20
        CurrentX = EndX - 50
        CurrentY = YCanvas3(CenterlineY)
        EndY = CurrentY
        sData = sData + " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        ' DrawLineArrow gets the unrotated shaft coordinates; this path's own rotation is set
        ' afterwards.
        DrawLineArrow(CurrentX, EndX, EndY, CurrentY)
        tf = New RotateTransform
        tf.CenterX = XCanvas3(CenterlineX)
        tf.CenterY = YCanvas3(CenterlineY)
        tf.Angle = Bearing(LineNo)
        p.RenderTransform = tf
        p.Data = Geometry.Parse(sData)
        Me.Canvas3.Children.Add(p)

        ' For a diversion, the mate line DivMateLine(LineNo) is drawn around the same centerline
        ' point using its own span, length, type and bearing.
        If IsDiversion(LineNo) Then
            'Draw mate line

            Dim mt As Integer
            mt = DivMateLine(LineNo)
            Dim Offset, b As Single
            b = (BaseNodeCount(mt) - 1)
            Offset = b * -0.5 - 1
            ' The mate line always takes the barrel form, even when LType(mt) is 3; only the arrow
            ' colour below checks for type 3.
            For ConnectingScanIndex = BaseNodeCount(mt) To 1 Step -1
                Offset = Offset + 1
                p = New System.Windows.Shapes.Path
                PipeLen = ReachLengths(mt)
                p.StrokeThickness = 1
                If PSpan(mt) = 0 Then
                    PipeSpan = MnPS / InchesPerFt
                    p.StrokeDashArray = LineDashArray
                    p.Stroke = LineColor
                Else
                    PipeSpan = PSpan(mt)
                    p.Stroke = Brushes.LightGray
                End If
                If LType(mt) = 1 Then
                    p.Stroke = Brushes.DarkGray
                    p.Fill = Brushes.Gainsboro
                Else
                    p.Fill = LineBrush
                End If
                sData = ""
                Dim y As Single
                y = PipeSpan * 1.1 * Offset
                CurrentX = XCanvas3(CenterlineX - PipeLen)
                CurrentY = YCanvas3(CenterlineY + PipeSpan * 0.5 + y)
                EndX = XCanvas3(CenterlineX)
                EndY = CurrentY
                sData = sData + " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData + " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndY = YCanvas3(CenterlineY - PipeSpan * 0.5 + y)
                sData = sData + " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndX = CurrentX
                sData = sData + " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                sData = sData + " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                tf = New RotateTransform
                tf.CenterX = XCanvas3(CenterlineX)
                tf.CenterY = YCanvas3(CenterlineY)
                ' Rotating by Bearing(mt) rather than Bearing(LineNo) is what moves the mate's
                ' barrels into their own direction.
                tf.Angle = Bearing(mt)
                p.RenderTransform = tf
                p.Data = Geometry.Parse(sData)

                Me.Canvas3.Children.Add(p)
            Next

            lbl = New System.Windows.Controls.Label
            lbl.Content = "Line " & mt.ToString
            If LId(mt) <> "" Then lbl.Content = lbl.Content & " - " & LId(mt)
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New FontFamily("Arial")
            lbl.FontSize = DefaultFontSize
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = lbl.DesiredSize
            ' Before rotation the mate label uses the same offsets as the first label, so only a
            ' different bearing places it elsewhere.
            CurrentX = XCanvas3(CenterlineX - 6 * SiFeetFactor) - s.Width
            CurrentY = YCanvas3(CenterlineY) - s.Height * 0.5
            tf = New RotateTransform
            tf.CenterX = XCanvas3(CenterlineX) - CurrentX
            tf.CenterY = YCanvas3(CenterlineY) - CurrentY
            tf.Angle = Bearing(mt)
            lbl.RenderTransform = tf
            System.Windows.Controls.Canvas.SetLeft(lbl, CurrentX)
            System.Windows.Controls.Canvas.SetTop(lbl, CurrentY)
            Me.Canvas3.Children.Add(lbl)

            p = New System.Windows.Shapes.Path
            sData = ""
            If LType(mt) = 3 Then
                p.Stroke = Brushes.Black
            Else
                p.Stroke = Brushes.DodgerBlue
            End If
            p.StrokeThickness = 4
            p.Opacity = 0.5
            ' The mate's arrow shaft uses the same 70-to-20-pixel placement, taken from the mate
            ' label's left edge.
            EndX = CurrentX - 20
            CurrentX = EndX - 50
            CurrentY = YCanvas3(CenterlineY)
            EndY = CurrentY
            sData = sData + " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData + " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            DrawLineArrow(CurrentX, EndX, EndY, CurrentY)
            tf = New RotateTransform
            tf.CenterX = XCanvas3(CenterlineX)
            tf.CenterY = YCanvas3(CenterlineY)
            tf.Angle = Bearing(mt)
            p.RenderTransform = tf
            p.Data = Geometry.Parse(sData)
            Me.Canvas3.Children.Add(p)

        End If


    End Sub


End Class
