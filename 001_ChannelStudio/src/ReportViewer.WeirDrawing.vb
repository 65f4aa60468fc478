' Fills the part of one channel cross-section that lies below the level HCrdEl(SNo) as a single
' closed shape on CanvasCh. DrawWeir walks the section's points in order and finds where the level
' crosses a falling segment and then a rising one. It builds a path-markup string in the shared
' field sData from those points, each shifted by Scx.
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class ReportViewer
    Inherits System.Windows.Window


    ''' <summary>
    ''' StaEl(X, 0, SNo) is used as the station and StaEl(X, 1, SNo) as the elevation of point X in
    ''' section SNo.
    ''' </summary>
    Public Sub DrawWeir(SNo As Integer, Scx As Single)
        Dim TopEl As Single = 0.0
        Dim MSp As Integer = MaxSecPts
        For X = 1 To MSp
            If StaEl(X, 1, SNo) > TopEl Then TopEl = StaEl(X, 1, SNo)
        Next X
        Dim bX, bY, Q As Single
        ' VBSl marks a left crossing that starts the figure, and VBSr marks a right crossing that
        ' closes it.
        Dim VBSl, VBSr As Boolean
        Try
            Dim Y, Z As Single
            Dim Path1 As New Path
            Path1.Stroke = Brushes.Gray
            Path1.StrokeThickness = 0.0
            Path1.Fill = AbutBrush
            Path1.IsHitTestVisible = False
            sData = ""
            Y = 0.0 : Z = 0.0
            bY = HCrdEl(SNo)
            For X = 1 To MaxSecPts
                ' Points with neither coordinate positive are skipped as empty slots.
                If StaEl(X, 0, SNo) > 0 Or StaEl(X, 1, SNo) > 0 Then
                    If bY > StaEl(X, 1, SNo) And X > 0 Then
                        ' The previous point is at or above the level and this one is below it, so
                        ' the level cuts a falling segment. For example, (10, 5) then (20, 1) with
                        ' level 3 gives bX = 10 * 2 / 4 = 5, so the crossing is at station 15.
                        If bY <= StaEl(X - 1, 1, SNo) Then
                            bX = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                            bX *= bY - StaEl(X, 1, SNo)
                            bX /= Math.Abs(StaEl(X, 1, SNo) - StaEl(X - 1, 1, SNo))
                            Z = bY : Y = StaEl(X, 0, SNo) - bX
                            VBSl = True
                        Else
                            Z = StaEl(X, 1, SNo) : Y = StaEl(X, 0, SNo)
                            If Z = bY Then VBSl = True
                        End If
                    ElseIf bY <= StaEl(X, 1, SNo) And X > 1 And bY > StaEl(X - 1, 1, SNo) Then
                        ' A rising segment crosses the level here. For example, (30, 1) then (40,
                        ' 5) with level 3 gives a crossing at station 35.
                        If bY < StaEl(X, 1, SNo) Then
                            bX = StaEl(X, 0, SNo) - StaEl(X - 1, 0, SNo)
                            bX *= bY - StaEl(X - 1, 1, SNo)
                            bX /= StaEl(X, 1, SNo) - StaEl(X - 1, 1, SNo)
                            Z = bY : Y = StaEl(X - 1, 0, SNo) + bX
                            VBSr = True
                        Else
                            Z = StaEl(X, 1, SNo) : Y = StaEl(X, 0, SNo)
                            VBSr = True
                        End If
                    ElseIf bY = StaEl(X, 1, SNo) Then
                        Z = StaEl(X, 1, SNo) : Y = StaEl(X, 0, SNo)
                        VBSl = True
                    End If
                    If Y > 0.0 Or Z > 0.0 Then
                        If VBSl = True Then
                            X1 = Y + Scx : Y1 = Z
                            sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                            ' Q keeps the left crossing's station while Y and Z move on to the
                            ' current point, so that point follows the crossing in the path.
                            Q = Y : Z = StaEl(X, 1, SNo) : Y = StaEl(X, 0, SNo)
                            VBSl = False
                        End If
                        X2 = Y + Scx : Y2 = Z
                        sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                        ' A right crossing closes the figure along the level back to its start and
                        ' ends the walk.
                        If VBSr = True Then
                            X2 = Q + Scx : Y2 = Z
                            sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                            VBSr = False
                            Y = 0.0 : Z = 0.0
                            Exit For
                        End If
                    End If
                End If
            Next X
            ' If no right crossing is found, the figure is closed at the start elevation Y1.
            If VBSr = False And sData <> "" Then
                sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
            End If
            ' Using InvariantCulture keeps decimal points in the markup that Geometry.Parse reads.
            ' If anything in the block throws, the exception is discarded and nothing is added.
            Path1.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(Path1)
        Catch
        End Try
    End Sub

End Class
