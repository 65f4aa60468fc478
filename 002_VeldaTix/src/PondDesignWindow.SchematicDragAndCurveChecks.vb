' Handles mouse work on the outlet schematic canvas and replots charts when checkboxes change.
' While IsDragging is True, MouseMove turns cursor movement into edits of the outlet geometry
' arrays for the structure picked by HitPathName and ResizeStructure. After each edit it calls
' PlotNewSchematic to redraw and SetupOutletsInput to refresh the input grid. StartX and StartY
' are shared drag state: each move measures Dx and Dy against them and then resets them, so every
' delta is incremental. PreviewMouseUp ends the drag and, unless Resize is set, hit-tests the
' click to select the outlet that was clicked.
Imports System.Windows
Imports System.Windows.Shapes
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

#Region "Schematic Diagram"
    Private Sub SchematicDiagram_MouseMove(sender As Object, e As MouseEventArgs) Handles SchematicDiagram.MouseMove
        ' MousePoint is in canvas pixels; XWorld and YWorld map it to drawing units, which the
        ' labels show in UnitFeet.
        MousePoint = Mouse.GetPosition(SchematicDiagram)
        ' The offset is the midpoint of the x range, so the label reads zero at the centre of the
        ' drawing; for example, xMin = 0 and xMax = 20 give an offset of 10.
        Dim xOffset As Double = xMin + (xMax - xMin) * 0.5
        Dim yOffset As Double = yMin + (yMax - yMin) * 0.5
        SchematicXLabel.Content = "X = " & Format(XWorld(MousePoint.X) - xOffset, UnitFormat) & " " & UnitFeet
        ' In plan view of pond outlet works, the zero elevation is banished from graph origin.
        ' show Y relative to YMin.
        If PlanView Then
            ' In plan view, Y is centred on the midpoint of the y range, the same way X is.
            SchematicYLabel.Content = "Y = " & Format(YWorld(MousePoint.Y) - yOffset, UnitFormat) & " " & UnitFeet
        Else
            ' Other views show the raw elevation, because there Y is a true stage.
            SchematicYLabel.Content = "Y = " & Format(YWorld(MousePoint.Y), UnitFormat) & " " & UnitFeet
        End If

        ' Dx and Dy are measured from the position of the previous move event, not from where the
        ' drag began, because StartX and StartY are reset at the end of every move.
        If IsDragging Then
            ' Compute changes in x and y
            Dx = XWorld(MousePoint.X) - StartX
            Dy = YWorld(MousePoint.Y) - StartY

            Select Case HitPathName ' Determine which structure selected
                Case "ChandleRt", "HhandleRt", "ChandleLt", "HhandleLt"     'Drag top of circle/half-circle riser or width of box riser
                    ' Heights are accepted only above Ele(0, Rno) and at or below
                    ' CurrentTopOfPond(Rno). Movement outside that band changes nothing, but the
                    ' start point is still reset below, so the ignored movement is dropped rather
                    ' than stored up.
                    If (YWorld(MousePoint.Y) > Ele(0, Rno) And YWorld(MousePoint.Y) <= CurrentTopOfPond(Rno)) Then
                        Select Case ResizeStructure
                            Case "Riser"
                                ' For a sloped riser, WSEL jumps to the cursor elevation, while
                                ' WSELUp moves by the same step Dy. For example, WSELUp = 10 and
                                ' Dy = 0.5 give 10.5.
                                If RiserShape(Rno) = "Sloped" Then
                                    WSEL(CurrentOutlet, Rno) = YWorld(MousePoint.Y)
                                    WSELUp(CurrentOutlet, Rno) = WSELUp(CurrentOutlet, Rno) + Dy
                                Else
                                    WSEL(CurrentOutlet, Rno) = YWorld(MousePoint.Y)
                                End If
                            Case "Rectangular", "Broad Crested", "V-notch", "Cipoletti"
                                WSEL(CurrentOutlet, Rno) = YWorld(MousePoint.Y)
                            Case "Culvert", "Orifice"
                                ' For shape codes 0 and 2, the rise CSR is the cursor height above
                                ' the invert CSI, converted to inches and rounded, with a floor of
                                ' 1. For example, cursor 103.5 and CSI 102 give 18 inches.
                                If CulvShape(CurrentOutlet, Rno) = 0 Or CulvShape(CurrentOutlet, Rno) = 2 Then
                                    'Box or Arch culverts
                                    CSR(CurrentOutlet, Rno) = (YWorld(MousePoint.Y) - CSI(CurrentOutlet, Rno)) * InchesPerFt
                                    CSR(CurrentOutlet, Rno) = CInt(CSR(CurrentOutlet, Rno))
                                    If CSR(CurrentOutlet, Rno) < 1 Then CSR(CurrentOutlet, Rno) = 1
                                    ' A box culvert keeps its span equal to its rise while this
                                    ' handle is dragged.
                                    If CulvShape(CurrentOutlet, Rno) = 0 Then     'Box Culvert
                                        CSS(CurrentOutlet, Rno) = CSR(CurrentOutlet, Rno)
                                    End If
                                Else
                                    'Elliptical and Pipe Arch culverts
                                    If (CInt((YWorld(MousePoint.Y) - CSI(CurrentOutlet, Rno)) * InchesPerFt) <> CSS(CurrentOutlet, Rno)) Then
                                        CSR(CurrentOutlet, Rno) = (YWorld(MousePoint.Y) - CSI(CurrentOutlet, Rno)) * InchesPerFt
                                        CSR(CurrentOutlet, Rno) = CInt(CSR(CurrentOutlet, Rno))
                                        If CSR(CurrentOutlet, Rno) < 1 Then CSR(CurrentOutlet, Rno) = 1
                                    End If
                                End If
                            Case "Perf"
                                'Perforated riser
                                If HitPathName.Contains("handleRt") Then
                                    CSI(CurrentOutlet, Rno) = YWorld(MousePoint.Y)
                                ElseIf HitPathName.Contains("handleLt") Then
                                    RL(CurrentOutlet, Rno) = YWorld(MousePoint.Y) - CSI(CurrentOutlet, Rno)
                                    If RL(CurrentOutlet, Rno) < (CSR(CurrentOutlet, Rno) / InchesPerFt) Then RL(CurrentOutlet, Rno) = (CSR(CurrentOutlet, Rno) / InchesPerFt)
                                End If
                        End Select

                        'Redraw the outlet schematic
                        PlotNewSchematic()

                        'update values in the outlets input spreadsheet
                        SetupOutletsInput()
                    End If
                ' The drawing is symmetric about its centre, so moving one edge by Dx changes the
                ' width by 2·Dx. Dragging the left edge leftward gives a negative Dx, so the code
                ' subtracts it to widen the structure.
                Case "CVhandleRt", "VhandleRt", "CVhandleLt", "VhandleLt"   'Drag width of riser/weir/culvert/orifice
                    ' Drag width or RHS of drawing
                    If Math.Abs(Dx) > 0 Then
                        Select Case ResizeStructure
                            Case "Riser"
                                If HitPathName.EndsWith("Lt") Then
                                    RiserWid = RiserWid - (Dx * 2)
                                Else
                                    RiserWid = RiserWid + (Dx * 2)
                                End If
                                ' Geometry is recomputed only while the new width lies strictly
                                ' between 2·SIFeetFactor and TotalXd.
                                If RiserWid > (2 * SIFeetFactor) And RiserWid < (TotalXd) Then

                                    ' Riser width (x) can not fall below sum of WSL(X) for all weirs
                                    Dim WLoss As Single = 0
                                    ' WLoss adds up the wall length taken by each active weir in
                                    ' slots 2 to MaxOutlets that has WSM set and positive WSEL and
                                    ' WSL.
                                    For Y = 2 To MaxOutlets
                                        If WSM(Y, Rno) And _
                                            WSEL(Y, Rno) > 0 And _
                                            WSL(Y, Rno) > 0 And _
                                            ActiveWeir(Y, Rno) = True Then
                                            If WType(Y, Rno) = "V-notch" Then
                                                'WSL is length of axis at base of v-notch (i.e. angle is zero)
                                                Dim x2 As Double = (WSL(Y, Rno) * 0.5) * 2 * Math.PI / 360     ' Calculate X for half arc length
                                                WLoss = WLoss + (((WSEL(1, Rno) - WSEL(Y, Rno)) * Math.Tan(x2)) * 2)     ' Adjust WLoss for half of v-notched weir
                                            Else
                                                WLoss = WLoss + WSL(Y, Rno)
                                            End If
                                        End If
                                    Next Y

                                    ' Last, reset starting elevation of the riser
                                    ' This equation depends on the riser shape
                                    Select Case RiserShape(Rno)
                                        Case "Circular"
                                            ' The crest length left on a circular riser is its
                                            ' circumference minus the weir openings. For example,
                                            ' RiserWid = 4 and WLoss = 2 give 4π − 2 ≈ 10.57.
                                            WSL(CurrentOutlet, Rno) = (RiserWid * Math.PI) - WLoss
                                        Case "Box"
                                            ' A box riser's crest length is its four sides minus
                                            ' the weir openings.
                                            WSL(CurrentOutlet, Rno) = (RiserWid * 4) - WLoss
                                        Case "Sloped"
                                            ' A sloped riser stores the width directly, with no
                                            ' weir deduction: in WSEX for side view, otherwise in
                                            ' WSL.
                                            If SideView Then
                                                WSEX(CurrentOutlet, Rno) = RiserWid
                                            Else
                                                WSL(CurrentOutlet, Rno) = RiserWid
                                            End If
                                    End Select

                                    'Redraw the outlet schematic
                                    PlotNewSchematic()

                                    'update values in the outlets input spreadsheet
                                    SetupOutletsInput()

                                End If
                            Case "Rectangular", "Broad Crested", "V-notch", "Cipoletti"
                                ' The candidate weir length is built in a local and saved only if
                                ' it lies strictly between 0.1·SIFeetFactor and TotalXd. For
                                ' example, WSL = 3 with a right-handle Dx of 0.2 gives 3.4.
                                Dim x As Single = WSL(CurrentOutlet, Rno)
                                If HitPathName.EndsWith("Lt") Then
                                    x = x - (Dx) * 2
                                Else
                                    x = x + (Dx) * 2
                                End If
                                If x > (0.1 * SIFeetFactor) And x < (TotalXd) Then
                                    WSL(CurrentOutlet, Rno) = x

                                    'Redraw the outlet schematic
                                    PlotNewSchematic()

                                    'update values in the outlets input spreadsheet
                                    SetupOutletsInput()

                                End If
                            Case "Culvert", "Orifice"
                                ' The span CSS is in inches, so the feet delta is doubled for
                                ' symmetry and then scaled by InchesPerFt. For example, Dx = 0.1
                                ' adds 2.4 inches on the right handle.
                                Dim x As Single
                                If HitPathName.EndsWith("Lt") Then
                                    x = CSS(CurrentOutlet, Rno) - Dx * 2 * InchesPerFt
                                Else
                                    x = CSS(CurrentOutlet, Rno) + Dx * 2 * InchesPerFt
                                End If
                                ' The new span is kept only if its rounded value exceeds 1 and
                                ' differs from the rise. The redraw below runs either way.
                                If (CInt(x) > 1 And CInt(x) <> CSR(CurrentOutlet, Rno)) Then CSS(CurrentOutlet, Rno) = CInt(x)
                                'Redraw the outlet schematic
                                PlotNewSchematic()

                                'update values in the outlets input spreadsheet
                                SetupOutletsInput()

                        End Select
                    End If

            End Select

            ' This resets the reference point so that the next move event measures only new
            ' movement.
            StartX = XWorld(MousePoint.X)
            StartY = YWorld(MousePoint.Y)

        End If

    End Sub
