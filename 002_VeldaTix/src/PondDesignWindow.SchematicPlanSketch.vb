' Rebuilds the plan-view schematic of the outlet structure selected by Rno on the SchematicDiagram
' canvas, using the module-level outlet arrays. A sizing pass scans the active weirs and culverts
' to set the size of the riser or chamber and the plot extents. Those extents then become grid
' spacing, axis ranges matched to the canvas aspect ratio, and a centre point that every shape is
' placed around. The drawing pass adds gridlines and labels, each outlet pipe, the riser, chamber
' or headwall, the openings cut into it, and optional water fills for the return period at
' IdfIndex. Values set while sizing are read throughout drawing, so that order must hold.
Option Strict Off
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Call this only after the outlet arrays for Rno are filled and SchematicDiagram has a
    ''' non-zero Width and Height, because the aspect ratio divides Width by Height and every pixel
    ''' scale divides by the axis ranges. Each call first clears the canvas, so it always redraws
    ''' from scratch. Besides the canvas children, it rewrites the shared TotalX, TotalY, RiserWid,
    ''' xMin, xMax, yMin, yMax and CenterY, and it may change the selected row in TrialRoutGrid.
    ''' </summary>
    Private Sub PlotSchematicPlan()

        ' Holds the measured DesiredSize of whichever label was measured last; every placement
        ' reads it right after its own Measure call, so that order must be kept.
        Dim CurrentSize As System.Windows.Size
        Dim SchematicText As Label
        ' Point size for grid labels and dimension labels; the title, legend, hint and view labels
        ' set their own fixed sizes.
        Dim SchematicFontSize As Double = 12
        Dim Outlet As Integer
        ' Left and right stations of a weir opening, measured from the structure centre line. Each
        ' matching weir overwrites them rather than adding to them, so the last qualifying outlet
        ' in the sizing loop sets their values. They only feed the chamber sizing under
        ' StorageType(2, Rno).
        Dim DwnStat As Single = 0
        Dim UpStat As Single = 0
        ' Reused for several purposes: as the barrel countdown for culverts and orifices, and as
        ' the outlet index in the scan that decides whether the inner weir wall is drawn.
        Dim CulvertCount As Integer = 0
        ' Riser wall thickness in plot units, drawn as the gap between the outer and inner
        ' outlines. The Circular and Box cases of the sizing loop reassign it, so its value
        ' depends on the riser shape found there.
        Dim FrontOffset As Single = 0.5 * SIFeetFactor
        ' Wall thickness for the chamber outlet structure and for its inner weir wall. Unlike
        ' FrontOffset, it is never reassigned.
        Dim HeadwallOffset As Single = 0.3333 * SIFeetFactor
        ' Horizontal extent of the structure in plot units; RiserWid is its vertical extent. For
        ' Circular and Box risers the two are equal. For Sloped risers they come from different
        ' arrays. Under StorageType(2, Rno) the horizontal extent is capped at 4 * SIFeetFactor.
        Dim ScWidMid As Single = 0
        ' Set only by the Riser weir case. Later it decides between riser drawing, chamber drawing
        ' and the headwall, and where the restrictor plate is placed.
        Dim HasWeir As Boolean = False
        ' One brush instance is shared by every water fill. Setting its Opacity later changes how
        ' every shape using it renders, including shapes already on the canvas. So the 0.45
        ' assignments in the water blocks also dim the notch fills that set their own shape
        ' Opacity of 0.8.
        Dim WaterBrush As New SolidColorBrush(Color.FromRgb(37, 141, 218))
        Dim Coeff(MaxOutlets, 7) As Single
        Dim WselTable(MaxOutlets, 7) As Single
        Dim C1 As System.Windows.Shapes.Path
        Dim pData As String
        ' Path markup and labels are built with CStr and Format, which follow the thread culture.
        ' Under a culture with a comma decimal separator, 1.5 would be written as 1,5 and
        ' Geometry.Parse would read it as two numbers. The invariant culture is set for the whole
        ' routine, and the saved culture is put back in Finally, which also runs on the early Exit
        ' Sub.
        Dim SavedCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture
        Try
        ' TotalX and TotalY are only ever raised by the comparisons below, so they must start at
        ' zero or a smaller structure would keep the extents of the previous drawing. RiserWid is
        ' zeroed so that the zero check before drawing can catch a riser that was never sized.
        RiserWid = 0
        TotalX = 0
        TotalY = 0

        ' Every shape and label from the previous call is removed first, so repeated calls never
        ' stack drawings on top of each other.
        SchematicDiagram.Children.Clear()

        ' Sizing pass: only weirs that are active, have WSM set and have a positive WSL value take
        ' part. Nothing is drawn in this loop.
        For Outlet = 1 To MaxOutlets
            If ActiveWeir(Outlet, Rno) And WSL(Outlet, Rno) > 0 And WSM(Outlet, Rno) Then
                Select Case WType(Outlet, Rno)
                    Case "Riser"
                        HasWeir = True
                        RiserWid = 0
                        ' Riser sizing: the opening widths of all other qualifying weirs are
                        ' summed into UpstreamDepth and added to this outlet's own WSL value, so
                        ' the riser grows with every opening placed on it.
                        Dim UpstreamDepth As Single = 0
                        ' The scan starts at outlet 2, so outlet 1 is never summed here, even when
                        ' it is not the riser being sized.
                        For Y = 2 To MaxOutlets
                            If WSM(Y, Rno) And WSEL(Y, Rno) > 0 And WSL(Y, Rno) > 0 And ActiveWeir(Y, Rno) Then
                                If WType(Y, Rno) = "V-notch" Then
                                    ' For a V-notch, the WSL value is treated as an angle in
                                    ' degrees, and half of it is converted to radians. For
                                    ' example, 90 gives 45 degrees, or pi/4.
                                    Dim Angle As Double = WSL(Y, Rno) * 0.5 * 2 * Math.PI / 360
                                    ' Adds twice the head times the tangent of the half-angle.
                                    ' With WSEL(1, Rno) one unit above this notch's WSEL and a 90
                                    ' in WSL, tan(pi/4) is 1 and 2 is added.
                                    UpstreamDepth += (WSEL(1, Rno) - WSEL(Y, Rno)) * Math.Tan(Angle) * 2
                                Else
                                    UpstreamDepth += WSL(Y, Rno)
                                End If
                            End If
                        Next
                        Select Case RiserShape(Rno)
                            Case "Circular"
                                FrontOffset = 0.333 * SIFeetFactor
                                ' Circular: the summed width is treated as a circumference, so
                                ' dividing by pi gives the diameter. A total of 12.57 gives a
                                ' RiserWid of about 4.
                                RiserWid = (WSL(Outlet, Rno) + UpstreamDepth) / Math.PI
                                ScWidMid = RiserWid
                            Case "Box"
                                FrontOffset = 0.5 * SIFeetFactor
                                ' Box: the summed width is spread over four equal sides, so a
                                ' total of 16 gives a RiserWid of 4.
                                RiserWid = (WSL(Outlet, Rno) + UpstreamDepth) * 0.25
                                ScWidMid = RiserWid
                            Case "Sloped"
                                ' Sloped risers take their two extents directly from WSEX and WSL
                                ' instead of from the summed openings.
                                ScWidMid = WSEX(Outlet, Rno)
                                RiserWid = WSL(Outlet, Rno)
                        End Select
                        ' The plot extents keep the largest structure seen so far; a later outlet
                        ' can only enlarge them.
                        If ScWidMid > TotalX Then TotalX = ScWidMid
                        If RiserWid > TotalY Then TotalY = RiserWid

                    Case "Rectangular"
                        ' Rectangular opening centred on the centre line: a WSL of 4 gives
                        ' stations -2 and 2.
                        DwnStat = WSL(Outlet, Rno) * -0.5
                        UpStat = DwnStat + WSL(Outlet, Rno)

                    Case "Broad Crested"
                        Dim WaterElev As Single
                        ' The water level comes from WSEL(1, Rno), falling back to
                        ' CurrentTopOfPond(Rno) when that entry is zero. The same fallback is
                        ' repeated in each weir case that needs a level.
                        If WSM(Outlet, Rno) Then
                            WaterElev = WSEL(1, Rno)
                            If WaterElev = 0 Then WaterElev = CurrentTopOfPond(Rno)
                        Else
                            WaterElev = CurrentTopOfPond(Rno)
                        End If
                        ' Broad Crested openings are widened on both sides by the head times the
                        ' WSEX factor. With WSL 4, a water level of 102, a WSEL of 101 and WSEX
                        ' 0.5, Surcharge is 0.5 and the stations become -2.5 and 2.5.
                        Dim Surcharge As Single = WaterElev - WSEL(Outlet, Rno)
                        Surcharge *= WSEX(Outlet, Rno)
                        If WSL(Outlet, Rno) + Surcharge * 2 > TotalX And Not WSM(Outlet, Rno) Then TotalX = WSL(Outlet, Rno) + Surcharge * 2
                        DwnStat = WSL(Outlet, Rno) * -0.5 - Surcharge
                        UpStat = DwnStat + Surcharge * 2 + WSL(Outlet, Rno)

                    Case "Compound"
                        Dim WaterElev As Single
                        If WSM(Outlet, Rno) Then
                            WaterElev = WSEL(1, Rno)
                            If WaterElev = 0 Then WaterElev = CurrentTopOfPond(Rno)
                        Else
                            WaterElev = CurrentTopOfPond(Rno)
                        End If
                        ' Compound openings set the stations from WSL alone, the same way as
                        ' Rectangular.
                        DwnStat = WSL(Outlet, Rno) * -0.5
                        UpStat = DwnStat + WSL(Outlet, Rno)

                    Case "Cipoletti"
                        Dim WaterElev As Single
                        If WSM(Outlet, Rno) Then
                            WaterElev = WSEL(1, Rno)
                            If WaterElev = 0 Then WaterElev = CurrentTopOfPond(Rno)
                        Else
                            WaterElev = CurrentTopOfPond(Rno)
                        End If
                        Dim Surcharge As Single = WaterElev - WSEL(Outlet, Rno)
                        ' Cipoletti openings widen each side by a quarter of the head. Water at
                        ' 102 over a WSEL of 101 with WSL 4 gives Surcharge 0.25 and stations
                        ' -2.25 and 2.25.
                        Surcharge = Surcharge * 0.25
                        DwnStat = WSL(Outlet, Rno) * -0.5 - Surcharge
                        UpStat = WSL(Outlet, Rno) * -0.5 + WSL(Outlet, Rno) + Surcharge

                    Case "V-notch"
                        Dim WaterElev As Single
                        If WSM(Outlet, Rno) Then
                            WaterElev = WSEL(1, Rno)
                            If WaterElev = 0 Then WaterElev = CurrentTopOfPond(Rno)
                        Else
                            WaterElev = CurrentTopOfPond(Rno)
                        End If
                        Dim Angle As Double = WSL(Outlet, Rno) * 0.5 * 2 * Math.PI / 360
                        ' TopWidth is the half-width of the notch at the water level, so the
                        ' stations run from -TopWidth to +TopWidth. A 90 in WSL with 0.5 of head
                        ' gives -0.5 and 0.5.
                        Dim TopWidth As Single = (WaterElev - WSEL(Outlet, Rno)) * Math.Tan(Angle)
                        DwnStat = -TopWidth
                        UpStat = DwnStat + 2 * TopWidth
                End Select
            End If
        Next

        For Outlet = 1 To MaxOutlets
            ' Culvert stacks can also raise TotalY: CSN barrels of size CSS plus one more CSS,
            ' divided by InchesPerFt. With CSS 24 and CSN 2 the stack is 72 / InchesPerFt.
            If ActiveCulv(Outlet, Rno) And CSS(Outlet, Rno) > 0 And CSN(Outlet, Rno) > 0 Then
                If (CSS(Outlet, Rno) * CSN(Outlet, Rno) + CSS(Outlet, Rno)) / InchesPerFt > TotalY Then TotalY = (CSS(Outlet, Rno) * CSN(Outlet, Rno) + CSS(Outlet, Rno)) / InchesPerFt
            End If
        Next

        ' Chamber sizing, in multiples of SIFeetFactor. The stations are widened to at least 1 on
        ' each side of centre, then 0.66 is added. Stations -0.5 and 0.5 become -1 and 1, which
        ' gives 2.66, and the floor of 4 below then raises that to 4.
        If StorageType(2, Rno) Then
            If DwnStat > -1 * SIFeetFactor Then DwnStat = -1 * SIFeetFactor
            If UpStat < 1 * SIFeetFactor Then UpStat = 1 * SIFeetFactor
            RiserWid = UpStat - DwnStat + 0.66 * SIFeetFactor
            ' The structure is also kept at least as tall as outlet 1's pipe stack plus half a
            ' barrel.
            If RiserWid < CSN(1, Rno) * CSS(1, Rno) / InchesPerFt + CSS(1, Rno) * 0.5 / InchesPerFt Then RiserWid = CSN(1, Rno) * CSS(1, Rno) / InchesPerFt + CSS(1, Rno) * 0.5 / InchesPerFt
            If RiserWid < 4 * SIFeetFactor Then RiserWid = 4 * SIFeetFactor
            ' The horizontal extent copies the height but is capped at 4 * SIFeetFactor, so a tall
            ' chamber structure stays at most that wide.
            ScWidMid = RiserWid
            If ScWidMid > 4 * SIFeetFactor Then ScWidMid = 4 * SIFeetFactor
            If ScWidMid > TotalX Then TotalX = ScWidMid
            If RiserWid > TotalY Then TotalY = RiserWid
        End If
        ' Both extents get a floor of 4 * SIFeetFactor and are then made equal to the larger one,
        ' so the extents are square before the canvas aspect ratio is applied.
        If TotalX < 4 * SIFeetFactor Then TotalX = 4 * SIFeetFactor
        If TotalY < 4 * SIFeetFactor Then TotalY = 4 * SIFeetFactor
        If TotalX > TotalY Then
            TotalY = TotalX
        ElseIf TotalY > TotalX Then
            TotalX = TotalY
        End If

        ' Adds 50 % room around the structure; for example, 4 by 4 becomes 6 by 6.
        TotalX *= 1.5
        TotalY *= 1.5

        ' And binds tighter than Or, so this reads (HasWeir And (ScWidMid = 0 Or RiserWid = 0)) Or
        ' TotalX = 0. A riser with no size leaves the canvas empty after the Clear above, and the
        ' Finally block still restores the culture.
        If HasWeir And (ScWidMid = 0 Or RiserWid = 0) Or TotalX = 0 Then Exit Sub

        ' The extents are stretched along one axis to match the canvas proportions. On a 2:1
        ' canvas, 6 by 6 becomes TotalX 12; on a 1:2 canvas, TotalY becomes 12.
        Dim CanvasAR As Double = SchematicDiagram.Width / SchematicDiagram.Height
        If TotalX / CanvasAR < TotalY Then
            TotalX = TotalY * CanvasAR
        Else
            TotalY = TotalX / CanvasAR
        End If

        'redefine the ranges and set up the labels and graphing document
        xMax = Fix(CInt(TotalX))
        ' The grid origin is zero on both axes. Shapes are later placed around CenterX and
        ' CenterY, the middle gridlines, not around the origin.
        Dim Ybeg As Single = 0
        Dim Xbeg As Single = 0
        ' Yend is TotalY rounded to an integer; it is recomputed below once the vertical spacing
        ' is known.
        Dim Yend As Integer = CInt(Ybeg + TotalY)
        Dim Yint As Integer = 0
        Dim ySe As Integer = 1

        'major gridlines based on quarters
        Dim XSpc As Single
        ' Select Case takes the first matching clause, so shared endpoints go to the lower range:
        ' 4 gives 0.5 and 8 gives 1. Zero, negative values and anything above 30 fall to Case Else
        ' with spacing 1.
        If GoMetric Then
            Select Case xMax
                Case 1 To 4
                    XSpc = 0.5
                Case 4 To 8
                    XSpc = 1
                Case 8 To 15
                    XSpc = 2
                Case 15 To 30
                    XSpc = 5
                Case Else
                    XSpc = 1
            End Select
        Else
            ' The same first-match rule applies for non-metric units: 12 gives 1 and 24 gives 2.
            ' Anything outside 1 to 100 gets spacing 1.
            Select Case xMax
                Case 1 To 12
                    XSpc = 1
                Case 12 To 24
                    XSpc = 2
                Case 24 To 50
                    XSpc = 5
                Case 50 To 100
                    XSpc = 10
                Case Else
                    XSpc = 1
            End Select
        End If
        ' xMax is pushed past its current value to the next whole multiple of the spacing. With
        ' spacing 2, both 21 and 20 become 22.
        xMax = (Fix(xMax / XSpc) + 1) * XSpc
        ' Xint is the number of horizontal grid intervals; 22 with spacing 2 gives 11.
        Dim Xint As Integer = CInt(Int(xMax / XSpc))
        If Xint * XSpc > xMax Then xMax += XSpc
        ' An odd interval count is raised to even so that CenterX, half of Xint * XSpc, lands
        ' exactly on a gridline. Here 11 becomes 12 and CenterX becomes 12.
        If Xint Mod 2 = 0 Then
        Else
            Xint += 1
        End If
        ' The vertical interval count starts equal to the horizontal one, and the current Yend
        ' feeds the first guess at a vertical spacing.
        yMin = Ybeg : yMax = Yend : Yint = Xint
        Ybeg = 0
        ' ySe is first the raw height per interval. YseSpc then rounds it down to a multiple of
        ' 10, else of 5, else of 2, else to 1. With Yend 30 and 12 intervals, ySe is 2; the 10 and
        ' 5 roundings give 0, so YseSpc becomes 2.
        ySe = CInt(Fix((Yend - Ybeg) / Yint))
        Dim YseSpc As Integer = ySe
        YseSpc = CInt(Fix(ySe / 10) * 10)
        If YseSpc = 0 Then
            YseSpc = CInt(Fix(ySe / 5) * 5)
            If YseSpc = 0 Then
                YseSpc = CInt(Fix(ySe / 2) * 2)
                If YseSpc = 0 Then YseSpc = 1
            End If
        End If
        ' The interval count is recomputed for the rounded spacing and nudged by one, so the grid
        ' reaches Yend without a spare empty row. Here 30 / 2 gives 15, which already covers 30.
        Yint = CInt((Yend - Ybeg) / YseSpc)
        If Ybeg + YseSpc * Yint < Yend Then
            Yint += 1
        ElseIf Ybeg + YseSpc * (Yint - 1) > Yend Then
            Yint -= 1
        End If
        ySe = YseSpc
        ' As with Xint, an even Yint puts CenterY on a gridline; 15 becomes 16.
        If Yint Mod 2 = 0 Then
        Else
            Yint += 1
        End If
        ' Yend becomes the top gridline, and the y range gets 17 % of the grid height as margin on
        ' each side. Spacing 2 over 16 intervals gives Yend 32, yMax 37.44 and yMin -5.44.
        Yend = CInt(Ybeg + ySe * Yint) : yMax = Yend + 0.17 * ySe * Yint : yMin = Ybeg - 0.17 * ySe * Yint

        ' The x range gets 8.5 % margin on each side instead. Spacing 2 over 12 intervals gives
        ' xMin -2.04 and xMax 26.04.
        xMin = Xbeg - 0.085 * (XSpc * Xint)
        xMax = Xbeg + 1.085 * (XSpc * Xint)

        Dim DY1 As Single
        Dim DY2 As Single
        Dim DX1 As Single
        Dim DX2 As Single
        ' Whichever range is too short for the canvas aspect ratio is widened equally on both
        ' sides, after which Width / (xMax - xMin) equals Height / (yMax - yMin). Later sizes that
        ' only use the horizontal scale depend on this. With ranges 28.08 and 42.88 on a square
        ' canvas, each x end moves out by 7.4.
        If (xMax - xMin) / CanvasAR >= (yMax - yMin) Then
            DY1 = CSng(yMax - yMin)
            DY2 = (xMax - xMin) / CanvasAR
            yMax = yMax + (DY2 - DY1) * 0.5
            yMin = yMin - (DY2 - DY1) * 0.5
        Else
            DX1 = CSng(xMax - xMin)
            DX2 = ((yMax - yMin) * CanvasAR)
            xMax = xMax + (DX2 - DX1) * 0.5
            xMin = xMin - (DX2 - DX1) * 0.5
        End If

        '**** Minor tic marks
        C1 = New Windows.Shapes.Path
        ' sData is not declared in this routine, so each path resets it to empty before building.
        ' The paths use WPF path markup, where M starts a segment at a point and L draws a line to
        ' the next point.
        sData = ""
        C1.Stroke = Windows.Media.Brushes.LightGray
        C1.StrokeThickness = 1
        C1.IsHitTestVisible = False
        Dim MinorTics As Single
        ' Minor lines per major interval: four times the spacing for metric, twice otherwise, then
        ' limited. Non-metric spacing 2 gives 4. Non-metric spacing 10 gives 20, which is halved
        ' to 10 and then set to 5.
        If GoMetric Then
            MinorTics = ySe * 4
        Else
            MinorTics = ySe * 2
        End If
        If MinorTics > 10 Then MinorTics /= 2
        If MinorTics >= 10 Then MinorTics = 5
        X1 = XCanvas(Xbeg)
        X2 = XCanvas(Xbeg + (Xint * XSpc))
        ' sY climbs from each band's lower gridline in steps of 1 / MinorTics. The last minor line
        ' in each band therefore lands on the next major line and is drawn over it.
        For X = 0 To Yint - 1
            Dim sY As Single = X
            For Y = 1 To MinorTics
                sY += 1 / MinorTics
                Y1 = YCanvas(Ybeg + (sY * ySe))
                Y2 = Y1
                sData = sData + " M " + CStr(X1) + "," + CStr(Y1)
                sData = sData + " L " + CStr(X2) + "," + CStr(Y2)
            Next Y
        Next X
        ' All minor lines form one Path with hit testing off, so they never intercept clicks meant
        ' for structures.
        C1.Data = Windows.Media.Geometry.Parse(sData)
        SchematicDiagram.Children.Add(C1)

        '**** Dashed vertical lines and labels
        C1 = New Windows.Shapes.Path
        ' CenterX is the middle vertical gridline, and every structure and opening below is
        ' positioned relative to it.
        Dim CenterX As Single = CSng(Xbeg + (Xint * XSpc) * 0.5)
        sData = ""
        C1.Stroke = Windows.Media.Brushes.DarkSlateGray
        C1.StrokeThickness = 1
        C1.IsHitTestVisible = False
        ' Draws Xint + 1 vertical lines, one per gridline, each with a label at its lower end.
        For X = 0 To Xint
            X1 = CSng(XCanvas(Xbeg + (X * XSpc)))
            ' Each line starts 1 % of the canvas height away from YCanvas(Ybeg), and the label's
            ' top is set to that same point.
            Y1 = YCanvas(Ybeg) + (0.01 * SchematicDiagram.Height)
            X2 = X1
            Y2 = CSng(YCanvas(Yend))
            sData = sData + " M " + CStr(X1) + "," + CStr(Y1)
            sData = sData + " L " + CStr(X2) + "," + CStr(Y2)
            SchematicText = New Label
            ' Labels show offsets from CenterX, so 12 intervals of 2 read -12 to 12 with 0 at the
            ' centre line. The "0.##" format drops trailing zeros.
            SchematicText.Content = Format(Xbeg + X * XSpc - CenterX, "0.##")
            SchematicText.Foreground = Windows.Media.Brushes.Black
            SchematicText.FontFamily = New System.Windows.Media.FontFamily("Arial")
            SchematicText.FontSize = SchematicFontSize
            SchematicText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            CurrentSize = SchematicText.DesiredSize
            ' The label is measured first so DesiredSize can be used to centre the text under its
            ' line.
            Canvas.SetLeft(SchematicText, (X1 - 0.5 * CurrentSize.Width))
            Canvas.SetTop(SchematicText, Y1)
            SchematicDiagram.Children.Add(SchematicText)
        Next X
        C1.Data = Windows.Media.Geometry.Parse(sData)
        SchematicDiagram.Children.Add(C1)

        '**** Horizontal lines and labels
        CenterY = CSng(Ybeg + (Yint * ySe) * 0.5)
        ' CenterY, set just above, is the middle horizontal gridline and is chosen the same way as
        ' CenterX.
        C1 = New Windows.Shapes.Path
        sData = ""
        C1.Stroke = Windows.Media.Brushes.DarkSlateGray
        C1.StrokeThickness = 1
        C1.IsHitTestVisible = False
        ' Each horizontal line extends 1 % of the canvas width past the grid at both ends, and its
        ' offset from CenterY is printed at both ends.
        For YLine As Integer = 0 To Yint
            X1 = XCanvas(Xbeg) - 0.01 * SchematicDiagram.Width
            X2 = XCanvas(Xbeg + Xint * XSpc) + 0.01 * SchematicDiagram.Width
            Y1 = YCanvas(Ybeg + YLine * ySe)
            Y2 = Y1
            sData = sData + " M " + CStr(X1) + "," + CStr(Y1)
            sData = sData + " L " + CStr(X2) + "," + CStr(Y2)
            SchematicText = New Label
            SchematicText.Content = Format(Ybeg + YLine * ySe - CenterY, "0.##")
            SchematicText.Foreground = Windows.Media.Brushes.Black
            SchematicText.FontFamily = New System.Windows.Media.FontFamily("Arial")
            SchematicText.FontSize = SchematicFontSize
            SchematicText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            CurrentSize = SchematicText.DesiredSize
            ' The left label sits 1.2 of its own widths left of the line start, centred vertically
            ' on the line. The right label starts 1 % of the canvas width past the line end.
            Canvas.SetLeft(SchematicText, X1 - 1.2 * CurrentSize.Width)
            Canvas.SetTop(SchematicText, Y1 - 0.5 * CurrentSize.Height)
            SchematicDiagram.Children.Add(SchematicText)
            SchematicText = New Label
            SchematicText.Content = Format(Ybeg + YLine * ySe - CenterY, "0.##")
            SchematicText.Foreground = Windows.Media.Brushes.Black
            SchematicText.FontFamily = New System.Windows.Media.FontFamily("Arial")
            SchematicText.FontSize = SchematicFontSize
            SchematicText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            CurrentSize = SchematicText.DesiredSize
            Canvas.SetLeft(SchematicText, (X2 + 0.01 * SchematicDiagram.Width))
            Canvas.SetTop(SchematicText, Y1 - 0.5 * CurrentSize.Height)
            SchematicDiagram.Children.Add(SchematicText)
        Next YLine
        C1.Data = Windows.Media.Geometry.Parse(sData)
        SchematicDiagram.Children.Add(C1)

        'Label for title of schematic
        SchematicText = New Label
        ' Title label, centred on the middle gridline and placed 1.5 of its own heights above the
        ' top gridline.
        SchematicText.Content = Rv(Rno) & ChrW(32) & "-" & ChrW(32) & "Pond Outlet Schematic"
        SchematicText.Foreground = Windows.Media.Brushes.Gray
        SchematicText.FontFamily = New System.Windows.Media.FontFamily("Arial")
        SchematicText.FontSize = 18
        SchematicText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        CurrentSize = SchematicText.DesiredSize
        X1 = XCanvas(CSng(Xbeg + (Xint * XSpc) * 0.5))
        Y1 = YCanvas(Yend)
        Canvas.SetLeft(SchematicText, X1 - 0.5 * CurrentSize.Width)
        Canvas.SetTop(SchematicText, Y1 - 1.5 * CurrentSize.Height)
        SchematicDiagram.Children.Add(SchematicText)

        '************Culverts and weirs
        For Outlet = 1 To MaxOutlets
            ' Drawing pass: XX1 and Ystart are reset for each outlet, so barrel offsets from one
            ' outlet never carry into the next.
            Dim Ystart As Single = 0
            Dim XX1 As Single = 0
            ' Only active outlets of the three drawn types with a positive CSR are drawn. A
            ' Culvert entry also brings in the riser, chamber or headwall drawing below.
            If (CulvType(Outlet, Rno) = "Culvert" Or CulvType(Outlet, Rno) = "Orifice" Or CulvType(Outlet, Rno) = "Perf") And CSR(Outlet, Rno) > 0 And ActiveCulv(Outlet, Rno) Then
                Ystart = 0
                XX1 = CSN(Outlet, Rno) - 1
                ' XX1 starts one step before the first barrel offset, so the increment at the top
                ' of the loop gives offsets centred on zero. Three barrels give -1, 0 and 1; two
                ' give -0.5 and 0.5.
                XX1 = XX1 * -0.5 - 1
                Select Case CulvType(Outlet, Rno)
                    Case "Culvert"
                        ' The counter only makes the loop run CSN times; each barrel's position
                        ' comes from XX1, not from the counter.
                        For CulvertCount = CInt(CSN(Outlet, Rno)) To 1 Step -1
                            XX1 += 1
                            pData = ""
                            Dim C2 As New Windows.Shapes.Line
                            C2.Name = "Culvert"
                            C2.Cursor = Cursors.Hand
                            ' Tooltip text: equal CSR and CSS give a single size followed by
                            ' UnitIn, and unequal values give a size pair such as 36 x 24. An
                            ' unequal pair is also drawn in LightGray instead of PipeBrush.
                            If CSR(Outlet, Rno) = CSS(Outlet, Rno) Then
                                pData = Format(CSR(Outlet, Rno), "0.##") + "-" + UnitIn
                            Else
                                pData = Format(CSR(Outlet, Rno), "0") + " x " + Format(CSS(Outlet, Rno), "0") + "-" + UnitIn
                            End If
                            C2.ToolTip = pData & " Culvert"
                            ' Barrel thickness is CSS divided by InchesPerFt, converted to pixels
                            ' with the horizontal scale. After the aspect match, that scale equals
                            ' the vertical one.
                            C2.StrokeThickness = CSS(Outlet, Rno) / InchesPerFt * SchematicDiagram.Width / (xMax - xMin)
                            If CSR(Outlet, Rno) = CSS(Outlet, Rno) Then
                                C2.Stroke = PipeBrush
                            Else
                                C2.Stroke = Windows.Media.Brushes.LightGray
                            End If
                            ' Ystart is a pixel offset added after YCanvas, so the barrels stack
                            ' edge to edge by their own drawn thickness.
                            Ystart = CSng(C2.StrokeThickness * XX1)
                            ' Each barrel runs from the centre line to the right end of the grid.
                            C2.X1 = XCanvas(CenterX)
                            C2.Y1 = YCanvas(CenterY) + Ystart
                            C2.X2 = XCanvas(CSng(CenterX + (Xint * XSpc) * 0.5))
                            C2.Y2 = C2.Y1
                            SchematicDiagram.Children.Add(C2)
                        Next CulvertCount

                        ' Picks the structure drawn with a culvert. No Riser weir and no
                        ' StorageType(2, Rno) draws a headwall. No Riser weir with StorageType(2,
                        ' Rno) draws the chamber layout. Otherwise RiserShape(Rno) decides.
                        If Not HasWeir And Not StorageType(2, Rno) Then
                            DrawHeadwall(CenterX, Xbeg, Xint, XSpc)

                        ElseIf Not HasWeir And StorageType(2, Rno) Then
                            ' Chamber outlet structure: an outer LightGray rectangle that is
                            ' HeadwallOffset larger on every side, then an inner WhiteSmoke
                            ' rectangle. The band between the two forms the wall.
                            Dim R1 As New Windows.Shapes.Path
                            R1.ToolTip = "Chamber Outlet Structure"
                            R1.Name = "Riser"
                            R1.Cursor = Cursors.Hand
                            R1.StrokeThickness = 2
                            R1.Opacity = 0.8
                            R1.Fill = Windows.Media.Brushes.LightGray
                            R1.Stroke = Windows.Media.Brushes.DarkGray
                            Y1 = CSng(CenterY + RiserWid * 0.5 + HeadwallOffset)
                            Y2 = CSng(CenterY - RiserWid * 0.5 - HeadwallOffset)
                            X1 = CSng(CenterX - ScWidMid * 0.5 - HeadwallOffset)
                            X2 = CSng(CenterX + ScWidMid * 0.5 + HeadwallOffset)
                            sData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                            sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                            sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                            sData = sData + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                            sData = sData + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                            R1.Data = Windows.Media.Geometry.Parse(sData)
                            SchematicDiagram.Children.Add(R1)
                            R1 = New Windows.Shapes.Path
                            R1.StrokeThickness = 2
                            R1.Opacity = 0.8
                            R1.Fill = Windows.Media.Brushes.WhiteSmoke
                            R1.Stroke = Windows.Media.Brushes.DarkGray
                            ' Inner rectangle, exactly ScWidMid by RiserWid around the centre
                            ' point. Its sData is reused by the water fill right after, so nothing
                            ' may overwrite sData in between.
                            Y1 = CSng(CenterY + RiserWid * 0.5)
                            Y2 = CSng(CenterY - RiserWid * 0.5)
                            X1 = CSng(CenterX - ScWidMid * 0.5)
                            X2 = CSng(CenterX + ScWidMid * 0.5)
                            sData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                            sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                            sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                            sData = sData + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                            sData = sData + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                            R1.Data = Windows.Media.Geometry.Parse(sData)
                            SchematicDiagram.Children.Add(R1)

                            ' X is reused here as the return-period index. The fill appears only
                            ' when MaxRiser is positive, the StructHGCheck box is checked,
                            ' HydraulicGradeLineOn is set and ActiveP allows that period.
                            X = IdfIndex
                            If MaxRiser(0, X) > 0 And StructHGCheck.IsChecked And HydraulicGradeLineOn And ActiveP(X) Then
                                Dim WL As New Windows.Shapes.Path
                                WL.ToolTip = GetReturnPeriod(X) + "-yr ws"
                                WL.IsHitTestVisible = True
                                WL.Fill = WaterBrush
                                ' Setting Opacity on the shared WaterBrush here also dims every
                                ' other shape filled with it, on this canvas and any drawn later
                                ' in this call.
                                WaterBrush.Opacity = 0.45
                                WL.Data = Windows.Media.Geometry.Parse(sData)
                                SchematicDiagram.Children.Add(WL)
                            End If

                            ' Scans outlets 2 upward and stops at the first one that is an active
                            ' culvert-type entry with positive CSR, or an active weir with
                            ' positive WSL. Finding one decides whether the inner wall and its
                            ' openings are drawn.
                            Dim PerfRiserNotch As Boolean = False
                            For CulvertCount = 2 To MaxOutlets
                                If CSR(CulvertCount, Rno) > 0 And ActiveCulv(CulvertCount, Rno) Then
                                    PerfRiserNotch = True
                                    Exit For
                                ElseIf ActiveWeir(CulvertCount, Rno) And WSL(CulvertCount, Rno) > 0 Then
                                    PerfRiserNotch = True
                                    Exit For
                                End If
                            Next CulvertCount
                            If PerfRiserNotch Then
                                R1 = New Windows.Shapes.Path
                                R1.ToolTip = "Inside Weir Wall"
                                R1.StrokeThickness = 2
                                R1.Opacity = 1
                                R1.Fill = Windows.Media.Brushes.LightGray
                                R1.Stroke = Windows.Media.Brushes.DarkGray
                                ' The inner wall is HeadwallOffset thick, centred on CenterX and
                                ' spanning the full structure height. All openings below are drawn
                                ' across this wall.
                                X1 = CSng(XCanvas(CenterX - 0.5 * HeadwallOffset))
                                Y1 = CSng(YCanvas(CenterY + RiserWid * 0.5))
                                X2 = CSng(XCanvas(CenterX + 0.5 * HeadwallOffset))
                                Y2 = CSng(YCanvas(CenterY - RiserWid * 0.5))
                                sData = " M " + CStr(X1) + "," + CStr(Y1)
                                sData = sData + " L " + CStr(X2) + "," + CStr(Y1)
                                sData = sData + " L " + CStr(X2) + "," + CStr(Y2)
                                sData = sData + " L " + CStr(X1) + "," + CStr(Y2)
                                sData = sData + " L " + CStr(X1) + "," + CStr(Y1)
                                R1.Data = Windows.Media.Geometry.Parse(sData)
                                SchematicDiagram.Children.Add(R1)
                                ' Outlets 2 upward that have CSM or WSM set are drawn as openings
                                ' in the inner wall, each type in its own path.
                                For Y = 2 To MaxOutlets
                                    'This draws the orifaces for this schematic section (2-12)
                                    If CulvType(Y, Rno) = "Orifice" And CSM(Y, Rno) And CSR(Y, Rno) > 0 And ActiveCulv(Y, Rno) Then
                                        Dim R2 As New Windows.Shapes.Path
                                        Dim DashArray As New Windows.Media.DoubleCollection
                                        DashArray.Add(2)
                                        DashArray.Add(1)
                                        R2.StrokeDashArray = DashArray
                                        R2.StrokeThickness = 2
                                        R2.Stroke = Windows.Media.Brushes.Gray
                                        ' An orifice opening is shown as two dashed lines across
                                        ' the wall, at plus and minus half of CSS / InchesPerFt
                                        ' from CenterY.
                                        Y1 = CSng(CenterY + CSS(Y, Rno) / InchesPerFt * 0.5)
                                        X1 = CSng(CenterX - 0.5 * HeadwallOffset)
                                        Y2 = CSng(CenterY - CSS(Y, Rno) / InchesPerFt * 0.5)
                                        X2 = CSng(CenterX + 0.5 * HeadwallOffset)
                                        sData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                        sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                        sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                        sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                        R2.Data = Windows.Media.Geometry.Parse(sData)
                                        SchematicDiagram.Children.Add(R2)
                                    End If
                                    If CulvType(Y, Rno) = "Perf" And CSM(Y, Rno) And CSR(Y, Rno) > 0 And ActiveCulv(Y, Rno) Then
                                        Dim C2 As New Shapes.Path
                                        C2.Name = "PerfRiser"
                                        C2.Cursor = Cursors.Hand
                                        C2.ToolTip = C2.Name & " as Orifice Plate"
                                        sData = ""
                                        C2.Fill = Windows.Media.Brushes.SlateGray
                                        C2.Stroke = Windows.Media.Brushes.SlateGray
                                        C2.StrokeThickness = 8
                                        ' A perforated entry is a thick line along the middle of
                                        ' the wall. Its length comes from outlet 1's CSS, not from
                                        ' this outlet's.
                                        X1 = CenterX
                                        Y1 = CSng(CenterY + CSS(1, Rno) * 0.5 / InchesPerFt)
                                        Y2 = CSng(CenterY - CSS(1, Rno) * 0.5 / InchesPerFt)
                                        X2 = X1
                                        sData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                        sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                        C2.Data = Windows.Media.Geometry.Parse(sData)
                                        SchematicDiagram.Children.Add(C2)
                                    End If
                                    'This draws the weir notches for this schematic section (2-12). Item 1 will be the riser perf and is drawn otherwise...
                                    If WSM(Y, Rno) And WSL(Y, Rno) > 0 And ActiveWeir(Y, Rno) Then
                                        ' R2 collects every edge line for this weir, so one path
                                        ' per opening is added after the Select Case.
                                        Dim R2 As New Windows.Shapes.Path
                                        R2.StrokeThickness = 2
                                        R2.Stroke = Windows.Media.Brushes.Gray
                                        Select Case WType(Y, Rno)
                                            Case "V-notch"
                                                ' A V-notch marks the centre line plus two edges at
                                                ' plus and minus TopWidth, all in one R2 path.
                                                Dim Angle As Double = WSL(Y, Rno) * 0.5 * 2 * Math.PI / 360
                                                Dim WaterElev As Single = WSEL(1, Rno)
                                                If WaterElev = 0 Then WaterElev = CurrentTopOfPond(Rno)
                                                Dim TopWidth As Single = (WaterElev - WSEL(Y, Rno)) * Math.Tan(Angle)
                                                X1 = CSng(CenterX - 0.5 * HeadwallOffset)
                                                X2 = CSng(CenterX + 0.5 * HeadwallOffset)
                                                Y1 = CenterY
                                                sData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                Y1 = CenterY + TopWidth
                                                Y2 = CenterY - TopWidth
                                                sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                'FillSubmerged
                                                X = IdfIndex
                                                ' The submerged fill uses the routed level Mel(0, X)
                                                ' as the head instead of the design water level, so
                                                ' the blue band can differ in width from the drawn
                                                ' notch. It is drawn only when Mel is above this
                                                ' notch's WSEL.
                                                If Mel(0, X) > WSEL(Y, Rno) And StructHGCheck.IsChecked And HydraulicGradeLineOn And ActiveP(X) Then
                                                    Dim C3 As New Windows.Shapes.Path
                                                    C3.ToolTip = GetReturnPeriod(X) + "-yr ws"
                                                    C3.IsHitTestVisible = True
                                                    C3.Fill = WaterBrush
                                                    C3.Opacity = 0.8
                                                    Angle = WSL(Y, Rno) * 0.5 * 2 * Math.PI / 360
                                                    TopWidth = (Mel(0, X) - WSEL(Y, Rno)) * Math.Tan(Angle)
                                                    X1 = CSng(CenterX - 0.5 * HeadwallOffset)
                                                    X2 = CSng(CenterX + 0.5 * HeadwallOffset)
                                                    Y1 = CenterY + TopWidth
                                                    Y2 = CenterY - TopWidth
                                                    Dim SD2 As String = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                    SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                    SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                    SD2 = SD2 + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                    SD2 = SD2 + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                    C3.Data = Windows.Media.Geometry.Parse(SD2)
                                                    SchematicDiagram.Children.Add(C3)
                                                End If
                                            Case Else
                                                ' Other weir types first mark edges at plus and
                                                ' minus half of WSL.
                                                Y1 = CSng(CenterY + WSL(Y, Rno) * 0.5)
                                                Y2 = CSng(CenterY - WSL(Y, Rno) * 0.5)
                                                X1 = CSng(CenterX - 0.5 * HeadwallOffset)
                                                X2 = CSng(CenterX + 0.5 * HeadwallOffset)
                                                sData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                'FillSubmerged
                                                X = IdfIndex
                                                ' Only Rectangular weirs get a fill in this block;
                                                ' Broad Crested, Cipoletti and Compound weirs get
                                                ' their fills in the blocks below.
                                                If Mel(0, X) > WSEL(Y, Rno) And StructHGCheck.IsChecked And WType(Y, Rno) = "Rectangular" And HydraulicGradeLineOn And ActiveP(X) Then
                                                    Dim C3 As New Windows.Shapes.Path
                                                    C3.ToolTip = GetReturnPeriod(X) + "-yr ws"
                                                    C3.IsHitTestVisible = True
                                                    C3.Fill = WaterBrush
                                                    C3.Opacity = 0.8
                                                    Dim SD2 As String = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                    SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                    SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                    SD2 = SD2 + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                    SD2 = SD2 + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                    C3.Data = Windows.Media.Geometry.Parse(SD2)
                                                    SchematicDiagram.Children.Add(C3)
                                                End If
                                                ' Broad Crested and Cipoletti add a second, wider
                                                ' pair of edges using the same surcharge rule as the
                                                ' sizing pass. These lines are appended to sData, so
                                                ' they end up in the same R2 path as the inner pair.
                                                If WType(Y, Rno) = "Broad Crested" Or WType(Y, Rno) = "Cipoletti" Then
                                                    Dim WaterElev As Single = WSEL(1, Rno)
                                                    If WaterElev = 0 Then WaterElev = CurrentTopOfPond(Rno)
                                                    Dim Surch As Single = WaterElev - WSEL(Y, Rno)
                                                    If WType(Y, Rno) = "Broad Crested" Then
                                                        Surch *= WSEX(Y, Rno)
                                                    Else
                                                        Surch *= 0.25
                                                    End If
                                                    Y1 = CSng(CenterY + WSL(Y, Rno) * 0.5 + Surch)
                                                    Y2 = CSng(CenterY - WSL(Y, Rno) * 0.5 - Surch)
                                                    X1 = CSng(CenterX - 0.5 * HeadwallOffset)
                                                    X2 = CSng(CenterX + 0.5 * HeadwallOffset)
                                                    sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                    sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                    'FillSubmerged
                                                    X = IdfIndex
                                                    ' The fill recomputes the surcharge from Mel(0, X).
                                                    ' For example, Mel 101.5 over a WSEL of 101 with
                                                    ' WSEX 0.5 widens each side by 0.25.
                                                    If Mel(0, X) > WSEL(Y, Rno) And StructHGCheck.IsChecked And HydraulicGradeLineOn And ActiveP(X) Then
                                                        Dim C3 As New Windows.Shapes.Path
                                                        C3.ToolTip = GetReturnPeriod(X) + "-yr ws"
                                                        C3.IsHitTestVisible = True
                                                        C3.Fill = WaterBrush
                                                        C3.Opacity = 0.8
                                                        Surch = Mel(0, X) - WSEL(Y, Rno)
                                                        If WType(Y, Rno) = "Broad Crested" Then
                                                            Surch *= WSEX(Y, Rno)
                                                        Else
                                                            Surch *= 0.25
                                                        End If
                                                        Y1 = CSng(CenterY + WSL(Y, Rno) * 0.5 + Surch)
                                                        Y2 = CSng(CenterY - WSL(Y, Rno) * 0.5 - Surch)
                                                        Dim SD2 As String = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                        SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                        SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                        SD2 = SD2 + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                        SD2 = SD2 + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                        C3.Data = Windows.Media.Geometry.Parse(SD2)
                                                        SchematicDiagram.Children.Add(C3)
                                                    End If
                                                ElseIf WType(Y, Rno) = "Compound" Then
                                                    ' Compound weirs mark an inner pair of edges at plus
                                                    ' and minus half of WSEX.
                                                    Y1 = CSng(CenterY + WSEX(Y, Rno) * 0.5)
                                                    Y2 = CSng(CenterY - WSEX(Y, Rno) * 0.5)
                                                    X1 = CSng(CenterX - 0.5 * HeadwallOffset)
                                                    X2 = CSng(CenterX + 0.5 * HeadwallOffset)
                                                    sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                    sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                    'FillSubmerged
                                                    X = IdfIndex
                                                    If Mel(0, X) > WSEL(Y, Rno) And StructHGCheck.IsChecked And HydraulicGradeLineOn And ActiveP(X) Then
                                                        ' Above WSELUp the fill switches to the full WSL
                                                        ' band; between WSEL and WSELUp it stays at the WSEX
                                                        ' band set just above.
                                                        If Mel(0, X) > WSELUp(Y, Rno) Then
                                                            Y1 = CSng(CenterY + WSL(Y, Rno) * 0.5)
                                                            Y2 = CSng(CenterY - WSL(Y, Rno) * 0.5)
                                                        End If
                                                        Dim C3 As New Windows.Shapes.Path
                                                        C3.ToolTip = GetReturnPeriod(X) + "-yr ws"
                                                        C3.IsHitTestVisible = True
                                                        C3.Fill = WaterBrush
                                                        C3.Opacity = 0.8
                                                        Dim SD2 As String = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                        SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                        SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                        SD2 = SD2 + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                        SD2 = SD2 + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                        C3.Data = Windows.Media.Geometry.Parse(SD2)
                                                        SchematicDiagram.Children.Add(C3)
                                                    End If
                                                End If
                                        End Select
                                        ' R2 is added after the Select Case, so every edge line
                                        ' appended for this outlet ends up in a single path.
                                        R2.Data = Windows.Media.Geometry.Parse(sData)
                                        SchematicDiagram.Children.Add(R2)
                                    End If
                                Next Y
                            End If

                            ' GetChamberBrush is called with UGModel(Rno) before ChamberBrush is
                            ' read for the chamber block.
                            GetChamberBrush(UGModel(Rno))
                            ' The chamber block fills the first grid column, from Xbeg to Xbeg +
                            ' XSpc.
                            X1 = CSng(XCanvas(Xbeg))
                            X2 = CSng(XCanvas(Xbeg + XSpc))
                            ' UGSpan is divided by InchesPerFt only when UGByManuf(Rno) is set;
                            ' otherwise it is used as it is.
                            If UGByManuf(Rno) Then
                                Y1 = (CSng(CenterY + UGSpan(Rno) * 0.5 / InchesPerFt))
                                Y2 = (CSng(CenterY - UGSpan(Rno) * 0.5 / InchesPerFt))
                            Else
                                Y1 = (CSng(CenterY + UGSpan(Rno) * 0.5))
                                Y2 = (CSng(CenterY - UGSpan(Rno) * 0.5))
                            End If
                            ' The block is clipped to the grid in plot units, before YCanvas, so a
                            ' large span stays between Ybeg and Yend.
                            If Y1 > Yend Then Y1 = Yend
                            If Y2 < Ybeg Then Y2 = Ybeg
                            Y1 = (CSng(YCanvas(Y1)))
                            Y2 = (CSng(YCanvas(Y2)))
                            R1 = New Windows.Shapes.Path
                            R1.ToolTip = ChChartTitle
                            R1.Opacity = 0.75
                            R1.Fill = ChamberBrush
                            sData = " M " + CStr(X1) + "," + CStr(Y1)
                            sData = sData + " L " + CStr(X2) + "," + CStr(Y1)
                            sData = sData + " L " + CStr(X2) + "," + CStr(Y2)
                            sData = sData + " L " + CStr(X1) + "," + CStr(Y2)
                            sData = sData + " L " + CStr(X1) + "," + CStr(Y1)
                            R1.Data = Windows.Media.Geometry.Parse(sData)
                            SchematicDiagram.Children.Add(R1)
                            ' The connecting bar runs from the chamber block to the inner face of
                            ' the structure's left wall. Its height is half of UGRise (plus and
                            ' minus a quarter), with the same InchesPerFt rule as the span.
                            X1 = (CSng(XCanvas(Xbeg + XSpc)))
                            X2 = (CSng(XCanvas(CenterX - ScWidMid * 0.5)))
                            If UGByManuf(Rno) Then
                                Y1 = CSng(YCanvas(CSng(CenterY + UGRise(Rno) * 0.25 / InchesPerFt)))
                                Y2 = CSng(YCanvas(CSng(CenterY - UGRise(Rno) * 0.25 / InchesPerFt)))
                            Else
                                Y1 = CSng(YCanvas(CSng(CenterY + UGRise(Rno) * 0.25)))
                                Y2 = CSng(YCanvas(CSng(CenterY - UGRise(Rno) * 0.25)))
                            End If
                            R1 = New Windows.Shapes.Path
                            R1.ToolTip = "Chamber Outlet Pipe" + ChrW(13) + "Size TBD"
                            R1.Fill = BarBrush
                            R1.StrokeThickness = 0
                            R1.Opacity = 0.75
                            sData = " M " + CStr(X1) + "," + CStr(Y1)
                            sData = sData + " L " + CStr(X2) + "," + CStr(Y1)
                            sData = sData + " L " + CStr(X2) + "," + CStr(Y2)
                            sData = sData + " L " + CStr(X1) + "," + CStr(Y2)
                            sData = sData + " L " + CStr(X1) + "," + CStr(Y1)
                            R1.Data = Windows.Media.Geometry.Parse(sData)
                            SchematicDiagram.Children.Add(R1)

                        Else
                            ' Riser drawing follows RiserShape(Rno), and each case also draws the
                            ' openings of outlets 2 upward on the riser's wall.
                            Select Case RiserShape(Rno)
                                Case "Box"
                                    Dim pData2 As String = ""
                                    Dim R1 As New Windows.Shapes.Path
                                    R1.Name = "Riser"
                                    R1.Cursor = Cursors.Hand
                                    R1.ToolTip = WType(Outlet, Rno) & " Structure"
                                    R1.StrokeThickness = 2
                                    R1.Opacity = 0.8
                                    R1.Fill = Windows.Media.Brushes.LightGray
                                    R1.Stroke = Windows.Media.Brushes.DarkGray
                                    ' Outer box, FrontOffset larger on every side than the inner
                                    ' box.
                                    Y1 = CSng(CenterY + RiserWid * 0.5 + FrontOffset)
                                    Y2 = CSng(CenterY - RiserWid * 0.5 - FrontOffset)
                                    X1 = CSng(CenterX - ScWidMid * 0.5 - FrontOffset)
                                    X2 = CSng(CenterX + ScWidMid * 0.5 + FrontOffset)
                                    sData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                    sData = sData + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                    sData = sData + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                    ' pData2 keeps the outer outline for the water fill below.
                                    ' Emptying it later also acts as the signal that the opening
                                    ' fills may be drawn.
                                    pData2 = sData
                                    R1.Data = Windows.Media.Geometry.Parse(sData)
                                    SchematicDiagram.Children.Add(R1)
                                    R1 = New Windows.Shapes.Path
                                    R1.StrokeThickness = 2
                                    R1.Opacity = 0.8
                                    R1.Fill = Windows.Media.Brushes.WhiteSmoke
                                    R1.Stroke = Windows.Media.Brushes.DarkGray
                                    Y1 = CSng(CenterY + RiserWid * 0.5)
                                    Y2 = CSng(CenterY - RiserWid * 0.5)
                                    X1 = CSng(CenterX - ScWidMid * 0.5)
                                    X2 = CSng(CenterX + ScWidMid * 0.5)
                                    sData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                    sData = sData + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                    sData = sData + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                    R1.Data = Windows.Media.Geometry.Parse(sData)
                                    SchematicDiagram.Children.Add(R1)

                                    R1 = New Windows.Shapes.Path
                                    R1.Stroke = Windows.Media.Brushes.Gray
                                    R1.StrokeThickness = 1
                                    R1.Fill = Windows.Media.Brushes.Gray
                                    ' Horizontal dimension line a third of RiserWid above centre,
                                    ' inset 4 pixels at each end, with an arrowhead at each end
                                    ' from DrawLineArrow.
                                    Y1 = CSng(CenterY + RiserWid * 0.333)
                                    aData = " M " + CStr(XCanvas(X1) + 4) + "," + CStr(YCanvas(Y1))
                                    aData = aData + " L " + CStr(XCanvas(X2) - 4) + "," + CStr(YCanvas(Y1))
                                    'arrows
                                    DrawLineArrow(CSng(XCanvas(X1) + 4), CSng(XCanvas(X2) - 4), CSng(YCanvas(Y1)), CSng(YCanvas(Y1)))
                                    DrawLineArrow(CSng(XCanvas(X2) - 4), CSng(XCanvas(X1) + 4), CSng(YCanvas(Y1)), CSng(YCanvas(Y1)))

                                    R1.Data = Windows.Media.Geometry.Parse(aData)
                                    SchematicDiagram.Children.Add(R1)
                                    SchematicText = New Label()
                                    ' Both dimension labels print RiserWid. For a Box riser
                                    ' ScWidMid equals RiserWid, so the horizontal label also
                                    ' matches the drawn width.
                                    SchematicText.Content = Format(RiserWid, UnitFormat) + " (" + UnitFeet + ")"
                                    SchematicText.Foreground = Windows.Media.Brushes.Gray
                                    SchematicText.FontFamily = New Windows.Media.FontFamily("Arial")
                                    SchematicText.FontSize = SchematicFontSize
                                    SchematicText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    CurrentSize = SchematicText.DesiredSize
                                    Canvas.SetLeft(SchematicText, XCanvas(CenterX) - 0.5 * CurrentSize.Width)
                                    Canvas.SetTop(SchematicText, YCanvas(Y1) - 1 * CurrentSize.Height)
                                    SchematicDiagram.Children.Add(SchematicText)

                                    R1 = New Windows.Shapes.Path
                                    R1.Stroke = Windows.Media.Brushes.Gray
                                    R1.StrokeThickness = 1
                                    R1.Fill = Windows.Media.Brushes.Gray
                                    ' Vertical dimension line a quarter of RiserWid right of
                                    ' centre, inset 4 pixels from the top and bottom.
                                    X1 = CSng(CenterX + RiserWid * 0.25)
                                    Y1 = CSng(CenterY + RiserWid * 0.5)
                                    Y2 = CSng(CenterY - RiserWid * 0.5)
                                    aData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1) + 4)
                                    aData = aData + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2) - 4)
                                    'arrows
                                    DrawLineArrow(CSng(XCanvas(X1)), CSng(XCanvas(X1)), CSng(YCanvas(Y1) + 4), CSng(YCanvas(Y2) - 4))
                                    DrawLineArrow(CSng(XCanvas(X1)), CSng(XCanvas(X1)), CSng(YCanvas(Y2) - 4), CSng(YCanvas(Y1) + 4))

                                    R1.Data = Windows.Media.Geometry.Parse(aData)
                                    SchematicDiagram.Children.Add(R1)
                                    SchematicText = New Label()
                                    SchematicText.Content = Format(RiserWid, UnitFormat) + " (" + UnitFeet + ")"
                                    SchematicText.Foreground = Windows.Media.Brushes.Gray
                                    SchematicText.FontFamily = New Windows.Media.FontFamily("Arial")
                                    SchematicText.FontSize = SchematicFontSize
                                    SchematicText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    CurrentSize = SchematicText.DesiredSize
                                    Canvas.SetLeft(SchematicText, XCanvas(X1) - 1 * CurrentSize.Height)
                                    Canvas.SetTop(SchematicText, YCanvas(CenterY) + 0.5 * CurrentSize.Width)
                                    ' A -90 degree rotation about the top-left corner makes the
                                    ' text read upward. Left minus its height places it just left
                                    ' of the line, and Top plus half its width centres it on
                                    ' CenterY.
                                    SchematicText.RenderTransformOrigin = New Point(0, 0)
                                    SchematicText.RenderTransform = New System.Windows.Media.RotateTransform(-90)
                                    SchematicDiagram.Children.Add(SchematicText)

                                    X = IdfIndex
                                    If MaxRiser(0, X) > 0 And StructHGCheck.IsChecked And HydraulicGradeLineOn And ActiveP(X) Then
                                        R1 = New Windows.Shapes.Path
                                        R1.ToolTip = GetReturnPeriod(X) + "-yr ws"
                                        R1.IsHitTestVisible = True
                                        R1.Fill = WaterBrush
                                        WaterBrush.Opacity = 0.45
                                        ' When the routed level Mel(0, X) is above WSEL(1, Rno),
                                        ' the fill covers the outer outline, wall included, and
                                        ' pData2 stays set. Otherwise only the inner box is filled
                                        ' and pData2 is emptied. The opening fills below require
                                        ' pData2 to be empty, so they appear only when this block
                                        ' ran and chose the inner fill.
                                        If Mel(0, X) > WSEL(1, Rno) Then
                                            R1.Data = Windows.Media.Geometry.Parse(pData2)
                                        Else
                                            R1.Data = Windows.Media.Geometry.Parse(sData)
                                            pData2 = ""
                                        End If
                                        SchematicDiagram.Children.Add(R1)
                                    End If

                                    ' Openings from outlets 2 upward, drawn on the Box riser's
                                    ' left wall.
                                    For Y = 2 To MaxOutlets
                                        If CulvType(Y, Rno) = "Orifice" And CSM(Y, Rno) And CSR(Y, Rno) > 0 And ActiveCulv(Y, Rno) Then
                                            Dim R2 As New Windows.Shapes.Path
                                            Dim DashArray As New Windows.Media.DoubleCollection
                                            DashArray.Add(2)
                                            DashArray.Add(1)
                                            R2.StrokeDashArray = DashArray
                                            R2.StrokeThickness = 2
                                            R2.Stroke = Windows.Media.Brushes.Gray
                                            Y1 = CSng(CenterY + CSS(Y, Rno) / InchesPerFt * 0.5)
                                            ' Orifice edges cross the left wall, from its outer
                                            ' face to its inner face, at plus and minus half of
                                            ' CSS / InchesPerFt.
                                            X1 = CSng(CenterX - ScWidMid * 0.5 - FrontOffset)
                                            Y2 = CSng(CenterY - CSS(Y, Rno) / InchesPerFt * 0.5)
                                            X2 = CSng(CenterX - ScWidMid * 0.5)
                                            sData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                            sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                            sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                            sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                            R2.Data = Windows.Media.Geometry.Parse(sData)
                                            SchematicDiagram.Children.Add(R2)
                                        End If
                                        If CulvType(Y, Rno) = "Perf" And CSM(Y, Rno) And CSR(Y, Rno) > 0 And ActiveCulv(Y, Rno) Then
                                            Dim C2 As New Shapes.Path
                                            C2.Name = "PerfRiser"
                                            C2.Cursor = Cursors.Hand
                                            C2.ToolTip = C2.Name & " as Orifice Plate"
                                            sData = ""
                                            C2.Fill = Windows.Media.Brushes.SlateGray
                                            C2.Stroke = Windows.Media.Brushes.SlateGray
                                            C2.StrokeThickness = 8
                                            ' A perforated entry here is drawn 4 pixels left of
                                            ' the left wall's outer face, spanning outlet 1's CSS.
                                            X1 = CSng(CenterX - ScWidMid * 0.5 - FrontOffset)
                                            Y1 = CSng(CenterY + CSS(1, Rno) * 0.5 / InchesPerFt)
                                            Y2 = CSng(CenterY - CSS(1, Rno) * 0.5 / InchesPerFt)
                                            X2 = X1
                                            sData = " M " + CStr(XCanvas(X1) - 4) + "," + CStr(YCanvas(Y1))
                                            sData = sData + " L " + CStr(XCanvas(X2) - 4) + "," + CStr(YCanvas(Y2))
                                            C2.Data = Windows.Media.Geometry.Parse(sData)
                                            SchematicDiagram.Children.Add(C2)
                                        End If
                                        If WSM(Y, Rno) And WSL(Y, Rno) > 0 And ActiveWeir(Y, Rno) Then
                                            Dim R2 As New Windows.Shapes.Path
                                            R2.StrokeThickness = 2
                                            R2.Stroke = Windows.Media.Brushes.Gray
                                            Select Case WType(Y, Rno)
                                                Case "V-notch"
                                                    Dim Angle As Double
                                                    Dim TopWidth As Single
                                                    Angle = WSL(Y, Rno) * 0.5 * 2 * Math.PI / 360
                                                    Dim WaterElev As Single = WSEL(1, Rno)
                                                    If WaterElev = 0 Then WaterElev = CurrentTopOfPond(Rno)
                                                    TopWidth = (WaterElev - WSEL(Y, Rno)) * Math.Tan(Angle)
                                                    X1 = CSng(CenterX - ScWidMid * 0.5 - FrontOffset)
                                                    X2 = CSng(CenterX - ScWidMid * 0.5)
                                                    Y1 = CenterY
                                                    sData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                    Y1 = CenterY + TopWidth
                                                    Y2 = CenterY - TopWidth
                                                    'rise weir notch segment
                                                    sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                    sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                    'FillSubmerged
                                                    X = IdfIndex
                                                    ' This fill is gated by pData2 being empty. When
                                                    ' water already covers the whole outer box, or when
                                                    ' no water block ran, the notch is not filled
                                                    ' separately.
                                                    If Mel(0, X) > WSEL(Y, Rno) And StructHGCheck.IsChecked And pData2 = "" And HydraulicGradeLineOn And ActiveP(X) Then
                                                        Dim C3 As New Windows.Shapes.Path
                                                        C3.ToolTip = GetReturnPeriod(X) + "-yr ws"
                                                        C3.IsHitTestVisible = True
                                                        C3.Fill = WaterBrush
                                                        C3.Opacity = 0.8
                                                        Angle = WSL(Y, Rno) * 0.5 * 2 * Math.PI / 360
                                                        TopWidth = (Mel(0, X) - WSEL(Y, Rno)) * Math.Tan(Angle)
                                                        X1 = CSng(CenterX - ScWidMid * 0.5 - FrontOffset)
                                                        X2 = CSng(CenterX - ScWidMid * 0.5)
                                                        Y1 = CenterY + TopWidth
                                                        Y2 = CenterY - TopWidth
                                                        Dim SD2 As String = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                        SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                        SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                        SD2 = SD2 + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                        SD2 = SD2 + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                        C3.Data = Windows.Media.Geometry.Parse(SD2)
                                                        SchematicDiagram.Children.Add(C3)
                                                    End If
                                                Case Else
                                                    'Riser Width is the height of a rectangular structure
                                                    If WSL(Y, Rno) <= RiserWid Then
                                                        ' An opening no wider than the riser height is
                                                        ' marked on the left wall at plus and minus half of
                                                        ' WSL.
                                                        Y1 = CSng(CenterY + WSL(Y, Rno) * 0.5)
                                                        Y2 = CSng(CenterY - WSL(Y, Rno) * 0.5)
                                                        X1 = CSng(CenterX - ScWidMid * 0.5 - FrontOffset)
                                                        X2 = CSng(CenterX - ScWidMid * 0.5)
                                                        sData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                        sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                        sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                        sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                        'FillSubmerged
                                                        X = IdfIndex
                                                        If Mel(0, X) > WSEL(Y, Rno) And StructHGCheck.IsChecked And pData2 = "" And WType(Y, Rno) = "Rectangular" And HydraulicGradeLineOn And ActiveP(X) Then
                                                            Dim C3 As New Windows.Shapes.Path
                                                            C3.ToolTip = GetReturnPeriod(X) + "-yr ws"
                                                            C3.IsHitTestVisible = True
                                                            C3.Fill = WaterBrush
                                                            C3.Opacity = 0.8
                                                            Dim SD2 As String = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                            C3.Data = Windows.Media.Geometry.Parse(SD2)
                                                            SchematicDiagram.Children.Add(C3)
                                                        End If
                                                    Else
                                                        'this is notched weir
                                                        'Width is the top or upper span.
                                                        Y1 = CSng(CenterY + RiserWid * 0.5 + FrontOffset)
                                                        ' A wider opening is marked by a tick on the top
                                                        ' wall and one on the bottom wall, set in from the
                                                        ' inner left face by half the excess. With RiserWid
                                                        ' 4, ScWidMid 4 and WSL 6, the ticks sit 1 unit
                                                        ' right of the inner left face.
                                                        Y2 = CSng(CenterY + RiserWid * 0.5)
                                                        X1 = CSng(CenterX - ScWidMid * 0.5 + (WSL(Y, Rno) - RiserWid) * 0.5)
                                                        sData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                        sData = sData + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                        Y1 = CSng(CenterY - RiserWid * 0.5 - FrontOffset)
                                                        Y2 = CSng(CenterY - RiserWid * 0.5)
                                                        sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                        sData = sData + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                        'FillSubmerged
                                                        X = IdfIndex
                                                        If Mel(0, X) > WSEL(Y, Rno) And StructHGCheck.IsChecked And pData2 = "" And WType(Y, Rno) = "Rectangular" And HydraulicGradeLineOn And ActiveP(X) Then
                                                            Dim C3 As New Windows.Shapes.Path
                                                            C3.ToolTip = GetReturnPeriod(X) + "-yr ws"
                                                            C3.IsHitTestVisible = True
                                                            C3.Fill = WaterBrush
                                                            C3.Opacity = 0.8
                                                            ' The fill traces a U shape. It runs from the outer
                                                            ' left corner along the top wall to the tick, in to
                                                            ' the inner face, back to the inner left corner,
                                                            ' down the inner left face, out along the bottom
                                                            ' wall to its tick, out to the outer face, and back
                                                            ' to the outer left corner.
                                                            Y1 = CSng(CenterY + RiserWid * 0.5 + FrontOffset)
                                                            X1 = CSng(CenterX - ScWidMid * 0.5 - FrontOffset)
                                                            Dim SD2 As String = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                            Y2 = Y1
                                                            X2 = CSng(CenterX - ScWidMid * 0.5 + (WSL(Y, Rno) - RiserWid) * 0.5)
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                            Y2 = CSng(CenterY + RiserWid * 0.5)
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                            X2 = CSng(CenterX - ScWidMid * 0.5)
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                            Y2 = CSng(CenterY - RiserWid * 0.5)
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                            X2 = CSng(CenterX - ScWidMid * 0.5 + (WSL(Y, Rno) - RiserWid) * 0.5)
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                            Y2 = CSng(CenterY - RiserWid * 0.5 - FrontOffset)
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                            X2 = X1
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                            C3.Data = Windows.Media.Geometry.Parse(SD2)
                                                            SchematicDiagram.Children.Add(C3)
                                                        End If
                                                    End If
                                                    ' Broad Crested and Cipoletti add a wider edge pair
                                                    ' on the left wall, appended to the same sData so
                                                    ' they share R2.
                                                    If WType(Y, Rno) = "Broad Crested" Or WType(Y, Rno) = "Cipoletti" Then
                                                        Dim WaterElev As Single = WSEL(1, Rno)
                                                        If WaterElev = 0 Then WaterElev = CurrentTopOfPond(Rno)
                                                        Dim Surch As Single = WaterElev - WSEL(Y, Rno)
                                                        If WType(Y, Rno) = "Broad Crested" Then
                                                            Surch *= WSEX(Y, Rno)
                                                        Else
                                                            Surch *= 0.25
                                                        End If
                                                        Y1 = CSng(CenterY + WSL(Y, Rno) * 0.5 + Surch)
                                                        Y2 = CSng(CenterY - WSL(Y, Rno) * 0.5 - Surch)
                                                        X1 = CSng(CenterX - ScWidMid * 0.5 - FrontOffset)
                                                        X2 = CSng(CenterX - ScWidMid * 0.5)
                                                        sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                        sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                        sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                        sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                        'FillSubmerged
                                                        X = IdfIndex
                                                        If Mel(0, X) > WSEL(Y, Rno) And StructHGCheck.IsChecked And pData2 = "" And HydraulicGradeLineOn And ActiveP(X) Then
                                                            Dim C3 As New Windows.Shapes.Path
                                                            C3.ToolTip = GetReturnPeriod(X) + "-yr ws"
                                                            C3.IsHitTestVisible = True
                                                            C3.Fill = WaterBrush
                                                            C3.Opacity = 0.8
                                                            Surch = Mel(0, X) - WSEL(Y, Rno)
                                                            If WType(Y, Rno) = "Broad Crested" Then
                                                                Surch *= WSEX(Y, Rno)
                                                            Else
                                                                Surch *= 0.25
                                                            End If
                                                            Y1 = CSng(CenterY + WSL(Y, Rno) * 0.5 + Surch)
                                                            Y2 = CSng(CenterY - WSL(Y, Rno) * 0.5 - Surch)
                                                            Dim SD2 As String = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                            C3.Data = Windows.Media.Geometry.Parse(SD2)
                                                            SchematicDiagram.Children.Add(C3)
                                                        End If
                                                    ElseIf WType(Y, Rno) = "Compound" Then
                                                        ' Compound inner pair on the left wall at plus and
                                                        ' minus half of WSEX. As in the chamber case, the
                                                        ' fill switches to the WSL band above WSELUp.
                                                        Y1 = CSng(CenterY + WSEX(Y, Rno) * 0.5)
                                                        Y2 = CSng(CenterY - WSEX(Y, Rno) * 0.5)
                                                        X1 = CSng(CenterX - ScWidMid * 0.5 - FrontOffset)
                                                        X2 = CSng(CenterX - ScWidMid * 0.5)
                                                        sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                        sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                        sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                        sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                        'FillSubmerged
                                                        X = IdfIndex
                                                        If Mel(0, X) > WSEL(Y, Rno) And StructHGCheck.IsChecked And pData2 = "" And HydraulicGradeLineOn And ActiveP(X) Then
                                                            If Mel(0, X) > WSELUp(Y, Rno) Then
                                                                Y1 = CSng(CenterY + WSL(Y, Rno) * 0.5)
                                                                Y2 = CSng(CenterY - WSL(Y, Rno) * 0.5)
                                                            End If
                                                            Dim C3 As New Windows.Shapes.Path
                                                            C3.ToolTip = GetReturnPeriod(X) + "-yr ws"
                                                            C3.IsHitTestVisible = True
                                                            C3.Fill = WaterBrush
                                                            C3.Opacity = 0.8
                                                            Dim SD2 As String = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2))
                                                            SD2 = SD2 + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                            C3.Data = Windows.Media.Geometry.Parse(SD2)
                                                            SchematicDiagram.Children.Add(C3)
                                                        End If
                                                    End If
                                            End Select
                                            R2.Data = Windows.Media.Geometry.Parse(sData)
                                            SchematicDiagram.Children.Add(R2)
                                        End If
                                    Next Y

                                Case "Circular"
                                    ' Records whether the water fill covered the whole wall ring.
                                    ' When it is set, the opening fills below are skipped.
                                    Dim ProtBarrier As Boolean = False
                                    Dim E1 As New Windows.Shapes.Ellipse
                                    E1.Name = "Riser"
                                    E1.Cursor = Cursors.Hand
                                    E1.ToolTip = WType(Outlet, Rno) & " Structure"
                                    E1.IsHitTestVisible = True
                                    E1.StrokeThickness = 2
                                    E1.Opacity = 0.8
                                    E1.Fill = Windows.Media.Brushes.LightGray
                                    E1.Stroke = Windows.Media.Brushes.DarkGray
                                    ' Outer ellipse first, then an inner WhiteSmoke ellipse with
                                    ' diameter RiserWid. The ring between them is the wall,
                                    ' FrontOffset thick.
                                    Y1 = CSng(YCanvas(CenterY + RiserWid * 0.5 + FrontOffset))
                                    Y2 = CSng(YCanvas(CenterY - RiserWid * 0.5 - FrontOffset))
                                    X1 = CSng(XCanvas(CenterX - ScWidMid * 0.5 - FrontOffset))
                                    X2 = CSng(XCanvas(CenterX + ScWidMid * 0.5 + FrontOffset))
                                    E1.Height = Y2 - Y1
                                    E1.Width = X2 - X1
                                    Canvas.SetLeft(E1, X1)
                                    Canvas.SetTop(E1, Y1)
                                    SchematicDiagram.Children.Add(E1)

                                    E1 = New Windows.Shapes.Ellipse
                                    E1.StrokeThickness = 2
                                    E1.Opacity = 0.8
                                    E1.Fill = Windows.Media.Brushes.WhiteSmoke
                                    E1.Stroke = Windows.Media.Brushes.DarkGray
                                    Y1 = CSng(YCanvas(CenterY + RiserWid * 0.5))
                                    Y2 = CSng(YCanvas(CenterY - RiserWid * 0.5))
                                    X1 = CSng(XCanvas(CenterX - ScWidMid * 0.5))
                                    X2 = CSng(XCanvas(CenterX + ScWidMid * 0.5))
                                    E1.Height = Y2 - Y1
                                    E1.Width = X2 - X1
                                    Canvas.SetLeft(E1, X1)
                                    Canvas.SetTop(E1, Y1)
                                    SchematicDiagram.Children.Add(E1)

                                    C1 = New Windows.Shapes.Path
                                    C1.Stroke = Windows.Media.Brushes.Gray
                                    C1.StrokeThickness = 1
                                    C1.Fill = Windows.Media.Brushes.Gray
                                    ' Diameter dimension along the 45-degree diagonal, reaching
                                    ' 0.47 * RiserWid each way from centre, just inside the inner
                                    ' circle of radius 0.5 * RiserWid.
                                    Dim R As Double = RiserWid * 0.47
                                    Dim Ang As Double = Math.PI / 4
                                    X1 = CSng(CenterX - R * Math.Cos(Ang))
                                    Y1 = CSng(CenterY - R * Math.Sin(Ang))
                                    X2 = CSng(CenterX + R * Math.Cos(Ang))
                                    Y2 = CSng(CenterY + R * Math.Sin(Ang))
                                    aData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1) + 4)
                                    aData = aData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2) - 4)
                                    'arrows
                                    DrawLineArrow(CSng(XCanvas(X1)), CSng(XCanvas(X2)), CSng(YCanvas(Y1) + 4), CSng(YCanvas(Y2) - 4))
                                    DrawLineArrow(CSng(XCanvas(X2)), CSng(XCanvas(X1)), CSng(YCanvas(Y2) - 4), CSng(YCanvas(Y1) + 4))

                                    C1.Data = Windows.Media.Geometry.Parse(aData)
                                    SchematicDiagram.Children.Add(C1)
                                    SchematicText = New Label()
                                    SchematicText.Content = Format(RiserWid, UnitFormat) + " (" + UnitFeet + ")"
                                    SchematicText.Foreground = Windows.Media.Brushes.Gray
                                    SchematicText.FontFamily = New Windows.Media.FontFamily("Arial")
                                    SchematicText.FontSize = SchematicFontSize
                                    SchematicText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    CurrentSize = SchematicText.DesiredSize
                                    ' The label starts a tenth of its width left of CenterX, with
                                    ' its top at CenterY.
                                    Canvas.SetLeft(SchematicText, XCanvas(CenterX) - 0.1 * CurrentSize.Width)
                                    Canvas.SetTop(SchematicText, YCanvas(CenterY))
                                    SchematicDiagram.Children.Add(SchematicText)

                                    X = IdfIndex
                                    If MaxRiser(0, X) > 0 And StructHGCheck.IsChecked And HydraulicGradeLineOn And ActiveP(X) Then
                                        Dim E2 As New Windows.Shapes.Ellipse
                                        E2.ToolTip = GetReturnPeriod(X) + "-yr ws"
                                        E2.IsHitTestVisible = True
                                        E2.Fill = WaterBrush
                                        WaterBrush.Opacity = 0.45
                                        ' Above WSEL(1, Rno), the fill ellipse takes the outer
                                        ' size and ProtBarrier is set; otherwise it takes the
                                        ' inner size and ProtBarrier stays false.
                                        If Mel(0, X) > WSEL(1, Rno) Then
                                            Y1 = CSng(YCanvas(CenterY + RiserWid * 0.5 + FrontOffset))
                                            Y2 = CSng(YCanvas(CenterY - RiserWid * 0.5 - FrontOffset))
                                            X1 = CSng(XCanvas(CenterX - ScWidMid * 0.5 - FrontOffset))
                                            X2 = CSng(XCanvas(CenterX + ScWidMid * 0.5 + FrontOffset))
                                            ProtBarrier = True
                                        Else
                                            Y1 = CSng(YCanvas(CenterY + RiserWid * 0.5))
                                            Y2 = CSng(YCanvas(CenterY - RiserWid * 0.5))
                                            X1 = CSng(XCanvas(CenterX - ScWidMid * 0.5))
                                            X2 = CSng(XCanvas(CenterX + ScWidMid * 0.5))
                                            ProtBarrier = False
                                        End If
                                        E2.Height = Y2 - Y1
                                        E2.Width = X2 - X1
                                        Canvas.SetLeft(E2, X1)
                                        Canvas.SetTop(E2, Y1)
                                        SchematicDiagram.Children.Add(E2)
                                    End If

                                    ' Openings from outlets 2 upward are placed around the left
                                    ' side of the circle, mirrored above and below CenterY.
                                    For Y = 2 To MaxOutlets
                                        'This draws the orifaces for this schematic section (2-12)
                                        If CulvType(Y, Rno) = "Orifice" And CSM(Y, Rno) And CSR(Y, Rno) > 0 And ActiveCulv(Y, Rno) Then
                                            Dim C2 As New Windows.Shapes.Path
                                            Dim DashArray As New Windows.Media.DoubleCollection
                                            DashArray.Add(2)
                                            DashArray.Add(1)
                                            C2.StrokeDashArray = DashArray
                                            C2.StrokeThickness = 2
                                            C2.Stroke = Windows.Media.Brushes.Gray
                                            Dim R1 As Single = CSng(RiserWid * 0.5 + FrontOffset)
                                            ' Theta is half the opening width divided by the
                                            ' radius, an arc-length angle in radians. With CSS /
                                            ' InchesPerFt equal to 1 and RiserWid 4, Theta is 0.5
                                            ' / 2 = 0.25 rad, about 14.3 degrees each side of the
                                            ' leftmost point.
                                            Dim Theta As Double = CSS(Y, Rno) * 0.5 / InchesPerFt / (RiserWid * 0.5)
                                            ' Each edge is a short radial line from the outer
                                            ' radius RiserWid / 2 + FrontOffset to the inner
                                            ' radius RiserWid / 2.
                                            X1 = CSng(CenterX - R1 * Math.Cos(Theta))
                                            Y1 = CSng(CenterY + R1 * Math.Sin(Theta))
                                            R1 = CSng(RiserWid * 0.5)
                                            X2 = CSng(CenterX - R1 * Math.Cos(Theta))
                                            Y2 = CSng(CenterY + R1 * Math.Sin(Theta))
                                            sData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                            sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                            R1 = CSng(RiserWid * 0.5 + FrontOffset)
                                            Y1 = CSng(CenterY - R1 * Math.Sin(Theta))
                                            R1 = CSng(RiserWid * 0.5)
                                            Y2 = CSng(CenterY - R1 * Math.Sin(Theta))
                                            sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                            sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                            C2.Data = Windows.Media.Geometry.Parse(sData)
                                            SchematicDiagram.Children.Add(C2)
                                        End If
                                        If CulvType(Y, Rno) = "Perf" And CSM(Y, Rno) And CSR(Y, Rno) > 0 And ActiveCulv(Y, Rno) Then
                                            Dim C2 As New Shapes.Path
                                            C2.Name = "PerfRiser"
                                            C2.Cursor = Cursors.Hand
                                            C2.ToolTip = C2.Name & " as Orifice Plate"
                                            C2.Stroke = Windows.Media.Brushes.SlateGray
                                            C2.StrokeThickness = 8
                                            Dim R1 As Single = CSng(RiserWid * 0.5 + FrontOffset)
                                            Dim HalfSpan As Single = CSng(CSS(1, Rno) * 0.5 / InchesPerFt)
                                            ' The perforated entry uses the Asin of the half span
                                            ' over the radius, a chord angle. HalfSpan must not
                                            ' exceed RiserWid / 2 for Math.Asin to return a
                                            ' number.
                                            Dim Theta As Double = Math.Asin(HalfSpan / (RiserWid * 0.5))
                                            X1 = CSng(CenterX - R1 * Math.Cos(Theta))
                                            Y1 = CSng(CenterY + R1 * Math.Sin(Theta))
                                            X2 = X1
                                            Y2 = CSng(CenterY - R1 * Math.Sin(Theta))
                                            sData = " M " + CStr(XCanvas(X1) - 4) + "," + CStr(YCanvas(Y1))
                                            ' The arc radii are converted to pixels separately on
                                            ' each axis. ArcAngle fills the rotation slot of the A
                                            ' command, and the flags 0,0 select the small arc with
                                            ' a counterclockwise sweep.
                                            Dim ArcAngle As Double = Theta * 360 / (2 * Math.PI)
                                            Dim Rx As Single = CSng(R1 * SchematicDiagram.Width / (xMax - xMin))
                                            Dim Ry As Single = CSng(R1 * SchematicDiagram.Height / (yMax - yMin))
                                            sData = sData + " A " _
                                                + CStr(Rx) + "," _
                                                + CStr(Ry) + "," _
                                                + CStr(ArcAngle) + ",0,0," _
                                                + CStr(XCanvas(X2) - 4) + "," _
                                                + CStr(YCanvas(Y2))
                                            C2.Data = Windows.Media.Geometry.Parse(sData)
                                            SchematicDiagram.Children.Add(C2)
                                        End If
                                        'This draws the weir notches for this schematic section (2-12). Item 1 will be the riser perf and is drawn otherwise...
                                        If WSM(Y, Rno) And WSL(Y, Rno) > 0 And ActiveWeir(Y, Rno) Then
                                            ' C2 collects this opening's edge lines; in the Case
                                            ' Else branch, any wider pair is appended before it is
                                            ' added.
                                            Dim C2 As New Windows.Shapes.Path
                                            C2.StrokeThickness = 2
                                            C2.Stroke = Windows.Media.Brushes.Gray
                                            Select Case WType(Y, Rno)
                                                Case "V-notch"
                                                    'notch head is where the top of the riser is.
                                                    Dim Angle As Double = WSL(Y, Rno) * 0.5 * 2 * Math.PI / 360
                                                    Dim WaterElev As Single = WSEL(1, Rno)
                                                    If WaterElev = 0 Then WaterElev = CurrentTopOfPond(Rno)
                                                    ' TopWidth is the half-width at the design level,
                                                    ' and dividing it by the radius gives the angle of
                                                    ' each edge.
                                                    Dim TopWidth As Single = (WaterElev - WSEL(Y, Rno)) * Math.Tan(Angle)
                                                    Dim R1 As Single = CSng(RiserWid * 0.5 + FrontOffset)
                                                    Dim Theta As Double = TopWidth / (RiserWid * 0.5)
                                                    X1 = CSng(CenterX - ScWidMid * 0.5 - FrontOffset)
                                                    X2 = CSng(CenterX - ScWidMid * 0.5)
                                                    Y1 = CenterY
                                                    sData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1))
                                                    X1 = CSng(CenterX - R1 * Math.Cos(Theta))
                                                    Y1 = CSng(CenterY + R1 * Math.Sin(Theta))
                                                    R1 = CSng(RiserWid * 0.5)
                                                    X2 = CSng(CenterX - R1 * Math.Cos(Theta))
                                                    Y2 = CSng(CenterY + R1 * Math.Sin(Theta))
                                                    sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                    R1 = CSng(RiserWid * 0.5 + FrontOffset)
                                                    Y1 = CSng(CenterY - R1 * Math.Sin(Theta))
                                                    R1 = CSng(RiserWid * 0.5)
                                                    Y2 = CSng(CenterY - R1 * Math.Sin(Theta))
                                                    sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                    C2.Data = Windows.Media.Geometry.Parse(sData)
                                                    SchematicDiagram.Children.Add(C2)
                                                    'FillSubmerged
                                                    X = IdfIndex
                                                    ' Not ProtBarrier keeps these fills off when the
                                                    ' whole outer ring already shows water.
                                                    If Mel(0, X) > WSEL(Y, Rno) And StructHGCheck.IsChecked And Not ProtBarrier And HydraulicGradeLineOn And ActiveP(X) Then
                                                        Dim D1 As String = ""
                                                        Dim C3 As New Windows.Shapes.Path
                                                        C3.ToolTip = GetReturnPeriod(X) + "-yr ws"
                                                        C3.IsHitTestVisible = True
                                                        C3.Stroke = WaterBrush
                                                        ' The fill is a stroked arc along the middle of the
                                                        ' wall, at radius RiserWid / 2 + FrontOffset / 2.
                                                        ' Its stroke width equals the wall thickness in
                                                        ' pixels, so it covers the wall band between the
                                                        ' edges.
                                                        C3.StrokeThickness = FrontOffset * SchematicDiagram.Width / (xMax - xMin)
                                                        C3.Opacity = 0.8
                                                        Angle = WSL(Y, Rno) * 0.5 * 2 * Math.PI / 360
                                                        TopWidth = (Mel(0, X) - WSEL(Y, Rno)) * Math.Tan(Angle)
                                                        R1 = CSng(RiserWid * 0.5 + FrontOffset * 0.5)
                                                        Theta = TopWidth / (RiserWid * 0.5)
                                                        X1 = CSng(CenterX - R1 * Math.Cos(Theta))
                                                        Y1 = CSng(CenterY + R1 * Math.Sin(Theta))
                                                        X2 = X1
                                                        Y2 = CSng(CenterY - R1 * Math.Sin(Theta))
                                                        D1 = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                        Dim ArcAngle As Double = Theta * 360 / (2 * Math.PI)
                                                        Dim Rx As Single = CSng(R1 * SchematicDiagram.Width / (xMax - xMin))
                                                        Dim Ry As Single = CSng(R1 * SchematicDiagram.Height / (yMax - yMin))
                                                        D1 = D1 + " A " _
                                                            + CStr(Rx) + "," _
                                                            + CStr(Ry) + "," _
                                                            + CStr(ArcAngle) + ",0,0," _
                                                            + CStr(XCanvas(X2)) + "," _
                                                            + CStr(YCanvas(Y2))
                                                        C3.Data = Windows.Media.Geometry.Parse(D1)
                                                        SchematicDiagram.Children.Add(C3)
                                                    End If
                                                Case Else
                                                    ' FillHalfWidth starts at half of WSL. It is widened
                                                    ' or replaced below for Broad Crested, Cipoletti and
                                                    ' Compound weirs before the fill arc uses it.
                                                    Dim FillHalfWidth As Single = CSng(WSL(Y, Rno) * 0.5)
                                                    Dim R1 As Single = CSng(RiserWid * 0.5 + FrontOffset)
                                                    Dim Theta As Double = WSL(Y, Rno) * 0.5 / (RiserWid * 0.5)
                                                    X1 = CSng(CenterX - R1 * Math.Cos(Theta))
                                                    Y1 = CSng(CenterY + R1 * Math.Sin(Theta))
                                                    R1 = CSng(RiserWid * 0.5)
                                                    X2 = CSng(CenterX - R1 * Math.Cos(Theta))
                                                    Y2 = CSng(CenterY + R1 * Math.Sin(Theta))
                                                    sData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                    R1 = CSng(RiserWid * 0.5 + FrontOffset)
                                                    Y1 = CSng(CenterY - R1 * Math.Sin(Theta))
                                                    R1 = CSng(RiserWid * 0.5)
                                                    Y2 = CSng(CenterY - R1 * Math.Sin(Theta))
                                                    sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                    If WType(Y, Rno) = "Broad Crested" Or WType(Y, Rno) = "Cipoletti" Then
                                                        Dim WaterElev As Single = WSEL(1, Rno)
                                                        If WaterElev = 0 Then WaterElev = CurrentTopOfPond(Rno)
                                                        Dim Surch As Single = 0
                                                        Surch = WaterElev - WSEL(Y, Rno)
                                                        If WType(Y, Rno) = "Broad Crested" Then
                                                            Surch *= WSEX(Y, Rno)
                                                        Else
                                                            Surch *= 0.25
                                                        End If
                                                        R1 = CSng(RiserWid * 0.5 + FrontOffset)
                                                        ' The wider edge pair sits at the half width plus
                                                        ' the surcharge, turned into an angle by dividing by
                                                        ' the radius.
                                                        Theta = (Surch + WSL(Y, Rno) * 0.5) / (RiserWid * 0.5)
                                                        X1 = CSng(CenterX - R1 * Math.Cos(Theta))
                                                        Y1 = CSng(CenterY + R1 * Math.Sin(Theta))
                                                        R1 = CSng(RiserWid * 0.5)
                                                        X2 = CSng(CenterX - R1 * Math.Cos(Theta))
                                                        Y2 = CSng(CenterY + R1 * Math.Sin(Theta))
                                                        sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                        sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                        R1 = CSng(RiserWid * 0.5 + FrontOffset)
                                                        Y1 = CSng(CenterY - R1 * Math.Sin(Theta))
                                                        R1 = CSng(RiserWid * 0.5)
                                                        Y2 = CSng(CenterY - R1 * Math.Sin(Theta))
                                                        sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                        sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                        ' X still holds IdfIndex from the water ellipse
                                                        ' block above, so Mel(0, X) is the routed level for
                                                        ' the chosen return period.
                                                        Surch = Mel(0, X) - WSEL(Y, Rno)
                                                        If WType(Y, Rno) = "Broad Crested" Then
                                                            Surch *= WSEX(Y, Rno)
                                                        Else
                                                            Surch *= 0.25
                                                        End If
                                                        FillHalfWidth += Surch
                                                    ElseIf WType(Y, Rno) = "Compound" Then
                                                        R1 = CSng(RiserWid * 0.5 + FrontOffset)
                                                        Theta = WSEX(Y, Rno) * 0.5 / (RiserWid * 0.5)
                                                        X1 = CSng(CenterX - R1 * Math.Cos(Theta))
                                                        Y1 = CSng(CenterY + R1 * Math.Sin(Theta))
                                                        R1 = CSng(RiserWid * 0.5)
                                                        X2 = CSng(CenterX - R1 * Math.Cos(Theta))
                                                        Y2 = CSng(CenterY + R1 * Math.Sin(Theta))
                                                        sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                        sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                        R1 = CSng(RiserWid * 0.5 + FrontOffset)
                                                        Y1 = CSng(CenterY - R1 * Math.Sin(Theta))
                                                        R1 = CSng(RiserWid * 0.5)
                                                        Y2 = CSng(CenterY - R1 * Math.Sin(Theta))
                                                        sData = sData + " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                        sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                                        ' Compound fill width: nothing at or below WSEL, the
                                                        ' WSEX band between WSEL and WSELUp, and the WSL
                                                        ' band above WSELUp.
                                                        FillHalfWidth = 0
                                                        If Mel(0, X) > WSELUp(Y, Rno) Then
                                                            FillHalfWidth = CSng(WSL(Y, Rno) * 0.5)
                                                        ElseIf Mel(0, X) > WSEL(Y, Rno) Then
                                                            FillHalfWidth = CSng(WSEX(Y, Rno) * 0.5)
                                                        End If
                                                    End If
                                                    C2.Data = Windows.Media.Geometry.Parse(sData)
                                                    SchematicDiagram.Children.Add(C2)
                                                    'FillSubmerged
                                                    X = IdfIndex
                                                    If Mel(0, X) > WSEL(Y, Rno) And StructHGCheck.IsChecked And Not ProtBarrier And HydraulicGradeLineOn And ActiveP(X) Then
                                                        Dim D1 As String = ""
                                                        Dim C3 As New Windows.Shapes.Path
                                                        C3.ToolTip = GetReturnPeriod(X) + "-yr ws"
                                                        C3.IsHitTestVisible = True
                                                        C3.Stroke = WaterBrush
                                                        C3.StrokeThickness = FrontOffset * SchematicDiagram.Width / (xMax - xMin)
                                                        C3.Opacity = 0.8
                                                        R1 = CSng(RiserWid * 0.5 + FrontOffset * 0.5)
                                                        ' The fill arc spans plus and minus FillHalfWidth
                                                        ' turned into an angle. For example, 1.25 on a
                                                        ' RiserWid of 4 gives 0.625 rad each side.
                                                        Theta = FillHalfWidth / (RiserWid * 0.5)
                                                        X1 = CSng(CenterX - R1 * Math.Cos(Theta))
                                                        Y1 = CSng(CenterY + R1 * Math.Sin(Theta))
                                                        X2 = X1
                                                        Y2 = CSng(CenterY - R1 * Math.Sin(Theta))
                                                        D1 = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                                        Dim ArcAngle As Double = Theta * 360 / (2 * Math.PI)
                                                        Dim Rx As Single = CSng(R1 * SchematicDiagram.Width / (xMax - xMin))
                                                        Dim Ry As Single = CSng(R1 * SchematicDiagram.Height / (yMax - yMin))
                                                        D1 = D1 + " A " _
                                                            + CStr(Rx) + "," _
                                                            + CStr(Ry) + "," _
                                                            + CStr(ArcAngle) + ",0,0," _
                                                            + CStr(XCanvas(X2)) + "," _
                                                            + CStr(YCanvas(Y2))
                                                        C3.Data = Windows.Media.Geometry.Parse(D1)
                                                        SchematicDiagram.Children.Add(C3)
                                                    End If
                                            End Select
                                        End If
                                    Next Y

                                Case "Sloped"
                                    ' Sloped risers are a rectangle outlined with a 12-pixel
                                    ' DarkGray stroke. Its top and bottom edges are shifted 6
                                    ' pixels, half the stroke width, from the plotted lines.
                                    Dim R1 As New Windows.Shapes.Path
                                    R1.Name = "Riser"
                                    R1.Cursor = Cursors.Hand
                                    R1.ToolTip = WType(Outlet, Rno) & " Structure"
                                    ' While Resize is set, the riser ignores hit testing, so
                                    ' clicks cannot select it.
                                    If Resize Then
                                        R1.IsHitTestVisible = False
                                    Else
                                        R1.IsHitTestVisible = True
                                    End If
                                    R1.StrokeThickness = 12
                                    R1.Opacity = 0.9
                                    R1.Fill = Windows.Media.Brushes.WhiteSmoke
                                    R1.Stroke = Windows.Media.Brushes.DarkGray
                                    Y1 = CSng(CenterY + RiserWid * 0.5)
                                    Y2 = CSng(CenterY - RiserWid * 0.5)
                                    X1 = CSng(CenterX - ScWidMid * 0.5)
                                    X2 = CSng(CenterX + ScWidMid * 0.5)
                                    sData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1) - 6)
                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y1) - 6)
                                    sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2) + 6)
                                    sData = sData + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y2) + 6)
                                    sData = sData + " L " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1) - 12)
                                    R1.Data = Windows.Media.Geometry.Parse(sData)
                                    SchematicDiagram.Children.Add(R1)

                                    X = IdfIndex
                                    If MaxRiser(0, X) > 0 And StructHGCheck.IsChecked And HydraulicGradeLineOn And ActiveP(X) Then
                                        R1 = New Windows.Shapes.Path
                                        R1.ToolTip = GetReturnPeriod(X) + "-yr ws"
                                        R1.IsHitTestVisible = True
                                        R1.Fill = WaterBrush
                                        WaterBrush.Opacity = 0.45
                                        ' The water rectangle sits 6 pixels inside the left and
                                        ' right ends of the outline, between the plotted top and
                                        ' bottom lines.
                                        sData = " M " + CStr(XCanvas(X1) + 6) + "," + CStr(YCanvas(Y1) - 0)
                                        sData = sData + " L " + CStr(XCanvas(X2) - 6) + "," + CStr(YCanvas(Y1) - 0)
                                        sData = sData + " L " + CStr(XCanvas(X2) - 6) + "," + CStr(YCanvas(Y2) + 0)
                                        sData = sData + " L " + CStr(XCanvas(X1) + 6) + "," + CStr(YCanvas(Y2) + 0)
                                        sData = sData + " L " + CStr(XCanvas(X1) + 6) + "," + CStr(YCanvas(Y1) - 0)
                                        R1.Data = Windows.Media.Geometry.Parse(sData)
                                        SchematicDiagram.Children.Add(R1)
                                    End If

                                    ' Only orifice and perforated entries are marked on a Sloped
                                    ' riser; weir openings from outlets 2 upward are not drawn
                                    ' here.
                                    For Y = 2 To MaxOutlets
                                        If CulvType(Y, Rno) = "Orifice" And CSM(Y, Rno) And CSR(Y, Rno) > 0 And ActiveCulv(Y, Rno) Then
                                            Dim C2 As New Windows.Shapes.Path
                                            ' An orifice opening is a 12-pixel WhiteSmoke line
                                            ' laid over the left edge of the thick outline,
                                            ' leaving a gap of the opening's height.
                                            C2.StrokeThickness = 12
                                            C2.Stroke = Windows.Media.Brushes.WhiteSmoke
                                            Y1 = CSng(CenterY + CSS(Y, Rno) / InchesPerFt * 0.5)
                                            X1 = CSng(CenterX - ScWidMid * 0.5)
                                            Y2 = CSng(CenterY - CSS(Y, Rno) / InchesPerFt * 0.5)
                                            X2 = X1
                                            sData = " M " + CStr(XCanvas(X1)) + "," + CStr(YCanvas(Y1))
                                            sData = sData + " L " + CStr(XCanvas(X2)) + "," + CStr(YCanvas(Y2))
                                            C2.Data = Windows.Media.Geometry.Parse(sData)
                                            SchematicDiagram.Children.Add(C2)
                                        End If

                                        If CulvType(Y, Rno) = "Perf" And CSM(Y, Rno) And CSR(Y, Rno) > 0 And ActiveCulv(Y, Rno) Then
                                            Dim C2 As New Shapes.Path
                                            C2.Name = "PerfRiser"
                                            C2.Cursor = Cursors.Hand
                                            C2.ToolTip = C2.Name & " as Orifice Plate"
                                            sData = ""
                                            C2.Fill = Windows.Media.Brushes.SlateGray
                                            C2.Stroke = Windows.Media.Brushes.SlateGray
                                            C2.StrokeThickness = 8
                                            X1 = CSng(CenterX - ScWidMid * 0.5)
                                            Y1 = CSng(CenterY + CSS(1, Rno) * 0.5 / InchesPerFt)
                                            Y2 = CSng(CenterY - CSS(1, Rno) * 0.5 / InchesPerFt)
                                            X2 = X1
                                            sData = " M " + CStr(XCanvas(X1) - 4) + "," + CStr(YCanvas(Y1))
                                            sData = sData + " L " + CStr(XCanvas(X2) - 4) + "," + CStr(YCanvas(Y2))
                                            C2.Data = Windows.Media.Geometry.Parse(sData)
                                            SchematicDiagram.Children.Add(C2)
                                        End If
                                    Next Y

                                    Dim BarPath As New Windows.Shapes.Path
                                    ' BarCount is the horizontal extent divided by 6 /
                                    ' InchesPerFt, plus 2, rounded with CInt.
                                    Dim BarCount As Integer = CInt(ScWidMid / (6 / InchesPerFt) + 2)
                                    If BarCount > 0 Then
                                        Dim BarY(BarCount * 3 + 1) As Single
                                        Dim BarX(BarCount * 3 + 1) As Single
                                        ' X steps by 3 up to BarCount * 3 - 6, which gives
                                        ' BarCount - 1 bars at X / (BarCount * 3 - 3) of ScWidMid.
                                        ' With BarCount 5, X takes 0, 3, 6 and 9, and the bars sit
                                        ' at 0, 1/4, 1/2 and 3/4 of the width. Only array slots X
                                        ' and X + 1 are used.
                                        For X = 0 To BarCount * 3 - 6 Step 3
                                            BarPath = New Windows.Shapes.Path
                                            BarY(X) = CSng(CenterY - RiserWid * 0.5)
                                            BarY(X + 1) = CSng(CenterY + RiserWid * 0.5)
                                            BarX(X) = CSng(CenterX - ScWidMid * 0.5 + ScWidMid / (BarCount * 3 - 3) * X)
                                            BarX(X + 1) = BarX(X)
                                            BarPath.Stroke = BarBrushV
                                            ' Bar thickness is 2 / InchesPerFt in plot units,
                                            ' scaled to pixels. Each bar is shifted 11 pixels
                                            ' right of its plot position.
                                            BarPath.StrokeThickness = 2 / InchesPerFt * SchematicDiagram.Width / (xMax - xMin)
                                            sData = " M " + CStr(XCanvas(BarX(X)) + 6 + 5) + "," + CStr(YCanvas(BarY(X)))
                                            sData = sData + " L " + CStr(XCanvas(BarX(X + 1)) + 6 + 5) + "," + CStr(YCanvas(BarY(X + 1)))
                                            BarPath.Data = Windows.Media.Geometry.Parse(sData)
                                            SchematicDiagram.Children.Add(BarPath)
                                        Next X
                                    End If

                                    X = IdfIndex
                                    ' Unlike the other water blocks, this fill does not test
                                    ' MaxRiser; it needs the routed level Mel(0, X) above WSEL(1,
                                    ' Rno).
                                    If HydraulicGradeLineOn And StructHGCheck.IsChecked And Mel(0, X) > WSEL(1, Rno) And ActiveP(X) Then
                                        R1 = New Windows.Shapes.Path
                                        R1.ToolTip = GetReturnPeriod(X) + "-yr ws"
                                        R1.IsHitTestVisible = True
                                        R1.Fill = WaterBrush
                                        WaterBrush.Opacity = 0.45
                                        Y1 = CSng(CenterY + RiserWid * 0.5)
                                        Y2 = CSng(CenterY - RiserWid * 0.5)
                                        X1 = CSng(CenterX - ScWidMid * 0.5)
                                        ' The fill width grows with how far Mel sits between
                                        ' WSEL(1, Rno) and WSELUp(1, Rno): with 100 and 102 and
                                        ' Mel at 101, half of ScWidMid is filled. It is capped at
                                        ' ScWidMid, and a zero or negative range fills the full
                                        ' width. In both full cases, EdgeOffset adds 6 pixels at
                                        ' the right end.
                                        Dim HeadRange As Single = WSELUp(1, Rno) - WSEL(1, Rno)
                                        Dim FillWidth As Single
                                        Dim EdgeOffset As Single = 0
                                        If HeadRange > 0 Then
                                            FillWidth = (Mel(0, X) - WSEL(1, Rno)) * ScWidMid / HeadRange
                                            If FillWidth > ScWidMid Then
                                                EdgeOffset = 6
                                                FillWidth = ScWidMid
                                            End If
                                        Else
                                            FillWidth = ScWidMid
                                            EdgeOffset = 6
                                        End If
                                        X2 = X1 + FillWidth
                                        ' The fill extends 6 pixels left of the riser and 12
                                        ' pixels past its top and bottom lines, covering the thick
                                        ' outline.
                                        sData = " M " + CStr(XCanvas(X1) - 6) + "," + CStr(YCanvas(Y1) - 12)
                                        sData = sData + " L " + CStr(XCanvas(X2) + EdgeOffset) + "," + CStr(YCanvas(Y1) - 12)
                                        sData = sData + " L " + CStr(XCanvas(X2) + EdgeOffset) + "," + CStr(YCanvas(Y2) + 12)
                                        sData = sData + " L " + CStr(XCanvas(X1) - 6) + "," + CStr(YCanvas(Y2) + 12)
                                        sData = sData + " L " + CStr(XCanvas(X1) - 6) + "," + CStr(YCanvas(Y1) - 12)
                                        R1.Data = Windows.Media.Geometry.Parse(sData)
                                        SchematicDiagram.Children.Add(R1)
                                    End If
                            End Select

                        End If

                        'This is a restrictor plate
                        If CSRP(1, Rno) > CSI(1, Rno) And
                        CSRP(1, Rno) < (CSI(1, Rno) + CSR(1, Rno) / InchesPerFt) Then
                            ' The plate is drawn only when CSRP(1, Rno) lies strictly between
                            ' CSI(1, Rno) and CSI(1, Rno) + CSR(1, Rno) / InchesPerFt.
                            sData = ""
                            ' The plate is a thick SlateGray mark on the outlet side of the
                            ' structure. It spans plus and minus (CSN / 2 + 0.2) barrels of outlet
                            ' 1's CSS about CenterY.
                            Dim C3 As New Windows.Shapes.Path
                            C3.StrokeThickness = 8
                            C3.Stroke = Windows.Media.Brushes.SlateGray
                            C3.ToolTip = "Restrictor Plate"
                            C3.Name = "Restrictor"
                            If HasWeir Then
                                ' On a Circular riser the plate follows the inner circle on the
                                ' right side as an arc between plus and minus Theta. Sweep flag 1
                                ' sweeps it the opposite way to the left-side arcs.
                                If RiserShape(Rno) = "Circular" Then
                                    Dim R As Single = CSng(RiserWid * 0.5)
                                    Dim HalfSpan As Single = CSng((CSN(1, Rno) * 0.5 + 0.2) * CSS(1, Rno) / InchesPerFt)
                                    Dim Theta As Double = Math.Asin(HalfSpan / (RiserWid * 0.5))
                                    X1 = CSng(CenterX + R * Math.Cos(Theta))
                                    Y1 = CSng(CenterY + R * Math.Sin(Theta))
                                    X2 = X1
                                    Y2 = CSng(CenterY - R * Math.Sin(Theta))
                                    sData = " M " + CStr(XCanvas(X1) - 4) + "," + CStr(YCanvas(Y1))
                                    Dim ArcAngle As Double = Theta * 360 / (2 * Math.PI)
                                    Dim Rx As Single = CSng(R * SchematicDiagram.Width / (xMax - xMin))
                                    Dim Ry As Single = CSng(R * SchematicDiagram.Height / (yMax - yMin))
                                    sData = sData + " A " _
                                        + CStr(Rx) + "," _
                                        + CStr(Ry) + "," _
                                        + CStr(ArcAngle) + ",0,1," _
                                        + CStr(XCanvas(X2) - 4) + "," _
                                        + CStr(YCanvas(Y2))
                                    C3.Data = Windows.Media.Geometry.Parse(sData)
                                    SchematicDiagram.Children.Add(C3)
                                    ' Continue For moves straight to the next outlet and skips the
                                    ' straight plate below, which is the last step of the Culvert
                                    ' case.
                                    Continue For
                                End If
                                'box riser
                                X1 = CSng(CenterX + ScWidMid * 0.5)
                            Else
                                ' With a Box riser the plate goes at CenterX + ScWidMid / 2.
                                ' Without a Riser weir, the chamber layout uses that same inner
                                ' face, and the headwall layout moves it half a FrontOffset to the
                                ' left.
                                If StorageType(2, Rno) Then
                                    X1 = CSng(CenterX + ScWidMid * 0.5)
                                Else
                                    X1 = CSng(CenterX + ScWidMid * 0.5 - FrontOffset * 0.5)
                                End If
                            End If
                            ' The straight plate spans the same barrel-based height as the arc.
                            ' With CSN 2 it reaches 1.2 barrels on each side of centre.
                            Y1 = CSng(CenterY + (CSN(1, Rno) * 0.5 + 0.2) * CSS(1, Rno) / InchesPerFt)
                            Y2 = CSng(CenterY - (CSN(1, Rno) * 0.5 + 0.2) * CSS(1, Rno) / InchesPerFt)
                            X2 = X1
                            sData = " M " + CStr(XCanvas(X1) - 4) + "," + CStr(YCanvas(Y1))
                            sData = sData + " L " + CStr(XCanvas(X2) - 4) + "," + CStr(YCanvas(Y2))
                            C3.Data = Windows.Media.Geometry.Parse(sData)
                            SchematicDiagram.Children.Add(C3)
                        End If

                    Case "Orifice"
                        ' An orifice without CSM set is drawn as short barrels, FrontOffset long
                        ' and centred on CenterX. Orifices with CSM set are drawn as wall openings
                        ' in the riser blocks instead.
                        If Not CSM(Outlet, Rno) Then
                            'Round Orifice
                            Dim PipeText As String = ""
                            If CSR(Outlet, Rno) = CSS(Outlet, Rno) Then
                                PipeText = Format(CSR(Outlet, Rno), "0.##") + "-" + UnitIn
                            Else
                                PipeText = Format(CSR(Outlet, Rno), "0") + " x " + Format(CSS(Outlet, Rno), "0") + "-" + UnitIn
                            End If
                            For CulvertCount = CInt(CSN(Outlet, Rno)) To 1 Step -1
                                ' XX1 was set from this outlet's CSN before the Select Case, so
                                ' the barrels stack around CenterY the same way culvert barrels
                                ' do.
                                XX1 += 1
                                Dim C2 As New Windows.Shapes.Line
                                C2.Name = "Orifice" & Format(Outlet, "0")
                                C2.Cursor = Cursors.Hand
                                If CSR(Outlet, Rno) = CSS(Outlet, Rno) Then
                                    PipeText = Format(CSR(Outlet, Rno), "0.##") + "-" + UnitIn
                                Else
                                    PipeText = Format(CSR(Outlet, Rno), "0") + " x " + Format(CSS(Outlet, Rno), "0") + "-" + UnitIn
                                End If
                                C2.ToolTip = PipeText + " Orifice"
                                C2.StrokeThickness = CSS(Outlet, Rno) / InchesPerFt * SchematicDiagram.Width / (xMax - xMin)
                                If CSR(Outlet, Rno) = CSS(Outlet, Rno) Then
                                    C2.Stroke = PipeBrush
                                Else
                                    C2.Stroke = Windows.Media.Brushes.LightGray
                                End If
                                C2.Opacity = 0.8
                                Ystart = CSng(C2.StrokeThickness * XX1)
                                C2.X1 = XCanvas(CSng(CenterX - FrontOffset * 0.5))
                                C2.Y1 = YCanvas(CenterY) + Ystart
                                C2.X2 = XCanvas(CSng(CenterX + FrontOffset * 0.5))
                                C2.Y2 = C2.Y1
                                SchematicDiagram.Children.Add(C2)
                            Next CulvertCount
                        End If

                    Case "Perf"
                        ' Perforated riser: RiserWid is reset to 2 * SIFeetFactor and raised to
                        ' outlet 1's stack height when CSM is set for this outlet. RiserWid is
                        ' shared, so any outlet drawn after this one sees the new value.
                        RiserWid = 2 * SIFeetFactor
                        Dim H As Single = (CSS(1, Rno) * CSN(1, Rno) + CSS(1, Rno)) / InchesPerFt
                        If CSM(Outlet, Rno) And RiserWid < H Then RiserWid = H
                        Dim E1 As New Windows.Shapes.Ellipse
                        E1.Name = "PerfRiser"
                        E1.Cursor = Cursors.Hand
                        E1.ToolTip = E1.Name
                        E1.StrokeThickness = 12
                        E1.Opacity = 1
                        E1.Fill = Windows.Media.Brushes.LightGray
                        E1.Stroke = Windows.Media.Brushes.DarkGray
                        ' Drawn as a circle with diameter RiserWid on both axes and a 12-pixel
                        ' rim, centred on the plot centre.
                        Y1 = CSng(YCanvas(CenterY + RiserWid * 0.5))
                        Y2 = CSng(YCanvas(CenterY - RiserWid * 0.5))
                        X1 = CSng(XCanvas(CenterX - RiserWid * 0.5))
                        X2 = CSng(XCanvas(CenterX + RiserWid * 0.5))
                        E1.Height = Y2 - Y1
                        E1.Width = X2 - X1
                        Canvas.SetLeft(E1, X1)
                        Canvas.SetTop(E1, Y1)
                        SchematicDiagram.Children.Add(E1)
                End Select
            End If
        Next Outlet

        X = IdfIndex
        ' And binds tighter than Or. The legend shows when the water display is fully enabled with
        ' a positive MaxRiser(0, X), and also, on its own, whenever MaxRiser(0, X) exceeds WSEL(1,
        ' Rno).
        If MaxRiser(0, X) > 0 And StructHGCheck.IsChecked And ActiveP(X) And HydraulicGradeLineOn Or MaxRiser(0, X) > WSEL(1, Rno) Then
            ' LegendBrush has the same colour as WaterBrush but is a separate instance, so the
            ' opacity changes made above do not reach it.
            Dim LegendBrush As New SolidColorBrush(Color.FromRgb(37, 141, 218))
            SchematicText = New Label
            SchematicText.ToolTip = "<-- Select Return Period by clicking on Trial Route Table"
            SchematicText.Content = Chr(151) + Chr(151)
            SchematicText.Foreground = LegendBrush
            SchematicText.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            SchematicText.FontSize = 18
            SchematicText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            CurrentSize = SchematicText.DesiredSize
            ' The legend starts 5 % in from the left edge and 95 % of the way down. Its text label
            ' follows immediately after the measured width of the coloured mark.
            Dim LX1 As Double = 0.05 * SchematicDiagram.Width
            Dim LY1 As Double = 0.95 * SchematicDiagram.Height
            Canvas.SetLeft(SchematicText, LX1)
            Canvas.SetTop(SchematicText, LY1)
            SchematicDiagram.Children.Add(SchematicText)
            LX1 += CurrentSize.Width
            Dim RP As String = GetReturnPeriod(X)
            SchematicText = New Label
            SchematicText.Content = RP + "-yr Water Surface"
            SchematicText.ToolTip = "<-- Select Return Period by clicking on Trial Route Table"
            SchematicText.Foreground = Windows.Media.Brushes.DarkSlateGray
            SchematicText.FontFamily = New System.Windows.Media.FontFamily("Arial")
            SchematicText.FontSize = 14
            SchematicText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            CurrentSize = SchematicText.DesiredSize
            Canvas.SetLeft(SchematicText, LX1)
            Canvas.SetTop(SchematicText, LY1)
            SchematicDiagram.Children.Add(SchematicText)

            ' Selects the first TrialRoutGrid row whose header matches the return period, keeping
            ' the table in step with the schematic. With no match, the selection is left as it
            ' was.
            For Y = 0 To TrialRoutGrid.Rows.Count - 1
                If TrialRoutGrid.RowHeaders(Y, 0) = GetReturnPeriod(X) Then
                    TrialRoutGrid.Select(Y, -1)
                    Exit For
                End If
            Next Y
        End If
        SchematicText = New Label
        SchematicText.Content = "Click on a structure to select."
        SchematicText.Foreground = Windows.Media.Brushes.Black
        SchematicText.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
        SchematicText.FontSize = 11
        SchematicText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        CurrentSize = SchematicText.DesiredSize
        ' Right-aligned hint, 1.5 % of the width from the right edge, with the same top as the
        ' legend.
        X1 = CSng(SchematicDiagram.Width - 0.015 * SchematicDiagram.Width - CurrentSize.Width)
        Y1 = CSng(0.95 * SchematicDiagram.Height)
        Canvas.SetLeft(SchematicText, X1)
        Canvas.SetTop(SchematicText, Y1)
        SchematicDiagram.Children.Add(SchematicText)

        ' Three named, clickable TextBlocks sit around the canvas centre. Front ends 0.9 of its
        ' own width left of centre, Side is centred, and Plan starts one of its own widths right
        ' of centre. Plan is LightGray while the other two are DarkGray.
        Dim SchematicLabel As New TextBlock
        SchematicLabel.Text = "Front"
        SchematicLabel.Name = "Front"
        SchematicLabel.Cursor = Cursors.Hand
        SchematicLabel.IsHitTestVisible = True
        SchematicLabel.Foreground = Windows.Media.Brushes.DarkGray
        SchematicLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        SchematicLabel.FontSize = 18
        SchematicLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        CurrentSize = SchematicLabel.DesiredSize
        X1 = CSng(SchematicDiagram.Width * 0.5)
        Y1 = CSng(SchematicDiagram.Height * 0.95)
        ' Front's left edge is 1.9 of its own widths left of the centre, so its right edge is 0.9
        ' of a width short of Side.
        Canvas.SetLeft(SchematicLabel, X1 - 1.9 * CurrentSize.Width)
        Canvas.SetTop(SchematicLabel, Y1)
        SchematicDiagram.Children.Add(SchematicLabel)

        SchematicLabel = New TextBlock()
        SchematicLabel.Text = "Side"
        SchematicLabel.Name = "Side"
        SchematicLabel.Cursor = Cursors.Hand
        SchematicLabel.IsHitTestVisible = True
        SchematicLabel.Foreground = Windows.Media.Brushes.DarkGray
        SchematicLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        SchematicLabel.FontSize = 18
        SchematicLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        CurrentSize = SchematicLabel.DesiredSize
        ' X1 and Y1 still hold the canvas centre and the 95 % height from the Front label, so Side
        ' and Plan line up with it.
        Canvas.SetLeft(SchematicLabel, X1 - 0.5 * CurrentSize.Width)
        Canvas.SetTop(SchematicLabel, Y1)
        SchematicDiagram.Children.Add(SchematicLabel)

        SchematicLabel = New TextBlock()
        SchematicLabel.Text = "Plan"
        SchematicLabel.Name = "Plan"
        SchematicLabel.Cursor = Cursors.Hand
        SchematicLabel.IsHitTestVisible = True
        SchematicLabel.Foreground = Windows.Media.Brushes.LightGray
        SchematicLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        SchematicLabel.FontSize = 18
        SchematicLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        CurrentSize = SchematicLabel.DesiredSize
        Canvas.SetLeft(SchematicLabel, X1 + 1 * CurrentSize.Width)
        Canvas.SetTop(SchematicLabel, Y1)
        SchematicDiagram.Children.Add(SchematicLabel)

        Finally
            ' Restores the caller's culture whether drawing finished, exited early or threw.
            System.Threading.Thread.CurrentThread.CurrentCulture = SavedCulture
        End Try
    End Sub

End Class
