Imports System.ComponentModel    'for BackgroundWorker
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid
Imports System.Data

Partial Public Class PondDesignWindow
    Inherits Window

    Friend WithEvents OutletsCulvBut As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents OutletsRiserBut As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents OutletsExfilBut As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents OutletsPerfBut As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents OutletsTailBut As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents SchematicXLabel As System.Windows.Controls.Label
    Friend WithEvents SchematicYLabel As System.Windows.Controls.Label
    Friend WithEvents SchematicDiagram As System.Windows.Controls.Canvas

    Dim ResizeStructure As String

    '--New code for Gross Schem
    Private DragDeltaX As Double
    Private DragDeltaY As Double
    Private SideView As Boolean
    Private HhandleRt As Path
    Dim RiserWid As Single
    Dim TotalXd As Single
    Dim xMax, xMin, yMax, yMin As Double

    ''' <summary>
    ''' A double-click on a structure arms resizing and records which structure and outlet index
    ''' (DeeCount) the handles will edit. A single press on a handle starts the drag. The press
    ''' point is stored in world units for the move handler.
    ''' </summary>
    Private Sub SchematicDiagram_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles SchematicDiagram.MouseDown
        Resize = False
        MousePoint = Mouse.GetPosition(SchematicDiagram)
        HitPathName = ""
        Dim res As HitTestResult = VisualTreeHelper.HitTest(SchematicDiagram, MousePoint)
        ' Path and Ellipse hits are shapes. TextBlock hits are the Front, Side and Plan view
        ' switches.
        If res.VisualHit.GetType Is GetType(Path) Or res.VisualHit.GetType Is GetType(Ellipse) Then
            HitPathName = res.VisualHit.GetValue(NameProperty)
            If e.ClickCount > 1 Then
                DeeCount = 0
                Select Case HitPathName
                    Case "Culvert"
                        If CSN(1, Rno) = 1 Then
                            Resize = True
                            ResizeStructure = "Culvert"
                            DeeCount = 1
                        End If
                    Case "Orifice2"  'not used for Riser case
                        ' Orifices and weirs 2 to 4 cannot be resized in side view, so a
                        ' double-click there leaves Resize False.
                        If Not SideView Then
                            If CSN(2, Rno) = 1 Then
                                Resize = True
                                ResizeStructure = "Orifice"
                                DeeCount = 2
                            End If
                        End If
                    Case "Orifice3"  'not used for Riser case
                        If Not SideView Then
                            If CSN(3, Rno) = 1 Then
                                Resize = True
                                ResizeStructure = "Orifice"
                                DeeCount = 3
                            End If
                        End If
                    Case "Orifice4"  'not used for Riser case
                        If Not SideView Then
                            If CSN(4, Rno) = 1 Then
                                Resize = True
                                ResizeStructure = "Orifice"
                                DeeCount = 4
                            End If
                        End If
                    Case "Riser"
                        Resize = True
                        ResizeStructure = "Riser"
                        DeeCount = 1
                    Case "Weir2"
                        If Not SideView Then
                            ' Weirs pass their WType as ResizeStructure, which is what the
                            ' "Rectangular", "Broad Crested", "V-notch" and "Cipoletti" cases in
                            ' the move handler match on.
                            If WType(2, Rno) <> "Compound" Then
                                Resize = True
                                ResizeStructure = WType(2, Rno)
                                DeeCount = 2
                            Else
                                Msg = "Cannot graphically edit compound weirs." & vbCr &
                                    "Please use Input Table."
                                MessageBox.Show(Msg, "Edit Outlet Structure", MessageBoxButton.OK)
                            End If
                        End If
                    Case "Weir3"
                        If Not SideView Then
                            If WType(3, Rno) <> "Compound" Then
                                Resize = True
                                ResizeStructure = WType(3, Rno)
                                DeeCount = 3
                            Else
                                Msg = "Cannot graphically edit compound weirs." & vbCr &
                                    "Please use Input Table."
                                MessageBox.Show(Msg, "Edit Outlet Structure", MessageBoxButton.OK)
                            End If
                        End If
                    Case "Weir4"
                        If Not SideView Then
                            If WType(4, Rno) <> "Compound" Then
                                Resize = True
                                ResizeStructure = WType(4, Rno)
                                DeeCount = 4
                            Else
                                Msg = "Cannot graphically edit compound weirs." & vbCr &
                                    "Please use Input Table."
                                MessageBox.Show(Msg, "Edit Outlet Structure", MessageBoxButton.OK)
                            End If
                        End If
                    Case "PerfRiser"
                        Resize = True
                        ' The move handler's "Perf" case only applies when CulvType(5, Rno) is
                        ' "Perf".
                        ResizeStructure = CulvType(5, Rno)
                        DeeCount = 5
                    Case "Tailwater"
                    Case "Exfiltration"
                    Case Else
                End Select
            ElseIf HitPathName.Contains("handle") Then
                Resize = True
                IsDragging = True 'Resize
                StartX = XWorld(MousePoint.X)
                StartY = YWorld(MousePoint.Y)
            End If
            PlotNewSchematic()
        ElseIf res.VisualHit.GetType Is GetType(TextBlock) Then
            HitPathName = res.VisualHit.GetValue(NameProperty)
            If HitPathName = "Front" Then
                SideView = False
                PlanView = False
                PlotNewSchematic()
            ElseIf HitPathName = "Side" Then
                SideView = True
                PlanView = False
                PlotNewSchematic()
            ElseIf HitPathName = "Plan" Then
                ' Plan leaves SideView as it was. Front and Side both clear PlanView.
                PlanView = True
                PlotSchematicPlan()
            End If
        End If
    End Sub

    Private Sub SchematicDiagram_MouseMove(sender As Object, e As MouseEventArgs) Handles SchematicDiagram.MouseMove
        MousePoint = Mouse.GetPosition(SchematicDiagram)
        ' X is shown relative to the middle of the plotted range. With xMin 0 and xMax 20, a point
        ' at world X 13 reads "X = 3".
        Dim xMid As Double = xMin + (xMax - xMin) * 0.5
        Dim yMid As Double = yMin + (yMax - yMin) * 0.5

        SchematicXLabel.Content = "X = " & Format(XWorld(MousePoint.X) - xMid, UnitFormat) + " " + UnitFeet
        ' Y is relative to the middle only in plan view. Front and side views show the elevation
        ' itself.
        If PlanView Then
            SchematicYLabel.Content = "Y = " & Format(YWorld(MousePoint.Y) - yMid, UnitFormat) + " " + UnitFeet
        Else
            SchematicYLabel.Content = "Y = " & Format(YWorld(MousePoint.Y), UnitFormat) + " " + UnitFeet
        End If
        If IsDragging Then
            ' Deltas are per move event, not measured from the press, because StartX and StartY
            ' are reset to the current point at the end of every move.
            DragDeltaX = XWorld(MousePoint.X) - StartX
            DragDeltaY = YWorld(MousePoint.Y) - StartY
            Select Case HitPathName
                Case "ChandleRt", "HhandleRt", "ChandleLt", "HhandleLt"
                    ' Elevation handles are accepted only above Ele(0, Rno) and no higher than
                    ' CurrentTopOfPond(Rno). Outside that band the drag is ignored.
                    If (YWorld(MousePoint.Y) > Ele(0, Rno)) And
                    (YWorld(MousePoint.Y) <= CurrentTopOfPond(Rno)) Then
                        Select Case ResizeStructure
                            Case "Riser"
                                If RiserShape(Rno) = "Sloped" Then
                                    WSEL(DeeCount, Rno) = YWorld(MousePoint.Y)
                                    ' For a sloped riser, WSEL follows the mouse and WSELUp moves
                                    ' by the same step, so the two keep their offset.
                                    WSELUp(DeeCount, Rno) = WSELUp(DeeCount, Rno) + DragDeltaY
                                Else
                                    WSEL(DeeCount, Rno) = YWorld(MousePoint.Y)
                                End If
                            Case "Rectangular", "Broad Crested", "V-notch", "Cipoletti"
                                WSEL(DeeCount, Rno) = YWorld(MousePoint.Y)
                            Case "Culvert", "Orifice"
                                ' Equal span and rise are edited together. The rise is the mouse
                                ' height above the invert CSI in whole inches, with a minimum of
                                ' 1. For example, with InchesPerFt of 12, invert 100.0 and mouse
                                ' at 101.5 give 18.
                                If CSS(DeeCount, Rno) = CSR(DeeCount, Rno) Then
                                    CSR(DeeCount, Rno) = (YWorld(MousePoint.Y) - CSI(DeeCount, Rno)) * InchesPerFt 'Culvert and Orifice
                                    CSR(DeeCount, Rno) = CInt(CSR(DeeCount, Rno))
                                    '--Constrain Rise to 1 inch to keep yourself out of trouble.
                                    If CSR(DeeCount, Rno) < 1 Then CSR(DeeCount, Rno) = 1

                                    CSS(DeeCount, Rno) = CSR(DeeCount, Rno) 'Culvert and Orifice
                                Else
                                    ' When span and rise differ, a rise that would round to the
                                    ' span is refused. Otherwise the shape would drop into the
                                    ' linked branch above and lose its separate rise.
                                    If CInt((YWorld(MousePoint.Y) - CSI(DeeCount, Rno)) * InchesPerFt) <> CSS(DeeCount, Rno) Then
                                        CSR(DeeCount, Rno) = (YWorld(MousePoint.Y) - CSI(DeeCount, Rno)) * InchesPerFt 'Culvert and Orifice
                                        CSR(DeeCount, Rno) = CInt(CSR(DeeCount, Rno))
                                        '--Constrain Rise to 1 inch to keep yourself out of trouble.
                                        If CSR(DeeCount, Rno) < 1 Then CSR(DeeCount, Rno) = 1
                                    End If
                                End If
                            Case "Perf"
                                ' The right handle moves the perforated riser's invert. The left
                                ' handle sets its length above the invert, never shorter than its
                                ' rise in feet.
                                If HitPathName.Contains("handleRt") Then
                                    CSI(DeeCount, Rno) = YWorld(MousePoint.Y)
                                ElseIf HitPathName.Contains("handleLt") Then
                                    RL(DeeCount, Rno) = YWorld(MousePoint.Y) - CSI(DeeCount, Rno)
                                    If RL(DeeCount, Rno) < (CSR(DeeCount, Rno) / InchesPerFt) Then RL(DeeCount, Rno) = CSR(DeeCount, Rno) / InchesPerFt
                                End If
                        End Select

                        ' The drawing is redrawn and the input table refreshed so both show the
                        ' edited values.
                        PlotNewSchematic()
                        SetupOutletsInput()
                    End If
                Case "CVhandleRt", "VhandleRt", "CVhandleLt", "VhandleLt"
                    ' Width handles do nothing unless there is horizontal motion.
                    If Math.Abs(DragDeltaX) > 0 Then
                        Select Case ResizeStructure
                            Case "Riser"
                                If HitPathName.EndsWith("Lt") Then
                                    ' Width is symmetric about the centre, so one handle moving by
                                    ' d changes the width by 2d. Moving the left handle leftwards
                                    ' gives a negative d and so a wider shape.
                                    RiserWid -= DragDeltaX * 2
                                Else
                                    RiserWid += DragDeltaX * 2
                                End If
                                ' The riser width must stay between 2 * SIFeetFactor and TotalXd,
                                ' both limits exclusive.
                                If RiserWid > (2 * SIFeetFactor) And RiserWid < TotalXd Then
                                    Dim JWSL As Single = 0.0
                                    For Y = 2 To MaxOutlets
                                        ' JWSL totals the crest length taken up by other active
                                        ' weirs flagged WSM, with positive elevation and length.
                                        ' This length is deducted from the riser's own crest.
                                        If WSM(Y, Rno) And (WSEL(Y, Rno) > 0) And (WSL(Y, Rno) > 0) And ActiveWeir(Y, Rno) Then
                                            If WType(Y, Rno) = "V-notch" Then
                                                Dim Alft As Double
                                                ' For a V-notch, WSL holds the notch angle in
                                                ' degrees, and half of it is converted to radians.
                                                ' The width at the riser crest is 2 * depth *
                                                ' tan(half angle). For example, a 90° notch 0.5 ft
                                                ' below the crest takes 1 ft.
                                                Alft = WSL(Y, Rno) * 0.5 * 2 * Math.PI / 360
                                                JWSL += (WSEL(1, Rno) - WSEL(Y, Rno)) * Math.Tan(Alft) * 2
                                            Else
                                                JWSL += WSL(Y, Rno)
                                            End If
                                        End If
                                    Next
                                    Select Case RiserShape(Rno)
                                        Case "Circular"
                                            ' A circular riser's crest is its circumference less
                                            ' JWSL. A box riser's crest is its four sides less
                                            ' JWSL.
                                            WSL(DeeCount, Rno) = RiserWid * Math.PI - JWSL
                                        Case "Box"
                                            WSL(DeeCount, Rno) = RiserWid * 4.0F - JWSL
                                        Case "Sloped"
                                            ' A sloped riser's width goes to WSEX in side view and
                                            ' to WSL otherwise, with no deduction.
                                            If SideView Then
                                                WSEX(DeeCount, Rno) = RiserWid
                                            Else
                                                WSL(DeeCount, Rno) = RiserWid
                                            End If
                                    End Select
                                    PlotNewSchematic()
                                    SetupOutletsInput()
                                End If
                            Case "Rectangular", "Broad Crested", "V-notch", "Cipoletti"
                                Dim t As Single = WSL(DeeCount, Rno)
                                If HitPathName.EndsWith("Lt") Then
                                    t -= DragDeltaX * 2
                                Else
                                    t += DragDeltaX * 2
                                End If
                                ' The weir length must stay above 0.1 * SIFeetFactor and below
                                ' TotalXd. Outside that range the drag is ignored.
                                If (t > 0.1 * SIFeetFactor) And (t < TotalXd) Then
                                    WSL(DeeCount, Rno) = t
                                    PlotNewSchematic()
                                    SetupOutletsInput()
                                End If
                            Case "Culvert", "Orifice"
                                Dim t As Single
                                If HitPathName.EndsWith("Lt") Then
                                    t = CSS(DeeCount, Rno) - DragDeltaX * 2 * InchesPerFt 'Culvert and Orifice
                                Else
                                    t = CSS(DeeCount, Rno) + DragDeltaX * 2 * InchesPerFt 'Culvert and Orifice
                                End If
                                ' The span must be above 1 inch and must not equal the rise. An
                                ' equal value would switch height dragging into linked mode.
                                If (CInt(t) > 1) And (CInt(t) <> CSR(DeeCount, Rno)) Then        '--Check that T is more than 1 inch and that Base <> Riser
                                    CSS(DeeCount, Rno) = CInt(t)
                                End If
                                PlotNewSchematic()
                                SetupOutletsInput()
                            Case Else
                        End Select
                    End If
            End Select
            StartX = XWorld(MousePoint.X)
            StartY = YWorld(MousePoint.Y)
        End If
    End Sub

    Private Sub SchematicDiagram_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles SchematicDiagram.PreviewMouseUp
        ' Releasing the button always ends a drag.
        IsDragging = False
        ' After a resize press, release does not change the selected outlet. Resize stays set
        ' until the next press clears it.
        If Resize Then
            Exit Sub
        End If
        MousePoint = Mouse.GetPosition(SchematicDiagram)
        Dim res As System.Windows.Media.HitTestResult
        Dim PathName As String = ""
        res = VisualTreeHelper.HitTest(SchematicDiagram, MousePoint)
        PathName = res.VisualHit.GetValue(NameProperty)
        If res.VisualHit.GetType Is GetType(Path) Then
            Select Case PathName
                Case "Culvert"
                    OutletsCulvBut.IsChecked = True
                Case "Orifice2"
                    ' CI and WI pick which orifice or weir the input panel shows before it is
                    ' rebuilt.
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
                Case Else
            End Select
        ElseIf res.VisualHit.GetType Is GetType(Ellipse) Then
            If PathName = "Riser" Then
                OutletsRiserBut.IsChecked = True
            ElseIf PathName = "PerfRiser" Then
                OutletsPerfBut.IsChecked = True
            End If
        ElseIf res.VisualHit.GetType Is GetType(System.Windows.Shapes.Line) Then
            If PathName = "Culvert" Then
                OutletsCulvBut.IsChecked = True
            End If
        End If
    End Sub

    Private Sub AllStrucCheck_Checked(sender As Object, e As RoutedEventArgs) Handles AllStrucCheck.Checked
        ' The initial IsChecked in markup raises these events while the window loads, so plotting
        ' waits until IsLoaded.
        If Me.IsLoaded Then PlotStageDischarge()
    End Sub

    Private Sub AllStrucCheck_Unchecked(sender As Object, e As RoutedEventArgs) Handles AllStrucCheck.Unchecked
        If Me.IsLoaded Then PlotStageDischarge()
    End Sub

    Private Sub TotalQCheck_Checked(sender As Object, e As RoutedEventArgs) Handles TotalQCheck.Checked
        If Me.IsLoaded Then PlotStageDischarge()
    End Sub

    Private Sub TotalQCheck_Unchecked(sender As Object, e As RoutedEventArgs) Handles TotalQCheck.Unchecked
        If Me.IsLoaded Then PlotStageDischarge()
    End Sub
End Class
