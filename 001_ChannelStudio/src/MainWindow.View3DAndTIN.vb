' Draws a 3D view of a channel and a LandXML TIN surface on WPF canvases, and handles the controls
' that adjust both. PlotWeir3D traces one section's ground points along the elevation HCrdEl,
' builds the outline in two planes, projects it to 2D and adds filled paths to Canvas3D. The 3D
' buttons, checkboxes and mouse wheel edit shared state and then call PlotChannel3D to redraw.
' That state is the section range (StartSec3D, EndSec3D), the extents (xMin3D..yMax3D) and the
' factors PFX and PFY. The TIN routines import the surface through the ImportTINCh dialog, draw
' every stored triangle on the profile and plan canvases, and clear the surface arrays.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports System.Windows.Shapes
Imports C1.WPF.FlexGrid
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Declarations"

#End Region

#Region "Bridges"
    ''' <summary>
    ''' Collects section SNo's ground points that lie below the elevation HCrdEl(SNo), from where
    ''' the ground first drops to that elevation to where it next rises to it. It copies them into
    ''' two planes and draws three filled gray paths. Any exception is discarded, so drawing stops
    ''' at that point and the paths already added stay on the canvas.
    ''' </summary>
    Private Sub PlotWeir3D(SNo As Integer)
        Try
            Dim WeirCoord(MaxSecPts, 2) As Point3D
            Dim no, done As Boolean
            Dim k As Integer = 0
            Dim top, base, yup, Wtop, xStart As Single
            top = CLSta(1)
            base = 0
            For X = 1 To MaxSecPts
                If StaEl(X, 1, SNo) > base Then base = StaEl(X, 1, SNo)
            Next
            Dim xPt, yPt As Single
            xPt = 0 : yPt = 0
            Wtop = HCrdEl(SNo)
            For X = 1 To MaxSecPts
                If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                    ' Falling edge: the previous point is at or above Wtop and this one is below
                    ' it. The crossing station is interpolated. Example: previous (10, 8), current
                    ' (20, 2), Wtop 5 gives yup = 10*3/6 = 5 and xPt = 20 - 5 = 15.
                    If Wtop > StaEl(X, 1, SNo) And X > 0 Then
                        If Wtop <= StaEl(X - 1, 1, SNo) Then
                            yup = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                            yup = yup * (Wtop - StaEl(X, 1, SNo))
                            yup = yup / Math.Abs(StaEl(X, 1, SNo) - StaEl(X - 1, 1, SNo))
                            yPt = Wtop
                            xPt = StaEl(X, 0, SNo) - yup
                            no = True
                        Else
                            yPt = StaEl(X, 1, SNo)
                            xPt = StaEl(X, 0, SNo)
                            ' A point lying exactly at Wtop counts as the starting crossing, so
                            ' the no flag is set without interpolation.
                            If yPt = Wtop Then no = True
                        End If
                    ElseIf Wtop <= StaEl(X, 1, SNo) And X > 1 And Wtop > StaEl(X - 1, 1, SNo) Then
                        If Wtop < StaEl(X, 1, SNo) Then
                            yup = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                            yup = yup * (Wtop - StaEl(X - 1, 1, SNo))
                            yup = yup / (StaEl(X, 1, SNo) - StaEl(X - 1, 1, SNo))
                            yPt = Wtop
                            xPt = StaEl(X - 1, 0, SNo) + yup
                            done = True
                        Else
                            yPt = StaEl(X, 1, SNo)
                            xPt = StaEl(X, 0, SNo)
                            done = True
                        End If
                    ElseIf Wtop = StaEl(X, 1, SNo) Then
                        yPt = StaEl(X, 1, SNo)
                        xPt = StaEl(X, 0, SNo)
                        no = True
                    End If
                    ' Points whose station and elevation are both zero are not stored. Up to this
                    ' crossing, xPt and yPt still hold the last ground point.
                    If xPt > 0 Or yPt > 0 Then
                        ' On the starting crossing, two points are stored: the interpolated
                        ' crossing, which is also saved in X1/Y1, and then the actual ground point
                        ' at X. Only one of them is the crossing.
                        If no Then
                            X1 = xPt : Y1 = yPt
                            k += 1
                            WeirCoord(k, 1).X = xPt
                            WeirCoord(k, 1).Y = yPt
                            xStart = xPt
                            yPt = StaEl(X, 1, SNo)
                            xPt = StaEl(X, 0, SNo)
                            no = False
                        End If
                        X2 = xPt : Y2 = yPt
                        k += 1
                        WeirCoord(k, 1).X = xPt
                        WeirCoord(k, 1).Y = yPt
                        If done Then Exit For
                    End If
                End If
            Next X
            ' If no rising crossing was found, the outline is closed with a point at the last
            ' stored station (X2) and the elevation of the first crossing (Y1).
            If Not done And k > 0 Then
                k += 1 : WeirCoord(k, 1).X = X2 : WeirCoord(k, 1).Y = Y1
            End If
            ' Shifts every station by CLSta(1) - CLSta(SNo), which puts this section's stations on
            ' the same reference as section 1.
            For X = 1 To k
                WeirCoord(X, 1).X = WeirCoord(X, 1).X + top - CLSta(SNo)
            Next
            ' Index 1 is placed at Z = RiverSta(SNo) - 2*SIFt and index 2 at RiverSta(SNo) +
            ' 2*SIFt. Both share the same X and Y, which gives the two faces of the solid.
            For X = 1 To k
                WeirCoord(X, 2).X = WeirCoord(X, 1).X
                WeirCoord(X, 2).Y = WeirCoord(X, 1).Y
                WeirCoord(X, 2).Z = RiverSta(SNo) + SIFt * 2
                WeirCoord(X, 1).Z = RiverSta(SNo) - SIFt * 2
            Next

            ' Each 3D point is mapped to the Z = 0 plane along the line joining it to (Xu, Yu,
            ' Zu). For example, X = (Xu*Zt - Xt*Zu)/(Zt - Zu) is where that line reaches Z = 0.
            Dim AbutCoord(k, 2) As Point
            For X = 1 To k
                For Y = 1 To 2
                    Xt = WeirCoord(X, Y).X
                    Yt = WeirCoord(X, Y).Y
                    Zt = WeirCoord(X, Y).Z
                    AbutCoord(X, Y).X = (Xu * Zt - Xt * Zu) / (Zt - Zu)
                    AbutCoord(X, Y).Y = (Yu * Zt - Yt * Zu) / (Zt - Zu)
                Next
            Next

            Dim AbutPath As New Path
            AbutPath.Stroke = Brushes.Gray : AbutPath.StrokeThickness = 1 : AbutPath.Fill = AbutBrush
            ' Outline of the index-2 face: a move to point 1, lines through points 2..k, and a
            ' line back to point 1. It is built as path markup text with invariant-culture
            ' numbers, so that decimal commas cannot break Geometry.Parse.
            Y = 2 : X1 = XCanvas3D(AbutCoord(1, Y).X) : Y1 = YCanvas3D(AbutCoord(1, Y).Y)
            sData = " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
            For X = 2 To k
                X2 = XCanvas3D(AbutCoord(X, Y).X) : Y2 = YCanvas3D(AbutCoord(X, Y).Y)
                sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
            Next
            sData = sData & " L " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
            AbutPath.Data = Geometry.Parse(sData)
            Canvas3D.Children.Add(AbutPath)
            ' Same closed outline for the index-1 face, added after the index-2 face, so it is
            ' painted on top of it.
            Y = 1 : AbutPath = New Path
            AbutPath.Stroke = Brushes.Gray : AbutPath.StrokeThickness = 1 : AbutPath.Fill = AbutBrush
            X1 = XCanvas3D(AbutCoord(1, Y).X) : Y1 = YCanvas3D(AbutCoord(1, Y).Y)
            sData = " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
            For X = 2 To k
                X2 = XCanvas3D(AbutCoord(X, Y).X) : Y2 = YCanvas3D(AbutCoord(X, Y).Y)
                sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
            Next
            sData = sData & " L " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
            AbutPath.Data = Geometry.Parse(sData)
            Canvas3D.Children.Add(AbutPath)

            ' A four-sided face joins the first and last points of both faces, in the order (1,1),
            ' (1,2), (k,2), (k,1) and back to (1,1).
            AbutPath = New Path : AbutPath.Stroke = Brushes.Gray : AbutPath.StrokeThickness = 1 : AbutPath.Fill = AbutBrush
            X1 = XCanvas3D(AbutCoord(1, 1).X) : Y1 = YCanvas3D(AbutCoord(1, 1).Y)
            sData = " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
            X2 = XCanvas3D(AbutCoord(1, 2).X) : Y2 = YCanvas3D(AbutCoord(1, 2).Y)
            sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
            X2 = XCanvas3D(AbutCoord(k, 2).X) : Y2 = YCanvas3D(AbutCoord(k, 2).Y)
            sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
            X2 = XCanvas3D(AbutCoord(k, 1).X) : Y2 = YCanvas3D(AbutCoord(k, 1).Y)
            sData = sData & " L " & X2.ToString(CultureInfo.InvariantCulture) & "," & Y2.ToString(CultureInfo.InvariantCulture)
            sData = sData & " L " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
            AbutPath.Data = Geometry.Parse(sData)
            Canvas3D.Children.Add(AbutPath)
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "3D Views"

    ''' <summary>
    ''' Moves the lower end of the 3D range down to the next Channel section, stepping over at most
    ''' one other section. If neither of the next two is Channel, StartSec3D is unchanged. The
    ''' result is clamped to 1.
    ''' </summary>
    Private Sub But3DDnDn_Click(sender As Object, e As RoutedEventArgs) Handles But3DDnDn.Click

        ' When all sections are shown, the range buttons do nothing.
        If Check3DAll.IsChecked = True Or StartSec3D = 1 Then
            Exit Sub
        Else

            If SectionType(StartSec3D - 1) = "Channel" Then
                StartSec3D = StartSec3D - 1
            ElseIf SectionType(StartSec3D - 2) = "Channel" Then
                StartSec3D = StartSec3D - 2
            End If

            If StartSec3D < 1 Then
                StartSec3D = 1
            End If

            Label3DSecDn.Content = StartSec3D.ToString
            ' Zeroes the extents before replotting, which discards any mouse-wheel zoom, because
            ' the wheel handler only edits these four values.
            Reset3DExtents()
            PlotChannel3D()
        End If
    End Sub

    ''' <summary>
    ''' Moves the lower end up by one or two to a Channel section, but only while it stays below
    ''' EndSec3D, so the range always keeps at least two sections.
    ''' </summary>
    Private Sub But3DDnUp_Click(sender As Object, e As RoutedEventArgs) Handles But3DDnUp.Click

        If Check3DAll.IsChecked = True Or StartSec3D + 1 = EndSec3D Then
            Exit Sub
        Else

            If SectionType(StartSec3D + 1) = "Channel" And StartSec3D + 1 < EndSec3D Then
                StartSec3D = StartSec3D + 1
            ElseIf SectionType(StartSec3D + 2) = "Channel" And StartSec3D + 2 < EndSec3D Then
                StartSec3D = StartSec3D + 2
            End If

            Label3DSecDn.Content = StartSec3D.ToString
            Reset3DExtents()
            PlotChannel3D()
        End If
    End Sub

    ''' <summary>
    ''' Moves the upper end down to the previous Channel section. The two-step case also requires
    ''' staying above StartSec3D.
    ''' </summary>
    Private Sub But3DUpDn_Click(sender As Object, e As RoutedEventArgs) Handles But3DUpDn.Click

        If Check3DAll.IsChecked = True Or EndSec3D - 1 = StartSec3D Then
            Exit Sub
        Else

            If SectionType(EndSec3D - 1) = "Channel" Then
                EndSec3D = EndSec3D - 1
            ElseIf SectionType(EndSec3D - 2) = "Channel" And EndSec3D - 2 > StartSec3D Then
                EndSec3D = EndSec3D - 2
            End If

            Label3DSecUp.Content = EndSec3D.ToString
            Reset3DExtents()
            PlotChannel3D()
        End If
    End Sub

    ''' <summary>
    ''' Moves the upper end up by one or two to a Channel section, never past TotSec.
    ''' </summary>
    Private Sub But3DUpUp_Click(sender As Object, e As RoutedEventArgs) Handles But3DUpUp.Click

        If Check3DAll.IsChecked = True Or EndSec3D = TotSec Then
            Exit Sub
        Else

            If SectionType(EndSec3D + 1) = "Channel" Then
                EndSec3D = EndSec3D + 1
            ElseIf SectionType(EndSec3D + 2) = "Channel" And EndSec3D + 2 <= TotSec Then
                EndSec3D = EndSec3D + 2
            End If

            If EndSec3D > TotSec Then
                EndSec3D = TotSec
            End If

            Label3DSecUp.Content = EndSec3D.ToString
            Reset3DExtents()
            PlotChannel3D()
        End If
    End Sub

    Private Sub Check3DAll_Click(sender As Object, e As RoutedEventArgs) Handles Check3DAll.Click
        Reset3DExtents()
        PlotChannel3D()
    End Sub

    Private Sub Check3DOB_Click(sender As Object, e As RoutedEventArgs) Handles Check3DOB.Click
        PlotChannel3D()
    End Sub

    Private Sub Check3DWS_Click(sender As Object, e As RoutedEventArgs) Handles Check3DWS.Click
        PlotChannel3D()
    End Sub

    ''' <summary>
    ''' Stores the cursor position for the MouseUp hit test and shows it in world units.
    ''' </summary>
    Private Sub Canvas3D_MouseMove(sender As Object, e As Input.MouseEventArgs) Handles Canvas3D.MouseMove
        MousePoint = Mouse.GetPosition(Canvas3D)
        XText.Text = "X = " & Format$(XWorld3d(MousePoint.X), UnitFormat) & " " & UnitFeet
        YText.Text = "Y = " & Format$(YWorld3d(MousePoint.Y), UnitFormat) & " " & UnitFeet
    End Sub

    ''' <summary>
    ''' Hit-tests at the position recorded by the last MouseMove rather than at the event's own
    ''' position.
    ''' </summary>
    Private Sub Canvas3D_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Canvas3D.MouseUp
        ' determine the HitTestResult
        result = VisualTreeHelper.HitTest(Canvas3D, MousePoint)
        If result.VisualHit.GetType Is GetType(Path) Or result.VisualHit.GetType Is GetType(TextBlock) Then
            Dim HitName As String
            HitName = result.VisualHit.GetValue(NameProperty)
            ' Elements named "Section" followed by a three-digit number select that section. For
            ' example, "Section012" sets SecNo to 12 and opens its input grid, switching from the
            ' Reaches tab to the Section tab.
            If Strings.Left(HitName, 7) = "Section" Then
                SecNo = Right(HitName, 3)
                SetupSectionInputGrid()
                If TabReaches.IsSelected Then TabSection.IsSelected = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each wheel notch changes both extents by 5% of their span on each side. Example: a span of
    ''' 100 grows to 110 when zooming out, or shrinks to 90 when zooming in. Zooming in is refused
    ''' with a beep once either span is 1 or less.
    ''' </summary>
    Private Sub Canvas3D_MouseWheel(sender As Object, e As MouseWheelEventArgs) Handles Canvas3D.MouseWheel
        If TotSec > 1 Then
            Dim EnlargeFactor As Single
            EnlargeFactor = 0.05
            Dx = xMax3D - xMin3D
            Dy = yMax3D - yMin3D
            If e.Delta < 0 Then
                xMin3D = xMin3D - EnlargeFactor * (Dx)
                xMax3D = xMax3D + EnlargeFactor * (Dx)
                yMin3D = yMin3D - EnlargeFactor * (Dy)
                yMax3D = yMax3D + EnlargeFactor * (Dy)
            ElseIf e.Delta > 0 Then
                If Dx <= 1.0 Or Dy <= 1.0 Then
                    Beep() : Exit Sub
                Else
                    xMin3D = xMin3D + EnlargeFactor * (Dx)
                    xMax3D = xMax3D - EnlargeFactor * (Dx)
                    yMin3D = yMin3D + EnlargeFactor * (Dy)
                    yMax3D = yMax3D - EnlargeFactor * (Dy)
                End If
            End If
            PlotChannel3D()
        End If
        ' Marks the wheel event handled, so it does not bubble up and scroll a parent container.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Restores the default view by zeroing the extents and all three PF factors.
    ''' </summary>
    Private Sub But3DRefresh_Click(sender As Object, e As RoutedEventArgs) Handles But3DRefresh.Click
        If TotSec > 1 Then
            Reset3DExtents()
            PFX = 0.0F
            PFY = 0.0F
            PFZ = 0.0F
            PlotChannel3D()
        End If
    End Sub

    ''' <summary>
    ''' PFX moves in steps of 0.05 and is held between 0.05 and 1.0.
    ''' </summary>
    Private Sub But3DXDn_Click(sender As Object, e As RoutedEventArgs) Handles But3DXDn.Click
        PFX = PFX - 0.05
        If PFX < 0.05 Then PFX = 0.05
        Reset3DExtents()
        PlotChannel3D()
    End Sub

    Private Sub But3DXUp_Click(sender As Object, e As RoutedEventArgs) Handles But3DXUp.Click
        PFX = PFX + 0.05
        If PFX > 1.0 Then PFX = 1.0
        Reset3DExtents()
        PlotChannel3D()
    End Sub

    Private Sub But3DYDn_Click(sender As Object, e As RoutedEventArgs) Handles But3DYDn.Click
        Dim Increment, MinValue As Single
        MinValue = 0.5
        ' The step scales as 0.000005 times TotDist3D, with a floor of 0.02. Example: 10,000 gives
        ' 0.05, while 2,000 gives 0.01, which is raised to 0.02. PFY stays at or above 0.5.
        Increment = 0.000025 * TotDist3D * 0.2
        If Increment < 0.02 Then Increment = 0.02
        PFY = PFY - Increment
        If PFY < MinValue Then PFY = MinValue
        Reset3DExtents()
        PlotChannel3D()
    End Sub

    Private Sub But3DYUp_Click(sender As Object, e As RoutedEventArgs) Handles But3DYUp.Click
        Dim Increment As Single
        Increment = 0.000025 * TotDist3D * 0.2
        If Increment < 0.02 Then Increment = 0.02
        ' Uses the same step rule as the Y-down button, with PFY capped at 3.
        PFY = PFY + Increment
        If PFY > 3 Then PFY = 3
        Reset3DExtents()
        PlotChannel3D()
    End Sub

    ''' <summary>
    ''' Sets all four 3D extents to zero.
    ''' </summary>
    Private Sub Reset3DExtents()
        xMin3D = 0
        xMax3D = 0
        yMin3D = 0
        yMax3D = 0
    End Sub

    Private Sub Check3DColor_Click(sender As Object, e As RoutedEventArgs) Handles Check3DColor.Click
        PlotChannel3D()
    End Sub

    Private Sub Check3DSec_Click(sender As Object, e As RoutedEventArgs) Handles Check3DSec.Click
        PlotChannel3D()
    End Sub

#End Region

#Region "Sections"

    Private Sub CheckScourSec_Click(sender As Object, e As RoutedEventArgs) Handles CheckScourSec.Click
        PlotChSec()
    End Sub

    Private Sub ScourPierShape_DropDownClosed(sender As Object, e As EventArgs) Handles ScourPierShape.DropDownClosed
        ' Only the first change in an editing session records an undo entry, because
        ' StillGridEditing suppresses later ones. Any change marks the results as out of date.
        If Not StillGridEditing And SecNo > 0 Then SetUndoRedo("Edit " & SectionType(SecNo) & " Section", True) : StillGridEditing = True
        ScourPierShp(SecNo) = ScourPierShape.SelectedIndex
        ResultsAreCurrent = False
        UpdateBridgeInputGrid()
    End Sub

    Private Sub MenuExportQResultsGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportQResultsGrid.Click
        ExportGrid("QuickResultsGrid")
    End Sub

#End Region

#Region "TIN Surface"

    ''' <summary>
    ''' Lets the user pick a LandXML file, records its name and path, and runs the ImportTINCh
    ''' dialog. It then reports the outcome based on SurfaceON and TINCancel, and refreshes the
    ''' plan.
    ''' </summary>
    Public Sub OpenTINDialog()
        ' Create OpenFileDialog
        Dim dlg As New Microsoft.Win32.OpenFileDialog()

        ' Set filter for file extension and default file extension
        dlg.DefaultExt = ".xml"
        dlg.Filter = "LandXML (.xml)|*.xml"

        ' Display OpenFileDialog by calling ShowDialog method
        Dim result? As Boolean = dlg.ShowDialog()

        ' Get the selected file name
        If result = True Then
            ' Open document
            Dim filename As String
            filename = dlg.FileName
            TINSurfaceFilename = IO.Path.GetFileName(dlg.FileName)
            TINSurfaceFilePath = dlg.FileName
            ' If a window titled "ImportTIN..." already exists, it is brought forward and the
            ' method returns. In that case the import-result handling below does not run.
            For Each wnd As Window In Application.Current.Windows ' open only one tin window at a time
                Dim title As String = wnd.Title
                If Strings.Left(title, 9) = "ImportTIN" Then
                    wnd.Show() : wnd.Activate() : wnd.WindowState = WindowState.Normal : Exit Sub
                End If
            Next wnd
            Dim newImportTINCh As New ImportTINCh()
            ' ShowDialog blocks until the import window closes, so SurfaceON and the TIN arrays
            ' are read only after it has filled them.
            newImportTINCh.ShowDialog()

            If SurfaceON Then
                SecNo = 0
                Dim n1 As Integer
                Dim n2 As Integer
                ' The arrays are used from index 1, so UBound gives the number of points and
                ' faces. A surface with more than 10,000 points is cleared rather than drawn.
                n1 = UBound(TINary3d)
                n2 = UBound(TINOrder)
                If n1 > 10000 Then
                    msg = "We found " & n1.ToString & " Points and " & n2.ToString & " Faces"
                    msg = msg & vbCr & vbCr & "Cannot render. File exceeds maximum number of 10,000 pts."
                    msg = msg & vbCr & vbCr & "Click [Ok] to continue"
                    MessageBox.Show(msg, "Land XML TIN Surface is Too Large", MessageBoxButton.OK)
                    ClearTINSurface()
                    DrawingExtents()
                    TINSurfaceOptions.Visibility = Visibility.Collapsed
                    ZText.Visibility = Visibility.Collapsed
                    TINSurfaceName.Visibility = Visibility.Collapsed
                    TINSurfaceName.Text = ""
                    TINCancel = True
                Else
                    msg = "We found " & n1.ToString & " Points and " & n2.ToString & " Faces"
                    msg = msg & vbCr & vbCr & "Click [Ok] to continue"
                    MessageBox.Show(msg, "Land XML Surface Import Successful!", MessageBoxButton.OK)
                    DrawingExtentsTIN()
                    TINSurfaceOptions.Visibility = Visibility.Visible
                    ZText.Visibility = Visibility.Visible
                    TINSurfaceName.Visibility = Visibility.Visible
                    TINSurfaceName.Text = "TIN Surface: " & SurfName
                    INeedSaved = True
                End If
            Else
                ' No failure message is shown when TINCancel is already set, for example when the
                ' import was cancelled.
                If Not TINCancel Then
                    msg = "XML file could not be imported successfully"
                    MessageBox.Show(msg, "LandXML TIN Surface Import", MessageBoxButton.OK)
                    ClearTINSurface()
                    DrawingExtents()
                    TINSurfaceOptions.Visibility = Visibility.Collapsed
                    ZText.Visibility = Visibility.Collapsed
                    TINSurfaceName.Visibility = Visibility.Collapsed
                    TINSurfaceName.Text = ""
                    TINCancel = True
                End If
            End If

            RefreshPlan()
        Else
            ' Closing the file dialog without choosing a file only sets TINCancel.
            TINCancel = True
        End If

    End Sub

    ''' <summary>
    ''' Resets SecNo and rebuilds ground profile points for every section, passing False for each.
    ''' </summary>
    Public Sub UpdateTINGround()
        SecNo = 0
        For Sec As Integer = 1 To TotSec
            GetGroundProfPts(Sec, False)
        Next Sec
    End Sub

    ''' <summary>
    ''' Each TINOrder entry holds three vertex indices into TINary3d, in its X, Y and Z fields. Each
    ''' triangle becomes an unfilled, unclosed figure whose third line returns to the first vertex.
    ''' As a result, edges shared by two triangles are stroked twice.
    ''' </summary>
    Sub DrawTINSurface()
        tin = New Path
        tin.UseLayoutRounding = True
        tin.StrokeThickness = 1
        If TINLight.IsChecked = True Then
            tin.Stroke = Brushes.DarkGray
        Else
            tin.Stroke = Brushes.Gray
        End If
        Dim Vert1 As Integer
        Dim Vert2 As Integer
        Dim Vert3 As Integer
        Dim TINxc1 As Double
        Dim TINyc1 As Double
        Dim sgStream = New StreamGeometry

        Using sgCon = sgStream.Open
            For i = 1 To UBound(TINOrder)
                Vert1 = TINOrder(i).X : Vert2 = TINOrder(i).Y : Vert3 = TINOrder(i).Z
                X1 = XCanvas(TINary3d(Vert1).X) : Y1 = YCanvas(TINary3d(Vert1).Y)
                X2 = XCanvas(TINary3d(Vert2).X) : Y2 = YCanvas(TINary3d(Vert2).Y)
                TINxc1 = XCanvas(TINary3d(Vert3).X) : TINyc1 = YCanvas(TINary3d(Vert3).Y)
                sgCon.BeginFigure(New Point(X1, Y1), False, False)
                sgCon.LineTo(New Point(X2, Y2), True, True)
                sgCon.LineTo(New Point(TINxc1, TINyc1), True, True)
                sgCon.LineTo(New Point(X1, Y1), True, True)
            Next i
        End Using

        ' Freezing makes the finished geometry read-only, which lets WPF render it without
        ' tracking changes.
        sgStream.Freeze()
        tin.Data = sgStream
        Canvas1.Children.Add(tin)
    End Sub

    ''' <summary>
    ''' Same triangle drawing as DrawTINSurface, but it uses the plan-canvas transforms
    ''' XCanvasPl/YCanvasPl and adds the path to CanvasPl.
    ''' </summary>
    Sub DrawTINSurfacePl()
        tinPl = New Path
        tinPl.UseLayoutRounding = True
        tinPl.StrokeThickness = 1
        If TINLight.IsChecked = True Then
            tinPl.Stroke = Brushes.DarkGray
        Else
            tinPl.Stroke = Brushes.Gray
        End If
        Dim Vert1 As Integer
        Dim Vert2 As Integer
        Dim Vert3 As Integer
        Dim TINxc1 As Double
        Dim TINyc1 As Double
        Dim sgStream = New StreamGeometry

        Using sgCon = sgStream.Open
            For i = 1 To UBound(TINOrder)
                Vert1 = TINOrder(i).X : Vert2 = TINOrder(i).Y : Vert3 = TINOrder(i).Z
                X1 = XCanvasPl(TINary3d(Vert1).X) : Y1 = YCanvasPl(TINary3d(Vert1).Y)
                X2 = XCanvasPl(TINary3d(Vert2).X) : Y2 = YCanvasPl(TINary3d(Vert2).Y)
                TINxc1 = XCanvasPl(TINary3d(Vert3).X) : TINyc1 = YCanvasPl(TINary3d(Vert3).Y)
                sgCon.BeginFigure(New Point(X1, Y1), False, False)
                sgCon.LineTo(New Point(X2, Y2), True, True)
                sgCon.LineTo(New Point(TINxc1, TINyc1), True, True)
                sgCon.LineTo(New Point(X1, Y1), True, True)
            Next i
        End Using

        sgStream.Freeze()
        tinPl.Data = sgStream
        CanvasPl.Children.Add(tinPl)
    End Sub

    Public Sub ClearTINSurface()
        ' Shrinks the arrays to just index 0, so UBound is 0 and the loops that start at 1 draw
        ' nothing.
        ReDim TINary3d(0)
        ReDim TINOrder(0)
        ReDim GrndSta(0)
        ReDim GrndEl(0)
        xMax3DS = 0 : xMin3DS = 0 : yMax3DS = 0 : yMin3DS = 0
        SurfaceON = False
        TINSurfaceOptions.Visibility = Visibility.Collapsed
        ZText.Visibility = Visibility.Collapsed
        TINSurfaceName.Visibility = Visibility.Collapsed
        TINSurfaceName.Text = ""
        TINSurfaceFilename = ""
        TINSurfaceFilePath = ""
        ButSurface.ToolTip = "Import TIN Surface"
    End Sub

    ''' <summary>
    ''' Redraws whichever of the model or plan tabs is showing, so the TIN display change takes
    ''' effect.
    ''' </summary>
    Private Sub TINVisibility_Click(sender As Object, e As RoutedEventArgs) Handles TINVisibility.Click
        If TabModel.IsSelected Then
            RefreshPlan()
        ElseIf TabPlan.IsSelected Then
            PlotPlanNew()
        End If
    End Sub

    Private Sub TINDark_Click(sender As Object, e As RoutedEventArgs) Handles TINDark.Click
        If TabModel.IsSelected Then
            RefreshPlan()
        ElseIf TabPlan.IsSelected Then
            PlotPlanNew()
        End If
    End Sub

    Private Sub TINLight_Click(sender As Object, e As RoutedEventArgs) Handles TINLight.Click
        If TabModel.IsSelected Then
            RefreshPlan()
        ElseIf TabPlan.IsSelected Then
            PlotPlanNew()
        End If
    End Sub

#End Region

End Class
