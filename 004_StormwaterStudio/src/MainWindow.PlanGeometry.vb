' Positions the ID labels of the crossing, lines, inlets and outfalls on the plan canvas, and
' keeps line geometry (lengths, relative angles, bearings, endpoints) consistent when a line or
' manhole moves; the Delete button handler also lives here. All of it works on shared per-line
' arrays indexed by line number, the Crossing record, and the scratch fields
' DragDeltaX/DragDeltaY, which several methods overwrite. World units become pixels through
' XCanvas/YCanvas and the scale Canvas1.Width/(xMax-xMin). A line's downstream line (DnsLn) must
' have a current Bearing before ComputeBearingAngle or ComputeCoords handles it. The label methods
' read Bearing, so they depend on those methods having run.
Imports C1.WPF.FlexGrid
Imports C1.WPF
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.C1Chart
Imports scg = System.Collections.Generic

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Returns the top-left canvas point for the crossing's ID label and rotates Lb so the text
    ''' runs along the crossing, centred on its midpoint and pushed sideways clear of its drawn
    ''' width. It reads the Crossing record and overwrites DragDeltaX/DragDeltaY.
    ''' </summary>
    Public Function CrossIdLabelPos(ByVal TxtSize As Size, ByVal Lb As Label) As Point
        Dim Angle, NewX, NewY, Xcenter, Ycenter As Single
        Dim CrossAngle As Double
        Dim Bearing As Double
        ' Midpoint of the two crossing points in world units, converted to canvas units; Y is
        ' handled the same way just below.
        Xcenter = Crossing.X2 - ((Crossing.X2 - Crossing.X1) * 0.5)
        Xcenter = XCanvas(Xcenter)
        Ycenter = Crossing.Y2 - ((Crossing.Y2 - Crossing.Y1) * 0.5)
        Ycenter = YCanvas(Ycenter)

        ' A zero run is replaced by 0.0001 so the division cannot fail, and Atan then gives nearly
        ' a quarter turn for a vertical crossing. The rise is first point minus second point.
        DragDeltaX = Crossing.X2 - Crossing.X1
        If DragDeltaX = 0 Then DragDeltaX = 0.0001
        DragDeltaY = Crossing.Y1 - Crossing.Y2
        CrossAngle = Math.Atan(DragDeltaY / DragDeltaX) * DegreesPerRadian
        ' Atan only covers the right half-plane, so a zero or negative run moves the angle half a
        ' turn: upward when the rise is non-negative, downward otherwise.
        Select Case DragDeltaX
            Case <= 0 'The line in going up
                If DragDeltaY >= 0 Then
                    'The line is also sloping up... add 180 degrees
                    CrossAngle = HalfTurnDegrees + CrossAngle
                Else
                    'The line is also sloping down... subtract 180 degrees
                    CrossAngle = -1 * HalfTurnDegrees + CrossAngle
                End If
            Case Else

        End Select
        If CrossAngle > HalfTurnDegrees Then CrossAngle = CrossAngle - FullTurnDegrees
        If CrossAngle < HalfTurnDegrees * -1 Then CrossAngle = CrossAngle + FullTurnDegrees

        Bearing = CrossAngle
        ' This literal-180 normalisation recurs throughout the file: 200 becomes 200 - 180 - 180 =
        ' -160, and -200 becomes -200 + 180 + 180 = 160.
        If Bearing > 180 Then
            Bearing = Bearing - Fix(Bearing / 180) * 180 - 180
        End If
        If Bearing < -180 Then
            Bearing = Bearing - Fix(Bearing / 180) * 180 + 180
        End If

        ' Folds the angle into -90..90 so the rotated text never reads upside down: a bearing of
        ' 150 gives -30, and -120 gives 60. Here exactly 90 becomes -90, while LineIdLabelPos
        ' keeps 90.
        Select Case Bearing
            Case <= -90
                Angle = Bearing + 180
            Case >= 90
                Angle = Bearing - 180
            Case Else
                Angle = Bearing
        End Select

        ' Steps back half the text width along the line so the label is centred on the midpoint.
        ' Abs keeps the X step leftward, while the Y step follows the sign of the sine.
        NewX = Xcenter - Math.Abs(0.5 * TxtSize.Width * Math.Cos(Angle * Math.PI / 180))
        NewY = Ycenter - (0.5 * TxtSize.Width * Math.Sin(Angle * Math.PI / 180))

        Dim Wd, th As Single

        ' The drawn width is floored at 1*SiFeetFactor, converted to pixels and padded by 3. A
        ' width of 2 at 10 pixels per unit gives th = 23.
        Wd = Crossing.Wid
        If Wd < 1 * SiFeetFactor Then Wd = 1 * SiFeetFactor  'mininmum pipe
        th = (Wd * 1 * Canvas1.Width / (xMax - xMin)) + 3

        ' Shifts the label perpendicular to the line by th, and the first matching Case wins. -90
        ' falls in the first branch and 0..90 in the second. Everything else (between -90 and 0,
        ' or above 90) goes to Case Else. For a bearing of -45, Case Else moves X right by about
        ' 0.71*th.
        Select Case Bearing
            Case -180 To -90
                NewX = NewX - Math.Abs(th * Math.Cos((Angle + 90) * Math.PI / 180))
                NewY = NewY + (th * Math.Sin((Angle + 90) * Math.PI / 180))
            Case 0 To 90
                NewX = NewX - Math.Abs(th * Math.Cos((Angle - 90) * Math.PI / 180))
                NewY = NewY + Math.Abs(th * Math.Sin((Angle - 90) * Math.PI / 180))
            Case Else
                NewX = NewX + Math.Abs(th * Math.Cos((Angle + 90) * Math.PI / 180))
                NewY = NewY + (th * Math.Sin((Angle + 90) * Math.PI / 180))
        End Select

        ' The rotation pivots on the label's top-left corner, which is the returned point, so the
        ' caller must place the label's top-left at pt.
        Lb.RenderTransformOrigin = New Point(0, 0)
        Lb.RenderTransform = New RotateTransform(Angle)
        Dim pt As Point
        pt.X = NewX
        pt.Y = NewY

        Return pt
    End Function
    ''' <summary>
    ''' Centres and rotates the ID label of line Xx on the midpoint between its start (ReachStartXs,
    ''' YcrdD) and end (ReachEndXs, Ycrd), using the stored Bearing(Xx). It also sets the label's
    ''' visibility.
    ''' </summary>
    Public Function LineIdLabelPos(ByVal Xx As Integer, ByVal TxtSize As Size, ByVal Lb As TextBlock) As Point
        Dim Angle, NewX, NewY, Xcenter, Ycenter As Single
        Xcenter = ReachEndXs(Xx) - ((ReachEndXs(Xx) - ReachStartXs(Xx)) * 0.5)
        Xcenter = XCanvas(Xcenter)
        Ycenter = Ycrd(Xx) - ((Ycrd(Xx) - YcrdD(Xx)) * 0.5)
        Ycenter = YCanvas(Ycenter)
        ' Same fold as for the crossing, except that exactly 90 is kept and only values above 90
        ' are turned back.
        Select Case Bearing(Xx)
            Case <= -90
                Angle = Bearing(Xx) + 180
            Case > 90
                Angle = Bearing(Xx) - 180
            Case Else
                Angle = Bearing(Xx)
        End Select

        NewX = Xcenter - Math.Abs(0.5 * TxtSize.Width * Math.Cos(Angle * Math.PI / 180))
        NewY = Ycenter - (0.5 * TxtSize.Width * Math.Sin(Angle * Math.PI / 180))

        Dim Ln, Wd As Single

        'compute 1/2 of the pipe width or 1/2 the weir crest length
        If LType(Xx) = 3 Then
            ' For LType 3 the span is widened by twice InSx times PRise; span 4, InSx 2 and rise 1
            ' give 8.
            Ln = PSpan(Xx) + (2 * (InSx(Xx) * PRise(Xx)))
        ElseIf Inltype(Xx) = 7 And WeirOvertop(Xx) = 1 And WeirLen(Xx) > PSpan(Xx) Then
            ' Only applies when the weir length exceeds the span, and then uses half the weir
            ' length plus one SiFeetFactor.
            Ln = WeirLen(Xx) * 0.5 + (1 * SiFeetFactor)
        Else
            Ln = PSpan(Xx)
        End If

        ' This floor is 1 plain world unit, whereas the crossing floor is scaled by SiFeetFactor.
        If Ln < 1 Then Ln = 1 'mininmum pipe

        Wd = 0
        ' The weir case uses Ln directly because it is already a half-length. Other lines use half
        ' of Ln times BaseNodeCount: span 2, BaseNodeCount 3 at 10 pixels per unit give
        ' 2*3*0.5*10+3 = 33 pixels.
        If Inltype(Xx) = 7 And WeirOvertop(Xx) = 1 And WeirLen(Xx) > PSpan(Xx) Then
            Wd = (Ln * Canvas1.Width / (xMax - xMin)) + 3
        Else
            Wd = ((Ln * BaseNodeCount(Xx) * 0.5 * Canvas1.Width / (xMax - xMin)) + 3)
        End If


        ' Same branch order and first-match rule as in CrossIdLabelPos, with Wd as the sideways
        ' offset.
        Select Case Bearing(Xx)
            Case -180 To -90
                NewX = NewX - Math.Abs(Wd * Math.Cos((Angle + 90) * Math.PI / 180))
                NewY = NewY + (Wd * Math.Sin((Angle + 90) * Math.PI / 180))
            Case 0 To 90
                NewX = NewX - Math.Abs(Wd * Math.Cos((Angle - 90) * Math.PI / 180))
                NewY = NewY + Math.Abs(Wd * Math.Sin((Angle - 90) * Math.PI / 180))
            Case Else
                NewX = NewX + Math.Abs(Wd * Math.Cos((Angle + 90) * Math.PI / 180))
                NewY = NewY + (Wd * Math.Sin((Angle + 90) * Math.PI / 180))
        End Select

        Lb.RenderTransformOrigin = New Point(0, 0)
        Lb.RenderTransform = New RotateTransform(Angle)
        Dim pt As Point
        pt.X = NewX
        pt.Y = NewY


        'Only make the label visible if the line is long enough
        If MenuLineIDs.IsChecked And ReachLengths(Xx) >= (5 * MinLineLength) Then
            Lb.Visibility = Windows.Visibility.Visible
        Else
            Lb.Visibility = Windows.Visibility.Hidden
        End If

        Return pt
    End Function
    ''' <summary>
    ''' Places the unrotated inlet label of line Xx in one of four quadrant slots around the line's
    ''' end point (ReachEndXs, Ycrd). The slot is chosen from the line's own bearing and then
    ''' adjusted for lines joining at that point.
    ''' </summary>
    Public Function InletLabelPos(ByVal Xx As Integer, ByVal TxtSize As Size, ByVal Lb As TextBlock) As Point
        Dim Angle, NewX, NewY As Single
        Dim LineBearing As Single
        Dim LblPos As Integer
        Dim Xtemp, Ytemp, Wd, Ht As Double
        NewX = XCanvas(ReachEndXs(Xx))
        NewY = YCanvas(Ycrd(Xx))

        Wd = TxtSize.Width
        Ht = TxtSize.Height

        'Angle is the location angle (in 90 degree quadrants) at which to place the label to minimize overlap with other items.
        '1=top right, 2=bottom right, 3=bottom left, 4=top left

        Angle = Bearing(Xx)

        If Angle > 180 Then
            Angle = Angle - Fix(Angle / 180) * 180 - 180
        End If
        If Angle < -180 Then
            Angle = Angle - Fix(Angle / 180) * 180 + 180
        End If

        ' First match wins, so -90 and 0 both give slot 1. Below -90 gives 4, above 0 up to 90
        ' gives 2, and the rest gives 3.
        Select Case Angle
            Case -90 To 0
                LblPos = 1
            Case -180 To -90
                LblPos = 4
            Case 0 To 90
                LblPos = 2
            Case Else
                LblPos = 3
        End Select

        ' Scans lines from Xx onward whose downstream line is Xx. A line whose bearing lies in a
        ' 60-degree band around a diagonal moves the label to the neighbouring slot on the same
        ' side. Later matches act on earlier results: a line at 45 moves slot 2 to 1, and a later
        ' line at -45 moves it back to 2.
        For ColumnIndex = Xx To LastLineNo
            If DnsLn(ColumnIndex) = Xx Then   'find a line that connects to this one from the downstream end
                LineBearing = Bearing(ColumnIndex) 'Adjust the label location based on the bearing of the covered line
                If LineBearing > 180 Then
                    LineBearing = LineBearing - Fix(LineBearing / 180) * 180 - 180
                End If
                If LineBearing < -180 Then
                    LineBearing = LineBearing - Fix(LineBearing / 180) * 180 + 180
                End If

                Select Case LineBearing
                    Case -165 To -105
                        If LblPos = 4 Then LblPos = 3
                    Case 15 To 75
                        If LblPos = 2 Then LblPos = 1
                    Case -75 To -15
                        If LblPos = 1 Then LblPos = 2
                    Case 105 To 165
                        If LblPos = 3 Then LblPos = 4
                End Select

            End If
        Next

        ' The offsets come from DStrLen and DStrWid scaled to pixels. Ytemp is subtracted below,
        ' so positive values move the label up, since WPF canvas Y grows downward. Slots 3 and 4
        ' also move left by 1.2 text widths so the text ends left of the anchor.
        Select Case LblPos
            Case 1 'label to the right and angled above
                Xtemp = (DStrLen * 1 * Canvas1.Width / (xMax - xMin))
                Ytemp = (DStrWid * 1 * Canvas1.Width / (xMax - xMin)) + Ht
            Case 2 'label to the right and angle below
                Xtemp = (DStrLen * 0.95 * Canvas1.Width / (xMax - xMin))
                Ytemp = (DStrWid * -0.95 * Canvas1.Width / (xMax - xMin))
            Case 3
                Xtemp = (DStrLen * -0.95 * Canvas1.Width / (xMax - xMin)) - (Wd * 1.2)
                Ytemp = (DStrWid * -0.95 * Canvas1.Width / (xMax - xMin)) - (Ht * 0.05)
            Case 4
                Xtemp = (DStrLen * -0.95 * Canvas1.Width / (xMax - xMin)) - (Wd * 1.2)
                Ytemp = (DStrWid * 0.95 * Canvas1.Width / (xMax - xMin)) + (Ht * 0.75)
        End Select

        NewY = NewY - Ytemp
        NewX = NewX + Xtemp

        'Only make the label visible if the line is long enough
        If MenuInletIDs.IsChecked And ReachLengths(Xx) >= (5 * MinLineLength) Then
            Lb.Visibility = Windows.Visibility.Visible
        Else
            Lb.Visibility = Windows.Visibility.Hidden
        End If

        Dim pt As Point
        pt.X = NewX
        pt.Y = NewY

        Return pt

    End Function
    ''' <summary>
    ''' Places the unrotated outfall label of line Xx beside the line's start point (ReachStartXs,
    ''' YcrdD), choosing the offset from the bearing. Unlike the other labels, it is always made
    ''' visible.
    ''' </summary>
    Public Function OutfallLabelPos(ByVal Xx As Integer, ByVal TxtSize As Size, ByVal Lb As TextBlock) As Point
        Dim Angle, NewX, NewY, Distance As Single
        Dim PipeSpan As Single
        Dim Xtemp, Ytemp, Wd, Ht As Double
        NewX = XCanvas(ReachStartXs(Xx))
        NewY = YCanvas(YcrdD(Xx))

        Wd = TxtSize.Width
        Ht = TxtSize.Height

        ' Distance is half the on-screen width of the span times BaseNodeCount, with the span
        ' floored at 1: span 3 and BaseNodeCount 2 at 10 pixels per unit give 30.
        PipeSpan = PSpan(Xx)
        If PipeSpan < 1 Then PipeSpan = 1
        'compute 1/2 of the pipe width on the screen
        Distance = (PipeSpan * BaseNodeCount(Xx) * Canvas1.Width / (xMax - xMin)) * 0.5

        Angle = Bearing(Xx)
        If Angle > 180 Then
            Angle = Angle - Fix(Angle / 180) * 180 - 180
        End If
        If Angle < -180 Then
            Angle = Angle - Fix(Angle / 180) * 180 + 180
        End If

        ' The ranges share their end values and the first match wins, so 0 takes the first case
        ' and 91 the second. At 45 the label moves left 1.25 text widths and up one text height.
        ' Between -91 and 0 it moves down by half of Distance.
        Select Case Angle
            Case -91 To 0
                Xtemp = -1.25 * Wd
                Ytemp = (Distance * -0.5)
            Case 0 To 91
                Xtemp = -1.25 * Wd
                Ytemp = Ht
            Case 91 To 180
                Xtemp = 0.25 * Wd
                Ytemp = Ht
            Case -180 To -91
                Xtemp = 0.25 * Wd
                Ytemp = 0
        End Select

        NewY = NewY - Ytemp
        NewX = NewX + Xtemp


        'Make the label visible
        Lb.Visibility = Windows.Visibility.Visible

        Dim pt As Point
        pt.X = NewX
        pt.Y = NewY

        Return pt
    End Function
    ''' <summary>
    ''' Sets ReachLengths(LineNo) to the straight distance from the line's start to the pointer
    ''' converted by XWorld/YWorld: start (0,0) and pointer at world (3,4) give 5. The end
    ''' coordinates and bearing are left unchanged.
    ''' </summary>
    Public Sub ComputeLineLength(ByVal LineNo As Integer, ByVal mx As Single, ByVal my As Single)
        ReachLengths(LineNo) = (ReachStartXs(LineNo) - XWorld(mx)) ^ 2
        ReachLengths(LineNo) = ReachLengths(LineNo) + ((YcrdD(LineNo) - YWorld(my)) ^ 2)
        ReachLengths(LineNo) = ReachLengths(LineNo) ^ (1 / 2)

    End Sub
    ''' <summary>
    ''' For each line in the range, stores in Ang(X) the line's angle relative to its downstream
    ''' line, and in Bearing(X) that bearing plus Ang(X). It reads Bearing(DnsLn(X)), so within one
    ''' range call a downstream line is refreshed first only if it has the lower number.
    ''' </summary>
    Public Sub ComputeBearingAngle(ByVal FromLine As Integer, ByVal ToLine As Integer)
        'Compute the "Angle" of the pipe from the downstream pipe and the absolute "Bearing" (compass direction) of the pipe
        Dim Angle As Single
        For X As Integer = FromLine To ToLine
            DragDeltaX = ReachEndXs(X) - ReachStartXs(X)
            If DragDeltaX = 0 Then DragDeltaX = 0.0001

            ' The rise is start minus end, which matches the minus-sine ComputeCoords uses to
            ' rebuild Ycrd from a bearing.
            DragDeltaY = YcrdD(X) - Ycrd(X)

            Angle = Math.Atan(DragDeltaY / DragDeltaX) * DegreesPerRadian

            Select Case DragDeltaX
                Case <= 0 'The line in going up
                    If DragDeltaY >= 0 Then
                        'The line is also sloping up... add 180 degrees
                        Angle = HalfTurnDegrees + Angle
                    Else
                        'The line is also sloping down... subtract 180 degrees
                        Angle = -1 * HalfTurnDegrees + Angle
                    End If
                Case Else

            End Select

            ' For an absolute angle of 45 and a downstream bearing of 30, Ang becomes 15 and
            ' Bearing becomes 30 + 15 = 45.
            Angle = Angle - Bearing(DnsLn(X))
            If Angle > HalfTurnDegrees Then Angle = Angle - FullTurnDegrees
            If Angle < HalfTurnDegrees * -1 Then Angle = Angle + FullTurnDegrees

            Ang(X) = Angle
            Bearing(X) = Bearing(DnsLn(X)) + Angle

            If Bearing(X) > 180 Then
                Bearing(X) = Bearing(X) - Fix(Bearing(X) / 180) * 180 - 180
            End If
            If Bearing(X) < -180 Then
                Bearing(X) = Bearing(X) - Fix(Bearing(X) / 180) * 180 + 180
            End If

        Next
    End Sub
    ''' <summary>
    ''' Returns the angle of line Xx measured in canvas units instead of world units, with its sign
    ''' flipped. It is neither wrapped nor stored, but it overwrites DragDeltaX/DragDeltaY.
    ''' </summary>
    Public Function GetScrAngle(ByVal Xx As Integer) As Single
        DragDeltaX = XCanvas(ReachEndXs(Xx)) - XCanvas(ReachStartXs(Xx))
        If DragDeltaX = 0 Then DragDeltaX = 0.0001
        DragDeltaY = YCanvas(YcrdD(Xx)) - YCanvas(Ycrd(Xx))
        Dim Angle As Single
        Angle = Math.Atan(DragDeltaY / DragDeltaX) * DegreesPerRadian
        Select Case DragDeltaX
            Case <= 0 'The line in going up
                If DragDeltaY >= 0 Then
                    'The line is also sloping up... add 180 degrees
                    Angle = HalfTurnDegrees + Angle
                Else
                    'The line is also sloping down... subtract 180 degrees
                    Angle = -1 * HalfTurnDegrees + Angle
                End If
            Case Else

        End Select
        Return Angle * -1
    End Function
    Public Sub ComputeCoords(ByVal LineNo As Integer)
        'Re-compute the coordinates for the given line and all lines downstream

        If ManholeLock = True Then
            'Only moving one MH, re-compute lines connecting to it
            For CursorX = LineNo + 1 To LastLineNo
                ' Each line draining into LineNo has its start snapped to LineNo's new end while
                ' its own end stays put. Its length and bearing are therefore rebuilt from the new
                ' start, and lines further upstream do not move.
                If DnsLn(CursorX) = LineNo Then
                    ReachStartXs(CursorX) = ReachEndXs(LineNo)
                    YcrdD(CursorX) = Ycrd(LineNo)
                    ReachLengths(CursorX) = (ReachEndXs(LineNo) - ReachEndXs(CursorX)) ^ 2
                    ReachLengths(CursorX) = ReachLengths(CursorX) + ((Ycrd(LineNo) - Ycrd(CursorX)) ^ 2)
                    ReachLengths(CursorX) = ReachLengths(CursorX) ^ (1 / 2)
                    ComputeBearingAngle(CursorX, CursorX)
                End If
            Next
            'If the line being moved is a diversion line, recompute its companion
            If IsDiversion(LineNo) = True Then
                ' The diversion mate shares LineNo's end point, so that end is copied over, its
                ' start is kept, and its length and bearing are recomputed.
                CursorX = DivMateLine(LineNo)
                ReachEndXs(CursorX) = ReachEndXs(LineNo)
                Ycrd(CursorX) = Ycrd(LineNo)
                ReachLengths(CursorX) = (ReachEndXs(CursorX) - ReachStartXs(CursorX)) ^ 2
                ReachLengths(CursorX) = ReachLengths(CursorX) + ((Ycrd(CursorX) - YcrdD(CursorX)) ^ 2)
                ReachLengths(CursorX) = ReachLengths(CursorX) ^ (1 / 2)
                ComputeBearingAngle(CursorX, CursorX)
            End If

        Else
            'Moving a pipe line... re-compute all lines connecting downstream
            For CursorX = LineNo + 1 To LastLineNo
                'Compute new bearing and coordinates for all downstream lines
                Bearing(CursorX) = Bearing(DnsLn(CursorX)) + Ang(CursorX)
                If Bearing(CursorX) > 180 Then
                    Bearing(CursorX) = Bearing(CursorX) - Fix(Bearing(CursorX) / 180) * 180 - 180
                End If
                If Bearing(CursorX) < -180 Then
                    Bearing(CursorX) = Bearing(CursorX) - Fix(Bearing(CursorX) / 180) * 180 + 180
                End If
                ' A line with DnsLn of 0 keeps its own start; any other line starts at its
                ' downstream line's end, which the ascending loop has already updated only if that
                ' line has the lower number.
                If DnsLn(CursorX) > 0 Then
                    ReachStartXs(CursorX) = ReachEndXs(DnsLn(CursorX))
                    YcrdD(CursorX) = Ycrd(DnsLn(CursorX))
                End If
                ' Rebuilds the end from the start, the unchanged length and the new bearing, so
                ' upstream lines keep their lengths and relative angles. Start (0,0), length 10
                ' and bearing 0 give end (10,0); bearing 90 gives (0,-10). Every line after LineNo
                ' is recomputed, not only connected ones.
                ReachEndXs(CursorX) = ReachStartXs(CursorX) + (ReachLengths(CursorX) * Math.Cos(Bearing(CursorX) * Math.PI / 180))
                Ycrd(CursorX) = YcrdD(CursorX) + ((ReachLengths(CursorX) * (Math.Sin(Bearing(CursorX) * Math.PI / 180)) * -1))
            Next
            'If the line being moved is a diversion line, recompute its companion
            If IsDiversion(LineNo) = True Then
                ' Same diversion-mate update as in the manhole branch, run after all upstream
                ' lines have moved.
                CursorX = DivMateLine(LineNo)
                ReachEndXs(CursorX) = ReachEndXs(LineNo)
                Ycrd(CursorX) = Ycrd(LineNo)
                ReachLengths(CursorX) = (ReachEndXs(CursorX) - ReachStartXs(CursorX)) ^ 2
                ReachLengths(CursorX) = ReachLengths(CursorX) + ((Ycrd(CursorX) - YcrdD(CursorX)) ^ 2)
                ReachLengths(CursorX) = ReachLengths(CursorX) ^ (1 / 2)
                ComputeBearingAngle(CursorX, CursorX)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Deletes the crossing if it is being edited. Otherwise it deletes the selected label or,
    ''' after checks and confirmation, the selected lines.
    ''' </summary>
    Private Sub ButDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButDelete.Click
        If Crossing.Exist = True And ImEditingCrossing = True Then
            Msg = "Delete Crossing?"
            Dim response As Object = MessageBox.Show(Msg, "Delete Crossing", MessageBoxButton.YesNo, MessageBoxImage.Question)
            Select Case response
                Case MessageBoxResult.No
                    Exit Sub
                Case MessageBoxResult.Yes
                    ' SaveUndo runs before any crossing field is cleared, so the undo snapshot
                    ' still holds the crossing. The tooltips are stored at urIndex for the
                    ' undo/redo buttons.
                    SaveUndo()
                    ButRedo.IsEnabled = False
                    ButUndo.IsEnabled = True
                    ButUndo.ToolTip = "Undo Delete Crossing"
                    ButRedo.ToolTip = "Redo Delete Crossing"
                    undoToolTip(urIndex) = ButUndo.ToolTip
                    redoToolTip(urIndex) = ButRedo.ToolTip
                    ' Every crossing field is reset so no stale coordinates or ID remain once
                    ' Exist is False.
                    Crossing.Exist = False
                    Crossing.Shape = 0
                    Crossing.Ht = 0
                    Crossing.Wid = 0
                    Crossing.X1 = 0
                    Crossing.Y1 = 0
                    Crossing.Z1 = 0
                    Crossing.X2 = 0
                    Crossing.Y2 = 0
                    Crossing.Z2 = 0
                    Crossing.ConflictZ = 0
                    Crossing.ConflictLineDist = 0
                    Crossing.Id = ""
                    ImEditingCrossing = False
                    RefreshPlan()
                    INeedSaved.ProjectFile = True
                    ' Exit Sub keeps the line-deletion code below from also running after a
                    ' crossing is deleted.
                    SetInputTabs(0)
                    Exit Sub
            End Select
        End If
        If LineNo <= 0 And SelectedLabelNo <= 0 Then Exit Sub

        ' A selected label takes precedence over lines when both SelectedLabelNo and LbIndex are
        ' positive.
        If SelectedLabelNo > 0 And LbIndex > 0 Then
            DeleteLable()
        Else
            Msg = "Delete Selected Line(s)?"
            Dim DeleteThrough As Boolean = False
            Dim Msg2 As String = ""
            ' Msg2 is appended to both the blocking message and the confirmation prompt.
            If MenuShowDrainage.IsChecked And DrainArea(LineNo, 0).X > 0 Then
                Msg2 = "(Right-click drainage area to convert to an Icon)"
            End If

            'Check to see if any of the selected lines are in a selection set that is saved as a profile. Lines in a saved profile
            'define the system... if any selected line is in a saved profile, then deleting the line will corrupt the profile.
            For I As Integer = 1 To MaxSavedProfiles
                ' Compares every nonzero SelSet entry with every slot of saved profile I. The
                ' first match shows an error and leaves before the prompt and SaveUndo, so nothing
                ' changes.
                If ProfName(I) <> Nothing Then
                    Dim SV As Integer = 0
                    Dim SV2 As Integer = 0
                    Dim J As Integer = 0
                    Dim K As Integer = 0
                    For J = 1 To MaxSelections
                        SV = SelSet(J)
                        If SV > 0 Then
                            For K = 1 To MaxSelections
                                SV2 = SelSetSaved(K, I)
                                If SV2 = SV Then
                                    Msg = "Line " & SV.ToString & " is contained in saved Profile: " & Chr(34) & ProfName(I) & Chr(34)
                                    Msg = Msg & vbCr & "Please remove this profile prior to deleting."
                                    Msg = Msg & vbCr & vbCr & Msg2
                                    MessageBox.Show(Msg, "Cannot Delete Selected Line(s)", MessageBoxButton.OK, MessageBoxImage.Error)
                                    Exit Sub
                                End If
                            Next
                        End If
                    Next
                End If
            Next

            Msg = Msg & vbCr & vbCr & Msg2

            Dim response As Object = MessageBox.Show(Msg, "Delete Line(s)", MessageBoxButton.YesNo, MessageBoxImage.Question)
            Select Case response
                Case MessageBoxResult.No
                    Exit Sub
                Case MessageBoxResult.Yes
                    ' When other lines connect, the user chooses whether the system is reconnected
                    ' through the deleted line; with no connections DeleteThrough is simply True.
                    If AnyConnectingLines(LineNo) = True Then
                        Msg = "Reconnect the system?"
                        response = MessageBox.Show(Msg, "Delete Line(s)", MessageBoxButton.YesNo, MessageBoxImage.Question)
                        Select Case response
                            Case MessageBoxResult.Yes
                                DeleteThrough = True
                            Case Else
                                DeleteThrough = False
                        End Select
                    Else
                        DeleteThrough = True
                    End If
                    ' The undo snapshot is taken before any line is deleted.
                    SaveUndo()
                    ButRedo.IsEnabled = False
                    ButUndo.IsEnabled = True
                    ButUndo.ToolTip = "Undo Delete Line"
                    ButRedo.ToolTip = "Redo Delete Line"
                    undoToolTip(urIndex) = ButUndo.ToolTip
                    redoToolTip(urIndex) = ButRedo.ToolTip
                    ' SelSet(2) > 0 means more than one line is selected. Slots are scanned from
                    ' last to first, and since LineNo is overwritten each time, it ends holding
                    ' the entry of the lowest nonzero slot.
                    If SelSet(2) > 0 Then
                        For I As Integer = MaxSelections To 1 Step -1
                            If SelSet(I) > 0 Then
                                LineNo = SelSet(I)
                                DeleteLine(LineNo, DeleteThrough)
                            End If
                        Next
                    Else
                        DeleteLine(LineNo, DeleteThrough)
                    End If
                    ' After deletion, the ground surfaces are rebuilt if switched on, results are
                    ' marked stale, the plan is redrawn and the project is flagged unsaved.
                    If SurfaceON = True Then UpdateTINGround()
                    If SurfaceONEx = True Then UpdateTINGroundEx()
                    ResultsAreCurrent = False
                    RefreshPlan()
                    INeedSaved.ProjectFile = True
                    Exit Sub
            End Select
        End If
    End Sub
End Class
