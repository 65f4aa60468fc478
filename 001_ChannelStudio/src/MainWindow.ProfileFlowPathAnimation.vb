' Draws the water-surface flow path on the profile canvas and sends an arrow along each channel
' reach, plus two click handlers that redraw other plots. For each channel section,
' AnimateProfFlowPath builds a path-markup string in canvas coordinates from the shared section
' arrays. It draws that string as a dashed line, then animates a white arrow along the same
' geometry.
Imports System.IO
Imports System.Xml.Serialization
Imports C1.WPF.FlexGrid
Imports C1.WPF.FlexGrid.Print
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Xaml
Imports System.Windows.Markup
Imports System.Windows.Controls.Primitives
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub AnimateProfFlowPath(StartSecProf As Integer, EndSecProf As Integer)
        Try
            Dim EndX, StartY, StartX, EndY As Double
            Dim Ch4 As String = ""
            Dim Grade, StartHGL, EndHGL As Single
            Dim NewHGL As Single

            Grade = 0
            StartHGL = 0
            EndHGL = 0
            Ch4 = ""
            ' Walks downstream-to-upstream index pairs (s, s+1); each reach runs from station s+1
            ' to station s and gets its own dashed path and arrow.
            For s As Integer = EndSecProf - 1 To StartSecProf Step -1
                Select Case SectionType(s)
                    Case "Channel"
                        EndHGL = ChHGL(s) - CentroidY(s)
                        StartHGL = ChHGL(s + 1) - CentroidY(s + 1)

                        ' Numbers are written with the invariant culture because Geometry.Parse
                        ' needs '.' decimals; a comma decimal would clash with the "x,y"
                        ' separators.
                        X1 = XCanvasPr(RiverSta(s + 1))
                        Y1 = YCanvasPr(StartHGL)
                        Ch4 = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                        ' With a jump at s+1 the line runs to the end of the jump, then a cubic
                        ' curve reaches the station s level.
                        If Jump(s + 1) = True Then
                            ' Invert slope per unit station, e.g. inverts 10 and 9 at stations 100
                            ' and 0 give 0.01; with JmpLoc+JmpLen of 30, NewHGL is 9 + 0.3 = 9.3.
                            Grade = ChInvEl(s + 1) - ChInvEl(s)
                            Grade = Grade / (RiverSta(s + 1) - RiverSta(s))
                            NewHGL = ChInvEl(s) + Grade * (JmpLoc(s + 1) + JmpLen(s + 1))
                            ' Moves halfway from that grade value toward HgJ1, e.g. 9.3 with HgJ1
                            ' 10.3 gives 9.8.
                            NewHGL = CSng((NewHGL) + (HgJ1(s + 1) - (NewHGL)) * 0.5)   'Half of the hyd jump
                            X2 = XCanvasPr(RiverSta(s) + JmpLoc(s + 1) + JmpLen(s + 1))
                            Y2 = YCanvasPr(NewHGL)

                            Ch4 = Ch4 + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            X2 = XCanvasPr(RiverSta(s))
                            Y2 = YCanvasPr(ChHGL(s) - CentroidY(s))
                            ' Both control points share one X, midway between station s and the
                            ' jump end; the second control point sits at the end height.
                            EndX = XCanvasPr(CSng(RiverSta(s) + (JmpLoc(s + 1) + JmpLen(s + 1)) * 0.5))
                            StartX = EndX
                            StartY = YCanvasPr(CSng(NewHGL - Grade * JmpLen(s + 1) * 0.5))
                            EndY = Y2
                            Ch4 = Ch4 + " C " + Convert.ToString(EndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(StartY, CultureInfo.InvariantCulture) + "," + Convert.ToString(StartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(EndY, CultureInfo.InvariantCulture) + "," + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        Else
                            X2 = XCanvasPr(RiverSta(s))
                            Y2 = YCanvasPr(EndHGL)
                            Ch4 = Ch4 + " L " + Convert.ToString(X2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        End If
                    ' These section types get no path or arrow.
                    Case "Bridge", "Culvert", "Weir"
                        Continue For
                End Select

                Dim myPath As New System.Windows.Shapes.Path
                myPath.Stroke = Brushes.WhiteSmoke
                myPath.StrokeThickness = 1
                myPath.Opacity = 0.5
                myPath.StrokeDashArray = LineDashArray
                myPath.Data = Geometry.Parse(Ch4)
                CanvasPr.Children.Add(myPath)

                Dim m_pathGeometry2 As New PathGeometry
                m_pathGeometry2.AddGeometry(myPath.Data)
                m_pathGeometry2.Freeze()


                Dim m_path As System.Windows.Shapes.Path = New System.Windows.Shapes.Path()
                m_path.Fill = Brushes.White
                ' The arrow tip is at (8,0) on +X, so DoesRotateWithTangent turns it to face along
                ' the path, from station s+1 toward s.
                m_path.Data = Geometry.Parse("M 0 0 L -1 -4 L 8 0 L -1 4 L 0 0")
                Dim m_matrixTransform As MatrixTransform = New MatrixTransform()
                m_path.RenderTransform = m_matrixTransform
                CanvasPr.Children.Add(m_path)

                Dim m_matrixAnimation As MatrixAnimationUsingPath = New MatrixAnimationUsingPath()
                m_matrixAnimation.Duration = TimeSpan.FromSeconds(3)
                ' Each arrow loops over its reach every 3 seconds until removed from CanvasPr.
                m_matrixAnimation.RepeatBehavior = RepeatBehavior.Forever
                m_matrixAnimation.PathGeometry = m_pathGeometry2
                m_matrixAnimation.DoesRotateWithTangent = True
                m_matrixTransform.BeginAnimation(MatrixTransform.MatrixProperty, m_matrixAnimation)
            Next s


        Catch ex As Exception
        End Try
    End Sub

    Private Sub ButPlanFlowPaths_Click(sender As Object, e As RoutedEventArgs) Handles ButPlanFlowPaths.Click
        ' Flips the plan flow-path setting and replots the plan view so the change shows at once.
        DrawFlowPaths = Not DrawFlowPaths
        PlotPlanNew()
    End Sub
    Private Sub CheckShowCentroids_Click(sender As Object, e As RoutedEventArgs) Handles CheckShowCentroids.Click

        ' Redraws the channel section plot when the centroid check box is clicked.
        PlotChSec()

    End Sub

End Class