#End Region

    ' Draw outlet type (weir or orifice) and use Hit Testing to locate which one the user clicked near.
    Private Sub SchematicDiagram_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles SchematicDiagram.PreviewMouseUp
        ' Indicate that user is no longer dragging a selected structure
        IsDragging = False

        ' Return if user is resizing drawing of one of the structures
        If Resize = True Then Exit Sub      ' User has selected structure "handles" to change the element geometry

        ' On release, the click point is hit-tested. The Name of the visual hit picks the outlet,
        ' and its shape type (Path, Ellipse or Line) picks which names are checked.
        MousePoint = Mouse.GetPosition(SchematicDiagram)

        Dim result As HitTestResult
        Dim myHitPathName As String = ""

        ' Sequence of code that allows an item to be selected by clicking on it
        result = VisualTreeHelper.HitTest(SchematicDiagram, MousePoint)
        myHitPathName = result.VisualHit.GetValue(NameProperty)

        ' *********************************************************************
        ' user clicks (lc) left mouse button on the diagram
        ' *********************************************************************
        If result.VisualHit.GetType Is GetType(System.Windows.Shapes.Path) Then

            ' The riser, culvert, exfiltration, perforated riser and tailwater shapes are selected
            ' by checking their toggle buttons. Orifices and weirs instead set the index CI or WI
            ' (2 to 4) before OutletsButtonSet, SetupOutletsInput and SetOutletsHelpImage run, so
            ' those calls see the new index.
            Select Case myHitPathName
                Case "Culvert"
                    OutletsCulvBut.IsChecked = True
                Case "Orifice2"
                    CI = 2
                    OutletsButtonSet(2)
                    OutletType = "Orifice"
                    SetupOutletsInput()
                    SetOutletsHelpImage()
                Case "Orifice3"
                    CI = 3
                    OutletsButtonSet(2)
                    OutletType = "Orifice"
                    SetupOutletsInput()
                    SetOutletsHelpImage()
                Case "Orifice4"
                    CI = 4
                    OutletsButtonSet(2)
                    OutletType = "Orifice"
                    SetupOutletsInput()
                    SetOutletsHelpImage()
                Case "Riser"
                    OutletsRiserBut.IsChecked = True
                Case "Weir2"
                    WI = 2
                    OutletsButtonSet(3)
                    OutletType = "Weir"
                    SetupOutletsInput()
                    SetOutletsHelpImage()
                Case "Weir3"
                    WI = 3
                    OutletsButtonSet(3)
                    OutletType = "Weir"
                    SetupOutletsInput()
                    SetOutletsHelpImage()
                Case "Weir4"
                    WI = 4
                    OutletsButtonSet(3)
                    OutletType = "Weir"
                    SetupOutletsInput()
                    SetOutletsHelpImage()
                Case "Exfiltration"
                    OutletsExfilBut.IsChecked = True
                Case "PerfRiser"
                    OutletsPerfBut.IsChecked = True
                Case "Tailwater"
                    OutletsTailBut.IsChecked = True
            End Select

            ' *********************************************************************
            ' user clicks (lc) left mouse button on an external or internal circle
            ' *********************************************************************
        ElseIf result.VisualHit.GetType Is GetType(System.Windows.Shapes.Ellipse) Then
            ' Clicking a riser or a perforated riser through its circle outline selects the same
            ' outlet as clicking its path.
            Select Case myHitPathName
                Case "Riser"
                    OutletsRiserBut.IsChecked = True
                Case "PerfRiser"
                    OutletsPerfBut.IsChecked = True
            End Select

            ' *********************************************************************
            ' user clicks (lc) left mouse button on a line
            ' *********************************************************************
        ElseIf result.VisualHit.GetType Is GetType(System.Windows.Shapes.Line) Then
            ' Only the culvert is drawn with Line shapes that can be selected.
            Select Case myHitPathName
                Case "Culvert"
                    OutletsCulvBut.IsChecked = True
            End Select
        End If

    End Sub

