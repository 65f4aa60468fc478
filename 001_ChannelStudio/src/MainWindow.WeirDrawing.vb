' Draws a filled weir outline over the current cross section on the CanvasCh canvas. DrawWeir
' walks the section's station/elevation points and finds where the ground line crosses the weir
' crest elevation. It builds WPF path markup in the shared sData field, keeping the start and last
' points in the shared X1, Y1, X2 and Y2 fields. The markup is converted to canvas coordinates
' through XCanvasCh and YCanvasCh, parsed into a Path, and added to CanvasCh.
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports C1.WPF.FlexGrid
Imports System.Windows.Threading
Imports System.Deployment.Application
Imports System.IO
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Sub to draw weir on cross section canvas (CanvasCh)
    ''' </summary>
    Public Sub DrawWeir(ByVal Scx As Single)
        ' This sub draws weir on the cross section canvas CanvasCh
        Dim MaxY As Single, TempXS As Single, TempYS As Single,
            TempX As Single = 0,
            LXx As Single, RXx As Single, Cond1 As Boolean = False, Cond2 As Boolean = False

        MaxY = 0
        For X = 1 To MaxSecPts
            If StaEl(X, 1, SecNo) > MaxY Then MaxY = StaEl(X, 1, SecNo)
        Next X
        Try
            Dim Weirline As New System.Windows.Shapes.Path
            Weirline.Stroke = Brushes.Gray
            Weirline.StrokeThickness = 0
            Weirline.Fill = AbutBrush
            Weirline.IsHitTestVisible = False

            ' Cleared so markup from an earlier call is not carried into this outline.
            sData = ""
            LXx = 0
            RXx = 0
            ' The crest elevation; the drawn area lies between it and the ground below it.
            Dim Elev As Single = HCrdEl(SecNo)
            'TempYS is the top of the weir, TempX is the X coordinate
            'Cond1 is True and Cond2 False if at left abutment or drawing left to right
            For X = 1 To MaxSecPts
                ' Points whose station and elevation are both zero or less are skipped.
                If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) > 0 Then
                    If Elev > StaEl(X, 1, SecNo) And X > 0 Then
                        ' The ground drops below the crest between the previous point and this
                        ' one, so the left crossing is interpolated. For example, previous (20,
                        ' 10), this (30, 4) and crest 7 give 10*(7-4)/6 = 5, so the crossing is at
                        ' station 25. The divisor can't be zero here because the previous
                        ' elevation is above this one.
                        If Elev <= StaEl(X - 1, 1, SecNo) Then
                            ' B-Point to left  of A-Point
                            TempXS = StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo)
                            TempXS = TempXS * (Elev - StaEl(X, 1, SecNo))
                            TempXS = TempXS / Math.Abs(StaEl(X, 1, SecNo) - StaEl(X - 1, 1, SecNo))
                            TempYS = Elev
                            TempX = StaEl(X, 0, SecNo) - TempXS
                            Cond1 = True
                        Else
                            TempYS = StaEl(X, 1, SecNo)
                            TempX = StaEl(X, 0, SecNo)
                            If TempYS = Elev Then Cond1 = True
                        End If
                    ElseIf Elev <= StaEl(X, 1, SecNo) And X > 1 And Elev > StaEl(X - 1, 1, SecNo) Then
                        If Elev < StaEl(X, 1, SecNo) Then
                            ' B-Point to Right  of A-Point
                            TempXS = StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo)
                            TempXS = TempXS * (Elev - StaEl(X - 1, 1, SecNo))
                            TempXS = TempXS / (StaEl(X, 1, SecNo) - StaEl(X - 1, 1, SecNo))
                            TempYS = Elev
                            TempX = StaEl(X - 1, 0, SecNo) + TempXS
                            Cond2 = True
                        Else
                            TempYS = StaEl(X, 1, SecNo)
                            TempX = StaEl(X, 0, SecNo)
                            Cond2 = True
                        End If
                    ElseIf Elev = StaEl(X, 1, SecNo) Then
                        TempYS = StaEl(X, 1, SecNo)
                        TempX = StaEl(X, 0, SecNo)
                        Cond1 = True
                    End If
                    ' Once a point has been set, each ground point below the crest and each
                    ' crossing appends a line segment.
                    If TempX > 0 Or TempYS > 0 Then
                        ' At a start, M moves to the crossing and LXx keeps its station for
                        ' closing. TempX and TempYS are then reset to this ground point so the
                        ' next L traces down to it.
                        If Cond1 Then
                            X1 = TempX + Scx
                            Y1 = TempYS
                            sData = " M " & Convert.ToString(XCanvasCh(CSng(X1)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(CSng(Y1)), CultureInfo.InvariantCulture)
                            LXx = TempX
                            TempYS = StaEl(X, 1, SecNo)
                            TempX = StaEl(X, 0, SecNo)
                            Cond1 = False
                        End If
                        X2 = TempX + Scx
                        Y2 = TempYS
                        sData = sData & " L " & Convert.ToString(XCanvasCh(CSng(X2)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(CSng(Y2)), CultureInfo.InvariantCulture)
                        ' At the right end, the path runs back along the crest to the left
                        ' crossing station and then to the start point, closing the polygon, and
                        ' the loop stops.
                        If Cond2 Then
                            X2 = LXx + Scx
                            Y2 = TempYS
                            sData = sData & " L " & Convert.ToString(XCanvasCh(CSng(X2)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(CSng(Y2)), CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(XCanvasCh(CSng(X1)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(CSng(Y1)), CultureInfo.InvariantCulture)
                            Cond2 = False
                            TempX = 0
                            TempYS = 0
                            Exit For
                        End If
                    End If
                End If
            Next X
            ' If no right crossing was found, the outline is closed at height Y1 above the last
            ' point X2 and then back to the start.
            If Not (Cond2) And sData <> "" Then
                sData = sData & " L " & Convert.ToString(XCanvasCh(CSng(X2)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(CSng(Y1)), CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(XCanvasCh(CSng(X1)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(CSng(Y1)), CultureInfo.InvariantCulture)
            End If
            ' Invariant culture keeps the decimal point that path markup needs. Any exception in
            ' parsing or drawing is swallowed, so no weir is added.
            Weirline.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(Weirline)
        Catch
        End Try
    End Sub

End Class
