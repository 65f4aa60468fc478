' Lays out and redraws plan-view geometry: the end points of cross-section lines and their marker
' points, the tangent lines where one reach joins the reach downstream of it, and the plot
' extents. The two coordinate routines share the Z, Dx and Dy fields and the coordinate arrays
' indexed by section number, so they overwrite that shared state. The slider and menu handlers
' store new display values, re-run the coordinate routine where line geometry depends on them, and
' then call RefreshPlan so the canvas shows the result.
Imports C1.WPF.FlexGrid
Imports Microsoft.VisualBasic.FileIO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization


Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Re-centres one section line on its centreline point so each end lies SecLen from it, and so
    ''' the whole line is 2 × SecLen long. The line keeps its original direction. The marker point
    ''' is set SecLen + SecCirRad from centre: past the top end for a Channel, past the bottom end
    ''' for a Bridge, Culvert or Weir. Other section types keep their marker. Any later results are
    ''' marked stale.
    ''' </summary>
    Private Sub SetSectionLength(ByVal SNo As Integer)
        Dim Ang As Double
        Dim L As Single
        L = SecLen
        Z = SNo
        Dy = YcrdST(Z) - YcrdSB(Z)
        Dx = XcrdST(Z) - XcrdSB(Z)
        ' Find the angle of cross section line to the normal
        Ang = Math.Atan(Dy / Dx)
        ' Atan only returns angles from -π/2 to π/2, so a line whose top lies left of its bottom
        ' needs the signs reversed. Example: top (0,10), bottom (10,0) gives Dx = -10 and Ang =
        ' -π/4. The top then moves to centre + (-0.707L, +0.707L), which is still up and to the
        ' left. A vertical line (Dx = 0) gives an infinite ratio, so Atan returns ±π/2 and the
        ' Case Else branch applies.
        Select Case Dx
            Case Is < 0
                XcrdST(Z) = XcrdSCL(Z) - L * Math.Cos(Ang)
                YcrdST(Z) = YcrdSCL(Z) - L * Math.Sin(Ang)
                XcrdSB(Z) = XcrdSCL(Z) + L * Math.Cos(Ang)
                YcrdSB(Z) = YcrdSCL(Z) + L * Math.Sin(Ang)
                Select Case SectionType(Z)
                    Case "Channel"
                        XcrdSC(Z) = XcrdSCL(Z) - (L + SecCirRad) * Math.Cos(Ang)
                        YcrdSC(Z) = YcrdSCL(Z) - (L + SecCirRad) * Math.Sin(Ang)
                    Case "Bridge", "Culvert", "Weir"
                        XcrdSC(Z) = XcrdSCL(Z) + (L + SecCirRad) * Math.Cos(Ang)
                        YcrdSC(Z) = YcrdSCL(Z) + (L + SecCirRad) * Math.Sin(Ang)
                End Select
            Case Else
                XcrdST(Z) = XcrdSCL(Z) + L * Math.Cos(Ang)
                YcrdST(Z) = YcrdSCL(Z) + L * Math.Sin(Ang)
                XcrdSB(Z) = XcrdSCL(Z) - L * Math.Cos(Ang)
                YcrdSB(Z) = YcrdSCL(Z) - L * Math.Sin(Ang)
                Select Case SectionType(Z)
                    Case "Channel"
                        XcrdSC(Z) = XcrdSCL(Z) + (L + SecCirRad) * Math.Cos(Ang)
                        YcrdSC(Z) = YcrdSCL(Z) + (L + SecCirRad) * Math.Sin(Ang)
                    Case "Bridge", "Culvert", "Weir"
                        XcrdSC(Z) = XcrdSCL(Z) - (L + SecCirRad) * Math.Cos(Ang)
                        YcrdSC(Z) = YcrdSCL(Z) - (L + SecCirRad) * Math.Sin(Ang)
                End Select
        End Select
        ResultsAreCurrent = False
    End Sub

    ''' <summary>
    ''' Uses the same geometry as SetSectionLength, so a change to one must be copied to the other.
    ''' It differs in two ways: it covers only sections for which FindMaxSta returns 0.0, and it
    ''' leaves ResultsAreCurrent untouched. The loop runs on the shared Z field, so Z is left at
    ''' TotSec + 1 afterwards.
    ''' </summary>
    Private Sub SetSecLineCoords()
        Dim Ang As Double
        Dim L As Single
        L = SecLen
        ' Set the coordinates of secondary cross sections and auxilary cross sections
        For Z = 1 To TotSec
            If FindMaxSta(Z) = 0.0 Then
                Dy = YcrdST(Z) - YcrdSB(Z)
                Dx = XcrdST(Z) - XcrdSB(Z)
                ' Find the angle of cross section line to the normal
                Ang = Math.Atan(Dy / Dx)
                Select Case Dx
                    Case Is < 0
                        XcrdST(Z) = XcrdSCL(Z) - L * Math.Cos(Ang)
                        YcrdST(Z) = YcrdSCL(Z) - L * Math.Sin(Ang)
                        XcrdSB(Z) = XcrdSCL(Z) + L * Math.Cos(Ang)
                        YcrdSB(Z) = YcrdSCL(Z) + L * Math.Sin(Ang)
                        Select Case SectionType(Z)
                            Case "Channel"
                                XcrdSC(Z) = XcrdSCL(Z) - (L + SecCirRad) * Math.Cos(Ang)
                                YcrdSC(Z) = YcrdSCL(Z) - (L + SecCirRad) * Math.Sin(Ang)
                            Case "Bridge", "Culvert", "Weir"
                                XcrdSC(Z) = XcrdSCL(Z) + (L + SecCirRad) * Math.Cos(Ang)
                                YcrdSC(Z) = YcrdSCL(Z) + (L + SecCirRad) * Math.Sin(Ang)
                        End Select
                    Case Else
                        XcrdST(Z) = XcrdSCL(Z) + L * Math.Cos(Ang)
                        YcrdST(Z) = YcrdSCL(Z) + L * Math.Sin(Ang)
                        XcrdSB(Z) = XcrdSCL(Z) - L * Math.Cos(Ang)
                        YcrdSB(Z) = YcrdSCL(Z) - L * Math.Sin(Ang)
                        Select Case SectionType(Z)
                            Case "Channel"
                                XcrdSC(Z) = XcrdSCL(Z) + (L + SecCirRad) * Math.Cos(Ang)
                                YcrdSC(Z) = YcrdSCL(Z) + (L + SecCirRad) * Math.Sin(Ang)
                            Case "Bridge", "Culvert", "Weir"
                                XcrdSC(Z) = XcrdSCL(Z) - (L + SecCirRad) * Math.Cos(Ang)
                                YcrdSC(Z) = YcrdSCL(Z) - (L + SecCirRad) * Math.Sin(Ang)
                        End Select
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Does nothing while a DXF background is shown. With no background map, the map extents are
    ''' first seeded from the current plot extents. With a map shown, the existing map extents are
    ''' kept. Whatever the Map* fields hold once the modal dialog closes becomes the plot window.
    ''' </summary>
    Private Sub MenuSetScreen_Click(sender As Object, e As RoutedEventArgs) Handles MenuSetScreen.Click
        If Not DXFBackOn Then
            If Not BackMapOn Then
                MapxMax = xMax  ' Maximum x ordinate for plotting maps
                MapxMin = xMin  ' Minimum x ordinate for plotting maps
                MapyMin = yMin  ' Minimum y ordinate for plotting maps
                MapyMax = yMax  ' Maximum y ordinate for plotting maps
            End If
            Dim SS As New SetScreen
            SS.ShowDialog()
            xMax = MapxMax
            xMin = MapxMin
            yMin = MapyMin
            yMax = MapyMax
            xMaxP = MapxMax  ' Maximum x ordinate for plotting maps
            xMinP = MapxMin  ' Minimum x ordinate for plotting maps
            yMinP = MapyMin  ' Minimum y ordinate for plotting maps
            yMaxP = MapyMax  ' Maximum y ordinate for plotting maps
            ' SetDx keeps the width of the new window.
            SetDx = MapxMax - MapxMin
            RefreshPlan()
        End If
    End Sub

    ''' <summary>
    ''' Redraws the first Path on Canvas1 named "Tangent" for reach RchNo. This happens only if the
    ''' reach is longer than MinChannelLength, has a downstream reach, and AngRPt is non-zero. If no
    ''' such Path exists, nothing changes.
    ''' </summary>
    Private Sub AddTangentLine()
        Dim Ag1 As Double
        Dim Ag2 As Double
        Dim Dx As Single
        Dim Dy As Single

        ' The Dx and Dy declared above shadow the shared fields, so the offsets worked out here do
        ' not disturb the section geometry.
        If Rlc(RchNo) > MinChannelLength And DnsRn(RchNo) > 0 And AngRPt(RchNo) <> 0 Then
            Dim p1 As New Path
            Ag1 = BearingRPt(RchNo) * Math.PI / 180.0
            Ag2 = BearingRPt(DnsRn(RchNo)) * Math.PI / 180.0
            Dim AngD As Double = Ag1 - Ag2
            ' Folds the bearing difference into 0 to π. Example: bearings 350° and 10° differ by
            ' 340°, which becomes 20°.
            If Math.Abs(AngD) > Math.PI Then AngD = (2 * Math.PI) - Math.Abs(AngD)
            Dim X1, X2, Y1, Y2 As Single
            For Each p1 In Canvas1.Children.OfType(Of Path)()
                If p1.GetValue(FrameworkElement.NameProperty) = "Tangent" Then
                    ' The 25-unit offsets are added after the conversion to canvas coordinates, so
                    ' each tick is the same length on screen whatever the zoom.
                    Dx = 25 * Math.Cos(Ag2)
                    Dy = 25 * Math.Sin(Ag2)
                    X1 = XCanvas(XcrdR(DnsRn(RchNo)))
                    Y1 = YCanvas(YcrdR(DnsRn(RchNo)))
                    X2 = XCanvas(XCrdRPI(RchNo)) + Dx
                    Y2 = YCanvas(YCrdRPI(RchNo)) + Dy
                    ' InvariantCulture makes sure a '.' is used as the decimal mark. With a comma
                    ' decimal, Geometry.Parse would confuse it with the comma that separates X
                    ' from Y.
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    X2 = XCanvas(XCrdRPI(RchNo))
                    Y2 = YCanvas(YCrdRPI(RchNo))
                    ' A second subpath goes from the downstream point to the intersection point
                    ' and then on to this reach's point plus an offset along its own bearing.
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    Dx = 25 * Math.Cos(Ag1)
                    Dy = 25 * Math.Sin(Ag1)
                    X2 = XCanvas(XcrdR(RchNo)) + Dx
                    Y2 = YCanvas(YcrdR(RchNo)) + Dy
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    ' A turn of 90° or more between the two reaches is drawn in red.
                    If Math.Abs(AngD) >= (Math.PI / 2) Then
                        p1.Stroke = Brushes.Red
                    Else
                        p1.Stroke = Brushes.Black
                    End If
                    p1.Data = Geometry.Parse(sData)
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub SliderSecNo_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles SliderSecNo.ValueChanged
        ' The check skips changes fired while the window is being built or a file is loading.
        If Me.IsLoaded And Not ImLoading Then
            ' The slider value sets how far the marker sits beyond the line end, so the section
            ' coordinates are rebuilt before the redraw.
            SecCirRad = SliderSecNo.Value
            SetSecLineCoords()
            RefreshPlan()
        End If
    End Sub

    Private Sub SliderChWid_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles SliderChWid.ValueChanged
        If Me.IsLoaded And Not ImLoading Then
            OverBThickness = SliderChWid.Value
            ' The channel line is drawn at a quarter of the overbank thickness, e.g. 8 gives 2.
            ChThickness = OverBThickness * 0.25
            RefreshPlan()
        End If
    End Sub

    Private Sub SliderSecLen_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles SliderSecLen.ValueChanged
        If Me.IsLoaded And Not ImLoading Then
            ' SecLen is the half-length used for both ends of each rebuilt section line.
            SecLen = SliderSecLen.Value
            SetSecLineCoords()
            RefreshPlan()
        End If
    End Sub

End Class
