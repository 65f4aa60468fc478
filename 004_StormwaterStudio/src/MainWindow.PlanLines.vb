' Renders pipe reaches and a crossing onto Canvas1 as WPF Line shapes, converting model units to
' canvas pixels through XCanvas, YCanvas and the Canvas1.Width / (xMax - xMin) scale.
' DrawGraphicLines adds one line per parallel barrel of a reach and colors it by editing state,
' material and, when results are current, by checks against velocity, capacity and slope limits,
' with a tooltip that summarizes the reach. DrawCrossing styles the shared CrossLine element, adds
' it to the canvas and then calls AddCrossingLabels, which reads CrossLine's pixel endpoints to
' place the crossing's Id label and, while editing, its A and B end labels. ShowSurface switches
' all of them to a thin, dashed, lighter style. Both loops count with module fields, so these
' calls change MainMod.ConnectingScanIndex and MainMod.CursorX.
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports Microsoft.VisualBasic
Imports System.Windows.Media.Animation
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF
Imports System.Math
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports System.Windows.Input

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Draws reach L as BaseNodeCount(L) parallel horizontal lines, each then rotated by
    ''' GetScrAngle(L) about the reach's start point in canvas pixels. It reads only MainMod arrays
    ''' indexed by L and window state, and it adds children to Canvas1 without removing earlier
    ''' ones.
    ''' </summary>
    Public Sub DrawGraphicLines(L As Integer) 'L = Line No

        Dim MX As Double = 0.0, Lu As Double = 0.0
        Dim Cover As Boolean = False, Y0 As Single, MLi As Line
        Dim StHeigh As Single

        ' Y0 starts one step below the first offset and rises by 1 on each pass, so barrel offsets
        ' are centered on zero: for 3 barrels Y0 runs -1, 0, 1; for 2 it runs -0.5, 0.5; for 1 it
        ' is 0.
        Y0 = (MainMod.BaseNodeCount(L) - 1) * -0.5 - 1
        ' The loop counter is a module field, so it is left at 0 after the call.
        For MainMod.ConnectingScanIndex = MainMod.BaseNodeCount(L) To 1 Step -1
            Y0 += 1 'increase y shift
            MLi = New Line()
            ' A zero span falls back to MnPS converted from inches to feet, and the width is then
            ' scaled to pixels. For example, a 2 ft span on a 1000 px canvas covering 400 ft gives
            ' 5 px.
            If MainMod.PSpan(L) = 0 Then
                PipeSpan = MainMod.MnPS / MainMod.InchesPerFt
            Else
                PipeSpan = MainMod.PSpan(L)
            End If
            PipeSpan = PipeSpan * Canvas1.Width / (xMax - xMin)
            MLi.StrokeThickness = PipeSpan
            ' Keeps every barrel at least 5 px wide whatever the zoom.
            If MLi.StrokeThickness < 5 Then
                MLi.StrokeThickness = 5
            End If

            Dim ToolTipSt As String = ""

            ' The tooltip holds the length, then the rise in inches (or rise x span plus a shape
            ' word for non-circular types), is prefixed by the barrel count when there is more
            ' than one barrel, and ends with the slope. LType 3 and any other unlisted type get no
            ' shape word.
            ToolTipSt = Format(MainMod.ReachLengths(L), MainMod.UnitFormatB) & " " & MainMod.UnitFeet & " "


            If MainMod.LType(L) = 0 Then
                ToolTipSt &= Format(MainMod.PRise(L) * MainMod.InchesPerFt, "0")
                ToolTipSt &= " " & MainMod.UnitIn
            Else
                ToolTipSt &= Format(MainMod.PRise(L) * MainMod.InchesPerFt, "0") & " x " & Format(MainMod.PSpan(L) * MainMod.InchesPerFt, "0")
                ToolTipSt &= " " & MainMod.UnitIn
                Select Case MainMod.LType(L)
                    Case 1
                        ToolTipSt &= " Rect"
                    Case 2
                        ToolTipSt &= " Ellipt"
                    Case 4
                        ToolTipSt &= " Arch"
                End Select
            End If

            If MainMod.BaseNodeCount(L) > 1 Then
                ToolTipSt = Format(MainMod.BaseNodeCount(L), "0") & " @ " & ToolTipSt
            End If

            ' SLInv is a fraction, so 0.005 becomes 0.5 before it is shown as a percent.
            ToolTipSt &= " @ " & Format(MainMod.SLInv(L) * 100, MainMod.UnitFormat) & "%"

            If Not ShowSurface Then
                MLi.Opacity = 1
                ' The line being edited in the grid skips all result coloring and warnings.
                ' Rectangular (LType 1) lines use a semi-transparent dark red and the others use
                ' EditLineBrush. In this branch Lu stays 0.
                If GridEditing And L = MainMod.LineNo Then
                    If MainMod.LType(L) = 1 Then
                        MLi.Stroke = Brushes.DarkRed
                        MLi.Opacity = 0.6
                    Else
                        MLi.Stroke = MainMod.EditLineBrush
                    End If
                Else
                    ' Inlet type 7 with edge 0 sets Lu to -0.75 times the stroke width. Because X2
                    ' subtracts Lu, this lengthens the line, so an 8 px stroke ends 6 px further
                    ' on.
                    If MainMod.Inltype(L) = 7 Then
                        If MainMod.InlEdge(L) = 0 Then
                            Lu = MLi.StrokeThickness * -0.75
                        Else
                            Lu = 0
                        End If
                    End If
                    ' Rectangular lines pick a fixed color from whichever material brush is
                    ' current (compared by reference) and flag warnings in gold. Other types use
                    ' LineBrush and CautionLineBrush.
                    If MainMod.LType(L) = 1 Then
                        If MainMod.LineBrush Is MainMod.MetalBrush Then
                            MLi.Stroke = Brushes.LightSteelBlue
                        ElseIf MainMod.LineBrush Is MainMod.ConcreteBrush Then
                            MLi.Stroke = Brushes.LightGray
                        Else
                            MLi.Stroke = Brushes.DimGray
                        End If
                        ' Checks run only when results are current, and each enabled check that
                        ' fails appends its own tooltip line. Several can fire together, and the
                        ' color is the same either way. Velocity uses the mean of the upstream and
                        ' downstream velocities, compared with VD and VDMax.
                        If MainMod.ResultsAreCurrent Then
                            If NotifyVD.IsChecked AndAlso (MainMod.VUp(L) + MainMod.VDn(L)) * 0.5 < MainMod.VD Then
                                MLi.Stroke = Brushes.Gold
                                ToolTipSt &= vbCr & "Velocity below Minimum"
                            End If
                            If NotifyVD.IsChecked AndAlso (MainMod.VUp(L) + MainMod.VDn(L)) * 0.5 > MainMod.VDMax Then
                                MLi.Stroke = Brushes.Gold
                                ToolTipSt &= vbCr & "Velocity above Maximum"
                            End If
                            If NotifyCap.IsChecked AndAlso MainMod.QCh(L) > MainMod.QCap(L) Then
                                MLi.Stroke = Brushes.Gold
                                ToolTipSt &= vbCr & "Q greater than Capacity"
                            End If
                            ' Slope limits are in percent with a 0.01 tolerance, so with MinSlope
                            ' 0.5 a slope of 0.495 % is not flagged but 0.48 % is.
                            If NotifySlope.IsChecked AndAlso MainMod.SLInv(L) * 100 < MainMod.MinSlope - 0.01 Then
                                MLi.Stroke = Brushes.Gold
                                ToolTipSt &= vbCr & "Slope below Minimum"
                            End If
                            If NotifySlope.IsChecked AndAlso MainMod.SLInv(L) * 100 > MainMod.MaxSlope + 0.01 Then
                                MLi.Stroke = Brushes.Gold
                                ToolTipSt &= vbCr & "Slope above Maximum"
                            End If
                        End If
                    Else
                        MLi.Stroke = MainMod.LineBrush
                        If MainMod.ResultsAreCurrent Then
                            If NotifyVD.IsChecked AndAlso (MainMod.VUp(L) + MainMod.VDn(L)) * 0.5 < MainMod.VD Then
                                MLi.Stroke = MainMod.CautionLineBrush
                                ToolTipSt &= vbCr & "Velocity below Minimum"
                            End If
                            If NotifyVD.IsChecked AndAlso (MainMod.VUp(L) + MainMod.VDn(L)) * 0.5 > MainMod.VDMax Then
                                MLi.Stroke = MainMod.CautionLineBrush
                                ToolTipSt &= vbCr & "Velocity above Maximum"
                            End If
                            If NotifyCap.IsChecked AndAlso MainMod.QCh(L) > MainMod.QCap(L) Then
                                MLi.Stroke = MainMod.CautionLineBrush
                                ToolTipSt &= vbCr & "Q greater than Capacity"
                            End If
                            If NotifySlope.IsChecked AndAlso MainMod.SLInv(L) * 100 < MainMod.MinSlope - 0.01 Then
                                MLi.Stroke = MainMod.CautionLineBrush
                                ToolTipSt &= vbCr & "Slope below Minimum"
                            End If
                            If NotifySlope.IsChecked AndAlso MainMod.SLInv(L) * 100 > MainMod.MaxSlope + 0.01 Then
                                MLi.Stroke = MainMod.CautionLineBrush
                                ToolTipSt &= vbCr & "Slope above Maximum"
                            End If
                        End If
                    End If
                End If
            Else
                ' Surface view ignores editing and results: lines are a fixed 2.5 px dashed
                ' stroke, and no warnings reach the tooltip.
                MLi.Stroke = MainMod.LineBrush
                MLi.StrokeThickness = 2.5
                MLi.StrokeDashArray = MainMod.LineDashArray
            End If

            ' This is computed after the surface override, so barrels are spaced 1.1 widths of the
            ' final stroke. For example, a 10 px stroke with Y0 = 1 gives an 11 px offset.
            StHeigh = MLi.StrokeThickness * 1.1 * Y0

            ' Every barrel of reach L gets the same three-digit name, so L = 7 gives "Line007" for
            ' all of its barrels.
            MLi.Name = "Line" & Format(L, "000")
            MLi.Cursor = Cursors.Hand
            MLi.ToolTip = ToolTipSt

            ' Lines with inlet type 8 get a round end cap unless LType is 3.
            If MainMod.Inltype(L) = 8 And MainMod.LType(L) <> 3 Then
                MLi.StrokeEndLineCap = PenLineCap.Round
            End If

            ' The line is drawn horizontal (Y2 = Y1), extended 1 px past the reach's start and
            ' end, and only the rotation sets its direction. MX stays 0.
            MLi.X1 = XCanvas(MainMod.ReachStartXs(L)) + MX - 1
            MLi.Y1 = YCanvas(MainMod.YcrdD(L)) + StHeigh
            MLi.X2 = XCanvas(MainMod.ReachStartXs(L) + MainMod.ReachLengths(L)) - Lu + 1
            MLi.Y2 = MLi.Y1

            ' The rotation is centered on the unshifted start point, so the barrels' vertical
            ' offsets turn with the line and stay perpendicular to it.
            Dim Rt As New RotateTransform

            Rt.CenterX = XCanvas(MainMod.ReachStartXs(L))
            Rt.CenterY = YCanvas(MainMod.YcrdD(L))
            Rt.Angle = GetScrAngle(L)

            MLi.RenderTransform = Rt
            Canvas1.Children.Add(MLi)
        Next
    End Sub

    ''' <summary>
    ''' Restyles and re-adds the shared CrossLine element. It must not already be in
    ''' Canvas1.Children, because WPF throws when an element that already has a parent is added
    ''' again.
    ''' </summary>
    Public Sub DrawCrossing()
        Dim CrossingId As String = ""

        ' Uses the same width rule as the reaches, with a 4 px minimum.
        If MainMod.Crossing.Wid = 0 Then
            PipeSpan = MainMod.MnPS / MainMod.InchesPerFt
        Else
            PipeSpan = MainMod.Crossing.Wid
        End If
        PipeSpan = PipeSpan * Canvas1.Width / (xMax - xMin)
        CrossLine.StrokeThickness = PipeSpan
        If CrossLine.StrokeThickness < 4 Then
            CrossLine.StrokeThickness = 4
        End If

        CrossLine.X1 = XCanvas(MainMod.Crossing.X1)
        CrossLine.X2 = XCanvas(MainMod.Crossing.X2)
        CrossLine.Y1 = YCanvas(MainMod.Crossing.Y1)
        CrossLine.Y2 = YCanvas(MainMod.Crossing.Y2)

        CrossLine.Cursor = Cursors.Hand

        CrossingId = "Crossing"

        ' Shape 0 shows a diameter and shape 1 shows height x width. Any other shape value leaves
        ' just "Crossing".
        If MainMod.Crossing.Shape = 0 Then
            CrossingId = "Circular " & CrossingId
            CrossingId = CrossingId & " @ " & Format(MainMod.Crossing.Wid * MainMod.InchesPerFt, "0")
            CrossingId &= " " & MainMod.UnitIn & " dia"
        ElseIf MainMod.Crossing.Shape = 1 Then
            CrossingId = "Rectangular " & CrossingId
            CrossingId = CrossingId & " @ " & Format(MainMod.Crossing.Ht * MainMod.InchesPerFt, "0")
            CrossingId &= " x " & Format(MainMod.Crossing.Wid * MainMod.InchesPerFt, "0")
            CrossingId &= " " & MainMod.UnitIn
        End If

        CrossLine.ToolTip = CrossingId
        CrossLine.StrokeEndLineCap = PenLineCap.Round
        CrossLine.StrokeStartLineCap = PenLineCap.Round
        CrossLine.Opacity = 0.8

        ' Both modes use the same colors and dash pattern; surface mode only narrows the stroke to
        ' 3 px.
        If Not ShowSurface Then
            CrossLine.StrokeDashArray = MainMod.CrossDashArray
            If ImEditingCrossing Then
                CrossLine.Stroke = MainMod.EditLineColor
            Else
                CrossLine.Stroke = MainMod.CrossingColor
            End If
        Else
            If ImEditingCrossing Then
                CrossLine.Stroke = MainMod.EditLineColor
            Else
                CrossLine.Stroke = MainMod.CrossingColor
            End If
            CrossLine.StrokeThickness = 3
            CrossLine.StrokeDashArray = MainMod.CrossDashArray
        End If
        Canvas1.Children.Add(CrossLine)

        ' This must follow the coordinate assignments above, because the end labels are placed
        ' from CrossLine's X1, Y1, X2 and Y2.
        AddCrossingLabels()
    End Sub
    ''' <summary>
    ''' Adds the crossing's Id label, placed by CrossIdLabelPos from its measured size. While
    ''' editing, it also adds "A" and "B" labels, named Crossing1 and Crossing2, at the two ends.
    ''' </summary>
    Public Sub AddCrossingLabels()
        Dim IL As New Label
        Dim ILSize As New Size

        IL.Content = MainMod.Crossing.Id
        If Not ShowSurface Then
            IL.Foreground = Brushes.Black
        Else
            IL.Foreground = Brushes.LightGray
        End If
        IL.FontFamily = New FontFamily("Arial")
        ' The font size is 3 ft (through SiFeetFactor) converted to pixels, with a 10 px minimum.
        IL.FontSize = 3 * MainMod.SiFeetFactor * Canvas1.Width / (xMax - xMin)
        If IL.FontSize < 10 Then
            IL.FontSize = 10
        End If
        ' Measuring against an unbounded size fills DesiredSize before layout, and CrossIdLabelPos
        ' needs that size to place the label.
        IL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        ILSize = IL.DesiredSize

        Canvas.SetLeft(IL, CrossIdLabelPos(ILSize, IL).X)
        Canvas.SetTop(IL, CrossIdLabelPos(ILSize, IL).Y)
        Canvas1.Children.Add(IL)

        If ImEditingCrossing Then
            ' The counter is a module field and is left at 3 after the loop.
            For MainMod.CursorX = 1 To 2
                Dim CL As New Label

                If MainMod.CursorX = 1 Then
                    CL.Content = "A"
                Else
                    CL.Content = "B"
                End If
                CL.Name = "Crossing" & MainMod.CursorX.ToString
                If Not ShowSurface Then
                    CL.Foreground = Brushes.Black
                Else
                    CL.Foreground = Brushes.LightGray
                End If
                CL.FontFamily = New FontFamily("Arial")
                ' End labels scale with the crossing width when it exceeds the 1 ft equivalent,
                ' and otherwise use 3 ft. The minimum is 12 px.
                If MainMod.Crossing.Wid > 1 * MainMod.SiFeetFactor Then
                    CL.FontSize = MainMod.Crossing.Wid * Canvas1.Width / (xMax - xMin)
                Else
                    CL.FontSize = 3 * MainMod.SiFeetFactor * Canvas1.Width / (xMax - xMin)
                End If

                If CL.FontSize < 12 Then CL.FontSize = 12

                CL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                ILSize = CL.DesiredSize

                ' dx and dy are in model units, and only their signs are used.
                Dim dx As Single = MainMod.Crossing.X2 - MainMod.Crossing.X1
                Dim dy As Single = MainMod.Crossing.Y2 - MainMod.Crossing.Y1
                Dim shftx As Single, shfty As Single


                ' Shifts are in units of the label's own size. End A gets -2 widths when dx >= 0
                ' and +1 otherwise, and end B gets the reverse. With a 20 px wide label and dx >=
                ' 0, A's left edge is 40 px left of X1 and B's left edge is 20 px right of X2. A
                ' shfty of -1 lifts the label so its bottom sits at the end point; 0 hangs it
                ' below.
                If MainMod.CursorX = 1 Then
                    Select Case dx
                        Case Is >= 0
                            shftx = -2
                            Select Case dy
                                Case Is >= 0
                                    shfty = 0
                                Case Else
                                    shfty = -1
                            End Select
                        Case Else
                            shftx = 1
                            Select Case dy
                                Case Is >= 0
                                    shfty = 0
                                Case Else
                                    shfty = -1
                            End Select
                    End Select
                Else
                    Select Case dx
                        Case Is >= 0
                            shftx = 1
                            Select Case dy
                                Case Is >= 0
                                    shfty = -1
                                Case Else
                                    shfty = 0
                            End Select
                        Case Else
                            shftx = -2
                            Select Case dy
                                Case Is >= 0
                                    shfty = -1
                                Case Else
                                    shfty = 0
                            End Select
                    End Select
                End If

                If MainMod.CursorX = 1 Then
                    Canvas.SetLeft(CL, CrossLine.X1 + shftx * ILSize.Width)
                    Canvas.SetTop(CL, CrossLine.Y1 + shfty * ILSize.Height)
                Else
                    Canvas.SetLeft(CL, CrossLine.X2 + shftx * ILSize.Width)
                    Canvas.SetTop(CL, CrossLine.Y2 + shfty * ILSize.Height)
                End If

                Canvas1.Children.Add(CL)
            Next

        End If
    End Sub
End Class