#Region "Weirs Tab"
    ''' <summary>
    ''' Each guard skips replotting until the window has finished loading.
    ''' </summary>
    Private Sub AllStrucCheck_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles AllStrucCheck.Checked
        If Me.IsLoaded Then PlotStageDischarge()
    End Sub

    Private Sub AllStrucCheck_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles AllStrucCheck.Unchecked
        If Me.IsLoaded Then PlotStageDischarge()
    End Sub

    Private Sub TotalQCheck_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles TotalQCheck.Checked
        If Me.IsLoaded Then PlotStageDischarge()
    End Sub

    Private Sub TotalQCheck_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles TotalQCheck.Unchecked
        If Me.IsLoaded Then PlotStageDischarge()
    End Sub
#End Region

#Region "Structures Tab"

    ''' <summary>
    ''' The plot that matches the visible tab is redrawn: 2 is the stage-discharge curve and 4 is
    ''' the schematic. Other tabs are left as they are.
    ''' </summary>
    Private Sub StructHGCheck_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles StructHGCheck.Unchecked
        If Me.IsLoaded Then
            Select Case OutletsTab.SelectedIndex
                Case 2  'Plot of the stage discharge curve
                    PlotStageDischarge()
                Case 4  ' Schematic diagram
                    PlotNewSchematic()
            End Select
        End If
    End Sub
#End Region

#Region "TargetQ Tab"
    ''' <summary>
    ''' Tab 6, the pond outlets plan, also shows the target flow, so it is replotted too.
    ''' </summary>
    Private Sub TargetQCheck_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles TargetQCheck.Checked
        If Me.IsLoaded Then
            Select Case OutletsTab.SelectedIndex
                Case 2
                    PlotStageDischarge()
                Case 4
                    PlotNewSchematic()
                Case 6
                    PlotPondOutletsPlan()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Unchecking replots the same tabs as checking, so the visible plot stays in step with the
    ''' checkbox.
    ''' </summary>
    Private Sub TargetQCheck_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles TargetQCheck.Unchecked
        If Me.IsLoaded Then
            Select Case OutletsTab.SelectedIndex
                Case 2
                    PlotStageDischarge()
                Case 4
                    PlotNewSchematic()
                Case 6
                    PlotPondOutletsPlan()
            End Select
        End If
    End Sub
#End Region

End Class
