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


End Class
