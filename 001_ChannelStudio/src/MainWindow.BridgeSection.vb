' Draws a fixed, labelled schematic of a bridge cross-section on the canvas CanvasCh: axes, two
' abutments, two piers, the deck, the channel profile, and dimension arrows with captions. Each
' shape is built by writing WPF path markup ("M" moves, "L" draws a line) into the class-level
' string sData and turning it into geometry with Geometry.Parse. Coordinates come from XCanvasCh
' and YCanvasCh applied to hard-coded numbers. The point fields X1, Y1, X2 and Y2 are also
' class-level and carry values from one block to the next, so several captions are placed at
' whatever end point the arrow before them left behind. Apart from the brush fields AbutBrush,
' PierBrush and BrDeckBrush, nothing outside the method changes what is drawn.
Imports System.Math
Imports System.Random
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports C1.WPF.FlexGrid
Imports RibbonControlsLibrary

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Builds the whole diagram in one pass. No ZIndex is set, so the Canvas stacks children in the
    ''' order they are added: the deck, added after the abutments and piers, is painted over their
    ''' tops, and the channel line is painted over the pier bases.
    ''' </summary>
    Public Sub PlotBridgeSecDiagram()

        'ini ------------------------------------------
        Dim newlabel As Label
        ' Reused for every label to hold its measured DesiredSize, which the placement offsets are
        ' computed from.
        Dim msize As Size
        Dim labw As Double = 12
        Dim newpath As New Path
        ' Clearing first makes each call replace the previous drawing instead of piling a second
        ' copy on top of it.
        CanvasCh.Children.Clear()
        ' These shared limit fields are assigned before the first XCanvasCh or YCanvasCh call in
        ' this method. Every literal coordinate used below, from 2 to 90 across and 2 to 53 up,
        ' lies inside the 0–100 by 0–60 range they set.
        yMaxS = 60
        yMinS = 0
        xMaxS = 100
        xMinS = 0
        newpath = New Path
        ' sData must start empty here because the axis block appends to it rather than assigning
        ' it. Every later block restarts the string with a plain assignment.
        sData = ""
        newpath.Stroke = Brushes.DimGray
        newpath.StrokeThickness = 3

        'draw y axis
        X1 = XCanvasCh(6)
        Y1 = YCanvasCh(53)
        X2 = X1
        Y2 = YCanvasCh(9)
        ' InvariantCulture keeps "." as the decimal mark. Under a culture that writes decimals
        ' with a comma, a value such as 12,5 would blur into the comma that separates x from y,
        ' and Geometry.Parse would misread the pair.
        sData = sData & " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
        DrawLineArrow(X1, X2, Y1, Y2)

        'draw x axis
        X1 = XCanvasCh(5)
        Y1 = YCanvasCh(10)
        X2 = XCanvasCh(90)
        Y2 = Y1
        sData = sData & " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
        ' Here the end point is passed before the start point, X2 and Y2 ahead of X1 and Y1, which
        ' is the reverse of the order used for the y axis.
        DrawLineArrow(X2, X1, Y2, Y1)

        'draw path
        newpath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(newpath)

        'draw y axis label
        newlabel = New Label
        newlabel.Content = "Elev"
        newlabel.Foreground = Brushes.DimGray
        newlabel.FontFamily = New FontFamily("Arial")
        newlabel.FontSize = 14
        ' Measuring with an unbounded size is what fills DesiredSize. Without this call the label
        ' would report zero size, and the width and height offsets used for placement would have
        ' no effect.
        newlabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        msize = newlabel.DesiredSize
        X1 = XCanvasCh(5)
        Y1 = YCanvasCh(53)
        ' Subtracting the full width right-aligns the label against the anchor, and subtracting
        ' half the height centres it vertically. "Elev" therefore ends just left of the top of the
        ' y axis at (5,53).
        Canvas.SetLeft(newlabel, X1 - 1 * msize.Width)
        Canvas.SetTop(newlabel, Y1 - 0.5 * msize.Height)
        CanvasCh.Children.Add(newlabel)

        'draw y ymax label
        newlabel = New Label
        newlabel.Content = "0"
        newlabel.Foreground = Brushes.DimGray
        newlabel.FontFamily = New FontFamily("Arial")
        newlabel.FontSize = 14
        newlabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        msize = newlabel.DesiredSize
        X1 = XCanvasCh(5)
        Y1 = YCanvasCh(10)
        ' Right-aligned and vertically centred on (5,10), just left of where the x axis starts.
        Canvas.SetLeft(newlabel, X1 - 1 * msize.Width)
        Canvas.SetTop(newlabel, Y1 - 0.5 * msize.Height)
        CanvasCh.Children.Add(newlabel)

        'draw y ymin label
        newlabel = New Label
        newlabel.Content = "0"
        newlabel.Foreground = Brushes.DimGray
        newlabel.FontFamily = New FontFamily("Arial")
        newlabel.FontSize = 14
        newlabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        msize = newlabel.DesiredSize
        X1 = XCanvasCh(6)
        Y1 = YCanvasCh(9)
        ' The half-width shift centres this "0" horizontally on the axis foot at (6,9). The zero
        ' height offset puts the label's top edge at that point, so the text hangs below the axis.
        Canvas.SetLeft(newlabel, X1 - 0.5 * msize.Width)
        Canvas.SetTop(newlabel, Y1 + 0 * msize.Height)
        CanvasCh.Children.Add(newlabel)

        'draw x axis label
        newlabel = New Label
        newlabel.Content = "Station"
        newlabel.Foreground = Brushes.DimGray
        newlabel.FontFamily = New FontFamily("Arial")
        newlabel.FontSize = 14
        newlabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        msize = newlabel.DesiredSize
        X1 = XCanvasCh(90)
        Y1 = YCanvasCh(9)
        ' Centred horizontally under the far end of the x axis at (90,9), with its top edge on
        ' that line.
        Canvas.SetLeft(newlabel, X1 - 0.5 * msize.Width)
        Canvas.SetTop(newlabel, Y1 - 0 * msize.Height)
        CanvasCh.Children.Add(newlabel)

        'add left abutment
        newpath = New Path
        newpath.Stroke = Brushes.DarkGray
        newpath.StrokeThickness = 2
        newpath.Fill = AbutBrush
        ' The left abutment is a filled triangle. Its top edge runs from 23 to 30 at height 41, it
        ' drops to (30,20.25), and it returns to the start. The final "L" repeats the start point
        ' instead of closing the figure with Z; the fill paints the interior either way.
        X1 = XCanvasCh(23)
        Y1 = YCanvasCh(41)
        X2 = XCanvasCh(30)
        Y2 = Y1
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y2 = YCanvasCh(20.25)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        newpath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(newpath)

        'add right abutment
        newpath = New Path
        newpath.Stroke = Brushes.DarkGray
        newpath.StrokeThickness = 2
        newpath.Fill = AbutBrush
        X1 = XCanvasCh(70)
        Y1 = YCanvasCh(41)
        X2 = XCanvasCh(77)
        Y2 = Y1
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y2 = YCanvasCh(20.25)
        ' Resetting X2 to X1 before the drop mirrors the left abutment. The vertical edge sits on
        ' the inner side at 70 rather than at 77, so the two triangles face each other across the
        ' channel.
        X2 = X1
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        newpath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(newpath)

        'add left pier
        newpath = New Path
        newpath.Stroke = Brushes.DarkGray
        newpath.StrokeThickness = 1
        newpath.Fill = PierBrush
        ' The pier is a rectangle spanning 39 to 41 across and 20 to 41 up. Its top is level with
        ' the abutment tops and the deck underside at 41, and its base sits at the channel bed
        ' height of 20.
        X1 = XCanvasCh(39)
        Y1 = YCanvasCh(20)
        X2 = X1
        Y2 = YCanvasCh(41)
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(41)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y2 = Y1
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        newpath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(newpath)

        'add right pier
        newpath = New Path
        newpath.Stroke = Brushes.DarkGray
        newpath.StrokeThickness = 1
        newpath.Fill = PierBrush
        ' Same rectangle shifted 20 units to the right (59 to 61). This places the two piers
        ' symmetrically about 50, the centre used for the deck and title captions.
        X1 = XCanvasCh(59)
        Y1 = YCanvasCh(20)
        X2 = X1
        Y2 = YCanvasCh(41)
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(61)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y2 = Y1
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        newpath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(newpath)

        'add bridge deck
        newpath = New Path
        newpath.Stroke = Brushes.DarkGray
        newpath.StrokeThickness = 2
        newpath.Fill = BrDeckBrush
        ' The deck is a trapezoid. Its top runs from 21 to 79 at 47 and its bottom from 23 to 77
        ' at 41, so the bottom corners meet the outer top corners of both abutments and the top
        ' overhangs each side by 2 units.
        X1 = XCanvasCh(21)
        Y1 = YCanvasCh(47)
        X2 = XCanvasCh(79)
        Y2 = Y1
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(77)
        Y2 = YCanvasCh(41)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(23)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        newpath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(newpath)

        'add channel
        newpath = New Path
        newpath.Stroke = Brushes.DarkSlateGray
        newpath.StrokeThickness = 3
        X1 = XCanvasCh(10)
        Y1 = YCanvasCh(50)
        X2 = XCanvasCh(20)
        Y2 = Y1
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(30)
        Y2 = YCanvasCh(20)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(70)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(80)
        Y2 = YCanvasCh(50)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(90)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        newpath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(newpath)

        'add chord arrow
        newpath = New Path
        newpath.Stroke = Brushes.DimGray
        newpath.StrokeThickness = 1
        newpath.Fill = Brushes.DimGray
        ' The high chord arrow starts at (20,47), one unit left of the deck's top-left corner at
        ' 21, and points outward to 17.
        X1 = XCanvasCh(20)
        Y1 = YCanvasCh(47)
        X2 = XCanvasCh(17)
        Y2 = Y1
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DrawLineArrow(X1, X2, Y1, Y2)
        newpath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(newpath)

        'add chord arrow label
        newlabel = New Label
        newlabel.Content = "High Chord Elev"
        newlabel.Foreground = Brushes.DarkSlateGray
        newlabel.FontFamily = New FontFamily("Arial")
        newlabel.FontSize = 12
        newlabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        msize = newlabel.DesiredSize
        ' X2 and Y2 still hold the arrow tip (17,47) from the block above, so the caption is
        ' right-aligned against that tip. Reassigning those fields between the two blocks, or
        ' reordering the blocks, would move the caption.
        Canvas.SetLeft(newlabel, X2 - 1 * msize.Width)
        Canvas.SetTop(newlabel, Y2 - 0.5 * msize.Height)
        CanvasCh.Children.Add(newlabel)

        'add low chord arrow
        newpath = New Path
        newpath.Stroke = Brushes.DimGray
        newpath.StrokeThickness = 1
        newpath.Fill = Brushes.DimGray
        ' The low chord arrow starts at (78,41), one unit right of the deck's bottom-right corner
        ' at 77, and points outward to 82.
        X1 = XCanvasCh(78)
        Y1 = YCanvasCh(41)
        X2 = XCanvasCh(82)
        Y2 = Y1
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DrawLineArrow(X1, X2, Y1, Y2)
        newpath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(newpath)

        'add low chord arrow label
        newlabel = New Label
        newlabel.Content = "Low Chord Elev"
        newlabel.Foreground = Brushes.DarkSlateGray
        newlabel.FontFamily = New FontFamily("Arial")
        newlabel.FontSize = 12
        newlabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        msize = newlabel.DesiredSize
        ' The zero width offset left-aligns the caption at the arrow tip (82,41), so it reads away
        ' from the bridge on the right side. The high chord caption on the left does the opposite.
        Canvas.SetLeft(newlabel, X2 + 0 * msize.Width)
        Canvas.SetTop(newlabel, Y2 - 0.5 * msize.Height)
        CanvasCh.Children.Add(newlabel)

        'add left abutment start labels
        newpath = New Path
        newpath.Stroke = Brushes.DimGray
        newpath.StrokeThickness = 1
        newpath.Fill = Brushes.DimGray
        ' One path holds two unconnected figures. The first is a vertical tick at 30 running from
        ' 19 down to 16, under the left abutment's vertical face. The second is a leader at 17
        ' running from 29 out to 25.
        X1 = XCanvasCh(30)
        Y1 = YCanvasCh(19)
        X2 = X1
        Y2 = YCanvasCh(16)
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X1 = XCanvasCh(29)
        Y1 = YCanvasCh(17)
        X2 = XCanvasCh(25)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        ' Only the leader's end points reach DrawLineArrow; the tick is drawn without that call.
        DrawLineArrow(X1, X2, Y1, Y2)
        newpath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(newpath)

        'add left abutment start label
        newlabel = New Label
        newlabel.Content = "Sta Left Abutment"
        newlabel.Foreground = Brushes.DarkSlateGray
        newlabel.FontFamily = New FontFamily("Arial")
        newlabel.FontSize = 12
        newlabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        msize = newlabel.DesiredSize
        ' X2 is 25 and Y2 is 17 from the leader, so the caption is right-aligned just past the
        ' leader's outer end.
        Canvas.SetLeft(newlabel, X2 - 1 * msize.Width)
        Canvas.SetTop(newlabel, Y2 - 0.5 * msize.Height)
        CanvasCh.Children.Add(newlabel)

        'add right abutment start labels
        newpath = New Path
        newpath.Stroke = Brushes.DimGray
        newpath.StrokeThickness = 1
        newpath.Fill = Brushes.DimGray
        ' Mirror of the left marker. The tick is at 70, under the right abutment's vertical face,
        ' the leader runs from 71 to 75, and the caption below is left-aligned at 75.
        X1 = XCanvasCh(70)
        Y1 = YCanvasCh(19)
        X2 = X1
        Y2 = YCanvasCh(16)
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X1 = XCanvasCh(71)
        Y1 = YCanvasCh(17)
        X2 = XCanvasCh(75)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DrawLineArrow(X1, X2, Y1, Y2)
        newpath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(newpath)

        'add right abutment start label
        newlabel = New Label
        newlabel.Content = "Sta Right Abutment"
        newlabel.Foreground = Brushes.DarkSlateGray
        newlabel.FontFamily = New FontFamily("Arial")
        newlabel.FontSize = 12
        newlabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        msize = newlabel.DesiredSize
        Canvas.SetLeft(newlabel, X2 + 0 * msize.Width)
        Canvas.SetTop(newlabel, Y2 - 0.5 * msize.Height)
        CanvasCh.Children.Add(newlabel)

        'add left pier start labels
        newpath = New Path
        newpath.Stroke = Brushes.DimGray
        newpath.StrokeThickness = 1
        newpath.Fill = Brushes.DimGray
        ' The tick at 40 is the centre of the left pier, which spans 39 to 41. Only this pier gets
        ' a station marker, and its caption ends in "(typ)".
        X1 = XCanvasCh(40)
        Y1 = YCanvasCh(19)
        X2 = X1
        Y2 = YCanvasCh(16)
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X1 = XCanvasCh(41)
        Y1 = YCanvasCh(17)
        X2 = XCanvasCh(45)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DrawLineArrow(X1, X2, Y1, Y2)
        newpath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(newpath)

        'add left pier start label
        newlabel = New Label
        newlabel.Content = "Sta of Pier (typ)"
        newlabel.Foreground = Brushes.DarkSlateGray
        newlabel.FontFamily = New FontFamily("Arial")
        newlabel.FontSize = 12
        newlabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        msize = newlabel.DesiredSize
        Canvas.SetLeft(newlabel, X2 + 0 * msize.Width)
        Canvas.SetTop(newlabel, Y2 - 0.5 * msize.Height)
        CanvasCh.Children.Add(newlabel)

        'add pier width labels
        newpath = New Path
        newpath.Stroke = Brushes.DimGray
        newpath.StrokeThickness = 1
        newpath.Fill = Brushes.DimGray
        ' Two outward arrows are drawn at height 35 across the right pier, whose faces are at 59
        ' and 61. Each starts 0.25 outside a face (61.25 and 58.75) and ends at 63 or 57.
        X1 = XCanvasCh(61.25)
        Y1 = YCanvasCh(35)
        X2 = XCanvasCh(63)
        Y2 = Y1
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DrawLineArrow(X1, X2, Y1, Y2)
        X1 = XCanvasCh(58.75)
        Y1 = YCanvasCh(35)
        X2 = XCanvasCh(57)
        Y2 = Y1
        sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        DrawLineArrow(X1, X2, Y1, Y2)
        newpath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(newpath)

        'add pier width label
        newlabel = New Label
        newlabel.Content = "Pier Width (typ)"
        newlabel.Foreground = Brushes.DarkSlateGray
        newlabel.FontFamily = New FontFamily("Arial")
        newlabel.FontSize = 12
        newlabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        msize = newlabel.DesiredSize
        ' X2 and Y2 now hold the second arrow's end (57,35), so this caption is right-aligned to
        ' the left of the right pier, between the two piers.
        Canvas.SetLeft(newlabel, X2 - 1 * msize.Width)
        Canvas.SetTop(newlabel, Y2 - 0.5 * msize.Height)
        CanvasCh.Children.Add(newlabel)

        'draw bridge deck label
        newlabel = New Label
        newlabel.Content = "Bridge Deck"
        newlabel.Foreground = Brushes.DimGray
        newlabel.FontFamily = New FontFamily("Arial")
        newlabel.FontSize = 14
        newlabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        msize = newlabel.DesiredSize
        ' Centred on (50,44), midway between the deck underside at 41 and its top at 47, so the
        ' text sits inside the trapezoid.
        X1 = XCanvasCh(50)
        Y1 = YCanvasCh(44)
        Canvas.SetLeft(newlabel, X1 - 0.5 * msize.Width)
        Canvas.SetTop(newlabel, Y1 - 0.5 * msize.Height)
        CanvasCh.Children.Add(newlabel)

        'bridge section label
        newlabel = New Label
        newlabel.Content = "Bridge Section"
        newlabel.Foreground = Brushes.DimGray
        ' A larger size than the other labels (24 against 12 or 14) marks this as the diagram's
        ' title.
        newlabel.FontFamily = New FontFamily("Arial Bold")
        newlabel.FontSize = 24
        newlabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        msize = newlabel.DesiredSize
        X1 = XCanvasCh(50)
        Y1 = YCanvasCh(3)
        ' Subtracting the full height puts the title's bottom edge on the anchor (50,3), centred
        ' horizontally below the x axis captions.
        Canvas.SetLeft(newlabel, X1 - 0.5 * msize.Width)
        Canvas.SetTop(newlabel, Y1 - 1 * msize.Height)
        CanvasCh.Children.Add(newlabel)

        'looking upstream label
        newlabel = New Label
        newlabel.Content = "Looking upstream"
        newlabel.Foreground = Brushes.DimGray
        newlabel.FontFamily = New FontFamily("Arial Italic")
        newlabel.FontSize = 10
        newlabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        msize = newlabel.DesiredSize
        X1 = XCanvasCh(50)
        Y1 = YCanvasCh(2)
        ' Centred on (50,2), one unit below the title's anchor, in the smallest font used in the
        ' method.
        Canvas.SetLeft(newlabel, X1 - 0.5 * msize.Width)
        Canvas.SetTop(newlabel, Y1 - 0.5 * msize.Height)
        CanvasCh.Children.Add(newlabel)

    End Sub

End Class
