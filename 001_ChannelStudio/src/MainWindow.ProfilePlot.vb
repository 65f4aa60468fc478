' Draws a longitudinal profile of the river reach on CanvasPr for sections StartSecProf through
' EndSecProf, rebuilding every child element on each call. PlotProf first clamps the section
' range, scans elevations and stations, and snaps them to whole tick spacings Scx and Scy. It then
' pads them into yMinPr, yMaxPr, xMinPr and xMaxPr before any point is converted with XCanvasPr
' and YCanvasPr. Layers are stacked in a fixed order so later ones paint over earlier ones: grid
' and axis labels, overbank lines, bed fill, culvert barrels, water surface, critical depth,
' bridge decks, culvert embankments and walls, weirs, energy grade line, section markers and
' legend. Each layer is written as WPF path markup into the shared string sData and parsed with
' Geometry.Parse; the bed's canvas points kept in VX and VY are reused later to close the
' water-surface fill. Result layers appear only when ResultsAreCurrent is set and their check box
' is ticked.
Option Strict Off
Option Explicit On

Imports System
Imports System.Deployment.Application
Imports System.Globalization
Imports System.IO
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media
Imports C1.WPF.FlexGrid
Imports C1.WPF
Imports System.Windows.Media.Effects

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Builds the whole profile in one pass; there is no incremental update, and the order of the
    ''' blocks below decides what is painted on top of what, so decks, walls and weirs are drawn
    ''' after the translucent water fill and stay fully visible over it.
    ''' </summary>
    Private Sub PlotProf()

        Dim LblNew As Label
        Dim Center As Size

        ' Clearing first makes every call a complete redraw, so callers can simply call PlotProf
        ' again after any change to the range, the check boxes or the results.
        CanvasPr.Children.Clear()
        If xMaxPr = 0 Or yMaxPr = 0 Then
            xMinPr = xMin
            yMinPr = yMin
            xMaxPr = xMax
            yMaxPr = yMax
        End If

        ' A profile needs at least two sections to join, so with fewer the whole dock is collapsed
        ' and the method returns before touching scales or controls.
        If TotSec < 2 Then
            DockProf.Visibility = Visibility.Collapsed
            Exit Sub
        Else
            DockProf.Visibility = Visibility.Visible
        End If

        Dim TxtHt As Double = 12

        ' Sentinels for the scans below: yMinPr starts very high and yMaxPr at zero so the first
        ' real values replace them; xMinPr and xMaxPr are set outright from RiverSta after the
        ' scan, so their sentinels are only placeholders.
        yMinPr = 1000000
        yMaxPr = 0.0#
        xMaxPr = 0.0#
        xMinPr = 10000000

        ' With the all box ticked the range is forced to 1..TotSec, and the two range buttons are
        ' relabelled so the shown numbers match what is plotted.
        If CheckProfAll.IsChecked Then
            StartSecProf = 1
            ProfSecDn.Content = StartSecProf.ToString
            EndSecProf = TotSec
            ProfSecUp.Content = EndSecProf.ToString
        End If

        ' These three checks keep 1 <= StartSecProf < EndSecProf, reading an EndSecProf of zero as
        ' no end chosen. For example start 5 with end 5 becomes 5 to 6, and end 0 with TotSec 40
        ' becomes 40; every bound that is changed is written back to its button content.
        If StartSecProf < 1 Then
            StartSecProf = 1
            ProfSecDn.Content = StartSecProf.ToString
        End If
        If EndSecProf = 0 Or EndSecProf > TotSec Then
            EndSecProf = TotSec
            ProfSecUp.Content = EndSecProf.ToString
        End If
        If EndSecProf <= StartSecProf Then
            EndSecProf = StartSecProf + 1
            ProfSecUp.Content = EndSecProf.ToString
        End If

        ' The lowest level is the smallest ChInvEl in the range; the highest is the largest StaEl
        ' elevation (second index 1) over every point slot of every section, counting only values
        ' above zero so zero entries cannot pull the maximum down.
        For Z = StartSecProf To EndSecProf
            If ChInvEl(Z) < yMinPr Then yMinPr = ChInvEl(Z)
            For X = 1 To MaxSecPts
                If StaEl(X, 1, Z) > 0 Then If StaEl(X, 1, Z) > yMaxPr Then yMaxPr = StaEl(X, 1, Z)
            Next
        Next
        ' Station extents come only from the two end sections, so the horizontal axis runs from
        ' RiverSta(StartSecProf) on the left to RiverSta(EndSecProf) on the right.
        xMinPr = RiverSta(StartSecProf)
        xMaxPr = RiverSta(EndSecProf)

        ' Without a positive floor or any positive ground elevation there is no usable vertical
        ' range; the method returns with the canvas already cleared and the dock still visible.
        If yMinPr <= 0 Or yMaxPr = 0 Then Exit Sub

        ' The top must also clear the HCrdEl of bridges and culverts and, when results are
        ' current, the computed surface ChHGL, otherwise decks and water would run above the top
        ' grid line.
        For Z = StartSecProf To EndSecProf
            If HCrdEl(Z) > yMaxPr And (SectionType(Z) = "Bridge" Or SectionType(Z) = "Culvert") Then
                yMaxPr = HCrdEl(Z)
            End If
            If ResultsAreCurrent And ChHGL(Z) > yMaxPr Then yMaxPr = ChHGL(Z)
        Next

        ' Rounds the top up to the next whole unit: 103.4 gives Fix(104.4) = 104, and a whole 103
        ' gives Fix(104) = 104 as well, since 104 - 103 is not more than 1. The floor on the next
        ' line is truncated, so 95.7 becomes 95.
        If Fix(yMaxPr + 1.0#) - yMaxPr > 1 Then
            yMaxPr = Fix(yMaxPr)
        Else
            yMaxPr = Fix(yMaxPr + 1)
        End If
        yMinPr = Fix(yMinPr)

        ' From here Scx serves as the station spacing between vertical grid lines; xMaxPr is
        ' pushed up to the next multiple of Scx and XTicks counts whole Scx steps from xMinPr.
        GetScx(xMaxPr, xMinPr)
        xMaxPr = (Fix(xMaxPr / Scx) + 1) * Scx 'Make multiple of Scx
        XTicks = Int((xMaxPr - xMinPr) / Scx) + 0

        ' Makes the ticks reach xMaxPr. With xMinPr 50, xMaxPr 950 and Scx 100, xMaxPr becomes
        ' 1000 and XTicks Int(9.5) = 9; 50 + 900 = 950 falls short, so XTicks becomes 10 and the
        ' last line sits at 1050. With xMinPr 0 the ten ticks land exactly on 1000, so xMaxPr is
        ' raised one step instead.
        If (xMinPr + XTicks * Scx) >= xMaxPr Then
            xMaxPr = xMaxPr + Scx
        ElseIf (xMinPr + XTicks * Scx) < xMaxPr Then
            XTicks = XTicks + 1
        End If

        ' Six intervals is only the first target for the vertical axis; the count is recomputed
        ' once a rounded spacing has been chosen below.
        YTicks = 6
        If GoMetric Then 'Make sure that BottomY desn't go negative
            BottomY = Fix(yMinPr)
        Else
            BottomY = Fix(yMinPr) - 1
        End If

        ' TopY leaves a quarter of the ground relief as headroom. Worked example used below: floor
        ' 95, top 104, not metric, so BottomY = 94, TopY = 104 + 9 * 0.25 = 106.25, and the first
        ' integer guess is Scy = Fix(12.25 / 6) = 2.
        TopY = yMaxPr + (yMaxPr - yMinPr) * 0.25
        Scy = Fix((TopY - BottomY) / YTicks) 'Initial guess for integer scale
        Dim DecScy As Single = Scy

        'Round to integer for temp scale
        DecScy = Fix(Scy / 25!) * 25!
        ' The spacing is snapped down to the largest non-zero multiple of 25, then 20, 10, 5 or 2,
        ' and last to a whole number or 0.5. Scy 57 gives 50, Scy 13 gives 10, Scy 3 gives 2
        ' (Fix(1.5) * 2), and Scy 0, which happens when TopY - BottomY is under six units, gives
        ' 0.5.
        If DecScy = 0.0# Then
            DecScy = Fix(Scy / 20!) * 20!
        End If
        If DecScy = 0.0# Then
            DecScy = Fix(Scy / 10!) * 10!
        End If
        If DecScy = 0.0# Then
            DecScy = Fix(Scy / 5!) * 5!
        End If
        If DecScy = 0.0# Then
            DecScy = Fix(Scy / 2!) * 2
        End If
        If DecScy = 0.0# Then
            DecScy = Fix(Scy)
            If DecScy = 0.0# Then DecScy = 0.5
        End If

        'Compute number of ticks with temp scale
        YTicks = CInt((TopY - BottomY) / DecScy)
        ' The count first rounds (TopY - BottomY) / DecScy with CInt, then moves by exactly one:
        ' up when the ticks stop short of TopY, down when they reach or pass it. In the example
        ' CInt(6.125) = 6, and 94 + 6 * 2 = 106 is below 106.25, so YTicks becomes 7.
        If (BottomY + DecScy * YTicks) < TopY Then
            YTicks = YTicks + 1
        ElseIf (BottomY + DecScy * YTicks) >= TopY Then
            YTicks = YTicks - 1
        End If

        ' Scy now holds the snapped spacing, and every later grid line, label and section marker
        ' is placed on multiples of it above BottomY.
        Scy = DecScy

        ' Keeps the floor inside the lowest interval: if the floor lies at least two full steps
        ' above BottomY the bottom is raised a step and a tick dropped; if BottomY is at or above
        ' the floor it is lowered and a tick added. In the example 94 + 4 = 98 is above 95 and 94
        ' is below 95, so nothing changes.
        If BottomY + 2 * Scy <= yMinPr Then
            BottomY = BottomY + Scy
            YTicks = YTicks - 1
        ElseIf BottomY >= yMinPr Then
            If Scy < 1 Then
                BottomY = BottomY - ((1 / Scy) * Scy)
            Else
                BottomY = BottomY - Scy
            End If
            YTicks = YTicks + 1
        End If

        ' TopY is re-derived from the final tick count so the top grid line sits exactly on a
        ' tick; in the example it becomes 94 + 7 * 2 = 108.
        TopY = BottomY + Scy * YTicks

        ' BeginX keeps the first tick station, because xMinPr is widened just below; grid lines,
        ' axis labels and the legend are all anchored on BeginX rather than on xMinPr.
        BeginX = xMinPr

        ' Padding around the grid: 15 percent of the grid height above, and below 0.11 times twice
        ' the grid height, since the bracket reduces to 2 * Scy * YTicks. With BottomY 94 and a
        ' 14-unit grid, yMaxPr = 94 + 16.1 = 110.1 and yMinPr = 94 - 3.08 = 90.92, leaving room
        ' under the axis for station labels and the legend.
        yMaxPr = BottomY + 1.15 * (Scy * YTicks)
        yMinPr = BottomY - 0.11 * ((BottomY + 2 * (Scy * YTicks)) - BottomY)

        ' Horizontally the window extends 10 percent of the tick span on each side; first tick 50
        ' with ten 100-unit steps gives xMinPr -50 and xMaxPr 1150, which leaves room for the
        ' elevation labels drawn on both sides of the grid.
        xMaxPr = xMinPr + 1.1 * (Scx * XTicks)
        xMinPr = xMinPr - 0.1 * (Scx * XTicks)

        ' Draw All Grid Lines
        Dim LargerScy As Single
        Dim PathCollection As PathGeometry
        Dim ArcGeometry As PathGeometry
        Dim ArcFigure As PathFigure
        Dim ArcSegment As ArcSegment
        Dim Tick As Integer

        ' Draw Horizontal Gridlines
        Dim GridPath1 As New Shapes.Path()
        ' sData is shared by every layer and reset before each one. Numbers are written with
        ' InvariantCulture so the decimal separator is always a period, leaving the comma
        ' unambiguous as the coordinate separator in the path markup that Geometry.Parse reads.
        sData = ""

        GridPath1.Stroke = System.Windows.Media.Brushes.LightGray
        GridPath1.StrokeThickness = 1
        GridPath1.IsHitTestVisible = False
        ' LargerScy is the number of light lines per major step: CInt(Scy * 2), halved when over
        ' 10, then set to 5 when 10 or more. Scy 2 gives 4 lines at quarter steps, Scy 0.5 gives
        ' 1, Scy 5 gives 10 and then 5, and Scy 25 gives 50, halved to 25, then 5.
        LargerScy = CInt(Scy * 2)
        If LargerScy > 10 Then LargerScy = LargerScy / 2
        If LargerScy >= 10 Then LargerScy = 5.0
        ' Every light line spans the same width, from the first tick station to the last, so its
        ' two end x values are computed once outside the loops.
        X1 = XCanvasPr(BeginX)
        X2 = XCanvasPr(BeginX + XTicks * Scx)
        ' For each major interval X, LScy starts at X and grows by 1 / LargerScy, so lines fall at
        ' X + 1/N, X + 2/N and so on up to X + 1 steps above BottomY; the top major level
        ' therefore also gets a light line, while BottomY itself gets none.
        For X = 0 To YTicks - 1
            Dim LScy As Single = X
            Dim N As Integer = LargerScy
            For Y = 1 To N
                LScy = LScy + 1 / LargerScy
                Y1 = YCanvasPr(BottomY + LScy * Scy)
                Y2 = Y1
                ' Each line is its own M ... L pair, so all of them live in one path without being
                ' joined to one another.
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next
        Next
        ' One parse for all segments makes the whole light grid a single Path element, which keeps
        ' the canvas child count low however fine the subdivision is.
        GridPath1.Data = Geometry.Parse(sData)
        CanvasPr.Children.Add(GridPath1)

        'Draw  Vertical Gridlines and Labels
        Dim GridPath As New Shapes.Path()
        Dim Text As System.Windows.Controls.Label
        Dim ppt As Single
        Dim TextWidth As Double
        Dim ScaleLabel As Single
        sData = ""
        Dim LabelNo As Integer = 0
        GridPath.Stroke = System.Windows.Media.Brushes.DarkSlateGray
        GridPath.StrokeThickness = 1
        GridPath.IsHitTestVisible = False
        ' XTicks + 1 lines cover BeginX to BeginX + XTicks * Scx. Each starts 1 percent of the
        ' canvas height below the BottomY level, so it also shows as a tick under the axis, and
        ' its station label is hung from that lower end.
        For X = 0 To XTicks
            X1 = XCanvasPr(BeginX + X * Scx)
            Y1 = YCanvasPr(BottomY) + 0.01 * CanvasPr.Height
            X2 = X1
            Y2 = YCanvasPr(TopY)
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            Text = New Controls.Label
            Text.IsHitTestVisible = False
            ScaleLabel = BeginX + X * Scx
            Dim Decimals As Integer
            ' Labels show whole stations when the spacing is at least 1 and one decimal otherwise,
            ' so a 0.5 spacing shows values such as 12.5 instead of collapsing neighbouring ticks
            ' to the same whole number.
            If Scx >= 1 Then
                Text.Content = Format$(ScaleLabel, "0")
            Else
                Text.Content = Format$(ScaleLabel, "0.0")
            End If
            Text.Foreground = System.Windows.Media.Brushes.Black
            Text.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Text.FontSize = TxtHt
            ' Measuring with unbounded space gives the label its natural DesiredSize before it is
            ' placed, which is what lets it be centred on its line by half its width.
            Text.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Center = Text.DesiredSize
            Canvas.SetLeft(Text, X1 - 0.5 * Center.Width)
            Canvas.SetTop(Text, Y1)
            CanvasPr.Children.Add(Text)
        Next
        GridPath.Data = Geometry.Parse(sData)
        CanvasPr.Children.Add(GridPath)

        ' Grid Label River Sta
        Text = New Controls.Label
        Text.IsHitTestVisible = False
        ' The axis title sits under the last tick, 1.1 label heights below the axis so it clears
        ' the station labels, and shows the unit text held in UnitFeet.
        Text.Content = "River Sta (" & UnitFeet & ")"
        Text.Foreground = System.Windows.Media.Brushes.Black
        Text.FontFamily = New System.Windows.Media.FontFamily("Arial")
        Text.FontSize = TxtHt
        Text.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Center = Text.DesiredSize
        X1 = XCanvasPr(BeginX + XTicks * Scx)
        Y1 = YCanvasPr(BottomY)
        Canvas.SetLeft(Text, X1 - 0.5 * Center.Width)
        Canvas.SetTop(Text, Y1 + 1.1 * Center.Height)
        CanvasPr.Children.Add(Text)

        ' Draw Horizontal Gridline Labels
        Dim GridPath2 As New Shapes.Path()
        sData = ""
        GridPath2.Stroke = System.Windows.Media.Brushes.DarkSlateGray
        GridPath2.StrokeThickness = 1
        GridPath2.IsHitTestVisible = False
        ' For each of the YTicks + 1 major levels the line overshoots the grid by 1 percent of the
        ' canvas width on both sides, and the level gets two labels: one ending left of the left
        ' overshoot and one starting just right of the right overshoot.
        For Tick = 0 To YTicks
            X1 = XCanvasPr(BeginX) - 0.01 * CanvasPr.Width
            X2 = XCanvasPr(BeginX + XTicks * Scx) + 0.01 * CanvasPr.Width
            Y1 = YCanvasPr(BottomY + Tick * Scy)
            Y2 = Y1
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            Text = New Controls.Label
            ' Fix(value * 100) / 100 truncates to two decimals before UnitFormat is applied, so
            ' 94.678 becomes 94.67 rather than rounding to 94.68.
            Text.Content = Format$(Fix((BottomY + Tick * Scy) * 100) / 100, UnitFormat)
            Text.Foreground = System.Windows.Media.Brushes.Black
            Text.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Text.FontSize = TxtHt
            Text.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Center = Text.DesiredSize
            ' The left label is moved 1.2 of its own width left of the line end so there is a gap,
            ' and both labels are centred vertically on the line by half their height.
            Canvas.SetLeft(Text, X1 - 1.2 * Center.Width)
            Canvas.SetTop(Text, Y1 - 0.5 * Center.Height)
            CanvasPr.Children.Add(Text)
            Text = New Controls.Label
            Text.IsHitTestVisible = False
            Text.Content = Format$(Fix((BottomY + Tick * Scy) * 100) / 100, UnitFormat)
            Text.Foreground = System.Windows.Media.Brushes.Black
            Text.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Text.FontSize = TxtHt
            Text.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Center = Text.DesiredSize
            Canvas.SetLeft(Text, X2 + 0.1 * Center.Width)
            Canvas.SetTop(Text, Y1 - 0.5 * Center.Height)
            CanvasPr.Children.Add(Text)
        Next
        GridPath2.Data = Geometry.Parse(sData)
        CanvasPr.Children.Add(GridPath2)

        ' Vertical Elev Label  
        Text = New Controls.Label
        Text.IsHitTestVisible = False
        ' The Elev title is repeated above the top-left and top-right corners, 1.5 label heights
        ' above TopY, matching the elevation labels on both sides of the grid.
        Text.Content = "Elev (" & UnitFeet & ")"
        Text.Foreground = System.Windows.Media.Brushes.Black
        Text.FontFamily = New System.Windows.Media.FontFamily("Arial")
        Text.FontSize = TxtHt
        Text.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Center = Text.DesiredSize
        X1 = XCanvasPr(BeginX) - 0.01 * CanvasPr.Width
        Y1 = YCanvasPr(TopY)
        Canvas.SetLeft(Text, X1 - 1.25 * Center.Width)
        Canvas.SetTop(Text, Y1 - 1.5 * Center.Height)
        CanvasPr.Children.Add(Text)
        Text = New Controls.Label
        Text.IsHitTestVisible = False
        Text.Content = "Elev (" & UnitFeet & ")"
        Text.Foreground = System.Windows.Media.Brushes.Black
        Text.FontFamily = New System.Windows.Media.FontFamily("Arial")
        Text.FontSize = TxtHt
        Text.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Center = Text.DesiredSize
        X1 = XCanvasPr(BeginX + XTicks * Scx)
        Y1 = YCanvasPr(TopY)
        Canvas.SetLeft(Text, X1 + 0.5 * Center.Width)
        Canvas.SetTop(Text, Y1 - 1.5 * Center.Height)
        CanvasPr.Children.Add(Text)

        ' Overbank lines follow the ground elevation at each section's left bank station BStaL
        ' (dark green) and right bank station BStaR (light green), dashed with LineDashArray.
        If CheckProfOB.IsChecked Then
            sData = ""
            Dim GridPath8 As New Shapes.Path()
            GridPath8.Stroke = System.Windows.Media.Brushes.DarkGreen
            GridPath8.StrokeThickness = 2.5
            GridPath8.StrokeDashArray = LineDashArray
            ' Takes the first point in the start section whose station StaEl(Y, 0, ...) equals
            ' BStaL exactly and starts the line at its elevation; a Bridge also runs level to half
            ' of BrWid right of its station. A Culvert or Weir start adds nothing, and a section
            ' with no exactly matching point adds no point.
            For Y = 1 To MaxSecPts
                If StaEl(Y, 0, StartSecProf) = BStaL(StartSecProf) Then
                    Select Case SectionType(StartSecProf)
                        Case "Channel"
                            X1 = XCanvasPr(RiverSta(StartSecProf))
                            Y1 = YCanvasPr(StaEl(Y, 1, StartSecProf))
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        Case "Bridge"
                            X1 = XCanvasPr(RiverSta(StartSecProf))
                            Y1 = YCanvasPr(StaEl(Y, 1, StartSecProf))
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            X2 = XCanvasPr(CSng(RiverSta(StartSecProf) + 0.5 * BrWid(StartSecProf)))
                            Y2 = Y1
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        Case "Culvert"
                        Case "Weir"
                    End Select
                    Exit For
                End If
            Next
            ' Each later section appends one point at its matched bank elevation: at the station
            ' for a Channel and at the right face RiverSta + 0.5 * BrWid for a Bridge. Culverts
            ' and weirs add none, so the line runs straight across them to the next section that
            ' does.
            For Z = StartSecProf + 1 To EndSecProf
                For Y = 1 To MaxSecPts
                    If StaEl(Y, 0, Z) = BStaL(Z) Then
                        Select Case SectionType(Z)
                            Case "Channel"
                                X2 = XCanvasPr(RiverSta(Z))
                                Y2 = YCanvasPr(StaEl(Y, 1, Z))
                                If SectionType(Z - 1) = "Culvert" Then
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                Else
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                End If
                            Case "Bridge"
                                X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                Y2 = YCanvasPr(StaEl(Y, 1, Z))
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Case "Culvert"
                            Case "Weir"
                        End Select
                        Exit For
                    End If
                Next
            Next
            GridPath8.Data = Geometry.Parse(sData)
            CanvasPr.Children.Add(GridPath8)

            Dim GridPath9 As New Shapes.Path()
            sData = ""
            GridPath9.Stroke = System.Windows.Media.Brushes.LightGreen
            GridPath9.StrokeThickness = 2.5
            GridPath9.StrokeDashArray = LineDashArray
            ' The right overbank uses the same search, the same type rules and the same joining as
            ' the left one, matched on BStaR instead of BStaL.
            For Y = 1 To MaxSecPts
                If StaEl(Y, 0, StartSecProf) = BStaR(StartSecProf) Then
                    Select Case SectionType(StartSecProf)
                        Case "Channel"
                            X1 = XCanvasPr(RiverSta(StartSecProf))
                            Y1 = YCanvasPr(StaEl(Y, 1, StartSecProf))
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        Case "Bridge"
                            X1 = XCanvasPr(RiverSta(StartSecProf))
                            Y1 = YCanvasPr(StaEl(Y, 1, StartSecProf))
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            X2 = XCanvasPr(CSng(RiverSta(StartSecProf) + 0.5 * BrWid(StartSecProf)))
                            Y2 = Y1
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        Case "Culvert"
                        Case "Weir"
                    End Select
                    Exit For
                End If
            Next
            ' As for the left bank, only Channel and Bridge sections append points, each
            ' continuing from the last point added.
            For Z = StartSecProf + 1 To EndSecProf
                For Y = 1 To MaxSecPts
                    If StaEl(Y, 0, Z) = BStaR(Z) Then
                        Select Case SectionType(Z)
                            Case "Channel"
                                X2 = XCanvasPr(RiverSta(Z))
                                Y2 = YCanvasPr(StaEl(Y, 1, Z))
                                If SectionType(Z - 1) = "Culvert" Then
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                Else
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                End If
                            Case "Bridge"
                                X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                Y2 = YCanvasPr(StaEl(Y, 1, Z))
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Case "Culvert"
                            Case "Weir"
                        End Select
                        Exit For
                    End If
                Next
            Next
            GridPath9.Data = Geometry.Parse(sData)
            CanvasPr.Children.Add(GridPath9)

        End If

        ' Chan bot
        Dim VX() As Single
        ' VX and VY record every bed point in canvas units as it is appended, indexed 1 to NN and
        ' grown one slot at a time with ReDim Preserve. They are read twice later: to give this
        ' fill its thickness, and to close the water-surface fill along the bed.
        Dim VY() As Single
        Dim NN As Integer = 0
        sData = ""
        Dim GridPath14 As New Shapes.Path()
        GridPath14.Opacity = 0.8
        GridPath14.Stroke = System.Windows.Media.Brushes.YellowGreen
        GridPath14.Fill = System.Windows.Media.Brushes.YellowGreen
        GridPath14.StrokeThickness = 1
        ' The first bed point depends on the start type. A Culvert begins at its station at InvD +
        ' 0.5 * BrWid * SLInv and runs to its right face at InvU; InvD 100, BrWid 40 and SLInv
        ' 0.01 give 100.2 at the station. A Bridge or Weir runs level at ChInvEl from its station
        ' to its right face; any other type starts with one point at ChInvEl.
        If SectionType(StartSecProf) = "Bridge" Or SectionType(StartSecProf) = "Culvert" Or SectionType(StartSecProf) = "Weir" Then
            If SectionType(StartSecProf) = "Culvert" Then
                X1 = XCanvasPr(RiverSta(StartSecProf))
                Y1 = YCanvasPr(CSng(InvD(StartSecProf) + 0.5 * BrWid(StartSecProf) * SLInv(StartSecProf)))
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                NN = NN + 1
                ReDim Preserve VX(NN)
                ReDim Preserve VY(NN)
                VX(NN) = X1
                VY(NN) = Y1
                X2 = XCanvasPr(CSng(RiverSta(StartSecProf) + 0.5 * BrWid(StartSecProf)))
                Y2 = YCanvasPr(InvU(StartSecProf))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                NN = NN + 1
                ReDim Preserve VX(NN)
                ReDim Preserve VY(NN)
                VX(NN) = X2
                VY(NN) = Y2
            Else
                X1 = XCanvasPr(RiverSta(StartSecProf))
                Y1 = YCanvasPr(ChInvEl(StartSecProf))
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                NN = NN + 1
                ReDim Preserve VX(NN)
                ReDim Preserve VY(NN)
                VX(NN) = X1
                VY(NN) = Y1
                X2 = XCanvasPr(CSng(RiverSta(StartSecProf) + 0.5 * BrWid(StartSecProf)))
                Y2 = Y1
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                NN = NN + 1
                ReDim Preserve VX(NN)
                ReDim Preserve VY(NN)
                VX(NN) = X2
                VY(NN) = Y2
            End If

        Else
            X1 = XCanvasPr(RiverSta(StartSecProf))
            Y1 = YCanvasPr(ChInvEl(StartSecProf))
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            NN = NN + 1
            ReDim Preserve VX(NN)
            ReDim Preserve VY(NN)
            VX(NN) = X1
            VY(NN) = Y1
        End If

        ' Interior structures span RiverSta plus or minus half of BrWid, but the last plotted
        ' section stops at its own station. A Bridge or Weir adds one point at its right face,
        ' reached straight from the previous point; a Culvert adds its left face at InvD, then its
        ' right face at InvU, or its station-level invert when it is last.
        For Z = StartSecProf + 1 To EndSecProf
            Select Case SectionType(Z)
                Case "Bridge", "Weir"
                    If Z = EndSecProf Then
                        X2 = XCanvasPr(RiverSta(Z))
                    Else
                        X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                    End If
                    Y2 = YCanvasPr(ChInvEl(Z))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    NN = NN + 1
                    ReDim Preserve VX(NN)
                    ReDim Preserve VY(NN)
                    VX(NN) = X2
                    VY(NN) = Y2

                Case "Culvert"
                    X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z)))
                    Y2 = YCanvasPr(InvD(Z))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    NN = NN + 1
                    ReDim Preserve VX(NN)
                    ReDim Preserve VY(NN)
                    VX(NN) = X2
                    VY(NN) = Y2
                    If Z = EndSecProf Then
                        X2 = XCanvasPr(RiverSta(Z))
                        Y2 = YCanvasPr(CSng(InvD(Z) + 0.5 * BrWid(Z) * SLInv(Z)))
                    Else
                        X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                        Y2 = YCanvasPr(InvU(Z))
                    End If
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    NN = NN + 1
                    ReDim Preserve VX(NN)
                    ReDim Preserve VY(NN)
                    VX(NN) = X2
                    VY(NN) = Y2

                Case Else
                    X2 = XCanvasPr(RiverSta(Z))
                    Y2 = YCanvasPr(ChInvEl(Z))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    NN = NN + 1
                    ReDim Preserve VX(NN)
                    ReDim Preserve VY(NN)
                    VX(NN) = X2
                    VY(NN) = Y2
            End Select
        Next

        ' Walking the recorded points backwards 12 canvas units lower closes the shape into a band
        ' of constant screen thickness along the bed; the last segment returns to X1, Y1, which
        ' still hold the first bed point.
        For Z = NN To 1 Step -1
            sData = sData & " L " & Convert.ToString(VX(Z), CultureInfo.InvariantCulture) & "," & Convert.ToString(VY(Z) + 12, CultureInfo.InvariantCulture)
        Next
        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        GridPath14.Data = Geometry.Parse(sData)
        CanvasPr.Children.Add(GridPath14)

        'Culvert Walls
        For Z = StartSecProf + 1 To EndSecProf
            If SectionType(Z) = "Culvert" And Nb(Z) > 0 Then
                Dim CulvBorder As GeometryDrawing
                Dim CulvBorderPath As Shapes.Path

                CulvBorderPath = New Shapes.Path()
                CulvBorderPath.Opacity = 1.0
                CulvBorderPath.StrokeThickness = 0
                CulvBorderPath.Stroke = CulvWallColor
                CulvBorderPath.ToolTip = PRise(Z).ToString & " x " & PSpan(Z).ToString & " " & GetCulvShape(CuShape(Z)) & " Culvert at Section " & Z.ToString
                ' CuShape 1 gets a fixed light grey fill (RGB 232, 232, 232); every other shape
                ' value uses CulvBrush.
                Select Case CuShape(Z)
                    Case 1
                        CulvBorderPath.Fill = New SolidColorBrush(Color.FromRgb(232, 232, 232))
                    Case Else
                        CulvBorderPath.Fill = CulvBrush
                End Select
                CulvBorderPath.Stroke = System.Windows.Media.Brushes.Gray
                If Z = StartSecProf Then
                    X1 = XCanvasPr(RiverSta(Z))
                    Y1 = YCanvasPr(CSng(InvD(Z) + SLInv(Z) * BrWid(Z) * 0.5 + PRise(Z)))
                Else
                    X1 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z)))
                    Y1 = YCanvasPr(InvD(Z) + PRise(Z))
                End If
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                If Z = EndSecProf Then
                    X2 = XCanvasPr(RiverSta(Z))
                    Y2 = YCanvasPr(CSng(InvD(Z) + SLInv(Z) * BrWid(Z) * 0.5 + PRise(Z)))
                Else
                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                    Y2 = YCanvasPr(InvU(Z) + PRise(Z))
                End If
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                If Z = EndSecProf Then
                    X2 = XCanvasPr(RiverSta(Z))
                    Y2 = YCanvasPr(CSng(InvD(Z) + SLInv(Z) * BrWid(Z) * 0.5))
                Else
                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                    Y2 = YCanvasPr(InvU(Z))
                End If
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                If Z = StartSecProf Then
                    X2 = X1
                    Y2 = YCanvasPr(CSng(InvD(Z) + SLInv(Z) * BrWid(Z) * 0.5))
                Else
                    X2 = X1
                    Y2 = YCanvasPr(InvD(Z))
                End If
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                CulvBorderPath.Data = Geometry.Parse(sData)
                CanvasPr.Children.Add(CulvBorderPath)
            End If
        Next


        ' Water Surface
        If CheckProfWS.IsChecked And ResultsAreCurrent Then
            ' The water fill traces the computed surface from the start section to the end and
            ' then returns along the bed points in VX and VY, so the area between surface and bed
            ' is shaded; it depends on the bed layer above having filled VX, VY and NN first.
            sData = ""
            Dim GridPath10 As New Shapes.Path()
            GridPath10.Opacity = 0.6
            GridPath10.Stroke = HGLBrush
            GridPath10.Fill = HGLBrush
            GridPath10.Stroke = LineColor
            GridPath10.StrokeThickness = 0
            Dim DepR As Single
            Dim Q1 As Single
            Dim Q2 As Single
            Dim Q3 As Single
            Dim X3 As Single
            Dim X4 As Single
            Dim Y3 As Single
            Dim crv As Single
            Dim Wid2 As Single
            Dim Len As Single
            Dim Slope As Single
            Dim p1 As Single
            Dim p2 As Single
            Dim Bth As Single
            Dim SLeft As Single
            X1 = XCanvasPr(RiverSta(StartSecProf))
            Y1 = YCanvasPr(ChHGL(StartSecProf))
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            ' Every case below extends the path from wherever the previous section left it, so
            ' each section only adds the segments leading up to and across itself.
            For Z = StartSecProf + 1 To EndSecProf
                'Jump
                If Jump(Z) And SectionType(Z) = "Channel" Then
                    p1 = RiverSta(Z - 1)
                    ' Y3 is a flow-weighted length: each of RlLOB, RlCh and RlROB is weighted by
                    ' the mean of its flow at Z and at index 0. Flows 10, 80 and 10 with lengths
                    ' 100, 90 and 110 give (1000 + 7200 + 1100) / 100 = 93. If the three flows sum
                    ' to zero the Single division gives NaN or infinity rather than raising an
                    ' error.
                    Q1 = (QLOB(Z) + QLOB(0)) * 0.5
                    Q2 = (QCh(Z) + QCh(0)) * 0.5
                    Q3 = (QROB(Z) + QROB(0)) * 0.5
                    Y3 = RlLOB(Z) * Q1 + RlCh(Z) * Q2 + RlROB(Z) * Q3 ' wt by flow
                    Y3 = Y3 / (Q1 + Q2 + Q3)  ' wt by flow

                    ' Slope is the level change from HgJ1 to ChHGL(Z) spread over the length left
                    ' after the jump; p2 extends it back half a jump length from HgJ1. With HgJ1
                    ' 101, ChHGL 100, Y3 93, JmpLoc 10 and JmpLen 3, Slope is -1 / 80 and p2 is
                    ' 101.01875. The first control sits at the jump midpoint at HgJ2.
                    DepR = ChHGL(Z) - HgJ1(Z)
                    Len = Y3 - (JmpLoc(Z) + JmpLen(Z))
                    Slope = DepR / Len
                    p2 = HgJ1(Z) - Slope * JmpLen(Z) * 0.5
                    Wid2 = YCanvasPr(p2)

                    Y2 = YCanvasPr(HgJ1(Z))
                    X3 = XCanvasPr(p1 + JmpLoc(Z) + JmpLen(Z) * 0.5)
                    Y3 = YCanvasPr(HgJ2(Z))
                    X4 = X3

                    Bth = XCanvasPr(p1 + JmpLoc(Z) + JmpLen(Z))
                    sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Bth, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                End If

                Select Case SectionType(Z)
                    Case "Channel"
                        ' A Channel directly after a Bridge, Culvert or Weir is reached by a cubic
                        ' from that structure's right face SLeft; both controls sit midway between
                        ' SLeft and this station, the first at the structure's exit level and the
                        ' second at ChHGL(Z), which produces a smooth step.
                        If SectionType(Z - 1) = "Bridge" Or SectionType(Z - 1) = "Culvert" Or SectionType(Z - 1) = "Weir" Then
                            SLeft = RiverSta(Z - 1) + BrWid(Z - 1) * 0.5
                            ' The exit level is HgJ for a culvert with QOT above zero or
                            ' InlControl set and HgUp for any other culvert, ChHGL for a weir, and
                            ' HgUp for a bridge.
                            If SectionType(Z - 1) = "Culvert" Then
                                If QOT(Z - 1) > 0 Or InlControl(Z - 1) Then
                                    Y3 = YCanvasPr(HgJ(Z - 1))
                                Else
                                    Y3 = YCanvasPr(HgUp(Z - 1))
                                End If
                            ElseIf SectionType(Z - 1) = "Weir" Then
                                Y3 = YCanvasPr(ChHGL(Z - 1))
                            Else
                                Y3 = YCanvasPr(HgUp(Z - 1))
                            End If
                            X3 = XCanvasPr(CSng(SLeft + (RiverSta(Z) - SLeft) * 0.5))
                            Wid2 = YCanvasPr(ChHGL(Z))
                            X4 = X3
                            X2 = XCanvasPr(RiverSta(Z))
                            Y2 = Wid2
                            sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        Else
                            ' Between two channels the segment is a straight line, except when no
                            ' jump was drawn and the stations are less than one Scx apart; then
                            ' both controls sit at the midpoint station, first at the old level
                            ' and second at the new. With Scx 100, stations 1000 and 1060 curve
                            ' while 1000 and 1150 join straight.
                            If Not Jump(Z) And RiverSta(Z) - RiverSta(Z - 1) < 1 * Scx Then 'Draw curve using control points for short reaches
                                X3 = XCanvasPr(CSng(RiverSta(Z - 1) + (RiverSta(Z) - RiverSta(Z - 1)) * 0.5))
                                Y3 = YCanvasPr(ChHGL(Z - 1))
                                Wid2 = YCanvasPr(ChHGL(Z))
                                X4 = XCanvasPr(CSng(RiverSta(Z - 1) + (RiverSta(Z) - RiverSta(Z - 1)) * 0.5))
                                Y2 = Wid2
                                X2 = XCanvasPr(RiverSta(Z))
                                sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Else
                                X2 = XCanvasPr(RiverSta(Z))
                                Y2 = YCanvasPr(ChHGL(Z))
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            End If
                        End If
                    ' A bridge is approached by a cubic from the previous point to its left face
                    ' at HgDn; the first control sits at the previous ChHGL and both controls lie
                    ' half of RlCh left of the face.
                    Case "Bridge"
                        Y3 = YCanvasPr(ChHGL(Z - 1))
                        X3 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) - 0.5 * RlCh(Z)))
                        Wid2 = YCanvasPr(HgDn(Z))
                        X4 = X3
                        X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z)))
                        Y2 = Wid2
                        sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        ' The branches are tested in order: HgDn below LCrdEl with HgUp at or
                        ' above it; then any HgUp at or below HCrdEl; then both levels above
                        ' HCrdEl; the last is reached only when HgUp is above HCrdEl and HgDn lies
                        ' between the chords. If none matches, nothing is added across the bridge.
                        If (HgDn(Z) < LCrdEl(Z)) And HgUp(Z) >= LCrdEl(Z) Then
                            Y3 = YCanvasPr(HgDn(Z))
                            X3 = XCanvasPr(CSng(RiverSta(Z) + 0.25 * BrWid(Z)))
                            Y2 = YCanvasPr(LCrdEl(Z))
                            X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                            ' The S command mirrors the previous curve's second control as its
                            ' first, so the rise to LCrdEl at the right face joins the approach
                            ' curve without a kink; X3, Y3 is its second control, a quarter of
                            ' BrWid right of the station at HgDn.
                            sData = sData & " S " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            ' With HgUp above HCrdEl the outline shows water over the deck: along
                            ' the right face to HCrdEl, back left along HCrdEl past the left face,
                            ' an S curve up to HgUp, then level to the right face. The overshoot
                            ' is (HgUp - HCrdEl) * ActualWidth / ActualHeight station units, so 2
                            ' units on an 800 by 400 canvas gives 4.
                            If (HgUp(Z) > HCrdEl(Z)) Then
                                X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                Y2 = YCanvasPr(HCrdEl(Z))
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) - (HgUp(Z) - HCrdEl(Z)) * CanvasPr.ActualWidth / CanvasPr.ActualHeight))
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                Y3 = YCanvasPr(HgUp(Z))
                                X3 = X2
                                X2 = XCanvasPr(CSng(RiverSta(Z) - 0.35 * BrWid(Z)))
                                Y2 = YCanvasPr(HgUp(Z))
                                sData = sData & " S " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            End If
                            X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                            Y2 = YCanvasPr(HgUp(Z))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        ElseIf HgUp(Z) <= HCrdEl(Z) Then
                            Y3 = YCanvasPr(HgDn(Z))
                            X3 = XCanvasPr(RiverSta(Z))
                            Wid2 = YCanvasPr(HgUp(Z))
                            X4 = X3
                            Y2 = YCanvasPr(HgUp(Z))
                            X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                            sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        ElseIf HgDn(Z) > HCrdEl(Z) And HgUp(Z) > HCrdEl(Z) Then
                            Y3 = YCanvasPr(HgDn(Z))
                            X3 = XCanvasPr(RiverSta(Z))
                            Wid2 = YCanvasPr(HgUp(Z))
                            X4 = X3
                            Y2 = YCanvasPr(HgUp(Z))
                            X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                            sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        ElseIf HgDn(Z) >= LCrdEl(Z) And HgDn(Z) <= HCrdEl(Z) And HgUp(Z) >= LCrdEl(Z) Then
                            Y2 = YCanvasPr(HgDn(Z))
                            X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            If HgUp(Z) > HCrdEl(Z) Then
                                X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                Y2 = YCanvasPr(HCrdEl(Z))
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) - (HgUp(Z) - HCrdEl(Z)) * CanvasPr.ActualWidth / CanvasPr.ActualHeight))
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                Y3 = YCanvasPr(HgUp(Z))
                                X3 = X2
                                X2 = XCanvasPr(CSng(RiverSta(Z) - 0.35 * BrWid(Z)))
                                Y2 = YCanvasPr(HgUp(Z))
                                sData = sData & " S " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            End If
                            X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                            Y2 = YCanvasPr(HgUp(Z))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        End If
                    ' Culverts get the same approach curve as bridges; what follows depends on
                    ' InlControl, Jump, DepD compared with PRise, and the levels compared with the
                    ' barrel top InvU + PRise and with HCrdEl.
                    Case "Culvert"
                        Y3 = YCanvasPr(ChHGL(Z - 1))
                        X3 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) - 0.5 * RlCh(Z)))
                        Wid2 = YCanvasPr(HgDn(Z))
                        X4 = X3
                        X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z)))
                        Y2 = Wid2
                        sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        ' Without InlControl and with a jump, the surface runs straight to the
                        ' jump start at HgJ2, curves to the jump end at HgJ1 with its second
                        ' control at HgJ1 - SLInv * JmpLen / 2, then runs straight to HgUp at the
                        ' right face; JmpLoc is measured from the left face.
                        If Not InlControl(Z) Then
                            If Jump(Z) Then
                                X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) + JmpLoc(Z)))
                                Y2 = YCanvasPr(HgJ2(Z))
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                Wid2 = YCanvasPr(CSng(HgJ1(Z) - SLInv(Z) * JmpLen(Z) * 0.5))
                                Y2 = YCanvasPr(HgJ1(Z))
                                X3 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) + JmpLoc(Z) + JmpLen(Z) * 0.5))
                                Y3 = YCanvasPr(HgJ2(Z))
                                X4 = X3
                                X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) + JmpLoc(Z) + JmpLen(Z)))
                                sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                Y2 = YCanvasPr(HgUp(Z))
                                X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z) - CSng(0.0#) * PRise(Z)))
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            ElseIf DepD(Z) < PRise(Z) And HgUp(Z) >= InvU(Z) + PRise(Z) Then
                                Y3 = YCanvasPr(HgDn(Z))
                                X3 = XCanvasPr(CSng(RiverSta(Z) + 0.25 * BrWid(Z)))
                                Y2 = YCanvasPr(InvU(Z) + PRise(Z))
                                X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                sData = sData & " S " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                If (HgJ(Z) > HCrdEl(Z)) And QOT(Z) > 0 Then
                                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                    Y2 = YCanvasPr(HCrdEl(Z))
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                    X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) - (HgJ(Z) - HCrdEl(Z)) * CanvasPr.ActualWidth / CanvasPr.ActualHeight))
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                    Y3 = YCanvasPr(HgJ(Z))
                                    X3 = X2
                                    X2 = XCanvasPr(CSng(RiverSta(Z) - 0.35 * BrWid(Z)))
                                    Y2 = Y3
                                    sData = sData & " S " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                    Y2 = YCanvasPr(HgJ(Z))
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                Else
                                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z) - PRise(Z) * 1.0#))
                                    Y2 = YCanvasPr(HgUp(Z))
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                End If
                            ElseIf HgDn(Z) > HCrdEl(Z) And HgUp(Z) > HCrdEl(Z) Then ' Both headwater and tailwater are above the roadway
                                ' A single cubic runs from HgDn to HgJ at the right face, with
                                ' both controls at the culvert station.
                                Y3 = YCanvasPr(HgDn(Z))
                                X3 = XCanvasPr(RiverSta(Z))
                                Wid2 = YCanvasPr(HgJ(Z))
                                X4 = X3
                                Y2 = Wid2
                                X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Else
                                ' The remaining case draws the overtopping trace at HgJ when HgJ
                                ' is above HCrdEl and QOT is positive, and otherwise a straight
                                ' line to HgUp at the right face.
                                If HgJ(Z) > HCrdEl(Z) And QOT(Z) > 0 Then
                                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                    Y2 = YCanvasPr(HCrdEl(Z))
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                    X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) - (HgJ(Z) - HCrdEl(Z)) * CanvasPr.ActualWidth / CanvasPr.ActualHeight))
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                    Y3 = YCanvasPr(HgJ(Z))
                                    X3 = X2
                                    X2 = XCanvasPr(CSng(RiverSta(Z) - 0.35 * BrWid(Z)))
                                    Y2 = Y3
                                    sData = sData & " S " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                    Y2 = YCanvasPr(HgJ(Z))
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                Else
                                    Y2 = YCanvasPr(HgUp(Z))
                                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z) - PRise(Z) * 0.0#))
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                End If
                            End If
                        Else
                            ' Under InlControl with DepD below PRise, any jump is drawn as in the
                            ' branch above, then an S curve reaches the right face either at HgJ
                            ' or, once HgJ reaches the barrel top, at InvU + PRise - Bth.
                            If DepD(Z) < PRise(Z) Then
                                If (Jump(Z)) Then
                                    X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) + JmpLoc(Z)))
                                    Y2 = YCanvasPr(HgJ2(Z))
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                    Wid2 = YCanvasPr(CSng(HgJ1(Z) - SLInv(Z) * JmpLen(Z) * 0.5))
                                    Y2 = YCanvasPr(HgJ1(Z))
                                    X3 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) + JmpLoc(Z) + JmpLen(Z) * 0.5))
                                    Y3 = YCanvasPr(HgJ2(Z))
                                    X4 = X3
                                    X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) + JmpLoc(Z) + JmpLen(Z)))
                                    sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                End If

                                If HgJ(Z) >= InvU(Z) + PRise(Z) Then
                                    ' SetCulvWallThickness(Z) is called before PWT is read, as it
                                    ' also is in the wall layer below. Every CuShape case computes
                                    ' the same Bth = PRise * (PWT - 1) / 2, so PRise 6 with PWT
                                    ' 1.2 gives 0.6 and the curve ends 0.6 below the barrel top.
                                    SetCulvWallThickness(Z)
                                    Select Case CuShape(Z)
                                        Case 1
                                            Bth = PRise(Z) * (PWT - 1) * 0.5
                                        Case 2, 3
                                            Bth = PRise(Z) * (PWT - 1) * 0.5
                                        Case Else
                                            Bth = PRise(Z) * (PWT - 1) * 0.5
                                    End Select

                                    Y2 = YCanvasPr(InvU(Z) + PRise(Z) - Bth)
                                Else
                                    Y2 = YCanvasPr(HgJ(Z))
                                End If
                                X3 = XCanvasPr(CSng(RiverSta(Z) + 0.25 * BrWid(Z)))
                                Y3 = YCanvasPr(HgDn(Z))
                                X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                sData = sData & " S " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                ' The overtopping trace at HgJ is then added when HgJ is above
                                ' HCrdEl, otherwise a level line to HgJ at the right face; unlike
                                ' the branch without InlControl this test does not also need QOT
                                ' above zero.
                                If (HgJ(Z) > HCrdEl(Z)) Then
                                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                    Y2 = YCanvasPr(HCrdEl(Z))
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                    X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) - (HgJ(Z) - HCrdEl(Z)) * CanvasPr.ActualWidth / CanvasPr.ActualHeight))
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                    Y3 = YCanvasPr(HgJ(Z))
                                    X3 = X2
                                    X2 = XCanvasPr(CSng(RiverSta(Z) - 0.35 * BrWid(Z)))
                                    Y2 = YCanvasPr(HgJ(Z))
                                    sData = sData & " S " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                    Y2 = YCanvasPr(HgJ(Z))
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                Else
                                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                    Y2 = YCanvasPr(HgJ(Z))
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                End If
                            ElseIf HgDn(Z) > HCrdEl(Z) And HgUp(Z) > HCrdEl(Z) Then ' Both headwater and tailwater are above the roadway
                                ' A single cubic ends at HgJ on the right face; here its controls
                                ' sit 0.35 of BrWid right of the station instead of on it.
                                Y3 = YCanvasPr(HgDn(Z))
                                X3 = XCanvasPr(CSng(RiverSta(Z) + 0.35 * BrWid(Z)))
                                Wid2 = YCanvasPr(HgJ(Z))
                                X4 = X3
                                Y2 = Wid2
                                X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Else
                                ' The last inlet-control case draws the overtopping trace when HgJ
                                ' is above HCrdEl and otherwise a straight line to HgJ at the
                                ' right face.
                                If HgJ(Z) > HCrdEl(Z) Then
                                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                    Y2 = YCanvasPr(HCrdEl(Z))
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                    X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) - (HgJ(Z) - HCrdEl(Z)) * CanvasPr.ActualWidth / CanvasPr.ActualHeight))
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                    Y3 = YCanvasPr(HgJ(Z))
                                    X3 = X2
                                    X2 = XCanvasPr(CSng(RiverSta(Z) - 0.35 * BrWid(Z)))
                                    Y2 = YCanvasPr(HgJ(Z))
                                    sData = sData & " S " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                    Y2 = YCanvasPr(HgJ(Z))
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                Else
                                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                                    Y2 = YCanvasPr(HgJ(Z))
                                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                End If
                            End If
                        End If
                    Case "Weir"
                        ' A weir drops from the previous ChHGL to its own ChHGL at the left face
                        ' through a cubic with controls crv before the face, crv being half of
                        ' RlCh. Above Scx it is capped at Scx, a level lead-in runs to that point,
                        ' and crv is halved: RlCh 300 with Scx 100 gives a line to 100 before the
                        ' face and controls at 50.
                        crv = RlCh(Z) * 0.5
                        If crv > Scx Then
                            crv = Scx
                            X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) - crv))
                            Y2 = YCanvasPr(ChHGL(Z - 1))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            crv = crv * 0.5
                        End If
                        Y3 = YCanvasPr(ChHGL(Z - 1))
                        X3 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) - crv))
                        Wid2 = YCanvasPr(ChHGL(Z))
                        X4 = X3
                        Y2 = Wid2
                        X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z)))
                        sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                        Y2 = YCanvasPr(ChHGL(Z))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                End Select

            Next Z

            'Follow left bank back to start.
            For Z = NN To 1 Step -1
                ' VY is used here without the 12-unit offset, so the lower edge of the water fill
                ' lies exactly on the bed line; the closing segment goes to X1, Y1, which still
                ' hold the water-surface start set before the loop.
                sData = sData & " L " & Convert.ToString(VX(Z), CultureInfo.InvariantCulture) & "," & Convert.ToString(VY(Z), CultureInfo.InvariantCulture)
            Next

            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            GridPath10.Data = Geometry.Parse(sData)
            CanvasPr.Children.Add(GridPath10)

        End If

        'Critical Depth
        If CheckProfYc.IsChecked And ResultsAreCurrent Then
            ' Plots Cd(Z) added to the invert as a dashed red line: a bridge adds a level pair of
            ' points at both faces, a culvert adds points at both faces on InvD and InvU only when
            ' Nb, PRise and PSpan are all positive, a weir adds nothing, and any other type adds
            ' one point at its station.
            sData = ""
            Dim GridPath11 As New Shapes.Path()
            GridPath11.Stroke = System.Windows.Media.Brushes.Red
            GridPath11.StrokeThickness = 1
            GridPath11.StrokeDashArray = LineDashArray
            X1 = XCanvasPr(RiverSta(StartSecProf))
            Y1 = YCanvasPr(Cd(StartSecProf) + ChInvEl(StartSecProf))
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            For Z = StartSecProf + 1 To EndSecProf
                Select Case SectionType(Z)
                    Case "Bridge"
                        X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z)))
                        Y2 = YCanvasPr(Cd(Z) + ChInvEl(Z))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                        Y2 = YCanvasPr(Cd(Z) + ChInvEl(Z))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    Case "Culvert"
                        If Nb(Z) > 0 And PRise(Z) > 0 And PSpan(Z) > 0 Then
                            X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z)))
                            Y2 = YCanvasPr(Cd(Z) + InvD(Z))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                            Y2 = YCanvasPr(Cd(Z) + InvU(Z))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        End If
                    Case "Weir"
                    Case Else
                        X2 = XCanvasPr(RiverSta(Z))
                        Y2 = YCanvasPr(Cd(Z) + ChInvEl(Z))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                End Select
            Next
            GridPath11.Data = Geometry.Parse(sData)
            CanvasPr.Children.Add(GridPath11)
        End If

        'Draw Pavement
        For Z = StartSecProf To EndSecProf
            ' Bridge decks are grey rectangles from HCrdEl down to LCrdEl across the bridge width,
            ' cut at the station for the first or last plotted section, each with a tooltip naming
            ' its section; a pavement stroke is laid on top of each deck.
            If SectionType(Z) = "Bridge" Then
                sData = ""
                Dim BridgeDeck As New Shapes.Path()
                BridgeDeck.Opacity = 1.0
                BridgeDeck.Stroke = Brushes.Gray
                BridgeDeck.Fill = AbutBrush
                BridgeDeck.StrokeThickness = 1.0
                BridgeDeck.ToolTip = "Bridge Deck at Section " & Z.ToString
                If Z = StartSecProf Then
                    X1 = XCanvasPr(RiverSta(Z))
                Else
                    X1 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z)))
                End If
                Y1 = YCanvasPr(HCrdEl(Z))
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                If Z = EndSecProf Then
                    X2 = XCanvasPr(RiverSta(Z))
                Else
                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                End If
                Y2 = Y1
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Y2 = YCanvasPr(LCrdEl(Z))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                X2 = X1
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                BridgeDeck.Data = Geometry.Parse(sData)
                CanvasPr.Children.Add(BridgeDeck)

                Dim GridPath6 As New Shapes.Path()
                GridPath6.Stroke = PavementColor
                GridPath6.StrokeThickness = 10.0
                GridPath6.IsHitTestVisible = False
                GridPath6.Opacity = 0.8
                sData = ""
                If Z = StartSecProf Then
                    X1 = XCanvasPr(RiverSta(Z))
                Else
                    X1 = XCanvasPr(CSng(RiverSta(Z) - 0.45 * BrWid(Z)))
                End If
                Y1 = YCanvasPr(HCrdEl(Z))
                ' The pavement centre line lies 4 canvas units under the deck top and covers 0.45
                ' of BrWid each side of the station, so the 10-unit stroke spans from 1 unit above
                ' HCrdEl to 9 below across 90 percent of the width.
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1 + 4, CultureInfo.InvariantCulture)
                If Z = EndSecProf Then
                    X2 = XCanvasPr(RiverSta(Z))
                Else
                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.45 * BrWid(Z)))
                End If
                Y2 = Y1
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2 + 4, CultureInfo.InvariantCulture)
                GridPath6.Data = Geometry.Parse(sData)
                CanvasPr.Children.Add(GridPath6)
            End If
        Next

        'Draw Pavement
        For Z = StartSecProf To EndSecProf
            ' Culvert embankments fill from the road at HCrdEl down to the barrel top at both
            ' faces. The 4-unit grey border appears only for culverts strictly inside the plotted
            ' range; at the barrel the corners move half the stroke thickness inward and one
            ' thickness down, which is zero when there is no border.
            If SectionType(Z) = "Culvert" Then
                Dim BridgeDeck As New Shapes.Path()
                BridgeDeck.Opacity = 1.0
                If Not Z = StartSecProf And Not Z = EndSecProf Then
                    BridgeDeck.Stroke = Brushes.Gray
                    BridgeDeck.StrokeThickness = 4
                Else
                    BridgeDeck.StrokeThickness = 0
                End If
                BridgeDeck.Fill = ChannelBottomBrush
                BridgeDeck.ToolTip = "Culvert at Section " & Z.ToString
                If Z = StartSecProf Then
                    X1 = XCanvasPr(RiverSta(Z))
                Else
                    X1 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z)))
                End If
                Y1 = YCanvasPr(HCrdEl(Z))
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                If Z = EndSecProf Then
                    X2 = XCanvasPr(RiverSta(Z))
                Else
                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                End If
                Y2 = Y1
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                If Z = EndSecProf Then
                    X2 = XCanvasPr(RiverSta(Z))
                    ' At an end section the barrel top at the station comes from one invert: InvU
                    ' - 0.5 * BrWid * SLInv + PRise on the last section, and InvD + 0.5 * BrWid *
                    ' SLInv + PRise on the first.
                    Y2 = YCanvasPr(CSng(InvU(Z) - 0.5 * BrWid(Z) * SLInv(Z) + PRise(Z)))
                Else
                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                    Y2 = YCanvasPr(InvU(Z) + PRise(Z))
                End If
                sData = sData & " L " & Convert.ToString(X2 - BridgeDeck.StrokeThickness * 0.5, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2 + BridgeDeck.StrokeThickness, CultureInfo.InvariantCulture)
                If Z = StartSecProf Then
                    X2 = XCanvasPr(RiverSta(Z))
                    Y2 = YCanvasPr(CSng(InvD(Z) + SLInv(Z) * BrWid(Z) * 0.5 + PRise(Z)))
                Else
                    X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z)))
                    Y2 = YCanvasPr(InvD(Z) + PRise(Z))
                End If
                sData = sData & " L " & Convert.ToString(X2 + BridgeDeck.StrokeThickness * 0.5, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2 + BridgeDeck.StrokeThickness, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                BridgeDeck.Data = Geometry.Parse(sData)
                CanvasPr.Children.Add(BridgeDeck)

                Dim GridPath7 As New Shapes.Path()
                GridPath7.Stroke = PavementColor
                GridPath7.StrokeThickness = 10.0
                GridPath7.IsHitTestVisible = False
                sData = ""
                If Z = StartSecProf Then
                    X1 = XCanvasPr(RiverSta(Z))
                Else
                    X1 = XCanvasPr(CSng(RiverSta(Z) - 0.4 * BrWid(Z)))
                End If
                Y1 = YCanvasPr(HCrdEl(Z))
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1 + 4, CultureInfo.InvariantCulture)
                If Z = EndSecProf Then
                    X2 = XCanvasPr(RiverSta(Z))
                Else
                    X2 = XCanvasPr(CSng(RiverSta(Z) + 0.4 * BrWid(Z)))
                End If
                Y2 = Y1
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2 + 4, CultureInfo.InvariantCulture)
                GridPath7.Data = Geometry.Parse(sData)
                CanvasPr.Children.Add(GridPath7)
            End If
        Next

        'Culvert Section Outlines
        For Z = StartSecProf + 1 To EndSecProf
            ' Barrel walls for culverts after the start section with Nb and PRise positive: the
            ' top band lies Thk under the barrel top and the bottom band Thk under the invert,
            ' both running from InvD at the left face to InvU at the right. GetCulvWallColor(Z) is
            ' called before CulvWallColor is read for either band.
            If SectionType(Z) = "Culvert" And Nb(Z) > 0 And PRise(Z) > 0 Then

                SetCulvWallThickness(Z)
                Dim Thk As Single
                Select Case CuShape(Z)
                    Case 1
                        Thk = PRise(Z) * (PWT - 1) * 0.5
                    Case 2, 3 'stone box: rectangle
                        Thk = PRise(Z) * (PWT - 1) * 0.5
                    Case Else
                        Thk = PRise(Z) * (PWT - 1) * 0.5
                End Select
                GetCulvWallColor(Z)

                Dim GridPath13A As New Shapes.Path()

                GridPath13A.StrokeThickness = 1
                GridPath13A.Stroke = CulvWallColor
                GridPath13A.Fill = CulvWallColor

                'Upper Culv Wall
                X1 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z)))
                Y1 = YCanvasPr(InvD(Z) + PRise(Z) - Thk)
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                X2 = X1
                Y2 = YCanvasPr(InvD(Z) + PRise(Z))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                Y2 = YCanvasPr(InvU(Z) + PRise(Z))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Y2 = YCanvasPr(InvU(Z) + PRise(Z) - Thk)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                GridPath13A.Data = Geometry.Parse(sData)
                CanvasPr.Children.Add(GridPath13A)

                Dim GridPath13B As New Shapes.Path()
                GridPath13B.StrokeThickness = 1.0
                GridPath13B.Stroke = CulvWallColor
                GridPath13B.Fill = CulvWallColor
                'Lower Culv Wall
                X1 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z)))
                Y1 = YCanvasPr(InvD(Z) - Thk)
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                X2 = X1
                Y2 = YCanvasPr(InvD(Z))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                Y2 = YCanvasPr(InvU(Z))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Y2 = YCanvasPr(InvU(Z) - Thk)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                GridPath13B.Data = Geometry.Parse(sData)
                CanvasPr.Children.Add(GridPath13B)

            End If
        Next

        'Inline Weirs
        For Z = StartSecProf To EndSecProf
            ' Inline weirs are grey blocks from HCrdEl down to ChInvEl. WeirWid is at least 1 *
            ' SIFt, so a weir whose BrWid is 0.2 is still drawn SIFt wide; like the other
            ' structures the block is cut at the station for the first and last plotted section,
            ' and its tooltip names the section.
            If SectionType(Z) = "Weir" Then
                Dim WeirWid As Single
                WeirWid = BrWid(Z)
                If WeirWid < 1.0# * SIFt Then WeirWid = 1.0# * SIFt
                Dim GridPath15 As New Shapes.Path()

                GridPath15.Opacity = 1.0
                GridPath15.Stroke = System.Windows.Media.Brushes.Gray
                GridPath15.StrokeThickness = 0
                GridPath15.Fill = System.Windows.Media.Brushes.Gray
                GridPath15.ToolTip = "Inline Weir at Section " & Z.ToString
                If Z = StartSecProf Then
                    X1 = XCanvasPr(RiverSta(Z))
                Else
                    X1 = XCanvasPr(CSng(RiverSta(Z) - WeirWid * 0.5))
                End If
                Y1 = YCanvasPr(HCrdEl(Z))
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                If Z = EndSecProf Then
                    X2 = XCanvasPr(RiverSta(Z))
                Else
                    X2 = XCanvasPr(CSng(RiverSta(Z) + WeirWid * 0.5))
                End If
                Y2 = Y1
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                If Z = EndSecProf Then
                    X2 = XCanvasPr(RiverSta(Z))
                    Y2 = YCanvasPr(ChInvEl(Z))
                Else
                    X2 = XCanvasPr(CSng(RiverSta(Z) + WeirWid * 0.5))
                    Y2 = YCanvasPr(ChInvEl(Z))
                End If
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                If Z = StartSecProf Then
                    X2 = XCanvasPr(RiverSta(Z))
                    Y2 = YCanvasPr(ChInvEl(Z))
                Else
                    X2 = XCanvasPr(CSng(RiverSta(Z) - WeirWid * 0.5))
                    Y2 = YCanvasPr(ChInvEl(Z))
                End If
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                GridPath15.Data = Geometry.Parse(sData)
                CanvasPr.Children.Add(GridPath15)

            End If
        Next

        'EGL
        If CheckProfEGL.IsChecked And ResultsAreCurrent Then
            ' The energy grade line is a dashed dim-grey stroke rather than a fill, so it never
            ' returns along the bed. It follows the water-surface case structure with ChEGL, EgD,
            ' EgU and EgJ in place of the hydraulic levels, and its cubic commands put the
            ' previous level on the first control and the new level on the second.
            sData = ""
            Dim GridPath12 As New Shapes.Path()
            Dim DepR As Single
            Dim Q1 As Single
            Dim Q2 As Single
            Dim Q3 As Single
            Dim X3 As Single
            Dim X4 As Single
            Dim Y3 As Single
            Dim crv As Single
            Dim Wid2 As Single
            Dim Len As Single
            Dim Slope As Single
            Dim p1 As Single
            Dim p2 As Single
            Dim p3 As Single
            Dim Bth As Single
            GridPath12.Stroke = System.Windows.Media.Brushes.DimGray
            GridPath12.StrokeThickness = 2
            GridPath12.StrokeDashArray = LineDashArray
            X1 = XCanvasPr(RiverSta(StartSecProf))
            Y1 = YCanvasPr(ChEGL(StartSecProf))
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            For Z = StartSecProf + 1 To EndSecProf
                ' For a jump the end level p2 is HgJ1 + HvJ1, and the mid control p3 uses the same
                ' flow-weighted length and slope rule as the water surface, taken back half a jump
                ' length from p2.
                If Jump(Z) And SectionType(Z) = "Channel" Then
                    p1 = RiverSta(Z - 1)
                    Q1 = (QLOB(Z) + QLOB(0)) * 0.5
                    Q2 = (QCh(Z) + QCh(0)) * 0.5
                    Q3 = (QROB(Z) + QROB(0)) * 0.5
                    Y3 = RlLOB(Z) * Q1 + RlCh(Z) * Q2 + RlROB(Z) * Q3 ' wt by flow
                    Y3 = Y3 / (Q1 + Q2 + Q3)  ' wt by flow
                    p2 = HgJ1(Z) + HvJ1(Z)

                    DepR = ChEGL(Z) - p2
                    Len = Y3 - (JmpLoc(Z) + JmpLen(Z))
                    Slope = DepR / Len
                    p3 = p2 - Slope * JmpLen(Z) * 0.5
                    ' The mid control is held at or above the previous section's ChEGL, so the
                    ' curve over the jump cannot dip below the level it starts from.
                    If p3 < ChEGL(Z - 1) Then p3 = ChEGL(Z - 1)
                    Y3 = YCanvasPr(p3)

                    Y2 = YCanvasPr(p2)
                    X3 = XCanvasPr(p1 + JmpLoc(Z) + JmpLen(Z) * 0.5)
                    Wid2 = YCanvasPr(ChEGL(Z - 1))
                    X4 = X3
                    Bth = XCanvasPr(p1 + JmpLoc(Z) + JmpLen(Z))
                    sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Bth, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                End If
                Dim SLeft As Single
                Select Case SectionType(Z)
                    Case "Channel"
                        ' Only a preceding Bridge or Culvert gets the transition curve here; after
                        ' a Weir the channel falls through to the straight or short-reach rule
                        ' below. The exit control level is EgJ after a culvert and EgU after a
                        ' bridge.
                        If SectionType(Z - 1) = "Bridge" Or SectionType(Z - 1) = "Culvert" Then
                            SLeft = RiverSta(Z - 1) + BrWid(Z - 1) * 0.5
                            If SectionType(Z - 1) = "Culvert" Then
                                Wid2 = YCanvasPr(EgJ(Z - 1))
                            Else
                                Wid2 = YCanvasPr(EgU(Z - 1))
                            End If
                            X3 = XCanvasPr(CSng(SLeft + (RiverSta(Z) - SLeft) * 0.5))
                            Y3 = YCanvasPr(ChEGL(Z))
                            X4 = X3
                            X2 = XCanvasPr(RiverSta(Z))
                            Y2 = Y3
                            sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        Else
                            ' Same short-reach rule as the water surface: with no jump and less
                            ' than one Scx between stations, a cubic with both controls at the
                            ' midpoint station; otherwise a straight line to ChEGL(Z).
                            If Not Jump(Z) And RiverSta(Z) - RiverSta(Z - 1) < 1 * Scx Then 'Draw curve using control points for short reaches
                                X3 = XCanvasPr(CSng(RiverSta(Z - 1) + (RiverSta(Z) - RiverSta(Z - 1)) * 0.5))
                                Wid2 = YCanvasPr(ChEGL(Z - 1))
                                Y3 = YCanvasPr(ChEGL(Z))
                                X4 = XCanvasPr(CSng(RiverSta(Z - 1) + (RiverSta(Z) - RiverSta(Z - 1)) * 0.5))
                                Y2 = Y3
                                X2 = XCanvasPr(RiverSta(Z))
                                sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Else
                                X2 = XCanvasPr(RiverSta(Z))
                                Y2 = YCanvasPr(ChEGL(Z))
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            End If
                        End If
                    ' A bridge gets two curves: one to the left face at EgD with controls half of
                    ' RlCh left of the face, then one to the right face at EgU with controls at
                    ' the bridge station.
                    Case "Bridge"
                        Wid2 = YCanvasPr(ChEGL(Z - 1))
                        X3 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) - 0.5 * RlCh(Z)))
                        Y3 = YCanvasPr(EgD(Z))
                        X4 = X3
                        X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z)))
                        Y2 = Y3
                        sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                        Wid2 = YCanvasPr(EgD(Z))
                        X3 = XCanvasPr(RiverSta(Z))
                        Y3 = YCanvasPr(EgU(Z))
                        X4 = X3
                        Y2 = YCanvasPr(EgU(Z))
                        X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                        sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    Case "Culvert"
                        Wid2 = YCanvasPr(ChEGL(Z - 1))
                        X3 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) - 0.5 * RlCh(Z)))
                        Y3 = YCanvasPr(EgD(Z))
                        X4 = X3
                        X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z)))
                        Y2 = Y3
                        sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        ' Without InlControl the line passes the jump as straight segments, HgJ2 +
                        ' HvJ2 at its start and HgJ1 + HvJ1 at its end, before reaching EgU at the
                        ' right face, or goes straight to EgU when there is no jump.
                        If Not InlControl(Z) Then
                            If Jump(Z) Then
                                X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) + JmpLoc(Z)))
                                Y2 = YCanvasPr(HgJ2(Z) + HvJ2(Z))
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                                Y2 = YCanvasPr(HgJ1(Z) + HvJ1(Z))
                                X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) + JmpLoc(Z) + JmpLen(Z)))
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                Y2 = YCanvasPr(EgU(Z))
                                X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z) - CSng(0.0#) * PRise(Z)))
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Else
                                Y2 = YCanvasPr(EgU(Z))
                                X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z) - CSng(0.0#) * PRise(Z)))
                                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            End If
                        Else
                            ' Under InlControl the line runs straight from the left face to EgJ at
                            ' the right face, with no jump detail.
                            X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                            Y2 = YCanvasPr(EgJ(Z))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        End If
                    ' Weirs repeat the water-surface rule on ChEGL: crv is half of RlCh, and above
                    ' Scx it is capped at Scx, preceded by a level lead-in line, and then halved
                    ' for the controls.
                    Case "Weir"
                        crv = RlCh(Z) * CSng(0.5)
                        If crv > Scx Then
                            crv = Scx
                            X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) - crv))
                            Y2 = YCanvasPr(ChEGL(Z - 1))
                            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            crv = crv * CSng(0.5)
                        End If
                        Wid2 = YCanvasPr(ChEGL(Z - 1))
                        X3 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z) - crv))
                        Y3 = YCanvasPr(ChEGL(Z))
                        X4 = X3
                        Y2 = Y3
                        X2 = XCanvasPr(CSng(RiverSta(Z) - 0.5 * BrWid(Z)))
                        sData = sData & " C " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Wid2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        X2 = XCanvasPr(CSng(RiverSta(Z) + 0.5 * BrWid(Z)))
                        Y2 = YCanvasPr(ChEGL(Z))
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                End Select
            Next Z

            GridPath12.Data = Geometry.Parse(sData)
            CanvasPr.Children.Add(GridPath12)

        End If

        ' Section markers: one vertical line per section, from 5 canvas units above the BottomY
        ' level to 5 above TopY, topped by a circle holding the section number.
        If CheckProfSec.IsChecked Then
            Dim GridPath13 As Shapes.Path
            For X = StartSecProf To EndSecProf
                sData = ""
                GridPath13 = New Shapes.Path()
                ' The current section SecNo is drawn red and ignores the mouse; every other marker
                ' is dark slate blue and hit-testable, and all markers carry a hand cursor.
                If X = SecNo Then
                    GridPath13.Stroke = System.Windows.Media.Brushes.Red
                    GridPath13.Opacity = 1.0
                    GridPath13.IsHitTestVisible = False
                Else
                    GridPath13.Stroke = System.Windows.Media.Brushes.DarkSlateBlue
                    GridPath13.Opacity = 1.0
                    GridPath13.IsHitTestVisible = True
                End If
                ' Markers are drawn 3 units thick when the range spans 12 or fewer intervals and 2
                ' units for longer ranges.
                If EndSecProf - StartSecProf <= 12 Then
                    GridPath13.StrokeThickness = 3
                Else
                    GridPath13.StrokeThickness = 2
                End If
                ' The name is the section number padded to three digits, so section 7 gives
                ' Section007; the number's TextBlock is given the same name.
                GridPath13.Name = "Section" & Format$(X, "000")
                GridPath13.Cursor = System.Windows.Input.Cursors.Hand
                GridPath13.Fill = System.Windows.Media.Brushes.White
                GridPath13.StrokeStartLineCap = PenLineCap.Triangle
                GridPath13.StrokeEndLineCap = PenLineCap.Triangle
                X1 = XCanvasPr(RiverSta(X))
                Y1 = YCanvasPr(BottomY) - 5
                X2 = X1
                Y2 = YCanvasPr(TopY) - 5
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                ' The circle of radius Ht = 15 is an arc with the large-arc flag from one point to
                ' another 0.01 away, since an arc whose end equals its start draws nothing.
                ' Starting Ht right of X1 places the centre at X1, Y2, where the number is
                ' centred.
                Dim Ht As Single = 15.0
                X2 = X1 + Ht
                Y2 = Y2 - Ht
                sData = sData & " M " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2 - 0.01, CultureInfo.InvariantCulture)
                sData = sData & " A " & Convert.ToString(Ht, CultureInfo.InvariantCulture) & "," & Convert.ToString(Ht, CultureInfo.InvariantCulture) & ",0,1,0," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                GridPath13.Data = Geometry.Parse(sData)
                CanvasPr.Children.Add(GridPath13)

                Dim MyText As TextBlock = New TextBlock()
                MyText.Name = "Section" & Format$(X, "000")
                MyText.IsHitTestVisible = False
                MyText.Text = X.ToString
                MyText.Cursor = System.Windows.Input.Cursors.Hand
                MyText.Foreground = System.Windows.Media.Brushes.Black
                MyText.FontFamily = New System.Windows.Media.FontFamily("Arial")
                MyText.FontSize = 14.0#
                MyText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Center = MyText.DesiredSize
                Canvas.SetLeft(MyText, X1 - 0.5 * Center.Width)
                Canvas.SetTop(MyText, Y2 - 0.5 * Center.Height)
                CanvasPr.Children.Add(MyText)

            Next X

        End If

        ' Legend 
        X1 = XCanvasPr(BeginX)
        ' The legend row sits 40 percent of the way from yMinPr up to BottomY, inside the padding
        ' below the grid, and starts at the first tick station.
        Y1 = YCanvasPr(CSng(yMinPr + (BottomY - yMinPr) * 0.4))

        ' Legend entries are chained left to right: each label starts at X1, its sample line runs
        ' 4 percent of the canvas width from the label's end, and X1 moves to the line's end, so
        ' the order of these blocks sets the on-screen order.
        If CheckProfOB.IsChecked Then
            Text = New Controls.Label
            Text.Content = "Left Overbank  "
            Text.Foreground = System.Windows.Media.Brushes.Black
            Text.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Text.FontSize = TxtHt
            Text.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Center = Text.DesiredSize
            Canvas.SetLeft(Text, X1)
            Canvas.SetTop(Text, Y1 - Center.Height * 0.5)
            CanvasPr.Children.Add(Text)

            Dim LegLinePath As Shapes.Path = New Shapes.Path()
            LegLinePath.StrokeDashArray = LineDashArray
            LegLinePath.Stroke = System.Windows.Media.Brushes.DarkGreen
            LegLinePath.StrokeThickness = 3
            X1 = X1 + Center.Width
            X2 = X1 + 0.04 * CanvasPr.Width
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            LegLinePath.Data = Geometry.Parse(sData)
            CanvasPr.Children.Add(LegLinePath)

            Text = New Controls.Label
            Text.Content = "  Right Overbank  "
            Text.Foreground = System.Windows.Media.Brushes.Black
            Text.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Text.FontSize = TxtHt
            Text.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Center = Text.DesiredSize
            X1 = X2
            Canvas.SetLeft(Text, X1)
            Canvas.SetTop(Text, Y1 - Center.Height * 0.5)
            CanvasPr.Children.Add(Text)

            LegLinePath = New Shapes.Path()
            LegLinePath.StrokeDashArray = LineDashArray
            LegLinePath.Stroke = System.Windows.Media.Brushes.LightGreen
            LegLinePath.StrokeThickness = 3
            X1 = X1 + Center.Width
            X2 = X1 + 0.04 * CanvasPr.Width
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            LegLinePath.Data = Geometry.Parse(sData)
            CanvasPr.Children.Add(LegLinePath)

            X1 = X2
        End If

        If CheckProfWS.IsChecked And ResultsAreCurrent Then
            Text = New Controls.Label
            ' The water-surface entry includes ProfileName, and its sample uses HGLBrush at
            ' thickness 5 so it reads as the same colour as the fill.
            Text.Content = "  Water Surface, " & ProfileName & " "
            Text.Foreground = System.Windows.Media.Brushes.Black
            Text.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Text.FontSize = TxtHt
            Text.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Center = Text.DesiredSize
            Canvas.SetLeft(Text, X1)
            Canvas.SetTop(Text, Y1 - Center.Height * 0.5)
            CanvasPr.Children.Add(Text)
            Dim LegLinePath As Shapes.Path = New Shapes.Path()
            LegLinePath.Stroke = HGLBrush
            LegLinePath.StrokeThickness = 5
            X1 = X1 + Center.Width
            X2 = X1 + 0.04 * CanvasPr.Width
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            LegLinePath.Data = Geometry.Parse(sData)
            CanvasPr.Children.Add(LegLinePath)
            X1 = X2
        End If

        ' The energy and critical-depth entries use dashed samples with LineDashArray, in grey and
        ' red, like their layers.
        If CheckProfEGL.IsChecked And ResultsAreCurrent Then
            Text = New Controls.Label
            Text.Content = "  Energy Grade Line  "
            Text.Foreground = System.Windows.Media.Brushes.Black
            Text.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Text.FontSize = TxtHt
            Text.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Center = Text.DesiredSize
            Canvas.SetLeft(Text, X1)
            Canvas.SetTop(Text, Y1 - Center.Height * 0.5)
            CanvasPr.Children.Add(Text)
            Dim LegLinePath As Shapes.Path = New Shapes.Path()
            LegLinePath.Stroke = System.Windows.Media.Brushes.Gray
            LegLinePath.StrokeThickness = 2
            LegLinePath.StrokeDashArray = LineDashArray
            X1 = X1 + Center.Width
            X2 = X1 + 0.04 * CanvasPr.Width
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            LegLinePath.Data = Geometry.Parse(sData)
            CanvasPr.Children.Add(LegLinePath)
            X1 = X2
        End If

        If CheckProfYc.IsChecked And ResultsAreCurrent Then
            Text = New Controls.Label
            Text.Content = "  Critical Depth  "
            Text.Foreground = System.Windows.Media.Brushes.Black
            Text.FontFamily = New System.Windows.Media.FontFamily("Arial")
            Text.FontSize = TxtHt
            Text.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Center = Text.DesiredSize
            Canvas.SetLeft(Text, X1)
            Canvas.SetTop(Text, Y1 - Center.Height * 0.5)
            CanvasPr.Children.Add(Text)
            Dim LegLinePath As Shapes.Path = New Shapes.Path()
            LegLinePath.Stroke = System.Windows.Media.Brushes.Red
            LegLinePath.StrokeThickness = 2
            LegLinePath.StrokeDashArray = LineDashArray
            X1 = X1 + Center.Width
            X2 = X1 + 0.04 * CanvasPr.Width
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            LegLinePath.Data = Geometry.Parse(sData)
            CanvasPr.Children.Add(LegLinePath)
            X1 = X2
        End If

        ' The range controls are made visible only at the end of a full draw; both early returns
        ' above leave them in whatever state they were already in.
        BordProfSep1.Visibility = Visibility.Visible
        ButProfDnDn.Visibility = Visibility.Visible
        ButProfDnUp.Visibility = Visibility.Visible
        ProfSecDn.Visibility = Visibility.Visible
        ButProfUpDn.Visibility = Visibility.Visible
        ButProfUpUp.Visibility = Visibility.Visible
        ProfSecUp.Visibility = Visibility.Visible
        BordProfSep2.Visibility = Visibility.Visible
        CheckProfAll.Visibility = Visibility.Visible

    End Sub

End Class
