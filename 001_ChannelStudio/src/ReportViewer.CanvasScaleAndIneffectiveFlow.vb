' Draws a cross-section's ineffective-flow zones as shaded polygons on the CanvasCh canvas. GetScx
' picks an axis step from a data range and also stores it in the shared Scx field. XCanvasCh and
' YCanvasCh map data coordinates to canvas pixels using the shared bounds xMinS, xMaxS, yMinS and
' yMaxS, and PtCh formats one mapped point for WPF path markup. DrawIneffectFlow walks the profile
' points in StaEl for one section and builds one closed polygon for the left limit (StaInEffL) and
' one for the right limit (StaInEffR), each lying between the profile and the limit's level. Every
' x it draws is offset by the current Scx, so the step and the bounds must be set before drawing.
Imports System.Math
Imports Microsoft.Win32
Imports System
Imports System.IO
Imports System.Globalization
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports System.Windows.Ink
Imports Microsoft.VisualBasic
Partial Public Class ReportViewer
    Inherits System.Windows.Window


    ''' <summary>
    ''' Select Case takes the first matching branch, so shared boundaries go to the smaller step.
    ''' For example, an imperial range of exactly 1 gives 0.25, and a range of 12 gives 1.0. The
    ''' result is also left in Scx, which the drawing code reads later.
    ''' </summary>
    Public Function GetScx(ByVal xMX As Double, ByVal xMN As Double) As Single
        GetScx = 0.5
        If GoMetric = False Then
            Select Case xMX - xMN
                Case Is <= 0.5 : Scx = 0.1
                Case 0.5 To 1 : Scx = 0.25
                Case 1 To 4.5 : Scx = 0.5
                Case 4.5 To 15 : Scx = 1.0
                Case 15 To 30 : Scx = 2.0
                Case 30 To 75 : Scx = 5.0
                Case 75 To 150 : Scx = 10.0
                Case 150 To 300 : Scx = 20.0
                Case 300 To 500 : Scx = 25.0
                Case 500 To 1000 : Scx = 50.0
                Case 1000 To 2000 : Scx = 100.0
                Case 2000 To 4000 : Scx = 200.0
                Case 4000 To 5000 : Scx = 250.0
                ' Ranges from 4000 to 5000 are caught by the branch above, so this branch is only
                ' reached for ranges above 5000.
                Case Is > 4000 : Scx = 500.0
                Case Else : Scx = 0.5
            End Select
        Else
            If GoMetric = True Then
                Select Case xMX - xMN
                    Case Is <= 0.25 : Scx = 0.05
                    Case 0.25 To 1 : Scx = 0.1
                    Case 1 To 4.5 : Scx = 0.25
                    Case 4.5 To 10 : Scx = 0.5
                    Case 10 To 15 : Scx = 1
                    Case 15 To 25 : Scx = 2
                    Case 25 To 50 : Scx = 5
                    Case 50 To 150 : Scx = 10
                    Case 150 To 300 : Scx = 20
                    Case 300 To 600 : Scx = 50
                    Case Is > 600 : Scx = 100
                    Case Else : Scx = 0.5
                End Select

            End If
        End If

        ' The Scx field is assigned in both tables, so the field and the return value always
        ' agree.
        GetScx = Scx
    End Function

    ''' <summary>
    ''' This is a linear map from [xMinS, xMaxS] onto [0, Width]. For example, with bounds 0 to 100
    ''' and a width of 500, X = 20 maps to 100.
    ''' </summary>
    Public Function XCanvasCh(ByVal X As Single)
        XCanvasCh = (X - xMinS) * CanvasCh.Width / (xMaxS - xMinS)
    End Function
    ''' <summary>
    ''' The result is subtracted from Height so that larger Y values are drawn higher up. For
    ''' example, with bounds 0 to 50 and a height of 200, Y = 10 maps to 160.
    ''' </summary>
    Public Function YCanvasCh(ByVal Y As Single)
        YCanvasCh = CanvasCh.Height - (Y - yMinS) * CanvasCh.Height / (yMaxS - yMinS)
    End Function
    ''' <summary>
    ''' Invariant culture keeps the decimal point as "." so that the comma separates only the two
    ''' coordinates when Geometry.Parse reads the path.
    ''' </summary>
    Private Function PtCh(ByVal X As Single, ByVal Y As Single) As String
        Return Convert.ToString(XCanvasCh(X), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Points whose x and y are both 0 are skipped as empty. For each side, the path starts with M,
    ''' adds L segments, and ends back at its first point, so the fill closes the polygon.
    ''' </summary>
    Private Sub DrawIneffectFlow(ByVal SNo As Integer)
        Dim xM As Single, yM As Single, Zmax As Single
        Dim zM As Single, WFP As System.Windows.Shapes.Path, zmaxFE1 As Single
        '--left side
        WFP = New System.Windows.Shapes.Path
        WFP.Stroke = Brushes.DarkGreen
        WFP.StrokeThickness = 1
        WFP.Fill = Brushes.Green
        WFP.Opacity = 0.5
        sData = ""
        xM = 0.0 : yM = 0.0
        ' Index 1 holds the left limit's level and index 0 its x. A level of 0 or less means there
        ' is no left zone.
        zM = StaInEffL(1, SNo)

        If zM > 0 Then
            For X = 1 To MaxSecPts
                If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                    ' Finds the first point below the level. If the point before it is at or above
                    ' the level, the start is interpolated back along that segment. For example,
                    ' with (10, 8) then (20, 4) and a level of 6, the start is at 20 - 10·2/4 =
                    ' 15.
                    If zM > StaEl(X, 1, SNo) And X > 1 Then
                        If zM <= StaEl(X - 1, 1, SNo) Then
                            Zmax = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                            Zmax = Zmax * (zM - StaEl(X, 1, SNo)) / Abs(StaEl(X, 1, SNo) - StaEl(X - 1, 1, SNo))
                            yM = zM : xM = StaEl(X, 0, SNo) - Zmax : IneffFlow = True : Exit For
                        Else
                            yM = zM : xM = StaEl(X, 0, SNo) : IneffFlow = True : Exit For
                        End If

                    End If
                End If
            Next
            X1 = xM + Scx : Y1 = yM
            sData = " M " & PtCh(X1, Y1)
            ' Stores the left start, including the Scx offset, so the right pass can ignore points
            ' left of it.
            zmaxFE1 = X1
            ' Z is where the start was found. If no point lies below the level, Z is MaxSecPts + 1
            ' and the next loop adds nothing.
            Z = X
            For X = Z To MaxSecPts
                If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                    ' Traces the profile below the level, up to the left limit's x.
                    If zM > StaEl(X, 1, SNo) And StaEl(X, 0, SNo) < StaInEffL(0, SNo) Then
                        yM = StaEl(X, 1, SNo)
                        xM = StaEl(X, 0, SNo)
                        X2 = xM + Scx : Y2 = yM
                        sData = sData & " L " & PtCh(X2, Y2)
                    End If
                End If
            Next
            xM = 0.0 : yM = 0.0
            For X = 1 To MaxSecPts
                If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                    If StaEl(X, 0, SNo) > StaInEffL(0, SNo) And X > 1 Then
                        If StaEl(X - 1, 0, SNo) <= StaInEffL(0, SNo) Then
                            Dy = StaEl(X - 1, 1, SNo) - StaEl(X, 1, SNo)
                            Dx = Math.Abs(StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo))
                            Zmax = (StaEl(X, 0, SNo) - StaInEffL(0, SNo))
                            ' Linear interpolation of the profile at the limit's x. For example,
                            ' with (30, 2) then (40, 6) and a limit at 35, Zmax = 5·(−4)/10 = −2,
                            ' giving y = 4.
                            Zmax = Zmax * Dy / Dx
                            yM = StaEl(X, 1, SNo) + Zmax
                            ' If the profile at the limit stands above the level, the path returns
                            ' to the start instead of dropping to the limit.
                            If yM > zM Then
                                X2 = X1 : Y2 = Y1
                            Else
                                xM = StaInEffL(0, SNo)
                                X2 = xM + Scx : Y2 = yM
                            End If
                            sData = sData & " L " & PtCh(X2, Y2)
                            Exit For
                        Else
                            yM = StaEl(X, 1, SNo)
                            xM = StaInEffL(0, SNo)
                            X2 = xM + Scx : Y2 = yM
                            sData = sData & " L " & PtCh(X2, Y2)
                            Exit For
                        End If

                    End If
                End If
            Next
            ' Rises vertically to the level at the last x, and the next segment runs along the
            ' level back to the start.
            X3 = X2 : Y3 = Y1
            sData = sData & " L " & PtCh(X3, Y3)
            sData = sData & " L " & PtCh(X1, Y1)
            WFP.Data = System.Windows.Media.Geometry.Parse(sData)
            CanvasCh.Children.Add(WFP)
        End If
        '----------------------right side

        WFP = New System.Windows.Shapes.Path
        WFP.Stroke = Brushes.DarkGreen
        WFP.StrokeThickness = 1
        WFP.Fill = Brushes.Green
        WFP.Opacity = 0.5
        sData = ""
        xM = 0.0 : yM = 0.0 : X1 = 0.0 : Y1 = 0.0
        ' The right pass clears X1 and Y1. An empty sData after the first loop means no polygon is
        ' drawn.
        zM = StaInEffR(1, SNo)
        If zM > 0 Then
            For X = 1 To MaxSecPts
                If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                    If StaEl(X, 0, SNo) > StaInEffR(0, SNo) And X > 1 Then
                        If StaEl(X - 1, 0, SNo) <= StaInEffR(0, SNo) Then
                            Dy = StaEl(X - 1, 1, SNo) - StaEl(X, 1, SNo)
                            Dx = Math.Abs(StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo))
                            Zmax = (StaEl(X, 0, SNo) - StaInEffR(0, SNo))
                            Zmax = Zmax * Dy / Dx
                            yM = StaEl(X, 1, SNo) + Zmax
                            ' When the profile at the right limit is above the level, nothing is
                            ' started, and this side is skipped.
                            If yM > zM Then
                                Exit For
                            Else
                                xM = StaInEffR(0, SNo)
                                X1 = xM + Scx : Y1 = yM
                                sData = " M " & PtCh(X1, Y1)
                                Exit For
                            End If
                        Else
                            yM = StaEl(X, 1, SNo)
                            xM = StaInEffR(0, SNo)
                            X1 = xM + Scx : Y1 = yM
                            sData = " M " & PtCh(X1, Y1)
                            Exit For
                        End If

                    End If
                End If
            Next
            If sData <> "" Then
                Z = X
                ' Adds every point beyond the limit that lies below the level. Z ends at the last
                ' point added.
                For X = 1 To MaxSecPts
                    If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                        If zM > StaEl(X, 1, SNo) And StaEl(X, 0, SNo) > StaInEffR(0, SNo) Then
                            yM = StaEl(X, 1, SNo)
                            xM = StaEl(X, 0, SNo)
                            X2 = xM + Scx : Y2 = yM
                            sData = sData & " L " & PtCh(X2, Y2)
                            Z = X
                        End If
                    End If
                Next
            End If

            xM = 0.0 : yM = 0.0
            For X = Z To MaxSecPts
                ' The test x >= zmaxFE1 - Scx drops points left of the left zone's start. If no
                ' left zone was drawn, zmaxFE1 is 0.
                If StaEl(X, 0, SNo) >= zmaxFE1 - Scx And StaEl(X, 1, SNo) > 0 Then
                    If zM <= StaEl(X, 1, SNo) And X > 1 Then
                        If zM >= StaEl(X - 1, 1, SNo) Then
                            Zmax = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                            ' This mirrors the left interpolation but runs forward from the lower
                            ' point. For example, with (50, 4) then (60, 8) and a level of 6, x =
                            ' 50 + 10·2/4 = 55.
                            Zmax = Zmax * (zM - StaEl(X - 1, 1, SNo)) / Abs(StaEl(X, 1, SNo) - StaEl(X - 1, 1, SNo))
                            yM = zM : xM = StaEl(X - 1, 0, SNo) + Zmax
                            Exit For
                        Else
                            yM = zM : xM = StaEl(X, 0, SNo)
                            Exit For
                        End If
                    End If
                End If
            Next
            X2 = xM + Scx : Y2 = yM
            If sData = "" Then
            Else
                sData = sData & " L " & PtCh(X2, Y2)
                ' The path closes through the limit's x at the level and then back to the starting
                ' point at the limit.
                X3 = StaInEffR(0, SNo) + Scx : Y3 = zM
                sData = sData & " L " & PtCh(X3, Y3)
                sData = sData & " L " & PtCh(X1, Y1)
                WFP.Data = System.Windows.Media.Geometry.Parse(sData)
                CanvasCh.Children.Add(WFP)
                IneffFlow = True
            End If
        End If
    End Sub

End Class
